' Holds an XBRL name as a prefix and local name pair, and converts it to and from "prefix:local"
' strings, XNames, qNames, hrefs and URIs. Conversions that need a namespace go through a
' classXbrlNameManager, which maps prefixes to namespaces, or through the XmlNamespaceManager of
' the document being read. Most try-methods either return False or throw, depending on
' throwException. Equals, GetHashCode and CompareTo all work on prefix and localName alone.
Imports System.Xml
Imports System.Xml.Linq
Imports libCommon
Imports libInstance.classConcepts
Imports clXBRL

<Serializable>
Public Class classXbrlName
    Implements IComparable(Of classXbrlName)
    Public Property prefix As String
    Public Property localName As String
    ''' <summary>
    ''' Joins the parts with an underscore. For example, prefix "p" and local name "Name" give
    ''' "p_Name".
    ''' </summary>
    ReadOnly Property id As Object
        Get
            Return prefix & "_" & localName
        End Get
    End Property
    Public Sub New(value As String)
        ' VB passes the two properties ByRef by copy-in/copy-out, so whatever qNameSplit assigns
        ' is written back to prefix and localName. Its Boolean result is ignored.
        moduleXML.qNameSplit(value, prefix, localName)
    End Sub
    Public Sub New(prefix As String, localName As String)
        Me.prefix = prefix
        Me.localName = localName
    End Sub

    Public Shared Function tryGet(ByRef xbrlName As classXbrlName, xName As XName, nameManager As classXbrlNameManager, Optional throwException As Boolean = True) As Boolean

        Dim success As Boolean = False
        Dim prefix As String = Nothing
        ' The prefix comes from the name manager's registration for the namespace, not from any
        ' prefix in the XName.
        If nameManager.tryGetPrefixByXNamespace(prefix, xName.Namespace, throwException:=throwException) Then
            xbrlName = New classXbrlName(prefix, xName.LocalName)
            success = True
        End If
        Return success
    End Function
    Public Shared Function tryGet(ByRef xbrlName As classXbrlName,
              prefix As String, localName As String,
              nameSpaceManager As Xml.XmlNamespaceManager, nameManager As classXbrlNameManager, Optional strict As Boolean = False,
              Optional throwException As Boolean = True) As Boolean

        Dim success As Boolean = False
        Dim uri As String = nameSpaceManager.LookupNamespace(prefix)
        If String.IsNullOrEmpty(uri) Then
            If throwException Then
                Throw New xmlNamespaceNotFoundException(prefix)
            End If
        Else
            Dim xnamespace As XNamespace = uri
            ' prefix is the output of the lookup here. If the document binds "a" to a URI that the
            ' manager registers as "b", the result is b:localName.
            If nameManager.tryGetPrefixByXNamespace(prefix, xnamespace, strict, throwException:=throwException) Then
                xbrlName = New classXbrlName(prefix, localName)
                success = True
            Else
                If throwException Then
                    Throw New xmlNamespaceNotFoundException(prefix)
                End If
            End If
        End If
        Return success
    End Function

    Public Shared Function tryGet(ByRef xbrlName As classXbrlName, value As String, Optional instance As classInstance = Nothing,
                                  Optional strict As Boolean = True,
                                  Optional throwException As Boolean = True) As Boolean
        Dim prefix As String = Nothing
        Dim localName As String = Nothing
        ' split fails when there is no colon, so unprefixed names return False and leave xbrlName
        ' unassigned.
        If split(value, prefix, localName) Then
            xbrlName = New classXbrlName(prefix, localName)
            ' With an instance, the result is whether a matching concept exists, yet xbrlName has
            ' already been assigned even when this returns False.
            If instance Is Nothing Then
                Return True
            Else
                Dim concept As classConcept = Nothing
                Return instance.tryGetConcept(concept, xbrlName)
            End If
        Else
            Return False
        End If
    End Function

    Public Function tryGetXName(ByRef xName As XName, instance As classInstance, Optional throwException As Boolean = True) As Boolean
        Return instance.nameManager.tryGetXName(xName, prefix, localName, throwException)
    End Function

    Public Function tryGetUri(ByRef uri As Uri, instance As classInstance,
                              Optional parentUri As Uri = Nothing,
                              Optional strict As Boolean = True,
                              Optional throwException As Boolean = True) As Boolean

        Dim success As Boolean
        Dim concept As classConcept = Nothing
        If instance.tryGetConcept(concept, Me, throwException) Then
            ' The URI is built from the concept's own name id, not from this object's id, so it
            ' follows whatever name the instance stores for the concept.
            If instance.nameManager.tryGetUri(uri, prefix, concept.xbrlName.id, parentUri, throwException) Then
                success = True
            End If
        End If
        ' Any failure, whether no concept or no URI, raises one xbrlNameConversionException when
        ' throwException is set.
        If success = False Then
            If throwException Then
                Throw New xbrlNameConversionException(Me)
            Else
                success = False
            End If
        End If
        Return success
    End Function
    Public Function tryGetHrefValue(ByRef hrefValue As String, instance As classInstance,
                              Optional parentUri As Uri = Nothing,
                              Optional strict As Boolean = True,
                              Optional throwException As Boolean = True) As Boolean

        Dim uri As Uri = Nothing
        Dim success As Boolean = tryGetUri(uri, instance, parentUri, strict, throwException)
        If success Then
            ' Uri.ToString gives the unescaped form of the URI.
            hrefValue = uri.ToString
        End If
        Return success
    End Function

    ''' <summary>
    ''' An empty prefix either throws or yields a leading colon. For example, local name "X" gives
    ''' ":X".
    ''' </summary>
    Public Function getValue(Optional throwException As Boolean = True) As String
        If Not String.IsNullOrEmpty(prefix) Then
            Return prefix & ":" & localName
        Else
            If throwException Then
                Throw New xbrlNameConversionException(Me)
            Else
                Return ":" & localName
            End If
        End If
    End Function
    ''' <summary>
    ''' With throwException off, value is still set to ":localName" even though False is returned.
    ''' </summary>
    Public Function tryGetValue(ByRef value As String, Optional throwException As Boolean = True) As Boolean
        If Not String.IsNullOrEmpty(prefix) Then
            value = prefix & ":" & localName
            Return True
        Else
            If throwException Then
                Throw New xbrlNameConversionException(Me)
            Else
                value = ":" & localName
                Return False
            End If
        End If
    End Function

    Public Shared Function tryGet(ByRef qname As qName, value As String, namespacemanager As XmlNamespaceManager) As Boolean
        qname = [get](value, namespacemanager)
        Return Not IsNothing(qname)
    End Function
    ''' <summary>
    ''' Unlike classXbrlName, the qName holds the namespace URI rather than the prefix. An unbound
    ''' prefix gives Nothing.
    ''' </summary>
    Public Shared Function [get](value As String, namespacemanager As XmlNamespaceManager) As qName
        Dim prefix As String = Nothing
        Dim localName As String = Nothing
        Dim result As qName = Nothing
        If moduleXML.qNameSplit(value, prefix, localName) Then
            Dim nameSpaceName As String = namespacemanager.LookupNamespace(prefix)
            If Not String.IsNullOrEmpty(nameSpaceName) Then
                result = New qName(nameSpaceName, localName)
            End If
        End If
        Return result
    End Function
    Public Shared Function tryGet(ByRef qName As qName, xName As XName, xmlNamespaceManager As Xml.XmlNamespaceManager) As Boolean
        qName = [get](xName, xmlNamespaceManager)
        Return Not IsNothing(qName)
    End Function
    Public Shared Function [get](xName As XName, xmlNamespaceManager As Xml.XmlNamespaceManager) As qName
        ' The prefix is looked up only to confirm that the namespace is declared.
        ' XmlNamespaceManager returns an empty string for the default namespace, so names in it
        ' give Nothing.
        Dim prefix As String = xmlNamespaceManager.LookupPrefix(xName.NamespaceName)
        If String.IsNullOrEmpty(prefix) Then
            Return Nothing
        Else
            Return New qName(xName.NamespaceName, xName.LocalName)
        End If
    End Function

    ''' <summary>
    ''' Splits at the first colon, so "a:b:c" gives prefix "a" and local name "b:c". Without a
    ''' colon, IndexOf gives -1, Substring(0) copies the whole value, prefix becomes "" and False is
    ''' returned. Nothing or an empty value leaves both outputs untouched.
    ''' </summary>
    Public Shared Function split(value As String, ByRef prefix As String, ByRef localName As String) As Boolean
        If Not String.IsNullOrEmpty(value) Then
            Dim x As Integer = value.IndexOf(":")
            If x > -1 Then
                prefix = value.Substring(0, x)
                localName = value.Substring(x + 1)
                Return True
            Else
                prefix = ""
                localName = value.Substring(x + 1)
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' CType raises InvalidCastException for an object of another type. Only Nothing gives
        ' False.
        Dim value As classXbrlName = CType(obj, classXbrlName)
        If IsNothing(value) Then
            Return False
        Else
            ' The shared Object.Equals lets either part be Nothing on both sides.
            Return [Equals](prefix, value.prefix) AndAlso [Equals](localName, value.localName)
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Both parts must be non-Nothing here. XOR gives "a:b" and "b:a" the same hash, and Equals
        ' then tells them apart.
        Return prefix.GetHashCode Xor localName.GetHashCode
    End Function

    Public Overrides Function ToString() As String
        ' Unlike getValue, there is no prefix check, so an empty prefix prints as ":local".
        Return prefix & ":" & localName
    End Function

    Public Function CompareTo(other As classXbrlName) As Integer Implements IComparable(Of classXbrlName).CompareTo
        ' String.CompareTo is culture-sensitive. Prefix decides first, so "a:z" sorts before
        ' "b:a".
        Dim compare As Integer = prefix.CompareTo(other.prefix)
        If compare = 0 Then
            compare = localName.CompareTo(other.localName)
        End If
        Return compare
    End Function

End Class
