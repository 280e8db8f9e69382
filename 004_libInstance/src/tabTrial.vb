Imports FarPoint.Win.Spread

Partial Public Class tabTrial
    Inherits tabData
End Class
