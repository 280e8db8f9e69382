''' <summary>
''' Exception that records the given URL string in Data under key "url".
''' </summary>
Public Class xDocumentSetInvalidStampException : Inherits System.Exception

    Public Sub New(url As String)
        MyBase.New
        Data.Add("url", url)
    End Sub


End Class
