' Subclasses the spreadsheet library's default sheet data model without adding any behavior.
Imports FarPoint.Win.Spread.Model

Public Class classDebugDataModel
    Inherits DefaultSheetDataModel

End Class
