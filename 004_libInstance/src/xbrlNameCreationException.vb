''' <summary>
''' Exception that records the given type and key strings in Data under "type" and "key".
''' </summary>
Public Class xbrlNameCreationException : Inherits System.Exception

    Public Sub New(type As String, key As String)
        MyBase.New
        Data.Add("type", type)
        Data.Add("key", key)
    End Sub

End Class
