''' <summary>
''' Exception that exposes the supplied XML qualified name as a settable property for whoever
''' catches it.
''' </summary>
Public Class dataTypeNotFoundException : Inherits System.Exception

    Public Property xmlQualifiedName As Xml.XmlQualifiedName

    Public Sub New(xmlQualifiedName As Xml.XmlQualifiedName)
        Me.xmlQualifiedName = xmlQualifiedName
    End Sub
End Class
