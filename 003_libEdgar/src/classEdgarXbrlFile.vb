''' <summary>
''' Holds a type string and a file name, with no behavior.
''' </summary>
Public Class classEdgarXbrlFile
    Public Property type As String
    Public Property fileName As String
End Class
