' Represents an XML qualified name as a namespace URI plus a local name, and converts it to and
' from prefixed text such as xs:decimal through an XmlNamespaceManager. The constructors take an
' XmlQualifiedName, prefixed text, a prefix and local name, or the two parts directly. The Shared
' get and tryGet return Nothing or False when a prefix or namespace does not resolve. getValue and
' tryGetValue convert back the other way, and when no prefix is bound they either throw
' qNameToValueConversionException or yield a bare ":local". Equality, hashing and ordering compare
' both parts, so instances can serve as dictionary and sort keys.
Imports System.Xml

Public Class qName
    Implements IComparable(Of qName)

    Public Property namespaceName As String

    Public Property localName As String

    Sub New(xmlQualifiedName As XmlQualifiedName)
        Me.namespaceName = xmlQualifiedName.Namespace
        Me.localName = xmlQualifiedName.Name
    End Sub


    ''' <summary>
    ''' initialising qName using a qName expression value e.g xs:decimal
    ''' </summary>
    ''' <param name="value">qname value e.g. w:p</param>
    ''' <param name="namespaceManager"></param>
    Public Sub New(value As String,
                   namespaceManager As XmlNamespaceManager)

        ' LookupNamespace receives whatever prefix qNameSplit leaves, and its result is not
        ' checked, so namespaceName can end up Nothing when the prefix is unbound.
        Dim prefix As String = ""
        Dim id As String = Me.localName

        moduleXML.qNameSplit(value, prefix, id)

        Me.localName = id
        Me.namespaceName = namespaceManager.LookupNamespace(prefix)

    End Sub

    ''' <summary>
    ''' The prefix is resolved once and not stored; an unbound prefix leaves namespaceName as
    ''' Nothing.
    ''' </summary>
    Sub New(prefix As String,
            localName As String,
            namespaceManager As XmlNamespaceManager)

        Me.localName = localName
        Me.namespaceName = namespaceManager.LookupNamespace(prefix)

    End Sub

    Sub New(namespaceName As String,
       localName As String)

        Me.namespaceName = namespaceName
        Me.localName = localName

    End Sub

    ''' <summary>
    ''' gets qName as string value e.g xs:decimal
    ''' </summary>
    ''' <param name="namespaceManager"></param>
    ''' <returns></returns>
    Public Function getValue(namespaceManager As XmlNamespaceManager, Optional throwException As Boolean = True) As String
        ' A namespace with no prefix, or one bound only as the default namespace, yields an empty
        ' prefix, which either throws or, with throwException False, returns ":" plus the local
        ' name. For example, a namespace bound to xs with local name decimal gives xs:decimal.
        Dim result As String
        Dim prefix = namespaceManager.LookupPrefix(Me.namespaceName)

        If Not String.IsNullOrEmpty(prefix) Then
            result = prefix & ":" & Me.localName

        Else
            If throwException Then
                Throw New qNameToValueConversionException(Me)

            Else
                result = ":" & Me.localName

            End If

        End If

        Return result

    End Function

    Public Function tryGetValue(ByRef value As String,
                      namespaceManager As XmlNamespaceManager,
                      Optional throwException As Boolean = True) As Boolean

        ' Does the same lookup as getValue but reports whether a real prefix was found; with
        ' throwException False, an unbound namespace gives False and value ":local".
        Dim result As Boolean
        Dim prefix = namespaceManager.LookupPrefix(Me.namespaceName)

        If Not String.IsNullOrEmpty(prefix) Then
            value = prefix & ":" & Me.localName
            result = True

        Else
            If throwException Then
                Throw New qNameToValueConversionException(Me)

            Else
                value = ":" & Me.localName
                result = False

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' get qName from qName expression string e.g xs:decimal
    ''' </summary>
    ''' <param name="qname"></param>
    ''' <param name="value"></param>
    ''' <param name="namespacemanager"></param>
    ''' <returns></returns>
    Public Shared Function tryGet(ByRef qname As qName,
                            value As String,
                                namespacemanager As XmlNamespaceManager) As Boolean

        ' Returns True only when [get] produced an instance.
        qname = [get](value, namespacemanager)
        Return Not IsNothing(qname)

    End Function

    Public Shared Function [get](value As String,
                            namespacemanager As XmlNamespaceManager) As qName
        Dim qname As qName = Nothing
        Dim prefix As String = Nothing
        Dim id As String = Nothing

        ' Returns Nothing when the text does not split or when its prefix maps to no namespace.
        If moduleXML.qNameSplit(value, prefix, id) Then
            Dim namespaceName = namespacemanager.LookupNamespace(prefix)

            If Not String.IsNullOrEmpty(namespaceName) Then
                qname = New qName(namespaceName, id)

            End If

        End If

        Return qname

    End Function

    Public Shared Function tryGet(ByRef qName As qName,
                          xName As XName,
                          xmlNamespaceManager As XmlNamespaceManager) As Boolean

        qName = [get](xName, xmlNamespaceManager)
        Return Not IsNothing(qName)

    End Function

    Public Shared Function [get](xName As XName,
                          xmlNamespaceManager As XmlNamespaceManager) As qName

        ' The prefix is only checked for existence and is not kept; a namespace bound only as the
        ' default yields an empty prefix and so returns Nothing.
        Dim prefix = xmlNamespaceManager.LookupPrefix(xName.NamespaceName)

        If String.IsNullOrEmpty(prefix) Then
            Return Nothing

        Else
            Return New qName(xName.NamespaceName, xName.LocalName)

        End If

    End Function

    ''' <summary>
    ''' splits value into prefix and id
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="prefix"></param>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Public Shared Function split(value As String,
                          ByRef prefix As String,
                            ByRef id As String) As Boolean

        ' Splits at the first colon: "xs:decimal" gives xs and decimal with True, "a:b:c" gives a
        ' and b:c, and "decimal" gives an empty prefix, the whole text as id, and False. Empty or
        ' Nothing input returns False and leaves prefix and id unchanged.
        If Not String.IsNullOrEmpty(value) Then
            Dim pos = value.IndexOf(":")
            If pos > -1 Then
                prefix = value.Substring(0, pos)
                id = value.Substring(pos + 1)
                Return True

            Else
                prefix = ""
                id = value.Substring(pos + 1)
                Return False

            End If

        Else
            Return False
        End If

    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim qName = TryCast(obj, qName)
        ' Nothing and objects of any other type are never equal.
        If qName Is Nothing Then Return False
        Return Me.namespaceName = qName.namespaceName AndAlso Me.localName = qName.localName

    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Consistent with Equals, which treats Nothing as "". The local name must be non-null.
        Return If(Me.namespaceName, "").GetHashCode Xor Me.localName.GetHashCode

    End Function

    ''' <summary>
    ''' Joins the parts with an underscore, so namespace ns and local name p give ns_p; this is not
    ''' the prefixed form that getValue returns.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.namespaceName & "_" & Me.localName

    End Function

    ''' <summary>
    ''' Orders by namespace first and then by local name, using the culture-sensitive
    ''' String.CompareTo.
    ''' </summary>
    Public Function CompareTo(other As qName) As Integer Implements IComparable(Of qName).CompareTo
        Dim result = Me.namespaceName.CompareTo(other.namespaceName)

        If result = 0 Then
            result = Me.localName.CompareTo(other.localName)

        End If

        Return result

    End Function

End Class
