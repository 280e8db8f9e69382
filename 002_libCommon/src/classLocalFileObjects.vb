''' <summary>
''' Exception types for XML name, namespace, attribute and URI lookups and conversions. Each
''' constructor stores its arguments in the exception's Data dictionary under keys matching the
''' parameter names and leaves the base message at its default. The details are therefore read from
''' Data, not from Message.
''' </summary>
Public Class XmlQualifiedNameConversionException : Inherits Exception
    Public Sub New(text As String)
        MyBase.Data.Add("text", text)
    End Sub
End Class
Public Class xmlNameManagerAddItemException : Inherits Exception
    Sub New(dictionaryName As String, key As String)
        MyBase.Data.Add("dictionaryName", dictionaryName)
        MyBase.Data.Add("key", key)
    End Sub
End Class
Public Class xmlNameManagerUriMissmatchException : Inherits Exception
    Sub New(itemUri As Uri, uri As Uri)
        ' Both Uri arguments are stored as Uri objects rather than as strings.
        MyBase.Data.Add("itemUri", itemUri)
        MyBase.Data.Add("uri", uri)
    End Sub
End Class
Public Class uriCreationException : Inherits Exception
    Sub New(url As String, parentUri As Uri)
        MyBase.Data.Add("url", url)
        MyBase.Data.Add("parentUri", parentUri)
    End Sub
End Class
Public Class prefixNotFoundException : Inherits Exception
    Sub New(prefix As String)
        MyBase.Data.Add("prefix", prefix)
    End Sub
End Class
Public Class xNamespaceNotFoundException : Inherits Exception
    Sub New(xNamespace As System.Xml.Linq.XNamespace)
        ' Stores the namespace name string rather than the XNamespace object, so building this
        ' exception reads NamespaceName and needs a non-Nothing argument.
        MyBase.Data.Add("xNamespace", xNamespace.NamespaceName)
    End Sub
End Class
Public Class UriNotFoundException : Inherits Exception
    Sub New(uri As Uri)
        MyBase.Data.Add("uri", uri)
    End Sub
End Class
Public Class xmlAttributeNotFoundException : Inherits Exception
    Sub New(attributeName As String)
        MyBase.Data.Add("attributeName", attributeName)
    End Sub
End Class
Public Class qNameToValueConversionException : Inherits Exception
    Sub New(qName As qName)
        ' The qName instance itself goes into Data.
        MyBase.Data.Add("qName", qName)
    End Sub
End Class
Public Class XmlAttributeValueNullException : Inherits Exception
    Sub New(name As String)
        MyBase.Data.Add("name", name)
    End Sub
End Class
Public Class xmlNamespaceNotFoundException : Inherits Exception
    Sub New(prefix As String)
        MyBase.Data.Add("prefix", prefix)
    End Sub
End Class
