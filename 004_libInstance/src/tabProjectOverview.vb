Imports FarPoint.Calculate.Engine
Imports FarPoint.Win
Imports FarPoint.Win.Spread

Partial Public Class tabProjectOverview
    Inherits tabData
End Class
