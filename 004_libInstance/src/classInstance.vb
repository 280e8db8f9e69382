' Keeps one filing as an editable contractor file, which can be built from an XBRL filing read out
' of a zip archive or from the application's own XML format. A zip goes through tryGet,
' classXbrl.getAsync and getAsync, which creates an empty instance and lets loadAsync fill the
' name manager, entity, units, concepts, eras, facts, labels, statements and contracts in a fixed
' order. The xDocument property turns that state into the application format and back. A combined
' hash taken at load and at save is compared with the current hash to report unsaved changes.
' Lookups go from text or hrefs to prefixed names, then to concepts, then to facts, and the
' filing's own target namespace is renamed to the entity namespace along the way.
Imports System.ComponentModel
Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Schema
Imports libCommon.moduleConstants
Imports libCommon.moduleDebug
Imports libCommon.moduleGeneral
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleXML
Imports clXbrl.classXbrl
Imports clXbrl.classXbrlSchema
Imports clXbrl.classXbrlContext.classSegments
Imports clXbrl.classXbrlContext.classScenarios
Imports clXbrl.classXbrlLinkbase
Imports clXbrl.classXbrlUnit
Imports clXbrl.moduleXbrlGeneral
Imports libCommon
Imports clXbrl

Public Class classInstance
    Implements IDisposable

    ''' <summary>
    ''' One numeric value for a qualified name in one era, with a state telling whether it was
    ''' found.
    ''' </summary>
    Public Class classValue
        Public Enum enumState
            ok
            notFound
        End Enum

        Public Property qName As String
        Public Property era As classEras.classEra
        Public Property value As Double
        Public Property state As enumState

        Public Sub New(qName As String, era As classEras.classEra, value As Double, Optional state As enumState = enumState.ok)
            Me.qName = qName
            Me.era = era
            Me.value = value
            Me.state = state
        End Sub

        ''' <summary>
        ''' Writes the number as the element text, with qName, eraId and state as attributes in the
        ''' application namespace, so era must not be Nothing.
        ''' </summary>
        Public Function getStats() As XElement
            Return <value><%= value %>
                       <%= New XAttribute(applicationNamespace + "qName", qName) %>
                       <%= New XAttribute(applicationNamespace + "eraId", era.id) %>
                       <%= New XAttribute(applicationNamespace + "state", state.ToString) %>
                   </value>
        End Function
    End Class

    Public Enum enumState
        closed
        hold
        loaded
    End Enum

    ''' <summary>
    ''' Maps prefixes to namespaces and schema URIs; every name lookup below resolves its prefix
    ''' through it.
    ''' </summary>
    Public nameManager As classXbrlNameManager
    Public concepts As classConcepts
    Public dicTypes As Dictionary(Of String, classConceptType)
    ''' <summary>
    ''' Units keyed by unit id, rebuilt by mergeEntityUnits or by the xDocument setter; a duplicate
    ''' id makes Dictionary.Add throw.
    ''' </summary>
    Public dicUnits As Dictionary(Of String, classUnits.classUnit)
    ''' <summary>
    ''' Filled by xbrl.getScenarioAndSegmentDictionaries during loadAsync; the xDocument setter does
    ''' not rebuild these two dictionaries.
    ''' </summary>
    Public dicScenarios As Dictionary(Of Integer, classXbrlContext.classScenarios.classScenario)
    Public dicSegments As Dictionary(Of Integer, classXbrlContext.classSegments.classSegment)
    Public fileName As String
    ''' <summary>
    ''' Baseline for hasChanged, taken by initialize and reset by save.
    ''' </summary>
    Private fileHashCode As Integer

    Public Property uri As Uri
    Public Property schemaUri As Uri
    Public Property documentInformation As classDocumentInformation
    Public Property entity As classEntity
    Public Property eras As classEras
    Public Property facts As classFacts
    Public Property labels As classResources
    Public Property statements As classStatements
    Public Property contracts As classContracts

    Private _hasChanged As Boolean
    Public ReadOnly Property hasChanged As Boolean
        Get
            ' Changed when flagged, or when the content hash differs from the one taken at load or save.
            Return _hasChanged OrElse fileHashCode <> hashCode
        End Get
    End Property

    Private disposedValue As Boolean

    ''' <summary>
    ''' Each read builds a fresh document from the current state, so edits to the returned XDocument
    ''' do not flow back unless it is assigned again.
    ''' </summary>
    Public Property xDocument As XDocument
        Get
            Dim xDoc = getDefaultInstanceXDocument()

            With xDoc.Root
                ' The name manager's xmlns attributes go on the root first, so the namespace
                ' manager built below already knows those prefixes when units are written.
                .Add(nameManager.getXmlnsAttributes())
                .Add(nameManager.xElement)

                .Add(entity.xElement)
                .Add(statements.xElement)
                .Add(concepts.xElement)
                .Add(labels.xElement)
                .Add(eras.xElement)

                ' The units as xbrli:unit elements. Each measure is written under the prefix its
                ' namespace has on the root; one without is declared there under a guessed prefix.
                Dim xmlNamespaceManager = getXmlNamespaceManager(xDoc)
                Dim xeUnits As New XElement(applicationNamespace + "units")
                For Each unit In dicUnits.Values
                    ' A unit with no simple measure list is taken as a divide, and its numerator
                    ' and denominator measures are the ones checked.
                    For Each measure In If(unit.measures, New List(Of classXbrlMeasures.classMeasure) From {unit.divide.unitNumeratorMeasure, unit.divide.unitDenominatorMeasure})
                        Dim namespaceName = measure.xmlQualifiedName.Namespace
                        ' Only namespaces not yet known get a prefix, and the manager is updated
                        ' too, so later units using the same namespace reuse the prefix instead of
                        ' declaring it again.
                        If xmlNamespaceManager.LookupPrefix(namespaceName) Is Nothing Then
                            Dim prefix = classXbrlNameManager.guessPrefix(CType(namespaceName, XNamespace))
                            xmlNamespaceManager.AddNamespace(prefix, namespaceName)
                            .Add(New XAttribute(XNamespace.Xmlns + prefix, namespaceName))
                        End If
                    Next
                    Dim xeUnit As XElement = Nothing
                    ' Units whose element cannot be produced are left out of the output without
                    ' error.
                    If unit.tryGetXElement(xeUnit, xmlNamespaceManager) Then xeUnits.Add(xeUnit)
                Next
                .Add(xeUnits)

                .Add(facts.xElement)
                .Add(contracts.xElement)
            End With

            Return xDoc
        End Get

        Set(value As XDocument)
            ' The name manager is restored before everything else, since the other parts are built
            ' with Me and resolve names through it.
            nameManager = New classXbrlNameManager(value.Root.Element(applicationNamespace + "xbrlNamespaceManager"))
            ' The units come before the facts, which look their unitRef up in dicUnits.
            dicUnits = New Dictionary(Of String, classUnits.classUnit)
            ' The unit elements are read with a namespace manager built from the incoming
            ' document, so measure prefixes resolve against the root's xmlns declarations.
            For Each xeUnit In value.Root.Elements(applicationNamespace + "units").Elements(xbrlSpec.xbrli + "unit")
                Dim unit As New classUnits.classUnit(xeUnit, getXmlNamespaceManager(value))
                dicUnits.Add(unit.id, unit)
            Next
            ' Each section element may be missing, as in the default document, and then Nothing is
            ' passed to that part's constructor.
            entity = New classEntity(Me, value.Root.Element(applicationNamespace + "entity"))
            concepts = New classConcepts(Me, value.Root.Element(applicationNamespace + "concepts"))
            labels = New classResources(Me, value.Root.Element(applicationNamespace + "resources"))
            eras = New classEras(Me, value.Root.Element(applicationNamespace + "eras"))
            facts = New classFacts(Me, value.Root.Element(applicationNamespace + "facts"))
            statements = New classStatements(Me, value.Root.Element(applicationNamespace + "statements"))
            contracts = New classContracts(Me, value.Root.Element(applicationNamespace + "contracts"))
        End Set
    End Property

    ''' <summary>
    ''' XOR of the parts' hashes, with contracts hashed through their serialized XML text; units and
    ''' documentInformation are not part of it, so changes limited to them do not show in
    ''' hasChanged.
    ''' </summary>
    Public ReadOnly Property hashCode As Integer
        Get
            Return nameManager.GetHashCode Xor
                entity.GetHashCode Xor
                contracts.xElement.ToString.GetHashCode Xor
                statements.GetHashCode Xor
                concepts.GetHashCode Xor
                labels.GetHashCode Xor
                eras.GetHashCode Xor
                facts.GetHashCode
        End Get
    End Property

    ''' <summary>
    ''' An empty instance: the default document has no sections, so every part is built from
    ''' Nothing; the forever era is then ensured and the baseline hash taken.
    ''' </summary>
    Public Sub New()
        xDocument = getDefaultInstanceXDocument()
        eras.checkForForeverEra()
        initialize()
    End Sub

    ''' <summary>
    ''' Restores an instance from a saved contractor file; the baseline hash is taken after loading,
    ''' so it starts unchanged.
    ''' </summary>
    Public Sub New(xDocument As XDocument)
        Me.xDocument = xDocument
        initialize()
    End Sub

    Private Sub initialize()
        ' Must run after every part exists, since hashCode reads each of them.
        fileHashCode = hashCode
        AddHandler xbrlTaxonomy.stateChanged, AddressOf xbrlTaxonomy_stateChanged
    End Sub

    ''' <summary>
    ''' Breaks into the debugger, if one is attached, whenever the shared taxonomy reports a state
    ''' change; otherwise it does nothing.
    ''' </summary>
    Private Sub xbrlTaxonomy_stateChanged(sender As classXbrlTaxonomy, e As classXbrlSchema.enumState)
        If Debugger.IsAttached Then Stop
    End Sub

    ''' <summary>
    ''' Returns True with the new instance, or False after the user cancels the error box, leaving
    ''' instance as it was passed. Retry runs the same steps on the same document again.
    ''' </summary>
    Public Shared Function tryGet(ByRef instance As classInstance, xDoc As XDocument) As Boolean
        While True
            Try
                ' The root element's own namespace, whether declared by a prefix (app:contractorFile,
                ' as xDocument writes it) or by a default xmlns attribute.
                Dim namespaceName = xDoc.Root.Name.NamespaceName

                ' The root must be in the application namespace, which stops a foreign XML file
                ' from being read as a contractor file.
                If namespaceName <> applicationNamespace.NamespaceName Then
                    Throw New invalidDocumentNamespaceNameException(namespaceName)
                End If

                instance = New classInstance(xDoc)
                Return True

            Catch ex As Exception
                Select Case libCommon._messageBox.Show(ex.Message, "Instance creation error", MessageBoxButtons.RetryCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Case DialogResult.Retry
                        Continue While

                    Case Else
                        Exit While
                End Select

            End Try
        End While

        Return False
    End Function

    ''' <summary>
    ''' Opens the stream as a zip archive with ZipArchive's default read mode and hands it on to the
    ''' archive overload.
    ''' </summary>
    Public Shared Function tryGet(ByRef instance As classInstance, msZipArchive As IO.MemoryStream, zipArchiveUri As Uri) As Boolean
        Return tryGet(instance, New ZipArchive(msZipArchive), zipArchiveUri)
    End Function

    ''' <summary>
    ''' Blocks on both async steps through Result. Any failure, the filing's stored exception
    ''' included, goes to the same retry or cancel prompt as the XML overload.
    ''' </summary>
    Public Shared Function tryGet(ByRef instance As classInstance, zipArchive As ZipArchive, zipArchiveUri As Uri) As Boolean
        While True
            Try
                Dim xbrl = classXbrl.getAsync(zipArchive, zipArchiveUri).Result
                ' getAsync does not throw: a filing that fails to load carries its exception.
                If xbrl.exception IsNot Nothing Then Throw xbrl.exception
                instance = getAsync(xbrl).Result

                Return True

            Catch ex As Exception
                Select Case libCommon._messageBox.Show(ex.Message, "Instance creation error", MessageBoxButtons.RetryCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Case DialogResult.Retry
                        Continue While

                    Case Else
                        Exit While
                End Select

            End Try
        End While

        Return False
    End Function

    ''' <summary>
    ''' Root contractorFile carrying the running product version and declaring the app and xbrli
    ''' prefixes. Both constructors and the xDocument getter start from it.
    ''' </summary>
    Public Shared Function getDefaultInstanceXDocument() As XDocument
        Dim xDoc = getDefaultXDocument(applicationNamespace + "contractorFile")

        xmlSetAttributeString(xDoc.Root, "version", Application.ProductVersion, "")
        xmlSetAttributeString(xDoc.Root, XNamespace.Xmlns + "app", applicationNamespace.NamespaceName, "")
        xmlSetAttributeString(xDoc.Root, XNamespace.Xmlns + "xbrli", xbrlSpec.xbrli.NamespaceName, "")

        Return xDoc
    End Function

    ''' <summary>
    ''' Writes a freshly built document to fileName and then resets the baseline, so hasChanged
    ''' turns False unless the flag is set.
    ''' </summary>
    Public Sub save()
        xDocument.Save(fileName)
        fileHashCode = hashCode
    End Sub

    Private Sub xbrlTaxonomy_stateChanged(sender As Object, e As classXbrlSchema.enumState)
    End Sub

    ''' <summary>
    ''' Rebuilds dicUnits from the filing's units and registers their measures under the entity
    ''' namespace. Entries for that namespace are cleared first, so measures from a former load do
    ''' not remain.
    ''' </summary>
    Private Sub mergeEntityUnits(xbrl As classXbrl)
        measureRegistry.clear(ENTITY_NAMESPACE)
        dicUnits = New Dictionary(Of String, classUnits.classUnit)

        For Each xbrlUnit In xbrl.dicUnits.Values
            Dim unit = New classUnits.classUnit(xbrlUnit, xbrl.xmlNamespaceManager)
            dicUnits.Add(unit.id, unit)

            ' A unit may carry simple measures, a divide, or both; each part is merged if present.
            If unit.measures IsNot Nothing Then
                For Each measure In unit.measures
                    mergeEntityMeasure(measure, xbrl.xbrlSchema.targetNamespace)
                Next
            End If

            If unit.divide IsNot Nothing Then
                mergeEntityMeasure(unit.divide.unitNumeratorMeasure, xbrl.xbrlSchema.targetNamespace)
                mergeEntityMeasure(unit.divide.unitDenominatorMeasure, xbrl.xbrlSchema.targetNamespace)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves a measure from the filing's target namespace to the entity namespace, keeping its
    ''' local name, before registering it. For example, a measure named shares in the target
    ''' namespace is registered as shares in the entity namespace, while a standard ISO 4217 measure
    ''' keeps its namespace.
    ''' </summary>
    Private Sub mergeEntityMeasure(ByRef measure As classXbrlMeasures.classMeasure, targetNamespace As XNamespace)
        If measure.xmlQualifiedName.Namespace = targetNamespace.NamespaceName Then
            measure.xmlQualifiedName = New XmlQualifiedName(measure.xmlQualifiedName.Name, ENTITY_NAMESPACE.NamespaceName)
        End If

        measureRegistry.tryAddMeasure(measure, measure.xmlQualifiedName)
    End Sub

    ''' <summary>
    ''' A missing attribute or an id not in dicUnits both yield default, which is Nothing unless
    ''' given.
    ''' </summary>
    Public Function xmlGetAttributeUnit(a As XAttribute, Optional [default] As classUnits.classUnit = Nothing) As classUnits.classUnit
        Dim unit As classUnits.classUnit = Nothing

        If a Is Nothing OrElse
            Not dicUnits.TryGetValue(a.Value, unit) Then
            unit = [default]
        End If

        Return unit
    End Function

    ''' <summary>
    ''' The unit comes out Nothing when the ref is unknown; that case throws unless throwException
    ''' is False.
    ''' </summary>
    Public Function tryGetUnit(ByRef unit As classUnits.classUnit, unitref As String, Optional ByVal throwException As Boolean = True) As Boolean
        Dim success As Boolean = dicUnits.TryGetValue(unitref, unit)

        If Not success And throwException Then
            Throw New unitRefNotFoundException(unitref)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Sorted by id, so callers get a stable order whatever order the dictionary holds.
    ''' </summary>
    Public Function getUnits() As List(Of classUnits.classUnit)
        Return (From unit In dicUnits.Values Order By unit.id).ToList
    End Function

    Public Function validateConceptXbrlName(xbrlName As classXbrlName, Optional ByVal throwException As Boolean = True) As Boolean
    End Function

    ''' <summary>
    ''' Distinct qualified type names over all concepts, compared by XmlQualifiedName equality.
    ''' </summary>
    Public Function getUniqueConceptTypes() As List(Of XmlQualifiedName)
        Return (From concept In concepts.dicConcepts.Values
                Select concept.type Distinct).ToList
    End Function

    ''' <summary>
    ''' A missing concept throws a plain Exception carrying the text conceptNotFoundException,
    ''' unless throwException is False.
    ''' </summary>
    Public Function tryGetConcept(ByRef concept As classConcepts.classConcept, xbrlName As classXbrlName, Optional throwException As Boolean = True) As Boolean
        If concepts.tryGetConcept(concept, xbrlName) Then
            Return True
        Else
            If throwException Then
                Throw New Exception("conceptNotFoundException")
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Resolves the href to an instance-prefixed name against the filing's schema URI, then looks
    ''' that name up among the instance concepts.
    ''' </summary>
    Public Function tryGetConcept(ByRef concept As classConcepts.classConcept, href As String, xbrl As classXbrl, Optional throwException As Boolean = True) As Boolean
        Dim success As Boolean = False
        Dim xbrlName As classXbrlName = Nothing

        If tryGetXbrlName(xbrlName, href, xbrl, xbrl.xbrlSchema.uri, False, throwException) Then
            success = tryGetConcept(concept, xbrlName, throwException)

        ElseIf throwException Then
            Throw New xbrlNameCreationException("href", href)

        End If

        Return success
    End Function

    ''' <summary>
    ''' Tries the instance's own labels first and falls back to the shared taxonomy by href. On
    ''' failure label becomes a {missing:...} marker containing the href, which is empty when none
    ''' could be found, and False is returned.
    ''' </summary>
    Public Function tryGetLabel(ByRef label As String, xbrlName As classXbrlName, Optional order As Single = 1, Optional role As String = Nothing, Optional lang As String = Nothing, Optional strict As Boolean = True) As Boolean
        Dim href As String = Nothing
        Dim success As Boolean = labels.tryGetValue(label, xbrlName, order, role, lang)

        If Not success AndAlso
            xbrlName.tryGetHrefValue(href, Me) Then
            success = xbrlTaxonomy.tryGetLabel(label, href, Nothing, order, role, lang, strict)
        End If

        If success Then
            ' Text in brackets is removed from found labels unless the user setting
            ' showBracketedText is on; it is off by default.
            If Not user.settings.getBoolean("showBracketedText", False) Then
                label = removeTextBetweenBrackets(label)
            End If

        Else
            label = "{missing:" + href + "}"

        End If

        Return success
    End Function

    Public Function tryGetEra(ByRef era As classEras.classEra, eraId As String, Optional ByVal throwException As Boolean = True) As Boolean
        If eras.tryGetEra(era, eraId) Then
            Return True
        Else
            If throwException Then
                Throw New eraNotFoundException(eraId)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the fact matching the key fact's identifying fields, through the facts collection.
    ''' </summary>
    Public Function tryGetFact(ByRef fact As classFacts.classFact, key As classFacts.classFact, Optional throwException As Boolean = True) As Boolean
        Return facts.tryGetFact(fact, key, throwException)
    End Function

    Public Function tryGetFact(ByRef fact As classFacts.classFact, concept As classConcepts.classConcept, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional throwException As Boolean = True) As Boolean
        Return facts.tryGetFact(fact, concept, era, decimals, unit, bcScenarios, bcSegments, throwException)
    End Function

    ''' <summary>
    ''' Takes decimals and unit from the line item and era, scenarios and segments from the
    ''' worksheet era. It never throws, and value is left as it was when no fact matches.
    ''' </summary>
    Public Function tryGetFactValue(ByRef value As Object, lineItem As classLineItem, wsEra As classEras.classWsEra) As Boolean
        Dim wsFact As classFacts.classFact = Nothing

        If facts.tryGetFact(wsFact, lineItem.concept, wsEra.era, lineItem.decimals, lineItem.unit, wsEra.bcScenarios, wsEra.bcSegments, False) Then
            value = wsFact.value

            Return True

        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Returns the fact value as text, or Nothing when the concept or fact is missing and
    ''' throwException is False. Decimals default to positive infinity, that is exact values.
    ''' </summary>
    Public Function getFactValue(xbrlNameValue As String, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional strict As Boolean = True, Optional throwException As Boolean = True) As String
        Dim xbrlName As New classXbrlName(xbrlNameValue)
        Dim concept As classConcepts.classConcept = Nothing
        Dim fact As classFacts.classFact = Nothing
        getFactValue = Nothing

        If tryGetConcept(concept, xbrlName, throwException) AndAlso
            facts.tryGetFact(fact, concept, era, decimals, unit, bcScenarios, bcSegments, throwException) Then

            getFactValue = fact.value.ToString
        End If
    End Function

    ''' <summary>
    ''' Sets value only when a fact is found; otherwise it is left as passed and False is returned.
    ''' </summary>
    Public Function tryGetFactValue(ByRef value As String, concept As classConcepts.classConcept, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional throwException As Boolean = True) As Boolean
        Dim fact As classFacts.classFact = Nothing
        tryGetFactValue = False

        If facts.tryGetFact(fact, concept, era, decimals, unit, bcScenarios, bcSegments, throwException) Then
            value = fact.value.ToString
            tryGetFactValue = True
        End If
    End Function


    ''' <summary>
    ''' Builds the name straight from the text, with no prefix check, and then looks up the concept
    ''' and the fact.
    ''' </summary>
    Public Function tryGetFactValue(ByRef value As String, xbrlNameValue As String, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional throwException As Boolean = True) As Boolean
        Dim xbrlName As New classXbrlName(xbrlNameValue)
        Dim concept As classConcepts.classConcept = Nothing
        Dim fact As classFacts.classFact = Nothing

        If tryGetConcept(concept, xbrlName, throwException) AndAlso
            facts.tryGetFact(fact, concept, era, decimals, unit, bcScenarios, bcSegments, throwException) Then
            value = fact.value.ToString

            Return True

        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Returns False without touching fact when the concept is missing and throwException is False.
    ''' </summary>
    Public Function tryGetFact(ByRef fact As classFacts.classFact, qName As String, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional throwException As Boolean = True) As Boolean
        Dim xbrlName As New classXbrlName(qName)
        Dim concept As classConcepts.classConcept = Nothing

        If tryGetConcept(concept, xbrlName, throwException) Then
            Return facts.tryGetFact(fact, concept, era, decimals, unit, bcScenarios, bcSegments, throwException)
        End If

        Return False
    End Function

    ''' <summary>
    ''' The name is always set, even when the prefix check fails, so callers must use the result to
    ''' decide whether to trust it.
    ''' </summary>
    Public Function tryGetXbrlName(ByRef xbrlName As classXbrlName, value As String, Optional validate As Boolean = True, Optional throwException As Boolean = True) As Boolean
        xbrlName = New classXbrlName(value)
        Dim success As Boolean

        If validate Then
            success = nameManager.validatePrefix(xbrlName.prefix, throwException)
        Else
            success = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' The XName's namespace is mapped to a prefix known to the name manager; strict is passed on
    ''' to that lookup.
    ''' </summary>
    Public Function tryGetXbrlName(ByRef xbrlName As classXbrlName, xname As XName, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        Dim prefix As String = Nothing

        If nameManager.tryGetPrefixByXNamespace(prefix, xname.Namespace, strict, throwException) Then
            xbrlName = New classXbrlName(prefix, xname.LocalName)
            Return True

        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Finds the concept in the filing's schema and maps its URI to a prefix the instance knows. A
    ''' concept at the schema's own URI, such as schemaUri#Revenue, is moved to ENTITY_URI#Revenue
    ''' and so gets the entity prefix that loadAsync registers.
    ''' </summary>
    Public Function tryGetXbrlName(ByRef xbrlName As classXbrlName, href As String, xbrl As classXbrl, Optional parentUri As Uri = Nothing, Optional strict As Boolean = False, Optional throwException As Boolean = True) As Boolean
        Dim concept As classXbrlSchema.classXbrlConcept = Nothing
        Dim prefix As String = Nothing
        Dim success As Boolean = False

        If xbrl.tryGetConcept(concept, href, xbrl.xbrlSchema.uri, strict, throwException) Then
            Dim conceptUri = concept.getUri(xbrl.xbrlSchema.uri)

            'Revert to entity-prefix if the namespace equals the instance pre-defined namespace so that these elements can be saved correctly in a schema
            If Equals(xbrl.xbrlSchema.uri, conceptUri) Then
                conceptUri = New Uri(ENTITY_URI.AbsoluteUri + conceptUri.Fragment)
            End If

            ' The prefix lookup here is always strict, whatever strict was passed for the concept
            ' search.
            If nameManager.tryGetPrefixByUri(prefix, conceptUri, True, throwException) Then
                xbrlName = New classXbrlName(prefix, concept.name)
                success = True
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' The locator label is turned into its href within the link, and then resolved like any other
    ''' href.
    ''' </summary>
    Public Function tryGetXbrlName(ByRef xbrlName As classXbrlName, xbrl As classXbrl, link As classXbrlLink, label As String, Optional throwException As Boolean = True) As Boolean
        Dim href As String = Nothing

        If link.locs.tryGetHref(href, label) Then
            Return tryGetXbrlName(xbrlName, href, xbrl, xbrl.xbrlSchema.uri, False, throwException)
        End If

        Return False
    End Function

    ''' <summary>
    ''' A shortcut for the href overload, using the filing's own schema URI as the parent.
    ''' </summary>
    Public Function tryGetXbrlName(ByRef xbrlName As classXbrlName, xbrl As classXbrl, href As String, Optional throwException As Boolean = True) As Boolean
        Return tryGetXbrlName(xbrlName, href, xbrl, xbrl.xbrlSchema.uri, False, throwException)
    End Function

    Public Function tryGetXbrlName(ByRef xbrlName As classXbrlName, xbrl As classXbrl, element As classXbrl.classXbrlElement, Optional strict As Boolean = True, Optional throwException As Boolean = True) As Boolean
        Dim namespaceName As XNamespace = Nothing
        Dim localName As String = Nothing

        ' Inline (ixbrl) and plain xbrl filings keep element names in different members. Any other type
        ' has no name source and fails.
        If xbrl.type = enumType.ixbrl Then
            namespaceName = element.name.namespaceName
            localName = element.name.localName

        ElseIf xbrl.type = enumType.xbrl Then
            namespaceName = element.xName.NamespaceName
            localName = element.xName.LocalName

        Else
            If throwException Then
                Throw New xbrlNameCreationException(xbrl.type.ToString, "unknown")
            End If

            Return False
        End If

        ' XNamespace objects are atomized, so Is holds for equal namespaces; the filing's target
        ' namespace becomes the entity namespace, matching how measures and hrefs are renamed.
        If namespaceName Is xbrl.xbrlSchema.targetNamespace Then
            namespaceName = ENTITY_NAMESPACE
        End If

        ' Namespace plus local name gives an XName, which is resolved to a prefix by the XName
        ' overload.
        Return tryGetXbrlName(xbrlName, namespaceName + localName, strict, throwException)
    End Function

    ''' <summary>
    ''' True when the name matches an instance concept; a missing one throws unless throwException
    ''' is False.
    ''' </summary>
    Public Function verify(xbrlName As classXbrlName, Optional throwException As Boolean = True) As Boolean
        Dim concept As classConcepts.classConcept = Nothing

        Return tryGetConcept(concept, xbrlName, throwException)
    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Dispose managed state (managed objects) code here.
                statements.Dispose()

            End If
        End If

        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Collects every unit's detailed statistics under one units element.
    ''' </summary>
    Public Function getUnitsStats() As XElement
        getUnitsStats = <units/>

        For Each unit In dicUnits.Values
            getUnitsStats.Add(unit.getStats(True))
        Next
    End Function

    ''' <summary>
    ''' Only the statements section follows detailed; the other sections are always added in their
    ''' short form.
    ''' </summary>
    Public Function getStats(Optional detailed As Boolean = True) As XElement
        Dim stats As XElement = <instance/>

        xmlSetAttributeUri(stats, "uri", uri)
        xmlSetAttributeInteger(stats, "conceptCount", concepts.dicConcepts.Count, 0)
        xmlSetAttributeInteger(stats, "unitsCount", dicUnits.Count, 0)

        stats.Add(entity.getStats(False))
        stats.Add(eras.getStats(False))
        stats.Add(facts.getStats(False))
        stats.Add(labels.getStats())
        stats.Add(facts.footnotes.getStats(False))
        stats.Add(statements.getStats(detailed))

        Return stats
    End Function

    ''' <summary>
    ''' The new instance takes its baseline hash in the constructor, while still empty, so after
    ''' loading hasChanged compares against that empty state until the first save.
    ''' </summary>
    Public Shared Async Function getAsync(xbrl As classXbrl) As Task(Of classInstance)
        Try
            Dim instance = New classInstance()
            instance.uri = xbrl.uri

            Await instance.loadAsync(xbrl)

            Return instance

        Catch ex As Exception
            ' Passed on, so tryGet shows the load's error with its retry prompt instead of
            ' taking Nothing for an instance.
            Throw

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' It has no Await, so it runs fully before returning its finished task. The order matters: the
    ''' name manager and entity prefix come first, and units, concepts, eras and the scenario and
    ''' segment dictionaries are all built before the facts are.
    ''' </summary>
    Public Async Function loadAsync(xbrl As classXbrl) As Task(Of Boolean)
        Dim targetNamespace As XNamespace = xbrl.xbrlSchema.targetNamespace

        schemaUri = xbrl.schemaUri
        nameManager = New classXbrlNameManager(xbrl.xbrlSchema.xmlSchema)
        ' Registers the entity prefix that the namespace and URI renaming in the lookups above
        ' resolves to.
        nameManager.add(ENTITY_PREFIX, ENTITY_NAMESPACE, ENTITY_URI)
        entity = New classEntity(Me, targetNamespace)
        mergeEntityUnits(xbrl)
        concepts = New classConcepts(Me, xbrl)
        eras = New classEras(Me, xbrl)
        xbrl.getScenarioAndSegmentDictionaries(dicScenarios, dicSegments)
        facts = New classFacts(Me, xbrl, targetNamespace, False)
        ' DEI values are read only after the facts exist, so that they can be taken from them.
        entity.loadDeiValues(True)
        documentInformation = New classDocumentInformation()
        labels = New classResources(Me, xbrl)
        statements = New classStatements(Me, xbrl)
        ' Contracts start from Nothing here, since a filing carries no contracts section of its
        ' own.
        contracts = New classContracts(Me, Nothing)

        Return True
    End Function
End Class
