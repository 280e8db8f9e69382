''' <summary>
''' The common base of the tab* classes; it holds nothing.
''' </summary>
Public Class tabData
End Class
