' Holds an instance's facts in two indexes kept in step: dicFacts, keyed by a fact's dimensions
' (concept, start and end date, scenario and segment bit checks, unit), so that a classFact serves
' as its own lookup key, and dicFactById, keyed by id, which backs count, getFacts and the XML
' form. Facts arrive three ways: from saved XML through xElement; from a parsed XBRL document in
' the second constructor, which also scales values, settles duplicates and links footnotes; and
' from worksheet cells through addOrUpdate(classWsFact), which raises changed. Lookups build a
' throwaway key fact from concept, era, dimensions and unit, and most of them drop the start date
' for instant concepts so the key matches stored facts. Footnotes live in classFootnotes, keyed by
' footnote id and by fact, with the fact side using the same dimensional equality.
Imports libCommon
Imports libXbrl
Imports System.Xml.Linq
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports clXBRL
Imports System.Collections.Concurrent
Imports libEdgarCrawler


Public Class classFacts

    ''' <summary>
    ''' Owning instance. Concept, unit, era and id lookups all go through it, so it must be set
    ''' before xElement or any fact is loaded.
    ''' </summary>
    Public instance As classInstance
    ''' <summary>
    ''' Id index. The paths that store a new fact in dicFacts also index it here, and updateId moves
    ''' the entry when a stored fact's id changes.
    ''' </summary>
    Public dicFactById As New ConcurrentDictionary(Of String, classFact)
    ''' <summary>
    ''' Dimensional index. The comparer ignores id, value, decimals, isNil and isForced, so those
    ''' may change on a stored fact, but concept, dates, bit checks and unit must not change while
    ''' the fact is stored, or its entry can no longer be found.
    ''' </summary>
    Private dicFacts As New ConcurrentDictionary(Of classFact, classFact)(New classDimensionsEqualityComparer)
    ''' <summary>
    ''' Created only by the XBRL constructor; the XML constructor leaves it Nothing.
    ''' </summary>
    Public footnotes As classFootnotes

    Public Property xElement As XElement
        Get
            ' Builds a fresh element on each read from the facts in the id index, each written
            ' through classFact.xElement.
            Dim xeFacts As New XElement(applicationNamespace + "facts")

            xeFacts.Add(dicFactById.Values.Select(Function(fact) fact.xElement))
            Return xeFacts
        End Get
        Set(value As XElement)
            ' Nothing resets both indexes to empty.
            If IsNothing(value) Then
                dicFactById = New ConcurrentDictionary(Of String, classFact)
                dicFacts = New ConcurrentDictionary(Of classFact, classFact)
                Exit Property
            End If

            ' ToList makes each classFact exactly once, so the same objects go into both
            ' dictionaries; a lazy query would build a separate set of objects for each
            ' dictionary. Each classFact reads itself from its element through facts.instance,
            ' which the constructor sets earlier.
            Dim factsFromXml As IEnumerable(Of classFact) = value.Elements(applicationNamespace + "fact").Select(Function(xeFact) New classFact(Me, xeFact)).ToList
            ' Two facts with the same id make this dictionary constructor throw an
            ' ArgumentException.
            dicFactById = New ConcurrentDictionary(Of String, classFact)(factsFromXml.Select(Function(fact) New KeyValuePair(Of String, classFact)(fact.id, fact)))
            dicFacts = New ConcurrentDictionary(Of classFact, classFact)(factsFromXml.Select(Function(fact) New KeyValuePair(Of classFact, classFact)(fact, fact)))
        End Set
    End Property

    Public ReadOnly Property count As Integer
        Get
            ' Counts the id index, not dicFacts.
            Return dicFactById.Count
        End Get
    End Property

    ''' <summary>
    ''' Raised by addOrUpdate(classWsFact), including with enumChangeType.none, and by tryRemove.
    ''' </summary>
    Public Event changed As EventHandler(Of classFact.classChangedEventArgs)

    ''' <summary>
    ''' Assigns instance before xElement, because the setter builds each fact through
    ''' facts.instance.
    ''' </summary>
    Public Sub New(instance As classInstance, xElement As XElement)

        Me.instance = instance
        Me.xElement = xElement
    End Sub

    ''' <summary>
    ''' Builds the facts from a parsed XBRL document in one pass over its elements: resolve concept,
    ''' context and unit, pick an id, convert and scale the value, store or merge the fact, then
    ''' attach footnotes. throwException governs missing concepts, units and the forever era, but a
    ''' missing context throws regardless.
    ''' </summary>
    Public Sub New(instance As classInstance, xbrl As classXbrl, targetNamespace As XNamespace, Optional throwException As Boolean = True)

        Me.instance = instance

        Dim context As classXbrlContext = Nothing
        Dim concept As classConcepts.classConcept = Nothing
        Dim bcScenarios As bitChecker.classBitCheck = Nothing
        Dim bcSegments As bitChecker.classBitCheck = Nothing
        Dim datePair As classDatePair
        Dim id As String
        ' Concept types without a registry entry are only collected so the code can break into an
        ' attached debugger; loading carries on either way.
        Dim conceptTypes As List(Of Xml.XmlQualifiedName) = instance.getUniqueConceptTypes()
        Dim missingTypes As New List(Of Xml.XmlQualifiedName)

        For Each conceptType In conceptTypes
            Dim newConceptType As New classConceptType(conceptType)
            Dim dataType As classXbrlDataTypeRegistry.classXbrlDataType = Nothing
            If Not moduleXbrlGeneral.dataTypeRegistry.tryGetType(dataType, conceptType) Then
                missingTypes.Add(conceptType)
            End If
        Next
        If missingTypes.Count > 0 Then
            If Debugger.IsAttached Then Debugger.Break()
        End If

        ' Only the presence of the forever era is checked here; when it is missing and
        ' throwException is False, loading continues.
        Dim era As classEras.classEra = Nothing
        If Not instance.eras.tryGetEra(era, "forever") Then
            If throwException Then
                Throw New eraNotFoundException("forever")
            End If
        End If

        ' Order matters: footnote texts must be loaded and dicFootnotesByFact created before the
        ' element loop calls footnotes.add.
        footnotes = New classFootnotes(Me)
        footnotes.loadXbrlFootnotes(xbrl)

        ' Maps the id in each footnote entry's href to its (order, footnote label) pairs, so a
        ' fact element whose id matches can pick up its footnotes; several footnotes for one fact
        ' share one list.
        Dim footnoteIdsByHref As New Dictionary(Of String, List(Of Tuple(Of Single, String)))
        Dim footnoteIds As List(Of Tuple(Of Single, String)) = Nothing
        For Each resource In xbrl.footnotes.dicResourceByKey
            Dim hrefId As String = xmlGetHrefId(resource.Key.href)
            If Not footnoteIdsByHref.TryGetValue(hrefId, footnoteIds) Then
                footnoteIds = New List(Of Tuple(Of Single, String))
                footnoteIdsByHref.Add(hrefId, footnoteIds)
            End If
            footnoteIds.Add(New Tuple(Of Single, String)(resource.Key.order, resource.Value.label))
        Next

        footnotes.dicFootnotesByFact = New ConcurrentDictionary(Of classFact, List(Of classFootnotes.classFactFootnote))

        For Each element In xbrl.elements
            Dim xbrlName As classXbrlName = Nothing
            ' The return value is not checked here; the tryGetConcept call below decides whether
            ' the element is kept.
            instance.tryGetXbrlName(xbrlName, xbrl, element, False, False)
            ' A fact whose concept is unknown cannot be keyed or typed, so it is skipped unless
            ' throwException asks for the lookup's error.
            If Not instance.tryGetConcept(concept, xbrlName, throwException) Then
                Continue For
            End If

            If xbrl.tryGetContext(element.contextRef, context) Then
                bcScenarios = context.getScenariosBitCheck()
                bcSegments = context.getSegmentsBitCheck()
            Else
                Throw New contextRefNotFoundException(element.contextRef)
            End If

            ' dei facts get no dates, so dei facts of one concept with the same dimensions and
            ' unit all share one key.
            If xbrlName.prefix = "dei" Then
                datePair = New classDatePair(Nothing, Nothing, False)
            Else
                datePair = context.getDatePair()
            End If

            ' An element without an id gets one from the entity, counting from index 0 until the
            ' id index holds no such entry.
            id = element.id
            If String.IsNullOrEmpty(id) Then
                Dim index As Integer = 0
                Do
                    id = instance.entity.getUniqueIdentifier("fact", "", index)
                    If Not dicFactById.ContainsKey(id) Then
                        Exit Do
                    End If
                    index += 1
                Loop
            End If

            Dim unit As classUnits.classUnit = Nothing
            ' The lookup result is not checked. When the unit is not found and throwException is
            ' False, unit stays Nothing and the fact is keyed with no unit.
            instance.tryGetUnit(unit, element.unitRef, throwException)

            Dim elementValue As Object = Nothing
            ' Nil elements keep a Nothing value. Other values are converted to the concept's data
            ' type and, when scale is non-zero, multiplied by ten to the power of scale: for a
            ' Decimal concept, text 1.5 with scale 6 gives 1.5 * 10^6 = 1500000. The scaled number
            ' is parsed again from the raw text, not taken from the converted value.
            If Not element.nil Then
                elementValue = CTypeDynamic(element.value, concept.dataType)
                If element.scale <> 0 AndAlso IsNumeric(elementValue) Then
                    Select Case concept.dataType
                        Case GetType(Decimal)
                            Dim decimalValue As Decimal = 0
                            If Decimal.TryParse(element.value.ToString, decimalValue) Then
                                elementValue = CDec(decimalValue * 10 ^ element.scale)
                            End If
                        Case GetType(Double)
                            Dim doubleValue As Double = 0
                            If Double.TryParse(element.value.ToString, doubleValue) Then
                                elementValue = doubleValue * 10 ^ element.scale
                            End If
                        Case GetType(Single)
                            Dim singleValue As Single = 0
                            If Single.TryParse(element.value.ToString, singleValue) Then
                                elementValue = CSng(singleValue * 10 ^ element.scale)
                            End If
                        ' The product is a Double. CInt rounds it and throws an OverflowException
                        ' beyond Integer range, as 5 with scale 9 does.
                        Case GetType(Integer)
                            Dim integerValue As Integer = 0
                            If Integer.TryParse(element.value.ToString, integerValue) Then
                                elementValue = CInt(integerValue * 10 ^ element.scale)
                            End If
                        ' Any other numeric data type, such as Long, fails loading when a non-zero
                        ' scale is given.
                        Case Else
                            Throw New Exception("unknown data type")
                    End Select
                End If
            End If

            ' Only the value is set at construction; decimals is assigned just after.
            Dim fact As New classFact(Me, concept, datePair.startDate, datePair.endDate, id, bcScenarios, bcSegments, unit, elementValue)
            fact.decimals = element.decimals

            ' A second element with the same dimensions: when the stored fact's decimals compare
            ' greater than the new one's (stored -3 against new -6 gives 1), addOrUpdate merges
            ' the new id, decimals, isForced and value into the stored fact. Otherwise the new
            ' element is dropped and the stored fact is kept.
            Dim existingFact As classFact = Nothing
            If tryGetFact(existingFact, fact, False) Then
                If existingFact.decimals.CompareTo(fact.decimals) > 0 Then
                    addOrUpdate(fact)
                End If
            Else
                ' First occurrence: stored by dimensions, then indexed by id through updateId.
                dicFacts(fact) = fact
                updateId(fact, Nothing)
            End If

            ' Footnotes attach to this element's fact object. dicFootnotesByFact keys by
            ' classFact.Equals, so they are found through any fact with equal dimensions,
            ' including a stored fact this one was merged into or dropped in favour of.
            If Not String.IsNullOrEmpty(element.id) AndAlso footnoteIdsByHref.TryGetValue(element.id, footnoteIds) Then
                For Each footnoteId In footnoteIds
                    footnotes.add(fact, footnoteId.Item1, footnoteId.Item2)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores fact, or, when a fact with equal dimensions already exists, merges it into that one
    ''' and keeps the stored object. The update delegate records the stored id before merging, so
    ''' that if the merged-in id differs, updateId moves the id index entry from the old id to the
    ''' new one.
    ''' </summary>
    Public Sub addOrUpdate(fact As classFact)

        Dim oldId As String = fact.id
        Dim isAdded As Boolean = True
        fact = dicFacts.AddOrUpdate(fact, fact, Function(key, existingValue)
                                                    isAdded = False
                                                    Dim existingFact As classFact = dicFacts(fact)
                                                    oldId = existingFact.id
                                                    merge(existingFact, fact)
                                                    If oldId <> existingFact.id Then
                                                        updateId(existingFact, oldId)
                                                    End If
                                                    Return existingFact
                                                End Function)
        ' An added fact is indexed by id too, under a fresh id when it has none, so count and
        ' xElement hold it.
        If isAdded Then
            If String.IsNullOrEmpty(fact.id) Then fact.id = getUniqueIdentifier()
            dicFactById(fact.id) = fact
        End If
    End Sub

    ''' <summary>
    ''' Applies one worksheet cell to the facts and raises changed. A cell with no value that is
    ''' neither nil nor forced removes the matching fact; any other cell updates the stored fact's
    ''' isNil, isForced and value, or creates a fact with a fresh id. The key built from line item
    ''' and era has no owning collection and serves only for the lookup.
    ''' </summary>
    Public Function addOrUpdate(wsFact As classWsFact) As classFact

        Dim factKey As New classFact(wsFact.lineItem, wsFact.wsEra)
        Dim fact As classFact = Nothing
        Dim changeType As enumChangeType

        If wsFact.isNull AndAlso Not wsFact.isNil AndAlso Not wsFact.isForced Then
            ' The removed fact still receives the cell's state, so handlers of changed see its
            ' emptied value.
            If dicFacts.TryRemove(factKey, fact) Then
                dicFactById.TryRemove(fact.id, Nothing)
                updateFact(fact, wsFact)
                changeType = enumChangeType.removed
            Else
                ' Nothing was stored for this empty cell. changed is still raised, with
                ' enumChangeType.none and a Nothing fact as both sender and fact.
                changeType = enumChangeType.none
            End If
        Else
            Dim isExisting As Boolean = True
            ' The factory runs only when no equal fact is stored and builds the fact from the
            ' cell, so the cell's values need no second update.
            fact = dicFacts.GetOrAdd(factKey, Function(x)
                                                  isExisting = False
                                                  ' A new fact is registered by id as well, under a
                                                  ' fresh id.
                                                  Dim newFact = getFact(wsFact)
                                                  newFact.id = getUniqueIdentifier()
                                                  dicFactById(newFact.id) = newFact
                                                  Return newFact
                                              End Function)
            ' Only a fact that was already stored is updated here.
            If isExisting Then
                updateFact(fact, wsFact)
            End If
            changeType = enumChangeType.addedOrUpdated
        End If

        ' The sender is the fact itself, unlike tryRemove, which sends this collection.
        RaiseEvent changed(fact, New classFact.classChangedEventArgs(fact, changeType))
        Return fact
    End Function

    ''' <summary>
    ''' Builds a fact from a cell, owned by the facts collection reached through the line item's
    ''' statement and instance. It gets no id, so callers assign one.
    ''' </summary>
    Public Shared Function getFact(wsFact As classWsFact) As classFact

        Return New classFact(wsFact.lineItem.statement.statements.instance.facts, wsFact.lineItem, wsFact.wsEra, wsFact.isNil, wsFact.isForced, wsFact.cellValue)
    End Function

    ''' <summary>
    ''' Copies the cell's nil flag, forced flag and value. Dimensions are left alone, so a stored
    ''' fact keeps its key.
    ''' </summary>
    Public Shared Sub updateFact(ByRef fact As classFact, ByRef wsFact As classWsFact)

        fact.isNil = wsFact.isNil
        fact.isForced = wsFact.isForced
        fact.value = wsFact.cellValue
    End Sub

    ''' <summary>
    ''' Copies the non-key fields from newFact. existingFact keeps its dimensions, which equal
    ''' newFact's under the comparer, and keeps its place in dicFacts.
    ''' </summary>
    Private Sub merge(existingFact As classFact, newFact As classFact)

        existingFact.id = newFact.id
        existingFact.decimals = newFact.decimals
        existingFact.isForced = newFact.isForced
        existingFact.value = newFact.value
    End Sub

    ''' <summary>
    ''' Re-indexes fact by id: removes oldId, which defaults to the fact's current id, then adds
    ''' under fact.id, drawing new ids from getUniqueIdentifier until one is free.
    ''' </summary>
    Private Sub updateId(fact As classFact, Optional oldId As String = Nothing)

        If String.IsNullOrEmpty(oldId) Then
            oldId = fact.id
        End If
        dicFactById.TryRemove(oldId, Nothing)
        Do
            If dicFactById.TryAdd(fact.id, fact) Then
                Exit Do
            End If
            fact.id = instance.facts.getUniqueIdentifier()
        Loop
    End Sub

    ''' <summary>
    ''' TryRemove writes the stored fact back into fact. The id taken out of the index and the fact
    ''' in the event are therefore the stored ones, even when the argument was only an equal key.
    ''' </summary>
    Public Function tryRemove(fact As classFact) As Boolean

        Dim isRemoved As Boolean = dicFacts.TryRemove(fact, fact)
        If isRemoved Then
            dicFactById.TryRemove(fact.id, Nothing)
            RaiseEvent changed(Me, New classFact.classChangedEventArgs(fact, enumChangeType.removed))
        End If
        Return isRemoved
    End Function

    ''' <summary>
    ''' For each concept, picks the concept, unit and decimals combination used by the most
    ''' elements. The first query counts elements that compare equal as classFactConceptUnitDecimal
    ''' and sorts by concept name, then by count descending; the second groups by concept and keeps
    ''' the highest count. With three elements of a concept in one unit at decimals -3 and one at
    ''' decimals 0, the -3 combination is chosen.
    ''' </summary>
    Public Function getFactConceptUnitDecimalDictionary(xbrl As classXbrl, Optional throwException As Boolean = False) As Dictionary(Of classConcepts.classConcept, classFactConceptUnitDecimal)

        Dim factConceptUnitDecimalsAndCounts = From factConceptUnitDecimal In xbrl.elements.Select(Function(element) New classFactConceptUnitDecimal(instance, xbrl, element))
                                               Group By factConceptUnitDecimal Into Count()
                                               Order By factConceptUnitDecimal.concept?.xbrlName.ToString, Count Descending

        Return (From factConceptUnitDecimalsAndCount In factConceptUnitDecimalsAndCounts
                Group By concept = factConceptUnitDecimalsAndCount.factConceptUnitDecimal.concept Into Group).
               Select(Function(conceptGroup) conceptGroup.Group.OrderByDescending(Function(x) x.Count).First).
               ToDictionary(Function(x) x.factConceptUnitDecimal.concept, Function(x) x.factConceptUnitDecimal)
    End Function

    ''' <summary>
    ''' Looks up by line item and worksheet era through getFactKey, which drops the start date for
    ''' instant concepts.
    ''' </summary>
    Public Function tryGetFact(ByRef fact As classFact, lineItem As classLineItem, wsEra As classEras.classWsEra) As Boolean

        Dim factKey As classFact = getFactKey(lineItem, wsEra)
        Return dicFacts.TryGetValue(factKey, fact)
    End Function

    ''' <summary>
    ''' When the fact is missing and createIfMissing is set, returns the key itself with a fresh id
    ''' but stores it in neither index; tryUpdateFactValue and the addOrUpdate methods are the
    ''' storing paths. With both flags False, a miss returns Nothing.
    ''' </summary>
    Public Function getFact(lineItem As classLineItem, wsEra As classEras.classWsEra, Optional createIfMissing As Boolean = True, Optional throwException As Boolean = True) As classFact

        Dim factKey As classFact = getFactKey(lineItem, wsEra)
        Dim fact As classFact = Nothing
        If Not dicFacts.TryGetValue(factKey, fact) Then
            If createIfMissing Then
                fact = factKey
                fact.id = getUniqueIdentifier()
            ElseIf throwException Then
                Throw New factNotFoundException(factKey)
            End If
        End If
        Return fact
    End Function

    ''' <summary>
    ''' Asks the entity for Fact ids from index 1 upwards and returns the first one not already in
    ''' the id index. The id is not reserved, so two calls made before either fact is indexed can
    ''' return the same id.
    ''' </summary>
    Friend Function getUniqueIdentifier() As String

        Dim index As Integer = 1
        Dim id As String
        Do
            id = instance.entity.getUniqueIdentifier("Fact", "", index)
            If Not dicFactById.ContainsKey(id) Then
                Exit Do
            End If
            index += 1
        Loop
        Return id
    End Function

    ''' <summary>
    ''' Instant concepts carry no start date, matching facts built by the line-item constructors;
    ''' duration concepts keep the era's start date.
    ''' </summary>
    Private Function getFactKey(lineItem As classLineItem, wsEra As classEras.classWsEra) As classFact

        Dim startDate As Nullable(Of Date) = wsEra.era.startDate
        If lineItem.concept.periodType = enumPeriodType.instant Then
            startDate = Nothing
        End If
        Return New classFact(Me, lineItem.concept, startDate, wsEra.era.endDate, Nothing, wsEra.bcScenarios, wsEra.bcSegments, lineItem.unit, Nothing)
    End Function

    ''' <summary>
    ''' Keeps the era's start date whatever the concept's period type.
    ''' </summary>
    Private Function getFactKey(concept As classConcepts.classConcept, era As classEras.classEra, bcScenarios As bitChecker.classBitCheck, bcSegments As bitChecker.classBitCheck, unit As classUnits.classUnit) As classFact

        Return New classFact(Me, concept, era.startDate, era.endDate, Nothing, bcScenarios, bcSegments, unit, Nothing)
    End Function

    ''' <summary>
    ''' Exact dimensional lookup. With throwException True, a miss raises factNotFoundException
    ''' instead of returning False.
    ''' </summary>
    Public Function tryGetFact(ByRef fact As classFact, key As classFact, Optional throwException As Boolean = True) As Boolean

        Dim isFound As Boolean = dicFacts.TryGetValue(key, fact)
        If Not isFound And throwException Then
            Throw New factNotFoundException(key)
        End If
        Return isFound
    End Function

    ''' <summary>
    ''' Builds the key from concept, era, unit and bit checks, dropping the start date for instant
    ''' concepts. A Nothing unit or bit check matches only stored facts whose value there is also
    ''' Nothing.
    ''' </summary>
    Public Function tryGetFact(ByRef fact As classFact, concept As classConcepts.classConcept, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional throwException As Boolean = True) As Boolean

        Dim startDate As Nullable(Of Date) = era.startDate
        If concept.periodType = enumPeriodType.instant Then
            startDate = Nothing
        End If
        Dim factKey As New classFact(Me, concept, startDate, era.endDate, Nothing, bcScenarios, bcSegments, unit, Nothing)
        Return dicFacts.TryGetValue(factKey, fact)
    End Function

    ''' <summary>
    ''' Reads the fact as a Double through the widening operator, so non-numeric concepts give NaN
    ''' and inf facts give positive infinity. A fact that is not found sets state to notFound.
    ''' </summary>
    Public Function getValue(qName As String, era As classEras.classEra, Optional decimals As Double = Double.PositiveInfinity, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing) As classInstance.classValue

        Dim instanceValue As New classInstance.classValue(qName, era, 0, classInstance.classValue.enumState.ok)
        Dim concept As classConcepts.classConcept = Nothing
        Dim xbrlName As New classXbrlName(qName)
        If instance.tryGetConcept(concept, xbrlName, False) Then
            ' Instant concepts drop the start date, as their stored facts have none.
            Dim factKey As New classFact(Me, concept, If(concept.periodType = enumPeriodType.instant, Nothing, era.startDate), era.endDate, Nothing, bcScenarios, bcSegments, unit, Nothing)
            Dim fact As classFact = Nothing
            If tryGetFact(fact, factKey, False) Then
                instanceValue.value = CDbl(fact)
            Else
                instanceValue.state = classInstance.classValue.enumState.notFound
            End If
        End If
        Return instanceValue
    End Function

    ''' <summary>
    ''' Sets a fact's value and creates and stores the fact when it is missing. Returns False
    ''' without any change for a Nothing concept or a locked era.
    ''' </summary>
    Public Function tryUpdateFactValue(value As Object, concept As classConcepts.classConcept, era As classEras.classEra, Optional decimals As Double = Double.NaN, Optional unit As classUnits.classUnit = Nothing, Optional bcScenarios As bitChecker.classBitCheck = Nothing, Optional bcSegments As bitChecker.classBitCheck = Nothing, Optional isForced As Boolean = False, Optional createIfMissing As Boolean = True, Optional throwException As Boolean = True) As Boolean

        If concept Is Nothing OrElse era.isLocked Then
            Return False
        End If

        Dim startDate As Nullable(Of Date) = era.startDate
        If concept.periodType = enumPeriodType.instant Then
            startDate = Nothing
        End If
        Dim factKey As New classFact(Me, concept, startDate, era.endDate, Nothing, bcScenarios, bcSegments, unit, Nothing)
        Dim fact As classFact = Nothing
        If tryGetFact(fact, factKey, False) Then
            fact.value = value
        ElseIf createIfMissing Then
            ' The key becomes the stored fact. Its value is set after insertion, which leaves its
            ' hash unchanged because value is not part of the key.
            fact = factKey
            fact.id = getUniqueIdentifier()
            dicFactById(fact.id) = fact
            dicFacts(fact) = fact
        Else
            If throwException Then
                Throw New factNotFoundException(factKey)
            End If
            Return False
        End If
        fact.value = value
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown id.
    ''' </summary>
    Public Function getFact(id As String) As classFact

        Dim fact As classFact = Nothing
        dicFactById.TryGetValue(id, fact)
        Return fact
    End Function

    Public Function tryGetFact(id As String, ByRef fact As classFact) As Boolean

        Return dicFactById.TryGetValue(id, fact)
    End Function

    ''' <summary>
    ''' Returns a snapshot copy, so later changes to the collection do not affect the list.
    ''' </summary>
    Public Function getFacts() As List(Of classFact)

        Return dicFactById.Values.ToList
    End Function

    Public Function getFacts(xNamespace As XNamespace) As List(Of classFact)

        Return dicFactById.Values.ToList
    End Function

    ''' <summary>
    ''' List.Contains compares concepts by their own Equals. The query is lazy and runs over the id
    ''' index only when enumerated.
    ''' </summary>
    Public Function getFactsByConcepts(concepts As List(Of classConcepts.classConcept)) As IEnumerable(Of classFact)

        Return dicFactById.Values.Where(Function(fact) concepts.Contains(fact.concept))
    End Function

    ''' <summary>
    ''' Distinct relies on classXbrlName's equality.
    ''' </summary>
    Public Function getUniqueFactNames() As List(Of classXbrlName)

        Dim factNames As List(Of classXbrlName) = Nothing
        If dicFactById IsNot Nothing Then
            factNames = dicFactById.Values.Select(Function(fact) fact.concept.xbrlName).Distinct.ToList
        End If
        Return factNames
    End Function

    ''' <summary>
    ''' Returns sFact unchanged when concept is Nothing and throwException is False, when the
    ''' concept is abstract, or when its type is not in the registry and throwException is False.
    ''' Otherwise CTypeDynamic converts it to the registered type, which throws if the text does not
    ''' convert.
    ''' </summary>
    Public Function convertFactValue(concept As classConcepts.classConcept, sFact As String, Optional throwException As Boolean = True) As Object

        Dim convertedValue As Object = sFact
        If concept Is Nothing Then
            If throwException Then
                Throw New ArgumentNullException("concept")
            End If
        ElseIf Not concept.isAbstract Then
            Dim dataType As classXbrlDataTypeRegistry.classXbrlDataType = Nothing
            If moduleXbrlGeneral.dataTypeRegistry.tryGetType(dataType, concept.type) Then
                convertedValue = CTypeDynamic(sFact, dataType.type)
            ElseIf throwException Then
                Throw New dataTypeNotFoundException(concept.type)
            End If
        End If
        Return convertedValue
    End Function

    ''' <summary>
    ''' Joins concept, unit and value through stringAdd with seperator. A missing part shows as
    ''' {missing}, and a Nothing fact gives {fact unknown}.
    ''' </summary>
    Public Function getFactErrorString(fact As classFact, Optional seperator As String = vbCrLf) As String

        Dim errorString As String = ""
        If fact Is Nothing Then
            errorString = "{fact unknown}"
        Else
            If fact.concept Is Nothing Then
                errorString &= "{missing}"
            Else
                errorString &= fact.concept.ToString
            End If
            errorString = stringAdd(errorString, "unit:", seperator)
            If fact.unit Is Nothing Then
                errorString &= "{missing}"
            Else
                errorString &= fact.unit.ToString
            End If
            errorString = stringAdd(errorString, "value:" & If(fact.value Is Nothing, "{missing}", fact.value.ToString), seperator)
        End If
        Return errorString
    End Function

    ''' <summary>
    ''' Writes only the fact count.
    ''' </summary>
    Public Function getStats(Optional detailed As Boolean = False) As XElement

        Dim xeFacts As New XElement("facts")

        xmlSetAttributeInteger(xeFacts, "factCount", dicFactById.Count)
        Return xeFacts
    End Function

    ''' <summary>
    ''' One fact, which also serves as a lookup key: Equals and GetHashCode compare only concept,
    ''' dates, scenario and segment bit checks, and unit.
    ''' </summary>
    <Serializable>
    Public Class classFact
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Owning collection. It is Nothing on key facts made from a line item and era.
        ''' </summary>
        Public facts As classFacts
        Public Property unit As classUnits.classUnit
        Private _value As Object
        Private _id As String
        Private _inf As Boolean
        Private _isForced As Boolean
        Private _isNil As Boolean
        ''' <summary>
        ''' Compared with CompareTo when the XBRL constructor meets a duplicate, and copied over by
        ''' merge.
        ''' </summary>
        Public decimals As Double
        Private _bcScenarios As bitChecker.classBitCheck
        Private _bcSegments As bitChecker.classBitCheck

        Private _startDate As Nullable(Of Date)
        Private _endDate As Nullable(Of Date)
        Private _valueType As enumWsValueType
        Private _concept As classConcepts.classConcept

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raises PropertyChanged on every set, even when the id is unchanged.
        ''' </summary>
        Public Property id As String
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
                Me.NotifyPropertyChanged
            End Set
        End Property

        Public Property bcScenarios As bitChecker.classBitCheck
            Get
                Return Me._bcScenarios
            End Get
            Set(value As bitChecker.classBitCheck)
                Me._bcScenarios = value
            End Set
        End Property

        Public Property bcSegments As bitChecker.classBitCheck
            Get
                Return Me._bcSegments
            End Get
            Set(value As bitChecker.classBitCheck)
                Me._bcSegments = value
            End Set
        End Property

        ''' <summary>
        ''' Notifies only when objectsDifferent reports a change.
        ''' </summary>
        Public Property value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                If objectsDifferent(Me._value, value) Then
                    Me._value = value
                    Me.NotifyPropertyChanged
                End If
            End Set
        End Property

        ''' <summary>
        ''' Dates, dimensions, concept and unit raise no change notification. Because they form the
        ''' key, change them only on facts not held in dicFacts.
        ''' </summary>
        Public Property startDate As Nullable(Of Date)
            Get
                Return _startDate
            End Get
            Set(value As Nullable(Of Date))
                _startDate = value
            End Set
        End Property

        Public Property endDate As Nullable(Of Date)
            Get
                Return _endDate
            End Get
            Set(value As Nullable(Of Date))
                _endDate = value
            End Set
        End Property

        Public Property inf As Boolean
            Get
                Return Me._inf
            End Get
            Set(value As Boolean)
                If Me._inf <> value Then
                    Me._inf = value
                    NotifyPropertyChanged
                End If
            End Set
        End Property

        Public Property isNil As Boolean
            Get
                Return Me._isNil
            End Get
            Set(value As Boolean)
                If Me._isNil <> value Then
                    Me._isNil = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public Property isForced As Boolean
            Get
                Return Me._isForced
            End Get
            Set(value As Boolean)
                If Me._isForced <> value Then
                    Me._isForced = value
                    NotifyPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property valueType As enumWsValueType
            Get
                Return Me._valueType
            End Get
        End Property

        Public Property concept As classConcepts.classConcept
            Get
                Return Me._concept
            End Get
            Set(value As classConcepts.classConcept)
                Me._concept = value
            End Set
        End Property

        Public ReadOnly Property balance As moduleEnumExtensions.enumConceptBalance
            Get
                If Not IsNothing(Me.concept) Then
                    Return concept.balance
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property localName As String
            Get
                If Me.concept IsNot Nothing Then
                    Return Me.concept.xbrlName.localName
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' True for a Nothing value, which nil facts loaded from XBRL also have.
        ''' </summary>
        Public ReadOnly Property isNull As Boolean
            Get
                Return IsNothing(Me.value)
            End Get
        End Property

        ''' <summary>
        ''' Requires concept, since its xbrlName is written unconditionally.
        ''' </summary>
        Public Property xElement As XElement
            Get
                Dim xeFact As New XElement(applicationNamespace + "fact")

                moduleInstance.xmlSetAttributeXbrlName(xeFact, applicationNamespace + "xbrlName", Me.concept.xbrlName)
                xmlSetAttributeString(xeFact, "id", Me.id)
                xmlSetAttributeDate(xeFact, applicationNamespace + "startDate", Me.startDate)
                xmlSetAttributeDate(xeFact, applicationNamespace + "endDate", Me.endDate)
                ' A fact without dimensions (Nothing) or unit (dei text) writes no attribute, which
                ' reads back as the empty set and no unit.
                If bcScenarios IsNot Nothing Then xmlSetAttributeBitCheck(xeFact, applicationNamespace + "scenarios", bcScenarios)
                If bcSegments IsNot Nothing Then xmlSetAttributeBitCheck(xeFact, applicationNamespace + "segments", bcSegments)
                xmlSetAttributeString(xeFact, "unitRef", Me.unit?.id)
                If Me.value IsNot Nothing Then xeFact.Value = Me.value.ToString

                Return xeFact
            End Get
            Set(value As XElement)
               ' Reads through facts.instance, so facts must be set first. An unknown concept
               ' throws.
               facts.instance.tryGetConcept(Me.concept, moduleInstance.xmlGetAttributesXbrlName(value, applicationNamespace + "xbrlName"), True)
               Me.startDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + "startDate"))
               Me.endDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + "endDate"))
               Me.id = xmlGetAttributeString(value.Attribute("id"))
               Me.bcScenarios = bitChecker.classBitCheck.xmlGetAttributeBitCheck(value.Attribute(applicationNamespace + "scenarios"))
               Me.bcSegments = bitChecker.classBitCheck.xmlGetAttributeBitCheck(value.Attribute(applicationNamespace + "segments"))
               Me.unit = facts.instance.xmlGetAttributeUnit(value.Attribute("unitRef"), Nothing)
               ' The value is loaded as the element text, a String, whatever the concept's type. An
               ' empty element, as a fact without a value (nil) writes, gives no value.
               Me.value = If(value.IsEmpty, Nothing, value.Value)
            End Set
        End Property

        ''' <summary>
        ''' Sets facts before xElement, because the setter needs it.
        ''' </summary>
        Public Sub New(newFacts As classFacts, newXElement As XElement)

            Me.facts = newFacts
            Me.xElement = newXElement
        End Sub

        Public Sub New(newFacts As classFacts)

            Me.facts = newFacts
        End Sub

        ''' <summary>
        ''' Keys for lookups are built through this constructor with id and value left as Nothing.
        ''' </summary>
        Public Sub New(
            facts As classFacts,
            concept As classConcepts.classConcept,
            Optional startDate As Nullable(Of Date) = Nothing,
            Optional endDate As Nullable(Of Date) = Nothing,
            Optional id As String = Nothing,
            Optional bcScenarios As bitChecker.classBitCheck = Nothing, 'parents scenarios
            Optional bcSegments As bitChecker.classBitCheck = Nothing, 'parents segments
            Optional unit As classUnits.classUnit = Nothing,
            Optional value As Object = Nothing
        )

            Me.facts = facts
            Me.concept = concept
            Me.startDate = startDate
            Me.endDate = endDate
            Me.id = id
            Me.unit = unit
            Me.bcScenarios = bcScenarios
            Me.bcSegments = bcSegments
            Me.value = value
        End Sub

        ''' <summary>
        ''' Only duration concepts take the era's start date, so instant facts match keys from
        ''' getFactKey. The flags and value go straight to the fields and raise no PropertyChanged.
        ''' </summary>
        Public Sub New(facts As classFacts, lineItem As classLineItem, wsEra As classEras.classWsEra, isNil As Boolean, isForced As Boolean, value As Object)

            Me.facts = facts
            Me.concept = lineItem.concept
            If lineItem.concept.periodType = enumPeriodType.duration Then
                Me.startDate = wsEra.era.startDate
            End If
            Me.endDate = wsEra.era.endDate
            Me.id = Nothing
            Me.unit = lineItem.unit
            Me.bcScenarios = wsEra.bcScenarios
            Me.bcSegments = wsEra.bcSegments
            Me._isNil = isNil
            Me._isForced = isForced
            Me._value = value
        End Sub

        ''' <summary>
        ''' Key-only form, with no owner, id or value.
        ''' </summary>
        Public Sub New(lineItem As classLineItem, wsEra As classEras.classWsEra)

            Me.facts = Nothing
            Me.concept = lineItem.concept
            If lineItem.concept.periodType = enumPeriodType.duration Then
                Me.startDate = wsEra.era.startDate
            End If
            Me.endDate = wsEra.era.endDate
            Me.id = Nothing
            Me.unit = lineItem.unit
            Me.bcScenarios = wsEra.bcScenarios
            Me.bcSegments = wsEra.bcSegments
            Me.value = Nothing
        End Sub

        Private Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Goes through ToString, so a fact with no value converts to nil.
        ''' </summary>
        Public Shared Widening Operator CType(v As classFact) As String

            Return v.ToString
        End Operator

        ''' <summary>
        ''' Non-numeric concepts give NaN. Otherwise CDbl converts the value, which gives 0 for
        ''' Nothing and throws for text that is not numeric.
        ''' </summary>
        Public Shared Widening Operator CType(v As classFact) As Double

            If v.concept.isNumeric Then
                If v.inf Then
                    Return Double.PositiveInfinity
                Else
                    Return CDbl(v.value)
                End If
            End If
            Return Double.NaN
        End Operator

        ''' <summary>
        ''' Looks the fact up in the owner's footnotes by this fact's dimensional equality.
        ''' </summary>
        Public Function tryGetFactFootnotes(ByRef footnotes As List(Of classFacts.classFootnotes.classFactFootnote), Optional throwException As Boolean = True) As Boolean

            Return facts.footnotes.tryGetFactFootnotes(footnotes, Me)
        End Function

        ''' <summary>
        ''' With no unit, the value is returned as given, and nil gives the text nil. Otherwise the
        ''' value is converted to Decimal, and infinite decimals print every digit with G17.
        ''' Negative decimals scale the value down when useDecimals is set: decimals -3 turns
        ''' 1234567 into 1234.567. The unit's format for 0 decimals then sets the rounding, away
        ''' from zero, and the currency or number pattern.
        ''' </summary>
        Public Shared Function getFormattedValue(value As Object, unit As classUnits.classUnit, showCurrencySign As Boolean, Optional isNil As Boolean = False, Optional decimals As Double = Double.NaN, Optional useDecimals As Boolean = True, Optional absoluteValue As Boolean = False) As String

            If IsNothing(unit) = True Then
                Return value
            ElseIf isNil Then
                Return "nil"
            Else
                Dim newValue As Decimal = value
                If absoluteValue Then newValue = Math.Abs(newValue)
                Dim newDecimals = decimals
                If Double.IsPositiveInfinity(decimals) Then
                    Return newValue.ToString("G17")
                Else

                    If useDecimals AndAlso newDecimals < 0 Then
                        newValue *= CDec(10 ^ newDecimals)
                        newDecimals = 0
                    End If

                    Dim numberFormatInfo = unit.getNumberFormatInfo(newDecimals)
                    newValue = Math.Round(newValue, numberFormatInfo.NumberDecimalDigits, MidpointRounding.AwayFromZero)
                    If showCurrencySign Then
                        Return newValue.ToString("C", numberFormatInfo)
                    Else
                        Return newValue.ToString("N", numberFormatInfo)
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Prints nil for a Nothing value, whatever the other fields hold.
        ''' </summary>
        Public Overrides Function ToString() As String

            If IsNothing(Me.value) Then
                Return "nil"
            Else
                Return String.Format("id:{0} concept:{1} startDate:{2} endDate:{3} value:{4}", {Me.id, Me.concept, Me.startDate, Me.endDate, Me.value})
            End If
        End Function

        ''' <summary>
        ''' Must agree with classDimensionsEqualityComparer, which dicFacts uses. dicFootnotesByFact
        ''' and classFactFootnote rely on this override.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean

            Dim dimensions = DirectCast(obj, classFact)
            Return Equals(Me.concept, dimensions.concept) AndAlso
                   Equals(Me.startDate, dimensions.startDate) AndAlso
                   Equals(Me.endDate, dimensions.endDate) AndAlso
                   Equals(Me.bcScenarios, dimensions.bcScenarios) AndAlso
                   Equals(Me.bcSegments, dimensions.bcSegments) AndAlso
                   Equals(Me.unit, dimensions.unit)
        End Function

        ''' <summary>
        ''' Needs concept to be set. Nothing dates hash as zero, and the bit checks and unit are
        ''' hashed through their shared helpers.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer

            Return Me.concept.GetHashCode() Xor
                   Me.startDate.GetHashCode() Xor
                   Me.endDate.GetHashCode() Xor
                   bitChecker.classBitCheck.GetHashCode(Me.bcScenarios) Xor
                   bitChecker.classBitCheck.GetHashCode(Me.bcSegments) Xor
                   classUnits.classUnit.GetHashCode(Me.unit)
        End Function

        ''' <summary>
        ''' Carries the fact and the kind of change for the changed event.
        ''' </summary>
        Public Class classChangedEventArgs
            Public Property fact As classFact
            Public Property changeType As enumChangeType

            Public Sub New(fact As classFact, changeType As enumChangeType)

                Me.fact = fact
                Me.changeType = changeType
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' none reports that an empty cell had no stored fact to remove.
    ''' </summary>
    Public Enum enumChangeType
        none
        addedOrUpdated
        removed
    End Enum

    ''' <summary>
    ''' Holds footnote texts by id and the footnotes attached to each fact. loadXbrlFootnotes must
    ''' run, and dicFootnotesByFact must be assigned, before add is called.
    ''' </summary>
    Public Class classFootnotes
        Private facts As classFacts
        Public dicFootnote As ConcurrentDictionary(Of String, classFootnote)
        Public dicFootnotesByFact As ConcurrentDictionary(Of classFact, List(Of classFactFootnote))

        Public Sub New(facts As classFacts)

            Me.facts = facts
        End Sub

        Public Class classFootnote
            Public Property id As String
            Public Property lang As String
            Public Property value As String

            Public Sub New(id As String, lang As String, value As String)

                Me.id = id
                Me.lang = lang
                Me.value = value
            End Sub

            Public Overrides Function ToString() As String

                Return String.Format("id:{0} lang:{1} value:{2}", id, lang, value)
            End Function
        End Class

        ''' <summary>
        ''' Links one footnote to one fact at a given order.
        ''' </summary>
        Public Class classFactFootnote
            Public Property fact As classFact
            Public Property order As Single
            Public Property footnote As classFootnote

            Public Sub New(fact As classFact, order As Single, footnote As classFootnote)

                Me.fact = fact
                Me.order = order
                Me.footnote = footnote
            End Sub

            ''' <summary>
            ''' Equal when fact (by dimensions) and order match; the footnote itself is not
            ''' compared.
            ''' </summary>
            Public Overrides Function Equals(obj As Object) As Boolean

                Dim factFootnote As classFactFootnote = DirectCast(obj, classFactFootnote)
                Return Equals(fact, factFootnote.fact) AndAlso
                       Equals(order, factFootnote.order)
            End Function

            Public Overrides Function GetHashCode() As Integer

                Return fact.GetHashCode() Xor order.GetHashCode()
            End Function

            Public Overrides Function ToString() As String

                Return String.Format("fact id:{0} order:{1} footnote:{2}", fact.id, order, footnote)
            End Function
        End Class


        ''' <summary>
        ''' Keyed by label, which is the id that add later looks up. TryAdd keeps the first footnote
        ''' for a repeated label.
        ''' </summary>
        Public Sub loadXbrlFootnotes(xbrl As classXbrl)

            dicFootnote = New ConcurrentDictionary(Of String, classFootnote)
            For Each resource In xbrl.footnotes.dicResourceByKey.Values.Distinct
                Dim footnote As New classFootnote(resource.label, resource.lang, resource.value)

                dicFootnote.TryAdd(footnote.id, footnote)
            Next
        End Sub


        ''' <summary>
        ''' The indexer throws KeyNotFoundException for an id that was not loaded. GetOrAdd returns
        ''' the list already held for an equal fact, so footnotes of facts with equal dimensions
        ''' collect in one list, in call order.
        ''' </summary>
        Public Sub add(fact As classFact, order As Single, footnoteId As String)

            'try to find footnote by id

            Dim footnote = dicFootnote(footnoteId)
            Dim factFootnote As New classFactFootnote(fact, order, footnote)
            Dim factFootnotes As New List(Of classFactFootnote)
            factFootnotes = dicFootnotesByFact.GetOrAdd(fact, factFootnotes)
            factFootnotes.Add(factFootnote)
        End Sub

        ''' <summary>
        ''' Returns Nothing for a Nothing list; otherwise joins the footnote texts through stringAdd
        ''' with a line of three dashes between them.
        ''' </summary>
        Public Shared Function combine(factFootnotes As List(Of classFactFootnote)) As String

            Dim footnotes As String = Nothing
            If Not IsNothing(factFootnotes) Then
                For Each factFootnote In factFootnotes
                    footnotes = stringAdd(footnotes, factFootnote.footnote.value, vbCrLf & "---" & vbCrLf)
                Next
            End If
            Return footnotes
        End Function

        Public Function tryGetFactFootnotes(ByRef factFootnotes As List(Of classFactFootnote), fact As classFact) As Boolean

            Return dicFootnotesByFact.TryGetValue(fact, factFootnotes)
        End Function

        ''' <summary>
        ''' footnoteReferenceCount counts the facts that have footnotes, not the individual
        ''' attachments.
        ''' </summary>
        Public Function getStats(Optional detailed As Boolean = False) As XElement

            Dim xeFootnotes As New XElement("footnotes")

            xmlSetAttributeInteger(xeFootnotes, "footnoteCount", dicFootnote.Count)
            xmlSetAttributeInteger(xeFootnotes, "footnoteReferenceCount", dicFootnotesByFact.Count)
            Return xeFootnotes
        End Function
    End Class

    ''' <summary>
    ''' Used by dicFacts. It mirrors classFact.Equals and GetHashCode, and the two must change
    ''' together.
    ''' </summary>
    Public Class classDimensionsEqualityComparer
        Implements IEqualityComparer(Of classFact)

        Public Overloads Function Equals(x As classFact, y As classFact) As Boolean Implements IEqualityComparer(Of classFact).Equals

            Return Equals(x.concept, y.concept) AndAlso
                   Equals(x.startDate, y.startDate) AndAlso
                   Equals(x.endDate, y.endDate) AndAlso
                   Equals(x.bcScenarios, y.bcScenarios) AndAlso
                   Equals(x.bcSegments, y.bcSegments) AndAlso
                   Equals(x.unit, y.unit)
        End Function

        Public Overloads Function GetHashCode(fact As classFact) As Integer Implements IEqualityComparer(Of classFact).GetHashCode

            Return fact.concept.GetHashCode() Xor
                           fact.startDate.GetHashCode() Xor
                           fact.endDate.GetHashCode() Xor
                           bitChecker.classBitCheck.GetHashCode(fact.bcScenarios) Xor
                           bitChecker.classBitCheck.GetHashCode(fact.bcSegments) Xor
                           classUnits.classUnit.GetHashCode(fact.unit)
        End Function
    End Class

    Public Class classXbrlNameDecimalsAndUnits

        Public Property xbrlName As classXbrlName
        Public Property unit As classUnits.classUnit
        Public Property unitCount As Integer
        Public Property decimals As Double
        Public Property decimalsCount As Integer

        Public Sub New(xbrlName As classXbrlName)

            Me.xbrlName = xbrlName
        End Sub
    End Class

    Public Class classFactFormatProvider
        Implements IFormatProvider, ICustomFormatter

        Public Function Format(formatString As String, arg As Object, formatProvider As IFormatProvider) As String Implements ICustomFormatter.Format

            Throw New NotImplementedException
        End Function

        Public Function GetFormat(formatType As Type) As Object Implements IFormatProvider.GetFormat

            If formatType Is GetType(ICustomFormatter) Then
                Return Me
            End If
            Return Nothing
        End Function
    End Class

    Public Structure factValue
        Public value As Decimal
        Public rawString As String
        Public formattedValue As String
        Public formattedValueByDecimals As String
    End Structure

End Class
