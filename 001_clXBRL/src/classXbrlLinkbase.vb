' Converts an XBRL linkbase between an XDocument and an editable object tree, in both directions.
' Setting xDocument reads the roleRef and arcroleRef elements into two keyed classXbrlRefs
' collections. It then turns each root child named defaultNLink into a classXbrlLink, which splits
' into locators keyed by label, arcs, and resources when a resource name is given. Reading
' xDocument builds a new document from that tree: namespace declarations, then refs, then links
' ordered by role. getRootArcs builds arc trees on a link by matching one arc's to label with
' another arc's from label.
Imports System.Xml
Imports libCommon

Public Class classXbrlLinkbase
    ''' <summary>
    ''' Element name that picks which root children are read as links; defaultNArc and
    ''' defaultNResource are passed to every link built from them.
    ''' </summary>
    Public defaultNLink As XName
    Public defaultNArc As XName
    Public defaultNResource As XName
    Private _uri As Uri
    Private _refRole As String
    Public roleRefs As classXbrlRefs
    Public arcroleRefs As classXbrlRefs
    Public links As List(Of classXbrlLink)
    Public Property uri As Uri
        Get
            Return Me._uri
        End Get
        Set(value As Uri)
            Me._uri = value
        End Set
    End Property
    Public Property refRole As String
        Get
            Return Me._refRole
        End Get
        Set(value As String)
            Me._refRole = value
        End Set
    End Property
    ''' <summary>
    ''' Each read builds a new document from the object tree, so edits made to the returned
    ''' XDocument do not change this linkbase.
    ''' </summary>
    Public Property xDocument As XDocument
        Get
            Dim xmlDcoument As New System.Xml.XmlDocument
            Dim xdLinkbase = New XDocument(New XDeclaration("1.0", "us-ascii", Nothing))
            loadDocumentComments(xdLinkbase, "Linkbase")
            xdLinkbase.Add(New XElement(xbrlSpec.link + "linkbase"))
            ' Writes the namespace name and the schema URI as one space-separated pair, the form
            ' that classXbrlSchemaLocation.value splits apart.
            xdLinkbase.Root.SetAttributeValue(xbrlSpec.xsi + "schemaLocation", xbrlSpec.link.NamespaceName & " " & xbrlSpec.getUri("linkURI").AbsoluteUri)
            xdLinkbase.Root.Add({New XAttribute(xbrlSpec.xmlns + "link", xbrlSpec.link.NamespaceName),
                                New XAttribute(xbrlSpec.xmlns + "xlink", xbrlSpec.xlink.NamespaceName),
                                New XAttribute(xbrlSpec.xmlns + "xsi", xbrlSpec.xsi.NamespaceName)})

            ' If roleRefs is Nothing, set returns Nothing and Add ignores it, so no roleRef
            ' elements are written.
            xdLinkbase.Root.Add(classXbrlLinkbase.classXbrlRefs.set(Me.roleRefs))
            xdLinkbase.Root.Add(classXbrlLinkbase.classXbrlRefs.set(Me.arcroleRefs))
            ' Links are written in role order, so the output does not depend on parse order; LINQ
            ' OrderBy is stable, so links that share a role keep their relative order.
            For Each link In (From x In Me.links Order By x.role)
                xdLinkbase.Root.Add(link.xElement)
            Next

            Return xdLinkbase
        End Get
        Set(value As XDocument)
            Dim xeSchemaRef As XElement
            xeSchemaRef = value.Root.Element(xbrlSpec.link + "schemaRef")
            If xeSchemaRef IsNot Nothing Then
                Dim xaHref As XAttribute = xeSchemaRef.Attribute(xbrlSpec.xlink + "href")
            End If
            ' Elements never returns Nothing, so after a load roleRefs is always an object, with
            ' count 0 when the document has no roleRef. A repeated roleURI makes the dictionary
            ' throw ArgumentException.
            Me.roleRefs = classXbrlLinkbase.classXbrlRefs.get(Me, "roleRef", "roleURI", value.Root.Elements(xbrlSpec.link + "roleRef"))
            Me.arcroleRefs = classXbrlLinkbase.classXbrlRefs.get(Me, "arcroleRef", "arcroleURI", value.Root.Elements(xbrlSpec.link + "arcroleRef"))
            Me.links = New List(Of classXbrlLink)
            ' Only children named defaultNLink are kept. Other link kinds in the same document are
            ' dropped and are missing from the xDocument getter output.
            For Each xeLink In value.Root.Elements(defaultNLink)
                Dim newLink As New classXbrlLinkbase.classXbrlLink(Me, defaultNLink, defaultNArc, defaultNResource, xeLink)
                Me.links.Add(newLink)
            Next
        End Set
    End Property
    Public Property xmlSchemaSet As Schema.XmlSchemaSet
    Public Property xmlNamespaceManager As Xml.XmlNamespaceManager

    ''' <summary>
    ''' The default names and the namespace manager are assigned before xDocument, because the
    ''' xDocument setter reads defaultNLink, defaultNArc and defaultNResource while it parses.
    ''' </summary>
    Public Sub New(ByVal uri As Uri, ByVal refRole As String, ByVal xDocument As XDocument, defaultNLink As XName, defaultNArc As XName, defaultNResource As XName, xmlNamespaceManager As XmlNamespaceManager)
        Me.uri = uri
        Me.refRole = refRole
        Me.defaultNLink = defaultNLink
        Me.defaultNArc = defaultNArc
        Me.defaultNResource = defaultNResource
        Me.xmlNamespaceManager = xmlNamespaceManager
        Me.xDocument = xDocument
    End Sub
    ''' <summary>
    ''' Several links can share a role; this returns only the first match, and sets xbrlLink to
    ''' Nothing and returns False when no link has that role. Use getLinks to get all of them.
    ''' </summary>
    Public Function tryGetLink(ByRef xbrlLink As classXbrlLink, ByVal roleURI As String) As Boolean
        xbrlLink = (From x In Me.links Where x.role = roleURI).FirstOrDefault
        Return xbrlLink IsNot Nothing
    End Function
    Public Function getLinks(ByVal roleURI As String) As List(Of classXbrlLink)
        Return (From x In Me.links Where x.role = roleURI).ToList
    End Function
    ''' <summary>
    ''' Holds one namespace/URI pair taken from an xsi:schemaLocation attribute.
    ''' </summary>
    Class classXbrlSchemaLocation
        Public Property xNamespace As XNamespace
        Public Property uri As String
        Public Property value As String
            Get
                ' Rebuilds the "namespace uri" form; xNamespace must be set before this is read.
                Return Me.xNamespace.NamespaceName & " " & Me.uri
            End Get
            Set(value As String)
                Dim indexOfSpace As Integer = value.IndexOf(" ")
                If indexOfSpace > -1 Then
                    Me.xNamespace = value.Substring(0, indexOfSpace)
                    Me.uri = value.Substring(indexOfSpace + 1)
                End If
            End Set
        End Property
        Public Sub New(xe As XElement)
            Me.value = xmlGetAttributeString(xe.Attribute(xbrlSpec.xsi + "schemaLocation"), "")
        End Sub
        Public Sub New(ByVal namespaceName As String, ByVal uri As String)

        End Sub
    End Class
    ''' <summary>
    ''' Holds either the roleRef or the arcroleRef entries, keyed by the value of the attribute
    ''' named by refURILocalName (roleURI or arcroleURI).
    ''' </summary>
    Class classXbrlRefs
        Public linkbase As classXbrlLinkbase
        Private dicRefs As New Dictionary(Of String, classXbrlRef)
        Public refLocalName As String
        Public refURILocalName As String
        Public Property xElements As IEnumerable(Of XElement)
            Get
                ' Output is sorted by uri, so the written order does not depend on dictionary
                ' insertion order.
                Return (From x In Me.dicRefs.Values.ToList Order By x.uri Select x.xElement)
            End Get
            Set(value As IEnumerable(Of XElement))
                ' Adds to the existing dictionary instead of replacing it, so setting this twice
                ' with the same URIs throws ArgumentException on the duplicate key.
                For Each xe In value
                    Dim ref As New classXbrlRef(Me, xe)
                    Me.dicRefs.Add(ref.uri, ref)
                Next
            End Set
        End Property
        Public ReadOnly Property count As Integer
            Get
                Return Me.dicRefs.Count
            End Get
        End Property
        Public Sub New(ByVal linkbase As classXbrlLinkbase, refLocalName As String, refURILocalName As String)
            Me.linkbase = linkbase
            Me.refLocalName = refLocalName
            Me.refURILocalName = refURILocalName
        End Sub
        ''' <summary>
        ''' Returns Nothing only when the element sequence itself is Nothing; an empty sequence
        ''' still gives an empty collection.
        ''' </summary>
        Public Shared Function [get](ByVal linkbase As classXbrlLinkbase, ByVal refLocalName As String, ByVal refURILocalName As String, ByVal xElements As IEnumerable(Of XElement)) As classXbrlRefs
            If xElements IsNot Nothing Then
                Return New classXbrlRefs(linkbase, refLocalName, refURILocalName) With {
                    .xElements = xElements
                }
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Counterpart of get. A Nothing collection gives Nothing, which XElement.Add skips.
        ''' </summary>
        Public Shared Function [set](ByVal refs As classXbrlRefs) As IEnumerable(Of XElement)
            If refs IsNot Nothing Then
                Return refs.xElements
            Else
                Return Nothing
            End If
        End Function
        Public Function tryGetRef(ByRef ref As classXbrlRef, ByVal refUri As String) As Boolean
            Return Me.dicRefs.TryGetValue(refUri, ref)
        End Function
        Public Function getRefs() As List(Of classXbrlRef)
            Return Me.dicRefs.Values.ToList
        End Function
        ''' <summary>
        ''' The count attribute is always written. The detailed listing walks the dictionary
        ''' directly, so unlike xElements it is not sorted by uri.
        ''' </summary>
        Public Function getStats(ByVal name As String, Optional detailed As Boolean = False) As XElement
            Dim xeStats As New XElement(name,
                                        New XAttribute("count", Me.dicRefs.Count))
            If detailed = True Then
                xeStats.Add(From x In Me.dicRefs.Values Select x.xElement)
            End If
            Return xeStats
        End Function
        Class classXbrlRef
            Public refs As classXbrlRefs
            Public Property xElement As XElement
                Get
                    ' The element name comes from the owning collection, so one class writes both
                    ' roleRef and arcroleRef; refs must already be set when this is read.
                    Dim xeRef As New XElement(xbrlSpec.link + refs.refLocalName)
                    Dim href As String = Me.href

                    xeRef.SetAttributeValue(refs.refURILocalName, uri)
                    xeRef.SetAttributeValue(xbrlSpec.xlink + "href", href)
                    xeRef.SetAttributeValue(xbrlSpec.xlink + "type", type)
                    Return xeRef
                End Get
                Set(value As XElement)
                    ' The URI attribute is read without a namespace, matching the unqualified
                    ' roleURI and arcroleURI attributes in the getter.
                    Me.uri = xmlGetAttributeString(value.Attribute(refs.refURILocalName), "")
                    Me.type = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "type"), "")
                    Me.href = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "href"), "")
                End Set
            End Property
            Public uri As String
            Public type As String
            Public href As String
            Public Sub New(ByVal newRefs As classXbrlRefs, ByVal newXElement As XElement)
                ' refs is assigned first because the xElement setter reads refs.refURILocalName.
                refs = newRefs
                xElement = newXElement
            End Sub
            ''' <summary>
            ''' Asks tryGetPrefixByXNamespace for a prefix using href, and returns an xmlns
            ''' attribute that maps that prefix to uri. When no prefix is found it throws
            ''' xmlnsNotFoundException carrying the href.
            ''' </summary>
            Public Function getXmlns(ByVal xmlNamespaceManager As XmlNamespaceManager) As XAttribute
                Dim xaXmlns As XAttribute = Nothing
                Dim prefix As String = Nothing
                If tryGetPrefixByXNamespace(prefix, xmlNamespaceManager, Me.href) Then
                    xaXmlns = New XAttribute(xbrlSpec.xmlns + prefix, Me.uri)
                Else
                    Throw New xmlnsNotFoundException(href)
                End If

                Return xaXmlns
            End Function
        End Class
    End Class
    ''' <summary>
    ''' One extended link: its locators, its arcs and, when nResource is set, its resources. The
    ''' element names are given per instance, so the same class serves several link kinds.
    ''' </summary>
    Class classXbrlLink
        Private _linkbase As classXbrlLinkbase
        Public nLink As XName
        Public nArc As XName
        Public nResource As XName
        Public Property linkbase As classXbrlLinkbase
            Get
                Return Me._linkbase
            End Get
            Set(value As classXbrlLinkbase)
                Me._linkbase = value
            End Set
        End Property
        Public Property xElement As XElement
            Get
                ' Children are written in a fixed order: locators first, then resources, then
                ' arcs.
                Dim xeLink As New XElement(nLink)

                xeLink.SetAttributeValue(xbrlSpec.xlink + "role", Me.role)
                xeLink.SetAttributeValue(xbrlSpec.xlink + "type", Me.type)
                xeLink.Add(locs.xElements)
                ' resources stays Nothing when the link was built with no resource name, so that
                ' kind of link writes no resource elements.
                If Me.resources IsNot Nothing Then
                    xeLink.Add(From resource In Me.resources Select x = resource.xElement)
                End If
                xeLink.Add(From arc In Me.arcs Select x = arc.xElement)
                Return xeLink
            End Get
            Set(value As XElement)
                ' A Nothing element creates an empty link with a default role, type "extended" and
                ' empty collections, ready to be filled in code.
                If value Is Nothing Then
                    Me.role = "http://www.xbrlspec.org/2003/role/link"
                    Me.type = "extended"
                    Me.locs = New classXbrlLocs(Me, Nothing)
                    If Me.nResource IsNot Nothing Then
                        Me.resources = New List(Of classXbrlResource)
                    End If

                    Me.arcs = New List(Of classXbrlArc)
                Else
                    Me.role = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "role"), "")
                    Me.type = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "type"), "")
                    ' Locators are keyed by xlink:label; two loc elements with the same label make
                    ' ToDictionary throw ArgumentException.
                    Me.locs = New classXbrlLocs(Me, value.Elements(xbrlSpec.link + "loc"))
                    If Me.nResource IsNot Nothing Then
                        ' ToList materialises the objects once, so later reads of resources do not
                        ' rebuild them from the XML.
                        Me.resources = (From xeResource In value.Elements(nResource) Select New classXbrlResource(xeResource)).ToList
                    End If
                    Me.arcs = (From xeArc In value.Elements(nArc) Select New classXbrlArc(xeArc)).ToList
                End If
            End Set
        End Property
        Public role As String
        Public type As String
        Public locs As classXbrlLocs
        Public arcs As List(Of classXbrlArc)
        Public resources As List(Of classXbrlResource)
        Public Sub New(linkbase As classXbrlLinkbase, ByVal nLink As XName, ByVal nArc As XName, ByVal nResource As XName, xElement As XElement)
            Me.linkbase = linkbase
            Me.nLink = nLink
            Me.nArc = nArc
            Me.nResource = nResource
            Me.xElement = xElement
        End Sub
        ''' <summary>
        ''' Derives all three names from one stem. For example, stamp "label" gives link:labelLink,
        ''' link:labelArc and link:label. The linkbase property is not set on this path.
        ''' </summary>
        Public Sub New(ByVal stamp As String, xElement As XElement)
            Me.nLink = xbrlSpec.link + (stamp & "Link")
            Me.nArc = xbrlSpec.link + (stamp & "Arc")
            Me.nResource = xbrlSpec.link + stamp
            Me.xElement = xElement
        End Sub
        ''' <summary>
        ''' Groups the arcs by from label and resolves each label through the locators to its href.
        ''' For example, arcs a→b and a→c with a loc labelled a whose href is x.xsd#A give one tuple
        ''' ("x.xsd#A", [a→b, a→c]). A from label with no matching loc is left out.
        ''' </summary>
        Public Function getArcsByFrom() As List(Of Tuple(Of String, List(Of classXbrlArc)))
            Dim fromHref As String = Nothing
            Dim tuples As New List(Of Tuple(Of String, List(Of classXbrlArc)))
            Dim fromLabels As List(Of String) = (From arc In Me.arcs Select arc.from).Distinct.ToList
            For Each fromLabel In fromLabels
                Dim arcs = (From arc In Me.arcs Where arc.from = fromLabel)
                If arcs.Count > 0 AndAlso Me.locs.tryGetHref(fromHref, fromLabel) Then
                    tuples.Add(New Tuple(Of String, List(Of classXbrlArc))(fromHref, arcs.ToList))
                End If
            Next
            Return tuples
        End Function
        ''' <summary>
        ''' With fromTo True, the roots are arcs whose from label is never any arc's to label, and
        ''' children follow downward. For example, A→B and B→C give the to-set {B, C}, so A→B is the
        ''' root and B→C becomes its child. With fromTo False the direction is reversed. Every call
        ''' rebuilds the children lists.
        ''' </summary>
        Public Function getRootArcs(Optional fromTo As Boolean = True) As List(Of classXbrlArc)
            Dim arcs As List(Of classXbrlArc)
            If fromTo Then
                Dim toRefs As List(Of String) = (From arc In Me.arcs Select arc.to).Distinct.ToList
                arcs = (From arc In Me.arcs Where toRefs.Contains(arc.from) = False).ToList
                For i As Integer = 0 To arcs.Count - 1
                    getChildren(arcs(i), fromTo)
                Next
            Else
                Dim fromRefs As List(Of String) = (From arc In Me.arcs Select arc.from).Distinct.ToList
                arcs = (From arc In Me.arcs Where fromRefs.Contains(arc.to) = False).ToList
                For i As Integer = 0 To arcs.Count - 1
                    getChildren(arcs(i), fromTo)
                Next
            End If
            Return arcs
        End Function
        ''' <summary>
        ''' Holds the arcs on the current recursion path only. It is an instance field, so
        ''' concurrent getRootArcs calls on one link would interfere with each other.
        ''' </summary>
        Private visitingArcs As New HashSet(Of classXbrlArc)
        ''' <summary>
        ''' Fills children recursively, and a leaf gets Nothing rather than an empty list. An arc
        ''' reached from several parents is the same object in each children list. An arc already
        ''' on the current path is not taken as a child again, so a cycle ends the recursion there.
        ''' </summary>
        Private Sub getChildren(ByVal parent As classXbrlArc, fromTo As Boolean)
            visitingArcs.Add(parent)
            Dim arcs As List(Of classXbrlArc) = Nothing
            If fromTo Then
                ' Arcs are matched to parents by label strings. The HashSet compares arcs by
                ' reference, because classXbrlArc does not override Equals or GetHashCode.
                arcs = (From arc In Me.arcs Where arc.from = parent.to AndAlso Not visitingArcs.Contains(arc)).ToList
            Else
                arcs = (From arc In Me.arcs Where arc.to = parent.from AndAlso Not visitingArcs.Contains(arc)).ToList
            End If
            If arcs.Count > 0 Then
                parent.children = arcs
                For Each arc In arcs
                    getChildren(arc, fromTo)
                Next
            Else
                parent.children = Nothing
            End If
            ' Removing the arc on the way out means only ancestors block an arc, so an arc skipped
            ' on one branch can still be found again under a sibling branch.
            visitingArcs.Remove(parent)
        End Sub

        ''' <summary>
        ''' arcsCount is written only when arcs exists. The detailed flag lists resources only,
        ''' never the arcs or locators.
        ''' </summary>
        Public Function getStats(Optional detailed As Boolean = False) As XElement
            Dim xeStats As New XElement("link",
                                        New XAttribute("role", Me.role))
            If Me.arcs IsNot Nothing Then
                xeStats.SetAttributeValue("arcsCount", Me.arcs.Count)
            End If
            If Me.resources IsNot Nothing Then
                xeStats.SetAttributeValue("resourceCount", Me.resources.Count)
                If detailed = True Then
                    xeStats.Add(From resource In Me.resources Select resource.xElement)
                End If

            End If

            Return xeStats
        End Function
        ''' <summary>
        ''' One arc. The element name is kept from the source, so any arc kind round-trips, and the
        ''' children are filled only by getRootArcs.
        ''' </summary>
        Class classXbrlArc
            Implements IComparable(Of classXbrlArc)
            Public Property xName As XName
            Public Property from As String
            Public Property [to] As String
            Public Property arcrole As String
            Public Property title As String
            Public Property show As String
            Public Property actuate As String
            Public Property order As Single
            Public Property use As String
            Public Property priority As Integer
            Public Property preferredLabel As String
            Public Property weight As Integer
            Public Property xElement As XElement
                Get
                    Dim xeArc As New XElement(Me.xName)

                    ' The fallback values here match those in the setter: "" for strings, 1.0 for
                    ' order, -1 for priority and 0 for weight.
                    xmlSetAttributeString(xeArc, xbrlSpec.xlink + "from", Me.from, "")
                    xmlSetAttributeString(xeArc, xbrlSpec.xlink + "to", Me.to, "")
                    xmlSetAttributeString(xeArc, xbrlSpec.xlink + "arcrole", Me.arcrole, "")
                    xmlSetAttributeString(xeArc, xbrlSpec.xlink + "title", Me.title, "")
                    xmlSetAttributeString(xeArc, xbrlSpec.xlink + "show", Me.show, "")
                    xmlSetAttributeString(xeArc, xbrlSpec.xlink + "actuate", Me.actuate, "")
                    xmlSetAttributeSingle(xeArc, "order", Me.order, 1.0F)
                    xmlSetAttributeString(xeArc, "use", Me.use, "")
                    xmlSetAttributeInteger(xeArc, "priority", Me.priority, -1)
                    xmlSetAttributeString(xeArc, "preferredLabel", Me.preferredLabel, "")
                    xmlSetAttributeInteger(xeArc, "weight", Me.weight, 0)
                    Return xeArc
                End Get
                Set(value As XElement)
                    Me.xName = value.Name
                    Me.from = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "from"), "")
                    Me.to = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "to"), "")
                    Me.arcrole = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "arcrole"), "")
                    Me.title = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "title"), "")
                    Me.show = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "show"), "")
                    Me.actuate = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "actuate"), "")
                    Me.use = xmlGetAttributeString(value.Attribute("use"), "")
                    ' order is a Single, so fractional orders such as 1.5 are kept; when the
                    ' attribute is absent it falls back to 1.0, the same value the getter passes.
                    Me.order = xmlGetAttributeSingle(value.Attribute("order"), 1.0F)
                    Me.priority = xmlGetAttributeInteger(value.Attribute("priority"), -1)
                    Me.preferredLabel = xmlGetAttributeString(value.Attribute("preferredLabel"), "")
                    Me.weight = xmlGetAttributeInteger(value.Attribute("weight"), 0)
                End Set
            End Property
            Public Property children As List(Of classXbrlArc)
            Public Sub New(ByVal xElement As XElement)
                Me.xElement = xElement
            End Sub
            ''' <summary>
            ''' Sorts by from label, then by order. For example, two arcs from "a" with orders 2 and
            ''' 1 compare as positive, so the order-1 arc sorts first.
            ''' </summary>
            Public Function CompareTo(ByVal other As classXbrlArc) As Integer Implements IComparable(Of classXbrlArc).CompareTo
                Dim result As Integer = Me.from.CompareTo(other.from)
                If result = 0 Then
                    result = Me.order.CompareTo(other.order)
                End If
                Return result
            End Function
        End Class
        ''' <summary>
        ''' One resource element, such as a label. Its text content is kept in value and its xlink
        ''' attributes in properties.
        ''' </summary>
        Class classXbrlResource
            Implements IComparable(Of classXbrlResource)
            Public Property xName As XName
            Public Property label As String
            Public Property role As String
            Public Property lang As String
            Public Property title As String
            Public Property id As String
            Public Property value As String
            Public Property xElement As XElement
                Get
                    ' xlink:type is always written as "resource"; it is not read back in the
                    ' setter.
                    Dim xeResource As New XElement(Me.xName, Me.value)
                    xmlSetAttributeString(xeResource, xbrlSpec.xlink + "label", Me.label, "")
                    xmlSetAttributeString(xeResource, xbrlSpec.xlink + "role", Me.role, "")
                    xmlSetAttributeString(xeResource, xbrlSpec.xml + "lang", Me.lang, "")
                    xmlSetAttributeString(xeResource, xbrlSpec.xlink + "title", Me.title, "")
                    xmlSetAttributeString(xeResource, xbrlSpec.xlink + "type", "resource", "")
                    xmlSetAttributeString(xeResource, "id", Me.id, "")
                    Return xeResource
                End Get
                Set(value As XElement)
                    Me.xName = value.Name
                    Me.label = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "label"), "")
                    Me.role = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "role"), "")
                    Me.lang = xmlGetAttributeString(value.Attribute(xbrlSpec.xml + "lang"), "")
                    Me.title = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "title"), "")
                    Me.id = xmlGetAttributeString(value.Attribute("id"), "")
                    ' XElement.Value joins all descendant text, so any child markup inside a
                    ' resource is flattened to plain text.
                    Me.value = value.Value
                End Set
            End Property
            Public Sub New(ByVal xElement As XElement)
                Me.xElement = xElement
            End Sub
            ''' <summary>
            ''' Resources sort by xlink:label only; resources that share a label compare equal.
            ''' </summary>
            Public Function CompareTo(ByVal other As classXbrlResource) As Integer Implements IComparable(Of classXbrlResource).CompareTo
                Return Me.label.CompareTo(other.label)
            End Function
            Public Overrides Function ToString() As String
                Return Me.value
            End Function
            ''' <summary>
            ''' Value key made of href, order, role and lang. Two instances with equal fields are
            ''' equal and hash alike, so either one finds the same dictionary entry.
            ''' </summary>
            Class classKey
                Public href As String
                Public order As Single
                Public role As String = ""
                Public lang As String = ""
                Public Sub New(ByVal href As String, ByVal order As Single, ByVal role As String, ByVal lang As String)
                    Me.href = href
                    Me.order = order
                    Me.role = role
                    Me.lang = lang
                End Sub
                Public Overrides Function Equals(ByVal obj As Object) As Boolean
                    Dim otherKey = TryCast(obj, classXbrlResource.classKey)
                    If otherKey Is Nothing Then Return False
                    Return Me.href = otherKey.href AndAlso Me.order = otherKey.order AndAlso Me.role = otherKey.role AndAlso Me.lang = otherKey.lang
                End Function
                Public Overrides Function ToString() As String
                    Return Me.href & " " & Me.order.ToString & " " & Me.role & " " & Me.lang
                End Function
                Public Overrides Function GetHashCode() As Integer
                    ' XOR of the four field hashes. Equal fields always give equal hashes, which
                    ' keeps this consistent with Equals.
                    Return Me.href.GetHashCode Xor order.GetHashCode Xor Me.role.GetHashCode Xor lang.GetHashCode
                End Function
            End Class
        End Class
        ''' <summary>
        ''' The locators of one link, indexed by xlink:label so that arc from/to labels can be
        ''' resolved.
        ''' </summary>
        Class classXbrlLocs
            Public link As classXbrlLink
            Private dicLabel As New Dictionary(Of String, classXbrlLoc)
            Public Property locs As IEnumerable(Of classXbrlLoc)
                Get
                    Return Me.dicLabel.Values.ToList
                End Get
                Set(value As IEnumerable(Of classXbrlLoc))
                    ' Replaces the whole index; duplicate labels in value make ToDictionary throw
                    ' ArgumentException.
                    Me.dicLabel = (From loc In value Select loc).ToDictionary(Function(x) x.label, Function(x) x)
                End Set
            End Property
            Public Property xElements As IEnumerable(Of XElement)
                Get
                    ' The Select is lazy, so each enumeration builds new loc elements, in
                    ' dictionary order.
                    Return Me.dicLabel.Values.Select(Function(loc) loc.xElement)
                End Get
                Set(value As IEnumerable(Of XElement))
                    ' Nothing gives an empty index; this is the path a new, empty link takes.
                    If value Is Nothing Then
                        Me.dicLabel = New Dictionary(Of String, classXbrlLoc)
                    Else
                        Me.dicLabel = (From xeLoc In value Select New classXbrlLoc(Me, xeLoc)).ToDictionary(Function(x) x.label, Function(x) x)
                    End If

                End Set
            End Property
            Public Sub New(ByVal link As classXbrlLink, xElements As IEnumerable(Of XElement))
                Me.link = link
                Me.xElements = xElements
            End Sub
            ''' <summary>
            ''' Leaves the index empty from its field initializer, with no XML read.
            ''' </summary>
            Public Sub New(ByVal link As classXbrlLink)
                Me.link = link
            End Sub
            Public Function tryGetLoc(ByRef loc As classXbrlLoc, ByVal label As String) As Boolean
                Return Me.dicLabel.TryGetValue(label, loc)
            End Function
            ''' <summary>
            ''' Resolves an arc endpoint label to the href of its locator; href is left unchanged
            ''' when the label is unknown.
            ''' </summary>
            Public Function tryGetHref(ByRef href As String, ByVal label As String) As Boolean
                Dim loc As classXbrlLoc = Nothing
                If Me.dicLabel.TryGetValue(label, loc) Then
                    href = loc.href
                    Return True
                Else
                    Return False
                End If
            End Function
            ''' <summary>
            ''' Several labels can point to the same href, so this can return more than one locator.
            ''' The filter runs lazily over a snapshot list of the locators.
            ''' </summary>
            Public Function getLocs(ByVal href As String) As IEnumerable(Of classXbrlLoc)
                Return Me.locs.Where(Function(loc) loc.href.Equals(href))
            End Function
            Public Class classXbrlLoc
                Public locs As classXbrlLocs
                Public label As String
                Public href As String
                Public type As String
                Public Property xElement As XElement
                    Get
                        Dim xeLoc As New XElement(xbrlSpec.link + "loc")
                        xeLoc.SetAttributeValue(xbrlSpec.xlink + "label", Me.label)
                        xeLoc.SetAttributeValue(xbrlSpec.xlink + "href", Me.href)
                        ' xlink:type is always written as "locator", whatever value was read into
                        ' type.
                        xeLoc.SetAttributeValue(xbrlSpec.xlink + "type", "locator")
                        Return xeLoc
                    End Get
                    Set(value As XElement)
                        Me.label = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "label"), "")
                        Me.href = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "href"), "")
                        Me.type = xmlGetAttributeString(value.Attribute(xbrlSpec.xlink + "type"), "")
                    End Set
                End Property
                Public Sub New(ByVal locs As classXbrlLocs, ByVal xElement As XElement)
                    Me.locs = locs
                    Me.xElement = xElement
                End Sub
                ''' <summary>
                ''' Builds a locator directly from values, without XML.
                ''' </summary>
                Public Sub New(ByVal locs As classXbrlLocs, ByVal label As String, ByVal href As String, ByVal type As String)
                    Me.locs = locs
                    Me.label = label
                    Me.href = href
                    Me.type = type
                End Sub
            End Class
        End Class
    End Class
End Class
