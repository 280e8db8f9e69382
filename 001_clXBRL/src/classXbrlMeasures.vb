' Builds an in-memory registry of XBRL unit measures keyed by qualified name, used to resolve
' measure names, item types and number-formatting cultures. load empties the registry and fills it
' in a fixed order: units from the unit registry document, then the simple and complex types of
' the xbrli schema, then currencies from the ISO 4217 document, which also attach culture ids. The
' dictionary and the namespace manager are shared by all merge steps, and the xbrli and currency
' steps add prefixes to the manager that the unit-registry step creates, so that step must run
' first. After loading, callers look measures up, add bare ones on demand, or drop a whole
' namespace with clear.
Imports System.Globalization
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Schema

Imports libCommon
Imports clXBRL.moduleXbrlGeneral
Public Class classXbrlMeasures
    Inherits Object

    ''' <summary>
    ''' Holds one measure's metadata. It is built from a unit-registry element, from an xbrli schema
    ''' type, or from a bare qualified name, and it keeps a reference to the owning registry.
    ''' </summary>
    Class classMeasure
        Private measureRegistry As classXbrlMeasures
        Private xNamespace As XNamespace
        Private _xName As XName
        ''' <summary>
        ''' Backing field for cultureInfo. While it is Nothing, the property falls back to the
        ''' current culture.
        ''' </summary>
        Private _cultureInfo As CultureInfo
        Public cultureId As String
        Public Property id As String
        Public Property unitId As String
        Public Property unitName As String
        Public Property status As String
        Public Property versionDate As Date
        Public Property itemType As String
        Public Property nsItemType As XNamespace
        Public Property itemTypeDate As Date
        Public Property symbol As String
        Public Property definition As String
        Public Property baseStandard As String
        Public Property conversionPresentation As XElement
        Public Property conversionContent As XElement
        Public Property numeratorItemType As String
        Public Property nsNumeratorItemType As XNamespace
        Public Property denominatorItemType As String
        Public Property nsDenominatorItemType As XNamespace

        Public Property xmlQualifiedName As XmlQualifiedName
        ''' <summary>
        ''' The getter never reads cultureId, so setting cultureId alone does not change the culture
        ''' returned here.
        ''' </summary>
        Public Property cultureInfo As CultureInfo
            Get

                If _cultureInfo Is Nothing Then
                    Return CultureInfo.CurrentCulture
                Else
                    Return _cultureInfo
                End If
            End Get
            Set(value As CultureInfo)
                _cultureInfo = value
            End Set
        End Property

        ''' <summary>
        ''' True only for an exact match on "monetaryItemType", which mergeIso4217 assigns to each
        ''' currency measure it creates.
        ''' </summary>
        ReadOnly Property isCurrency As Boolean
            Get
                Return itemType = "monetaryItemType"
            End Get
        End Property
        ''' <summary>
        ''' The getter writes id as an unqualified attribute and every other field as an attribute
        ''' in xNamespace, and appends the two conversion elements as children. symbol, status and
        ''' cultureId are not written. The setter reads the same fields from child element values,
        ''' reads id from the attribute, and rebuilds xmlQualifiedName, so xNamespace must already
        ''' be assigned.
        ''' </summary>
        Property xElement As XElement
            Get
                Dim xeResult As New XElement("measure")
                xeResult.xmlSetAttributeString("id", id)
                xeResult.xmlSetAttributeString(xNamespace + "unitId", unitId)
                xeResult.xmlSetAttributeDate(xNamespace + "versionDate", versionDate)
                xeResult.xmlSetAttributeString(xNamespace + "itemType", itemType)
                xeResult.xmlSetAttributeXNamespace(xNamespace + "nsItemType", nsItemType)
                xeResult.xmlSetAttributeDate(xNamespace + "itemTypeDate", itemTypeDate)
                xeResult.xmlSetAttributeString(xNamespace + "definition", definition)
                xeResult.xmlSetAttributeString(xNamespace + "baseStandard", baseStandard)
                xeResult.Add(conversionPresentation)
                xeResult.Add(conversionContent)
                xeResult.xmlSetAttributeString(xNamespace + "numeratorItemType", numeratorItemType)
                xeResult.xmlSetAttributeXNamespace(xNamespace + "nsNumeratorItemType", nsNumeratorItemType)
                xeResult.xmlSetAttributeString(xNamespace + "denominatorItemType", denominatorItemType)
                xeResult.xmlSetAttributeXNamespace(xNamespace + "nsDenominatorItemType", nsDenominatorItemType)
                xeResult.xmlSetAttributeString(xNamespace + "unitName", unitName)


                Return xeResult

            End Get
            Set(value As XElement)
                id = value.Attribute("id").xmlGetAttributeString("")
                unitId = value.xmlGetElementValueString(xNamespace + "unitId", Nothing)
                unitName = value.xmlGetElementValueString(xNamespace + "unitName", Nothing)
                versionDate = value.xmlGetElementDateValue(xNamespace + "versionDate", Nothing)
                itemType = value.xmlGetElementValueString(xNamespace + "itemType", Nothing)
                ' The string result converts implicitly to XNamespace. The same conversion applies
                ' to the other ns properties.
                nsItemType = value.xmlGetElementValueString(xNamespace + "nsItemType", Nothing)
                itemTypeDate = value.xmlGetElementDateValue(xNamespace + "itemTypeDate", Nothing)
                definition = value.xmlGetElementValueString(xNamespace + "definition", Nothing)
                baseStandard = value.xmlGetElementValueString(xNamespace + "baseStandard", Nothing)


                conversionPresentation = value.Element(xNamespace + "conversionPresentation")

                conversionContent = value.Element(xNamespace + "conversionContent")
                numeratorItemType = value.xmlGetElementValueString(xNamespace + "numeratorItemType", Nothing)
                nsNumeratorItemType = value.xmlGetElementValueString(xNamespace + "nsNumeratorItemType", Nothing)
                denominatorItemType = value.xmlGetElementValueString(xNamespace + "denominatorItemType", Nothing)
                nsDenominatorItemType = value.xmlGetElementValueString(xNamespace + "nsDenominatorItemType", Nothing)
                ' The key comes from unitId, not id. A unit whose unitId is "m" becomes the name m
                ' in the namespace of the registry document's root.
                xmlQualifiedName = New XmlQualifiedName(unitId, xNamespace.NamespaceName)
            End Set
        End Property

        ''' <summary>
        ''' Used for on-demand and currency measures: only the name and namespace are set, and every
        ''' other property stays at its default.
        ''' </summary>
        Sub New(measureRegistry As classXbrlMeasures, xmlQualifiedName As XmlQualifiedName)
            Me.measureRegistry = measureRegistry
            Me.xmlQualifiedName = xmlQualifiedName
            xNamespace = xmlQualifiedName.Namespace
        End Sub

        ''' <summary>
        ''' xNamespace is assigned before xElement because the setter qualifies each child name with
        ''' it.
        ''' </summary>
        Sub New(measureRegistry As classXbrlMeasures, xNamespace As XNamespace, xe As XElement)
            Me.measureRegistry = measureRegistry
            Me.xNamespace = xNamespace
            Me.xElement = xe
        End Sub
        ''' <summary>
        ''' Schema-type measures take their key from the type's qualified name and their definition
        ''' from its annotation. itemType stays Nothing.
        ''' </summary>
        Sub New(measureRegistry As classXbrlMeasures, xmlSchemaSimpleType As XmlSchemaSimpleType)
            Me.measureRegistry = measureRegistry
            xmlQualifiedName = xmlSchemaSimpleType.QualifiedName
            xNamespace = xmlQualifiedName.Namespace
            definition = getDocumentation(xmlSchemaSimpleType.Annotation)
        End Sub

        Sub New(measureRegistry As classXbrlMeasures, xmlSchemaComplexType As XmlSchemaComplexType)
            Me.measureRegistry = measureRegistry
            xmlQualifiedName = xmlSchemaComplexType.QualifiedName
            xNamespace = xmlQualifiedName.Namespace
            definition = getDocumentation(xmlSchemaComplexType.Annotation)
        End Sub
        ''' <summary>
        ''' Concatenates the trimmed text of every markup node in every documentation item, joined
        ''' with line feeds through stringAdd. Without an annotation the result is an empty string.
        ''' </summary>
        Function getDocumentation(annotation As XmlSchemaAnnotation) As String
            Dim result As String = ""

            If annotation IsNot Nothing Then
                Dim xmlSchemaDocumentation As XmlSchemaDocumentation
                For Each xmlSchemaDocumentation In annotation.Items.OfType(Of XmlSchemaDocumentation)()
                    Dim xmlNode As XmlNode
                    For Each xmlNode In xmlSchemaDocumentation.Markup
                        result = result.stringAdd(xmlNode.Value.Trim, vbLf)
                    Next
                Next
            End If
            Return result
        End Function
        ''' <summary>
        ''' Asks tryGetXmlQualifiedNameValue for the textual form of the qualified name under the
        ''' given namespace manager, then wraps it in an xbrli measure element. On failure xe is
        ''' left unchanged and False is returned, unless the helper throws.
        ''' </summary>
        Function tryGetXElement(ByRef xe As XElement, xmlNamespaceManager As XmlNamespaceManager, Optional throwException As Boolean = True) As Boolean
            Dim measureValue As String = Nothing
            If tryGetXmlQualifiedNameValue(measureValue, xmlQualifiedName, xmlNamespaceManager, throwException) Then
                xe = New XElement(xbrlSpec.xbrli + "measure", measureValue)
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Returns True whenever get yields a measure, which happens for any non-Nothing name.
        ''' </summary>
        Shared Function tryGet(ByRef measure As classMeasure, xmlQualifiedName As XmlQualifiedName, measureRegistry As classXbrlMeasures, Optional entityNamespace As XNamespace = Nothing) As Boolean
            measure = [get](xmlQualifiedName, measureRegistry, entityNamespace)
            Return measure IsNot Nothing
        End Function
        ''' <summary>
        ''' When the name lies in the entity namespace, the measure comes from addMeasure. Otherwise
        ''' it is looked up with addIfMissing set to True. Either way an unregistered name is added,
        ''' so the result is Nothing only when xmlQualifiedName is Nothing.
        ''' </summary>
        Shared Function [get](ByRef xmlQualifiedName As XmlQualifiedName, measureRegistry As classXbrlMeasures, Optional entityNamespace As XNamespace = Nothing) As classMeasure
            Dim measure As classMeasure = Nothing
            If xmlQualifiedName IsNot Nothing Then
                If (entityNamespace IsNot Nothing) AndAlso entityNamespace.NamespaceName.Equals(xmlQualifiedName.Namespace) Then
                    measure = measureRegistry.addMeasure(xmlQualifiedName)
                Else
                    measureRegistry.tryGetMeasure(measure, xmlQualifiedName, True)
                End If
            End If
            Return measure
        End Function
        ''' <summary>
        ''' Returns the default type name and carries no measure data.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyBase.ToString()
        End Function
    End Class


    ''' <summary>
    ''' Parses one element: its local name and namespace form the key, and the type and numeric
    ''' attributes fill the other fields. numeric falls back to the undefined state.
    ''' </summary>
    Private Class classXbrliSimple
        Public xmlQualifiedName As XmlQualifiedName
        Public type As String
        Public isNumeric As New superState(superState.enumSuperState.undefined)
        Public WriteOnly Property xElement As XElement
            Set(value As XElement)
                xmlQualifiedName = New XmlQualifiedName(value.Name.LocalName, value.Name.NamespaceName)
                type = value.Attribute("type").xmlGetAttributeString("")
                isNumeric = value.Attribute("numeric").xmlGetAttributeSuperState(superState.enumSuperState.undefined)
            End Set
        End Property

    End Class
    ''' <summary>
    ''' One instance is reused for every currency element in mergeIso4217. Each xElement assignment
    ''' overwrites all four fields, including empty defaults for missing attributes.
    ''' </summary>
    Private Class classIso4217Simple
        Public xmlQualifiedName As XmlQualifiedName
        Public definition As String
        Public symbol As String
        Public cultureId As String
        Public WriteOnly Property xElement As XElement
            Set(value As XElement)
                xmlQualifiedName = New XmlQualifiedName(value.Name.LocalName, value.Name.NamespaceName)
                definition = value.Attribute("definition").xmlGetAttributeString("")
                symbol = value.Attribute("symbol").xmlGetAttributeString("")
                cultureId = value.Attribute("cultureId").xmlGetAttributeString("")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The keys compare by name plus namespace through XmlQualifiedName equality. The dictionary is
    ''' Nothing until load runs.
    ''' </summary>
    Private dicMeasures As Dictionary(Of XmlQualifiedName, classMeasure)
    ''' <summary>
    ''' Set by mergeUtrAsync and extended with the xbrli and iso4217 prefixes by the later merge
    ''' steps.
    ''' </summary>
    Private namespaceManager As XmlNamespaceManager

    ''' <summary>
    ''' Delegates to getObjectPropertyTabbedList to produce one tabbed line per registered measure.
    ''' </summary>
    Function getMeasures() As List(Of String)
        Return dicMeasures.Values.getObjectPropertyTabbedList(GetType(classMeasure))


    End Function
    ''' <summary>
    ''' Lookup only. Unlike the three-argument overload, it never adds a measure.
    ''' </summary>
    Public Function tryGetMeasure(ByRef measure As classMeasure, xmlQualifiedName As XmlQualifiedName) As Boolean
        measure = getMeasure(xmlQualifiedName)
        Return measure IsNot Nothing
    End Function
    Public Function getMeasure(xmlQualifiedName As XmlQualifiedName) As classMeasure
        Dim measure As classMeasure = Nothing
        Me.dicMeasures.TryGetValue(xmlQualifiedName, measure)
        Return measure
    End Function
    ''' <summary>
    ''' With addIfMissing, a missing name is created as a bare measure, and the call returns True
    ''' unless that add fails.
    ''' </summary>
    Public Function tryGetMeasure(ByRef measure As classMeasure, xmlQualifiedName As XmlQualifiedName, addIfMissing As Boolean) As Boolean
        If dicMeasures.TryGetValue(xmlQualifiedName, measure) Then
            Return True
        ElseIf addIfMissing Then
            Return tryAddMeasure(measure, xmlQualifiedName)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A duplicate name raises unitMeasureDuplicateQualifiedNameException by default. Passing
    ''' throwException as False turns that into a False result.
    ''' </summary>
    Public Function tryAddMeasure(ByRef measure As classMeasure, xmlQualifiedName As XmlQualifiedName, Optional throwException As Boolean = True) As Boolean
        If dicMeasures.ContainsKey(xmlQualifiedName) Then
            If throwException Then
                Throw New unitMeasureDuplicateQualifiedNameException(xmlQualifiedName)
            Else
                Return False
            End If
        Else
            measure = New classMeasure(Me, xmlQualifiedName)
            dicMeasures.Add(measure.xmlQualifiedName, measure)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Only mergeIso4217 sets cultureId in this code, so most non-currency measures return Nothing.
    ''' </summary>
    Function getCultureIdFromxmlQualifiedName(xmlQualifiedName As XmlQualifiedName) As String

        Dim measure As classMeasure = Nothing
        If Me.tryGetMeasure(measure, xmlQualifiedName) Then
            Return measure.cultureId
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A known measure without a culture id returns its own cultureInfo, which is the current
    ''' culture unless one was set. Otherwise a culture is built from the culture id and both
    ''' negative patterns are set to 0, so a negative amount such as -5 is shown in parentheses as
    ''' (5). Unknown names, and ids that yield no culture, fall back to the current culture.
    ''' </summary>
    Function getCultureInfoFromxmlQualifiedName(xmlQualifiedName As XmlQualifiedName) As CultureInfo

        Dim measure As classMeasure = Nothing
        If Me.tryGetMeasure(measure, xmlQualifiedName) AndAlso String.IsNullOrEmpty(measure.cultureId) Then
            Return measure.cultureInfo
        Else
            Dim culture As CultureInfo = Nothing
            If tryGetCultureInfoFromIso4217Name(xmlQualifiedName, culture) Then
                culture.NumberFormat.CurrencyNegativePattern = 0
                culture.NumberFormat.NumberNegativePattern = 0
            Else
                culture = CultureInfo.CurrentCulture
            End If
            Return culture
        End If
    End Function

    ''' <summary>
    ''' A new CultureInfo is constructed on each call, so the caller may change its number format
    ''' freely. An id that .NET does not recognise raises CultureNotFoundException.
    ''' </summary>
    Public Function tryGetCultureInfoFromIso4217Name(xmlQualifiedName As XmlQualifiedName, ByRef ci As CultureInfo) As Boolean
        Dim isoCultureId As String = getCultureIdFromxmlQualifiedName(xmlQualifiedName)
        If isoCultureId IsNot Nothing Then
            ci = New CultureInfo(isoCultureId)

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Names not yet registered become monetary measures whose id and unitId are the element's
    ''' local name. Names that already exist keep their data, and both cases receive the currency's
    ''' culture id.
    ''' </summary>
    Private Sub mergeIso4217()
        namespaceManager.AddNamespace("iso4217", xbrlSpec.getXNamespace("iso4217").NamespaceName)
        Dim currency As New classIso4217Simple

        Dim xDocument As XDocument = getMeasuresCurrencyXDocument()
        For Each xeMeasure As XElement In xDocument.Root.Elements()
            currency.xElement = xeMeasure
            Dim measure As classMeasure = Nothing
            If Not dicMeasures.TryGetValue(currency.xmlQualifiedName, measure) Then
                measure = New classMeasure(Me, currency.xmlQualifiedName)
                measure.id = currency.xmlQualifiedName.Name
                measure.unitId = currency.xmlQualifiedName.Name
                measure.definition = currency.definition
                measure.symbol = currency.symbol
                measure.itemType = "monetaryItemType"
                dicMeasures.Add(measure.xmlQualifiedName, measure)


            End If
            measure.cultureId = currency.cultureId

        Next
    End Sub
    ''' <summary>
    ''' Reports a duplicate as False and never throws. addMeasure never returns Nothing here, so a
    ''' new name always gives True.
    ''' </summary>
    Public Function tryAddMeasure(ByRef measure As classMeasure, xmlQualifiedName As XmlQualifiedName) As Boolean
        If dicMeasures.ContainsKey(xmlQualifiedName) Then
            Return False
        Else
            measure = addMeasure(xmlQualifiedName)
            Return measure IsNot Nothing
        End If
    End Function
    ''' <summary>
    ''' Get-or-create: an existing measure is returned unchanged, so repeated calls with one name
    ''' share a single instance.
    ''' </summary>
    Public Function addMeasure(xmlQualifiedName As XmlQualifiedName) As classMeasure
        Dim measure As classMeasure = Nothing
        If Not dicMeasures.TryGetValue(xmlQualifiedName, measure) Then
            measure = New classMeasure(Me, xmlQualifiedName)
            dicMeasures.Add(measure.xmlQualifiedName, measure)
        End If
        Return measure
    End Function

    ''' <summary>
    ''' The matching keys are copied to a list first, because removing entries while enumerating the
    ''' dictionary's Keys would fail.
    ''' </summary>
    Public Sub clear(xNamespace As XNamespace)

        Dim keys As List(Of XmlQualifiedName) = dicMeasures.Keys.Where(Function(key As XmlQualifiedName) key.Namespace = xNamespace).ToList
        For Each key As XmlQualifiedName In keys
            dicMeasures.Remove(key)
        Next
    End Sub
    ''' <summary>
    ''' Measures without an item type, such as those from schema types, add Nothing to the list.
    ''' </summary>
    Function getUniqueTypes() As List(Of String)
        Return Me.dicMeasures.Values.Select(Function(measure As classMeasure) measure.itemType).Distinct.ToList

    End Function
    ''' <summary>
    ''' Replaces the whole registry on each call and returns True once all merges finish. Exceptions
    ''' from retrieval or from duplicate keys propagate to the caller.
    ''' </summary>
    Async Function load(Optional retriever As classXmlRetriever = Nothing) As Task(Of Boolean)
        If retriever Is Nothing Then retriever = New classXmlRetriever


        namespaceManager = Nothing
        dicMeasures = New Dictionary(Of XmlQualifiedName, classMeasure)
        ' The merge steps must run in this order: the later steps call AddNamespace on the manager
        ' this step creates, and currency data must come last to attach culture ids to existing
        ' entries.
        Await mergeUtrAsync(retriever)
        Await mergeXbrliAsync(retriever)
        mergeIso4217()
        Return True


    End Function

    ''' <summary>
    ''' Every unit element under units in the registry document becomes a measure keyed by its
    ''' unitId in the root's namespace. The namespace manager comes from the retrieval request.
    ''' </summary>
    Private Async Function mergeUtrAsync(retriever As classXmlRetriever) As Task

        namespaceManager = Nothing
        Dim requestUtr As classXmlRetriever.classXDocumentRequest = Await retriever.processXDocumentRequest(xbrlSpec.getUri("utr"), True, True)
        namespaceManager = requestUtr.xmlNamespaceManager
        namespaceManager.AddNamespace("utr", xbrlSpec.getXNamespace("utr").NamespaceName)
        Dim xNamespace As XNamespace = requestUtr.xDocument.Root.Name.Namespace
        For Each xeUnit As XElement In requestUtr.xDocument.Root.Element(xNamespace + "units").Elements(xNamespace + "unit")
            Dim measure As New classMeasure(Me, xNamespace, xeUnit)
            ' Dictionary.Add throws on a repeated unitId within the same namespace.
            dicMeasures.Add(measure.xmlQualifiedName, measure)

            If debugOn(enumDebugFlags.xbrlMeasures) Then Console.WriteLine("id:{0} unitId:{1} xmlQualifiedName:{2}", measure.id, measure.unitId, measure.xmlQualifiedName.ToString)

        Next
    End Function


    ''' <summary>
    ''' Each top-level schema item whose runtime type is exactly XmlSchemaSimpleType or
    ''' XmlSchemaComplexType becomes a measure named after that type. Subclasses and other item
    ''' kinds are skipped by the exact type comparison.
    ''' </summary>
    Private Async Function mergeXbrliAsync(retriever As classXmlRetriever) As Task


        Dim request As classXmlRetriever.classXmlSchemaRequest = Await retriever.processSchemaRequest(xbrlSpec.getUri("xbrli"), classXmlRetriever.enumSaveOptions.all, True)
        namespaceManager.AddNamespace("xbrli", xbrlSpec.xbrli.NamespaceName)

        Dim xNamespace As XNamespace = request.xmlSchema.TargetNamespace
        Dim ttpSimple As Type = GetType(XmlSchemaSimpleType)
        Dim ttpComplex As Type = GetType(XmlSchemaComplexType)


        Dim enumerator As XmlSchemaObjectEnumerator = request.xmlSchema.Items.GetEnumerator()
        While enumerator.MoveNext()
            Dim xmlSchemaObject As XmlSchemaObject = enumerator.Current
            If debugOn(enumDebugFlags.xbrlMeasures) Then Console.WriteLine("type:{0}", xmlSchemaObject.GetType.ToString)
            If (xmlSchemaObject.GetType = ttpSimple) Then
                Dim measure As New classMeasure(Me, DirectCast(xmlSchemaObject, XmlSchemaSimpleType))
                ' Add throws if a schema type's qualified name was already registered by the unit
                ' registry.
                dicMeasures.Add(measure.xmlQualifiedName, measure)
            ElseIf (xmlSchemaObject.GetType = ttpComplex) Then
                Dim measure As New classMeasure(Me, DirectCast(xmlSchemaObject, XmlSchemaComplexType))
                dicMeasures.Add(measure.xmlQualifiedName, measure)

            End If
        End While

    End Function
End Class
