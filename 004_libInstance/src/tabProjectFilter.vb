Imports FarPoint.Calculate.Engine
Imports FarPoint.Win
Imports FarPoint.Win.Spread

Partial Public Class tabProjectFilter
End Class
