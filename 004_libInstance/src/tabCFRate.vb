Imports FarPoint.Win.Spread

Partial Public Class tabCFRate
    Inherits tabData
End Class
