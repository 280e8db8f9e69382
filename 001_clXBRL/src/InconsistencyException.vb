''' <summary>
''' Defines exceptions that hold the values involved when prefixes, namespaces, hrefs, qualified
''' names, weights or URIs cannot be matched, found or converted. No constructor passes text to the
''' base Exception, so handlers must read these values instead of a custom message. Most types keep
''' their values in read-write properties set by the constructor. prefixNotFoundException,
''' qnameConversionException and uriIsFileMissmatchException instead put them in the inherited Data
''' dictionary under fixed string keys. A handler therefore needs to know which style a type uses to
''' read its details.
''' </summary>
Public Class prefixMissmatchException : Inherits Exception
    Private _prefix1 As String
    Public Property prefix1() As String
        Get
            Return Me._prefix1
        End Get
        Set(Value As String)
            Me._prefix1 = Value
        End Set
    End Property

    Private _prefix2 As String
    Public Property prefix2() As String
        Get
            Return Me._prefix2
        End Get
        Set(Value As String)
            Me._prefix2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Both prefixes are stored through the properties, so a handler can read which two values
    ''' failed to agree without parsing message text.
    ''' </summary>
    Public Sub New(ByVal newPrefix1 As String, ByVal newPrefix2 As String)
        Me.prefix1 = newPrefix1
        Me.prefix2 = newPrefix2
    End Sub
End Class

Public Class prefixNotFoundException : Inherits Exception

    Public Sub New(ByVal Prefix As String)
        ' The prefix is kept only in Data under the key "prefix", so handlers read it with
        ' ex.Data("prefix") rather than through a property.
        Data.Add("prefix", Prefix)
    End Sub

End Class

Public Class hrefNotFoundException : Inherits Exception

    Private _label As String
    Public Property label() As String
        Get
            Return Me._label
        End Get
        Set(Value As String)
            Me._label = Value
        End Set
    End Property

    Public Sub New(ByVal newLabel As String)
        Me.label = newLabel
    End Sub

End Class

Public Class hrefConversionException : Inherits Exception

    Private _href As String
    Public Property href() As String
        Get
            Return Me._href
        End Get
        Set(Value As String)
            Me._href = Value
        End Set
    End Property

    Public Sub New(ByVal newHref As String)
        Me.href = newHref
    End Sub

End Class

Public Class qnameConversionException : Inherits Exception

    Public Sub New(ByVal qName As libCommon.qName)
        ' The qName object itself is stored under the key "qName", so handlers get the structured
        ' value rather than a string form of it.
        Data.Add("qName", qName)
    End Sub

End Class

Public Class prefixConversionException : Inherits Exception

    Private _prefix As String
    Public Property prefix() As String
        Get
            Return Me._prefix
        End Get
        Set(Value As String)
            Me._prefix = Value
        End Set
    End Property

    Public Sub New(ByVal newPrefix As String)
        Me.prefix = newPrefix
    End Sub

End Class

Public Class xNamespaceConversionException : Inherits Exception

    ''' <summary>
    ''' Unlike the string-based types in this file, this keeps the namespace as an XNamespace
    ''' object, so a handler can compare it with other XNamespace values directly.
    ''' </summary>
    Private _xNamespace As System.Xml.Linq.XNamespace
    Public Property xNamespace() As System.Xml.Linq.XNamespace
        Get
            Return Me._xNamespace
        End Get
        Set(Value As System.Xml.Linq.XNamespace)
            Me._xNamespace = Value
        End Set
    End Property

    Public Sub New(ByVal newXNamespace As System.Xml.Linq.XNamespace)
        Me.xNamespace = newXNamespace
    End Sub

End Class

Public Class namespaceDictionaryAddException : Inherits Exception

    Private _dictionaryName As String
    Public Property dictionaryName() As String
        Get
            Return Me._dictionaryName
        End Get
        Set(Value As String)
            Me._dictionaryName = Value
        End Set
    End Property

    Private _value As String
    Public Property value() As String
        Get
            Return Me._value
        End Get
        Set(Value As String)
            Me._value = Value
        End Set
    End Property

    ''' <summary>
    ''' Records both the name of the dictionary being added to and the value being added, and a
    ''' handler needs both to identify the entry that failed.
    ''' </summary>
    Public Sub New(ByVal newDictionaryName As String, ByVal newValue As String)
        Me.dictionaryName = newDictionaryName
        Me.value = newValue
    End Sub

End Class

Public Class invalidWeightException : Inherits Exception

    Private _weight As Single
    Public Property weight() As Single
        Get
            Return Me._weight
        End Get
        Set(Value As Single)
            Me._weight = Value
        End Set
    End Property

    Public Sub New(ByVal newWeight As Single)
        ' The weight is stored exactly as passed, and this constructor applies no range check of
        ' its own.
        Me.weight = newWeight
    End Sub

End Class

Public Class uriIsFileMissmatchException : Inherits Exception

    Public Sub New(ByVal uri1 As System.Uri, ByVal uri2 As System.Uri)
        ' Both URIs go into Data under "uri1" and "uri2" in argument order, so a handler can tell
        ' which one came from which argument.
        Data.Add("uri1", uri1)
        Data.Add("uri2", uri2)
    End Sub

End Class
