Imports FarPoint.Calculate.Engine
Imports FarPoint.Win.Spread

Partial Public Class tabCoa
    Inherits tabData
End Class
