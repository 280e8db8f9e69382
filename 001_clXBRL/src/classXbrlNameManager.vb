' Keeps a two-way mapping between XML namespace prefixes, namespace names and schema locations for
' XBRL documents. Each entry is one classItem, shared by three concurrent dictionaries that index
' it by prefix, by namespace and by uri. Entries come from the three defaults that clear seeds,
' from the serialized XElement form, from the imports of an XmlSchema, or from the namespace
' declarations of XDocuments. In the last case an unknown namespace gets its prefix from the
' host-and-path heuristic in guessPrefix. The tryGet functions translate between prefixes,
' namespaces, uris, hrefs and qualified names, and their non-strict variants fall back to the
' guessed prefix when an exact key is missing.
Imports System.Collections.Concurrent
Imports libCommon
Imports libCommon.moduleExtensions
Imports libCommon.moduleSysDebug
Imports libCommon.moduleSysGeneral
Imports System.Xml.Linq
Imports System.Xml
Imports libCommon.moduleXML

Public Class classXbrlNameManager
    ''' <summary>
    ''' One prefix, namespace and schema uri triple. The same instance is stored in each dictionary
    ''' it was added to, so changing one of its properties, as addOrUpdate does, is seen through
    ''' every index that holds it.
    ''' </summary>
    Public Class classItem
        Implements IEqualityComparer(Of classItem)

        Public Property prefix As String
        Public Property xNamespace As XNamespace
        Public Property uri As Uri

        Sub New(prefix As String, xNamespace As XNamespace, Optional uri As Uri = Nothing)
            Me.prefix = prefix
            Me.xNamespace = xNamespace
            Me.uri = uri
        End Sub

        ''' <summary>
        ''' Shallow copy: the new item holds the same XNamespace and Uri references and is not
        ''' placed in any dictionary.
        ''' </summary>
        Public Function clone() As classItem
            Return New classItem(prefix, xNamespace, uri)
        End Function

        Public Overrides Function ToString() As String
            Return "prefix:" & Me.prefix &
                " namespace:" & Me.xNamespace.NamespaceName &
                " uri:" & uriToString(Me.uri)
        End Function

        ''' <summary>
        ''' Two items are equal only when prefix, namespace and uri all match.
        ''' </summary>
        Public Overloads Function Equals(x As classItem, y As classItem) As Boolean Implements IEqualityComparer(Of classItem).Equals
            Return x.prefix = y.prefix AndAlso x.xNamespace = y.xNamespace AndAlso x.uri = y.uri
        End Function

        ''' <summary>
        ''' Delegates to the instance override below, so the comparer and the item itself agree on
        ''' one hash.
        ''' </summary>
        Public Overloads Function GetHashCode(obj As classItem) As Integer Implements IEqualityComparer(Of classItem).GetHashCode
            Return obj.GetHashCode
        End Function

        ''' <summary>
        ''' XORs the hashes of the three fields, so items with equal fields get equal hashes.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return prefix.GetHashCode Xor xNamespace.GetHashCode Xor uri.GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Keyed by prefix. The xElement getter and xmlnsAttributes read only this index, so it decides
    ''' which entries are serialized.
    ''' </summary>
    Private dicPrefix As ConcurrentDictionary(Of String, classItem)
    ''' <summary>
    ''' Keyed by namespace. It drives imports and toStrings, and the merge overloads check it before
    ''' creating a new item.
    ''' </summary>
    Private dicXNamespace As ConcurrentDictionary(Of XNamespace, classItem)
    ''' <summary>
    ''' Keyed by schema uri. It holds only items whose uri is set, because a Nothing key cannot be
    ''' stored.
    ''' </summary>
    Private dicUri As ConcurrentDictionary(Of Uri, classItem)

    ''' <summary>
    ''' Yields one xmlns declaration per prefix key, pointing at that item's namespace name.
    ''' </summary>
    ReadOnly Property xmlnsAttributes As IEnumerable(Of XAttribute)
        Get
            Return From pair In dicPrefix Select New XAttribute(xbrlSpec.xmlns + pair.Key, pair.Value.xNamespace.NamespaceName)
        End Get
    End Property

    ''' <summary>
    ''' Yields one xsd import per namespace-indexed item, carrying its namespace and the absolute
    ''' form of its schema uri.
    ''' </summary>
    ReadOnly Property [imports] As IEnumerable(Of XElement)
        Get
            Return From pair In dicXNamespace Select New XElement(xbrlSpec.xsd + "import",
                New XAttribute("namespace", pair.Value.xNamespace.NamespaceName),
                New XAttribute("schemaLocation", pair.Value.uri.AbsoluteUri))
        End Get
    End Property

    ''' <summary>
    ''' The serialized form is an element whose children each carry prefix, namespace and uri
    ''' attributes. The getter writes one child per prefix key, and the setter reads them back.
    ''' </summary>
    Public Property xElement As XElement
        Set(value As XElement)
            ' Resets to the three seeded defaults first, so a loaded entry with a default's prefix
            ' replaces that default in dicPrefix through the indexer.
            Me.clear()
            If IsNothing(value) Then
                Return
            End If
            ' Every child element is read as an entry, whatever its name. Namespace and uri are
            ' indexed only when present, but the prefix is always used as a key, so it must be
            ' set.
            For Each xeEntry As XElement In value.Elements
                Dim prefix As String = xmlGetAttributeString(xeEntry.Attribute("prefix"))
                Dim namespaceValue As XNamespace = xmlGetAttributeXNamespace(xeEntry.Attribute("namespace"))
                Dim uri As Uri = xmlGetAttributeUri(xeEntry.Attribute("uri"))
                Dim item = New classItem(prefix, namespaceValue, uri)
                dicPrefix(prefix) = item

                If Not IsNothing(namespaceValue) Then
                    dicXNamespace(namespaceValue) = item
                End If

                If Not IsNothing(uri) Then
                    dicUri(uri) = item
                End If

            Next
        End Set
        Get
            Dim xe As New XElement(applicationNamespace + "xbrlNamespaceManager")
            For Each pair In Me.dicPrefix
                Dim xeEntry As New XElement(applicationNamespace + "entry")
                xmlSetAttributeString(xeEntry, "prefix", pair.Value.prefix)
                xmlSetAttributeXNamespace(xeEntry, "namespace", pair.Value.xNamespace)
                xmlSetAttributeUri(xeEntry, "uri", pair.Value.uri)
                xe.Add(xeEntry)
            Next
            Return xe
        End Get
    End Property

    ''' <summary>
    ''' Given Nothing, the manager holds only the three defaults that clear seeds.
    ''' </summary>
    Public Sub New(xElement As XElement)
        Me.xElement = xElement
    End Sub

    ''' <summary>
    ''' Starts from the seeded defaults, then adds the schema's imports.
    ''' </summary>
    Sub New(xmlSchema As Xml.Schema.XmlSchema)
        Me.clear()
        Me.merge(xmlSchema)
    End Sub

    ''' <summary>
    ''' Replaces the dictionaries rather than emptying them. It then seeds the xsd, xlink and dei
    ''' entries, each with the uri that xbrlSpec gives for that prefix.
    ''' </summary>
    Sub clear()
        Me.dicPrefix = New ConcurrentDictionary(Of String, classItem)
        Me.dicXNamespace = New ConcurrentDictionary(Of XNamespace, classItem)
        Me.dicUri = New ConcurrentDictionary(Of Uri, classItem)
        add("xsd", xbrlSpec.xsd, xbrlSpec.getUri("xsd"))
        add("xlink", xbrlSpec.xlink, xbrlSpec.getUri("xlink"))
        add("dei", xbrlSpec.dei, xbrlSpec.getUri("dei"))
    End Sub

    ''' <summary>
    ''' Each TryAdd runs independently and its failure is ignored. When a key is already present,
    ''' that dictionary keeps its old item while the others receive the new one. A Nothing argument
    ''' makes TryAdd throw ArgumentNullException.
    ''' </summary>
    Public Sub add(prefix As String, xNamespace As XNamespace, uri As Uri)
        Dim item = New classItem(prefix, xNamespace, uri)
        dicPrefix.TryAdd(prefix, item)
        dicXNamespace.TryAdd(xNamespace, item)
        dicUri.TryAdd(uri, item)
    End Sub

    ''' <summary>
    ''' When the prefix exists, the item is updated in place. For each of namespace and uri that
    ''' differs, it refuses a value already held by any entry, drops the old key, sets the shared
    ''' item and re-indexes it. The prefix itself never changes. A namespace change is kept even if
    ''' the uri step throws afterwards.
    ''' </summary>
    Public Sub addOrUpdate(prefix As String, xNamespace As XNamespace, uri As Uri)
        Dim item As classItem = Nothing
        Dim oldXNamespace As XNamespace
        Dim oldUri As Uri

        If dicPrefix.TryGetValue(prefix, item) Then
            oldXNamespace = item.xNamespace
            oldUri = item.uri

            If Not Object.Equals(oldXNamespace, xNamespace) Then
                If dicXNamespace.ContainsKey(xNamespace) Then Throw New Exception("new xNamespace already exists in dictionary")
                ' An unset old value was never indexed, so there is nothing to remove.
                If oldXNamespace IsNot Nothing AndAlso Not dicXNamespace.TryRemove(oldXNamespace, Nothing) Then Throw New Exception("old xNamespace can't be removed")
                item.xNamespace = xNamespace
                If Not dicXNamespace.TryAdd(xNamespace, item) Then Throw New Exception("new xNamespace can't be added")
            End If

            If Not Object.Equals(oldUri, uri) Then
                If dicUri.ContainsKey(uri) Then Throw New Exception("new uri already exists in dictionary")
                If oldUri IsNot Nothing AndAlso Not dicUri.TryRemove(oldUri, Nothing) Then Throw New Exception("old uri can't be removed")
                item.uri = uri
                If Not dicUri.TryAdd(uri, item) Then Throw New Exception("new uri can't be added")
            End If

        Else
            ' An unknown prefix is handled like add: keys that are already taken are silently
            ' skipped.
            item = New classItem(prefix, xNamespace, uri)
            dicPrefix.TryAdd(prefix, item)
            dicXNamespace.TryAdd(xNamespace, item)
            dicUri.TryAdd(uri, item)
        End If
    End Sub

    ''' <summary>
    ''' Imports carry both a namespace and a location, so they alone feed merge(ns, uri).
    ''' </summary>
    Private Sub merge(xmlSchema As Xml.Schema.XmlSchema)
        Dim importEnumerator As Xml.Schema.XmlSchemaObjectEnumerator = xmlSchema.Includes.GetEnumerator
        While importEnumerator.MoveNext
            ' An include or redefine in Includes is skipped.
            If Not TypeOf importEnumerator.Current Is Xml.Schema.XmlSchemaImport Then Continue While
            Dim xmlSchemaImport As Xml.Schema.XmlSchemaImport = CType(importEnumerator.Current, Xml.Schema.XmlSchemaImport)
            Dim ns As XNamespace = xmlSchemaImport.Namespace
            ' schemaLocation is resolved against the schema's SourceUri, so SourceUri must be set.
            ' For example, a location b.xsd in a schema at path /dir/a.xsd gives /dir/b.xsd on the
            ' same host.
            Dim uri As New Uri(New Uri(xmlSchema.SourceUri), xmlSchemaImport.SchemaLocation)
            merge(ns, uri)
        End While

        Dim definedNamespaces() As XmlQualifiedName = xmlSchema.Namespaces.ToArray
        For Each definedNamespace In definedNamespaces
            Dim ns As XNamespace = definedNamespace.Namespace
            If Not dicXNamespace.ContainsKey(ns) Then
            End If
        Next

    End Sub

    ''' <summary>
    ''' Registers every namespace declared in each document. Nothing documents are skipped, and
    ''' namespaces that are already known are left unchanged.
    ''' </summary>
    Public Sub merge(ParamArray xDocuments() As XDocument)
        For Each xDocument As XDocument In xDocuments
            If xDocument Is Nothing Then Continue For
            For Each namespaceAttribute In getXDocumentNamespaceAttributes(xDocument)
                merge(CType(namespaceAttribute.Value, XNamespace))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds an unknown namespace under its guessed prefix with no uri; merge(ns, uri) can fill the
    ''' uri later. If two namespaces guess the same prefix, the second one throws. This happens, for
    ''' example, with paths ending in the same last segment on a host outside the fasb, sec and
    ''' xbrl.org cases.
    ''' </summary>
    Private Sub merge(xNamespace As XNamespace)
        If Not dicXNamespace.ContainsKey(xNamespace) Then
            Dim prefix As String = guessPrefix(xNamespace)
            Dim item As New classItem(prefix, xNamespace, Nothing)
            If debugOn(enumDebugFlags.nameManager) Then Console.WriteLine("new NamespaceManager item:{0}", item.ToString)
            If Not dicPrefix.TryAdd(prefix, item) Then Throw New xmlNameManagerAddItemException("prefix", prefix)
            If Not dicXNamespace.TryAdd(xNamespace, item) Then Throw New xmlNameManagerAddItemException("xNamespace", xNamespace.NamespaceName)
        End If
    End Sub

    ''' <summary>
    ''' Registers an imported namespace together with its schema location.
    ''' </summary>
    Private Sub merge(xNamespace As XNamespace, uri As Uri)
        Dim item As classItem = Nothing
        If dicXNamespace.TryGetValue(xNamespace, item) Then
            ' A different uri already stored for this namespace raises the mismatch exception; the
            ' same one again (dei, which clear adds, imported by a filing's schema) is kept.
            If item.uri Is Nothing Then
                item.uri = uri
                If Not dicUri.TryAdd(uri, item) Then Throw New xmlNameManagerAddItemException("uri", uri.AbsoluteUri)
                If debugOn(enumDebugFlags.nameManager) Then Console.WriteLine("updating NamespaceManager uri:{0}", item.ToString)
            ElseIf item.uri <> uri Then
                Throw New xmlNameManagerUriMissmatchException(item.uri, uri)
            End If

        Else
            ' A new namespace gets a guessed prefix. The three adds run in order, so a failure on
            ' the uri leaves the prefix and namespace entries in place.
            Dim prefix As String = guessPrefix(xNamespace)
            item = New classItem(prefix, xNamespace, uri)
            If debugOn(enumDebugFlags.nameManager) Then Console.WriteLine("new NamespaceManager item:{0}", item.ToString)
            If Not dicPrefix.TryAdd(prefix, item) Then Throw New xmlNameManagerAddItemException("prefix", prefix)
            If Not dicXNamespace.TryAdd(xNamespace, item) Then Throw New xmlNameManagerAddItemException("xNamespace", xNamespace.NamespaceName)
            If Not dicUri.TryAdd(uri, item) Then Throw New xmlNameManagerAddItemException("uri", uri.AbsoluteUri)
        End If
    End Sub

#Region "TRYVALIDATE"


    ''' <summary>
    ''' Checks that a prefix is known and that its namespace and/or uri are set. With throwException
    ''' on, any missing part throws, so True means every requested part is present. With it off, the
    ''' return value comes from the last enabled check, and it is False when neither check is
    ''' enabled.
    ''' </summary>
    Function validatePrefix(prefix As String, Optional validateXNamespace As Boolean = True, Optional validateUri As Boolean = True, Optional throwException As Boolean = True) As Boolean
        Dim item As classItem = Nothing
        Dim result As Boolean = False
        If dicPrefix.TryGetValue(prefix, item) Then
            If validateXNamespace Then
                If IsNothing(item.xNamespace) Then
                    If throwException Then Throw New prefixConversionException(prefix)
                    result = False
                Else
                    result = True
                End If
            End If
            If validateUri Then
                If IsNothing(item.uri) Then
                    If throwException Then Throw New prefixConversionException(prefix)
                    result = False
                Else
                    result = True
                End If
            End If
        Else
            If throwException Then Throw New prefixNotFoundException(prefix)
            result = False
        End If
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Builds a tab-separated listing with one line per namespace-indexed item; the third column is
    ''' empty when the uri is unset.
    ''' </summary>
    Function toStrings() As String
        Dim sb As New Text.StringBuilder

        For Each item In Me.dicXNamespace.Values
            Dim uri As String = ""
            If Not item.uri Is Nothing Then uri = item.uri.AbsoluteUri
            sb.AppendLine(item.prefix & vbTab & item.xNamespace.NamespaceName & vbTab & uri)
        Next

        Return sb.ToString
    End Function

#Region "TRYGET"

#Region "PREFIX"

    ''' <summary>
    ''' Tries an exact uri lookup first. With strict off, it falls back to tryGuessPrefix, which
    ''' succeeds only if the heuristic prefix of the uri is a key of this manager.
    ''' </summary>
    Function tryGetPrefixByUri(ByRef prefix As String, uri As Uri, Optional strict As Boolean = True, Optional throwException As Boolean = False) As Boolean
        Dim item As classItem = Nothing
        If Me.dicUri.TryGetValue(uri, item) Then
            prefix = item.prefix
            Return True
        Else
            If Not strict Then
                If tryGuessPrefix(prefix, uri) Then Return True
            End If
            If throwException Then Throw New UriNotFoundException(uri)
            Return False
        End If
    End Function

    Public Function tryGetPrefixByXNamespace(ByRef prefix As String, xNamespace As XNamespace, Optional throwException As Boolean = False) As Boolean
        Dim item As classItem = Nothing
        If dicXNamespace.TryGetValue(xNamespace, item) Then
            prefix = item.prefix
            Return True
        Else
            If throwException Then Throw New xNamespaceNotFoundException(xNamespace)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Non-strict mode maps an unknown namespace to the one stored under its guessed prefix and
    ''' returns that prefix. For example, an unknown namespace whose path guesses aaa yields aaa
    ''' whenever aaa is already registered, even for a different namespace.
    ''' </summary>
    Public Function tryGetPrefixByXNamespace(ByRef prefix As String, xNamespace As XNamespace, strict As Boolean, Optional throwException As Boolean = False) As Boolean
        Dim success As Boolean = False
        Dim item As classItem = Nothing

        If strict Then
            If dicXNamespace.TryGetValue(xNamespace, item) Then
                prefix = item.prefix
                success = True
            Else
                If throwException Then Throw New xNamespaceNotFoundException(xNamespace)
            End If
        Else
            Dim xNamespaceNew As XNamespace = Nothing
            If tryGetXNamespaceByXNamespace(xNamespaceNew, xNamespace, throwException) Then
                If tryGetPrefixByXNamespace(prefix, xNamespaceNew, throwException) Then
                    success = True
                Else
                    If throwException Then Throw New xNamespaceNotFoundException(xNamespaceNew)
                End If
            Else
                If throwException Then Throw New xNamespaceNotFoundException(xNamespace)
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' The href is made absolute by moduleSysGeneral.tryGetUri using parenturi, then looked up by
    ''' uri.
    ''' </summary>
    Public Function tryGetPrefixByHref(ByRef prefix As String, href As String, Optional parenturi As Uri = Nothing, Optional strict As Boolean = True, Optional throwException As Boolean = False) As Boolean
        Dim uri As Uri = Nothing
        If moduleSysGeneral.tryGetUri(uri, href, parenturi, UriKind.Absolute, throwException) Then
            Return tryGetPrefixByUri(prefix, uri, strict, throwException)
        Else
            Return False
        End If
    End Function

#End Region

#Region "XNAMESPACE"
    ''' <summary>
    ''' Returns the namespace itself when it is known. Otherwise it returns the namespace registered
    ''' under its guessed prefix, which may differ from the source. For the guess, the namespace
    ''' name is parsed as an absolute Uri, so a name that is not one throws UriFormatException.
    ''' </summary>
    Public Function tryGetXNamespaceByXNamespace(ByRef xNamespace As XNamespace, sourceXNamespace As XNamespace, Optional throwException As Boolean = True) As Boolean
        If dicXNamespace.ContainsKey(sourceXNamespace) Then
            xNamespace = sourceXNamespace
            Return True
        Else
            Dim prefix As String = guessPrefix(sourceXNamespace)
            Return tryGetXNamespaceByPrefix(xNamespace, prefix, throwException)
        End If
    End Function

    ''' <summary>
    ''' A Nothing or empty prefix counts as not found. The returned namespace can be Nothing when
    ''' the xElement setter stored an entry without one.
    ''' </summary>
    Public Function tryGetXNamespaceByPrefix(ByRef xNamespace As XNamespace, prefix As String, Optional throwException As Boolean = True) As Boolean
        Dim item As classItem = Nothing
        If Not String.IsNullOrEmpty(prefix) AndAlso dicPrefix.TryGetValue(prefix, item) Then
            xNamespace = item.xNamespace
            Return True
        Else
            If throwException Then Throw New prefixNotFoundException(prefix)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Strict mode is an exact uri lookup. Non-strict mode goes through the uri's guessed prefix;
    ''' when that guess fails without throwing, execution reaches the end of the function and VB
    ''' returns the default False.
    ''' </summary>
    Function tryGetXNamespaceByUri(ByRef xNamespace As XNamespace, uri As Uri, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        Dim item As classItem = Nothing

        If dicUri.TryGetValue(uri, item) Then
            xNamespace = item.xNamespace
            Return True
        Else
            If strict Then
                If throwException Then Throw New UriNotFoundException(uri)
                Return False
            Else
                Dim prefix As String = Nothing
                If tryGetPrefixByUri(prefix, uri, strict, throwException) Then
                    If dicPrefix.TryGetValue(prefix, item) Then
                        xNamespace = item.xNamespace
                        Return True
                    Else
                        If throwException Then Throw New UriNotFoundException(uri)
                        Return False
                    End If
                End If
            End If
        End If
    End Function

#End Region

#Region "XBRLNAME"

    ''' <summary>
    ''' Resolves href to an absolute uri, optionally remaps it through the non-strict tryGetUri,
    ''' then looks the item up by exact uri. A miss in that final lookup returns False rather than
    ''' throwing.
    ''' </summary>
    Public Function tryGetItemByXbrlName(ByRef item As classItem, href As String, Optional parentUri As Uri = Nothing, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        Dim uri As Uri = Nothing
        If moduleSysGeneral.tryGetUri(uri, href, parentUri, UriKind.Absolute, throwException) Then
            If Not strict Then
                If Not tryGetUri(uri, uri, throwException) Then Return False
            End If
            Return dicUri.TryGetValue(uri, item)
        Else
            If throwException Then Throw New hrefNotFoundException(href)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Follows the same steps as tryGetItemByXbrlName.
    ''' </summary>
    Public Function tryGetItemByHref(ByRef item As classItem, href As String, Optional parentUri As Uri = Nothing, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        Dim uri As Uri = Nothing
        If moduleSysGeneral.tryGetUri(uri, href, parentUri, UriKind.Absolute, throwException) Then
            If Not strict Then
                If Not tryGetUri(uri, uri, throwException) Then Return False
            End If
            Return dicUri.TryGetValue(uri, item)
        Else
            If throwException Then Throw New hrefNotFoundException(href)
            Return False
        End If
    End Function

#End Region

#Region "URI"
    ''' <summary>
    ''' Strict mode reports whether the resolved uri is registered and still hands back the resolved
    ''' uri. Non-strict mode replaces it through the overload that remaps by guessed prefix.
    ''' </summary>
    Public Function tryGetUri(ByRef uri As Uri, href As String, Optional parentUri As Uri = Nothing, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        If moduleSysGeneral.tryGetUri(uri, href, parentUri, UriKind.Absolute, throwException) Then
            If strict Then
                Return dicUri.ContainsKey(uri)
            Else
                Return tryGetUri(uri, uri, throwException)
            End If
        Else
            If throwException Then Throw New hrefNotFoundException(href)
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds the schema uri for a prefix, with id as the fragment, so id abc gives the item's uri
    ''' ending in #abc. With parentUri, the result is made relative to it, so a parent in the same
    ''' directory as b.xsd gives b.xsd#abc.
    ''' </summary>
    Public Function tryGetUri(ByRef uri As Uri, prefix As String, Optional id As String = "", Optional parentUri As Uri = Nothing, Optional throwException As Boolean = True) As Boolean
        Dim item As classItem = Nothing
        If dicPrefix.TryGetValue(prefix, item) Then
            Dim uriBuilder As New UriBuilder(item.uri)
            If Not String.IsNullOrEmpty(id) Then uriBuilder.Fragment = id
            If parentUri Is Nothing Then
                uri = uriBuilder.Uri
            Else
                uri = parentUri.MakeRelativeUri(uriBuilder.Uri)
            End If
            Return True
        Else
            If throwException Then Throw New prefixNotFoundException(prefix)
            Return False
        End If
    End Function

    ''' <summary>
    ''' A registered uri is returned unchanged. Otherwise it finds the item under the uri's guessed
    ''' prefix and checks that both uris agree on being files. It then keeps the scheme, host and
    ''' fragment of the passed uri and takes the item's path. For example, an input at
    ''' /copy/x.xsd#id whose guess matches an item at /schemas/x.xsd becomes /schemas/x.xsd#id. The
    ''' builder starts from the ByRef uri, which callers in this class pass equal to strictUri.
    ''' </summary>
    Function tryGetUri(ByRef uri As Uri, strictUri As Uri, Optional throwException As Boolean = True) As Boolean
        Dim success As Boolean = False
        If dicUri.ContainsKey(strictUri) Then
            uri = strictUri
            success = True
        Else
            Dim prefix As String = Nothing
            If tryGetPrefixByUri(prefix, strictUri, False, throwException) Then
                Dim item As classItem = Nothing
                If Me.dicPrefix.TryGetValue(prefix, item) Then
                    If item.uri.IsFile = strictUri.IsFile Then
                        Dim uriBuilder As New UriBuilder(uri)
                        uriBuilder.Path = item.uri.AbsolutePath
                        uri = uriBuilder.Uri
                        success = True
                    Else
                        If throwException Then Throw New uriIsFileMissmatchException(strictUri, item.uri)
                    End If
                Else
                    If throwException Then Throw New prefixNotFoundException(prefix)
                End If
            End If
        End If
        Return success
    End Function

    ''' <summary>
    ''' Returns True with a Nothing uri when the prefix exists but no location was recorded, as for
    ''' namespaces merged from documents.
    ''' </summary>
    Function tryGetUriByPrefix(ByRef uri As Uri, prefix As String, Optional throwException As Boolean = True) As Boolean
        Dim item As classItem = Nothing
        If Me.dicPrefix.TryGetValue(prefix, item) Then
            uri = item.uri
            Return True
        Else
            If throwException Then Throw New prefixNotFoundException(prefix)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns False for an unknown namespace without throwing, whatever throwException says. As
    ''' with tryGetUriByPrefix, the uri can come back as Nothing.
    ''' </summary>
    Function tryGetUriByXNamespace(ByRef uri As Uri, xNamespace As XNamespace, Optional throwException As Boolean = True) As Boolean
        Dim item As classItem = Nothing
        If Me.dicXNamespace.TryGetValue(xNamespace, item) Then
            uri = item.uri
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region "GUESS"
    ''' <summary>
    ''' Asks nameManager first, with an exact uri lookup that does not throw, and otherwise uses the
    ''' heuristic. In that case success needs the guessed prefix to be a key of this instance, not
    ''' of nameManager.
    ''' </summary>
    Public Function tryGuessPrefix(ByRef prefix As String, uri As Uri, Optional nameManager As classXbrlNameManager = Nothing) As Boolean
        Dim success As Boolean
        If Not nameManager Is Nothing AndAlso nameManager.tryGetPrefixByUri(prefix, uri, True, False) Then
            success = True
        Else
            prefix = guessPrefix(uri, nameManager)
            success = dicPrefix.ContainsKey(prefix)
        End If
        Return success
    End Function

    ''' <summary>
    ''' Unlike the Uri overload, success is True once a prefix has been guessed, whether or not this
    ''' instance holds it.
    ''' </summary>
    Public Function tryGuessPrefix(ByRef prefix As String, xNamespace As XNamespace, Optional nameManager As classXbrlNameManager = Nothing) As Boolean
        Dim success As Boolean

        If Not nameManager Is Nothing AndAlso nameManager.tryGetPrefixByXNamespace(prefix, xNamespace, False) Then
            success = True
        Else
            prefix = guessPrefix(New Uri(xNamespace.NamespaceName), nameManager)
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' Resolves href to an absolute uri, throwing on failure, and guesses from that.
    ''' </summary>
    Public Shared Function guessPrefix(href As String, Optional parentUri As Uri = Nothing, Optional nameManager As classXbrlNameManager = Nothing) As String
        Return guessPrefix(getUri(href, parentUri, UriKind.Absolute, True), nameManager)
    End Function

    Public Shared Function guessPrefix(xNamespace As XNamespace, Optional nameManager As classXbrlNameManager = Nothing) As String
        Dim prefix As String = Nothing
        If Not nameManager Is Nothing AndAlso nameManager.tryGetPrefixByXNamespace(prefix, xNamespace, False) Then
            Return prefix
        Else
            Return guessPrefix(New Uri(xNamespace.NamespaceName), nameManager)
        End If
    End Function

    ''' <summary>
    ''' Guesses from host and path, after an optional exact lookup in nameManager. The path is split
    ''' on slashes, so /aaa/bbb gives an empty segment, aaa and bbb. The fasb and sec hosts take the
    ''' first real segment, aaa, while xbrl.org and any other host take the last, bbb. A path ending
    ''' in a slash therefore gives an empty prefix for the latter hosts.
    ''' </summary>
    Public Shared Function guessPrefix(uri As Uri, Optional nameManager As classXbrlNameManager = Nothing) As String
        Dim prefix As String = Nothing
        If Not nameManager Is Nothing AndAlso nameManager.tryGetPrefixByUri(prefix, uri) Then
            Return prefix
        Else
            Dim pathSegments As String() = uri.AbsolutePath.Split("/"c)
            Select Case uri.Host
                Case "fasb.org", "xbrl.fasb.org", "xbrl.sec.gov"
                    If pathSegments.Count > 0 Then prefix = pathSegments(1)
                Case "www.xbrl.org", "xbrl.org"
                    If pathSegments.Count >= 2 Then prefix = pathSegments(pathSegments.Count - 1)
                Case Else
                    prefix = pathSegments(pathSegments.Count - 1)
            End Select
            Return prefix
        End If
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Returns the string form of tryGetUri's result, relative when parentUri is given.
    ''' </summary>
    Function tryGetHrefValue(ByRef hrefValue As String, prefix As String, Optional id As String = Nothing, Optional parentUri As Uri = Nothing, Optional throwException As Boolean = True) As Boolean
        Dim uri As Uri = Nothing
        If tryGetUri(uri, prefix, id, parentUri, throwException) Then
            hrefValue = uri.ToString
            Return True
        Else
            If throwException Then Throw New prefixNotFoundException(prefix)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds an href from the namespace name and the local name, only for a registered namespace.
    ''' The namespace name itself becomes the address, not its schema uri.
    ''' </summary>
    Function tryGetHref(ByRef href As classHref, qName As qName, Optional throwException As Boolean = True) As Boolean
        Dim xNamespace As XNamespace = qName.namespaceName
        If dicXNamespace.ContainsKey(xNamespace) Then
            href = New classHref(xNamespace.NamespaceName, qName.localName)
            Return True
        Else
            Return False
        End If
    End Function


#Region "TryGetQNAME"
    ''' <summary>
    ''' Splits a prefixed value and resolves its prefix with the default throwing lookup, so an
    ''' unknown prefix throws instead of returning False.
    ''' </summary>
    Public Function tryGetXmlQualifiedName(ByRef xmlQualifiedName As XmlQualifiedName, value As String) As Boolean
        Dim prefix As String = Nothing
        Dim localname As String = Nothing
        Dim xNamespace As XNamespace = Nothing
        If qNameSplit(value, prefix, localname) AndAlso tryGetXNamespaceByPrefix(xNamespace, prefix) Then
            xmlQualifiedName = New XmlQualifiedName(localname, xNamespace.NamespaceName)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Does no lookup: the XName is built directly from the qName, whether or not its namespace is
    ''' registered.
    ''' </summary>
    Public Function getXName(qName As qName) As XName
        Return CType(qName.namespaceName, XNamespace) + qName.localName
    End Function

    ''' <summary>
    ''' Resolves the prefix to its registered namespace and attaches the local name.
    ''' </summary>
    Public Function tryGetXName(ByRef xName As XName, prefix As String, localName As String, Optional throwException As Boolean = True) As Boolean
        Dim xNamespace As XNamespace = Nothing
        If tryGetXNamespaceByPrefix(xNamespace, prefix, throwException) Then
            xName = xNamespace + localName
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A known namespace returns the same XName. Otherwise the local name is moved to the namespace
    ''' stored under the guessed prefix.
    ''' </summary>
    Public Function tryGetXNameFromXName(ByRef xName As XName, sourceXName As XName, Optional throwException As Boolean = True) As Boolean
        If dicXNamespace.ContainsKey(sourceXName.Namespace) Then
            xName = sourceXName
            Return True
        Else
            Dim xNamespace As XNamespace = Nothing
            ' An unresolvable namespace fails the lookup, and throwException decides below.
            If tryGetXNamespaceByXNamespace(xNamespace, sourceXName.Namespace, False) Then
                xName = xNamespace + sourceXName.LocalName
                Return True
            Else
                If throwException Then Throw New xNamespaceConversionException(sourceXName.Namespace)
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' The prefix lookup is asked to throw, so an unknown prefix throws whatever throwException
    ''' says; only a failed split returns False.
    ''' </summary>
    Public Function tryGetXNameFromQNameValue(ByRef xName As XName, value As String, Optional throwException As Boolean = True) As Boolean
        Dim prefix As String = Nothing
        Dim localName As String = Nothing
        Dim xNamespace As XNamespace = Nothing
        If qNameSplit(value, prefix, localName) AndAlso tryGetXNamespaceByPrefix(xNamespace, prefix, True) Then
            xName = xNamespace + localName
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves the prefix the same way as tryGetXNameFromQNameValue and gives a qName of the
    ''' resolved namespace name.
    ''' </summary>
    Public Function tryGetQName(ByRef qName As qName, value As String) As Boolean
        Dim prefix As String = Nothing
        Dim localName As String = Nothing
        Dim xNamespace As XNamespace = Nothing
        If qNameSplit(value, prefix, localName) AndAlso tryGetXNamespaceByPrefix(xNamespace, prefix, True) Then
            qName = New qName(xNamespace.NamespaceName, localName)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function tryGetQName(ByRef qName As qName, href As classHref) As Boolean
        Dim xNamespace As XNamespace = Nothing
        ' The qName is built from the namespace name of the href's uri and the href id.
        If Me.tryGetXNamespaceByUri(xNamespace, New Uri(href.address), True, False) Then
            qName = New qName(xNamespace.NamespaceName, href.id)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The namespace must be registered. The prefix found serves only as that check, and the qName
    ''' keeps the XName's own namespace and local name.
    ''' </summary>
    Public Function tryGetQName(ByRef qName As qName, xName As XName) As Boolean
        Dim prefix As String = Nothing
        If tryGetPrefixByXNamespace(prefix, xName.Namespace, False) Then
            qName = New qName(xName.NamespaceName, xName.LocalName)
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    ''' <summary>
    ''' Renders prefix:localName with the prefix registered for the namespace. For example, the
    ''' seeded xsd namespace with local name string gives xsd:string.
    ''' </summary>
    Function tryGetQNameValue(ByRef value As String, qName As qName) As Boolean
        Dim prefix As String = Nothing
        If tryGetPrefixByXNamespace(prefix, qName.namespaceName, False) Then
            value = prefix & ":" & qName.localName
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gives the same declarations as xmlnsAttributes, but built with XNamespace.Xmlns and each
    ''' item's own prefix.
    ''' </summary>
    Public Function getXmlnsAttributes() As IEnumerable(Of XAttribute)
        Return From item In dicPrefix.Values Select New XAttribute(XNamespace.Xmlns + item.prefix, item.xNamespace.NamespaceName)
    End Function


    ''' <summary>
    ''' Two uris count as equal when the heuristic alone gives them the same prefix. For example,
    ''' fasb paths /aaa/x and /aaa/y both give aaa.
    ''' </summary>
    Function looseEquals(x As Uri, y As Uri) As Boolean
        Return Object.Equals(guessPrefix(x), guessPrefix(y))
    End Function

End Class
