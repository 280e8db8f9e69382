Imports FarPoint.Calculate.Engine
Imports FarPoint.Win
Imports FarPoint.Win.Spread

Partial Public Class tabAccountingDoc
    Inherits tabData
End Class
