' Builds a lookup from XML qualified type names to .NET value types for XBRL, filled first from
' the xbrli schema and then from the data type registry (DTR) document. load merges the xbrli
' schema's top-level simple and complex types into dicDataTypes, then calls mergeDtrAsync, which
' reads the DTR through classXbrlDtr. classXbrlDtr parses each DTR type entry into a classItem and
' fetches the schemas those entries cite. It resolves each item's .NET type by merging those
' schemas into a separate, temporary registry. The resolved items are then copied into this
' registry as classXbrlDataType entries, which callers query through tryGetType.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema
Imports libCommon
Imports libCommon.moduleXML
Imports libCommon.moduleSysDebug
Imports libCommon.moduleSysGeneral

Public Class classXbrlDataTypeRegistry
    ''' <summary>
    ''' One registry entry: a schema qualified name, its documentation text and the .NET Type mapped
    ''' to it; type stays Nothing when no mapping is found, and isNumeric just passes that value to
    ''' isNumericType.
    ''' </summary>
    Public Class classXbrlDataType
        Private xbrlDataTypeRegistry As classXbrlDataTypeRegistry
        Public Property xmlQualifiedName As XmlQualifiedName
        Public Property documentation As String
        Public Property xmlSchemaObject As XmlSchemaObject
        Public Property type As Type
        Public ReadOnly Property isNumeric As Boolean
            Get
                Return isNumericType(type)
            End Get
        End Property

        Public Sub New(xbrlDataTypeRegistry As classXbrlDataTypeRegistry, xmlSchemaObject As XmlSchemaObject)
        End Sub

        ''' <summary>
        ''' Only the name and the annotation text come from the schema type; the caller sets type
        ''' afterwards, as mergeSchema does with getSchemaItemDataType.
        ''' </summary>
        Public Sub New(xbrlDataTypeRegistry As classXbrlDataTypeRegistry, xmlSchemaSimpleType As XmlSchemaSimpleType)
            Me.xbrlDataTypeRegistry = xbrlDataTypeRegistry
            xmlQualifiedName = xmlSchemaSimpleType.QualifiedName
            tryGetDocumentation(documentation, xmlSchemaSimpleType.Annotation)
        End Sub

        Public Sub New(xbrlDataTypeRegistry As classXbrlDataTypeRegistry, xmlSchemaComplexType As XmlSchemaComplexType)
            Me.xbrlDataTypeRegistry = xbrlDataTypeRegistry
            xmlQualifiedName = xmlSchemaComplexType.QualifiedName
            tryGetDocumentation(documentation, xmlSchemaComplexType.Annotation)
        End Sub
        ''' <summary>
        ''' Copies a resolved DTR item: its definition text becomes documentation, and the .NET type
        ''' is taken over only when classXbrlDtr.load matched the item to a schema type. definition
        ''' is read unconditionally, so the item must carry one.
        ''' </summary>
        Public Sub New(xbrlDataTypeRegistry As classXbrlDataTypeRegistry, item As classXbrlDataTypeRegistry.classXbrlDtr.classItem)
            Me.xbrlDataTypeRegistry = xbrlDataTypeRegistry
            xmlQualifiedName = item.xmlQualifiedName
            documentation = item.definition.value
            If item.dataType IsNot Nothing Then type = item.dataType.type
        End Sub
    End Class

    ''' <summary>
    ''' Parsed DTR document. xNamespace is captured from the document root in load before any
    ''' classItem is built, because every item reads and rebuilds its elements in that namespace.
    ''' </summary>
    Public Class classXbrlDtr
        Public Property items As List(Of classItem)
        Private xNamespace As XNamespace
        Private dicXbrlDataTypeByHref As New Dictionary(Of String, classXbrlDataType)

        Public Class classItem

            Private xbrlDtr As classXbrlDtr
            Public Property xmlQualifiedName As XmlQualifiedName
            Public Property versionDate As DateTime
            Public Property authoritativeHref As String
            Public Property versionOfXBRL As String
            Public Property minimumEditionDate As DateTime
            Public Property requirement As classDetail
            Public Property definition As classDetail
            Public Property dataType As classXbrlDataType
            ''' <summary>
            ''' The getter builds a new type element from the current properties on each call, so
            ''' edits to the returned element do not flow back; requirement and definition are
            ''' appended only when present.
            ''' </summary>
            Public Property xElement As XElement
                Get
                    Dim xNamespace = xbrlDtr.xNamespace
                    Dim xElementType = New XElement(xNamespace + "type",
                                                New XElement(xNamespace + "typeNamespace", xmlQualifiedName.Namespace),
                                                New XElement(xNamespace + "typeName", xmlQualifiedName.Name),
                                                New XElement(xNamespace + "versionDate", versionDate),
                                                New XElement(xNamespace + "authoritativeHref", authoritativeHref),
                                                New XElement(xNamespace + "versionOfXBRL", versionOfXBRL),
                                                New XElement(xNamespace + "minimumEditionDate", minimumEditionDate))
                    If requirement IsNot Nothing Then xElementType.Add(requirement.xElement)
                    If definition IsNot Nothing Then xElementType.Add(definition.xElement)

                    Return xElementType
                End Get
                Set(value As XElement)
                    ' The setter reads child elements by name and never touches dataType, which
                    ' classXbrlDtr.load fills in later by name lookup.
                    Dim xNamespace = xbrlDtr.xNamespace
                    ' XmlQualifiedName takes the local name first and the namespace second, so
                    ' typeName "dateUnion" under typeNamespace "ns" becomes the name dateUnion in
                    ' namespace ns.
                    xmlQualifiedName = New XmlQualifiedName(xmlGetElementValueString(value, xNamespace + "typeName"), xmlGetElementValueString(value, xNamespace + "typeNamespace"))
                    versionDate = xmlGetElementValueDate(value, xNamespace + "versionDate")
                    authoritativeHref = xmlGetElementValueString(value, xNamespace + "authoritativeHref")
                    ' classDetail.get turns a missing child into Nothing, so requirement and
                    ' definition can both be unset.
                    requirement = classDetail.get(value.Element(xNamespace + "requirement"))
                    definition = classDetail.get(value.Element(xNamespace + "definition"))
                    versionOfXBRL = xmlGetElementValueString(value, xNamespace + "versionOfXBRL")
                    minimumEditionDate = xmlGetElementValueDate(value, xNamespace + "minimumEditionDate")
                End Set
            End Property

            ''' <summary>
            ''' xbrlDtr must be assigned before xElement, since the xElement setter reads the
            ''' namespace through xbrlDtr.
            ''' </summary>
            Public Sub New(xbrlDtr As classXbrlDtr, xelement As XElement)
                Me.xbrlDtr = xbrlDtr
                Me.xElement = xelement

            End Sub

            ''' <summary>
            ''' A text element from the DTR, kept with its element name and xml:lang value so it can
            ''' be written back unchanged.
            ''' </summary>
            Public Class classDetail
                Public Property xName As XName

                Public Property lang As String

                Public Property value As String

                Public Property xElement As XElement
                    Get
                        Return New XElement(xName,
                                            New XAttribute(xbrlSpec.xml + "lang", lang),
                                            value)
                    End Get
                    Set(value As XElement)
                        xName = value.Name
                        lang = xmlGetAttributeString(value.Attribute(xbrlSpec.xml + "lang"), "")
                        ' Me is required because the setter parameter named value hides the value
                        ' property.
                        Me.value = value.Value
                    End Set
                End Property

                Public Sub New(xElement As XElement)
                    Me.xElement = xElement
                End Sub

                Public Sub New(xName As XName, lang As String, value As String)
                    Me.xName = xName
                    Me.lang = lang
                    Me.value = value
                End Sub

                ''' <summary>
                ''' Maps an absent element to Nothing, so optional children stay unset instead of
                ''' reaching the constructor with nothing to read.
                ''' </summary>
                Public Shared Function [get](xElement As XElement) As classDetail
                    If xElement Is Nothing Then
                        Return Nothing
                    Else
                        Return New classDetail(xElement)
                    End If
                End Function

            End Class

        End Class

        ''' <summary>
        ''' Resets items and fetches the DTR, using the xbrlSpec default address when uri is
        ''' Nothing. It then collects the type elements that sit directly under each types element
        ''' of the root.
        ''' </summary>
        Public Async Function load(uri As Uri, retriever As classXmlRetriever) As Task
            items = New List(Of classItem)

            If uri Is Nothing Then uri = xbrlSpec.getUri("dtrURI")

            Dim requestDtr As classXmlRetriever.classXDocumentRequest = Await retriever.processXDocumentRequest(uri, True, True)

            ' The root's default namespace is used for every lookup below and by classItem for its
            ' reads and writes.
            xNamespace = requestDtr.xDocument.Root.GetDefaultNamespace

            For Each xelementType As XElement In requestDtr.xDocument.Root.Elements(xNamespace + "types")
                For Each xElement As XElement In xelementType.Elements(xNamespace + "type")
                    items.Add(New classItem(Me, xElement))
                Next xElement
            Next xelementType

            ' Each authoritativeHref is reduced to a document address, and Distinct keeps one Uri
            ' per address, so several items citing the same schema lead to a single fetch.
            Dim uris = (From item In items
                       Select New Uri(xmlGetHrefAddress(item.authoritativeHref))).Distinct.ToArray

            ' A throwaway registry resolves the types. The schema set is compiled first so that
            ' the post-compilation Datatype values read by getSchemaItemDataType are filled in.
            Dim xmlSchemaSet As XmlSchemaSet = Await retriever.processSchemaSetItemRequest(classXmlRetriever.enumSaveOptions.saveWorkOffline, True, uris)
            Dim xbrlDataTypeRegistry = New classXbrlDataTypeRegistry

            xmlSchemaSet.Compile()
            xbrlDataTypeRegistry.mergeSchemas(xmlSchemaSet)

            Dim xbrlDataType As classXbrlDataType = Nothing

            ' Matching needs the exact qualified name, namespace plus local name. Only the
            ' dataType references survive; the temporary registry is dropped when load returns.
            For Each item In items
                If xbrlDataTypeRegistry.dicDataTypes.TryGetValue(item.xmlQualifiedName, xbrlDataType) Then
                    item.dataType = xbrlDataType
                Else
                    ' An item with no matching schema type keeps no data type.
                End If
            Next item

        End Function

    End Class

    ''' <summary>
    ''' Keyed by qualified name. mergeSchema overwrites existing keys through the indexer, while
    ''' mergeDtrAsync uses Add.
    ''' </summary>
    Private dicDataTypes As New Dictionary(Of XmlQualifiedName, classXbrlDataType)

    ''' <summary>
    ''' Standard TryGetValue pattern: it returns False and sets type to Nothing when the name is not
    ''' registered.
    ''' </summary>
    Public Function tryGetType(ByRef type As classXbrlDataType, xmlQualifiedName As XmlQualifiedName) As Boolean

        Return dicDataTypes.TryGetValue(xmlQualifiedName, type)

    End Function


    Public Sub mergeSchemas(schemaSet As XmlSchemaSet)
        For Each xmlSchema As XmlSchema In schemaSet.Schemas
            mergeSchema(xmlSchema)
        Next
    End Sub

    ''' <summary>
    ''' Only the schema's top-level Items are examined, matched by exact runtime class, so global
    ''' elements, attributes and groups are skipped. A later schema defining the same qualified name
    ''' replaces the earlier entry.
    ''' </summary>
    Public Sub mergeSchema(xmlSchema As XmlSchema)

        For Each item As XmlSchemaObject In xmlSchema.Items
            Select Case item.GetType
                Case GetType(XmlSchemaSimpleType)
                    Dim dataType = New classXbrlDataType(Me, CType(item, XmlSchemaSimpleType))

                    dataType.type = getSchemaItemDataType(item)

                    If debugOn(enumDebugFlags.xbrlDataType) Then
                        Console.WriteLine("{0} dataType XmlSchemaSimpleType:{1} {2}", xmlSchema.SourceUri,
                                          dataType.xmlQualifiedName.ToString, dataType.type)
                    End If

                    dicDataTypes(dataType.xmlQualifiedName) = dataType

                Case GetType(XmlSchemaComplexType)
                    Dim complexType = New classXbrlDataType(Me, CType(item, XmlSchemaComplexType))
                    complexType.type = getSchemaItemDataType(item)

                    IIf(complexType.type Is Nothing, "{Nothing}", complexType.type)

                    If debugOn(enumDebugFlags.xbrlDataType) Then
                        Console.WriteLine("{0} dataType XmlSchemaComplexType:{1} {2}", xmlSchema.SourceUri,
                                          complexType.xmlQualifiedName.ToString, complexType.type)
                    End If

                    dicDataTypes(complexType.xmlQualifiedName) = complexType
            End Select
        Next item

    End Sub

    ''' <summary>
    ''' Prefers the compiled Datatype.ValueType. Without it, the type comes from the declared
    ''' content, using only the local part of base type names; for example, a restriction of
    ''' xs:decimal calls getDataType("decimal"). Unhandled shapes return Nothing.
    ''' </summary>
    Public Function getSchemaItemDataType(item As Object) As Type

        Dim type As Type = Nothing

        Select Case item.GetType
            Case GetType(XmlSchemaSimpleType)
                Dim SType As XmlSchemaSimpleType = item
                If SType.Datatype Is Nothing Then


                    Select Case SType.Content.GetType
                        Case GetType(XmlSchemaSimpleTypeRestriction)
                            type = getDataType(CType(SType.Content, XmlSchemaSimpleTypeRestriction).BaseTypeName.Name)

                        Case GetType(XmlSchemaSimpleTypeList)
                            Dim SLContent As XmlSchemaSimpleTypeList = SType.Content
                            Stop

                        Case GetType(XmlSchemaSimpleTypeUnion)
                            Dim SUContent As XmlSchemaSimpleTypeUnion = SType.Content
                            Dim lstAlternateTypes As New List(Of Type)
                            Dim item1 As XmlSchemaObject
                            ' BaseTypes holds inline member types, resolved by recursion. Only if
                            ' none of them resolves are the named MemberTypes mapped through
                            ' getDataType.
                            For Each item1 In SUContent.BaseTypes
                                Dim type1 = getSchemaItemDataType(item1)
                                If type1 IsNot Nothing Then lstAlternateTypes.Add(type1)
                            Next item1
                            If lstAlternateTypes.Count = 0 Then
                                For Each XQN As XmlQualifiedName In SUContent.MemberTypes
                                    lstAlternateTypes.Add(getDataType(XQN.Name))
                                Next XQN
                            End If
                            ' The fold starts from Nothing, so members mapping to A and B give
                            ' maxType(maxType(Nothing, A), B).
                            For Each type1 In lstAlternateTypes
                                type = maxType(type, type1)
                            Next

                    End Select
                Else
                    ' On a compiled schema, a type derived from xs:date reports System.DateTime
                    ' here.
                    type = SType.Datatype.ValueType
                End If
            Case GetType(XmlSchemaComplexType)
                Dim schemaComplexType As XmlSchemaComplexType = item
                If schemaComplexType.Datatype Is Nothing Then
                    ' Complex types with simple content take the type of the base named in their
                    ' extension or restriction.
                    If schemaComplexType.ContentModel IsNot Nothing AndAlso schemaComplexType.ContentModel.GetType = GetType(XmlSchemaSimpleContent) Then
                        Dim SCContent As XmlSchemaSimpleContent = schemaComplexType.ContentModel
                        type = getXmlSchemaContentType(SCContent.Content)
                    End If
                    ' Exit Select leaves the outer Select Case here, so a type found from simple
                    ' content skips the ContentType fallback below.
                    If type IsNot Nothing Then Exit Select
                    ' Empty and element or mixed content leave Nothing; text-only content falls
                    ' back to String.
                    Select Case schemaComplexType.ContentType
                        Case XmlSchemaContentType.Empty
                        Case XmlSchemaContentType.ElementOnly, XmlSchemaContentType.Mixed
                            ' This is not coded for currently. Leave nothing
                        Case XmlSchemaContentType.TextOnly
                            type = GetType(String)
                    End Select
                Else
                    type = schemaComplexType.Datatype.ValueType
                End If
        End Select

        Return type
    End Function

    Public Function getXmlSchemaComplexTypeData(type As XmlSchemaComplexType) As XElement

        Dim baseXmlSchemaType = type.BaseXmlSchemaType
        Dim xElement As XElement

        Return xElement

    End Function

    ''' <summary>
    ''' Handles only extension and restriction of simple content, mapping the base type's local
    ''' name; any other content gives Nothing.
    ''' </summary>
    Private Function getXmlSchemaContentType(content As XmlSchemaContent) As Type

        Dim type As Type = Nothing

        If content.GetType = GetType(XmlSchemaSimpleContentExtension) Then
            type = getDataType(CType(content, XmlSchemaSimpleContentExtension).BaseTypeName.Name)
        ElseIf content.GetType = GetType(XmlSchemaSimpleContentRestriction) Then
            type = getDataType(CType(content, XmlSchemaSimpleContentRestriction).BaseTypeName.Name)
        End If

        Return type

    End Function

    ''' <summary>
    ''' Order matters: the xbrli types go in first through the indexer, then DTR entries are added
    ''' with Add. Returns True once both merges finish; failures surface as exceptions.
    ''' </summary>
    Public Async Function load(Optional xbrliUri As Uri = Nothing, Optional dtrUri As Uri = Nothing,
                               Optional retriever As classXmlRetriever = Nothing) As Task(Of Boolean)

        ' mergeXbrliAsync uses the retriever as given, so a default has to be created before that
        ' call.
        If retriever Is Nothing Then retriever = New classXmlRetriever

        Await mergeXbrliAsync(xbrliUri, retriever)

        ' Merge the XBRL data type registry for the targetNamespaces returned in dtrItems
        Await mergeDtrAsync(dtrUri, retriever)

        Return True

    End Function

    Private Async Function mergeXbrliAsync(uri As Uri, Optional retriever As classXmlRetriever = Nothing) As Task
        ' Falls back to the xbrli address known to xbrlSpec.
        If uri Is Nothing Then uri = xbrlSpec.getUri(NameOf(xbrlSpec.xbrli))
        Dim requestXSD As classXmlRetriever.classXmlSchemaRequest = Await retriever.processSchemaRequest(uri, classXmlRetriever.enumSaveOptions.saveWorkOffline, True)
        mergeSchema(requestXSD.xmlSchema)

    End Function

    ''' <summary>
    ''' Public entry point that needs a retriever, since none is created here. A Nothing dtrUri
    ''' means the xbrlSpec default.
    ''' </summary>
    Public Async Function mergeDtrAsync(dtrUri As Uri, retriever As classXmlRetriever) As Task

        Dim dtr As New classXbrlDtr

        If dtrUri Is Nothing Then dtrUri = xbrlSpec.getUri(NameOf(xbrlSpec.dtr))

        Await dtr.load(dtrUri, retriever)

        For Each dtritem In dtr.items
            Dim xmlDataType As New classXbrlDataType(Me, dtritem)
            ' Add throws ArgumentException for a name already present, so each DTR qualified name
            ' must be unique and must not already be registered from the xbrli schema.
            dicDataTypes.Add(xmlDataType.xmlQualifiedName, xmlDataType)
        Next dtritem

    End Function

End Class
