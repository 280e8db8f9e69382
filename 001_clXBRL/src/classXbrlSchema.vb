' Models one XBRL taxonomy entry schema on top of an XmlSchemaSet. load stores the entry URI,
' target namespace and namespace manager, wraps the set in a new xmlSchemaSetManager, and parses
' the entry schema's annotations into linkbase references and role types. loadConcepts builds a
' classXbrlConcepts whose dictionaries, keyed by href and by expanded name, answer the public
' tryGetConcept overloads; those overloads only consult it while state is ok, and nothing in this
' class sets state, so the caller must. loadLinkbasesAsync gathers linkbase references from the
' set, fetches each document through a retriever session or from a zip archive, and keeps it in
' dicLinkBases by absolute URI, where label merging, link lookups and validate find it. addImport
' and removeImport edit a schema's imports inside the set and then reprocess and recompile it,
' while getXmlSchema rebuilds a schema document from the stored namespace, namespaces and
' annotations.
Option Explicit On
Option Strict On

Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports libCommon

Public Class classXbrlSchema
    ''' <summary>
    ''' Lifecycle values for the taxonomy. This class only starts at empty; loading and ok are
    ''' reached solely through the public state setter.
    ''' </summary>
    Public Enum enumState
        unknown
        empty
        loading
        ok
    End Enum

    ''' <summary>
    ''' Starts at empty, so every guarded tryGetConcept throws taxonomyInvalidException, or returns
    ''' False when throwException is False, until a caller sets ok.
    ''' </summary>
    Private _state As enumState = enumState.empty
    ''' <summary>
    ''' The setter raises stateChanged only when the value really changes, so assigning ok twice
    ''' notifies listeners once.
    ''' </summary>
    Public Property state() As enumState
        Get
            Return _state
        End Get
        Set(ByVal value As enumState)
            If _state <> value Then
                _state = value
                RaiseEvent stateChanged(Me, _state)
            End If
        End Set
    End Property
    Public ReadOnly Property ok() As Boolean
        Get
            Return Me.state = enumState.ok
        End Get
    End Property


    ''' <summary>
    ''' Neither accessor keeps the schema in a field. The getter fetches it from the manager on
    ''' every call; the setter only rebuilds annotations from the given schema's top-level items.
    ''' </summary>
    Public Property xmlSchema As XmlSchema
        Get
            Dim result As XmlSchema = Nothing
            Console.WriteLine("classXbrlSchema getting:{0}", Me.uri.AbsoluteUri)

            ' The key is the URL-decoded absolute URI, so an escaped character such as %20 becomes
            ' a space. The lookup hits only if the manager stores its keys in the same decoded
            ' form; mergeDataTypes and loadConcepts look up with the undecoded AbsoluteUri
            ' instead.
            Dim key As String = WebUtility.UrlDecode(Me.uri.AbsoluteUri)

            ' A schema the manager does not hold gives Nothing.
            If Not Me.xmlSchemaSetManager.tryGetXmlSchema(result, key) Then
                ' Breaks into an attached debugger on a miss; without one the getter simply
                ' returns Nothing.
                If Debugger.IsAttached Then Stop
            End If

            Console.WriteLine("classXbrlSchema gotten:{0}", result?.SourceUri)
            Return result

        End Get
        Set(value As XmlSchema)

            ' Each assignment replaces the whole list, discarding earlier annotations and their
            ' appInfo. A Nothing value throws on value.Items.
            Me.annotations = New List(Of classAnnotation)

            Dim itemsEnumerator = value.Items.GetEnumerator()

            While itemsEnumerator.MoveNext()

                Dim schemaObject As XmlSchemaObject = itemsEnumerator.Current

                ' An exact type test, so only direct xs:annotation items count. Imports and
                ' includes live in Includes, not Items, and are not seen here.
                If schemaObject.GetType Is GetType(XmlSchemaAnnotation) Then
                    Me.annotations.Add(New classAnnotation(Me, DirectCast(schemaObject, XmlSchemaAnnotation)))
                End If

            End While

        End Set
    End Property
    ''' <summary>
    ''' A placeholder manager over no set; load replaces it. Before load, any member that reaches
    ''' xmlSchemaSet works on this empty manager.
    ''' </summary>
    Public Property xmlSchemaSetManager As New xmlSchemaSetManager(Nothing)
    Public Property xmlNamespaceManager As XmlNamespaceManager
    Public Property uri As Uri
    Public Property targetNamespace As XNamespace
    Public Property annotations As List(Of classAnnotation)
    Public Property xbrlConcepts As classXbrlConcepts

    ''' <summary>
    ''' Returns Nothing when the namespace manager has no prefix for the target namespace. It throws
    ''' if load has not set the manager or namespace.
    ''' </summary>
    Public ReadOnly Property prefix() As String
        Get
            Return xmlNamespaceManager.LookupPrefix(targetNamespace.NamespaceName)
        End Get
    End Property

    ''' <summary>
    ''' Filled by addInstanceLabels from the label linkbases; tryGetLabel reads from it.
    ''' </summary>
    Public Property labels As classXbrlTaxonomyResources = New classXbrlTaxonomyResources()
    ''' <summary>
    ''' Keyed by the linkbase's absolute URI, as written by both loadLinkbasesAsync overloads and as
    ''' expected by tryGetLinkbase.
    ''' </summary>
    Public Property dicLinkBases As Dictionary(Of String, classXbrlLinkbase) = New Dictionary(Of String, classXbrlLinkbase)

    Public Event stateChanged As EventHandler(Of enumState)

    Public schemaSetLinkbaseCount As Integer
    ''' <summary>
    ''' Stays Nothing until refreshValidationEventLog runs, so validate(False) and the event handler
    ''' need an earlier refresh.
    ''' </summary>
    Public validationEventLog As List(Of ValidationEventArgs)

    ''' <summary>
    ''' Leaves uri, targetNamespace, the namespace manager and annotations unset; load must run
    ''' before anything that reads them.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal uri As Uri, ByVal xmlSchema As XmlSchema, ByVal xmlSchemaSet As XmlSchemaSet, ByVal xmlNamespaceManager As XmlNamespaceManager)

        Me.load(uri, xmlSchema, xmlSchemaSet, xmlNamespaceManager)

    End Sub
    ''' <summary>
    ''' The order matters: the manager is built on the passed set, the set is compressed, and only
    ''' then are annotations read from the entry schema. The entry schema itself is not stored, and
    ''' later reads of xmlSchema fetch it from the set.
    ''' </summary>
    Public Sub load(ByVal uri As Uri, ByVal xmlSchema As XmlSchema, ByVal xmlSchemaSet As XmlSchemaSet, ByVal xmlNamespaceManager As XmlNamespaceManager)
        Me.uri = uri
        Me.targetNamespace = xmlSchema.TargetNamespace
        ' Each load creates a fresh manager, so a second load forgets the previous set entirely.
        Me.xmlSchemaSetManager = New xmlSchemaSetManager(xmlSchemaSet)
        Me.xmlNamespaceManager = xmlNamespaceManager

        compressXmlSchemaSet(xmlSchemaSet)
        ' Goes through the property setter, which parses the entry schema's annotations into
        ' appInfo objects.
        Me.xmlSchema = xmlSchema
    End Sub


    ''' <summary>
    ''' Replaces the import, inside the schema with namespace parentXNamespace, whose namespace maps
    ''' to prefix, then adds an import carrying newImportXmlSchema directly. Returns False, changing
    ''' nothing, when the parent is not in the set. The namespace manager is not given any new
    ''' prefix mapping here.
    ''' </summary>
    Public Function addImport(ByVal parentXNamespace As XNamespace, ByVal prefix As String, ByVal newImportXmlSchema As XmlSchema) As Boolean

        Dim result As Boolean

        Dim parentXmlSchema As XmlSchema = Nothing
        If moduleXML.tryGetSchema(parentXmlSchema, parentXNamespace.NamespaceName, Me.xmlSchemaSetManager.xmlSchemaSet) Then

            ' The import to replace is found through the prefix that the namespace manager maps to
            ' its namespace, not through the namespace itself. Entries in Includes that are not an
            ' XmlSchemaImport are skipped.
            Dim oldXmlSchemaImport = (From import In parentXmlSchema.Includes.OfType(Of XmlSchemaImport)() Where Me.xmlNamespaceManager.LookupPrefix(import.Namespace) = prefix).FirstOrDefault
            ' With no matching import the new one is simply added, so calling twice with a prefix
            ' the manager cannot resolve leaves two imports.
            If Not oldXmlSchemaImport Is Nothing Then
                parentXmlSchema.Includes.Remove(oldXmlSchemaImport)
            End If

            Dim newXmlSchemaImport As New XmlSchemaImport
            ' The import carries the schema object itself. No SchemaLocation is set, which is why
            ' listImports shows an empty location for imports added here.
            newXmlSchemaImport.Schema = newImportXmlSchema
            newXmlSchemaImport.Parent = parentXmlSchema
            newXmlSchemaImport.Namespace = newImportXmlSchema.TargetNamespace
            parentXmlSchema.Includes.Add(newXmlSchemaImport)

            ' Reprocess re-reads the edited parent inside the set and Compile rebuilds its global
            ' tables. Compile raises XmlSchemaException when the new import conflicts with
            ' existing declarations.
            Me.xmlSchemaSetManager.xmlSchemaSet.Reprocess(parentXmlSchema)
            Me.xmlSchemaSetManager.xmlSchemaSet.Compile()
            result = True

        Else

            result = False

        End If

        Return result

    End Function
    ''' <summary>
    ''' True only when the parent schema, the import for prefix, and the imported schema itself are
    ''' all found. If the imported schema is missing, the import entry stays removed from Includes
    ''' while the set is neither reprocessed nor recompiled, and the result is False.
    ''' </summary>
    Public Function removeImport(ByVal parentXNamespace As XNamespace, ByVal prefix As String) As Boolean

        Dim result As Boolean = False

        Dim parentXmlSchema As XmlSchema = Nothing
        If moduleXML.tryGetSchema(parentXmlSchema, parentXNamespace.NamespaceName, Me.xmlSchemaSetManager.xmlSchemaSet) Then

            Dim oldXmlSchemaImport = (From import In parentXmlSchema.Includes.OfType(Of XmlSchemaImport)() Where Me.xmlNamespaceManager.LookupPrefix(import.Namespace) = prefix).FirstOrDefault
            If Not oldXmlSchemaImport Is Nothing Then
                parentXmlSchema.Includes.Remove(oldXmlSchemaImport)
                Dim oldXmlSchema As XmlSchema = Nothing
                ' Looks the imported schema up by the removed import's namespace. RemoveRecursive
                ' then drops it and the schemas it imports from the set.
                If tryGetSchema(oldXmlSchema, oldXmlSchemaImport.Namespace, Me.xmlSchemaSetManager.xmlSchemaSet) Then
                    'removes the xmlSchema and its imports recursivly
                    Me.xmlSchemaSetManager.xmlSchemaSet.RemoveRecursive(oldXmlSchema)
                    Me.xmlSchemaSetManager.xmlSchemaSet.Reprocess(parentXmlSchema)
                    Me.xmlSchemaSetManager.xmlSchemaSet.Compile()
                    ' Drops the prefix mapping, so later prefix lookups for that namespace, such
                    ' as in addImport, stop matching it.
                    Me.xmlNamespaceManager.RemoveNamespace(prefix, oldXmlSchemaImport.Namespace)
                    result = True
                End If

            End If

        End If

        Return result

    End Function
    ''' <summary>
    ''' Lists only xs:import entries of the schema with that namespace; includes and redefines are
    ''' skipped. result is left as it was when the schema is not found.
    ''' </summary>
    Public Function tryGetImports(ByRef result As List(Of XmlSchemaImport), ByVal xNamespace As XNamespace) As Boolean

        Dim xmlSchema As XmlSchema = Nothing

        If tryGetSchema(xmlSchema, xNamespace.NamespaceName, Me.xmlSchemaSetManager.xmlSchemaSet) Then
            result = xmlSchema.Includes.OfType(Of XmlSchemaImport)().ToList()
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' True merges the data types of every schema in the set; False merges only the entry schema.
    ''' When the entry schema is not found under uri.AbsoluteUri, nothing is merged and no error is
    ''' raised.
    ''' </summary>
    Public Sub mergeDataTypes(ByVal mergeImporteDataTypes As Boolean)

        If mergeImporteDataTypes Then
            'merge all datatypes from imported schemas
            moduleXbrlGeneral.dataTypeRegistry.mergeSchemas(Me.xmlSchemaSetManager.xmlSchemaSet)
        Else
            'merge only datatypes of head schema
            Dim xmlSchema As XmlSchema = Nothing
            If Me.xmlSchemaSetManager.tryGetXmlSchema(xmlSchema, Me.uri.AbsoluteUri) Then
                moduleXbrlGeneral.dataTypeRegistry.mergeSchema(xmlSchema)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Merges only linkbases whose refRole equals the label linkbase-ref role, using the schema URI
    ''' as the parent for resolving their references. Linkbases must already be loaded.
    ''' </summary>
    Public Sub addInstanceLabels()
        For Each linkBase In Me.dicLinkBases.Values.Where(Function(x As classXbrlLinkbase) x.refRole = xbrlSpec.getXNamespace("roleLabelLinkbaseRef"))
            Me.labels.merge(Me.uri, linkBase)
        Next
    End Sub
    ''' <summary>
    ''' value is cleared first, so a failed lookup always leaves it Nothing.
    ''' </summary>
    Public Function tryGetLabel(ByRef value As String, href As String, Optional parentUri As Uri = Nothing, Optional order As Single = 1, Optional role As String = Nothing, Optional lang As String = Nothing, Optional strict As Boolean = True) As Boolean
        value = Nothing
        Return Me.labels.tryGetValue(value, href, parentUri, order, role, lang, strict)
    End Function

    ''' <summary>
    ''' Builds a new, uncompiled schema that is not added to the set. It carries namespaces, imports
    ''' and regenerated annotations, but no concept element declarations.
    ''' </summary>
    Public Function getXmlSchema() As XmlSchema

        'create the schema document
        Dim result As New XmlSchema
        result.AttributeFormDefault = XmlSchemaForm.Unqualified
        result.ElementFormDefault = XmlSchemaForm.Qualified
        result.SourceUri = Me.uri.AbsoluteUri
        result.TargetNamespace = Me.targetNamespace.NamespaceName

        ' Copies the namespace manager's prefixes into the new schema so that prefixed names in
        ' the annotations can be written back.
        xmlSchemaAddNamespaces(result, Me.xmlNamespaceManager)

        Me.xmlSchemaSetManager.loadImports(result, Me.uri)

        ' Each annotation's getter builds a fresh XmlSchemaAnnotation, sorting its linkbase refs
        ' and role types as a side effect.
        For Each a In Me.annotations
            result.Items.Add(a.xmlSchemaAnnotation)
        Next

        Return result

    End Function

    ''' <summary>
    ''' Depth-first: the schema's own linkbase refs come first, then those of each import the
    ''' manager holds. A schema reached along two import paths contributes its refs once per path.
    ''' </summary>
    Private Sub getLinkbaseRefs(ByRef linkbaseRefs As List(Of classAnnotation.classAppInfo.classLinkbaseRef), xmlSchema As XmlSchema)

        Dim p_xmlSchema As XmlSchema = Nothing

        linkbaseRefs.AddRange(moduleXbrlGeneral.getSchemaLinkbaseRefs(xmlSchema, xmlSchemaSetManager))

        ' Imports that the manager does not hold are skipped silently.
        For Each importUri As Uri In moduleXML.getXmlSchemaImportUris(xmlSchema)
            If Me.xmlSchemaSetManager.tryGetXmlSchema(p_xmlSchema, importUri.AbsoluteUri) Then
                getLinkbaseRefs(linkbaseRefs, p_xmlSchema)
            End If

        Next

    End Sub

    ''' <summary>
    ''' The archive entry is found by file name alone, so folders inside the zip are ignored. A
    ''' missing entry makes GetEntry return Nothing, and Open then throws.
    ''' </summary>
    Public Function getLinkbase(ByVal linkbaseUri As Uri, ByVal linkabseRefRole As String, ByVal nLink As XName, ByVal nArc As XName, ByVal nResource As XName, ByVal zipArchive As ZipArchive, ByVal saveToCache As Boolean) As classXbrlLinkbase

        ' The linkbase is the archive entry of its file name (a filing's zip holds its documents
        ' side by side, and the href resolves against the schema's address beside the zip).
        Dim zipArchiveEntry As ZipArchiveEntry = zipArchive.GetEntry(IO.Path.GetFileName(linkbaseUri.LocalPath))
        ' The request rewinds its stream, which an entry's stream cannot do, so it reads a copy.
        Dim stream As New IO.MemoryStream
        zipArchiveEntry.Open.CopyTo(stream)
        ' The copied stream's position is at its end after CopyTo. The request then parses the
        ' linkbase and builds its namespace manager, which the linkbase keeps.
        Dim request = classXmlRetriever.processXDocumentRequest(linkbaseUri, stream, saveToCache, True)
        Return New classXbrlLinkbase(linkbaseUri, linkabseRefRole, request.xDocument, nLink, nArc, nResource, request.xmlNamespaceManager)

    End Function
    ''' <summary>
    ''' key must be the linkbase's absolute URI, the form the loaders use as the dictionary key.
    ''' </summary>
    Public Function tryGetLinkbase(ByRef linkbase As classXbrlLinkbase, key As String) As Boolean
        Return Me.dicLinkBases.TryGetValue(key, linkbase)
    End Function
    ''' <summary>
    ''' Returns the first match in dictionary order; when several linkbases share a ref role, which
    ''' one comes back depends on insertion order.
    ''' </summary>
    Public Function tryGetLinkbaseByRefRole(ByRef linkbase As classXbrlLinkbase, refRole As String) As Boolean
        linkbase = Me.dicLinkBases.Values.Where(Function(item) item.refRole = refRole).FirstOrDefault
        Return Not linkbase Is Nothing
    End Function
    ''' <summary>
    ''' A snapshot list, so adding linkbases later does not change a list already returned.
    ''' </summary>
    Public Function getLinkbaseList() As List(Of classXbrlLinkbase)
        Return Me.dicLinkBases.Values.ToList()
    End Function

    ''' <summary>
    ''' Returns the first link with that role across all linkbases in dictionary order; link is left
    ''' untouched when there is no match.
    ''' </summary>
    Public Function tryGetLinkByRole(ByRef link As classXbrlLinkbase.classXbrlLink, role As String) As Boolean
        For Each linkbase In Me.dicLinkBases.Values
            For Each xbrlLink In linkbase.links
                If xbrlLink.role = role Then
                    link = xbrlLink
                    Return True
                End If
            Next
        Next
        Return False
    End Function


    ''' <summary>
    ''' Concept index for one classXbrlSchema. mergeConcepts fills two dictionaries from a schema's
    ''' global elements plus a prefix table, and the tryGetConcept overloads resolve qualified
    ''' names, hrefs and URIs against them.
    ''' </summary>
    Public Class classXbrlConcepts
        Public xbrlSchema As classXbrlSchema
        ''' <summary>
        ''' Maps a prefix to the namespace and schema path of the first schema merged under it. It
        ''' is consulted by the qualified-name lookup and by the non-strict href and URI lookups.
        ''' </summary>
        Private dicPrefix As New Dictionary(Of String, classPrefixInfo)

        Public Class classPrefixInfo
            Public Property prefix As String
            Public Property [namespace] As XNamespace
            Public Property path As String
            Public Sub New(prefix As String, [namespace] As XNamespace, path As String)
                Me.prefix = prefix
                Me.[namespace] = [namespace]
                Me.path = path
            End Sub
        End Class

        ''' <summary>
        ''' Both dictionaries are replaced by new instances on every merge, so a reference taken
        ''' before a merge keeps the old contents.
        ''' </summary>
        Public Property dicConceptByHref As Dictionary(Of String, classXbrlConcept) = New Dictionary(Of String, classXbrlConcept)
        Public Property dicConceptByXName As Dictionary(Of XName, classXbrlConcept) = New Dictionary(Of XName, classXbrlConcept)

        Public Sub New()
        End Sub

        Public Sub New(ByVal xbrlSchema As classXbrlSchema)
            Me.xbrlSchema = xbrlSchema

        End Sub

        ''' <summary>
        ''' True compresses the set and merges every schema the manager lists, each with its
        ''' namespace-manager prefix and its own SourceUri. False merges only the entry schema,
        ''' found by its undecoded absolute URI.
        ''' </summary>
        Public Sub loadConcepts(ByVal loadImportedConcepts As Boolean)

            Dim schema As XmlSchema = Nothing

            If loadImportedConcepts Then
                compressXmlSchemaSet(Me.xbrlSchema.xmlSchemaSetManager.xmlSchemaSet)
                For Each schema In Me.xbrlSchema.xmlSchemaSetManager.getSchemas
                    ' New Uri(schema.SourceUri) needs an absolute SourceUri; a relative or empty
                    ' one throws UriFormatException before anything from that schema is merged.
                    Me.mergeConcepts(schema,
                                     Me.xbrlSchema.xmlNamespaceManager.LookupPrefix(schema.TargetNamespace),
                                     schema.TargetNamespace,
                                     New Uri(schema.SourceUri),
                                     Me.xbrlSchema.uri)
                Next
            Else
                ' When the entry schema is not found under this key, no concepts load and no error
                ' is raised.
                If Me.xbrlSchema.xmlSchemaSetManager.tryGetXmlSchema(schema, Me.xbrlSchema.uri.AbsoluteUri) Then
                    Me.mergeConcepts(schema,
                                     Me.xbrlSchema.xmlNamespaceManager.LookupPrefix(Me.xbrlSchema.targetNamespace.NamespaceName),
                                     Me.xbrlSchema.targetNamespace,
                                     Me.xbrlSchema.uri)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Missing arguments are filled from the schema. The namespace comes from TargetNamespace,
        ''' the parent from the entry URI, and the schema URI from SourceUri resolved against the
        ''' parent; a prefix is guessed from the namespace when none is given. Each element is
        ''' wrapped twice, so the href entry and the name entry for one element are different
        ''' classXbrlConcept objects.
        ''' </summary>
        Private Sub mergeConcepts(_schema As XmlSchema, Optional schemaPrefix As String = Nothing, Optional schemaXNamespace As XNamespace = Nothing, Optional schemaUri As Uri = Nothing, Optional parentUri As Uri = Nothing)

            If schemaXNamespace Is Nothing _
                Then schemaXNamespace = _schema.TargetNamespace

            If parentUri Is Nothing _
                Then parentUri = xbrlSchema.uri

            If schemaUri Is Nothing _
                Then schemaUri = getUri(_schema.SourceUri, parentUri, UriKind.Absolute)

            If String.IsNullOrEmpty(schemaPrefix) _
                Then schemaPrefix = classXbrlNameManager.guessPrefix(schemaXNamespace)

            ' Key example: schema URI S and element id a_Cash give the key S#a_Cash. Elements
            ' without an id are left out of this dictionary. Elements comes from a compiled set,
            ' so an uncompiled schema contributes nothing.
            Dim dicConceptsByHref = (From xbrlConcept In
                              (From obj In _schema.Elements.Values Select New classXbrlConcept(Me, _schema, schemaPrefix, schemaUri, CType(obj, XmlSchemaElement), Me.xbrlSchema.xmlNamespaceManager))
                                     Where Not String.IsNullOrEmpty(xbrlConcept.id)
                              Select xbrlConcept).ToDictionary(Of String, classXbrlConcept)(Function(x) schemaUri.AbsoluteUri + "#" + x.id, Function(x) x)
            ' Keyed by the namespace passed in, not necessarily the schema's TargetNamespace.
            ' Elements without a name are left out.
            Dim dicConceptsByXName = (From xbrlConcept In
                              (From obj In _schema.Elements.Values Select New classXbrlConcept(Me, _schema, schemaPrefix, schemaUri, CType(obj, XmlSchemaElement), Me.xbrlSchema.xmlNamespaceManager))
                                      Where Not String.IsNullOrEmpty(xbrlConcept.name)
                              Select xbrlConcept).ToDictionary(Of XName, classXbrlConcept)(Function(x) schemaXNamespace + x.name, Function(x) x)

            ' A schema that yields no concepts registers no prefix either.
            If dicConceptsByHref.Count > 0 OrElse dicConceptsByXName.Count > 0 Then

                ' A prefix that is already registered keeps its first entry, so when two schemas
                ' share a prefix it maps to the namespace and path of the first one merged.
                If Not Me.dicPrefix.ContainsKey(schemaPrefix) Then
                    Me.dicPrefix.Add(schemaPrefix, New classPrefixInfo(schemaPrefix, _schema.TargetNamespace, schemaUri.AbsoluteUri))
                End If

                ' Union compares key-value pairs, and concepts do not override Equals, so a key
                ' merged twice appears in two distinct pairs and ToDictionary throws
                ' ArgumentException. Merging the same schema twice into one instance fails this
                ' way; classXbrlSchema.loadConcepts avoids it by starting from a new instance.
                Me.dicConceptByHref = Me.dicConceptByHref.Union(dicConceptsByHref).ToDictionary(
                    Function(x) x.Key,
                    Function(x) x.Value)

                Me.dicConceptByXName = Me.dicConceptByXName.Union(dicConceptsByXName).ToDictionary(
                    Function(x) x.Key,
                    Function(x) x.Value)

            End If

        End Sub

        Private Sub removeConcepts(href As String, Optional ByRef parentUri As Uri = Nothing, Optional strict As Boolean = True)

            Dim p_href As String
            Dim p_uri As Uri = Nothing
            If strict Then
                If tryGetUri(p_uri, href, parentUri, UriKind.Absolute, True) Then
                    href = p_uri.AbsoluteUri
                End If
            Else
                Dim prefix As String = classXbrlNameManager.guessPrefix(href, parentUri, Nothing)
                Dim prefixInfo As classPrefixInfo = Nothing
                If dicPrefix.TryGetValue(prefix, prefixInfo) Then
                    href = prefixInfo.path
                End If
            End If

            p_href = moduleXML.xmlGetHrefAddress(href)

            For Each key In (From item In Me.dicConceptByHref.Keys Where moduleXML.xmlGetHrefAddress(item) = p_href).ToArray
                Me.dicConceptByHref.Remove(key)
            Next


        End Sub
        ''' <summary>
        ''' Splits text such as abc:Cash into prefix and local name, then maps the prefix through
        ''' dicPrefix, not through the namespace manager. An unprefixed name or an unregistered
        ''' prefix gives False.
        ''' </summary>
        Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal qNameValue As String) As Boolean

            Dim prefix As String = Nothing
            Dim localName As String = Nothing
            Dim prefixInfo As classPrefixInfo = Nothing
            If qNameSplit(qNameValue, prefix, localName) _
                AndAlso Me.dicPrefix.TryGetValue(prefix, prefixInfo) Then

                ' With abc registered for namespace N, the lookup key is N + Cash.
                Dim xName As XName = prefixInfo.[namespace] + localName
                Return Me.dicConceptByXName.TryGetValue(xName, concept)

            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' An exact expanded-name lookup, unless strict is False and a name manager is supplied;
        ''' then the name is first replaced by the one the manager identifies, and kept as given if
        ''' it identifies none.
        ''' </summary>
        Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal xName As XName, Optional ByVal nameManager As classXbrlNameManager = Nothing, Optional strict As Boolean = True) As Boolean

            'set xname to identified xname
            If Not strict AndAlso Not nameManager Is Nothing Then
                Dim p_xName As XName = Nothing
                If nameManager.tryGetXNameFromXName(p_xName, xName, True) Then
                    xName = p_xName
                End If
            End If
            'getConcept and return
            Return Me.dicConceptByXName.TryGetValue(xName, concept)

        End Function

        ''' <summary>
        ''' The strict path resolves href against parentUri when tryGetUri succeeds, and otherwise
        ''' looks it up exactly as written. Neither ByRef argument is changed here.
        ''' </summary>
        Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal href As String, Optional ByRef parentUri As Uri = Nothing, Optional ByRef strict As Boolean = True) As Boolean

            Dim p_uri As Uri = Nothing

            If strict Then
                If tryGetUri(p_uri, href, parentUri, UriKind.Absolute, True) Then
                    href = p_uri.AbsoluteUri
                End If
            Else
                ' The non-strict path discards the href's own address: a registered path P and an
                ' href whose id part is a_Cash give the key P#a_Cash, as long as the guessed
                ' prefix is in dicPrefix.
                Dim prefix As String = classXbrlNameManager.guessPrefix(href, parentUri, Nothing)
                Dim prefixInfo As classPrefixInfo = Nothing
                If Me.dicPrefix.TryGetValue(prefix, prefixInfo) Then
                    href = prefixInfo.path & "#" & xmlGetHrefId(href)
                End If
            End If
            Return Me.dicConceptByHref.TryGetValue(href, concept)

        End Function

        ''' <summary>
        ''' A failed lookup throws conceptNotFoundException unless throwException is False. Only the
        ''' non-strict path rewrites the URI.
        ''' </summary>
        Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal uri As Uri, Optional ByRef strict As Boolean = True, Optional throwException As Boolean = True) As Boolean

            If Not strict Then
                Dim prefix As String = classXbrlNameManager.guessPrefix(uri, Nothing)
                Dim prefixInfo As classPrefixInfo = Nothing
                If Me.dicPrefix.TryGetValue(prefix, prefixInfo) Then
                    ' Uri.Fragment includes the leading #, so path P and fragment #a_Cash give
                    ' P#a_Cash. A relative uri makes Fragment throw InvalidOperationException.
                    uri = New Uri(prefixInfo.path & uri.Fragment)
                End If
            End If

            If Me.dicConceptByHref.TryGetValue(uri.AbsoluteUri, concept) Then
                Return True

            Else
                If throwException Then
                    Throw New conceptNotFoundException(uri)
                Else
                    Return False
                End If

            End If
        End Function

        ''' <summary>
        ''' Built from the href dictionary, so concepts without an id are absent. Keys use each
        ''' concept's own schema TargetNamespace, even when mergeConcepts was given a different
        ''' namespace; two concepts with the same expanded name make Add throw.
        ''' </summary>
        Public Function getConceptDictionaryByXName() As Dictionary(Of XName, classXbrlConcept)

            Dim result As New Dictionary(Of XName, classXbrlConcept)

            For Each concept In Me.dicConceptByHref.Values
                ' Every concept is keyed under the target namespace of the schema it was read from.
                result.Add(CType(concept.schema.TargetNamespace, XNamespace) + concept.name, concept)
            Next

            Return result

        End Function
        ''' <summary>
        ''' Counts the name-keyed dictionary only; detailed has no effect here.
        ''' </summary>
        Public Function getStats(Optional detailed As Boolean = True) As XElement

            Return New XElement("conceptCount", New XAttribute("count", Me.dicConceptByXName.Count))

        End Function
        ''' <summary>
        ''' One entry per distinct schemaUri among the href-keyed concepts, in first-seen order.
        ''' </summary>
        Public Function getUniqueUris() As List(Of Uri)
            Return (From value As classXbrlConcept In dicConceptByHref.Values Select value.schemaUri).Distinct.ToList()
        End Function

    End Class

    ''' <summary>
    ''' A new instance each time, so a reload drops every concept and prefix from the previous load.
    ''' </summary>
    Public Sub loadConcepts(Optional ByVal all As Boolean = True)
        Me.xbrlConcepts = New classXbrlConcepts(Me)
        Me.xbrlConcepts.loadConcepts(all)
    End Sub

    ''' <summary>
    ''' Answers only in state ok; in any other state it throws taxonomyInvalidException, or returns
    ''' False with concept untouched when throwException is False. In state ok it needs loadConcepts
    ''' to have run, since xbrlConcepts is otherwise Nothing.
    ''' </summary>
    Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal xName As XName, Optional ByVal nameManager As classXbrlNameManager = Nothing, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean

        If Me.state = enumState.ok Then
            Return Me.xbrlConcepts.tryGetConcept(concept, xName, nameManager, strict)
        Else
            If throwException Then
                Throw New taxonomyInvalidException(Me.state)
            End If

        End If
        Return False

    End Function
    ''' <summary>
    ''' Same state guard as the other overloads; a concept that is not found gives False even when
    ''' throwException is True.
    ''' </summary>
    Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal href As String, Optional ByRef parentUri As Uri = Nothing, Optional ByRef strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        If Me.state = enumState.ok Then
            Return Me.xbrlConcepts.tryGetConcept(concept, href, parentUri, strict)
        Else
            If throwException Then
                Throw New taxonomyInvalidException(Me.state)
            End If

        End If
        Return False

    End Function

    ''' <summary>
    ''' Passes throwException down, so with it True a missing concept throws
    ''' conceptNotFoundException rather than returning False.
    ''' </summary>
    Public Function tryGetConcept(ByRef concept As classXbrlConcept, ByVal uri As Uri, Optional ByRef strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        If Me.state = enumState.ok Then
            Return Me.xbrlConcepts.tryGetConcept(concept, uri, strict, throwException)
        Else
            If throwException Then
                Throw New taxonomyInvalidException(Me.state)
            End If
        End If
        Return False

    End Function


    Public Sub compile()
        Me.xmlSchemaSetManager.compile()
    End Sub

    Public Sub refreshValidationEventLog()
        Me.validationEventLog = New List(Of ValidationEventArgs)
    End Sub
    ''' <summary>
    ''' Validates every loaded linkbase document against the set, compiling it first if needed. The
    ''' result is True only when no event of any severity was logged, and also when there are no
    ''' linkbases. With refreshLog False, events from earlier runs still count.
    ''' </summary>
    Public Function validate(Optional refreshLog As Boolean = True) As Boolean

        If refreshLog Then
            Me.refreshValidationEventLog()
        End If

        Dim validationEventHandler As New ValidationEventHandler(AddressOf _validationEventHandler)

        'validate linkbases
        If Not Me.xmlSchemaSetManager.xmlSchemaSet.IsCompiled Then
            Me.xmlSchemaSetManager.xmlSchemaSet.Compile()
        End If
        ' Each document is validated against the set's global declarations; every event lands in
        ' validationEventLog through the handler.
        For Each linkbase In Me.dicLinkBases.Values
            linkbase.xDocument.Validate(Me.xmlSchemaSetManager.xmlSchemaSet, validationEventHandler)
        Next

        Return Me.validationEventLog.Count = 0

    End Function
    ''' <summary>
    ''' Records warnings and errors alike, which is why a warning alone makes validate return False.
    ''' </summary>
    Private Sub _validationEventHandler(sender As Object, e As ValidationEventArgs)
        Me.validationEventLog.Add(e)
    End Sub
    ''' <summary>
    ''' The fact's expanded name picks its global element declaration, and the element is validated
    ''' against that declaration alone. The result is the logger's isOk, so events the logger
    ''' already held also count.
    ''' </summary>
    Public Function validateFact(ByVal factXElement As XElement, validationEventLogger As xmlValidationEventLogger) As Boolean

        Dim xmlSchemaObject As XmlSchemaObject

        If Not Me.xmlSchemaSetManager.xmlSchemaSet.IsCompiled Then
            Me.xmlSchemaSetManager.xmlSchemaSet.Compile()
        End If

        ' XmlQualifiedName takes the local name first and the namespace second, so the pair
        ' selects a single global element.
        Dim qName As New XmlQualifiedName(factXElement.Name.LocalName, factXElement.Name.NamespaceName)
        ' A fact whose expanded name is not declared as a global element in the compiled set is
        ' validated by the manager, which reports the missing declaration.
        xmlSchemaObject = Me.xmlSchemaSetManager.xmlSchemaSet.GlobalElements(qName)
        If xmlSchemaObject Is Nothing Then Return Me.xmlSchemaSetManager.validate(factXElement, validationEventLogger)
        factXElement.Validate(xmlSchemaObject, Me.xmlSchemaSetManager.xmlSchemaSet, validationEventLogger.validationEventHandler)
        Return validationEventLogger.isOk

    End Function

    ''' <summary>
    ''' Builds a summary element. The concept and label counts are added only when those objects
    ''' exist, but uri, targetNamespace and annotations must be set, so load has to have run.
    ''' </summary>
    Public Function getStats(Optional detailed As Boolean = True) As XElement

        Dim result = <xbrlSchema/>

        If Not Me.xbrlConcepts Is Nothing Then
            result.Add(New XAttribute("conceptCount", Me.xbrlConcepts.dicConceptByXName.Count))
        End If

        If Not IsNothing(Me.labels) Then
            result.Add(New XAttribute("labelCount", Me.labels.dicResourceByKey.Count))
        End If

        result.SetAttributeValue("uri", Me.uri.ToString)
        result.SetAttributeValue("targetNamespace", Me.targetNamespace.ToString)

        ' Each annotation contributes its appInfo counts, with per-item detail when detailed is
        ' True.
        For Each a In Me.annotations
            result.Add(a.getStats(detailed))
        Next

        result.Add(Me.xmlSchemaSetManager.getStats(detailed))

        Return result

    End Function


    ''' <summary>
    ''' One tab-separated line per mapping: source URI, prefix, namespace. The schema's namespace
    ''' manager comes first, then each loaded linkbase's own manager.
    ''' </summary>
    Public Function listAllNamespaces() As String

        Dim sb = New StringBuilder
        Me.listAllNamespaces(Me.uri.AbsoluteUri, Me.xmlNamespaceManager, sb)

        If Not Me.dicLinkBases Is Nothing Then
            For Each linkBase In Me.dicLinkBases.Values
                listAllNamespaces(linkBase.uri.AbsoluteUri, linkBase.xmlNamespaceManager, sb)
            Next
        End If

        Return sb.ToString

    End Function
    ''' <summary>
    ''' The default-namespace line always comes first, even when it is empty, followed by every
    ''' mapping the scope All yields.
    ''' </summary>
    Private Sub listAllNamespaces(source As String, xmlNamespaceManager As XmlNamespaceManager, ByRef sb As StringBuilder)

        'add default namespace
        sb.AppendLine(source & vbTab & "default namespace" & vbTab & xmlNamespaceManager.DefaultNamespace)

        'add the other namespaces
        For Each namespaceItem In getNamespaceManagerNamespaces(xmlNamespaceManager, XmlNamespaceScope.All)
            sb.AppendLine(source & vbTab & namespaceItem.Key & vbTab & namespaceItem.Value)
        Next

    End Sub

    ''' <summary>
    ''' Lists namespace and schema location of each import of the schema with that namespace; the
    ''' result is an empty string when no such schema is in the set.
    ''' </summary>
    Public Function listImports(ByVal xNamespace As XNamespace) As String

        Dim sb = New StringBuilder

        Dim xmlSchema As XmlSchema = Nothing
        If moduleXML.tryGetSchema(xmlSchema, xNamespace.NamespaceName, Me.xmlSchemaSetManager.xmlSchemaSet) Then
            For Each import In xmlSchema.Includes.OfType(Of XmlSchemaImport)()
                sb.AppendLine(import.Namespace & vbTab & import.SchemaLocation)
            Next
        End If

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Keeps only the appinfo part of one xs:annotation; documentation items are dropped, so they
    ''' are lost when getXmlSchema rebuilds the schema.
    ''' </summary>
    Public Class classAnnotation

        Public schema As classXbrlSchema

        Public Property appInfo As classAppInfo

        Public Sub New(schema As classXbrlSchema, xmlSchemaAnnotation As XmlSchemaAnnotation)
            Me.schema = schema
            Me.xmlSchemaAnnotation = xmlSchemaAnnotation
        End Sub

        ''' <summary>
        ''' The getter builds a fresh annotation holding at most one appinfo, regenerated from the
        ''' parsed lists.
        ''' </summary>
        Public Property xmlSchemaAnnotation As XmlSchemaAnnotation
            Get
                Dim result As New XmlSchemaAnnotation
                If Not Me.appInfo Is Nothing Then
                    result.Items.Add(Me.appInfo.xmlSchemaAppInfo)
                End If
                Return result
            End Get
            Set(value As XmlSchemaAnnotation)

                Dim itemsEnumerator = value.Items.GetEnumerator()

                While itemsEnumerator.MoveNext

                    Dim schemaObject As XmlSchemaObject = itemsEnumerator.Current

                    ' Each appinfo item overwrites appInfo, so when an annotation holds several
                    ' only the last one survives.
                    If schemaObject.GetType() Is GetType(XmlSchemaAppInfo) Then
                        Me.appInfo = New classAppInfo(Me, DirectCast(schemaObject, XmlSchemaAppInfo))
                    End If

                End While

            End Set
        End Property
        Public Function getStats(Optional detailed As Boolean = True) As XElement
            Dim result As XElement = <annotation/>
            If Not IsNothing(Me.appInfo) Then
                result.Add(Me.appInfo.getStats(detailed))
            End If
            Return result
        End Function
        ''' <summary>
        ''' Parsed form of one xs:appinfo: its link:linkbaseRef and link:roleType children, each
        ''' tied back through annotation and schema to the schema's namespace manager.
        ''' </summary>
        Public Class classAppInfo

            Public annotation As classAnnotation
            Public Property linkbaseRefs As List(Of classLinkbaseRef)
            Public Property roleTypes As List(Of classRoleType)

            Public Sub New(annotation As classAnnotation, xmlSchemaAppInfo As XmlSchemaAppInfo)
                Me.annotation = annotation
                Me.xmlSchemaAppInfo = xmlSchemaAppInfo
            End Sub
            ''' <summary>
            ''' The getter sorts both stored lists in place, so reading it reorders linkbaseRefs and
            ''' roleTypes. Linkbase refs come first in the markup, then role types.
            ''' </summary>
            Public Property xmlSchemaAppInfo As XmlSchemaAppInfo
                Get

                    Dim result As New XmlSchemaAppInfo

                    ' Linkbase refs sort by href with a culture-sensitive String.Compare; role
                    ' types sort by definition.
                    Me.linkbaseRefs.Sort()
                    Dim linkbaseRefXmlElements As XmlNode() = (From linkbaseRef In Me.linkbaseRefs Select linkbaseRef.xmlElement).ToArray

                    Me.roleTypes.Sort()
                    Dim roleTypeXmlElements As XmlNode() = (From roleType In Me.roleTypes Select roleType.xmlElement).ToArray

                    ' Each element getter returns a new node in its own new XmlDocument, so Union
                    ' removes nothing and the markup nodes belong to separate documents.
                    result.Markup = linkbaseRefXmlElements.Union(roleTypeXmlElements).ToArray()

                    Return result

                End Get
                Set(value As XmlSchemaAppInfo)

                    Dim xmlNodes = value.Markup

                    ' Matches the literal node names link:linkbaseRef and link:roleType, so
                    ' children written under any other prefix for the link namespace are ignored.
                    Me.linkbaseRefs = (From node In xmlNodes Where node.Name = "link:linkbaseRef" Select New classLinkbaseRef(Me, DirectCast(node, XmlElement))).ToList
                    Me.roleTypes = (From node In xmlNodes Where node.Name = "link:roleType" Select New classRoleType(Me, DirectCast(node, XmlElement))).ToList

                End Set
            End Property

            Public Shared Function getNode(ByVal xmlDocument As XmlDocument, ByVal prefix As String, ByVal namespaceUri As String) As XmlNode
                Return xmlDocument.CreateNode(XmlNodeType.Element, prefix, namespaceUri)
            End Function


            ''' <summary>
            ''' Both lists are always set by the setter, so the counts are safe to read after
            ''' construction; detailed adds one element per ref and per role type.
            ''' </summary>
            Public Function getStats(Optional detailed As Boolean = True) As XElement
                Dim result As New XElement("appInfo",
               New XAttribute("linkbaseRefCount", Me.linkbaseRefs.Count),
               New XAttribute("roleTypeCount", Me.roleTypes.Count)
               )
                If detailed Then

                    result.Add(New XElement("linkbaseRefs", (From linkbaseRef In linkbaseRefs Select linkbaseRefStats = linkbaseRef.getStats())))
                    result.Add(New XElement("roleTypes", (From roleType In roleTypes Select roleTypeStats = roleType.getStats())))

                End If
                Return result
            End Function

            ''' <summary>
            ''' One link:linkbaseRef. The appInfo constructor reads attribute names through the
            ''' schema's prefixes and keeps href as written. The two parentUri constructors read the
            ''' literal xlink: and xml: names and store href as an absolute URI.
            ''' </summary>
            Public Class classLinkbaseRef
                Implements IComparable(Of classLinkbaseRef)

                Public linkbase As classXbrlLinkbase
                Public appInfo As classAppInfo
                Public Property arcRole As String
                Public Property href As String
                Public Property base As String
                Public Property role As String
                Public Property type As String

                ''' <summary>
                ''' Builds a detached element under the schema's prefixes. type is always written as
                ''' simple, whatever the stored value.
                ''' </summary>
                Public Property xmlElement As XmlElement
                    Get

                        Dim xmlDocument As New XmlDocument
                        Dim xmlPrefixLinkbaseRef As String = Me.appInfo.annotation.schema.xmlNamespaceManager.LookupPrefix(xbrlSpec.link.NamespaceName)
                        Dim xmlPrefixXml As String = Me.appInfo.annotation.schema.xmlNamespaceManager.LookupPrefix(xbrlSpec.xml.NamespaceName)
                        Dim xmlPrefixXlink As String = Me.appInfo.annotation.schema.xmlNamespaceManager.LookupPrefix(xbrlSpec.xlink.NamespaceName)

                        Dim xmlNode As XmlNode = xmlDocument.CreateNode(XmlNodeType.Element, xmlPrefixLinkbaseRef, "linkbaseRef", xbrlSpec.link.NamespaceName)
                        xmlNode.appendXmlAttribute(xmlPrefixXlink, "arcrole", xbrlSpec.xlink.NamespaceName, Me.arcRole, xmlDocument)
                        xmlNode.appendXmlAttribute(xmlPrefixXlink, "href", xbrlSpec.xlink.NamespaceName, Me.href, xmlDocument)
                        xmlNode.appendXmlAttribute(xmlPrefixXml, "base", xbrlSpec.xml.NamespaceName, Me.base, xmlDocument, False)
                        xmlNode.appendXmlAttribute(xmlPrefixXlink, "role", xbrlSpec.xlink.NamespaceName, Me.role, xmlDocument, False)
                        xmlNode.appendXmlAttribute(xmlPrefixXlink, "type", xbrlSpec.xlink.NamespaceName, "simple", xmlDocument)

                        Return DirectCast(xmlNode, XmlElement)

                    End Get
                    Set(value As XmlElement)

                        Dim xmlPrefixXlink As String = Me.appInfo.annotation.schema.xmlNamespaceManager.LookupPrefix(xbrlSpec.xlink.NamespaceName)
                        Dim xmlPrefixXml As String = Me.appInfo.annotation.schema.xmlNamespaceManager.LookupPrefix(xbrlSpec.xml.NamespaceName)
                        ' Attribute names are built from the schema's prefixes: xlink mapped to
                        ' xlink gives xlink:href. A namespace with no prefix yields Nothing, and
                        ' the name then becomes just :href.
                        Me.arcRole = value.xmlGetAttributeString(xmlPrefixXlink + ":arcrole")
                        Me.href = value.xmlGetAttributeString(xmlPrefixXlink + ":href")
                        Me.base = value.xmlGetAttributeString(xmlPrefixXml + ":base", "", False)
                        Me.role = value.xmlGetAttributeString(xmlPrefixXlink + ":role", "", False)
                        Me.type = value.xmlGetAttributeString(xmlPrefixXlink + ":type")

                    End Set
                End Property
                Public Sub New(appinfo As classAppInfo, xmlElement As XmlElement)
                    Me.appInfo = appinfo
                    Me.xmlElement = xmlElement
                End Sub
                Public Sub New(parentUri As Uri, xmlElement As XmlElement)
                    Me.arcRole = xmlElement.xmlGetAttributeString("xlink:arcrole")
                    Me.href = xmlElement.xmlGetAttributeString("xlink:href")
                    Me.base = xmlElement.xmlGetAttributeString("xml:base", "", False)
                    Me.role = xmlElement.xmlGetAttributeString("xlink:role", "", False)
                    Me.type = xmlElement.xmlGetAttributeString("xlink:type")

                    ' xml:base is used only when no parent is given, and it must be absolute, or
                    ' New Uri throws UriFormatException.
                    If (parentUri Is Nothing AndAlso Not String.IsNullOrEmpty(Me.base)) Then
                        parentUri = New Uri(Me.base)
                    End If

                    ' href is resolved against the chosen parent and stored absolute, so later
                    ' comparisons and Equals see full URIs.
                    Dim uri As Uri = getUri(Me.href, parentUri)
                    Me.href = uri.AbsoluteUri
                End Sub
                Public Sub New(parentUri As Uri, xmlNode As XmlNode)
                    Me.arcRole = xmlNode.xmlGetAttributeString("xlink:arcrole")
                    Me.href = xmlNode.xmlGetAttributeString("xlink:href")
                    Me.base = xmlNode.xmlGetAttributeString("xml:base", "", False)
                    Me.role = xmlNode.xmlGetAttributeString("xlink:role", "", False)
                    Me.type = xmlNode.xmlGetAttributeString("xlink:type")

                    If (parentUri Is Nothing AndAlso Not String.IsNullOrEmpty(Me.base)) Then
                        parentUri = New Uri(Me.base)
                    End If

                    Dim uri As Uri = getUri(Me.href, parentUri)
                    Me.href = uri.AbsoluteUri
                End Sub

                Public Overrides Function ToString() As String
                    Return Me.href
                End Function

                ''' <summary>
                ''' Orders by href only, with a culture-sensitive comparison; this is the order the
                ''' appInfo getter sorts into.
                ''' </summary>
                Public Overloads Function CompareTo(other As classLinkbaseRef) As Integer Implements IComparable(Of classLinkbaseRef).CompareTo
                    Return String.Compare(Me.href, other.href)
                End Function

                ''' <summary>
                ''' base is ignored, so two refs differing only in xml:base count as equal;
                ''' GetHashCode uses the same four fields, which keeps the two consistent.
                ''' </summary>
                Public Overrides Function Equals(obj As Object) As Boolean

                    Dim other = TryCast(obj, classLinkbaseRef)
                    If other Is Nothing Then Return False
                    Return String.Equals(Me.arcRole, other.arcRole) AndAlso
                        String.Equals(Me.href, other.href) AndAlso
                        String.Equals(Me.role, other.role) AndAlso
                        String.Equals(Me.type, other.type)

                End Function
                ''' <summary>
                ''' Needs arcRole, href, role and type all set; a Nothing field throws
                ''' NullReferenceException.
                ''' </summary>
                Public Overrides Function GetHashCode() As Integer
                    Return Me.arcRole.GetHashCode Xor Me.href.GetHashCode Xor Me.role.GetHashCode Xor Me.type.GetHashCode
                End Function

                ''' <summary>
                ''' XAttribute rejects a Nothing value, so all five fields must be set.
                ''' </summary>
                Public Function getStats() As XElement
                    Return New XElement("linkbaseRef",
                                        New XAttribute("arcrole", Me.arcRole),
                                        New XAttribute("href", Me.href),
                                        New XAttribute("base", Me.base),
                                        New XAttribute("role", Me.role),
                                        New XAttribute("type", Me.type))
                End Function

            End Class

            ''' <summary>
            ''' One link:roleType: id, roleURI, its definition and the element names it may be used
            ''' on, stored as qualified names resolved through the schema's namespace manager.
            ''' </summary>
            Public Class classRoleType
                Implements IComparable(Of classRoleType)

                Public appInfo As classAppInfo
                Public Property id As String
                Public Property roleURI As String
                Public Property definition As String
                Public Property usedOns As List(Of XmlQualifiedName)

                Public Property xmlElement As XmlElement
                    Get

                        Dim xmlDocument As New XmlDocument
                        Dim xmlPrefixLink As String = Me.appInfo.annotation.schema.xmlNamespaceManager.LookupPrefix(xbrlSpec.link.NamespaceName)

                        Dim xmlNode As XmlNode = xmlDocument.CreateNode(XmlNodeType.Element, xmlPrefixLink, "roleType", xbrlSpec.link.NamespaceName)
                        ' id and roleURI are written unqualified, matching how the setter reads
                        ' them.
                        xmlNode.appendXmlAttribute(Nothing, "id", Nothing, Me.id, xmlDocument)
                        xmlNode.appendXmlAttribute(Nothing, "roleURI", Nothing, Me.roleURI, xmlDocument)

                        'add the definition
                        Dim definitionNode As XmlNode = xmlDocument.CreateNode(XmlNodeType.Element, xmlPrefixLink, "definition", xbrlSpec.link.NamespaceName)
                        definitionNode.InnerText = Me.definition
                        xmlNode.AppendChild(definitionNode)

                        'add the usedOns
                        For Each usedon In Me.usedOns
                            Dim usedOnNode As XmlNode = xmlDocument.CreateNode(XmlNodeType.Element, xmlPrefixLink, "usedOn", xbrlSpec.link.NamespaceName)
                            ' Each usedOn name is turned back into prefixed text through the
                            ' schema's namespace manager.
                            usedOnNode.InnerText = moduleXbrlGeneral.getXmlQualifiedNameValue(usedon, Me.appInfo.annotation.schema.xmlNamespaceManager, True)
                            xmlNode.AppendChild(usedOnNode)
                        Next

                        Return DirectCast(xmlNode, XmlElement)

                    End Get
                    Set(value As XmlElement)
                        Me.id = value.xmlGetAttributeString("id")
                        Me.roleURI = value.xmlGetAttributeString("roleURI")

                        ' SelectNodes resolves link: through the schema's namespace manager and
                        ' throws XPathException when that manager defines no link prefix.
                        Dim definitionNodes = value.SelectNodes("link:definition", Me.appInfo.annotation.schema.xmlNamespaceManager)
                        ' Only the first definition is kept; without one, definition stays
                        ' Nothing.
                        If definitionNodes.Count > 0 Then
                            Me.definition = definitionNodes(0).InnerText
                        End If

                        Me.usedOns = New List(Of XmlQualifiedName)
                        For Each node As XmlNode In value.SelectNodes("link:usedOn", Me.appInfo.annotation.schema.xmlNamespaceManager)
                            Dim usedOn As XmlQualifiedName = Nothing
                            ' usedOn texts that cannot be resolved to a qualified name are
                            ' dropped.
                            If moduleXML.tryGetXmlQualifiedName(usedOn, node.InnerText, Me.appInfo.annotation.schema.xmlNamespaceManager) Then
                                Me.usedOns.Add(usedOn)
                            End If
                        Next

                    End Set
                End Property
                Public Sub New(appinfo As classAppInfo, xmlElement As XmlElement)
                    Me.appInfo = appinfo
                    Me.xmlElement = xmlElement
                End Sub

                ''' <summary>
                ''' Orders role types by definition text using the shared alphanumeric comparator;
                ''' this is the order the appInfo getter sorts into.
                ''' </summary>
                Public Overloads Function CompareTo(other As classRoleType) As Integer Implements IComparable(Of classRoleType).CompareTo
                    Return globalAlphanumComparator.Compare(Me.definition, other.definition)
                End Function

                Public Function getStats() As XElement
                    Return New XElement("roleType",
                                        New XAttribute("id", id),
                                        New XAttribute("roleURI", roleURI),
                                        New XAttribute("definition", definition),
                                        New XElement("usedOns", (From usedOn In usedOns Select New XElement("usedOn", usedOn.ToString)))
                                        )
                End Function
            End Class

        End Class

    End Class


    ''' <summary>
    ''' Flattened copy of one global element declaration: name, id, nillable, abstract, substitution
    ''' group, type name, and the XBRL periodType and balance attributes.
    ''' </summary>
    Public Class classXbrlConcept

        Public xbrlConcepts As classXbrlConcepts
        Public Property schema As XmlSchema
        Public Property prefix As String
        Public Property schemaUri As Uri
        Public Property name As String
        Public Property id As String
        Public Property isNillable As Boolean
        Public Property substitutionGroup As XmlQualifiedName
        Public Property type As XmlQualifiedName
        Public Property periodType As String
        Public Property isAbstract As Boolean
        Public Property balance As String
        Public ReadOnly Property typeCode As TypeCode
            Get
                Throw New MissingFieldException
            End Get
        End Property

        ''' <summary>
        ''' periodType and balance are found by comparing each unhandled attribute's qualified name,
        ''' as written in the schema, with prefixed text built from the namespace manager. An
        ''' attribute written under a different prefix for the xbrli namespace is not picked up.
        ''' </summary>
        Public Sub setXmlSchemaElement(xe As System.Xml.Schema.XmlSchemaElement, xmlNamespaceManager As XmlNamespaceManager)

            Me.name = xe.Name
            Me.id = xe.Id
            Me.isNillable = xe.IsNillable
            Me.substitutionGroup = xe.SubstitutionGroup
            Me.isAbstract = xe.IsAbstract
            Dim qNamePeriodType As String = moduleXbrlGeneral.getXmlQualifiedNameValue(xbrlSpec.xbrli + "periodType", xmlNamespaceManager, False)
            Dim qNameBalance As String = moduleXbrlGeneral.getXmlQualifiedNameValue(xbrlSpec.xbrli + "balance", xmlNamespaceManager, False)
            ' SchemaTypeName is the type as declared; an element with an anonymous type gets an
            ' empty qualified name.
            Me.type = xe.SchemaTypeName

            If Not xe.UnhandledAttributes Is Nothing Then
                For Each xa In xe.UnhandledAttributes
                    Select Case xa.Name
                        Case qNamePeriodType
                            Me.periodType = xa.Value

                        Case qNameBalance
                            Me.balance = xa.Value

                    End Select
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds a new declaration from the stored fields, writing the xbrli attributes under the
        ''' prefix the namespace manager gives for that namespace.
        ''' </summary>
        Public Function getXmlSchemaElement(xmlNamespaceManager As XmlNamespaceManager) As XmlSchemaElement

            Dim xmlDocument As New XmlDocument
            Dim xmlPrefix As String = xmlNamespaceManager.LookupPrefix(xbrlSpec.xbrli.NamespaceName)

            Dim conceptElement As New XmlSchemaElement
            conceptElement.Name = Me.name
            conceptElement.Id = Me.id
            conceptElement.IsNillable = Me.isNillable
            conceptElement.SubstitutionGroup = Me.substitutionGroup
            conceptElement.IsAbstract = Me.isAbstract

            With conceptElement
                .UnhandledAttributes.appendXmlAttribute(xmlPrefix, "periodType", xbrlSpec.xbrli.NamespaceName, Me.periodType, xmlDocument, False)
                ' balance is written only when set, since most concepts carry none.
                If Not String.IsNullOrEmpty(Me.balance) Then
                    .UnhandledAttributes.appendXmlAttribute(xmlPrefix, "balance", xbrlSpec.xbrli.NamespaceName, Me.balance, xmlDocument)
                End If
            End With

            Return conceptElement

        End Function
        Public Sub New()

        End Sub
        Public Sub New(ByVal xbrlConcepts As classXbrlConcepts, ByVal schema As XmlSchema, ByVal prefix As String, ByVal schemaUri As Uri, ByVal xmlSchemaElement As XmlSchemaElement, ByVal xmlNamespaceManager As XmlNamespaceManager)
            Me.xbrlConcepts = xbrlConcepts
            Me.schema = schema
            Me.prefix = prefix
            Me.schemaUri = schemaUri
            Me.setXmlSchemaElement(xmlSchemaElement, xmlNamespaceManager)
        End Sub

        Public Function getXName() As XName
            ' Uses the target namespace of the schema the concept was read from.
            Return CType(Me.schema.TargetNamespace, XNamespace) + Me.name

        End Function
        ''' <summary>
        ''' Uses SourceUri as stored, which can differ from the href-dictionary key built from the
        ''' schemaUri given at merge time.
        ''' </summary>
        Public Function getHref() As String
            Return Me.schema.SourceUri & "#" & Me.id
        End Function
        Public Function getUri(parentUri As Uri) As Uri
            ' The concept's own schema, so a dei or us-gaap concept gets its taxonomy's address.
            Return (New UriBuilder(moduleSysGeneral.getUri(Me.schema.SourceUri, parentUri)) With {.Fragment = Me.id}).Uri
        End Function

        Public Overrides Function ToString() As String
            Return Me.name
        End Function
        Public Shared Function getDataType(ByVal concept As classXbrlConcept) As Type

            Return Nothing

        End Function

    End Class


    ''' <summary>
    ''' Chooses which refs to load: all takes every ref in the set. Otherwise, with no schema given,
    ''' only the entry schema's own refs, found by target namespace; with a schema given, that
    ''' schema's refs and its imports' refs. Linkbases are fetched one after another and stored by
    ''' absolute URI, a later one with the same URI replacing the earlier. Entries from earlier
    ''' calls are kept, fetch failures propagate, and the result is always True.
    ''' </summary>
    Public Async Function loadLinkbasesAsync(ByVal session As classXmlRetriever, ByVal saveToCache As Boolean, Optional ByVal all As Boolean = True, Optional ByVal xmlSchema As XmlSchema = Nothing) As Task(Of Boolean)

        Dim linkbaseRefs As List(Of classAnnotation.classAppInfo.classLinkbaseRef)

        If all Then
            linkbaseRefs = moduleXbrlGeneral.getSchemaSetLinkbaseRefs(Me.xmlSchemaSetManager, Nothing, True)
        ElseIf IsNothing(xmlSchema) Then
            ' The entry schema is looked up by target namespace here, unlike the URI-keyed lookups
            ' elsewhere; when it is not found, nothing is loaded and the call still succeeds.
            If Me.xmlSchemaSetManager.tryGetXmlSchema(xmlSchema, Me.targetNamespace) Then
                linkbaseRefs = moduleXbrlGeneral.getSchemaLinkbaseRefs(xmlSchema, Me.xmlSchemaSetManager)
            Else
                linkbaseRefs = New List(Of classAnnotation.classAppInfo.classLinkbaseRef)
            End If
        Else
            linkbaseRefs = New List(Of classAnnotation.classAppInfo.classLinkbaseRef)
            Me.getLinkbaseRefs(linkbaseRefs, xmlSchema)
        End If

        For Each linkbaseRef In linkbaseRefs
            Dim linkbaseUri As Uri = getUri(linkbaseRef.href, Nothing, UriKind.Absolute, True)
            Dim nLink As XName = Nothing
            Dim nArc As XName = Nothing
            Dim nResource As XName = Nothing
            ' The ref's role selects the link, arc and resource element names the linkbase parser
            ' expects.
            moduleXBRLSpecification.setLinkbaseXNames(linkbaseRef.role, nLink, nArc, nResource)
            Dim linkbase As classXbrlLinkbase = Await Me.getLinkbaseAsync(linkbaseUri, linkbaseRef.role, nLink, nArc, nResource, session, saveToCache)
            If Me.dicLinkBases Is Nothing Then
                Me.dicLinkBases = New Dictionary(Of String, classXbrlLinkbase)
            End If
            ' Keyed by the linkbase's own URI rather than by the ref's href text.
            Me.dicLinkBases(linkbase.uri.AbsoluteUri) = linkbase
        Next

        Return True

    End Function

    ''' <summary>
    ''' Same selection and storage as the session overload, but every linkbase is read from the
    ''' archive. Since nothing is awaited, the whole load runs synchronously on the caller's thread
    ''' and returns an already completed task.
    ''' </summary>
    Public Async Function loadLinkbasesAsync(ByVal zipArchive As ZipArchive, ByVal saveToCache As Boolean, Optional ByVal all As Boolean = True, Optional ByVal xmlSchema As XmlSchema = Nothing) As Task(Of Boolean)

        Dim linkbaseRefs As List(Of classAnnotation.classAppInfo.classLinkbaseRef)

        If all Then
            linkbaseRefs = moduleXbrlGeneral.getSchemaSetLinkbaseRefs(Me.xmlSchemaSetManager, Nothing, True)
        ElseIf IsNothing(xmlSchema) Then
            If Me.xmlSchemaSetManager.tryGetXmlSchema(xmlSchema, Me.targetNamespace) Then
                linkbaseRefs = moduleXbrlGeneral.getSchemaLinkbaseRefs(xmlSchema, Me.xmlSchemaSetManager)
            Else
                linkbaseRefs = New List(Of classAnnotation.classAppInfo.classLinkbaseRef)
            End If
        Else
            linkbaseRefs = New List(Of classAnnotation.classAppInfo.classLinkbaseRef)
            Me.getLinkbaseRefs(linkbaseRefs, xmlSchema)
        End If

        For Each linkbaseRef In linkbaseRefs
            Dim linkbaseUri As Uri = getUri(linkbaseRef.href, Nothing, UriKind.Absolute, True)
            Dim nLink As XName = Nothing
            Dim nArc As XName = Nothing
            Dim nResource As XName = Nothing
            moduleXBRLSpecification.setLinkbaseXNames(linkbaseRef.role, nLink, nArc, nResource)
            Dim linkbase As classXbrlLinkbase = Me.getLinkbase(linkbaseUri, linkbaseRef.role, nLink, nArc, nResource, zipArchive, saveToCache)
            If Me.dicLinkBases Is Nothing Then
                Me.dicLinkBases = New Dictionary(Of String, classXbrlLinkbase)
            End If
            Me.dicLinkBases(linkbase.uri.AbsoluteUri) = linkbase
        Next

        Return True

    End Function

    ''' <summary>
    ''' Requests the document through the session, whose cache is also written when saveToCache is
    ''' True, and parses it as a linkbase with the namespace manager the request built.
    ''' </summary>
    Public Async Function getLinkbaseAsync(ByVal linkbaseUri As Uri, ByVal linkabseRefRole As String, ByVal nLink As XName, ByVal nArc As XName, ByVal nResource As XName, ByVal session As classXmlRetriever, ByVal saveToCache As Boolean) As Task(Of classXbrlLinkbase)

        Dim request As classXmlRetriever.classXDocumentRequest = Await session.processXDocumentRequest(linkbaseUri, saveToCache, True)
        Return New classXbrlLinkbase(linkbaseUri, linkabseRefRole, request.xDocument, nLink, nArc, nResource, request.xmlNamespaceManager)

    End Function

End Class
