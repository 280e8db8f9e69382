' Collects stateless helpers that move application values into and out of LINQ to XML elements and
' attributes, resolve prefixed names through namespace managers or prefix dictionaries, and walk
' the imports of an XmlSchemaSet. The reading helpers fall back to a caller's default when the
' node is missing. The writing helpers remove or omit the node when the value equals a chosen
' "null" value, so default values are left out of the output. Most reader/writer pairs share a
' text form: colours as '#' plus ARGB hex, dates as yyyy-MM-dd, fonts as comma lists, rectangles
' as 'x, y, w, h', cell padding in twips, and 'INF' for positive infinity. Qualified-name helpers
' split at the first colon, so text with no colon is a bare local name. Schema URI helpers resolve
' each import location against its schema's SourceUri, and compressXmlSchemaSet can first clear
' blank and repeated sources from the set.
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Xml
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports FarPoint.Win.Spread
Imports libCommon.bitChecker

Public Module moduleXML

    ''' <summary>
    ''' XDocument.Parse("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?><root/>")
    ''' </summary>
    ''' <returns></returns>
    Public Function getDefaultXDocument(Optional xnRoot As XName = Nothing) As XDocument
        ' Builds a document with a version 1.0, UTF-8, standalone declaration and one empty root
        ' element. With no name given, the root is the unqualified 'root'; a name such as
        ' {ns}config yields that namespaced root instead.
        Dim xdoc As XDocument = New XDocument(New XDeclaration("1.0", "UTF-8", "yes"))
        If IsNothing(xnRoot) Then
            xnRoot = "root"
        End If
        xdoc.Add(
            New XElement(xnRoot))
        Return xdoc
    End Function

    ''' <summary>
    ''' Gives a printable form for messages. Nothing becomes the marker {missing}, an absolute URI
    ''' gives its escaped AbsoluteUri, and a relative one gives the text it was built from, because
    ''' AbsoluteUri throws on relative URIs.
    ''' </summary>
    Public Function uriToString(uri As System.Uri) As String
        If uri Is Nothing Then
            Return "{missing}"
        Else
            If uri.IsAbsoluteUri Then
                Return uri.AbsoluteUri
            End If
        End If
        Return uri.OriginalString
    End Function

    Public Function tryGetHref() As String

    End Function

    ''' <summary>
    ''' Removes every schema whose SourceUri is Nothing or empty, since VB's = treats the two alike.
    ''' It also removes every later schema whose SourceUri repeats an earlier one, keeping the
    ''' first; e.g. sources a, '', a, b leave a and b. The URI helpers below build Uri objects from
    ''' SourceUri, so running this first keeps them from meeting blank sources.
    ''' </summary>
    Public Sub compressXmlSchemaSet(ByRef xmlSchemaSet As XmlSchemaSet)
        Dim removeList As New ArrayList
        Dim arInputSchema(xmlSchemaSet.Schemas.Count - 1) As XmlSchema
        ' Removals are collected during the scan and applied only afterwards, so the indexes being
        ' compared stay valid while the set is walked.
        xmlSchemaSet.Schemas.CopyTo(arInputSchema, 0)
        For i As Integer = 0 To arInputSchema.Count - 1
            If arInputSchema(i).SourceUri = String.Empty Then
                removeList.Add(arInputSchema(i))
            Else
                For j = i + 1 To (arInputSchema.Count - 1)
                    If arInputSchema(i).SourceUri = arInputSchema(j).SourceUri Then
                        removeList.Add(arInputSchema(j))
                    End If
                Next j
            End If
        Next i
        For Each schema As XmlSchema In removeList
            xmlSchemaSet.Remove(schema)
        Next schema
    End Sub

    ''' <summary>
    ''' Lists, for each schema in the set, the absolute URI of every xs:import it declares, formed
    ''' by resolving SchemaLocation against that schema's own SourceUri. For example, a schema at
    ''' .../dir/a.xsd importing ../lib/b.xsd yields .../lib/b.xsd. Repeats are kept, so two schemas
    ''' importing the same file give two entries.
    ''' </summary>
    Public Function getXmlSchemaSetImportUris(ByVal xmlSchemSet As XmlSchemaSet) As List(Of System.Uri)
        Dim dic As New List(Of System.Uri)
        For Each schema As XmlSchema In xmlSchemSet.Schemas
            Dim [eNum] As XmlSchemaObjectEnumerator = schema.Includes.GetEnumerator
            While [eNum].MoveNext
                ' An xs:include or xs:redefine in Includes is skipped.
                If Not TypeOf [eNum].Current Is XmlSchemaImport Then Continue While
                Dim schemaImport As XmlSchemaImport = CType([eNum].Current, XmlSchemaImport)
                ' Each SourceUri must be an absolute URI, or the Uri constructors throw.
                Dim importUri As New System.Uri(New System.Uri(schema.SourceUri), schemaImport.SchemaLocation)
                dic.Add(importUri)
            End While
        Next
        Return dic
    End Function

    ''' <summary>
    ''' Same resolution as getXmlSchemaSetImportUris, restricted to the imports of one schema.
    ''' </summary>
    Public Function getXmlSchemaImportUris(ByVal schema As XmlSchema) As List(Of System.Uri)
        Dim dic As New List(Of System.Uri)
        Dim [eNum] As XmlSchemaObjectEnumerator = schema.Includes.GetEnumerator
        While [eNum].MoveNext
            If Not TypeOf [eNum].Current Is XmlSchemaImport Then Continue While
            Dim schemaImport As XmlSchemaImport = CType([eNum].Current, XmlSchemaImport)
            Dim importUri As New System.Uri(New System.Uri(schema.SourceUri), schemaImport.SchemaLocation)
            dic.Add(importUri)
        End While
        Return dic
    End Function

    ''' <summary>
    ''' Returns each schema's SourceUri as a Uri in set order. A blank SourceUri (which
    ''' compressXmlSchemaSet removes) or a relative one makes the Uri constructor throw.
    ''' </summary>
    Public Function getXmlSchemaSetUris(ByVal xmlSchemaSet As XmlSchemaSet) As List(Of System.Uri)
        Dim dic As New List(Of System.Uri)
        For Each schema As XmlSchema In xmlSchemaSet.Schemas
            dic.Add(New System.Uri(schema.SourceUri))
        Next
        Return dic
    End Function

    ''' <summary>
    ''' Maps each imported namespace to one resolved location. When several schemas import the same
    ''' namespace, the first one met in set order wins and later locations are dropped, so the
    ''' result holds at most one URI per namespace.
    ''' </summary>
    Public Function getXmlSchemaSetImportUrisDictionary(ByVal xmlSchemSet As XmlSchemaSet) As Dictionary(Of XNamespace, System.Uri)
        Dim dic As New Dictionary(Of XNamespace, System.Uri)
        For Each schema As XmlSchema In xmlSchemSet.Schemas
            Dim [eNum] As XmlSchemaObjectEnumerator = schema.Includes.GetEnumerator
            While [eNum].MoveNext
                If Not TypeOf [eNum].Current Is XmlSchemaImport Then Continue While
                Dim schemaImport As XmlSchemaImport = CType([eNum].Current, XmlSchemaImport)
                Dim importNamespace As XNamespace = schemaImport.Namespace
                Dim importUri As New System.Uri(New System.Uri(schema.SourceUri), schemaImport.SchemaLocation)
                If Not dic.ContainsKey(importNamespace) Then
                    dic.Add(importNamespace, importUri)
                End If
            End While
        Next
        Return dic
    End Function

    ''' <summary>
    ''' Collects the namespace attribute of each xs:import in declaration order, with repeats kept.
    ''' </summary>
    Public Function getXmlSchemaImportNamespaces(ByVal schema As XmlSchema) As List(Of String)
        Dim importNamespaces As New List(Of String)
        Dim [eNum] As XmlSchemaObjectEnumerator = schema.Includes.GetEnumerator
        While [eNum].MoveNext
            If Not TypeOf [eNum].Current Is XmlSchemaImport Then Continue While
            Dim schemaImport As XmlSchemaImport = CType([eNum].Current, XmlSchemaImport)
            importNamespaces.Add(schemaImport.Namespace)
        End While
        Return importNamespaces
    End Function

    ''' <summary>
    ''' Puts one line per import, 'location&lt;TAB&gt;namespace', on the clipboard, joined through
    ''' stringAdd with a newline separator. Like any clipboard call, it must run on an STA thread.
    ''' </summary>
    Public Sub xmlIncludesToClipboard(ByVal schema As XmlSchema)
        Dim s As String = ""
        Dim [eNum] As XmlSchemaObjectEnumerator = schema.Includes.GetEnumerator
        While [eNum].MoveNext
            If Not TypeOf [eNum].Current Is XmlSchemaImport Then Continue While
            Dim schemaImport As XmlSchemaImport = CType([eNum].Current, XmlSchemaImport)
            s = stringAdd(s, schemaImport.SchemaLocation & vbTab & schemaImport.Namespace, vbNewLine)
        End While
        My.Computer.Clipboard.SetText(s)
    End Sub

    ''' <summary>
    ''' Strips carriage returns, line feeds and tabs outright rather than turning them into spaces,
    ''' so 'a' + CRLF + 'b' becomes 'ab'. Nothing and '' are returned unchanged.
    ''' </summary>
    Public Function xmlNormalize(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then
            Return s
        End If
        Return s.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, "")
    End Function

    ''' <summary>
    ''' Splits at the first separator into (before, after). With no separator, i is -1 and
    ''' Substring(0) is taken, so the first item is '' and the second is the whole string; e.g.
    ''' 'ifc:label' gives ('ifc','label') and 'label' gives ('','label').
    ''' </summary>
    Public Function xmlLrefFromString(ByVal s As String, Optional ByVal separator As String = ":") As Tuple(Of String, String)
        Dim xmlLref As String = ""
        Dim i As Integer = s.IndexOf(separator)
        If i > -1 Then
            xmlLref = s.Substring(0, i)
        End If
        Dim id As String = s.Substring(i + 1)
        Return New Tuple(Of String, String)(xmlLref, id)
    End Function

    ''' <summary>
    ''' Resolves a prefixed name through a prefix-to-namespace dictionary such as
    ''' getXNamespaceDictionaryByPrefix builds. That dictionary keeps the default namespace under
    ''' the '' key, so an unprefixed name also picks up the document's default namespace. A prefix
    ''' missing from the dictionary is dropped, and the local part comes back with no namespace.
    ''' </summary>
    Public Function getXNameFromString(ByVal dicNamespaces As Dictionary(Of String, XNamespace), ByVal s As String) As XName
        Dim tuple As Tuple(Of String, String) = xmlLrefFromString(s, ":")
        Dim wkXNamespace As XNamespace = Nothing
        If dicNamespaces.TryGetValue(tuple.Item1, wkXNamespace) Then
            Return wkXNamespace + tuple.Item2
        Else
            Return tuple.Item2
        End If
    End Function

    Public Function tryGetXNameFromString(ByRef name As XName, ByVal s As String) As Boolean
        '<xsd:element name="elevatorFunctionalityPoorLabelReference" type="ifc:ifcLabelAttributeSelect" substitutionGroup="ifc:elevatorElementFunctionalityPoor" block="extension" id="ifcLE-_elevatorFunctionalityPoorLabelReference">
        Dim wkXNamespace As XNamespace = XNamespace.None
        ' Unlike getXNameFromString, the text before the colon is used as the namespace name
        ' itself, not looked up, so 'ifc:label' gives {ifc}label. Text with no colon or with a
        ' leading colon yields a name in no namespace. An empty local part, as in 'ifc:' or '',
        ' sets name to Nothing and returns False.
        Dim localname As String = Nothing
        Dim i As Integer = s.IndexOf(":")
        localname = s.Substring(i + 1)
        If String.IsNullOrEmpty(localname) Then
            name = Nothing
            Return False
        End If
        If i > 0 Then
            wkXNamespace = s.Substring(0, i)
        End If
        name = wkXNamespace + localname
        Return True
    End Function

    Public Function tryGetXmlSchemaTargetNamespacePrefix(ByRef prefix As String, ByVal schema As XmlSchema) As Boolean
        Dim targetNamespace As String = schema.TargetNamespace
    End Function

    ''' <summary>
    ''' Adds the attribute only when value is non-empty. An empty or Nothing value is skipped
    ''' silently unless required and throwException are both True, in which case the exception names
    ''' the attribute in {namespace}localName form. xmlDocument must be the document that owns
    ''' xmlNode, because an attribute created by another document cannot be appended.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub appendXmlAttribute(ByRef xmlNode As XmlNode, ByVal prefix As String, ByVal localName As String, ByVal namespaceURI As String, ByVal value As String, ByVal xmlDocument As XmlDocument, Optional ByVal required As Boolean = True, Optional ByVal throwException As Boolean = True)
        If String.IsNullOrEmpty(value) Then
            If required Then
                If Not throwException Then Return
                Throw New XmlAttributeValueNullException("{" & namespaceURI & "}" & localName)
            End If
            Return
        End If
        Dim xa As XmlAttribute = xmlDocument.CreateAttribute(prefix, localName, namespaceURI)
        xa.Value = value
        xmlNode.Attributes.Append(xa)
    End Sub

    ''' <summary>
    ''' Array form of the method above, with the same empty-value rules. The new attribute is
    ''' appended to an array that grows by one slot per call, starting from a new array when Nothing
    ''' is passed.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub appendXmlAttribute(ByRef xmlAttributes As XmlAttribute(), ByVal prefix As String, ByVal localName As String, ByVal namespaceURI As String, ByVal value As String, ByVal xmlDocument As XmlDocument, Optional ByVal required As Boolean = True, Optional ByVal throwException As Boolean = True)
        If String.IsNullOrEmpty(value) Then
            If required Then
                If Not throwException Then Return
                Throw New XmlAttributeValueNullException("{" & namespaceURI & "}" & localName)
            End If
            Return
        End If
        Dim xa As XmlAttribute = xmlDocument.CreateAttribute(prefix, localName, namespaceURI)
        xa.Value = value
        If xmlAttributes Is Nothing Then xmlAttributes = New XmlAttribute() {}
        Dim i As Integer = xmlAttributes.Count
        ' ReDim Preserve allocates a new array, which is why the parameter is ByRef; without it
        ' the caller would keep the old, shorter array.
        ReDim Preserve xmlAttributes(i)
        xmlAttributes(i) = xa
    End Sub

    ''' <summary>
    ''' Returns False and leaves value untouched only when annotation is Nothing. Otherwise value is
    ''' reset and filled with the trimmed text of each markup node of every xs:documentation item,
    ''' concatenated with no separator. True is returned even when no documentation was found and
    ''' value stays ''.
    ''' </summary>
    Public Function tryGetDocumentation(ByRef value As String, ByVal annotation As XmlSchemaAnnotation) As Boolean
        If annotation Is Nothing Then Return False
        value = ""
        For Each documentation As XmlSchemaDocumentation In annotation.Items.OfType(Of XmlSchemaDocumentation)
            For Each node As XmlNode In documentation.Markup
                value = stringAdd(value, node.Value.Trim, "")
            Next
        Next
        Return True
    End Function

    Public Function xmlGetDocumentation(ByVal annotation As XmlSchemaAnnotation) As String
        Stop
    End Function

    ''' <summary>
    ''' Resolves 'p:local' through the namespace manager and unprefixed text through
    ''' defaultXNamespace. No namespace results from an unbound prefix (LookupNamespace gives
    ''' Nothing, which converts to a Nothing XNamespace) or from text with no colon and no default.
    ''' In that case xName is still set to the bare local part before the method throws or returns
    ''' False, so callers passing throwException = False can fall back on it.
    ''' </summary>
    Public Function tryGetXNameFromQName(ByRef xName As XName, ByVal qName As String, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal defaultXNamespace As XNamespace = Nothing, Optional throwException As Boolean = True) As Boolean
        Dim prefix As String = Nothing
        Dim id As String = Nothing
        Dim xn As XNamespace = Nothing
        If qNameSplit(qName, prefix, id) Then
            xn = xmlNamespaceManager.LookupNamespace(prefix)
        Else
            xn = defaultXNamespace
        End If
        If IsNothing(xn) Then
            xName = id
            If throwException Then Throw New Exception("missing XNamespace")
            Return False
        End If
        xName = xn + id
        Return True
    End Function

    ''' <summary>
    ''' Only declarations on the root element are returned; those on nested elements are not seen.
    ''' </summary>
    Public Function getXDocumentNamespaceAttributes(ByVal xDoc As XDocument) As List(Of XAttribute)
        Return (From a As XAttribute In xDoc.Root.Attributes Where a.IsNamespaceDeclaration).ToList
    End Function

    ''' <summary>
    ''' Keys are prefixes, with the default xmlns declaration stored under ''. Its attribute name
    ''' has no namespace, while xmlns:p lives in the xmlns namespace and is keyed as p; values are
    ''' the declared URIs.
    ''' </summary>
    Public Function getXNamespaceDictionaryByPrefix(ByVal xDoc As XDocument) As Dictionary(Of String, XNamespace)
        Return xDoc.Root.Attributes().Where(Function(a) a.IsNamespaceDeclaration).GroupBy(Function(a) If(a.Name.Namespace = XNamespace.None, String.Empty, a.Name.LocalName), Function(a) XNamespace.Get(a.Value)).ToDictionary(Function(g) g.Key, Function(g) g.First)
    End Function

    ''' <summary>
    ''' Inverse of the dictionary above, keyed by namespace. If the root binds two prefixes, or a
    ''' prefix and the default, to the same URI, ToDictionary meets that key twice and throws an
    ''' ArgumentException.
    ''' </summary>
    Public Function getPrefixDictionaryByXNamespace(ByVal xDoc As XDocument) As Dictionary(Of XNamespace, String)
        Return xDoc.Root.Attributes().Where(Function(a) a.IsNamespaceDeclaration).GroupBy(Function(a) If(a.Name.Namespace = XNamespace.None, String.Empty, a.Name.LocalName), Function(a) XNamespace.Get(a.Value)).ToDictionary(Function(g) g.First, Function(g) g.Key)
    End Function

    ''' <summary>
    ''' Builds a manager over the name table of a reader on the root and registers every prefixed
    ''' declaration on the root. The default declaration is skipped, so LookupNamespace('') will not
    ''' return the document's default namespace, and unprefixed names have to be resolved another
    ''' way.
    ''' </summary>
    Public Function getXmlNamespaceManager(ByVal xDoc As XDocument) As XmlNamespaceManager
        getXmlNamespaceManager = New XmlNamespaceManager(xDoc.Root.CreateReader.NameTable)
        For Each xa As XAttribute In xDoc.Root.Attributes.Where(Function(x) x.IsNamespaceDeclaration)
            If xa.Name.LocalName <> "xmlns" Then
                getXmlNamespaceManager.AddNamespace(xa.Name.LocalName, xa.Value)
            End If
        Next
    End Function

    ''' <summary>
    ''' Same registration as getXmlNamespaceManager, but into a manager the caller already holds, so
    ''' prefixes from several documents can be gathered in one manager.
    ''' </summary>
    Public Sub setXmlNamespaceManager(ByRef xDoc As XDocument, ByRef XmlNamespaceManager As XmlNamespaceManager)
        For Each xa As XAttribute In xDoc.Root.Attributes.Where(Function(x) x.IsNamespaceDeclaration)
            If xa.Name.LocalName <> "xmlns" Then
                XmlNamespaceManager.AddNamespace(xa.Name.LocalName, xa.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the schema's prefix/namespace pairs into a manager on a fresh name table. In these
    ''' pairs, XmlQualifiedName.Name carries the prefix and Namespace carries the URI.
    ''' </summary>
    Public Function getXmlNamespaceManager(ByVal schema As XmlSchema) As XmlNamespaceManager
        getXmlNamespaceManager = New XmlNamespaceManager(New NameTable)
        For Each qn As XmlQualifiedName In schema.Namespaces.ToArray
            getXmlNamespaceManager.AddNamespace(qn.Name, qn.Namespace)
        Next qn
    End Function

    ''' <summary>
    ''' With the default All scope, the result also holds the implicitly declared xml prefix, which
    ''' xmlSchemaAddNamespaces then copies too. Pass ExcludeXml to leave it out.
    ''' </summary>
    Public Function getNamespaceManagerNamespaces(ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal xmlNamespaceScope As XmlNamespaceScope = XmlNamespaceScope.All) As IDictionary(Of String, String)
        Return xmlNamespaceManager.GetNamespacesInScope(xmlNamespaceScope)
    End Function

    ''' <summary>
    ''' Adds every in-scope prefix/URI pair of the manager to the schema's Namespaces list, which
    ''' XmlSchema.Write emits as namespace declarations.
    ''' </summary>
    Public Sub xmlSchemaAddNamespaces(ByRef xmlschema As XmlSchema, ByVal xmlNamespaceManager As XmlNamespaceManager)
        For Each kv As KeyValuePair(Of String, String) In getNamespaceManagerNamespaces(xmlNamespaceManager)
            xmlschema.Namespaces.Add(kv.Key, kv.Value)
        Next
    End Sub

    ''' <summary>
    ''' Returns the inclusive last day of a period beginning at startDate: add one period, then step
    ''' back one day. A month starting on the first therefore ends on that month's last day, and a
    ''' year ends the day before the same date a year later. tertile uses four months and half uses
    ''' six; unknown, forever and day all return startDate, and a value matched by no Case returns
    ''' Date's default. DateAdd clamps to the end of shorter months, so a month starting on a 31st,
    ''' when the next month has 30 days, ends on the 29th.
    ''' </summary>
    Public Function guessEndDate(ByVal startDate As Date, ByVal periodSpan As enumPeriodSpan) As Date
        Select Case periodSpan
            Case enumPeriodSpan.unknown
                Return startDate
            Case enumPeriodSpan.forever
                Return startDate
            Case enumPeriodSpan.year
                Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, startDate))
            Case enumPeriodSpan.half
                Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, startDate))
            Case enumPeriodSpan.tertile
                Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 4, startDate))
            Case enumPeriodSpan.quarter
                Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Quarter, 1, startDate))
            Case enumPeriodSpan.month
                Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, startDate))
            Case enumPeriodSpan.week
                Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.WeekOfYear, 1, startDate))
            Case enumPeriodSpan.day
                Return startDate
        End Select
    End Function

    ''' <summary>
    ''' Same split rule as qNameSplit. prefix is the text before the first separator, or '' when
    ''' there is none; localName is everything after it, or the whole source when there is none.
    ''' </summary>
    Public Sub xmlGetPrefixAndLocalname(ByRef prefix As String, ByRef localName As String, ByVal source As String, Optional ByVal seperator As String = ":")
        Dim i As Integer = source.IndexOf(seperator)
        If i > -1 Then
            prefix = source.Substring(0, i)
        Else
            prefix = ""
        End If
        localName = source.Substring(i + 1)
    End Sub

    ''' <summary>
    ''' An unprefixed value takes defaultNamespaceName. A prefixed one is looked up in the manager,
    ''' and an unbound prefix gives Nothing, which XmlQualifiedName stores as an empty namespace.
    ''' tryGetXmlQualifiedName and tryXmlGetAttributeXmlQualifiedName test for that empty namespace
    ''' to detect failure.
    ''' </summary>
    Public Function getXmlQualifiedName(ByVal value As String, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal defaultNamespaceName As String = Nothing) As XmlQualifiedName
        Dim prefix As String = ""
        Dim localName As String = ""
        Dim namespaceName As String
        Dim i As Integer = value.IndexOf(":")
        If i > -1 Then
            prefix = value.Substring(0, i)
            namespaceName = xmlNamespaceManager.LookupNamespace(prefix)
        Else
            namespaceName = defaultNamespaceName
        End If
        localName = value.Substring(i + 1)
        getXmlQualifiedName = New XmlQualifiedName(localName, namespaceName)
    End Function

    ''' <summary>
    ''' Throws XmlQualifiedNameConversionException, carrying the original text, when the value
    ''' resolved to no namespace and throwException is True.
    ''' </summary>
    Public Function tryGetXmlQualifiedName(ByRef xmlQualifiedName As XmlQualifiedName, ByVal value As String, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional ByVal defaultNamespaceName As String = Nothing, Optional throwException As Boolean = True) As Boolean
        xmlQualifiedName = getXmlQualifiedName(value, xmlNamespaceManager, defaultNamespaceName)
        If String.IsNullOrEmpty(xmlQualifiedName.Namespace) And throwException Then
            Throw New XmlQualifiedNameConversionException(value)
        End If
        Return True
    End Function

    ''' <summary>
    ''' An empty namespace converts to XNamespace.None, so the result is then a plain local name.
    ''' </summary>
    Public Function xmlQualifiedNameToXName(ByVal xmlQualifiedName As XmlQualifiedName) As XName
        Return CType(xmlQualifiedName.Namespace, XNamespace) + xmlQualifiedName.Name
    End Function

    ''' <summary>
    ''' Writes prefix:name when the manager has a prefix for the namespace. Without a manager, or
    ''' when LookupPrefix gives '' or Nothing (no binding, or only the default namespace), it falls
    ''' back to XmlQualifiedName.ToString. That writes namespace:name, or just name when the
    ''' namespace is empty.
    ''' </summary>
    Public Function xmlQualifiedNameToString(ByVal xmlQualifiedName As XmlQualifiedName, Optional ByVal xmlNamespaceManager As XmlNamespaceManager = Nothing) As String
        If xmlNamespaceManager Is Nothing Then Return xmlQualifiedName.ToString
        Dim prefix As String = xmlNamespaceManager.LookupPrefix(xmlQualifiedName.Namespace)
        If String.IsNullOrEmpty(prefix) Then Return xmlQualifiedName.ToString
        Return prefix & ":" & xmlQualifiedName.Name
    End Function

    ''' <summary>
    ''' Returns Nothing for text without a colon. For 'p:local', the namespace is the URI bound to p
    ''' when a manager is given and knows p; otherwise the prefix text itself is stored as the
    ''' namespace.
    ''' </summary>
    Public Function xmlQualifiedNameFromString(ByVal value As String, Optional xmlNamespaceManager As XmlNamespaceManager = Nothing) As XmlQualifiedName
        Dim prefix As String = ""
        Dim name As String = ""
        If qNameSplit(value, prefix, name) Then
            If xmlNamespaceManager IsNot Nothing Then
                Dim ns As String = xmlNamespaceManager.LookupNamespace(prefix)
                If String.IsNullOrEmpty(ns) Then
                    Return New XmlQualifiedName(name, prefix)
                Else
                    Return New XmlQualifiedName(name, ns)
                End If
            Else
                Return New XmlQualifiedName(name, prefix)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' An empty prefix counts as not found, so a namespace bound only as the default gives False.
    ''' </summary>
    Public Function tryGetPrefixByXNamespace(ByRef prefix As String, ByVal xmlNamespaceManager As XmlNamespaceManager, ByVal namespaceName As String) As Boolean
        prefix = xmlNamespaceManager.LookupPrefix(namespaceName)
        Return Not String.IsNullOrEmpty(prefix)
    End Function

    ''' <summary>
    ''' xNamespace is left as it was when the prefix is unbound.
    ''' </summary>
    Public Function tryGetXNamespaceByPrefix(ByVal xmlNamespaceManager As XmlNamespaceManager, ByVal prefix As String, ByRef xNamespace As XNamespace) As Boolean
        Dim namespaceName As String = xmlNamespaceManager.LookupNamespace(prefix)
        If String.IsNullOrEmpty(namespaceName) Then
            Return False
        End If
        xNamespace = namespaceName
        Return True
    End Function

    ''' <summary>
    ''' Nothing and '' both compare equal to '' in VB and give Nothing. Any other text must be
    ''' well-formed XML, or XElement.Parse throws.
    ''' </summary>
    Public Function xElementParseLoose(ByVal s As String) As XElement
        xElementParseLoose = Nothing
        If s = "" Then Return xElementParseLoose
        Return XElement.Parse(s)
    End Function

    ''' <summary>
    ''' The query is lazy and compares attribute text with attributeValue.ToString, so the number 5
    ''' matches '5'. First runs per element as the sequence is enumerated, so every element with
    ''' that name must carry the attribute, or InvalidOperationException is raised at that point.
    ''' elementName is taken as a name in no namespace.
    ''' </summary>
    Public Function xmlFindElementsByAttribute(ByVal xDoc As XDocument, ByVal elementName As String, ByVal attributeName As String, ByVal attributeValue As Object) As IEnumerable(Of XElement)
        Return xDoc.Descendants(elementName).Where(Function(el) el.Attributes(attributeName).First.Value = attributeValue.ToString)
    End Function

    ''' <summary>
    ''' Returns the text strictly between the first searchFrom at or after startIndex and the next
    ''' SearchTo after it. Nothing is returned when either is missing; e.g. 'a[bc]d' with '[' and
    ''' ']' from 0 gives 'bc'.
    ''' </summary>
    Public Function getStringBetween(ByVal source As String, ByVal searchFrom As String, ByVal SearchTo As String, ByVal startIndex As Integer) As String
        Dim i As Integer = source.IndexOf(searchFrom, startIndex)
        Dim j As Integer
        If i > -1 Then
            i = i + searchFrom.Length
            j = source.IndexOf(SearchTo, i)
            If j > -1 Then
                Return source.Substring(i, j - i)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the block opened by the first searchFrom at or after startIndex and closed by its
    ''' matching SearchTo, counting nested openers. Tracing '&lt;a&gt;&lt;a&gt;&lt;/a&gt;&lt;/a&gt;'
    ''' with '&lt;a&gt;' and '&lt;/a&gt;' from 0: the closer at 6 comes after an inner opener at 3,
    ''' so nest becomes 1 and that closer only brings it back to 0; the closer at 10 then ends the
    ''' block. The result is all 14 characters, or '&lt;a&gt;&lt;/a&gt;' when includeSearch is
    ''' False. Either way startIndex becomes 14, so the next call continues after the block. Nothing
    ''' is returned when no balanced closer is found.
    ''' </summary>
    Public Function getElementString(ByVal source As String, ByVal searchFrom As String, ByVal SearchTo As String, ByRef startIndex As Integer, Optional ByVal includeSearch As Boolean = True) As String
        Dim sourceLength As Integer = source.Length
        Dim i As Integer = source.IndexOf(searchFrom, startIndex)
        Dim j As Integer
        Dim k As Integer
        Dim index As Integer = i + searchFrom.Length
        Dim nest As Integer = 0
        If i > -1 Then
            j = source.IndexOf(SearchTo, index)
            If j > -1 Then
                Do
                    ' k is the next opener after the current position, or the string's end when
                    ' there is none. A closer found before k ends a level, and an opener found
                    ' before the closer opens one.
                    k = source.IndexOf(searchFrom, index, sourceLength - index)
                    If k = -1 Then
                        k = sourceLength
                    End If
                    If k > j Then
                        ' we found the end
                        If nest = 0 Then
                            startIndex = j + SearchTo.Length
                            If includeSearch Then
                                j = j + SearchTo.Length
                            Else
                                i = i + searchFrom.Length
                            End If
                            Return source.Substring(i, j - i)
                        End If
                        index = j + SearchTo.Length
                        nest = nest - 1
                        If nest < 0 Then Exit Do
                    Else
                        nest = nest + 1
                        index = k + searchFrom.Length
                    End If
                    j = source.IndexOf(SearchTo, index)
                Loop Until j < 0
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Serialises the schema into memory and loads it back as LINQ to XML. The rewind is required
    ''' because Write leaves the stream at its end, where Load would find nothing to read.
    ''' </summary>
    Public Function getXDocument(ByVal xmlSchema As XmlSchema) As XDocument
        Using stream As MemoryStream = New MemoryStream()
            xmlSchema.Write(stream)
            stream.Seek(0, SeekOrigin.Begin)
            Return XDocument.Load(stream)
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty sequence when xe is Nothing, so callers must test
    ''' before enumerating.
    ''' </summary>
    Public Function xmlGetXElementChildren(ByVal xe As XElement, ByVal name As XName) As IEnumerable(Of XElement)
        If IsNothing(xe) Then Return Nothing
        Return xe.Elements(name)
    End Function

    ''' <summary>
    ''' Writes the font as separate name, size and style attributes on a new element;
    ''' xmlGetElementFont reads the same attribute names back. A Nothing font gives Nothing.
    ''' </summary>
    Public Function xmlGetFontXElement(ByVal name As String, ByVal f As Font) As XElement
        If f Is Nothing Then Return Nothing
        Dim fontXElement As New XElement(name)
        fontXElement.SetAttributeValue("fontName", f.Name)
        fontXElement.SetAttributeValue("fontSize", f.Size)
        fontXElement.SetAttributeValue("fontBold", f.Bold)
        fontXElement.SetAttributeValue("fontUnderline", f.Underline)
        fontXElement.SetAttributeValue("fontStrikeout", f.Strikeout)
        fontXElement.SetAttributeValue("fontItalic", f.Italic)
        Return fontXElement
    End Function

    ''' <summary>
    ''' Rebuilds a font from the attributes written by xmlGetFontXElement. It falls back to
    ''' defaultFont when the element is Nothing, the name is empty or the size reads as 0. Each
    ''' style flag that is true adds its FontStyle bit, so fontBold and fontItalic true give Bold Or
    ''' Italic.
    ''' </summary>
    Public Function xmlGetElementFont(ByVal xe As XElement, Optional ByVal defaultFont As Font = Nothing) As Font
        Dim s As String
        Dim d As Single
        Dim b As Boolean
        Dim u As Boolean
        Dim st As Boolean
        Dim i As Boolean
        Dim style As FontStyle
        Dim f As Font = Nothing
        If Not xe Is Nothing Then
            s = xmlGetAttributeString(xe.Attribute("fontName"))
            If s = "" Then Return defaultFont
            d = xmlGetAttributeSingle(xe.Attribute("fontSize"))
            If d = 0 Then Return defaultFont
            b = xmlGetAttributeBoolean(xe.Attribute("fontBold"))
            st = xmlGetAttributeBoolean(xe.Attribute("fontStrikeout"))
            u = xmlGetAttributeBoolean(xe.Attribute("fontUnderline"))
            i = xmlGetAttributeBoolean(xe.Attribute("fontItalic"))
            style = Drawing.FontStyle.Regular
            If b Then style = style Or Drawing.FontStyle.Bold
            If st Then style = style Or Drawing.FontStyle.Strikeout
            If u Then style = style Or Drawing.FontStyle.Underline
            If i Then style = style Or Drawing.FontStyle.Italic
            f = New Drawing.Font(s, d, style)
        Else
            Return defaultFont
        End If
        Return f
    End Function

    ''' <summary>
    ''' xeParent must not be Nothing; a missing child element gives defaultFont.
    ''' </summary>
    Public Function xmlGetElementValueFont(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultFont As Font = Nothing) As Font
        Return xmlGetElementFont(xeParent.Element(name), defaultFont)
    End Function

    ''' <summary>
    ''' The child's text is read as '#' plus ARGB hex, the form xmlColorToHexString writes. The
    ''' optional default Nothing means Color.Empty.
    ''' </summary>
    Public Function xmlGetElementValueColor(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultColor As Color = Nothing) As Color
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then Return defaultColor
        Return xmlColorFromHexString(xe.Value)
    End Function

    ''' <summary>
    ''' The child's text is decoded by imageFromString, the counterpart of the imageToString call in
    ''' the Image overload of xmlSetElementValue.
    ''' </summary>
    Public Function xmlGetElementValueImage(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal [default] As Image = Nothing) As Image
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then Return [default]
        Return imageFromString(xe.Value)
    End Function

    ''' <summary>
    ''' A missing child gives defaultValue. A present child gives its text trimmed, so an empty
    ''' element gives '' rather than the default.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetElementValueString(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As String = Nothing) As String
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then
            Return defaultValue
        Else
            Return xe.Value.Trim
        End If
    End Function

    ''' <summary>
    ''' Never returns '' or Nothing. A missing child uses defaultValue, and an empty or all-blank
    ''' result is replaced by nullStringReplacement, which is itself forced to a single space when
    ''' empty. For example, a child holding only spaces gives ' '.
    ''' </summary>
    Public Function xmlGetElementValueNonEmptyString(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As String = Nothing, Optional ByVal nullStringReplacement As String = " ") As String
        Dim s As String
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then
            s = defaultValue
        Else
            s = xe.Value.Trim
        End If
        If String.IsNullOrEmpty(s) Then
            If String.IsNullOrEmpty(nullStringReplacement) Then nullStringReplacement = " "
            s = nullStringReplacement
        End If
        Return s
    End Function

    ''' <summary>
    ''' A missing child, or text that IsNumeric rejects, gives defaultValue. CInt then rounds half
    ''' to even, so '2.5' gives 2 and '3.5' gives 4.
    ''' </summary>
    Public Function xmlGetElementValueInteger(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Integer = Nothing) As Integer
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing OrElse Not IsNumeric(xe.Value.Trim) Then Return defaultValue
        Return CInt(xe.Value.Trim)
    End Function

    ''' <summary>
    ''' Same rules as the Integer reader, converted with CSng under the current culture.
    ''' </summary>
    Public Function xmlGetElementValueSingle(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Single = Nothing) As Single
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing OrElse Not IsNumeric(xe.Value.Trim) Then Return defaultValue
        Return CSng(xe.Value.Trim)
    End Function

    Public Function xmlGetElementValueDouble(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Double = Nothing) As Double
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing OrElse Not IsNumeric(xe.Value.Trim) Then Return defaultValue
        Return CDbl(xe.Value.Trim)
    End Function

    Public Function xmlGetElementValueDecimal(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Decimal = Nothing) As Decimal
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing OrElse Not IsNumeric(xe.Value.Trim) Then Return defaultValue
        Return CDec(xe.Value.Trim)
    End Function

    ''' <summary>
    ''' Unlike the Decimal reader, the default here is Nothing, so a missing or non-numeric child
    ''' yields a Nullable with no value.
    ''' </summary>
    Public Function xmlGetElementValueNullableDecimal(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Nullable(Of Decimal) = Nothing) As Nullable(Of Decimal)
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing OrElse Not IsNumeric(xe.Value.Trim) Then Return defaultValue
        Return CDec(xe.Value.Trim)
    End Function

    ''' <summary>
    ''' CBool accepts 'True' or 'False' in any letter case, and numeric text where 0 is False and
    ''' anything else True. Other text throws InvalidCastException.
    ''' </summary>
    Public Function xmlGetElementValueBoolean(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Boolean = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then Return defaultValue
        Return CBool(xe.Value.Trim)
    End Function

    ''' <summary>
    ''' CDate reads the text by the current culture, and empty or unreadable text throws
    ''' InvalidCastException. The optional default Nothing means Date's default value.
    ''' </summary>
    Public Function xmlGetElementValueDate(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Date = Nothing) As Date
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then Return defaultValue
        Return CDate(xe.Value.Trim)
    End Function

    Public Function xmlGetElementValueNullableDate(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Nullable(Of Date) = Nothing) As Nullable(Of Date)
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then Return defaultValue
        Return CDate(xe.Value.Trim)
    End Function

    ''' <summary>
    ''' Returns Nothing when the child is missing; otherwise a classFonts built from that child.
    ''' </summary>
    Public Function xmlGetElementFonts(ByVal xeParent As XElement, ByVal xName As XName) As classFonts
        Dim elementFonts As classFonts = Nothing
        Dim xeDetailsHeader As XElement = xeParent.Element(xName)
        If Not xeDetailsHeader Is Nothing Then
            elementFonts = New classFonts(xeDetailsHeader)
        End If
        Return elementFonts
    End Function

    ''' <summary>
    ''' A missing attribute gives aDefault; a present but empty attribute gives ''.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeString(ByVal a As XAttribute, Optional ByVal aDefault As String = "") As String
        If a Is Nothing Then Return aDefault
        Return a.Value
    End Function

    ''' <summary>
    ''' Conversion uses CBool, so 'true', 'False', '0' and '1' are all accepted. The XmlNode
    ''' overload further down uses the stricter XmlConvert instead.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeBoolean(ByVal a As XAttribute, Optional ByVal aDefault As Boolean = False) As Boolean
        If a Is Nothing Then Return aDefault
        Return CBool(a.Value)
    End Function

    ''' <summary>
    ''' IsNumeric guards CInt, so non-numeric text gives defaultValue rather than throwing.
    ''' Fractional text is rounded half to even.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeInteger(ByVal xa As XAttribute, Optional ByVal defaultValue As Integer = 0) As Integer
        If xa Is Nothing OrElse Not IsNumeric(xa.Value) Then Return defaultValue
        Return CInt(xa.Value)
    End Function

    ''' <summary>
    ''' The text must pass both IsNumeric and Single.TryParse; failing either gives defaultValue.
    ''' </summary>
    Public Function xmlGetAttributeSingle(ByVal xa As XAttribute, Optional ByVal defaultValue As Single = 0) As Single
        Dim d As Single = 0
        If xa Is Nothing OrElse Not IsNumeric(xa.Value) Then Return defaultValue
        If Not Single.TryParse(xa.Value, d) Then Return defaultValue
        Return d
    End Function

    Public Function xmlGetAttributeDouble(ByVal xa As XAttribute, Optional ByVal defaultValue As Double = 0) As Double
        If xa Is Nothing OrElse Not IsNumeric(xa.Value) Then Return defaultValue
        Return CDbl(xa.Value)
    End Function

    Public Function xmlGetAttributeDecimal(ByVal xa As XAttribute, Optional ByVal defaultValue As Decimal = 0) As Decimal
        If xa Is Nothing OrElse Not IsNumeric(xa.Value) Then Return defaultValue
        Return CDec(xa.Value)
    End Function

    ''' <summary>
    ''' Reads a value that may be infinite: 'INF' and '-INF' map to the infinities. A missing or
    ''' non-numeric attribute gives NaN by default. This matches xmlSetAttributeDecimals, which
    ''' writes 'INF' and omits NaN.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeDecimals(ByVal xa As XAttribute, Optional ByVal defaultValue As Double = System.Double.NaN) As Double
        If xa Is Nothing Then Return defaultValue
        If xa.Value = "INF" Then Return System.Double.PositiveInfinity
        If xa.Value = "-INF" Then Return System.Double.NegativeInfinity
        If IsNumeric(xa.Value) Then Return CDbl(xa.Value)
        Return defaultValue
    End Function

    ''' <summary>
    ''' defaultValue is an Object, and CDate(Nothing) yields Date's default. That default is
    ''' therefore the fallback for a missing or non-date attribute unless the caller passes another.
    ''' </summary>
    Public Function xmlGetAttributeDate(ByVal a As XAttribute, Optional ByVal defaultValue As Object = Nothing) As Date
        If a Is Nothing OrElse Not IsDate(a.Value) Then Return CDate(defaultValue)
        Return CDate(a.Value)
    End Function

    ''' <summary>
    ''' A missing or non-date attribute leaves [default], which is Nothing unless given.
    ''' </summary>
    Public Function xmlGetAttributeDateNullable(ByVal xa As XAttribute, Optional ByVal [default] As Nullable(Of Date) = Nothing) As Nullable(Of Date)
        Dim dte As Nullable(Of Date) = [default]
        If Not IsNothing(xa) Then
            If IsDate(xa.Value) Then dte = CDate(xa.Value)
        End If
        Return dte
    End Function

    ''' <summary>
    ''' Base64 text is decoded; text that is not valid Base64 makes Convert.FromBase64String throw
    ''' FormatException.
    ''' </summary>
    Public Function xmlGetAttributeBytes(ByVal a As XAttribute, Optional ByVal defaultValue() As Byte = Nothing) As Byte()
        If a Is Nothing Then Return defaultValue
        Return Convert.FromBase64String(a.Value)
    End Function

    ''' <summary>
    ''' Converts the text with XName's implicit conversion. '{uri}local' keeps its namespace, and
    ''' plain text becomes a name in no namespace.
    ''' </summary>
    Public Function xmlGetAttributeXName(ByVal xe As XElement, ByVal attributeXName As XName, Optional ByVal defaultValue As XName = Nothing) As XName
        Dim xa As XAttribute = xe.Attribute(attributeXName)
        If xa Is Nothing Then Return defaultValue
        Return xa.Value
    End Function

    ''' <summary>
    ''' Parses one member name, case-sensitively, into the enum type of [default]. A missing
    ''' attribute returns [default], and an unknown name throws ArgumentException.
    ''' </summary>
    Public Function xmlGetAttributeEnumOld2(ByVal a As XAttribute, ByVal [default] As [Enum]) As [Enum]
        Dim en As Type = [default].GetType
        If a Is Nothing Then Return [default]
        Return CType([Enum].Parse(en, a.Value), [Enum])
    End Function

    ''' <summary>
    ''' Accepts a comma list of member names, matched case-insensitively and combined with Or, and
    ''' returns it as the enum type of [default]. For example, 'Bold, Italic' gives Bold Or Italic;
    ''' unknown names throw.
    ''' </summary>
    Public Function xmlGetAttributeEnumOld(ByVal a As XAttribute, ByVal [default] As [Enum]) As [Enum]
        Dim en As Type = [default].GetType()
        Dim i As Integer
        Dim result As Object = Activator.CreateInstance(en)
        If IsNothing(a) Then
            result = [default]
        Else
            Dim lst() As String = a.Value.Split(","c)
            For Each val As String In lst
                val = val.Trim
                i = i Or CInt([Enum].Parse(en, val, True))
            Next
            result = [Enum].ToObject(en, i)
        End If
        Return CType(result, [Enum])
    End Function

    ''' <summary>
    ''' Same parsing as xmlGetAttributeEnumOld, but the combined value is returned as an Integer,
    ''' and a missing attribute gives [default]'s numeric value. This reads the comma list that
    ''' Enum.ToString produces for a combination in a Flags enum, as xmlSetAttributeEnum writes it.
    ''' </summary>
    Public Function xmlGetAttributeEnum(ByVal a As XAttribute, ByVal [default] As [Enum]) As Integer
        Dim en As Type = [default].GetType()
        Dim result As Integer
        If IsNothing(a) Then
            result = Convert.ToInt32([default])
        Else
            Dim lst() As String = a.Value.Split(","c)
            For Each val As String In lst
                val = val.Trim
                Dim i As Integer = CInt([Enum].Parse(en, val, True))
                result = result Or i
            Next
        End If
        Return result
    End Function

    Public Function xmlGetAttributeRectangle(ByVal a As XAttribute, Optional ByVal [default] As Rectangle = Nothing) As Rectangle
        ' Static keeps one converter across calls. It parses the 'x, y, w, h' form written by
        ' xmlSetAttributeRectangle; a missing attribute gives [default].
        Static rc As New RectangleConverter()
        If Not IsNothing(a) Then
            Dim o As Object = rc.ConvertFrom(a.Value)
            If Not IsNothing(o) Then Return CType(o, Rectangle)
        End If
        Return [default]
    End Function

    ''' <summary>
    ''' The text is handed to the classLines constructor; classLines.getAttributeValue produces it
    ''' when writing.
    ''' </summary>
    Public Function xmlGetAttributeLines(ByVal a As XAttribute, Optional [default] As classLines = Nothing) As classLines
        If IsNothing(a) Then Return [default]
        Return New classLines(a.Value)
    End Function

    ''' <summary>
    ''' Enum.TryParse is case-sensitive here and also accepts numeric text. A missing or unparsable
    ''' attribute gives [Default], which is bottomRight unless given.
    ''' </summary>
    Public Function xmlGetAttributeAlignment(ByVal xa As XAttribute, Optional ByVal [Default] As enumAlignment = enumAlignment.bottomRight) As enumAlignment
        Dim alignment As enumAlignment
        If IsNothing(xa) OrElse Not System.Enum.TryParse(Of enumAlignment)(xa.Value, alignment) Then Return [Default]
        Return alignment
    End Function

    Public Function xmlGetAttributeHorizontalAlignment(ByVal xa As XAttribute, Optional [Default] As enumHorizontalAlignment = enumHorizontalAlignment.left) As enumHorizontalAlignment
        Dim alignment As enumHorizontalAlignment
        If IsNothing(xa) OrElse Not System.Enum.TryParse(Of enumHorizontalAlignment)(xa.Value, alignment) Then Return [Default]
        Return alignment
    End Function

    Public Function xmlGetAttributeVerticalAlignment(ByVal xa As XAttribute, Optional [Default] As enumVerticalAlignment = enumVerticalAlignment.bottom) As enumVerticalAlignment
        Dim alignment As enumVerticalAlignment
        If IsNothing(xa) OrElse Not System.Enum.TryParse(Of enumVerticalAlignment)(xa.Value, alignment) Then Return [Default]
        Return alignment
    End Function

    ''' <summary>
    ''' Returns the part of an href before the first '#', or the whole href when there is none; e.g.
    ''' 'a.xsd#id1' gives 'a.xsd'.
    ''' </summary>
    Public Function xmlGetHrefAddress(ByVal href As String) As String
        Dim i As Integer = href.IndexOf("#")
        If i > -1 Then
            Return href.Substring(0, i)
        Else
            Return href
        End If
    End Function

    ''' <summary>
    ''' Returns the part after the first '#'. With no '#', IndexOf gives -1 and the whole href is
    ''' returned, so 'id1' stays 'id1'.
    ''' </summary>
    Public Function xmlGetHrefId(ByVal href As String) As String
        Return href.Substring(href.IndexOf("#") + 1)
    End Function

    ''' <summary>
    ''' Returns True and both halves when href holds '#'. Otherwise path is '' and id is the whole
    ''' href, so a bare value is treated as a local fragment id.
    ''' </summary>
    Public Function xmlHrefSplit(ByVal href As String, ByRef path As String, ByRef id As String) As Boolean
        Dim i As Integer = href.IndexOf("#")
        If i > -1 Then
            path = href.Substring(0, i)
            id = href.Substring(i + 1)
            Return True
        End If
        path = ""
        id = href.Substring(i + 1)
        Return False
    End Function

    Public Function xmlHrefSplit(ByVal parentUri As System.Uri, ByVal href As String, ByRef path As String, ByRef id As String) As Boolean
        Dim i As Integer = href.IndexOf("#")
        If i > -1 Then
            path = href.Substring(0, i)
            id = href.Substring(i + 1)
            Return True
        End If
        path = ""
        id = href.Substring(i + 1)
        Return False
    End Function

    ''' <summary>
    ''' Central split for qualified names. It returns True with the text before and after the first
    ''' colon, or False with prefix '' and id set to the whole value.
    ''' </summary>
    Public Function qNameSplit(ByVal value As String, ByRef prefix As String, ByRef id As String) As Boolean
        Dim i As Integer = value.IndexOf(":")
        If i > -1 Then
            prefix = value.Substring(0, i)
            id = value.Substring(i + 1)
            Return True
        End If
        prefix = ""
        id = value.Substring(i + 1)
        Return False
    End Function


    ''' <summary>
    ''' Resolves href against parentUri, which must be absolute, and returns only the escaped path.
    ''' Scheme, host, query and fragment are dropped: 'b.xsd#x' against '.../dir/a.xsd' gives a path
    ''' ending in '/dir/b.xsd'.
    ''' </summary>
    Public Function xmlGetAbsoluteHref(ByVal parentUri As System.Uri, ByVal href As String) As String
        Dim u As New System.Uri(parentUri, href)
        Return u.AbsolutePath
    End Function

    ''' <summary>
    ''' With relative set and a parent given, returns the escaped relative path from parentUri to
    ''' uri via MakeRelativeUri. Otherwise it returns the escaped absolute form.
    ''' </summary>
    Public Function xmlGetHrefAddress(ByVal uri As System.Uri, Optional ByVal parentUri As System.Uri = Nothing, Optional ByVal relative As Boolean = False) As String
        If relative AndAlso Not IsNothing(parentUri) Then Return parentUri.MakeRelativeUri(uri).OriginalString
        Return uri.AbsoluteUri
    End Function

    ''' <summary>
    ''' Builds 'location#id' from the same two location forms as xmlGetHrefAddress. For example,
    ''' parent '.../dir/a.xsd', target '.../dir/sub/b.xsd', id 'x' and relative True give
    ''' 'sub/b.xsd#x'.
    ''' </summary>
    Public Function xmlGetHrefValue(ByVal uri As System.Uri, ByVal id As String, Optional ByVal parentUri As System.Uri = Nothing, Optional ByVal relative As Boolean = False) As String
        If relative AndAlso Not IsNothing(parentUri) Then
            Return parentUri.MakeRelativeUri(uri).OriginalString & "#" & id
        End If
        Return uri.AbsoluteUri & "#" & id
    End Function

    ''' <summary>
    ''' Relative whenever a parent is given. It uses Uri.ToString, which gives the unescaped form,
    ''' unlike the overloads above that keep escaping; a space appears as a space here but as %20
    ''' there.
    ''' </summary>
    Public Function xmlGetHrefValue(ByVal uri As System.Uri, Optional ByVal parentUri As System.Uri = Nothing) As String
        If Not IsNothing(parentUri) Then Return parentUri.MakeRelativeUri(uri).ToString
        Return uri.ToString
    End Function

    ''' <summary>
    ''' Orders Nothing before any name, then compares by namespace name, then by local name, using
    ''' culture-sensitive String.CompareTo. XNames are atomised, so equal names are one object and
    ''' the Is test catches them at once.
    ''' </summary>
    Public Function xNameCompare(ByVal x As XName, ByVal y As XName) As Integer
        If x Is y Then Return 0
        ' The Else binds to the inner If. With x Nothing, the result is 0 when y is also Nothing
        ' and -1 otherwise.
        If x Is Nothing Then If y Is Nothing Then Return 0 Else Return -1
        If y Is Nothing Then Return 1
        xNameCompare = x.NamespaceName.CompareTo(y.NamespaceName)
        ' A non-zero Integer converts to True, so any namespace difference decides the order
        ' before local names are compared.
        If xNameCompare Then Return xNameCompare
        Return x.LocalName.CompareTo(y.LocalName)
    End Function

    ''' <summary>
    ''' Nothing is the same as Nothing only; otherwise names are compared with XName equality.
    ''' </summary>
    Public Function xNamesTheSame(ByVal x As XName, ByVal y As XName) As Boolean
        If x Is y Then Return True
        If x Is Nothing Then Return y Is Nothing
        If y Is Nothing Then Return False
        Return x.Equals(y)
    End Function

    Public Function xNamesAreDifferent(ByVal x As XName, ByVal y As XName) As Boolean
        If x Is y Then Return False
        If x Is Nothing Then If y Is Nothing Then Return False Else Return True
        If y Is Nothing Then Return True
        Return Not x.Equals(y)
    End Function

    ''' <summary>
    ''' An empty attribute is treated like a missing one and gives defaultValue rather than
    ''' XNamespace.None.
    ''' </summary>
    Public Function xmlGetAttributeXNamespace(ByVal a As XAttribute, Optional ByVal defaultValue As XNamespace = Nothing) As XNamespace
        If a Is Nothing Then Return defaultValue
        If a.Value = "" Then Return defaultValue
        Return a.Value
    End Function

    ''' <summary>
    ''' The text must be an absolute URI; relative text makes the Uri constructor throw
    ''' UriFormatException.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeUri(ByVal a As XAttribute, Optional ByVal defaultValue As System.Uri = Nothing) As System.Uri
        If a Is Nothing Then Return defaultValue
        Dim s As String = a.Value
        Return New System.Uri(s)
    End Function

    ''' <summary>
    ''' PaddingConverter reads the comma list that xmlSetAttributeMargin writes with the same
    ''' converter.
    ''' </summary>
    Public Function xmlGetAttributeMargin(ByVal a As XAttribute, Optional ByVal defaultValue As Padding = Nothing) As Padding
        If a Is Nothing Then Return defaultValue
        Dim pc As New PaddingConverter()
        Return CType(pc.ConvertFromString(a.Value), Padding)
    End Function

    ''' <summary>
    ''' The stored padding is in twips and is converted to pixels with twipsToPixels before the
    ''' CellPadding is built. xmlSetAttributeCellPadding does the reverse with pixelsToTwips.
    ''' </summary>
    Public Function xmlGetAttributeCellPadding(ByVal a As XAttribute, Optional defaultValue As CellPadding = Nothing) As CellPadding
        If a Is Nothing Then Return defaultValue
        Dim pc As New PaddingConverter()
        Dim p As Padding = CType(pc.ConvertFromString(a.Value), Padding)
        p = twipsToPixels(p)
        Return New CellPadding(p.Left, p.Top, p.Right, p.Bottom)
    End Function

    ''' <summary>
    ''' A missing attribute gives a new superState holding defaultValue. Otherwise
    ''' superState.tryParse fills state, with unknown as its fallback.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeSuperState(ByVal xa As XAttribute, Optional ByVal defaultValue As superState.enumSuperState = superState.enumSuperState.unknown) As superState
        Dim state As superState = Nothing
        If IsNothing(xa) Then Return New superState(defaultValue)
        superState.tryParse(state, xa.Value, superState.enumSuperState.unknown)
        Return state
    End Function

    ''' <summary>
    ''' As above, but returns only the enumSuperState value.
    ''' </summary>
    Public Function xmlGetAttributeSuperStateState(ByVal xa As XAttribute, Optional ByVal defaultValue As superState.enumSuperState = superState.enumSuperState.unknown) As superState.enumSuperState
        Dim state As superState.enumSuperState = superState.enumSuperState.neither
        If IsNothing(xa) Then
            state = defaultValue
        Else
            superState.tryParse(state, xa.Value, superState.enumSuperState.unknown)
        End If
        Return state
    End Function

    ''' <summary>
    ''' defaultValue is an Object so that a Color can be passed optionally; CType(Nothing, Color)
    ''' yields Color.Empty.
    ''' </summary>
    Public Function xmlGetAttributeColor(ByVal xa As XAttribute, Optional ByVal defaultValue As Object = Nothing) As Color
        If xa Is Nothing Then Return CType(defaultValue, Color)
        Return xmlColorFromHexString(xa.Value)
    End Function

    ''' <summary>
    ''' Reads the older Base64 colour form and writes both the stored text and its hex equivalent to
    ''' the console.
    ''' </summary>
    Public Function xmlGetAttributeColorDeprecated(ByVal xa As XAttribute, Optional ByVal defaultValue As Color = Nothing) As Color
        If xa Is Nothing Then Return defaultValue
        xmlGetAttributeColorDeprecated = colorFromStringDeprecated(xa.Value)
        Console.WriteLine("xmlGetAttributeColorDeprecated from:{0} to:{1}", xa.Value, xmlColorToHexString(xmlGetAttributeColorDeprecated))
    End Function

    ''' <summary>
    ''' Decodes the Base64 text and reads its first four bytes as an Int32 ARGB value, in the
    ''' machine's byte order.
    ''' </summary>
    Private Function colorFromStringDeprecated(ByVal colorString As String) As Color
        Return Color.FromArgb(BitConverter.ToInt32(Convert.FromBase64String(colorString), 0))
    End Function

    ''' <summary>
    ''' Starts from defaultValue, or moduleSysGeneral.fonts.fontGroupDisplay.body when none is
    ''' given, and applies each comma-separated token, lower-cased. A number sets the size through
    ''' forceBetween(6, 32, ...); the words bold, underline, strikeout and italic switch those
    ''' styles on; any other token becomes the family name. Styles can only be added, so a bold
    ''' default stays bold, and later size or name tokens replace earlier ones. For example, 'Arial,
    ''' 10, bold' gives family 'arial', size 10, Bold.
    ''' </summary>
    Public Function xmlGetAttributeFont(ByVal xa As XAttribute, Optional ByVal defaultValue As Font = Nothing) As Font
        If IsNothing(defaultValue) Then defaultValue = moduleSysGeneral.fonts.fontGroupDisplay.body
        If xa Is Nothing Then Return defaultValue
        Dim fontFamilyName As String = defaultValue.Name
        Dim fontSize As Single = defaultValue.Size
        Dim fontBold As Boolean = defaultValue.Bold
        Dim fontUnderline As Boolean = defaultValue.Underline
        Dim fontStrikeout As Boolean = defaultValue.Strikeout
        Dim fontItalic As Boolean = defaultValue.Italic
        Dim style As Drawing.FontStyle
        Dim lst() As String = xa.Value.Split(","c)
        For Each s As String In lst
            s = s.Trim.ToLower
            If IsNumeric(s) Then
                If Single.TryParse(s, fontSize) Then
                    fontSize = forceBetween(6, 32, fontSize)
                End If
            ElseIf s = "bold" Then
                fontBold = True
            ElseIf s = "underline" Then
                fontUnderline = True
            ElseIf s = "strikeout" Then
                fontStrikeout = True
            ElseIf s = "italic" Then
                fontItalic = True
            Else
                fontFamilyName = s
            End If
        Next
        style = Drawing.FontStyle.Regular
        If fontBold Then style = style Or Drawing.FontStyle.Bold
        If fontStrikeout Then style = style Or Drawing.FontStyle.Strikeout
        If fontUnderline Then style = style Or Drawing.FontStyle.Underline
        If fontItalic Then style = style Or Drawing.FontStyle.Italic
        Return New Drawing.Font(fontFamilyName, fontSize, style)
    End Function

    ''' <summary>
    ''' Hands the text to classWsFont.get together with wsAxis; a missing attribute gives
    ''' defaultValue.
    ''' </summary>
    Public Function xmlGetAttributeWsFont(ByVal wsAxis As classWsAxis, ByVal a As XAttribute, Optional ByVal defaultValue As classWsFont = Nothing) As classWsFont
        If a Is Nothing Then Return defaultValue
        Return classWsFont.get(wsAxis, a.Value)
    End Function

    ''' <summary>
    ''' Builds a culture only when moduleSysGeneral.cultureExists accepts the name; otherwise
    ''' returns defaultValue.
    ''' </summary>
    Public Function xmlGetAttributeCultureInfo(ByVal xa As XAttribute, Optional ByVal defaultValue As System.Globalization.CultureInfo = Nothing) As System.Globalization.CultureInfo
        If xa Is Nothing Then Return defaultValue
        If moduleSysGeneral.cultureExists(xa.Value) Then Return New System.Globalization.CultureInfo(xa.Value)
        Return defaultValue
    End Function

    ''' <summary>
    ''' XmlNode reader. A missing attribute throws xmlAttributeNotFoundException by default, and
    ''' gives [default] only when throwException is False.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetAttributeString(ByVal xmlNode As XmlNode, ByVal name As String, Optional ByVal [default] As String = "", Optional throwException As Boolean = True) As String
        Dim attribute As System.Xml.XmlAttribute = xmlNode.Attributes(name)
        If attribute Is Nothing Then
            If throwException Then
                Throw New xmlAttributeNotFoundException(name)
            Else
                Return [default]
            End If
        Else
            Return attribute.Value
        End If
    End Function

    ''' <summary>
    ''' XmlConvert.ToBoolean accepts only 'true', 'false', '1' and '0', with surrounding whitespace
    ''' allowed. This is stricter than the CBool-based XAttribute overload; other text throws
    ''' FormatException.
    ''' </summary>
    Public Function xmlGetAttributeBoolean(ByVal xmlNode As XmlNode, ByVal name As String, Optional ByVal [default] As Boolean = False, Optional throwException As Boolean = True) As Boolean
        Dim attribute As System.Xml.XmlAttribute = xmlNode.Attributes.Item(name)
        If attribute Is Nothing Then
            If throwException Then
                Throw New xmlAttributeNotFoundException(name)
            Else
                Return [default]
            End If
        Else
            Return XmlConvert.ToBoolean(attribute.Value)
        End If
    End Function

    ''' <summary>
    ''' Reads the attribute as a prefixed name via getXmlQualifiedName. An unresolved prefix comes
    ''' back with an empty namespace rather than an error.
    ''' </summary>
    Public Function xmlGetAttributeXmlQualifiedName(ByVal xmlNode As XmlNode, ByVal name As String, ByVal xmlNamespaceManager As XmlNamespaceManager, ByVal defaultNamespaceName As String, Optional ByVal [default] As XmlQualifiedName = Nothing, Optional throwException As Boolean = True) As XmlQualifiedName
        Dim qualifiedName As XmlQualifiedName = Nothing
        If xmlNode.Attributes.Item(name) Is Nothing Then
            If throwException Then
                Throw New xmlAttributeNotFoundException(name)
            Else
                Return [default]
            End If
        Else
            qualifiedName = getXmlQualifiedName(xmlNode.Attributes.Item(name).Value, xmlNamespaceManager, defaultNamespaceName)
            Return qualifiedName
        End If
    End Function

    ''' <summary>
    ''' Like the method above, but reports failure. It returns False, or throws
    ''' XmlQualifiedNameConversionException carrying the attribute name, when the resolved namespace
    ''' is empty.
    ''' </summary>
    Public Function tryXmlGetAttributeXmlQualifiedName(ByRef xmlQualifiedName As XmlQualifiedName, ByVal xmlNode As XmlNode, ByVal name As String, ByVal xmlNamespaceManager As XmlNamespaceManager, ByVal defaultNamespaceName As String, Optional ByVal [default] As XmlQualifiedName = Nothing, Optional throwException As Boolean = True) As Boolean
        If xmlNode.Attributes.Item(name) Is Nothing Then
            If throwException Then
                Throw New xmlAttributeNotFoundException(name)
            Else
                xmlQualifiedName = [default]
            End If
        Else
            xmlQualifiedName = getXmlQualifiedName(xmlNode.Attributes.Item(name).Value, xmlNamespaceManager, defaultNamespaceName)
        End If
        If String.IsNullOrEmpty(xmlQualifiedName.Namespace) Then
            If throwException Then
                Throw New XmlQualifiedNameConversionException(name)
            End If
            Return False
        End If
        Return True
    End Function

    Public Sub setAttribute(ByVal xe As XElement, ByVal xn As XName, ByVal value As Object)
        xe.SetAttributeValue(xn, value)
    End Sub

    ''' <summary>
    ''' With setNull, False removes the attribute, because SetAttributeValue deletes it when given
    ''' Nothing; only True is then written.
    ''' </summary>
    Public Sub setAttribute(ByVal xe As XElement, ByVal xn As XName, ByVal value As Boolean, Optional ByVal setNull As Boolean = True)
        If setNull Then
            xe.SetAttributeValue(xn, IIf(value, True, Nothing))
        Else
            xe.SetAttributeValue(xn, value)
        End If
    End Sub

    ''' <summary>
    ''' With setNull, Nothing and '' both remove the attribute, since VB's = treats them as equal.
    ''' </summary>
    Public Sub setAttribute(ByVal xe As XElement, ByVal xn As XName, ByVal value As String, Optional ByVal setNull As Boolean = True)
        If setNull Then
            xe.SetAttributeValue(xn, IIf(value = "", Nothing, value))
        Else
            xe.SetAttributeValue(xn, value)
        End If
    End Sub

    ''' <summary>
    ''' With setNull, nullValue (-1 by default) removes the attribute, so 0 is still written.
    ''' </summary>
    Public Sub setAttribute(ByVal xe As XElement, ByVal xn As XName, ByVal value As Integer, Optional ByVal setNull As Boolean = True, Optional ByVal nullValue As Integer = -1)
        If setNull Then
            xe.SetAttributeValue(xn, IIf(value = nullValue, Nothing, value))
        Else
            xe.SetAttributeValue(xn, value)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a value to be left out (Nothing or '' when returnNull is set), ready for
    ''' SetAttributeValue, which removes the attribute on Nothing; otherwise returns the value
    ''' itself. The value-returning helpers below follow the same convention.
    ''' </summary>
    Public Function xmlSetAttributeString(ByVal value As String, Optional ByVal returnNull As Boolean = True) As Object
        If returnNull AndAlso String.IsNullOrEmpty(value) Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' False is the omitted value, so only True is kept when returnNull is set.
    ''' </summary>
    Public Function xmlSetAttributeBoolean(ByVal value As Boolean, Optional ByVal returnNull As Boolean = True) As Object
        If returnNull AndAlso Not value Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' 0 is the omitted value. Compare xmlSetAttributeIndex, where 0 is kept and -1 is omitted.
    ''' </summary>
    Public Function xmlSetAttributeInteger(ByVal value As Integer, Optional ByVal returnNull As Boolean = True) As Object
        If returnNull AndAlso value = 0 Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' NaN is the omitted value. Infinities pass through, and LINQ to XML writes them as 'INF' and
    ''' '-INF'.
    ''' </summary>
    Public Function xmlSetAttributeDouble(ByVal value As Double, Optional ByVal returnNull As Boolean = True) As Object
        If returnNull AndAlso Double.IsNaN(value) Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' Counterpart of xmlGetAttributeDecimals: NaN becomes Nothing and positive infinity becomes
    ''' 'INF'. Other values, negative infinity included, are returned as Double.
    ''' </summary>
    Public Function xmlSetAttributeDecimals(ByVal value As Double) As Object
        If Double.IsNaN(value) Then
            Return Nothing
        ElseIf Double.IsPositiveInfinity(value) Then
            Return "INF"
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' -1 marks the absence of an index and is omitted when returnNull is True.
    ''' </summary>
    Public Function xmlSetAttributeIndex(ByVal value As Integer, Optional ByVal returnNull As Boolean = True) As Object
        If value = -1 AndAlso returnNull Then
            Return Nothing
        End If
        Return value
    End Function

    ''' <summary>
    ''' All-zero padding gives Nothing; anything else gives PaddingConverter's text, which
    ''' xmlGetAttributeMargin reads back.
    ''' </summary>
    Public Function xmlSetAttributeMargin(ByVal value As Padding, Optional ByVal returnNull As Boolean = True) As Object
        If value.Left = 0 AndAlso value.Top = 0 AndAlso value.Right = 0 AndAlso value.Bottom = 0 Then
            Return Nothing
        End If
        Dim pc As New PaddingConverter()
        Return pc.ConvertToString(value)
    End Function

    ''' <summary>
    ''' Converts pixels to twips before formatting, the reverse of xmlGetAttributeCellPadding.
    ''' All-zero padding gives Nothing.
    ''' </summary>
    Public Function xmlSetAttributeCellPadding(ByVal value As CellPadding, Optional ByVal returnNull As Boolean = True) As Object
        If value.Left = 0 AndAlso value.Top = 0 AndAlso value.Right = 0 AndAlso value.Bottom = 0 Then
            Return Nothing
        End If
        Dim pc As New PaddingConverter()
        Return pc.ConvertToString(pixelsToTwips(value))
    End Function

    ''' <summary>
    ''' A null bit check gives Nothing when returnNull is set; otherwise its hex text, joined with
    ''' commas.
    ''' </summary>
    Public Function xmlSetAttributeBitCheck(ByVal bitCheck As bitChecker.classBitCheck, Optional ByVal returnNull As Boolean = True) As Object
        If returnNull AndAlso bitCheck.isNull Then Return Nothing
        Return bitCheck.getHex(",")
    End Function

    Public Function xmlSetAttributeLines(ByVal value As classLines, Optional ByVal returnNull As Boolean = True) As Object
        If returnNull AndAlso IsNothing(value) Then Return Nothing
        Return classLines.getAttributeValue(value)
    End Function

    ''' <summary>
    ''' Rectangle.IsEmpty means all four values are 0, and only then is Nothing returned when
    ''' returnNull is set. The 'x, y, w, h' text is what xmlGetAttributeRectangle reads.
    ''' </summary>
    Public Function xmlSetAttributeRectangle(ByVal value As Rectangle, Optional ByVal returnNull As Boolean = True) As Object
        If value.IsEmpty And returnNull Then Return Nothing
        Return value.X.ToString & ", " & value.Y.ToString & ", " & value.Width.ToString & ", " & value.Height.ToString
    End Function

    ''' <summary>
    ''' RectangleF.IsEmpty is True when width or height is 0 or less, so a RectangleF with a
    ''' position but no size is omitted too.
    ''' </summary>
    Public Function xmlSetAttributeRectangleF(ByVal value As RectangleF, Optional ByVal returnNull As Boolean = True) As Object
        If value.IsEmpty And returnNull Then Return Nothing
        Return value.X.ToString & ", " & value.Y.ToString & ", " & value.Width.ToString & ", " & value.Height.ToString
    End Function

    ''' <summary>
    ''' PointF.IsEmpty means both coordinates are 0.
    ''' </summary>
    Public Function xmlSetAttributePointF(ByVal value As PointF, Optional ByVal returnNull As Boolean = True) As Object
        If value.IsEmpty And returnNull Then Return Nothing
        Return value.X.ToString & ", " & value.Y.ToString
    End Function

    ''' <summary>
    ''' Sets or removes a child element and returns whether the document changed. With removeIfNull
    ''' and value equal to nullValue (False by default), an existing child is removed. Otherwise a
    ''' missing child is added. An existing child is rewritten only when its text does not parse to
    ''' the same value, so both 'true' and 'True' count as unchanged for True. The overloads below
    ''' follow the same steps.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Boolean, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Boolean = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim b As Boolean
            If Boolean.TryParse(xe.Value, b) Then
                If [Object].Equals(b, value) Then Return False
            End If
            xe.Value = value.ToString
            Return True
        End If
    End Function

    ''' <summary>
    ''' With the default nullValue of 0, removeIfNull drops the child when value is 0.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Integer, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Integer = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim i As Integer
            If Integer.TryParse(xe.Value, i) Then
                If [Object].Equals(i, value) Then Return False
            End If
            xe.Value = value.ToString
            Return True
        End If
    End Function

    ''' <summary>
    ''' Object.Equals treats NaN as equal to NaN, so NaN can serve as nullValue, which the =
    ''' operator could not.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Double, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Double = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim b As Double
            If Double.TryParse(xe.Value, b) Then
                If [Object].Equals(b, value) Then Return False
            End If
            xe.Value = value.ToString
            Return True
        End If
    End Function

    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Decimal, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Decimal = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim dec As Decimal
            If Decimal.TryParse(xe.Value, dec) Then
                If [Object].Equals(dec, value) Then Return False
            End If
            xe.Value = value.ToString
            Return True
        End If
    End Function

    ''' <summary>
    ''' A Nullable with no value boxes to Nothing, so with the default nullValue, removeIfNull
    ''' removes the child. Without removeIfNull, the child's text becomes '' because an empty
    ''' Nullable's ToString gives ''.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Nullable(Of Decimal), Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Nullable(Of Decimal) = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim dec As Decimal
            If Decimal.TryParse(xe.Value, dec) Then
                If [Object].Equals(dec, value) Then Return False
            End If
            xe.Value = value.ToString
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares the child's raw text with value, so any textual difference, even whitespace, counts
    ''' as a change. Adding with a Nothing value creates an empty element.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As String, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As String = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            If [Object].Equals(xe.Value, value) Then Return False
            xe.Value = value
            Return True
        End If
    End Function

    ''' <summary>
    ''' Stored as '#' plus ARGB hex. Object.Equals on Color also compares how the colour was made,
    ''' so a named colour and the same ARGB from FromArgb differ when tested against nullValue. The
    ''' update check, however, compares hex text only.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Color, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Color = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, xmlColorToHexString(value)))
            Return True
        Else
            If [Object].Equals(xe.Value, xmlColorToHexString(value)) Then Return False
            xe.Value = xmlColorToHexString(value)
            Return True
        End If
    End Function

    ''' <summary>
    ''' On update only the date is written, as yyyy-MM-dd, so the time of day is dropped. Existing
    ''' text that parses to the same Date is left alone.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Date, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Date = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim d As Date
            If Date.TryParse(xe.Value, d) Then
                If [Object].Equals(d, value) Then Return False
            End If
            xe.Value = value.ToString("yyyy-MM-dd")
            Return True
        End If
    End Function

    ''' <summary>
    ''' With no value, the child's text becomes ''; otherwise this behaves as the Date overload.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Nullable(Of Date), Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Nullable(Of Date) = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, value))
            Return True
        Else
            Dim d As Date
            If Date.TryParse(xe.Value, d) Then
                If [Object].Equals(d, value) Then Return False
            End If
            xe.Value = If(value.HasValue, value.Value.ToString("yyyy-MM-dd"), "")
            Return True
        End If
    End Function

    ''' <summary>
    ''' The image is turned into text by imageToString and compared as text. Object.Equals on images
    ''' compares references, so with nullValue Nothing the child is removed only for a Nothing
    ''' image.
    ''' </summary>
    Public Function xmlSetElementValue(ByVal xeParent As XElement, ByVal xName As XName, ByVal value As Image, Optional ByVal removeIfNull As Boolean = False, Optional ByVal nullValue As Image = Nothing) As Boolean
        Dim xe As XElement = xeParent.Element(xName)
        If removeIfNull AndAlso [Object].Equals(value, nullValue) Then
            If IsNothing(xe) Then Return False
            xe.Remove()
            Return True
        End If
        Dim xmlString As String = imageToString(value)
        If IsNothing(xe) Then
            xeParent.Add(New XElement(xName, xmlString))
            Return True
        Else
            If [Object].Equals(xe.Value, xmlString) Then Return False
            xe.Value = xmlString
            Return True
        End If
    End Function


    ''' <summary>
    ''' defaultValue is an Object, and CDate(Nothing) gives Date's default. Unlike
    ''' xmlGetElementValueDate, the text is not trimmed.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function xmlGetElementDateValue(ByVal xeParent As XElement, ByVal name As XName, Optional ByVal defaultValue As Object = Nothing) As DateTime
        Dim xe As XElement = xeParent.Element(name)
        If xe Is Nothing Then Return CDate(defaultValue)
        Return CDate(xe.Value)
    End Function

    ''' <summary>
    ''' Removes the attribute when value equals setThisValueToNothing, False by default, so only the
    ''' other value is written. IIf boxes both branches, and SetAttributeValue removes the attribute
    ''' when given Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeBoolean(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Boolean, Optional ByVal setThisValueToNothing As Boolean = False)
        xe.SetAttributeValue(attributeName, IIf(value = setThisValueToNothing, Nothing, value))
    End Sub

    ''' <summary>
    ''' '' and Nothing both count as the omitted value by default, since VB's = treats them alike.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeString(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As String, Optional ByVal setThisValueToNothing As String = "")
        xe.SetAttributeValue(attributeName, IIf(value = setThisValueToNothing, Nothing, value))
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeInteger(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Integer, Optional ByVal setThisValueToNothing As Integer = 0)
        xe.SetAttributeValue(attributeName, IIf(value = setThisValueToNothing, Nothing, value))
    End Sub

    Public Sub xmlSetAttributeSingle(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Single, Optional ByVal setThisValueToNothing As Single = 0)
        xe.SetAttributeValue(attributeName, IIf(value = setThisValueToNothing, Nothing, value))
    End Sub

    ''' <summary>
    ''' Object.Equals is needed because NaN = NaN is False; with it, the default NaN is omitted.
    ''' </summary>
    Public Sub xmlSetAttributeDouble(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Double, Optional ByVal setThisValueToNothing As Double = Double.NaN)
        xe.SetAttributeValue(attributeName, IIf([Object].Equals(value, setThisValueToNothing), Nothing, value))
    End Sub

    ''' <summary>
    ''' There is no omitted value; the decimal is written as given.
    ''' </summary>
    Public Sub xmlSetAttributeDecimal(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Decimal)
        xe.SetAttributeValue(attributeName, value)
    End Sub

    ''' <summary>
    ''' Counterpart of xmlGetAttributeDecimals. Positive infinity is written as 'INF' and NaN
    ''' removes the attribute. Other values, negative infinity included, go through LINQ to XML's
    ''' own number formatting.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeDecimals(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As Double)
        If System.Double.IsPositiveInfinity(value) Then
            xe.SetAttributeValue(attributeName, "INF")
        Else
            xe.SetAttributeValue(attributeName, IIf(Double.IsNaN(value), Nothing, value))
        End If
    End Sub

    ''' <summary>
    ''' Writes only the date, as yyyy-MM-dd. A value equal to setThisValueToNothing (Date's default
    ''' unless given) removes the attribute; that comparison uses the full value, time included.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeDate(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Date, Optional ByVal setThisValueToNothing As Date = Nothing)
        Dim s As String = String.Format("{0:yyyy-MM-dd}", value)
        xe.SetAttributeValue(attributeName, IIf(value = setThisValueToNothing, Nothing, s))
    End Sub

    ''' <summary>
    ''' A Nullable with no value removes the attribute; otherwise the date part is written as
    ''' yyyy-MM-dd.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeDate(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As Date?)
        If IsNothing(value) Then
            xe.SetAttributeValue(attributeName, Nothing)
            Exit Sub
        End If
        Dim s As String = value.Value.ToString("yyyy-MM-dd")
        xe.SetAttributeValue(attributeName, s)
    End Sub

    ''' <summary>
    ''' Writes the member name, such as bottomRight, which xmlGetAttributeAlignment parses back.
    ''' </summary>
    Public Sub xmlSetAttributeAlignment(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As enumAlignment, Optional ByVal setThisValueToNothing As enumAlignment = enumAlignment.default)
        If IsNothing(value) Then
            xe.SetAttributeValue(attributeName, Nothing)
            Exit Sub
        End If
        xe.SetAttributeValue(attributeName, value.ToString)
    End Sub

    ''' <summary>
    ''' Delegates to the enum overload with the wrapped state.
    ''' </summary>
    Public Sub xmlSetAttributeSuperState(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As superState, Optional ByVal setThisValueToNothing As superState.enumSuperState = superState.enumSuperState.default, Optional ByVal forceTrueFalse As Boolean = False)
        xmlSetAttributeSuperState(xe, attributeName, value.state, setThisValueToNothing, forceTrueFalse)
    End Sub

    ''' <summary>
    ''' A value equal to setThisValueToNothing (default unless given) removes the attribute. Any
    ''' other state is written as superState.getXmlAttributeValue formats it, with forceTrueFalse
    ''' passed through.
    ''' </summary>
    Public Sub xmlSetAttributeSuperState(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As superState.enumSuperState, Optional ByVal setThisValueToNothing As superState.enumSuperState = superState.enumSuperState.default, Optional ByVal forceTrueFalse As Boolean = False)
        If Object.Equals(value, setThisValueToNothing) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, superState.getXmlAttributeValue(value, forceTrueFalse))
        End If
    End Sub

    ''' <summary>
    ''' Zero padding removes the attribute. Otherwise pixels are converted to twips, which is what
    ''' xmlGetAttributeCellPadding expects when reading.
    ''' </summary>
    Public Sub xmlSetAttributeCellPadding(ByRef xe As XElement, ByRef attributeName As XName, ByVal value As CellPadding)
        If IsNothing(value) OrElse (value.Left = 0 AndAlso value.Top = 0 AndAlso value.Right = 0 AndAlso value.Bottom = 0) Then
            xe.SetAttributeValue(attributeName, Nothing)
            Exit Sub
        End If
        Dim pc As New PaddingConverter()
        xe.SetAttributeValue(attributeName, pc.ConvertToString(pixelsToTwips(value)))
    End Sub

    ''' <summary>
    ''' Color.Empty, the default for setThisValueToNothing, removes the attribute; other colours are
    ''' written as '#' plus ARGB hex.
    ''' </summary>
    Public Sub xmlSetAttributeColor(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As Color, Optional ByVal setThisValueToNothing As Color = Nothing)
        xe.SetAttributeValue(attributeName, IIf(value = setThisValueToNothing, Nothing, xmlColorToHexString(value)))
    End Sub

    ''' <summary>
    ''' Nothing removes the attribute. A Uri is stored as its ToString text, the unescaped form,
    ''' which xmlGetAttributeUri reads back when it is absolute.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeUri(ByRef xe As XElement, ByVal attributeName As XName, ByRef uri As System.Uri)
        xe.SetAttributeValue(attributeName, uri)
    End Sub

    ''' <summary>
    ''' Writes 'Name, Size' followed by any of bold, underline, strikeout and italic, the list form
    ''' xmlGetAttributeFont reads. For example, a bold 10-point Arial gives 'Arial, 10, bold'.
    ''' </summary>
    Public Sub xmlSetAttributeFont(ByRef xe As XElement, ByVal attributeName As XName, ByVal font As Font)
        If IsNothing(font) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            Dim s As String = font.Name & ", " & font.Size
            If font.Bold Then s = stringAdd(s, "bold", ", ")
            If font.Underline Then s = stringAdd(s, "underline", ", ")
            If font.Strikeout Then s = stringAdd(s, "strikeout", ", ")
            If font.Italic Then s = stringAdd(s, "italic", ", ")
            xe.SetAttributeValue(attributeName, s)
        End If
    End Sub

    ''' <summary>
    ''' Writes key=value items joined by ','. fontFamilyName is written when set and fontSize unless
    ''' it is -1; then each superState style is passed to its setAttributeItem with s and the
    ''' default state. When nothing was added, the attribute is removed rather than written empty.
    ''' </summary>
    Public Sub xmlSetAttributeWsFont(ByRef xe As XElement, ByVal attributeName As XName, ByVal wsfont As classWsFont)
        If IsNothing(wsfont) Then
            xe.SetAttributeValue(attributeName, Nothing)
            Exit Sub
        End If
        Dim s As String = ""
        If Not String.IsNullOrEmpty(wsfont.fontFamilyName) Then s = stringAdd(s, "fontFamilyName=" & wsfont.fontFamilyName, ",")
        If wsfont.fontSize <> -1 Then s = stringAdd(s, "fontSize=" & wsfont.fontSize, ",")
        wsfont.fontBold.setAttributeItem(s, "fontBold", superState.enumSuperState.default)
        wsfont.fontUnderline.setAttributeItem(s, "fontUnderline", superState.enumSuperState.default)
        wsfont.fontStrikeout.setAttributeItem(s, "fontStrikeout", superState.enumSuperState.default)
        wsfont.fontItalic.setAttributeItem(s, "fontItalic", superState.enumSuperState.default)
        If String.IsNullOrEmpty(s) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, s)
        End If
    End Sub

    ''' <summary>
    ''' Writes Enum.ToString, which for a combination in a Flags enum gives the comma list that
    ''' xmlGetAttributeEnum splits back. A value equal to setThisValueToNothing removes the
    ''' attribute.
    ''' </summary>
    Public Sub xmlSetAttributeEnum(ByRef xe As XElement, ByVal attributeName As XName, ByVal enumValue As [Enum], Optional ByVal setThisValueToNothing As [Enum] = Nothing)
        If [Object].Equals(enumValue, setThisValueToNothing) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, enumValue.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Function form: returns Nothing for the omitted value, otherwise the member name text.
    ''' </summary>
    Public Function xmlSetAttributeEnum(ByVal enumValue As [Enum], Optional ByVal setThisValueToNothing As [Enum] = Nothing) As Object
        If [Object].Equals(enumValue, setThisValueToNothing) Then
            Return Nothing
        Else
            Return enumValue.ToString
        End If
    End Function

    ''' <summary>
    ''' Stores the culture's Name; Nothing removes the attribute.
    ''' </summary>
    Public Sub xmlSetAttributeCultureInfo(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As System.Globalization.CultureInfo)
        If IsNothing(value) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, value.Name)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the function form of xmlSetAttributeBoolean, False is kept unless
    ''' setFalseValueToNothing is True.
    ''' </summary>
    Public Function xmlSetBooleanAttribute(ByVal value As Boolean, Optional ByVal setFalseValueToNothing As Boolean = False) As Object
        If setFalseValueToNothing And Not value Then Return Nothing
        Return value
    End Function

    ''' <summary>
    ''' Stores the namespace URI text; Nothing removes the attribute.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub xmlSetAttributeXNamespace(ByRef ex As XElement, ByVal attributeName As XName, ByVal value As XNamespace)
        If IsNothing(value) Then
            ex.SetAttributeValue(attributeName, Nothing)
        Else
            ex.SetAttributeValue(attributeName, value.NamespaceName)
        End If
    End Sub

    ''' <summary>
    ''' objectsEqual decides when the attribute is removed. Otherwise the name is written through
    ''' xmlQualifiedNameToString, as prefix:name when the manager binds a prefix.
    ''' </summary>
    Public Sub xmlSetAttributeXmlQualifiedName(ByRef ex As XElement, ByVal attributeName As XName, ByVal value As XmlQualifiedName, Optional ByVal xmlNamespaceManager As XmlNamespaceManager = Nothing, Optional ByVal setThisValueToNothing As XmlQualifiedName = Nothing)
        If objectsEqual(value, setThisValueToNothing) Then
            ex.SetAttributeValue(attributeName, Nothing)
        Else
            ex.SetAttributeValue(attributeName, xmlQualifiedNameToString(value, xmlNamespaceManager))
        End If
    End Sub

    ''' <summary>
    ''' value must not be Nothing, since isNull is read from it. A null check is removed when
    ''' setNullToNothing is set; otherwise it is written as comma-joined hex.
    ''' </summary>
    Public Sub xmlSetAttributeBitCheck(ByRef ex As XElement, ByVal attributeName As XName, ByVal value As classBitCheck, Optional ByVal setNullToNothing As Boolean = True)
        If setNullToNothing And value.isNull Then
            ex.SetAttributeValue(attributeName, Nothing)
        Else
            ex.SetAttributeValue(attributeName, value.getHex(","))
        End If
    End Sub

    Public Sub xmlSetAttributeLines(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As classLines, Optional ByVal setNullToNothing As Boolean = True)
        If setNullToNothing And IsNothing(value) Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, classLines.getAttributeValue(value))
        End If
    End Sub

    ''' <summary>
    ''' Rectangle.IsEmpty, meaning all four values are 0, removes the attribute; otherwise 'x, y, w,
    ''' h' is written.
    ''' </summary>
    Public Sub xmlSetAttributeRectangle(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As Rectangle)
        If value.IsEmpty Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, value.X.ToString & ", " & value.Y.ToString & ", " & value.Width.ToString & ", " & value.Height.ToString)
        End If
    End Sub

    ''' <summary>
    ''' RectangleF.IsEmpty is True for a width or height of 0 or less, so such rectangles are
    ''' removed even when placed away from the origin.
    ''' </summary>
    Public Sub xmlSetAttributeRectangleF(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As RectangleF)
        If value.IsEmpty Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, value.X.ToString & ", " & value.Y.ToString & ", " & value.Width.ToString & ", " & value.Height.ToString)
        End If
    End Sub

    Public Sub xmlSetAttributePoint(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As Point)
        If value.IsEmpty Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, value.X.ToString & ", " & value.Y.ToString)
        End If
    End Sub

    Public Sub xmlSetAttributePointF(ByRef xe As XElement, ByVal attributeName As XName, ByVal value As PointF)
        If value.IsEmpty Then
            xe.SetAttributeValue(attributeName, Nothing)
        Else
            xe.SetAttributeValue(attributeName, value.X.ToString & ", " & value.Y.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Only prefixed text is resolved. With no colon, the method returns False without throwing and
    ''' leaves xName unchanged.
    ''' </summary>
    Public Function tryGetXname(ByRef xName As XName, ByVal sQName As String, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional throwException As Boolean = True) As Boolean
        Dim prefix As String = ""
        Dim id As String = ""
        If qNameSplit(sQName, prefix, id) Then
            Return tryGetXname(xName, prefix, id, xmlNamespaceManager, throwException)
        End If
        Return False
    End Function

    ''' <summary>
    ''' An unbound prefix makes LookupNamespace give Nothing, which converts to a Nothing
    ''' XNamespace; that case throws prefixNotFoundException or returns False.
    ''' </summary>
    Public Function tryGetXname(ByRef xName As XName, ByVal prefix As String, ByVal id As String, ByVal xmlNamespaceManager As XmlNamespaceManager, Optional throwException As Boolean = True) As Boolean
        Dim xn As XNamespace = xmlNamespaceManager.LookupNamespace(prefix)
        If Not xn Is Nothing Then
            xName = xn + id
            Return True
        ElseIf throwException Then
            Throw New prefixNotFoundException(prefix)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when the prefix is unbound.
    ''' </summary>
    Public Function getXNamespace(ByVal prefix As String, ByVal xmlNamespaceManager As XmlNamespaceManager) As XNamespace
        Dim foundNamespace As XNamespace = xmlNamespaceManager.LookupNamespace(prefix)
        Return foundNamespace
    End Function

    Public Function tryGetSchema(ByRef xmlSchema As XmlSchema, ByVal targetNamespace As String, ByVal xmlShemaSet As XmlSchemaSet) As Boolean
        ' ----------------------------------------------------------------------------------------------------------------
        ' this locates an xmlSchema from an xmlSchemaSet by its targetNamespace.
        ' ----------------------------------------------------------------------------------------------------------------
        For Each schema As XmlSchema In xmlShemaSet.Schemas
            ' VB's = treats Nothing and '' alike, so a schema with no target namespace is found
            ' when '' is asked for; the first match in set order wins.
            If schema.TargetNamespace = targetNamespace Then
                xmlSchema = schema
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns whichever type has the higher TypeCode number, or type2 on a tie. For example, Int32
    ''' and Double give Double, while a type with TypeCode Object, such as Uri, loses to any numeric
    ''' type.
    ''' </summary>
    Public Function maxType(ByVal type1 As Type, ByVal type2 As Type) As Type
        If Type.GetTypeCode(type1) > Type.GetTypeCode(type2) Then
            Return type1
        Else
            Return type2
        End If
    End Function

    ''' <summary>
    ''' Maps an XML Schema or XBRL type name, matched case-sensitively, to the CLR type used to hold
    ''' its values. Integer names from integer to unsignedInt, long and unsignedLong included, map
    ''' to Integer, while short and byte keep their own types. Decimal-family names and float map to
    ''' Double, the binary forms to Byte(), and calendar fragments such as gYear to String.
    ''' </summary>
    Public Function getDataType(ByVal xmlTypeName As String) As Type
        Select Case xmlTypeName

            'primative

            Case "Name", "NCName", "token", "language" : Return GetType(String)

            Case "string",
                 "normalizedString",
                 "normalizedStringItemType" : Return GetType(String)

            Case "boolean" : Return GetType(Boolean)
            Case "hexBinary" : Return GetType(Byte())
            Case "base64Binary" : Return GetType(Byte())
            Case "anyURI" : Return GetType(System.Uri)

            Case "QName" : Return GetType(XmlQualifiedName)
            Case "duration" : Return GetType(durationDataType)

            Case "date" : Return GetType(Date)
            Case "dateUnion",
                 "dateTime" : Return GetType(Date)

            Case "gYear",
                "gYearMonth",
                "gMonthDay",
                "gMonth",
                "gDay" : Return GetType(String)

            Case "time" : Return GetType(Date)

            Case "decimal",
                 "double",
                 "monetary",
                 "shares",
                 "pure" : Return GetType(Double)

            Case "integer",
                "nonPositiveInteger",
                "positiveInteger",
                "negativeInteger",
                "nonNegativeInteger",
                "long",
                "unsignedLong",
                "int",
                "unsignedInt" : Return GetType(Integer)

            Case "short", "unsignedShort" : Return GetType(Short)
            Case "byte", "unsignedByte" : Return GetType(Byte)
            Case "float" : Return GetType(Double)

            'XBRLi Data Types
            Case "stringItemType" : Return GetType(String)
            Case "escapedItemType" : Return GetType(String)
            Case "nodeItemType" : Return GetType(String)
            Case "xmlNodesItemType" : Return GetType(String)
            Case "NMTOKEN" : Return GetType(String)
            Case "pureItemType",
                "decimalItemType",
                "monetaryItemType",
                "QNameItemType" : Return GetType(Double)

            Case "tokenItemType" : Return GetType(String)

            Case Else : Stop
        End Select
    End Function

    ''' <summary>
    ''' Serialises obj with an XmlSerializer for T into memory through a StreamWriter, then parses
    ''' the written bytes back as UTF-8 into an element. obj must be an instance the serializer for
    ''' T accepts; the bytes are read inside the Using blocks, after Serialize has written through
    ''' the writer.
    ''' </summary>
    Public Function ToXElement(Of T)(obj As Object) As XElement
        Using stream As MemoryStream = New MemoryStream()
            Using writer As TextWriter = New StreamWriter(stream)
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(T))
                serializer.Serialize(writer, obj)
                ToXElement = XElement.Parse(System.Text.Encoding.UTF8.GetString(stream.ToArray()))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Deserialises T from a reader over the element. The element must have the shape XmlSerializer
    ''' expects for T, as ToXElement produces.
    ''' </summary>
    Public Function FromXElement(Of T)(ByVal xElement As XElement) As T
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(T))
        Return CType(serializer.Deserialize(xElement.CreateReader()), T)
    End Function

    ''' <summary>
    ''' Hex of the signed ARGB value. An opaque colour has its top bit set and gives eight digits,
    ''' e.g. opaque red gives '#FFFF0000'. Low alpha drops leading zeros, so fully transparent black
    ''' gives '#0'.
    ''' </summary>
    Public Function xmlColorToHexString(ByVal c As Color) As String
        Return "#" & Hex(c.ToArgb)
    End Function

    ''' <summary>
    ''' Reverses xmlColorToHexString: '#' is removed and the text is read as a base-16 Int32.
    ''' 'FFFF0000' comes back as the negative value whose bits are opaque red, and shorter forms
    ''' such as '0' also round-trip. Non-hex text throws FormatException.
    ''' </summary>
    Public Function xmlColorFromHexString(ByVal hexValue As String) As Color
        hexValue = hexValue.Replace("#", "")
        Return Color.FromArgb(Convert.ToInt32(hexValue, 16))
    End Function

End Module
