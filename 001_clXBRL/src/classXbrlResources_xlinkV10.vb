' Keeps a store of XBRL resources keyed by the absolute address of the concept they belong to, the
' arc order, the role and the language, plus a map from namespace prefix to document address. The
' public merge overloads accept a parsed linkbase, one of its links, an XDocument or a single link
' element. Each groups locators by absolute href, arcs by from label and resources by label, then
' the private merge walks locator to arc to resource to fill the store. tryGetValue and
' getResources read from the store, getXElement writes one document's resources back out as a
' link, and remove and clear undo merges.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Xml.Linq
Imports libCommon
Partial Public Class classXbrlResources
    ''' <summary>
    ''' Maps each namespace prefix to the document address recorded for it; assigning an existing
    ''' prefix replaces its address, so the last merged document wins.
    ''' </summary>
    Public dicUriByPrefix As New Dictionary(Of String, Uri)
    ''' <summary>
    ''' Holds one resource per key of address, order, role and language; the same resource object
    ''' can sit under several keys.
    ''' </summary>
    Public dicResourceByKey As New Dictionary(Of classXbrlLinkbase.classXbrlLink.classXbrlResource.classKey, classXbrlLinkbase.classXbrlLink.classXbrlResource)
    ''' <summary>
    ''' Emits one link element named nLink. For every stored key whose href, cut to its document
    ''' address by xmlGetHrefAddress, equals childUri resolved against parentUri, it adds a loc, an
    ''' arc and a resource. Each loc label is the key's href plus "_lbl", and each resource label is
    ''' built from a new identifier, the key's order and its language, so the arc ties the two
    ''' together.
    ''' </summary>
    Public Function getXElement(parentUri As Uri, childUri As Uri, nLink As XName, nArc As XName, arcRole As String, nResource As XName) As XElement

        Dim xeLink As New XElement(nLink)

        Dim uriRelative = getUri(childUri, parentUri, UriKind.Relative, True)
        Dim uriAbsolute = getUri(childUri, parentUri, UriKind.Absolute, True)
        Dim href = uriAbsolute.AbsoluteUri
        For Each key In dicResourceByKey.Keys.Where(Function(x) xmlGetHrefAddress(x.href) = href)


            Dim uniqueId = getUniqueIdentifierBody(enumUniqueIdentifierMethod.uid, 0)

            Dim resource = dicResourceByKey(key)

            Dim fromLBL = (key.href & "_lbl")
            ' Example: order 2 and language en give Footnote_, the identifier, then _2_en_lbl.
            Dim toCode = "Footnote_" & uniqueId & "_" & key.order.ToString & "_" & key.lang & "_lbl"

            Dim xeLoc = New XElement(xbrlSpec.link + "loc",
                New XAttribute(xbrlSpec.xlink + "href", key.href),
                New XAttribute(xbrlSpec.xlink + "label", fromLBL),
                New XAttribute(xbrlSpec.xlink + "type", "locator")
               )

            Dim xeArc = New XElement(nArc,
                New XAttribute("order", key.order),
                New XAttribute(xbrlSpec.xlink + "arcrole", arcRole),
                New XAttribute(xbrlSpec.xlink + "from", fromLBL),
                New XAttribute(xbrlSpec.xlink + "to", toCode),
                New XAttribute(xbrlSpec.xlink + "type", "arc")
            )
            ' The stored resource's element is renamed to nResource and given the arc's to value
            ' as its label before it is added to the link.
            Dim xeResource = resource.xElement
            xeResource.Name = nResource
            xeResource.SetAttributeValue(xbrlSpec.xlink + "label", toCode)
            xeLink.Add(xeLoc)
            xeLink.Add(xeArc)
            xeLink.Add(xeResource)


        Next
        Return xeLink
    End Function
    ''' <summary>
    ''' Empties both dictionaries, so lookups fail until linkbases are merged again.
    ''' </summary>
    Public Sub clear()
        Me.dicUriByPrefix.Clear()
        Me.dicResourceByKey.Clear()
    End Sub
    ''' <summary>
    ''' Drops every resource whose address lies in the given document, and every prefix recorded
    ''' for that document. The reverse of merge for one document.
    ''' </summary>
    Public Sub [remove](uri As Uri)
        ' The keys are copied with ToList first because removing from a dictionary while
        ' enumerating its own Keys would throw.
        For Each key In dicResourceByKey.Keys.Where(Function(x) xmlGetHrefAddress(x.href) = uri.AbsoluteUri).ToList
            Me.dicResourceByKey.Remove(key)
        Next
        For Each prefix In dicUriByPrefix.Where(Function(pair) xmlGetHrefAddress(pair.Value.AbsoluteUri) = uri.AbsoluteUri).Select(Function(pair) pair.Key).ToList
            Me.dicUriByPrefix.Remove(prefix)
        Next
    End Sub
    ''' <summary>
    ''' Merges only the nLink elements directly under the document root; links nested deeper are not
    ''' visited.
    ''' </summary>
    Public Sub merge(parentUri As Uri, nLink As XName, nArc As XName, nResource As XName, xDoc As XDocument)

        For Each xeLink In xDoc.Root.Elements(nLink)
            merge(parentUri, xeLink, nArc, nResource)
        Next

    End Sub
    ''' <summary>
    ''' Resolves the linkbase's own uri against parentUri so each link's relative loc hrefs are
    ''' resolved against the linkbase location rather than the caller's.
    ''' </summary>
    Public Sub merge(parentUri As Uri, linkbase As classXbrlLinkbase)
        Dim href = getUri(linkbase.uri, parentUri, UriKind.Absolute, True)
        For Each link In linkbase.links
            merge(href, link)
        Next
    End Sub
    Public Sub merge(parentUri As Uri, link As classXbrlLinkbase.classXbrlLink)
        'https://www.w3.org/TR/2013/REC-xbrl-formulae-20130221/xbrl-formulae.html
        'non-transitive bust cycle-free
        Dim dicLoc As New Dictionary(Of String, classLocTemp) 'key=href
        ' Locators are grouped by absolute href, so locators written with different relative paths
        ' to the same target share one group.
        For Each lc In link.locs.locs
            Dim locTemp As classLocTemp = Nothing
            Dim locUri = getUri(lc.href, parentUri, UriKind.Absolute, True)
            If Not dicLoc.TryGetValue(locUri.AbsoluteUri, locTemp) Then
                locTemp = New classLocTemp(locUri.AbsoluteUri)
                dicLoc.Add(locTemp.href, locTemp)
            End If
            locTemp.children.Add(lc)
        Next

        ' Arcs are grouped by their from label, which the private merge matches against each
        ' locator's label.
        Dim dicArc As New Dictionary(Of String, classArcTemp)
        For Each arc In link.arcs
            Dim arcTemp As classArcTemp = Nothing
            If Not dicArc.TryGetValue(arc.from, arcTemp) Then
                arcTemp = New classArcTemp(arc)
                dicArc.Add(arcTemp.from, arcTemp)
            End If
            arcTemp.children.Add(arc)
        Next

        ' Resources are grouped by label. Several resources, for instance one per language, can
        ' share a label, and all of them follow the same arc.
        Dim dicResource As New Dictionary(Of String, classResourceTemp)
        For Each resource In link.resources
            Dim resourceTemp As classResourceTemp = Nothing
            If Not dicResource.TryGetValue(resource.label, resourceTemp) Then
                resourceTemp = New classResourceTemp(resource)
                dicResource.Add(resourceTemp.label, resourceTemp)
            End If
            resourceTemp.children.Add(resource)
        Next

        merge(parentUri, dicLoc, dicArc, dicResource)

    End Sub

    ''' <summary>
    ''' Does the same grouping as the linkbase overload but builds locators, arcs and resources
    ''' straight from the XML; a Nothing link is ignored. Locators are always read from link:loc
    ''' elements, whatever nArc and nResource are.
    ''' </summary>
    Public Sub merge(parentUri As Uri, xeLink As XElement, nArc As XName, nResource As XName)
        If xeLink IsNot Nothing Then
            Dim nLoc = xbrlSpec.xlink + "label"
            Dim nRref = xbrlSpec.xlink + "href"
            Dim nFrom = xbrlSpec.xlink + "from"
            Dim nTo = xbrlSpec.xlink + "to"

            Dim dicLoc As New Dictionary(Of String, classLocTemp) 'key=href
            Dim lLoc = xeLink.Elements(xbrlSpec.link + "loc").Select(Function(xeLoc) New classXbrlLinkbase.classXbrlLink.classXbrlLocs.classXbrlLoc(Nothing, xeLoc)).ToList
            For Each lc In lLoc
                Dim locTemp As classLocTemp = Nothing
                Dim locUri = getUri(lc.href, parentUri, UriKind.Absolute, True)
                If Not dicLoc.TryGetValue(locUri.AbsoluteUri, locTemp) Then
                    locTemp = New classLocTemp(locUri.AbsoluteUri)
                    dicLoc.Add(locTemp.href, locTemp)
                End If
                locTemp.children.Add(lc)
            Next
            Dim dicArc As New Dictionary(Of String, classArcTemp)
            Dim lArc = xeLink.Elements(nArc).Select(Function(xeArc) New classXbrlLinkbase.classXbrlLink.classXbrlArc(xeArc)).ToList
            For Each arc In lArc
                Dim arcTemp As classArcTemp = Nothing
                If Not dicArc.TryGetValue(arc.from, arcTemp) Then
                    arcTemp = New classArcTemp(arc)
                    dicArc.Add(arcTemp.from, arcTemp)
                End If
                arcTemp.children.Add(arc)
            Next

            Dim dicResource As New Dictionary(Of String, classResourceTemp)
            Dim lResource = xeLink.Elements(nResource).Select(Function(xeResource) New classXbrlLinkbase.classXbrlLink.classXbrlResource(xeResource)).ToList
            For Each resource In lResource
                Dim resourceTemp As classResourceTemp = Nothing
                If Not dicResource.TryGetValue(resource.label, resourceTemp) Then
                    resourceTemp = New classResourceTemp(resource)
                    dicResource.Add(resourceTemp.label, resourceTemp)
                End If
                resourceTemp.children.Add(resource)
            Next

            merge(parentUri, dicLoc, dicArc, dicResource)
        End If
    End Sub

    ''' <summary>
    ''' Does the work for every public merge. xbrlUri and xbrlPrefix let a caller fix the prefix
    ''' used for one document; every other document gets the prefix that guessPrefix returns.
    ''' </summary>
    Private Sub merge(parentUri As Uri, dicLoc As Dictionary(Of String, classLocTemp), dicArc As Dictionary(Of String, classArcTemp), dicResourceTemp As Dictionary(Of String, classResourceTemp),
                      Optional xbrlUri As Uri = Nothing,
                      Optional xbrlPrefix As String = Nothing
                     )
        ' Uri equality ignores the fragment, so locators into the same schema yield one entry
        ' here, which keeps the first one's fragment.
        Dim distinctUri = dicLoc.Values.Select(Function(value) getUri(value.href, parentUri, UriKind.Absolute, True)).Distinct

        For Each itemUri In distinctUri
            Dim pre As String = Nothing
            If Object.Equals(xbrlUri, itemUri) Then
                pre = xbrlPrefix
            Else
                pre = classXbrlNameManager.guessPrefix(itemUri, Nothing)
            End If
            Me.dicUriByPrefix(pre) = itemUri
        Next

        'Because addresses may be only known after loading many linkbases coveringevery target-namespace 
        For Each locTemp In dicLoc.Values
            Dim address = getUri(locTemp.href, parentUri, UriKind.Absolute, True)
            ' The arcs whose from label equals this locator's label are sorted and renumbered 1,
            ' 2, 3, overwriting any order read from the file. For example, three arcs from one
            ' label get orders 1, 2 and 3, so a lookup with the default order of 1 finds the
            ' first.
            For Each lc In locTemp.children
                Dim arcTemp As classArcTemp = Nothing
                If dicArc.TryGetValue(lc.label, arcTemp) AndAlso arcTemp.children.Count > 0 Then
                    arcTemp.children.Sort()
                    Dim cnt As Integer = 1
                    For Each arc In arcTemp.children
                        arc.order = cnt
                        cnt += 1
                        Dim resourceTemp As classResourceTemp = Nothing
                        If dicResourceTemp.TryGetValue(arc.to, resourceTemp) Then
                            For Each resource In resourceTemp.children
                                ' The key uses the locator's absolute address including its
                                ' fragment, so resources of different concepts in one schema stay
                                ' apart.
                                Dim key As New classXbrlLinkbase.classXbrlLink.classXbrlResource.classKey(address.AbsoluteUri, arc.order, resource.role, resource.lang)
                                ' An existing resource is never replaced, so merging the same
                                ' linkbase again adds nothing.
                                If Me.dicResourceByKey.ContainsKey(key) Then
                                    Dim check = Me.dicResourceByKey(key)
                                    If Debugger.IsAttached Then Stop
                                Else
                                    Me.dicResourceByKey.Add(key, resource)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Resolves href against parentUri and returns False, leaving value untouched, when that fails
    ''' or no resource matches. With strict off, the fragment of href is re-attached to the address
    ''' stored for the prefix that guessPrefix gives, so a concept referenced through another copy
    ''' of the same schema can still match. A missing role defaults to the label role namespace, and
    ''' a missing lang defaults to the default culture language.
    ''' </summary>
    Public Overloads Function tryGetValue(ByRef value As String, href As String, Optional parentUri As Uri = Nothing, Optional order As Single = 1, Optional role As String = Nothing, Optional lang As String = Nothing, Optional strict As Boolean = True) As Boolean
        Dim result As Boolean = False
        Dim absUri As Uri = Nothing

        If tryGetUri(absUri, href, parentUri, UriKind.Absolute, True) Then
            Dim address = absUri.AbsoluteUri
            If Not strict Then
                Dim newPre = classXbrlNameManager.guessPrefix(absUri, Nothing)
                Dim newUri As Uri = Nothing
                If Me.dicUriByPrefix.TryGetValue(newPre, newUri) Then
                    Dim newHref = "#" & xmlGetHrefId(href)
                    If tryGetUri(absUri, newHref, newUri, UriKind.Absolute, True) Then
                        address = absUri.AbsoluteUri
                    End If
                End If
            End If

            Dim resource As classXbrlLinkbase.classXbrlLink.classXbrlResource = Nothing
            If String.IsNullOrEmpty(role) Then
                role = xbrlSpec.getXNamespace("roleLabel").NamespaceName
            End If
            If String.IsNullOrEmpty(lang) Then lang = xbrlSpec.getDefaultCultureLang

            ' Order defaults to 1, the first arc after merge renumbered them.
            Dim key As New classXbrlLinkbase.classXbrlLink.classXbrlResource.classKey(address, order, role, lang)
            If Me.dicResourceByKey.TryGetValue(key, resource) Then
                value = resource.value
                result = True
            End If
        End If

        Return result

    End Function
    Public Function getResources(href As String, role As String, lang As String) As List(Of KeyValuePair(Of classXbrlLinkbase.classXbrlLink.classXbrlResource.classKey, classXbrlLinkbase.classXbrlLink.classXbrlResource))
        ' Compares href exactly as given, without resolving it, and returns the matches in
        ' ascending order.
        Return Me.dicResourceByKey.Where(Function(pair) pair.Key.href = href AndAlso pair.Key.role = role AndAlso pair.Key.lang = lang).OrderBy(Function(pair) pair.Key.order).ToList()
    End Function

    Public Function tryUpdateValue()

    End Function
    Public Function getAddressUris() As List(Of Uri)
        ' A document address appears once for each prefix it was recorded under, so the list can
        ' hold the same uri twice.
        Return Me.dicUriByPrefix.Values.Select(Function(item) item).ToList
    End Function
    Public Function getUniqueIdentifier(prefix As String, suffix As String, index As Integer) As String
        Return prefix & getUniqueIdentifierBody(enumUniqueIdentifierMethod.uid, index) & suffix
    End Function
    Public Function getPrefixAndUriList() As String
        Dim sb As New StringBuilder
        For Each pair In Me.dicUriByPrefix
            ' Writes one line per prefix: the prefix, a space, then the absolute address.
            sb.AppendLine(pair.Key & " " & pair.Value.AbsoluteUri)
        Next
        Return sb.ToString
    End Function
    ''' <summary>
    ''' keyCount can exceed resourceCount when one resource is reachable through several locators or
    ''' orders, since Distinct counts each resource once under the resource type's equality.
    ''' </summary>
    Public Function getStats() As XElement
        Dim keyCount = dicResourceByKey.Count
        Return New XElement("resource",
                            New XAttribute("keyCount", keyCount.ToString),
                            New XAttribute("resourceCount", dicResourceByKey.Values.Distinct.Count)
                            )
    End Function

End Class
