Imports FarPoint.Win.Spread

Partial Public Class tabHisto
    Inherits tabData
End Class
