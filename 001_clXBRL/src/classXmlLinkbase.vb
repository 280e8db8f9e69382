' Turns an XBRL linkbase document into an object tree and back again. The xDocument setter splits
' the root into roleRef and arcroleRef collections (classRefs, keyed by URI) and a list of
' extended links (classLink). Those links are found under the defaultNLink element name, and each
' one is split into locators keyed by label, resources and arcs. Nested objects keep a reference
' to their parent, and their xElement getters read element and attribute names back from it. The
' xDocument getter builds a new document from the tree, so the default names must be set before
' the setter runs, and links must be filled before the getter runs.
Imports System.Xml
Imports System.Xml.Schema
Imports libCommon.moduleXML
Imports libCommon.moduleExtensions

Public Class classXmlLinkbase
    Public declaration As XmlDeclaration
    ''' <summary>
    ''' Element names used by the xDocument setter to choose which root children become links, and
    ''' to name the arcs and resources inside them; the constructor sets them before anything is
    ''' parsed.
    ''' </summary>
    Public defaultNLink As XName
    Public defaultNArc As XName
    Public defaultNResource As XName
    Private _uri As Uri
    Public Property uri As Uri
        Get
            Return _uri
        End Get
        Set(value As Uri)
            _uri = value
        End Set
    End Property
    ''' <summary>
    ''' Holds one namespace and location pair from an xsi:schemaLocation attribute.
    ''' </summary>
    Public Class classSchemaLocation
        Public Property xNamespace As XNamespace
        Public Property uri As String
        ''' <summary>
        ''' Getter joins the namespace and the URI with one space. The setter splits at the first
        ''' space only, so "A B C" gives namespace "A" and uri "B C". Text with no space leaves both
        ''' parts unchanged.
        ''' </summary>
        Public Property value As String
            Get
                Return xNamespace.NamespaceName & " " & uri
            End Get
            Set(newValue As String)
                Dim index As Integer = newValue.IndexOf(" ")
                If index > -1 Then
                    xNamespace = newValue.Substring(0, index)
                    uri = newValue.Substring(index + 1)
                End If
            End Set
        End Property
        Sub New(xe As XElement)
            value = xmlGetAttributeString(xe.Attribute(xbrlSpec.xsi + "schemaLocation"))
        End Sub
        Sub New(namespaceName As String, uri As String)
        End Sub
    End Class
    Public roleRefs As classRefs
    Public arcroleRefs As classRefs
    Public links As List(Of classLink)
    ''' <summary>
    ''' A set of roleRef or arcroleRef entries for the linkbase, keyed by their URI attribute.
    ''' refLocalName and refURILocalName give the element name and the URI attribute name, so one
    ''' class serves both kinds.
    ''' </summary>
    Public Class classRefs
        Public linkbase As classXmlLinkbase
        Private dicRefs As New Dictionary(Of String, classRef)
        Public refLocalName As String
        Public refURILocalName As String
        Public Property xElements As IEnumerable(Of XElement)
            Get
                ' Sorting by uri makes the written order the same however the dictionary was
                ' filled.
                Return (From [ref] In dicRefs.Values.ToList.OrderBy(Function(x) x.uri) Select [ref].xElement)
            End Get
            Set(value As IEnumerable(Of XElement))
                ' Adds to the existing dictionary without clearing it, and Dictionary.Add throws
                ' ArgumentException when two elements carry the same URI, so duplicate refs fail
                ' the whole load.
                For Each xe As XElement In value
                    Dim [ref] = New classRef(Me, xe)
                    dicRefs.Add([ref].uri, [ref])
                Next
            End Set
        End Property
        Sub New(linkbase As classXmlLinkbase, refLocalName As String, refURILocalName As String)
            Me.linkbase = linkbase
            Me.refLocalName = refLocalName
            Me.refURILocalName = refURILocalName
        End Sub
        ''' <summary>
        ''' Returns Nothing only for a Nothing sequence; XContainer.Elements never returns Nothing,
        ''' so in the xDocument setter this always gives an object, with count 0 when no refs exist.
        ''' </summary>
        Public Shared Function [get](linkbase As classXmlLinkbase, refLocalName As String, refURILocalName As String, xElements As IEnumerable(Of XElement)) As classRefs
            Return If(xElements IsNot Nothing, New classRefs(linkbase, refLocalName, refURILocalName) With {.xElements = xElements}, Nothing)
        End Function
        ''' <summary>
        ''' A Nothing result passed to XContainer.Add adds nothing, so the xDocument getter can call
        ''' this for absent ref sets without a check.
        ''' </summary>
        Public Shared Function [set](refs As classRefs) As IEnumerable(Of XElement)
            Return If(refs IsNot Nothing, refs.xElements, Nothing)
        End Function
        Public Function getRefs() As List(Of classRef)
            Return dicRefs.Values.ToList
        End Function
        Public ReadOnly Property count As Integer
            Get
                Return dicRefs.Count
            End Get
        End Property
        ''' <summary>
        ''' Always writes the count; the detailed form also adds a rebuilt element for each ref, in
        ''' dictionary order rather than the sorted order used by xElements.
        ''' </summary>
        Public Function getStats(name As String, Optional detailed As Boolean = False) As XElement
            getStats = New XElement(name, New XAttribute("count", dicRefs.Count))
            If detailed Then
                getStats.Add((From [ref] In dicRefs.Values Select [ref].xElement))
            End If
        End Function
        Public Class classRef
            Public refs As classRefs
            ''' <summary>
            ''' Builds a fresh link:&lt;refLocalName&gt; element each time. The URI goes under
            ''' refURILocalName with no namespace, followed by xlink:href and xlink:type.
            ''' SetAttributeValue with a Nothing value adds no attribute, so unset fields are left
            ''' out.
            ''' </summary>
            Public Property xElement As XElement
                Get
                    Dim xe As New XElement(xbrlSpec.link + refs.refLocalName)
                    Dim [href] As String = Me.href

                    xe.SetAttributeValue(refs.refURILocalName, uri)
                    xe.SetAttributeValue(xbrlSpec.xlink + "href", [href])
                    xe.SetAttributeValue(xbrlSpec.xlink + "type", type)
                    Return xe
                End Get
                Set(value As XElement)
                    uri = xmlGetAttributeString(value.Attribute(refs.refURILocalName))
                    type = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "type"))
                    href = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "href"))
                End Set
            End Property
            Public uri As String
            Public type As String
            Public href As String
            ''' <summary>
            ''' refs must be assigned first, because the xElement setter reads refs.refURILocalName
            ''' to find the URI attribute.
            ''' </summary>
            Sub New(newRefs As classRefs, newXElement As XElement)
                refs = newRefs
                xElement = newXElement
            End Sub
            ''' <summary>
            ''' Looks up the prefix mapped to this ref's href in the given namespace manager and
            ''' builds an xmlns:prefix attribute whose value is the ref's uri. An href with no
            ''' mapping raises xmlnsNotFoundException instead of returning Nothing.
            ''' </summary>
            Public Function getXmlns(xmlNamespaceManager As XmlNamespaceManager) As XAttribute
                Dim xAttribute As XAttribute = Nothing
                Dim prefix As String = Nothing

                If tryGetPrefixByXNamespace(prefix, xmlNamespaceManager, Me.href) Then
                    xAttribute = New XAttribute(xbrlSpec.xmlns + prefix, uri)
                Else
                    Throw New xmlnsNotFoundException([href])
                End If
                Return xAttribute
            End Function
        End Class

    End Class
    ''' <summary>
    ''' One extended link. nLink, nArc and nResource name its own element, its arc elements and its
    ''' resource elements, and child arcs and resources read these names when they serialise.
    ''' </summary>
    Public Class classLink
        Public Property linkbase As classXmlLinkbase
        Public nLink As XName
        Public nArc As XName
        Public nResource As XName
        ''' <summary>
        ''' Writes children in a fixed order: locators, then resources (only when a resource list
        ''' exists), then arcs.
        ''' </summary>
        Public Property xElement As XElement
            Get
                Dim xe As XElement
                xe = New XElement(Me.nLink)
                xe.SetAttributeValue(xbrlSpec.xlink + "role", Me.role)
                xe.SetAttributeValue(xbrlSpec.xlink + "type", Me.type)
                xe.Add(Me.locs.xElements)
                If resources IsNot Nothing Then xe.Add((From resource As classResource In resources Select xeResource = resource.xElement))
                xe.Add((From arc As classArc In arcs Select xeArc = arc.xElement))
                Return xe
            End Get
            Set(value As XElement)

                ' A Nothing element creates an empty link with a default role, type "extended" and
                ' empty collections, so the getter can run on a link that was never parsed.
                If value Is Nothing Then
                    Me.role = "http://www.xbrlspec.org/2003/role/link"
                    Me.type = "extended"
                    Me.locs = New classLocs(Me, Nothing)
                    If nResource IsNot Nothing Then Me.resources = New List(Of classResource)
                    Me.arcs = New List(Of classArc)
                    Exit Property
                End If
                Me.role = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "role"))
                Me.type = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "type"))
                Me.locs = New classLocs(Me, value.Elements(xbrlSpec.link + "loc"))

                ' Resources are only collected when a resource name was given. When nResource is
                ' Nothing, resources stays Nothing and both the getter and getStats skip them.
                If nResource IsNot Nothing Then Me.resources = (From xeResource In value.Elements(Me.nResource) Select New classResource(Me, xeResource)).ToList
                Me.arcs = (From xeArc In value.Elements(Me.nArc) Select New classArc(Me, xeArc)).ToList
            End Set
        End Property
        Public role As String
        Public type As String
        Public locs As classLocs
        Public arcs As List(Of classLink.classArc)
        Public resources As List(Of classResource)
        ''' <summary>
        ''' The three names must be stored before xElement is assigned, because the setter reads
        ''' nResource and nArc to find children.
        ''' </summary>
        Sub New(linkbase As classXmlLinkbase, nLink As XName, nArc As XName, nResource As XName, xElement As XElement)
            Me.linkbase = linkbase
            Me.nLink = nLink
            Me.nArc = nArc
            Me.nResource = nResource
            Me.xElement = xElement
        End Sub
        ''' <summary>
        ''' Derives all three names from one stem in the link namespace. For example, "label" gives
        ''' link:labelLink, link:labelArc and link:label. This form leaves linkbase unset.
        ''' </summary>
        Sub New(stamp As String, xElement As XElement)
            Me.nLink = xbrlSpec.link + (stamp & "Link")
            Me.nArc = xbrlSpec.link + (stamp & "Arc")
            Me.nResource = xbrlSpec.link + stamp
            Me.xElement = xElement
        End Sub
        ''' <summary>
        ''' arcsCount and resourceCount are only written when the matching list exists; detailed
        ''' output lists resources but not arcs.
        ''' </summary>
        Public Function getStats(Optional detailed As Boolean = False) As XElement
            getStats = New XElement("link", New XAttribute("role", role))
            If arcs IsNot Nothing Then getStats.SetAttributeValue("arcsCount", arcs.Count)
            If resources IsNot Nothing Then
                getStats.SetAttributeValue("resourceCount", resources.Count)
                If detailed Then
                    getStats.Add((From resource As classResource In resources Select resource.xElement))
                End If
            End If
        End Function
        ''' <summary>
        ''' Locators of one link, indexed by xlink:label so arcs can resolve their from and to
        ''' labels.
        ''' </summary>
        Public Class classLocs
            Public link As classLink
            Private dicLabel As New Dictionary(Of String, classLoc)
            Public Property locs As IEnumerable(Of classLoc)
                Get
                    ' Returns a new list, so changes to it do not reach the dictionary.
                    Return dicLabel.Values.ToList
                End Get
                Set(value As IEnumerable(Of classLoc))
                    ' ToDictionary throws ArgumentException on two locators with the same label,
                    ' and it replaces the whole index.
                    Me.dicLabel = (From loc As classLoc In value Select loc).ToDictionary(Function(x) x.label, Function(x) x)
                End Set
            End Property
            Public Property xElements As IEnumerable(Of XElement)
                Get
                    Return (From loc In dicLabel.Values Select loc.xElement)
                End Get
                Set(value As IEnumerable(Of XElement))
                    ' Nothing gives an empty index; this is the path taken by an unparsed link.
                    If value Is Nothing Then
                        dicLabel = New Dictionary(Of String, classLoc)
                        Exit Property
                    End If
                    dicLabel = (From xeLoc In value Select New classLoc(Me, xeLoc)).ToDictionary(Function(x) x.label, Function(x) x)
                End Set
            End Property
            Sub New(link As classLink, xElements As IEnumerable(Of XElement))
                Me.link = link
                Me.xElements = xElements
            End Sub
            Sub New(link As classLink)
                Me.link = link
            End Sub
            Public Class classLoc
                Public locs As classLocs
                Public label As String
                Public href As String
                Public type As String
                ''' <summary>
                ''' The getter always writes xlink:type "locator", whatever the stored type holds.
                ''' </summary>
                Public Property xElement As XElement
                    Get
                        Dim xe As New XElement(xbrlSpec.link + "loc")
                        xe.SetAttributeValue(xbrlSpec.xlink + "label", Me.label)
                        xe.SetAttributeValue(xbrlSpec.xlink + "href", Me.href)
                        xe.SetAttributeValue(xbrlSpec.xlink + "type", "locator")
                        Return xe
                    End Get
                    Set(value As XElement)
                        Me.label = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "label"))
                        Me.href = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "href"))
                        Me.type = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "type"))
                    End Set
                End Property
                Sub New(locs As classLocs, xElement As XElement)
                    Me.locs = locs
                    Me.xElement = xElement
                End Sub
                Sub New(locs As classLocs, label As String, href As String, type As String)
                    Me.locs = locs
                    Me.label = label
                    Me.href = href
                    Me.type = type
                End Sub
            End Class
            Public Function tryGetLoc(label As String, ByRef loc As classLoc) As Boolean
                Return dicLabel.TryGetValue(label, loc)
            End Function
            ''' <summary>
            ''' Same lookup as tryGetLoc but returns only the href; on a miss, href keeps the value
            ''' the caller passed in.
            ''' </summary>
            Public Function tryGetHref(label As String, ByRef [href] As String) As Boolean
                Dim loc As classLoc = Nothing
                If dicLabel.TryGetValue(label, loc) Then
                    [href] = loc.href
                    Return True
                Else
                    Return False
                End If
            End Function
            ''' <summary>
            ''' Several labels can point at the same href, so this may yield more than one locator;
            ''' it walks the copied list that the locs property returns.
            ''' </summary>
            Public Function getLocs([href] As String) As IEnumerable(Of classLoc)
                Return (From loc In locs Where loc.href.Equals([href]))
            End Function
        End Class
        ''' <summary>
        ''' One arc of a link. Sorting orders arcs by from label and then by order.
        ''' </summary>
        Public Class classArc
            Implements IComparable(Of classLink.classArc)
            Private link As classLink
            Public Property from As String
            Public Property [to] As String
            Public Property arcrole As String
            Public Property title As String
            Public Property show As String
            Public Property actuate As String
            Public Property order As Single
            Public Property use As String
            Public Property priority As Integer
            Public Property xElement As XElement
                Get
                    Dim element As XElement
                    Dim xn As XName

                    ' The element name comes from the parent link, so an arc built without a link
                    ' cannot produce an element.
                    element = New XElement(link.nArc)
                    xn = xbrlSpec.xlink + "from" : xmlSetAttributeString(element, xn, Me.from)
                    xn = xbrlSpec.xlink + "to" : xmlSetAttributeString(element, xn, Me.to)
                    xn = xbrlSpec.xlink + "arcrole" : xmlSetAttributeString(element, xn, Me.arcrole)
                    xn = xbrlSpec.xlink + "title" : xmlSetAttributeString(element, xn, Me.title)
                    xn = xbrlSpec.xlink + "show" : xmlSetAttributeString(element, xn, Me.show)
                    xn = xbrlSpec.xlink + "actuate" : xmlSetAttributeString(element, xn, Me.actuate)
                    ' order and priority are written without a namespace, unlike the xlink
                    ' attributes above; 1.0 is passed for order, matching the value passed when
                    ' reading it.
                    xn = "order" : xmlSetAttributeSingle(element, xn, Me.order, 1.0F)
                    xn = "use" : xmlSetAttributeString(element, xn, Me.use)
                    xn = "priority" : xmlSetAttributeInteger(element, xn, Me.priority)
                    Return element
                End Get
                Set(value As XElement)
                    Me.from = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "from"))
                    Me.to = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "to"))
                    Me.arcrole = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "arcrole"))
                    Me.title = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "title"))
                    Me.show = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "show"))
                    Me.actuate = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "actuate"))
                    Me.use = xmlGetAttributeString(value.Attribute("use"))
                    ' order is read with 1.0 and priority with -1 passed as the second argument.
                    Me.order = xmlGetAttributeSingle(value.Attribute("order"), 1.0F)
                    Me.priority = xmlGetAttributeInteger(value.Attribute("priority"), -1)
                End Set
            End Property
            Sub New(xElement As XElement)
                Me.xElement = xElement
            End Sub
            Friend Sub New(link As classLink, xElement As XElement)
                Me.link = link
                Me.xElement = xElement
            End Sub
            ''' <summary>
            ''' Uses String.CompareTo, which is culture-sensitive, on from; equal from labels fall
            ''' back to the numeric order. For example, from "a" order 2 against from "a" order 1
            ''' returns a positive number, so the second arc sorts first.
            ''' </summary>
            Public Function CompareTo(other As classArc) As Integer Implements IComparable(Of classLink.classArc).CompareTo
                Dim compare As Integer

                compare = Me.from.CompareTo(other.from)
                If compare = 0 Then
                    compare = Me.order.CompareTo(other.order)
                End If
                Return compare
            End Function
        End Class
        ''' <summary>
        ''' A resource of the link, such as a label text, with any extra attributes kept so they are
        ''' written back.
        ''' </summary>
        Public Class classResource
            Public link As classLink
            Public Property label As String
            Public Property value As String
            Public Property optionalAttributes As XElement
            Public Property xElement As XElement
                Get
                    ' Rebuilds the element from the link's resource name, the label, the kept
                    ' attributes and the text content; optionalAttributes must have been set by
                    ' the setter first.
                    Dim element As New XElement(link.nResource)
                    element.SetAttributeValue(xbrlSpec.xlink + "label", label)
                    element.Add(optionalAttributes.Attributes)
                    element.Value = value
                    Return element
                End Get
                Set(value As XElement)
                    Me.label = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "label"))
                    ' Keeps every attribute except the one named by requiredResourceAttributeName,
                    ' inside a holder element, so that the getter can copy them back unchanged.
                    optionalAttributes = New XElement(applicationNamespace + "optionalAttributes",
                                                      From attribute As XAttribute In value.Attributes
                                                      Where Not xbrlSpec.requiredResourceAttributeName = attribute.Name)
                    ' Here value is the incoming element, which hides the value property, so Me is
                    ' needed to store the text.
                    Me.value = value.Value
                End Set
            End Property
            Sub New(link As classLink, xElement As XElement)
                Me.link = link
                Me.xElement = xElement
            End Sub
        End Class
    End Class
    Public Property xmlDocument As XmlDocument
        Get
            Return Nothing
        End Get
        Set(newValue As XmlDocument)
            Stop
        End Set
    End Property
    Public Property xDocument As XDocument
        Get
            ' Builds a new document each time, so edits to the returned document do not change
            ' this object.
            Dim xDoc As New XDocument(New XDeclaration("1.0", "us-ascii", Nothing))
            loadDocumentComments(xDoc, "Linkbase")
            xDoc.Add(New XElement(xbrlSpec.link + "linkbase"))
            ' Points the link namespace at the location given by xbrlSpec for "linkURI".
            xDoc.Root.SetAttributeValue(xbrlSpec.xsi + "schemaLocation", xbrlSpec.link.NamespaceName & " " & xbrlSpec.getUri("linkURI").AbsoluteUri)
            ' Declaring link, xlink and xsi on the root makes the serialiser use these prefixes
            ' for all descendants instead of generating its own.
            xDoc.Root.Add({
                          New XAttribute(xbrlSpec.xmlns + "link", xbrlSpec.link.NamespaceName),
                          New XAttribute(xbrlSpec.xmlns + "xlink", xbrlSpec.xlink.NamespaceName),
                          New XAttribute(xbrlSpec.xmlns + "xsi", xbrlSpec.xsi.NamespaceName)
                          })
            ' Refs come before links in the output. Absent ref sets add nothing.
            xDoc.Root.Add(classRefs.[set](roleRefs))
            xDoc.Root.Add(classRefs.[set](arcroleRefs))
            ' Links are written sorted by role; OrderBy is stable, so links with the same role
            ' keep their list order.
            For Each link As classLink In links.OrderBy(Function(x) x.role)
                xDoc.Root.Add(link.xElement)
            Next
            Return xDoc
        End Get
        Set(value As XDocument)
            Dim xe As XElement = value.Root.Element(xbrlSpec.link + "schemaRef")
            If xe IsNot Nothing Then xe.Attribute(xbrlSpec.xlink + "href")
            ' roleRef and arcroleRef use different element and URI attribute names, which are
            ' passed here so that one classRefs type handles both.
            roleRefs = classRefs.[get](Me, "roleRef", "roleURI", value.Root.Elements(xbrlSpec.link + "roleRef"))
            arcroleRefs = classRefs.[get](Me, "arcroleRef", "arcroleURI", value.Root.Elements(xbrlSpec.link + "arcroleRef"))
            ' Only root children named defaultNLink become links; other link kinds in the same
            ' document are not kept.
            links = New List(Of classLink)
            For Each xeLink As XElement In value.Root.Elements(Me.defaultNLink)
                Dim link As New classLink(Me, defaultNLink, defaultNArc, defaultNResource, xeLink)
                links.Add(link)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The default names are stored before xmlDocument is assigned, so they are in place for any
    ''' parsing that follows.
    ''' </summary>
    Public Sub New(uri As Uri, xmlDocument As XmlDocument, defaultNLink As XName, defaultNArc As XName, defaultNResource As XName)
        Me.uri = uri
        Me.defaultNLink = defaultNLink
        Me.defaultNArc = defaultNArc
        Me.defaultNResource = defaultNResource
        Me.xmlNamespaceManager = xmlNamespaceManager
        Me.xmlDocument = xmlDocument
    End Sub
    Public Property xmlSchemaSet As XmlSchemaSet
    Public Property xmlNamespaceManager As XmlNamespaceManager
End Class
