' Loads an XBRL or inline XBRL instance into in-memory contexts, units, facts and footnotes, ties
' it to the schema it references, and can rebuild a plain XBRL instance document from that model.
' The shared getAsync/loadAsync functions drive loading. They fetch the instance from a retriever
' or a zip archive and call load, which sets uri and then assigns the xDocument property; that
' setter parses the document and derives schemaUri. They then fetch that schema and its linkbases
' into xbrlSchema. Concept, label, linkbase and validation lookups delegate to xbrlSchema, so they
' need a completed load. Load failures are returned as an exception and mark the state cancelled
' instead of being thrown.
Imports System.ComponentModel
Imports System.IO.Compression
Imports System.Xml.Schema
Imports libCommon

Public Class classXbrl

    ''' <summary>
    ''' Lifecycle of an instance: loadAsync moves it from new through loading to active on success,
    ''' or to cancelled when an exception is caught.
    ''' </summary>
    Public Enum enumState
        unknown = 0
        [new] = 1
        loading = 2
        cancelled = 3
        active = 4
        saving = 5
        locked = 7
    End Enum

    Public Enum enumType
        unknown
        xbrl
        ixbrl
    End Enum

    Private _state As enumState = enumState.unknown
    Public Property state As enumState
        Get
            Return _state
        End Get
        Set(value As enumState)
            ' Assigning the current value again is ignored, so stateChanged fires only on a real
            ' transition, e.g. new to loading.
            If _state = value Then
                Exit Property
            End If
            _state = value
            RaiseEvent stateChanged(Me, New xbrlStateEventArgs(_state))
        End Set
    End Property
    ''' <summary>
    ''' Event payload carrying the state the instance has just moved to.
    ''' </summary>
    Public Class xbrlStateEventArgs
        Inherits EventArgs
        Public Property state As enumState
        Public Sub New(state As enumState)
            Me.state = state
        End Sub
    End Class

    Private _type As enumType
    Public Property type As enumType
        Get
            Return _type
        End Get
        Set(ByVal _value As enumType)
            _type = _value
        End Set
    End Property

    ''' <summary>
    ''' Namespace manager used to turn prefixes into namespaces and back; the xDocument setter
    ''' replaces it with one built from the parsed document, and fact sorting and QName attributes
    ''' read it.
    ''' </summary>
    Public xmlNamespaceManager As Xml.XmlNamespaceManager
    Private _uri As Uri
    Public Property uri As Uri
        Get
            Return _uri
        End Get
        Set(ByVal _value As Uri)
            _uri = _value
        End Set
    End Property

    Private _schemaUri As Uri
    Public Property schemaUri As Uri
        Get
            Return _schemaUri
        End Get
        Set(ByVal _value As Uri)
            _schemaUri = _value
        End Set
    End Property

    Private _xbrlSchema As classXbrlSchema
    Public Property xbrlSchema As classXbrlSchema
        Get
            Return _xbrlSchema
        End Get
        Set(ByVal _value As classXbrlSchema)
            _xbrlSchema = _value
        End Set
    End Property

    Public Overloads Property xDocument As Xml.Linq.XDocument
        Get
            ' The getter builds a fresh document on every call instead of caching one, so it
            ' always reflects the current contexts, units, facts and footnotes and is always
            ' written as plain XBRL, even after loading inline XBRL.
            Dim _xDocument As New Xml.Linq.XDocument(New Xml.Linq.XDeclaration("1.0", "us-ascii", Nothing))
            loadDocumentComments(_xDocument, "Instance")
            _xDocument.Add(New Xml.Linq.XElement(xbrlSpec.xbrli + "xbrl"))
            ' Namespace declarations come from the namespace manager, so prefixes written on facts
            ' and QName attributes must be declared there to resolve in the output.
            _xDocument.Root.Add(getXmlnsXAttributes(xmlNamespaceManager))
            ' Contexts are copied out of the dictionary and sorted by their own comparison, so
            ' output order does not depend on dictionary insertion order.
            Dim l As List(Of classXbrlContext) = dicContexts.Values.ToList
            l.Sort()
            _xDocument.Root.Add(l.Select(Function(context) context.xElement))
            Dim lUnit As List(Of classXbrlUnit) = dicUnits.Values.ToList
            lUnit.Sort()
            For Each unit In lUnit
                Dim xeUnit As Xml.Linq.XElement = Nothing
                ' A unit is written only when tryGetXElement succeeds; units that cannot produce
                ' an element are silently left out of the output.
                If unit.tryGetXElement(xeUnit, xmlNamespaceManager) Then
                    _xDocument.Root.Add(xeUnit)
                End If
            Next

            ' Sorting reorders the public elements list itself, not a copy, so reading this
            ' property changes the order callers see in elements afterwards.
            elements.Sort()
            _xDocument.Root.Add(elements.Select(Function(element) element.xElement))
            ' The instance uri is passed for both base arguments, so footnote locators are written
            ' relative to the instance itself.
            _xDocument.Root.Add(footnotes.getXElement(uri, uri, xbrlSpec.link + "footnoteLink", xbrlSpec.link + "footnoteArc", xbrlSpec.getXNamespace("arcroleFactFootnote").NamespaceName, xbrlSpec.link + "footnote"))
            Return _xDocument
        End Get

        Set(ByVal _value As Xml.Linq.XDocument)
            ' The namespace manager rebuilt from the document replaces the one load assigned just
            ' before, so the document's own declarations win.
            xmlNamespaceManager = moduleXML.getXmlNamespaceManager(_value)
            xbrlSpec.merge(_value)
            ' The root element decides the type: xbrli:xbrl means plain XBRL and xhtml:html means
            ' inline XBRL; any other root gives unknown, and then no contexts, units or facts are
            ' parsed.
            If _value.Root.Name = xbrlSpec.xbrli + "xbrl" Then
                type = enumType.xbrl
            ElseIf _value.Root.Name = xbrlSpec.getXNamespace("xhtml") + "html" Then
                type = enumType.ixbrl
            Else
                type = enumType.unknown
            End If

            If type = enumType.xbrl Then
                ' uri must already be set, because getUri resolves the schemaRef href against it;
                ' load sets uri before assigning xDocument for this reason.
                Dim strSchemaLocation As String = _value.Root.Element(xbrlSpec.link + "schemaRef").Attribute(xbrlSpec.xlink + "href").xmlGetAttributeString("")
                schemaUri = getUri(strSchemaLocation, uri, UriKind.Absolute, True)
                ' Contexts and units are keyed by their id; ToDictionary throws on a duplicate id,
                ' and that exception surfaces through loadAsync as a cancelled load.
                dicContexts = _value.Root.Elements(xbrlSpec.xbrli + "context").Select(Function(xeContext) New classXbrlContext(Me, xeContext)).ToDictionary(Function(x) x.id, Function(x) x)
                dicUnits = _value.Root.Elements(xbrlSpec.xbrli + "unit").Select(Function(xeUnit) New classXbrlUnit(xeUnit, xmlNamespaceManager)).ToDictionary(Function(x) x.id, Function(x) x)
                ' In plain XBRL every top-level child outside the xbrli and link namespaces is
                ' treated as a fact; for example, a root child in a taxonomy namespace becomes a
                ' fact, while xbrli:context, xbrli:unit and link:schemaRef are skipped.
                elements = _value.Root.Elements.Where(Function(xe) xe.Name.Namespace <> xbrlSpec.xbrli AndAlso xe.Name.Namespace <> xbrlSpec.link).Select(Function(xe) New classXbrlElement(Me, xe)).ToList
                footnotes = New classXbrlResources
                footnotes.merge(Me.uri, _value.Root.Element(xbrlSpec.link + "footnoteLink"), xbrlSpec.link + "footnoteArc", xbrlSpec.link + "footnote")
            ElseIf type = enumType.ixbrl Then
                Const mapReferences As String = "schemaRef"
                Dim xeSchemaRef As Xml.Linq.XElement = Nothing
                ' The first ix:references block that holds a link:schemaRef supplies the schema;
                ' later references blocks are not consulted.
                For Each xeRef As Xml.Linq.XElement In _value.Root.Descendants(xbrlSpec.ix + "references")
                    xeSchemaRef = xeRef.Element(xbrlSpec.link + mapReferences)
                    If IsNothing(xeSchemaRef) Then
                        Continue For
                    Else
                        Exit For
                    End If
                Next
                Dim strSchemaLocation As String = xeSchemaRef.Attribute(xbrlSpec.xlink + "href").xmlGetAttributeString("")
                schemaUri = getUri(strSchemaLocation, uri, UriKind.Absolute, True)
                ' Contexts and units are searched anywhere below the root, because inline XBRL
                ' keeps them nested in the XHTML body rather than as root children.
                dicContexts = _value.Root.Descendants.Elements(xbrlSpec.xbrli + "context").Select(Function(xeContext) New classXbrlContext(Me, xeContext)).ToDictionary(Function(x) x.id, Function(x) x)
                dicUnits = _value.Root.Descendants(xbrlSpec.xbrli + "unit").Select(Function(xeUnit) New classXbrlUnit(xeUnit, xmlNamespaceManager)).ToDictionary(Function(x) x.id, Function(x) x)

                Dim elementNames = xbrlSpec.getIXbrlFactElementNames()

                ' Inline facts are recognised by element name from the list that xbrlSpec
                ' supplies, at any depth in the document.
                elements = _value.Descendants.Elements.Where(Function(xe) elementNames.Contains(xe.Name)).Select(Function(xe) New classXbrlElement(Me, xe)).ToList
                footnotes = New classXbrlResources
                ' The fact-footnote relationships become one footnote link, merged as in the plain
                ' case: a loc per fact, an arc per fact and footnote, each ix:footnote a resource.
                Dim relationships = _value.Root.Descendants(xbrlSpec.ix + "relationship").Where(Function(xe) xe.Attribute("arcrole")?.Value = xbrlSpec.getXNamespace("arcroleFactFootnote").NamespaceName).ToList
                ' Splits a space-separated id list attribute, dropping empty entries so repeated
                ' spaces do not create blank ids; the attribute must be present on every
                ' fact-footnote relationship.
                Dim getRefs = Function(xe As Xml.Linq.XElement, name As String) xe.Attribute(name).Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' For example, one relationship with fromRefs "f1 f2" and toRefs "n1 n2" gives
                ' locs f1 and f2, and arcs f1 to n1 with order 1, f1 to n2 with order 2, f2 to n1
                ' with order 1, and f2 to n2 with order 2. Each order is the 1-based position in
                ' toRefs. A fact named in several relationships gets one loc because of Distinct.
                Dim xeLink As New Xml.Linq.XElement(xbrlSpec.link + "footnoteLink",
                    relationships.SelectMany(Function(xe) getRefs(xe, "fromRefs")).Distinct.Select(Function(factId) New Xml.Linq.XElement(xbrlSpec.link + "loc", New Xml.Linq.XAttribute(xbrlSpec.xlink + "href", "#" & factId), New Xml.Linq.XAttribute(xbrlSpec.xlink + "label", factId))),
                    relationships.SelectMany(Function(xe) getRefs(xe, "fromRefs").SelectMany(Function(factId) getRefs(xe, "toRefs").Select(Function(footnoteId, index) New Xml.Linq.XElement(xbrlSpec.link + "footnoteArc", New Xml.Linq.XAttribute(xbrlSpec.xlink + "from", factId), New Xml.Linq.XAttribute(xbrlSpec.xlink + "to", footnoteId), New Xml.Linq.XAttribute("order", index + 1))))),
                    _value.Root.Descendants(xbrlSpec.ix + "footnote").Select(Function(xe) New Xml.Linq.XElement(xbrlSpec.link + "footnote", New Xml.Linq.XAttribute(xbrlSpec.xlink + "label", xe.Attribute("id").Value), xe.Attribute(xbrlSpec.xml + "lang"), xe.Value)))
                ' The synthesized link goes through the same merge as a plain XBRL footnoteLink,
                ' so later code sees one footnote model for both formats.
                footnotes.merge(Me.uri, xeLink, xbrlSpec.link + "footnoteArc", xbrlSpec.link + "footnote")
            End If
        End Set
    End Property

    Public Property exception As Exception
    Public Event stateChanged As EventHandler(Of xbrlStateEventArgs)

    ''' <summary>
    ''' Contexts keyed by id, the key that facts' contextRef must match; fact sorting indexes this
    ''' dictionary directly.
    ''' </summary>
    Public dicContexts As Dictionary(Of String, classXbrlContext)
    ''' <summary>
    ''' Units keyed by their id.
    ''' </summary>
    Public dicUnits As Dictionary(Of String, classXbrlUnit)
    ''' <summary>
    ''' Facts in document order until the xDocument getter sorts them in place.
    ''' </summary>
    Public elements As List(Of classXbrlElement)
    Public footnotes As classXbrlResources

    ''' <summary>
    ''' The order matters: uri and the namespace manager are set before xDocument, because the
    ''' setter resolves the schema href against uri.
    ''' </summary>
    Public Overloads Sub load(ByVal uri As Uri, ByVal xDocument As Xml.Linq.XDocument, ByVal xmlNamespaceManager As Xml.XmlNamespaceManager)
        Me.uri = uri

        Me.xmlNamespaceManager = xmlNamespaceManager

        Me.xDocument = xDocument
    End Sub
    Public Function getUniqueNamespaceReferences() As List(Of Xml.Linq.XNamespace)

    End Function
    ''' <summary>
    ''' Linkbase lookups delegate to xbrlSchema, so they need the schema loaded by loadAsync first.
    ''' </summary>
    Public Function tryGetLinkbase(ByRef xbrlLinkbase As classXbrlLinkbase, ByVal absoluteUri As String) As Boolean
        Return xbrlSchema.tryGetLinkbase(xbrlLinkbase, absoluteUri)
    End Function
    Public Function tryGetLinkbaseByRefRole(ByRef linkbase As classXbrlLinkbase, ByVal refRole As String) As Boolean
        Return xbrlSchema.tryGetLinkbaseByRefRole(linkbase, refRole)
    End Function
    ''' <summary>
    ''' Returns the first fact with this element name and context, or Nothing; if duplicates exist,
    ''' later ones are never returned.
    ''' </summary>
    Public Function getElement(ByVal xName As Xml.Linq.XName, ByVal contextRef As String) As classXbrlElement
        Return elements.Where(Function(element) element.xName = xName AndAlso element.contextRef = contextRef).FirstOrDefault
    End Function
    ''' <summary>
    ''' Returns Nothing when no fact matches, so a missing fact and a fact with a Nothing value read
    ''' the same here; tryGetElementValue tells them apart.
    ''' </summary>
    Public Function getElementValue(ByVal xName As Xml.Linq.XName, ByVal contextRef As String) As String
        Dim element As classXbrlElement = getElement(xName, contextRef)
        If element Is Nothing Then Return Nothing
        Return element.value
    End Function
    ''' <summary>
    ''' value is left unchanged when no fact matches.
    ''' </summary>
    Public Function tryGetElementValue(ByRef value As String, ByVal xName As Xml.Linq.XName, ByVal contextRef As String) As Boolean
        Dim element As classXbrlElement = getElement(xName, contextRef)
        If element Is Nothing Then
            Return False
        Else
            value = element.value
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns False before any document has been parsed, when dicContexts is still Nothing,
    ''' instead of throwing.
    ''' </summary>
    Public Function tryGetContext(ByVal contextRef As String, ByRef context As classXbrlContext) As Boolean
        If dicContexts IsNot Nothing Then
            Return dicContexts.TryGetValue(contextRef, context)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Numbers every distinct scenario and segment item across all contexts, starting at 1, and
    ''' writes that number into each item's bitIndex. It returns maps from number back to item.
    ''' Scenarios and segments use separate counters.
    ''' </summary>
    Public Sub getScenarioAndSegmentDictionaries(ByRef dicScenarioByIndex As Dictionary(Of Integer, classXbrlContext.classScenarios.classScenario),
                                                 ByRef dicSegmentByIndex As Dictionary(Of Integer, classXbrlContext.classSegments.classSegment))
        Dim scenarioCount As Integer = 0
        Dim segmentCount As Integer = 0

        Dim dicScenarioIndexByScenario As New Dictionary(Of classXbrlContext.classScenarios.classScenario, Integer)
        Dim dicSegmentIndexBySegment As New Dictionary(Of classXbrlContext.classSegments.classSegment, Integer)

        ' Numbers follow context enumeration order, and within a context a depth-first walk of
        ' each item and its children.
        For Each xContext As classXbrlContext In dicContexts.Values

            If xContext.scenarios IsNot Nothing Then
                For Each item As classXbrlContext.classScenarios.classScenario In xContext.scenarios.items
                    processScenario(dicScenarioIndexByScenario, xContext, item, scenarioCount)
                Next
            End If

            If xContext.segments IsNot Nothing Then
                For Each xSegment As classXbrlContext.classSegments.classSegment In xContext.segments.items
                    processSegment(dicSegmentIndexBySegment, xContext, xSegment, segmentCount)
                Next
            End If
        Next

        ' The item-to-number map is inverted; since numbers are unique the inversion cannot
        ' collide. For example, s1 in context A with child s2, and s1 again in context B, give the
        ' map 1 to s1 and 2 to s2.
        dicScenarioByIndex = dicScenarioIndexByScenario.Select(Function(pair) pair).ToDictionary(Function(x) x.Value, Function(x) x.Key)
        dicSegmentByIndex = dicSegmentIndexBySegment.Select(Function(pair) pair).ToDictionary(Function(x) x.Value, Function(x) x.Key)
    End Sub

    ''' <summary>
    ''' count is passed ByRef so that recursive calls for children share one running counter and
    ''' numbers stay unique.
    ''' </summary>
    Public Sub processScenario(ByRef dicIndexByScenario As Dictionary(Of classXbrlContext.classScenarios.classScenario, Integer),
                               ByRef context As classXbrlContext,
                               ByRef item As classXbrlContext.classScenarios.classScenario,
                               ByRef count As Integer)

        Dim scenarioIndex As Integer = Nothing

        ' An item the dictionary already holds keeps its first number, so equal items in different
        ' contexts share a bitIndex; which items count as equal depends on the item type's
        ' equality.
        If Not dicIndexByScenario.TryGetValue(item, scenarioIndex) Then
            count += 1
            scenarioIndex = count
            dicIndexByScenario.Add(item, scenarioIndex)
        End If

        ' bitIndex is written on every occurrence, including repeats, so each copy carries the
        ' shared number.
        item.bitIndex = scenarioIndex

        If item.children IsNot Nothing AndAlso item.children.Count > 0 Then
            For Each child As classXbrlContext.classScenarios.classScenario In item.children
                processScenario(dicIndexByScenario, context, child, count)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same numbering as processScenario, applied to segment items with their own dictionary and
    ''' counter.
    ''' </summary>
    Public Sub processSegment(ByRef dicIndexBySegment As Dictionary(Of classXbrlContext.classSegments.classSegment, Integer),
                              ByRef context As classXbrlContext,
                              ByRef item As classXbrlContext.classSegments.classSegment,
                              ByRef count As Integer)

        Dim segmentIndex As Integer = Nothing

        If Not dicIndexBySegment.TryGetValue(item, segmentIndex) Then
            count += 1
            segmentIndex = count
            dicIndexBySegment.Add(item, segmentIndex)
        End If

        item.bitIndex = segmentIndex

        If item.children IsNot Nothing AndAlso item.children.Count > 0 Then
            For Each child As classXbrlContext.classSegments.classSegment In item.children
                processSegment(dicIndexBySegment, context, child, count)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Collects the concepts this instance's filing uses. It starts with every concept defined in
    ''' the instance's own schema. It then adds concepts from other schemas that any loc in the
    ''' calculation, definition, label or presentation linkbases points to.
    ''' </summary>
    Public Function getUniqueConcepts() As List(Of classXbrlSchema.classXbrlConcept)
        Dim uri As Uri = Nothing
        Dim concept As classXbrlSchema.classXbrlConcept = Nothing
        Dim uniqueConcepts As New List(Of classXbrlSchema.classXbrlConcept)
        Dim linkbase As classXbrlLinkbase = Nothing

        Dim uniqueHrefs As New List(Of String)

        ' The same linkbase variable is reused for each role; a role with no linkbase simply adds
        ' no hrefs.
        If Me.tryGetLinkbaseByRefRole(linkbase, xbrlSpec.getXNamespace("roleCalculationLinkbaseRef").NamespaceName) Then
            For Each link As classXbrlLinkbase.classXbrlLink In linkbase.links
                uniqueHrefs.AddRange(link.locs.locs.Select(Function(loc) loc.href))
            Next
        End If
        If Me.tryGetLinkbaseByRefRole(linkbase, xbrlSpec.getXNamespace("roleDefinitionLinkbaseRef").NamespaceName) Then
            For Each link As classXbrlLinkbase.classXbrlLink In linkbase.links
                uniqueHrefs.AddRange(link.locs.locs.Select(Function(loc) loc.href))
            Next
        End If
        If Me.tryGetLinkbaseByRefRole(linkbase, xbrlSpec.getXNamespace("roleLabelLinkbaseRef").NamespaceName) Then
            For Each link As classXbrlLinkbase.classXbrlLink In linkbase.links
                uniqueHrefs.AddRange(link.locs.locs.Select(Function(loc) loc.href))
            Next
        End If
        If Me.tryGetLinkbaseByRefRole(linkbase, xbrlSpec.getXNamespace("rolePresentationLinkbaseRef").NamespaceName) Then
            For Each link As classXbrlLinkbase.classXbrlLink In linkbase.links
                uniqueHrefs.AddRange(link.locs.locs.Select(Function(loc) loc.href))
            Next
        End If

        ' A concept counts as the schema's own when its uri resolved against the schema uri equals
        ' the schema uri itself.
        uniqueConcepts = xbrlSchema.xbrlConcepts.dicConceptByHref.Values.Where(Function(x) Object.Equals(x.getUri(xbrlSchema.uri), xbrlSchema.uri)).ToList

        For Each href As String In uniqueHrefs.Distinct
            ' Uri equality ignores the fragment, so an href such as "own.xsd#concept" that points
            ' into the instance's own schema is skipped here. Those concepts were already added
            ' above, and skipping them keeps them from being added twice.
            If tryGetUri(uri, href, xbrlSchema.uri, UriKind.Absolute, True) AndAlso Not Object.Equals(uri, xbrlSchema.uri) Then
                If xbrlSchema.tryGetConcept(concept, uri, True, True) Then
                    uniqueConcepts.Add(concept)
                End If
            End If
        Next

        Return uniqueConcepts
    End Function
    ''' <summary>
    ''' The href is made absolute against the schema uri, not the instance uri, before the concept
    ''' lookup; with throwException True a bad href throws instead of returning False.
    ''' </summary>
    Public Overloads Function tryGetConcept(ByRef concept As classXbrlSchema.classXbrlConcept, ByVal href As String, Optional ByRef parentUri As Uri = Nothing, Optional ByRef strict As Boolean = True, Optional ByVal throwException As Boolean = True) As Boolean
        Dim uri As Uri = Nothing
        If tryGetUri(uri, href, Me.xbrlSchema.uri, UriKind.Absolute, throwException) Then
            Return xbrlSchema.tryGetConcept(concept, uri, strict, throwException)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The instance schema is searched first. The wider taxonomy is searched only when strict is
    ''' False and a taxonomy exists, so strict lookups never fall back.
    ''' </summary>
    Public Function tryGetLabel(ByRef value As String, ByVal href As String, Optional ByVal order As Single = 1, Optional ByVal role As String = Nothing, Optional ByVal lang As String = Nothing, Optional ByVal strict As Boolean = True) As Boolean
        Dim isOk As Boolean = xbrlSchema.tryGetLabel(value, href, Me.uri, order, role, lang, True)
        If Not isOk AndAlso xbrlTaxonomy IsNot Nothing AndAlso Not strict Then
            isOk = xbrlTaxonomy.tryGetLabel(value, href, Me.uri, order, role, lang, False)
        End If
        Return isOk
    End Function
    ''' <summary>
    ''' Finds the loc with this xlink label in the link, then resolves its href through the
    ''' href-based overload.
    ''' </summary>
    Public Overloads Function tryGetConcept(ByRef concept As classXbrlSchema.classXbrlConcept, ByVal link As classXbrlLinkbase.classXbrlLink, ByVal label As String) As Boolean
        Dim href As String = ""
        If link.locs.tryGetHref(href, label) Then
            Return tryGetConcept(concept, href)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Validation uses the schema set gathered when xbrlSchema loaded, so it needs a completed
    ''' load.
    ''' </summary>
    Public Function validate(ByVal xDocument As Xml.Linq.XDocument, Optional ByVal xmlValidationEventLogger As xmlValidationEventLogger = Nothing) As Boolean
        Return xbrlSchema.xmlSchemaSetManager.validate(xDocument, xmlValidationEventLogger)
    End Function
    Public Function validate(ByVal xeFact As Xml.Linq.XElement, Optional ByVal xmlValidationEventLogger As xmlValidationEventLogger = Nothing) As Boolean
        Return xbrlSchema.xmlSchemaSetManager.validate(xeFact, xmlValidationEventLogger)
    End Function
    ''' <summary>
    ''' Builds a summary with unit, context and fact counts plus footnote stats. When detailed is
    ''' True, every context and fact is serialized under it. The load must have filled the
    ''' dictionaries and lists, or this throws.
    ''' </summary>
    Public Function getStats(Optional ByVal detailed As Boolean = False) As Xml.Linq.XElement
        Dim xEle As New Xml.Linq.XElement("xbrl")

        Dim xeUnits As New Xml.Linq.XElement("units", New Xml.Linq.XAttribute("count", dicUnits.Count))
        xEle.Add(xeUnits)

        Dim xeContexts As New Xml.Linq.XElement("contexts", New Xml.Linq.XAttribute("count", dicContexts.Count))
        If detailed Then xeContexts.Add(dicContexts.Values.Select(Function(context) context.xElement))
        xEle.Add(xeContexts)

        Dim xeFacts As New Xml.Linq.XElement("facts", New Xml.Linq.XAttribute("count", elements.Count))
        If detailed Then xeFacts.Add(elements.Select(Function(element) element.xElement))
        xEle.Add(xeFacts)

        xEle.Add(footnotes.getStats)

        Return xEle
    End Function


    ''' <summary>
    ''' A link:schemaRef entry tied to its owning instance; href values are stored absolute and
    ''' written relative to the instance uri.
    ''' </summary>
    Public Class classXbrlSchemaRef

        Private xbrl As classXbrl

        Public Property uri As Uri
        Public Property arcRole As Uri
        Public Property role As Uri
        Public Property base As String

        Public Property targetNamespace As Xml.Linq.XNamespace

        Public ReadOnly Property prefix As String
            Get
                ' The prefix comes from the owning instance's namespace manager, so it can be
                ' Nothing if that namespace was not declared in the instance.
                Return xbrl.xmlNamespaceManager.LookupPrefix(targetNamespace.NamespaceName)
            End Get
        End Property

        Public Overloads Property xElement As Xml.Linq.XElement
            Get
                Dim _xElement As New Xml.Linq.XElement(xbrlSpec.link + "schemaRef",
                                                       New Xml.Linq.XAttribute(xbrlSpec.xlink + "href", xbrl.uri.MakeRelativeUri(uri).OriginalString),
                                                       New Xml.Linq.XAttribute(xbrlSpec.xlink + "type", "simple"))

                _xElement.xmlSetAttributeUri(xbrlSpec.xlink + "arcRole", arcRole)
                _xElement.xmlSetAttributeUri(xbrlSpec.xlink + "role", role)
                _xElement.xmlSetAttributeString(xbrlSpec.xml + "base", base, "")

                Return _xElement
            End Get
            Set(ByVal value As Xml.Linq.XElement)
                ' The href is resolved against the owning instance's uri, so the instance's uri
                ' must be set before a schemaRef is built from XML.
                Me.uri = getUri(value.Attribute(xbrlSpec.xlink + "href").xmlGetAttributeString(""), xbrl.uri, UriKind.Absolute, True)
                Me.arcRole = value.Attribute(xbrlSpec.xlink + "arcRole").xmlGetAttributeUri(Nothing)
                Me.role = value.Attribute(xbrlSpec.xlink + "role").xmlGetAttributeUri(Nothing)
                Me.base = value.Attribute(xbrlSpec.xml + "base").xmlGetAttributeString("")
            End Set
        End Property

        ''' <summary>
        ''' The owner is stored before xElement is assigned, because the setter reads the owner's
        ''' uri.
        ''' </summary>
        Public Sub New(ByVal xbrl As classXbrl, ByVal xElement As Xml.Linq.XElement)
            Me.xbrl = xbrl
            Me.xElement = xElement
        End Sub

    End Class


    ''' <summary>
    ''' One fact. It keeps its element name separately from the attribute data that the xElement
    ''' property reads and writes. It sorts by namespace prefix, then concept name, then context
    ''' period.
    ''' </summary>
    <Serializable> Public Class classXbrlElement
        Implements IComparable(Of classXbrlElement), INotifyPropertyChanged

        Private xbrl As classXbrl

        Public Property xName As Xml.Linq.XName
        Public Property contextRef As String

        Public Property id As String
        Public Property decimals As Double
        Public Property unitRef As String
        Public Property balance As String
        Public Property value As String
        Public Property name As qName
        Public Property scale As Int32

        ''' <summary>
        ''' True only when decimals holds positive infinity, the value used for decimals "INF"; NaN
        ''' means no decimals attribute.
        ''' </summary>
        Public ReadOnly Property inf As Boolean
            Get
                Return Double.IsPositiveInfinity(decimals)
            End Get
        End Property
        Public Property nil As Boolean

        Public Overloads Property xElement As Xml.Linq.XElement
            Get
                ' The element name comes from xName, which the xElement setter never changes; only
                ' the constructors set it.
                Dim _xElement As New Xml.Linq.XElement(xName)
                ' SetAttributeValue drops the attribute when contextRef is Nothing, so facts
                ' without a context are written without contextRef.
                _xElement.SetAttributeValue("contextRef", contextRef)
                _xElement.xmlSetAttributeString("id", id, "")
                _xElement.xmlSetAttributeDecimals("decimals", decimals)
                _xElement.xmlSetAttributeString("unitRef", unitRef, "")
                _xElement.xmlSetAttributeBoolean(xbrlSpec.xsi + "nil", nil, False)
                ' The name QName is written through the owning instance's namespace manager, which
                ' must hold a prefix for its namespace.
                _xElement.xmlSetAttributeQName("name", name, xbrl.xmlNamespaceManager, True)
                _xElement.xmlSetAttributeInteger("scale", scale, 0)
                _xElement.Value = value

                Return _xElement
            End Get
            Set(value As Xml.Linq.XElement)
                ' Missing attributes fall back to defaults: empty strings, NaN decimals, nil False
                ' and scale 0. balance is not read from XML, so it keeps its previous value.
                contextRef = value.Attribute("contextRef").xmlGetAttributeString("")
                id = value.Attribute("id").xmlGetAttributeString("")
                decimals = value.Attribute("decimals").xmlGetAttributeDecimals(Double.NaN)
                nil = value.Attribute(xbrlSpec.xsi + "nil").xmlGetAttributeBoolean(False)
                unitRef = value.Attribute("unitRef").xmlGetAttributeString("")
                name = value.Attribute("name").xmlGetAttributeQName(xbrl.xmlNamespaceManager, Nothing)
                scale = value.Attribute("scale").xmlGetAttributeInteger(0)
                Me.value = value.Value
            End Set
        End Property

        ''' <summary>
        ''' When xNamespace is given, the fact is re-homed into that namespace under the same local
        ''' name; otherwise the element's own name is kept.
        ''' </summary>
        Public Sub New(ByVal xbrl As classXbrl, ByVal xElement As Xml.Linq.XElement, Optional xNamespace As Xml.Linq.XNamespace = Nothing)
            If xNamespace Is Nothing Then
                Me.xName = xElement.Name
            Else
                Me.xName = xNamespace + xElement.Name.LocalName
            End If

            Me.xbrl = xbrl
            Me.xElement = xElement
        End Sub

        ''' <summary>
        ''' Builds a fact from values rather than XML. Omitted decimals stay NaN, so the getter
        ''' writes no meaningful decimals.
        ''' </summary>
        Public Sub New(ByVal xbrl As classXbrl,
                       ByVal xName As Xml.Linq.XName,
                       ByVal contextRef As String,
                       Optional ByVal id As String = Nothing,
                       Optional ByVal decimals As Double = Double.NaN,
                       Optional ByVal unitRef As String = Nothing,
                       Optional ByVal balance As String = Nothing,
                       Optional ByVal name As qName = Nothing,
                       Optional ByVal scale As Integer = 0,
                       Optional ByVal value As String = Nothing)

            Me.xbrl = xbrl

            Me.xName = xName
            Me.contextRef = contextRef
            Me.id = id
            Me.decimals = decimals
            Me.unitRef = unitRef
            Me.balance = balance
            Me.name = name
            Me.scale = scale
            Me.value = value
        End Sub

        ''' <summary>
        ''' Lets a fact be used where a string is expected: Nothing becomes the empty string, and
        ''' any other fact becomes its serialized XML.
        ''' </summary>
        Public Overloads Shared Widening Operator CType(ByVal v As classXbrlElement) As String
            If v Is Nothing Then
                Return ""
            Else
                Return v.ToString
            End If
        End Operator

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Overloads Overrides Function ToString() As String
            Return xElement.ToString
        End Function

        ''' <summary>
        ''' Requires both facts' contextRef values to exist in the owner's dicContexts, because the
        ''' period comparison indexes the dictionary directly and throws on a missing key.
        ''' </summary>
        Public Overloads Function CompareTo(ByVal other As classXbrlElement) As Integer Implements IComparable(Of classXbrlElement).CompareTo
            Dim nsPrefix As String = Nothing
            Dim nsPrefixOther As String = Nothing

            Dim concept As String = Nothing
            Dim conceptOther As String = Nothing

            ' Plain XBRL facts are keyed by their element name.
            If xbrl.type = enumType.xbrl Then
                nsPrefix = xbrl.xmlNamespaceManager.LookupPrefix(Me.xName.Namespace.NamespaceName)
                nsPrefixOther = xbrl.xmlNamespaceManager.LookupPrefix(other.xName.Namespace.NamespaceName)

                concept = Me.xName.LocalName
                conceptOther = other.xName.LocalName
            ElseIf xbrl.type = enumType.ixbrl Then
                nsPrefix = xbrl.xmlNamespaceManager.LookupPrefix(Me.name.namespaceName)
                nsPrefixOther = xbrl.xmlNamespaceManager.LookupPrefix(other.name.namespaceName)

                concept = Me.name.localName
                conceptOther = other.name.localName
            End If

            ' Namespaces are compared by prefix, not URI, so the order depends on the prefixes
            ' declared in the instance; e.g. prefix "dei" sorts before "us-gaap" whatever their
            ' URIs.
            Dim i As Integer = String.Compare(nsPrefix, nsPrefixOther)
            If i = 0 Then
                i = concept.CompareTo(conceptOther)
                If i = 0 Then
                    ' Facts with the same concept are ordered by the period of their contexts.
                    i = comparePeriods(xbrl.dicContexts(Me.contextRef).period, xbrl.dicContexts(other.contextRef).period, False)
                End If
            End If
            Return i
        End Function

    End Class
    ''' <summary>
    ''' Creates an instance and loads it. A load failure never throws here; it is returned in the
    ''' exception property with the state set to cancelled.
    ''' </summary>
    Public Shared Overloads Async Function getAsync(ByVal retriever As classXmlRetriever, ByVal uri As Uri) As Task(Of classXbrl)
        Dim xbrl As New classXbrl With {.state = enumState.[new]}
        xbrl.exception = Await classXbrl.loadAsync(xbrl, retriever, uri)
        Return xbrl
    End Function
    Public Shared Overloads Async Function getAsync(ByVal zipArchive As ZipArchive, ByVal uri As Uri) As Task(Of classXbrl)
        Dim xbrl As New classXbrl With {.state = enumState.[new]}
        xbrl.exception = Await classXbrl.loadAsync(xbrl, zipArchive, uri)
        Return xbrl
    End Function
    ''' <summary>
    ''' Runs the full load: fetch the instance, parse it, fetch the schema it names, then build
    ''' concepts, linkbases and labels. Each step needs the previous one's result. An exception at
    ''' any step is returned rather than thrown, and the state is set to cancelled.
    ''' </summary>
    Public Shared Overloads Async Function loadAsync(ByVal xbrl As classXbrl,
                                                     ByVal retriever As classXmlRetriever,
                                                     ByVal uri As Uri) As Task(Of Exception)
        xbrl.state = enumState.[new]
        Dim sw As Stopwatch
        sw = New Stopwatch
        sw.Start()

        ' Progress items are weighted 20, 10 and 50; the two taxonomy items each complete in a
        ' single unit of 1.
        Dim progressTasks As New classProgressReporter.classItem("load submission files", 20, 0, 100, True)
        Dim progressTaxonomyFiles As New classProgressReporter.classItem("processing taxonomy files", 10, 0, 1, False)
        Dim progressTaxonomy As New classProgressReporter.classItem("loading taxonomy labels", 50, 0, 1, False)
        If progressReporter IsNot Nothing Then
            progressReporter.add({progressTasks, progressTaxonomyFiles, progressTaxonomy})
        End If

        Try
            Dim request As classXmlRetriever.classXDocumentRequest
            Dim requestXbrlSchema As classXmlRetriever.classXmlSchemaRequest
            xbrl.state = enumState.loading
            request = Await retriever.processXDocumentRequest(uri, False, True)
            If debugOn(enumDebugFlags.benchMarking) Then Console.WriteLine("xbrl processXDocumentRequest:{0}", sw.ElapsedMilliseconds)
            sw.Restart()

            ' Parsing the instance sets schemaUri, which the schema request below depends on.
            xbrl.load(uri, request.xDocument, request.xmlNamespaceManager)
            If progressReporter IsNot Nothing Then
                progressTaxonomyFiles.jobUnitsComplete = 1
            End If

            If debugOn(enumDebugFlags.benchMarking) Then Console.WriteLine("xbrl load:{0}", sw.ElapsedMilliseconds)
            sw.Restart()

            ' The schema is fetched only after parsing, because its location comes from the
            ' instance's schemaRef.
            requestXbrlSchema = Await retriever.processSchemaRequest(xbrl.schemaUri, classXmlRetriever.enumSaveOptions.none, True)
            xbrl.xbrlSchema = New classXbrlSchema(xbrl.schemaUri, requestXbrlSchema.xmlSchema, requestXbrlSchema.xmlSchemaSet, requestXbrlSchema.xmlNamespaceManager)
            xbrl.xbrlSchema.loadConcepts(True)
            xbrl.xbrlSchema.state = classXbrlSchema.enumState.ok
            ' Linkbases are loaded after concepts, and instance labels are added only once both
            ' exist.
            Await xbrl.xbrlSchema.loadLinkbasesAsync(retriever, False, True, Nothing)
            xbrl.xbrlSchema.addInstanceLabels()

            If progressReporter IsNot Nothing Then
                progressTaxonomy.jobUnitsComplete = 1
            End If

            If debugOn(enumDebugFlags.benchMarking) Then Console.WriteLine("xbrl loadXbrlSchemaAsync:{0}", sw.ElapsedMilliseconds)
            sw.Stop()
            xbrl.state = enumState.active
        Catch ex As Exception
            xbrl.state = enumState.cancelled
            Return ex
        End Try
        If progressReporter IsNot Nothing Then
            progressReporter.remove({progressTasks, progressTaxonomyFiles, progressTaxonomy})
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' The same load as the retriever overload, reading the instance and schema from a zip archive.
    ''' When either entry cannot be guessed, the try block does nothing, the state stays loading,
    ''' and Nothing is returned.
    ''' </summary>
    Public Shared Overloads Async Function loadAsync(xbrl As classXbrl, zipArchive As ZipArchive, uri As Uri) As Task(Of Exception)
        xbrl.state = enumState.[new]
        Dim sw As Stopwatch
        sw = New Stopwatch
        sw.Start()

        Dim progressTasks As New classProgressReporter.classItem("load submission files", 20, 0, 100, True)
        Dim progressTaxonomyFiles As New classProgressReporter.classItem("processing taxonomy files", 10, 0, 1, False)
        Dim progressTaxonomy As New classProgressReporter.classItem("loading taxonomy labels", 50, 0, 1, False)
        If progressReporter IsNot Nothing Then
            progressReporter.add({progressTasks, progressTaxonomyFiles, progressTaxonomy})
        End If

        Try
            xbrl.state = enumState.loading

            Dim entryInstance As ZipArchiveEntry = Nothing
            Dim entrySchema As ZipArchiveEntry = Nothing
            If tryGuessInstanceZipEntry(entryInstance, zipArchive) AndAlso tryGuessSchemaZipEntry(entrySchema, zipArchive) Then
                If debugOn(enumDebugFlags.benchMarking) Then Console.WriteLine("xbrl load zip file:{0}", sw.ElapsedMilliseconds)

                Dim xDocument As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(entryInstance.Open)
                Dim xmlNamespaceManager As Xml.XmlNamespaceManager = moduleXML.getXmlNamespaceManager(xDocument)

                Dim instanceUri As New Uri(uri, entryInstance.Name)
                xbrl.load(instanceUri, xDocument, xmlNamespaceManager)
                If debugOn(enumDebugFlags.benchMarking) Then Console.WriteLine("xbrl load:{0}", sw.ElapsedMilliseconds)
                sw.Restart()
                If progressReporter IsNot Nothing Then
                    progressTaxonomyFiles.jobUnitsComplete = 1
                End If

                entrySchema.Open()
                ' The schema is parsed from the zip entry's stream while keeping schemaUri from
                ' the instance, so relative references still resolve against that uri.
                Dim request As classXmlRetriever.classXmlSchemaRequest = classXmlRetriever.processSchemaRequest(xbrl.schemaUri, entrySchema.Open, classXmlRetriever.enumSaveOptions.none, True)
                xbrl.xbrlSchema = New classXbrlSchema(xbrl.schemaUri, request.xmlSchema, request.xmlSchemaSet, request.xmlNamespaceManager)
                xbrl.xbrlSchema.loadConcepts(True)
                ' Linkbases are read from the same archive, with the parsed schema passed along.
                Await xbrl.xbrlSchema.loadLinkbasesAsync(zipArchive, False, False, request.xmlSchema)
                xbrl.xbrlSchema.addInstanceLabels()
                xbrl.xbrlSchema.state = classXbrlSchema.enumState.ok

                If progressReporter IsNot Nothing Then
                    progressTaxonomy.jobUnitsComplete = 1
                End If

                If debugOn(enumDebugFlags.benchMarking) Then Console.WriteLine("xbrl loadXbrlSchemaAsync:{0}", sw.ElapsedMilliseconds)
                sw.Stop()
                xbrl.state = enumState.active
            End If
        Catch ex As Exception
            xbrl.state = enumState.cancelled
            Return ex
        End Try
        If progressReporter IsNot Nothing Then
            progressReporter.remove({progressTasks, progressTaxonomyFiles, progressTaxonomy})
        End If
        Return Nothing
    End Function
End Class
