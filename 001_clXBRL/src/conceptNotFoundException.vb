' Exception that records the absolute form of a URI in Data.
Imports libCommon

Public Class conceptNotFoundException
    Inherits Exception
    Public Sub New(uri As Uri)
        MyBase.New
        ' A null uri throws NullReferenceException here instead.
        Data.Add("absoluteUri", uri.AbsoluteUri)
    End Sub
End Class
