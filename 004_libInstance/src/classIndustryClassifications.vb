' Downloads two public industry-code taxonomies, SIC and NAICS, and turns each one into a tree of
' selectable codes. The constructor starts one asynchronous refresh per classification, and
' neither is awaited. Each refresh loads the taxonomy's schema, concepts, labels and linkbases,
' then walks one presentation link recursively to build the item tree and a name lookup. Callers
' then mark one primary item and any selected items by concept name through that lookup, and read
' state to learn whether the tree was found.
Imports clXBRL
Imports libCommon
Imports System.Xml.Schema

Public Class classIndustryClassifications
    Property SIC As New classIndustryClassification
    Property NAICS As New classIndustryClassification

    ''' <summary>
    ''' One classification's tree. items holds the roots, and dicItems indexes every node at any
    ''' depth by concept name. Both stay Nothing until the refresh reaches them, and state keeps its
    ''' default, missing, until a load succeeds.
    ''' </summary>
    Public Class classIndustryClassification
        Public title As String
        Property items As List(Of classItem)
        Property dicItems As Dictionary(Of String, classItem)
        Property primaryItem As classItem = Nothing
        Property selectedItems As New List(Of classItem)
        Property state As enumState

        Public Enum enumState
            missing
            loaded
        End Enum

        ''' <summary>
        ''' Clears the flag on the old primary before the lookup. On a miss, TryGetValue writes
        ''' Nothing back through the ByRef property, so afterwards no item is primary and the method
        ''' returns False.
        ''' </summary>
        Function setPrimary(ByVal name As String) As Boolean
            If Me.primaryItem IsNot Nothing Then
                Me.primaryItem.primary = False
            End If

            If Me.dicItems.TryGetValue(name, Me.primaryItem) Then
                Me.primaryItem.primary = True

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the selection in the order of names; names with no matching item are dropped
        ''' without notice.
        ''' </summary>
        Public Sub setSelectedItems(ByVal names As List(Of String))
            Me.selectedItems.Clear()

            Dim item As classItem = Nothing

            For Each name In names
                If Me.dicItems.TryGetValue(name, item) Then
                    Me.selectedItems.Add(item)
                End If
            Next
        End Sub

        Public Class classItem
            Implements IComparable(Of classItem)

            Dim industryClassification As classIndustryClassification
            Public name As String
            Public primary As Boolean

            ''' <summary>
            ''' A range heading such as "10 to 14 Mining" yields "10 to 14" from its first three
            ''' words. A leaf label such as "1000 Metal Mining" yields only "1000". Shorter labels
            ''' give "{missing}".
            ''' </summary>
            ReadOnly Property code As String
                Get
                    Dim codes As String() = Me.label.Split(" ")

                    If Me.selectable Then
                        If codes.Count > 0 Then
                            Return codes(0)
                        Else
                            Return "{missing}"
                        End If
                    Else
                        If codes.Count > 2 Then
                            Return codes(0) & " " & codes(1) & " " & codes(2)
                        Else
                            Return "{missing}"
                        End If
                    End If
                End Get
            End Property

            Property label As String
            Property documentation As String
            Public children As List(Of classItem)

            ''' <summary>
            ''' A label is not selectable only when it has at least three words, the second is "to"
            ''' in any case, and the first and third are numeric. For example, "01 to 09
            ''' Agriculture" is false and "0100 Crops" is true.
            ''' </summary>
            ReadOnly Property selectable As Boolean
                Get
                    selectable = True

                    Dim codes As String() = Me.label.Split({" "c})

                    If codes.Count >= 3 Then
                        selectable = codes(1).ToLower <> "to" OrElse Not IsNumeric(codes(0)) OrElse Not IsNumeric(codes(2))
                    End If
                End Get
            End Property

            Sub New(ByVal name As String, ByVal label As String, ByVal documentation As String)
                Me.name = name
                Me.label = label
                Me.documentation = documentation
            End Sub

            Function getToolTip() As String
                Return moduleTooltips.getIndustryCodeToolTip(Me.selectable, Me.label, Me.documentation)
            End Function

            Public Overrides Function ToString() As String
                Return Me.label
            End Function

            ''' <summary>
            ''' Items sort by concept name using the shared alphanumeric comparator, not by label.
            ''' </summary>
            Public Function CompareTo(ByVal other As classItem) As Integer Implements IComparable(Of classItem).CompareTo
                Return moduleSysGeneral.globalAlphanumComparator.Compare(Me.name, other.name)
            End Function
        End Class
    End Class

    Sub New()
        Me.refreshIc(Me.SIC, "SIC", "https://xbrl.sec.gov/sic/2011/sic-ent-all-2011-01-31.xsd", "https://xbrl.sec.gov/sic/2011/sic-pre-2011-01-31.xml", "http://xbrl.sec.gov/sic/role/document/SIC")
        Me.refreshIc(Me.NAICS, "NAICS", "https://xbrl.sec.gov/naics/2017/naics-ent-all-2017-01-31.xsd", "https://xbrl.sec.gov/naics/2017/naics-pre-2017-01-31.xml", "http://xbrl.sec.gov/naics/role/document/NAICS")
    End Sub

    ''' <summary>
    ''' Builds one level of items from sorted arcs and recurses into each arc's children, so the
    ''' item tree mirrors the arc tree. An arc whose locator or concept cannot be resolved is
    ''' skipped together with its whole subtree. A concept name reached twice makes dicItems.Add
    ''' throw.
    ''' </summary>
    Private Sub loadItems(ByRef ic As classIndustryClassification, ByRef xbrlSchema As classXbrlTaxonomy, ByRef link As classXbrlLinkbase.classXbrlLink, ByRef items As List(Of classIndustryClassification.classItem), ByRef arcs As List(Of classXbrlLinkbase.classXbrlLink.classXbrlArc))
        Dim loc As classXbrlLinkbase.classXbrlLink.classXbrlLocs.classXbrlLoc = Nothing
        Dim concept As classXbrlSchema.classXbrlConcept = Nothing
        Dim label As String = Nothing
        Dim documentation As String = Nothing

        If Not IsNothing(arcs) Then
            arcs.Sort()

            For Each arc In arcs
                If link.locs.tryGetLoc(loc, arc.to) Then
                    If xbrlSchema.tryGetConcept(concept, loc.href, link.linkbase.uri, True, True) Then
                        xbrlSchema.tryGetLabel(label, loc.href, link.linkbase.uri, 1.0F, Nothing, Nothing, True)
                        xbrlSchema.tryGetLabel(documentation, loc.href, link.linkbase.uri, 1.0F, moduleXbrlGeneral.xbrlSpec.getXNamespace("roleDocumentation").NamespaceName, Nothing, True)

                        Dim item As New classIndustryClassification.classItem(concept.name, label, documentation)
                        items.Add(item)
                        ic.dicItems.Add(item.name, item)

                        ' children stays Nothing for leaves, so callers must test it before
                        ' iterating.
                        If Not IsNothing(arc.children) AndAlso arc.children.Count > 0 Then
                            item.children = New List(Of classIndustryClassification.classItem)
                            Me.loadItems(ic, xbrlSchema, link, item.children, arc.children)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Async Sub, so the constructor cannot await it, and failures are not returned to the caller.
    ''' The steps must run in order: concepts and labels load before linkbases, and linkbases load
    ''' only when the entry-point schema is found.
    ''' </summary>
    Private Async Sub refreshIc(ByVal ic As classIndustryClassification, ByVal title As String, ByVal entryPointAbsoluteUri As String, ByVal presentationLinkbaseAbsoluteUri As String, ByVal linkRole As String)
        Dim xmlRetriever As New classXmlRetriever
        Dim xbrlSchema As New classXbrlTaxonomy
        Dim xmlSchema As XmlSchema = Nothing

        Await xbrlSchema.loadAsync(xmlRetriever, New Uri(entryPointAbsoluteUri), True)
        xbrlSchema.loadConcepts(True)
        Await xbrlSchema.loadLabelsAsync(xmlRetriever, True, Nothing)

        If xbrlSchema.xmlSchemaSetManager.tryGetXmlSchema(xmlSchema, entryPointAbsoluteUri) Then
            Await xbrlSchema.loadLinkbasesAsync(xmlRetriever, True, True, xmlSchema)
        End If

        ' title and the collections are assigned only after the downloads finish, so they remain
        ' unset while loading is in progress.
        ic.title = title

        ic.dicItems = New Dictionary(Of String, classIndustryClassification.classItem)

        Dim linkbase As classXbrlLinkbase = Nothing
        Dim link As classXbrlLinkbase.classXbrlLink = Nothing
        ic.items = New List(Of classIndustryClassification.classItem)

        ' If the presentation linkbase or its link role is absent, items stays empty and state is
        ' set to missing.
        If xbrlSchema.tryGetLinkbase(linkbase, presentationLinkbaseAbsoluteUri) Then
            If linkbase.tryGetLink(link, linkRole) Then
                Call Me.loadItems(ic, xbrlSchema, link, ic.items, link.getRootArcs(True))
                ic.state = classIndustryClassification.enumState.loaded
            Else
                ic.state = classIndustryClassification.enumState.missing
            End If
        Else
            ic.state = classIndustryClassification.enumState.missing
        End If
    End Sub
End Class
