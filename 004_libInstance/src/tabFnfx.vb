Imports FarPoint.Calculate.Engine
Imports FarPoint.Win
Imports FarPoint.Win.Spread

Partial Public Class tabFnfx
    Inherits tabData
End Class
