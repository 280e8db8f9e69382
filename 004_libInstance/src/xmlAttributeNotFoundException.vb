''' <summary>
''' Exception with two constructors: one stores a Uri in Data under "uri", and the other stores an
''' XName's string form under "xName".
''' </summary>
Public Class xmlAttributeNotFoundException : Inherits System.Exception

    Public Sub New(uri As System.Uri)
        MyBase.New
        Data.Add("uri", uri)
    End Sub

    Public Sub New(xName As Xml.Linq.XName)
        MyBase.New
        Data.Add("xName", xName.ToString)
    End Sub


End Class
