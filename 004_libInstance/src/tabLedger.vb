Imports FarPoint.Calculate.Engine
Imports FarPoint.Win
Imports FarPoint.Win.Spread

Partial Public Class tabLedger
    Inherits tabData
End Class
