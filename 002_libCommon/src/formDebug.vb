''' <summary>
''' The debug window that moduleDebug.fDebug refers to.
''' </summary>
Public Class formDebug
    Inherits Form
End Class
