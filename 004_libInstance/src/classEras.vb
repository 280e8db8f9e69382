Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports libCommon.bitChecker
Imports libCommon
Imports clXBRL.moduleXbrlGeneral
Imports Humanizer
Imports System.Collections.Concurrent

Public Class classEras
    Public instance As classInstance 'definietly needs a parent
    Public rootEras As New List(Of classEra)

    'a dictionary of all eras by their id
    Public dicEras As New Dictionary(Of String, classEra)

    Public Property xElement As XElement
        Get
            ' Only rootEras are written, with children nested inside each era's element, so an era
            ' present only in dicEras is not saved.
            Dim xe As New XElement(applicationNamespace + "eras")
            xe.Add(rootEras.Select(Function(era) era.xElement))
            Return xe
        End Get
        Set(value As XElement)
            If IsNothing(value) Then
                rootEras = New List(Of classEra)
            Else
                ' Each classEra built from XML registers itself and its children in dicEras while
                ' it is constructed. The rebuild below then replaces that dictionary with one
                ' taken from the tree.
                rootEras = value.Elements(applicationNamespace + "era").Select(Function(xeRootEra) New classEra(Me, xeRootEra)).ToList
            End If

            'and we're done
            refreshDicEras()
        End Set
    End Property

    Public Event eraChanged As EventHandler(Of classEra)
    Public Event eraSelected As EventHandler(Of classEra)
    Public Event eraCheckedChanged As EventHandler(Of Boolean)

    Public Sub New(instance As classInstance, newXelement As XElement)
        Me.instance = instance
        Me.xElement = newXelement
    End Sub

    Public Sub New(instance As classInstance, xbrl As clXBRL.classXbrl)
        Me.instance = instance
        ' instance must be set first, because eras created during load without an id get one from
        ' instance.entity through getEraId.
        load(xbrl)
    End Sub

#Region "add and remove"
    Public Sub add(ByRef era As classEra)
        ' Dictionary.Add throws when the id is already present.
        dicEras.Add(era.id, era)
    End Sub

#End Region

    ''' <summary>
    ''' Refreshes the dictionary of eras
    ''' </summary>
    Public Sub refreshDicEras()
        ' ToDictionary throws ArgumentException when two eras anywhere in the tree share an id, so
        ' ids must be unique across all levels. An era reachable only through dicEras, such as a
        ' forever era added by checkForForeverEra, drops out in this rebuild.
        dicEras = getEras.ToDictionary(Function(x) x.id, Function(x) x)
    End Sub

    Public Function getEras() As List(Of classEra)
        Dim l As New List(Of classEra)
        For Each rootEra In rootEras
            getEras(l, rootEra)
        Next
        Return l
    End Function

    Private Sub getEras(ByRef l As List(Of classEra), era As classEra)
        l.Add(era)
        If Not IsNothing(era.children) Then
            For Each child In era.children
                getEras(l, child)
            Next
        End If
    End Sub

    'this may be invoked by the projects constructor or after a load. At that point, there may or may not surely be entities. When they are added, the class will make sure that
    'forever is not included in the allowable entity eras.
    Public Sub checkForForeverEra()
        'if there is no forever era, add it back in
        Dim forever As classEra = Nothing
        ' The forever era is put only into dicEras here, not into rootEras.
        If Not tryGetEra(forever, "forever") Then

            Dim datePair As New classDatePair(New DateTime?, New DateTime?, isInstantK:=False)
            forever = New classEra(Me, datePair, "forever")
            dicEras.Add(forever.id, forever)
        End If

    End Sub

    Public Sub clearFactCounts()
        ' Children are reached both from dicEras and through the recursion; setting 0 twice does
        ' no harm.
        clearFactCounts(dicEras.Values.ToList)
    End Sub

    Public Sub clearFactCounts(eras As IEnumerable(Of classEra))
        If Not IsNothing(eras) Then
            For Each era In eras
                era.factCount = 0
                clearFactCounts(era.children)
            Next
        End If
    End Sub

    'used to load up the eras from an xbrl. Corrects the hierarchy to a six root system
    Public Sub load(xbrl As clXBRL.classXbrl)

        'first, get each context
        'dim el assh2les likt elu haw that woudl create context duplicates on load
        Dim l = (From context In xbrl.dicContexts.Values Select New classDatePair(context.period.startDate, context.period.endDate, False)).Distinct()

        'second, create the eras
        dicEras = New Dictionary(Of String, classEra)

        'create all of the fiscal years first, since they determine the length of the reporting periods
        For Each era In (From dp In l Where dp.periodType = enumPeriodType.instant)
            ' The date-pair constructor copies the end date into a missing start date, so each
            ' instant era has start = end. Instants come first so their end dates can screen the
            ' durations below.
            Dim _era As New classEra(Me, era)

            dicEras.Add(_era.id, _era)
        Next

        'now get all of the other eras that are read as no span

        'create the era dictionary
        'tricky here since you can have two eras with only an enddate (but not start date) Both would evaluate to equal because equality for that object 
        'is bases solely on its startdate and end date (not strictly just the enddate). In this case, we need to remove all but one of them. That onley matters
        'in the case of eras starting from cia. In that case, we wish to remove all of the eras that only have enddate and a null startdate and retain only the longest and the forever
        'so as to preserve a satisfactory root structure. 
        Dim fyEndDates = (From x In dicEras.Values Select x.endDate).Distinct.ToList
        For Each era In (From x In l Where x.periodType = enumPeriodType.duration)
            ' A duration is skipped whenever an instant era already ends on the same date. Only
            ' durations with an unmatched end date become eras.
            If Not fyEndDates.Contains(era.endDate) Then
                Dim _era As New classEra(Me, era)

                'and make sure that it is in our dictionary of eras
                dicEras.Add(_era.id, _era)
            End If
        Next


        'now rework the hierarchy
        'what i am going to do here is to put all eras in the first layer which hange not been caught up into a fiscal year

        'first, exclude any eras that are not reporting periods (the may be fiscal years or children eras already collected or the forever era
        Dim eraDic = (From era In dicEras.Values
                      Select New With {.era = era, .datePair = New classDatePair(era.startDate, era.endDate, isInstantK:=False)}).ToDictionary(Function(x) x.datePair, Function(x) x.era)
        ' eraDic above is keyed by date pair, and ToDictionary throws if two eras give equal
        ' pairs. Eras still left in it after this loop are the candidates for forever.
        Dim fyEndDatePairs As List(Of classDatePair) = Nothing
        If tryGetFiscalYearEndDatePairs(fyEndDatePairs, xbrl) Then
            For Each fyEndDatePair In fyEndDatePairs

                'now extract all of tghe childen for this very era
                Dim fyEndDatePairK = New classDatePair(fyEndDatePair.startDate, fyEndDatePair.endDate, isInstantK:=False)
                Dim fiscalYear As classEra = Nothing
                ' A fiscal year that already exists as an era is taken out of eraDic so it neither
                ' becomes its own child nor lands under forever. Otherwise a new era is made and
                ' registered.
                If eraDic.TryGetValue(fyEndDatePairK, fiscalYear) Then
                    eraDic.Remove(fyEndDatePairK)
                Else
                    fiscalYear = New classEra(Me, Nothing, fyEndDatePairK.startDate, fyEndDatePairK.endDate, False, False)
                    dicEras.Add(fiscalYear.id, fiscalYear)
                End If
                ' Children stay in eraDic; only the parent set here keeps them out of forever's
                ' children below.
                fiscalYear.children = (From eraK In eraDic.Values Where fiscalYear.contains(eraK)).ToList
                For Each child In fiscalYear.children
                    child.parent = fiscalYear
                Next
                ' rootEras is not cleared in load; it is empty only because load runs from the
                ' constructor.
                rootEras.Add(fiscalYear)

            Next
        End If

        'eraDic since sorte dictionaries are so limited in scope, the eras still in this dictionary do not have parents. They need to find a home. Their home is the forever era
        'make sure that the forever era is in the dictionary we have created and then add any eras remaing in the eraDic to it as children
        Dim datePair As New classDatePair(New DateTime?, New DateTime?, isInstantK:=False)
        Dim forever As classEra = Nothing
        ' A forever era is reused only if the XBRL already gave one with no start and no end date.
        ' Otherwise one is created with the fixed id "forever".
        If Not eraDic.TryGetValue(datePair, forever) Then
            forever = New classEra(Me, datePair, "forever")
            dicEras.Add(forever.id, forever)
        End If

        'the children of forever now are all eras that aren't under a fiscal year or a sibling of forever. Not all of these are necessarily non-instant
        ' A forever era the XBRL gave is still in eraDic, and is not its own child.
        forever.children = (From _era In eraDic.Values Where _era.parent Is Nothing AndAlso _era IsNot forever AndAlso Not rootEras.Contains(_era)).ToList
        For Each child In forever.children
            child.parent = forever
        Next

        rootEras.Add(forever)

        'sort the instance eras
        sort()

        'finally, all of the known titles will ned to be refreshed
        For Each era In dicEras.Values
            ' refreshTitles keeps any stored title and fills only empty ones from dates and
            ' parent. It must run after the hierarchy is built, since guessed titles depend on the
            ' parent.
            era.refreshTitles()
        Next

    End Sub

    Public Sub onEraSelected(era As classEra)
        RaiseEvent eraSelected(Me, era)
    End Sub

    Public Sub onCheckedChanged(era As classEras.classEra, e As Boolean)
        ' The era is raised as sender, not this collection.
        RaiseEvent eraCheckedChanged(era, e)
    End Sub

    Public Function tryGetEra(ByRef era As classEra, id As String) As Boolean
        Return dicEras.TryGetValue(id, era)
    End Function

    Public Function getEra(id As String) As classEra
        ' Returns Nothing for an unknown id.
        Dim era As classEra = Nothing
        dicEras.TryGetValue(id, era)
        Return era
    End Function

    Public Function getEraId() As String

        'this function cannot be called if era has already been added to the dictionary
        Dim candidId As String
        Dim i As Integer = 0
        Do
            ' The counter grows until the entity yields an id not yet in dicEras.
            candidId = instance.entity.getUniqueIdentifier("era", "", i)
            If Not dicEras.ContainsKey(candidId) Then
                Exit Do
            End If
            i += 1
        Loop
        getEraId = candidId
    End Function

    'try to find a root era that would bound subsequent eras (before or after)
    'if either a root era cannot be found or that the dates can be overlapped by new root eras, for example
    'a period that starts in 2019 and end on the balnce sheet data 2018 or a sill even older era like 2017, 2016...
    'then a new bounding era will be required as you cannot have overlapping root eras
    Public Function tryGetRootEraBounding(ByRef boundingEra As classEra, era As classEra, Optional before As Boolean = True) As Boolean
        Dim b As Boolean
        ' Only root eras have neighbours. An era with a parent gives False and leaves boundingEra
        ' untouched.
        If Not IsNothing(era.parent) Then
            b = False
        Else

            'this is expensive, make it lomg if necessary but there should be a way of finding it frokm the root list
            'if the root eras are not sorted than this won't work but they should always be sorted on the main instance
            Dim ix = rootEras.IndexOf(era)
            ' With ascending fiscal years the earlier neighbour sits at index - 1; with
            ' descending, the default, it sits at index + 1. Example: descending and before = True
            ' give offset +1, so ix 2 looks at rootEras(3).
            Dim offset As Integer = CInt(IIf(user.settings.getBoolean("sortFiscalYearsAscending", False), 1, -1))
            If before Then offset = -offset
            Dim jX = ix + offset

            If Not between(jX, 0, rootEras.Count - 1) Then
                b = False
            Else
                ' boundingEra is assigned even when False is returned for an instant neighbour, so
                ' read it only after a True result.
                boundingEra = rootEras(jX)

                'even if its a valid root era, will still always reutrn false if the bounding era is instant. Noaving out an extra instant era seems pointless...
                b = boundingEra.periodSpan <> enumPeriodSpan.moment
            End If
        End If
        Return b
    End Function

#Region "sort"
    Public Sub sort()
        sort(rootEras)

    End Sub

    ''' <summary>
    ''' The values are bit flags combined with Or: fiscal-year order takes 1 or 2, period order
    ''' takes 4 or 8.
    ''' </summary>
    Public Enum enumSortOrder
        none
        sortFiscalYearsDescending
        sortFiscalYearsAscending

        sortPeriodsDescending = 4
        sortPeriodsAscending = 8
    End Enum

    Public Function eraSortOrderFromUserSetting() As enumSortOrder
        Dim eraSortOrder As enumSortOrder = enumSortOrder.none

        'get the small value of the sorting mode (periods are duirations, fiscal years are instants
        If user.settings.getBoolean("sortFiscalYearsAscending", False) Then
            eraSortOrder = eraSortOrder Or enumSortOrder.sortFiscalYearsAscending
        Else
            eraSortOrder = eraSortOrder Or enumSortOrder.sortFiscalYearsDescending
        End If

        If user.settings.getBoolean("sortPeriodsAscending", True) Then
            eraSortOrder = eraSortOrder Or enumSortOrder.sortPeriodsAscending
        Else
            eraSortOrder = eraSortOrder Or enumSortOrder.sortPeriodsDescending
        End If

        ' With both settings at their defaults the result is sortFiscalYearsDescending Or
        ' sortPeriodsAscending, that is 1 Or 8 = 9.
        eraSortOrderFromUserSetting = eraSortOrder
    End Function

    ''' <summary>
    ''' Children are sorted before their own list, depth first. List.Sort calls CompareTo and is not
    ''' stable, so eras that compare equal may change places.
    ''' </summary>
    Private Sub sort(eras As List(Of classEra))
        If Not IsNothing(eras) Then
            For Each era In eras
                Console.WriteLine("sorting:{0}", era.ToString)
                sort(era.children)
            Next
            eras.Sort()
        End If
    End Sub

    Public Function getStats(Optional detailed As Boolean = False) As Xml.Linq.XElement
        Dim xeStats As New XElement("eras", New XAttribute("rootEras", rootEras.Count), New XAttribute("count", dicEras.Count))
        If detailed Then
            For Each era In rootEras
                Dim children As Integer = 0
                If Not IsNothing(era.children) Then
                    children = era.children.Count
                End If
                Dim xeRoot As New XElement("root", New XAttribute("title", era.shortTitle), New XAttribute("children", children))

                If Not IsNothing(era.children) Then

                    For Each child In era.children
                        Dim xeChild As New XElement("child", New XAttribute("title", child.shortTitle))
                        xeRoot.Add(xeChild)
                    Next
                End If

                xeStats.Add(xeRoot)
            Next
        End If
        getStats = xeStats

    End Function


#End Region

    Public Class classEra
        Implements INotifyPropertyChanged
        Implements IComparable(Of classEra)

        Public eras As classEras

        Public factCount As Integer

        Public Property id As String

        Public Property startDate As DateTime?
            Get
                Return _startDate
            End Get
            Set(value As DateTime?)
                If Not Equals(_startDate, value) Then
                    _startDate = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _startDate As DateTime?
        Public Property endDate As DateTime?
            Get
                Return _endDate
            End Get
            Set(value As DateTime?)
                If Not Equals(_endDate, value) Then
                    _endDate = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _endDate As DateTime?

        Public Property isLocked As Boolean
            Get
                Return _isLocked
            End Get
            Set(value As Boolean)
                ' Events fire only on a real change. classWsEra relies on the isLocked event to
                ' relock its column.
                If _isLocked <> value Then
                    _isLocked = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _isLocked As Boolean

        Public Property isReconciled As Boolean
            Get
                Return _isReconciled
            End Get
            Set(value As Boolean)
                If _isReconciled <> value Then
                    _isReconciled = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _isReconciled As Boolean

        Public isDirtyContractTotals As Boolean = True
        Public isDirtyFactTotals As Boolean = True

        Public Property shortTitle As String
            Get
                Return _shortTitle
            End Get
            Set(value As String)
                If _shortTitle <> value Then
                    _shortTitle = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _shortTitle As String
        Public Property longTitle As String
            Get
                Return _longTitle
            End Get
            Set(value As String)
                If _longTitle <> value Then
                    _longTitle = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _longTitle As String
        Public Property columnTitle As String
            Get
                Return _columnTitle
            End Get
            Set(value As String)
                If _columnTitle <> value Then
                    _columnTitle = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _columnTitle As String
        Public Property description As String
            Get
                Return _description
            End Get
            Set(value As String)
                If _description <> value Then
                    _description = value
                    notifyPropertyChanged()
                End If
            End Set
        End Property
        Private _description As String

        Public children As List(Of classEra)
        Public Property parent As classEra


        Public ReadOnly Property periodSpan As enumPeriodSpan
            Get
                Return guessPeriodSpan(startDate, endDate)
            End Get
        End Property


        Public ReadOnly Property isFiscalYear As Boolean
            Get
                ' Any era without a parent, other than forever, counts as a fiscal year, instants
                ' included.
                Return Not isForever() AndAlso IsNothing(parent)
            End Get
        End Property

        'return another classEra object if this is not a fiscal year or another classEra opbject. If it is a fiscal year, retutrn a reference to myself
        Public ReadOnly Property fiscalYear As classEra
            Get
                ' For an era under forever this returns forever.
                If isFiscalYear Then
                    Return Me
                Else
                    Return parent
                End If
            End Get
        End Property

#Region "treeview and clone"

        Public Property xElement As XElement
            Get
                Dim xe As New XElement(applicationNamespace + "era")
                xmlSetAttributeString(xe, applicationNamespace + "id", id, "")
                xmlSetAttributeDate(xe, applicationNamespace + "startDate", startDate)
                xmlSetAttributeDate(xe, applicationNamespace + "endDate", endDate)
                xmlSetAttributeBoolean(xe, applicationNamespace + "isLocked", isLocked, False)
                xmlSetAttributeBoolean(xe, applicationNamespace + "isReconciled", isReconciled, False)
                xmlSetAttributeString(xe, applicationNamespace + "shortTitle", shortTitle, "")
                xmlSetAttributeString(xe, applicationNamespace + "longTitle", longTitle, "")
                xmlSetAttributeString(xe, applicationNamespace + "columnTitle", columnTitle, "")
                xmlSetAttributeString(xe, applicationNamespace + "description", description, "")
                If Not IsNothing(children) Then
                    xe.Add(children.Select(Function(child) child.xElement))
                End If
                Return xe
            End Get
            Set(value As XElement)
                id = xmlGetAttributeString(value.Attribute(applicationNamespace + "id"), "")
                startDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + "startDate"), Nothing)
                endDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + "endDate"), Nothing)
                isLocked = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + "isLocked"), False)
                isReconciled = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + "isReconciled"), False)
                shortTitle = xmlGetAttributeString(value.Attribute(applicationNamespace + "shortTitle"), "")
                longTitle = xmlGetAttributeString(value.Attribute(applicationNamespace + "longTitle"), "")
                columnTitle = xmlGetAttributeString(value.Attribute(applicationNamespace + "columnTitle"), "")
                description = xmlGetAttributeString(value.Attribute(applicationNamespace + "description"), "")
                children = value.Elements(applicationNamespace + "era").Select(Function(xeChild) New classEra(eras, xeChild) With {.parent = Me}).ToList
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New(newEras As classEras, newXElement As XElement)
            ' eras must be set before the xElement setter runs, because child eras are built from
            ' it and each registers through eras.add.
            eras = newEras
            Me.xElement = newXElement
            ' dicEras.Add throws on a duplicate id, so XML holding two eras with the same id fails
            ' here.
            eras.add(Me)
        End Sub

        Public Sub New(newEras As classEras, datePair As classDatePair, Optional id As String = Nothing)
            eras = newEras
            ' An id is generated only when none is given; passing "forever" fixes the id of the
            ' forever era.
            If String.IsNullOrEmpty(id) Then id = eras.getEraId()
            Me.id = id

            'with an instant, you get both the start and end date but the enddate may be null
            If IsNothing(datePair.startDate) Then
                ' An instant pair may carry only an end date; the start is then copied from it,
                ' giving start = end.
                Me.startDate = datePair.endDate
            Else
                Me.startDate = datePair.startDate
            End If
            Me.endDate = datePair.endDate
        End Sub

        ''' <summary>
        ''' This constructor writes the backing fields directly, so no PropertyChanged is raised
        ''' while an era is built, and the era is not added to dicEras.
        ''' </summary>
        Public Sub New(eras As classEras, Optional id As String = Nothing, Optional startDate? As DateTime = Nothing, Optional endDate? As DateTime = Nothing, Optional isLocked As Boolean = False, Optional isReconciled As Boolean = False, Optional shortTitle As String = "", Optional longTitle As String = "", Optional columnTitle As String = "", Optional description As String = "")
            Me.eras = eras
            If String.IsNullOrEmpty(id) Then
                _id = eras.getEraId()
            Else
                _id = id
            End If
            _startDate = startDate
            _endDate = endDate
            _isLocked = isLocked
            _isReconciled = isReconciled
            _shortTitle = shortTitle
            _longTitle = longTitle
            _columnTitle = columnTitle
            _description = description

        End Sub

        ''' <summary>
        ''' The clone shares id and parent with the source but has no children and is not registered
        ''' in dicEras.
        ''' </summary>
        Public Function shallowClone() As classEra
            Dim newEra As New classEra(eras, id, startDate, endDate, isLocked, isReconciled, shortTitle, longTitle, columnTitle, description)
            newEra.parent = parent
            shallowClone = newEra
        End Function

        Public Sub update(era As classEra)
            eras = era.eras
            id = era.id
            startDate = era.startDate
            endDate = era.endDate
            isLocked = era.isLocked
            shortTitle = era.shortTitle
            longTitle = era.longTitle
            columnTitle = era.columnTitle
            description = era.description
        End Sub

        Public Function contains(child As classEra) As Boolean
            contains = classEra.contains(Me, child)
        End Function

        Public Function isForever() As Boolean
            Return IsNothing(startDate) AndAlso IsNothing(endDate)
        End Function

        Public Shared Function contains(parent As classEra, child As classEra) As Boolean
            'a child can never be its own parent and likewise with structured class eras, the parent era is never an instant

            If parent Is child Then
                Return False
            ElseIf parent.isForever() Then
                ' Forever contains every era except itself, since the reference check above runs
                ' first.
                contains = True
            Else
                Dim datePairParent As New classDatePair(parent.startDate, parent.endDate, isInstantK:=False)
                Dim datePairChild As New classDatePair(child.startDate, child.endDate, isInstantK:=False)
                Return datePairParent.contains(datePairChild)
            End If
        End Function

#End Region

#Region "title"

        ''' <summary>
        ''' Titles go to the backing fields, so no PropertyChanged is raised for them.
        ''' </summary>
        Public Sub refreshTitles()
            _shortTitle = getShortTitle()
            _longTitle = getLongTitle()
            _columnTitle = getColumnTitle()
        End Sub

        Public Function getShortTitle() As String
            ' An empty stored title means none was set, and the title is then guessed afresh on
            ' each call.
            If String.IsNullOrEmpty(_shortTitle) Then
                Return guessEraTitle(Me, True)
            Else
                Return _shortTitle
            End If
        End Function

        Public Function getLongTitle() As String
            If String.IsNullOrEmpty(_longTitle) Then
                'should really be able to see if it is the only one of its kind and if so, call it balance sheet rather than all the rest of this nonsense
                Return guessEraTitle(Me, False)
            Else
                Return _longTitle
            End If
        End Function

        Public Function getColumnTitle() As String
            If String.IsNullOrEmpty(_columnTitle) Then
                Return guessEraTitle(Me, False, True)
            Else
                Return _columnTitle
            End If
        End Function

        Private Shared Function tryGetDateIndexAndCount(era As classEra, ByRef dateIndex As Integer, ByRef dateCount As Integer) As Boolean
            ' Without a parent there is nothing to count from, so no index or count is given.
            If era.parent Is Nothing Then
                Return False
            End If

            Dim intervalSteps As Integer
            Dim toleranceDays As Integer
            Dim interval As DateInterval
            Dim dateStart As DateTime

            'compute the period's number of days
            Dim numberOfDays As Integer
            If Not era.parent.isForever Then numberOfDays = (era.parent.endDate - era.parent.startDate).Value.Days + 1

            'based on the period in days, determine the era length in days and the precision of that era start. Naturally, era start tolerance should be less than the era length
            Select Case era.periodSpan

                ' intervalSteps is counted in the unit held in interval, not in days. toleranceDays
                ' is the full width of the match window around each step.
                Case enumPeriodSpan.half
                    intervalSteps = 6
                    toleranceDays = 30
                    interval = DateInterval.Month
                Case enumPeriodSpan.tertile
                    intervalSteps = 4
                    toleranceDays = 20
                    interval = DateInterval.Month
                Case enumPeriodSpan.quarter
                    intervalSteps = 3
                    toleranceDays = 18
                    interval = DateInterval.Month
                Case enumPeriodSpan.month
                    intervalSteps = 1
                    toleranceDays = 12
                    interval = DateInterval.Month

                Case enumPeriodSpan.week
                    intervalSteps = 1
                    toleranceDays = 4
                    interval = DateInterval.WeekOfYear

                Case enumPeriodSpan.day
                    ' Adjustments are counted in days, not steps. dateIndex is the day of the
                    ' parent on which the era ends, and dateCount is the era's length in days. For
                    ' a one-day era on Dec 31, under a parent starting Jan 1 of a 365-day year,
                    ' that gives 365 and 1. A forever parent gives dateIndex 1.
                    dateIndex = If(era.parent.isForever, 1, CInt((era.endDate - era.parent.startDate).Value.Days + 1))
                    dateCount = CInt((era.endDate - era.startDate).Value.Days + 1)
                    Return True
                Case Else
                    Return False
            End Select

            'if the requesting era has is either forever or a instant parent, the algorithm works a tat differently
            'because there is no phase or axix on which to rely and a instant parent has no concept of time
            If era.parent.isForever Then
                ' A forever parent has no start date, so the era's own start is the anchor and the
                ' era always takes the length branch.
                dateStart = era.startDate.Value
            Else
                dateStart = era.parent.startDate.Value
            End If
            dateIndex = 1
            dateCount = 1
            ' An era starting on the anchor date measures its length: dateCount is the number of
            ' steps until the end date falls in the window. Monthly example, anchor Jan 1, era
            ' ending Mar 31: the windows are Feb 1, Mar 1 and Apr 1, each ±6 days. Only Apr 1 (Mar
            ' 26 to Apr 7) holds Mar 31, so dateCount is 3.
            If era.startDate = dateStart Then
                'let's first start by seeing which date, at a count level, it matches
                Do
                    ' The window for step n is anchor + n * intervalSteps units, widened by half of
                    ' toleranceDays on each side; for weekly that is ±2 days. The windows only
                    ' move forward, so a date earlier than the current window can never match and
                    ' the search ends False.
                    Dim toleranceStart As Date = DateAdd(interval, dateCount * intervalSteps, dateStart)
                    Dim toleranceStartL As Date = DateAdd(DateInterval.Day, -toleranceDays / 2, toleranceStart)
                    Dim toleranceStartH As Date = DateAdd(DateInterval.Day, toleranceDays / 2, toleranceStart)
                    If between(CDate(era.endDate), toleranceStartL, toleranceStartH) Then
                        Return True
                    ElseIf era.endDate < toleranceStartL Then
                        Return False
                    End If
                    dateCount += 1
                Loop
            Else
                ' Otherwise the loop finds which step boundary the era starts on. Monthly example,
                ' anchor Jan 1, era starting Feb 1: the first window is Feb 1 ±6 days. dateIndex
                ' is raised to 2 before the test, so the era is the second month.
                Do
                    Dim toleranceStart As Date = DateAdd(interval, dateIndex * intervalSteps, dateStart)
                    Dim toleranceStartL As Date = DateAdd(DateInterval.Day, -toleranceDays / 2, toleranceStart)
                    Dim toleranceStartH As Date = DateAdd(DateInterval.Day, toleranceDays / 2, toleranceStart)

                    dateIndex += 1
                    If between(CDate(era.startDate), toleranceStartL, toleranceStartH) Then
                        Return True
                    ElseIf era.startDate < toleranceStartL Then
                        Return False
                    End If
                Loop
            End If
        End Function

        ''' <summary>
        ''' Takes an era and compares it to other eras to come up with a reasonable guess based on the constructor's parent
        ''' </summary>
        ''' <param name="era"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function guessEraTitle(era As classEra, Optional terse As Boolean = False, Optional multiLine As Boolean = False) As String

            Dim dateIndex As Integer
            Dim dateCount As Integer
            Dim s As String

            'basic period title
            Dim commaending As String = ""
            Dim periodSpanTitle As String = getPeriodSpanTitle(era, terse)

            'is this guy gotta parent or am i looking for it in a fiscal year?
            Dim isTopLevel As Boolean = era.parent Is Nothing OrElse era.parent.isForever
            ' isTopLevel is True when there is no parent or the parent is forever. The span is then
            ' measured from the era's own start, otherwise from the parent's start.
            Dim startDateR As DateTime? 'reporting start date
            Dim span As String = ""
            Dim cycle As String = ""
            If IsNothing(era.startDate) AndAlso IsNothing(era.endDate) Then
                Return "Forever"
            Else
                ' ToShortDateString follows the current culture, so titles differ between
                ' machines.
                If Not IsNothing(era.endDate) Then commaending = "_" & CDate(era.endDate).ToShortDateString

                If isTopLevel Then
                    startDateR = era.startDate
                Else
                    startDateR = era.parent.startDate
                End If

                'first get the span - the actual time diffence in numeric terms
                Dim spanLength As Integer = (era.endDate - startDateR).Value.Days

                '7.30.19 - if the era has no parent then no cycle title can be extracted
                If era.parent Is Nothing Then
                    Select Case era.periodSpan
                        Case enumPeriodSpan.moment
                            s = periodSpanTitle
                        Case enumPeriodSpan.unknown
                            s = periodSpanTitle & commaending
                        Case Else
                            s = periodSpanTitle & " " & spanLength.ToString & commaending
                    End Select
                ElseIf tryGetDateIndexAndCount(era, dateIndex, dateCount) Then
                    If dateCount > 1 Or isTopLevel Then
                        If terse Then
                            span = dateCount.ToString & "_"
                        Else
                            ' Humanizer spells the count: 3 becomes "three", capitalised below.
                            ' The terse form keeps the digits.
                            span = dateCount.ToWords & "_"
                        End If
                        If dateCount > 1 Then
                            periodSpanTitle = periodSpanTitle.Pluralize
                        End If
                        span = uppercaseFirstLetter(span)
                    Else
                        If terse Then
                            cycle = dateIndex.ToString & "_"
                        Else
                            ' For a single step the position is shown instead. dateIndex 2 gives
                            ' "Second" in the long form; the terse form puts "2" after the span
                            ' title.
                            span = uppercaseFirstLetter(dateIndex.ToOrdinalWords) & "_"
                        End If
                    End If
                Else
                    ' When no index or count can be derived, the title shows "?" or "Unknown" in
                    ' its place.
                    If terse Then
                        span = "?_"
                    Else
                        span = "Unknown_"
                    End If
                End If
                Dim endDate As String = ""
                If terse Then
                    endDate = "_" & CDate(era.endDate).ToShortDateString
                Else
                    endDate = "_Ending_" & CDate(era.endDate).ToShortDateString
                End If
                ' Underscores mark word breaks. They become line breaks for multiLine column
                ' titles and spaces otherwise.
                s = span & periodSpanTitle & cycle & endDate

                If multiLine Then
                    s = s.Replace("_", vbCrLf)
                Else
                    s = s.Replace("_", " ")
                End If

                Return s
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing when this era has no start date.
        ''' </summary>
        Public Function getAvailableStartDate(periodSpan As enumPeriodSpan) As DateTime?

            Dim d As DateTime? = Nothing

            'see if i have any periods of the requested type in me
            If Not IsNothing(startDate) Then

                d = startDate
                Dim dInstantt = DateAdd(DateInterval.Day, -1, CDate(startDate))
                If Not IsNothing(children) Then
                    Dim d1 = startDate
                    For Each child In (From c In children Where c.periodSpan = periodSpan).OrderBy(Function(c) c.startDate)
                        If d1 < child.startDate Then
                            d = d1
                            Exit For
                        Else
                            d1 = DateAdd(DateInterval.Day, 1, CDate(child.endDate))
                            d = d1
                        End If
                    Next
                End If
            End If

            Return d
        End Function

#End Region

#Region "standard object and events"

        Public Function getToolTip() As String
            Dim nvccToolTip As New List(Of (Name As String, Value As String))
            If IsNothing(startDate) Then
                If IsNothing(endDate) Then
                    nvccToolTip.Add(("Period", "Forever"))
                Else
                    nvccToolTip.Add(("Date ", endDate.Value.ToShortDateString))
                End If
            ElseIf Equals(startDate, endDate) Then
                nvccToolTip.Add(("Date ", startDate.Value.ToShortDateString))
            Else
                nvccToolTip.Add(("Start date ", startDate.Value.ToShortDateString))
                nvccToolTip.Add(("End date ", endDate.Value.ToShortDateString))
            End If
            nvccToolTip.Add(("Span ", uppercaseFirstLetter(periodSpan.ToString)))
            nvccToolTip.Add(("Fact count ", factCount.ToString))
            Dim state As String = Nothing
            If isLocked Then state &= "locked'"
            Return tooltips.getToolTipText(getLongTitle, Nothing, nvccToolTip.ToArray, Nothing, "info", state)
        End Function

        Private Sub notifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Equality looks only at the two dates; id, titles and lock state are ignored.
        ''' List.Contains, IndexOf and the Equals guards elsewhere therefore match eras by dates.
        ''' obj must be a classEra.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim era As classEra = obj
            Return Equals(startDate, era.startDate) AndAlso Equals(endDate, era.endDate)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' For an instant (start = end) the two hashes cancel to 0, so all instant eras share
            ' one hash code.
            Return startDate.GetHashCode Xor endDate.GetHashCode
        End Function

        Public Overloads Shared Function GetHashCode(era As classEra) As Integer
            If era Is Nothing Then Return 0
            Return era.startDate.GetHashCode Xor era.endDate.GetHashCode
        End Function

        ''' <summary>
        ''' This hash uses the end date alone, so eras sharing an end date hash alike whatever their
        ''' start.
        ''' </summary>
        Public Function getHashCodeLoose() As Integer
            Return endDate.GetHashCode
        End Function

        Public Shared Function getHashCodeLoose(era As classEra) As Integer
            If era Is Nothing Then Return 0
            Return era.endDate.GetHashCode
        End Function

        Public Function CompareTo(other As classEra) As Integer Implements IComparable(Of classEra).CompareTo

            'if this is a fiscal year and other is not, then invert the compare
            'return a different evaluation depending onj whether the era is a parent or a child
            Dim comparisonResult As Integer = compare(Me, other)

            ' The setting is read on every comparison. With the default False, comparisons
            ' involving a fiscal year are reversed, so fiscal years sort newest first.
            Dim fiscalYearAscending As Boolean = user.settings.getBoolean("sortFiscalYearsAscending", False)
            If isFiscalYear Then
                If Not fiscalYearAscending Then
                    comparisonResult = -comparisonResult
                End If
            ElseIf other.isFiscalYear Then
                If Not fiscalYearAscending Then
                    comparisonResult = -comparisonResult
                End If
            End If

            Return comparisonResult

        End Function

        ''' <summary>
        ''' Both eras are compared as date pairs with isInstantK False.
        ''' </summary>
        Public Shared Function compare(xEra As classEra, yEra As classEra) As Integer
            Dim xDatePair As New classDatePair(xEra.startDate, xEra.endDate, isInstantK:=False)
            Dim yDatePair As New classDatePair(yEra.startDate, yEra.endDate, isInstantK:=False)
            Return xDatePair.CompareTo(yDatePair)
        End Function

        Public Overrides Function ToString() As String
            If user.settings.getBoolean("erasTitlesTerse", False) Then
                Return getShortTitle()
            Else
                Return getLongTitle()
            End If
        End Function

#End Region

        Public Function tryGetInstantStart(ByRef d As DateTime?) As Boolean
            If IsNothing(startDate) Then
                d = endDate
            Else
                d = startDate
            End If
            tryGetInstantStart = Not IsNothing(d)
        End Function

        Public Function tryGetInstantEnd(ByRef d As DateTime?) As Boolean
            If IsNothing(endDate) Then
                d = startDate
            Else
                d = endDate
            End If
            tryGetInstantEnd = Not IsNothing(d)
        End Function

    End Class

    Public Class classWsEra
        Inherits classWsColumn

        Private statement As classStatements.classStatement

        Public Property era As classEra
            Get
                Return _era
            End Get
            Set(value As classEra)
                ' The guard uses classEra.Equals, so assigning a different era with the same dates
                ' keeps the current one and its handler. Otherwise the handler moves from the old
                ' era to the new one, so only the current era drives setLocks.
                If Not Equals(_era, value) Then
                    If _era IsNot Nothing Then RemoveHandler era.PropertyChanged, AddressOf era_propertyChanged
                    _era = value
                    If _era IsNot Nothing Then AddHandler era.PropertyChanged, AddressOf era_propertyChanged
                End If
            End Set
        End Property
        Private _era As classEra
        Public Overrides Property header() As String
            Get
                Return era.columnTitle
            End Get
            Set(value As String)
                era.columnTitle = value
            End Set
        End Property

        Public Property bcScenarios As bitChecker.classBitCheck
        Public Property bcSegments As bitChecker.classBitCheck

        'we remember the scanrios here because it is a pain in the butt to contstantly have to look them up in the instance
        'but when ever a new instance is, created, our idse are no longer valid so just look them up
        '8.7.23
        Public ReadOnly Property scenarios As List(Of clXBRL.classXbrlContext.classScenarios.classScenario)
            Get
                Dim l As New List(Of clXBRL.classXbrlContext.classScenarios.classScenario)

                Dim scenario As clXBRL.classXbrlContext.classScenarios.classScenario = Nothing
                ' The list is built fresh on each read from the bit indexes, and an index with no
                ' scenario in the current instance is skipped.
                For Each ix In _bcScenarios.getBitIndexes
                    If era.eras.instance.dicScenarios.TryGetValue(ix, scenario) Then
                        l.Add(scenario)
                    End If
                Next
                Return l
            End Get
        End Property

        'there will be special accomodation for origin columns
        'each column made when loading from this class will also need to save its time defintion (in spread, for each column they have at least a start and end date. But what about the forver column? We will need something that is the same
        Public Property xElement As Xml.Linq.XElement
            Get
                Dim xe As New XElement(applicationNamespace + "wsEra")
                getXAttributes(xe)
                Return xe
            End Get
            Set(value As Xml.Linq.XElement)
                ' A missing element leaves the column at its defaults.
                If IsNothing(value) Then
                Else
                    setXAttributes(value)
                End If
            End Set
        End Property

#Region "constructors"

        Public Sub New()
        End Sub

        Public Sub New(statement As classStatements.classStatement, Optional xElement As XElement = Nothing)
            Me.statement = statement
            Me.xElement = xElement
        End Sub

        Public Sub New(statement As classStatements.classStatement, era As classEra, newColumnIndex As Integer)
            Me.worksheet = statement
            Me.statement = statement
            Me.era = era
            columnIndex = newColumnIndex

            'and for the heck of it, make sure that the colum header cell location has the same value which now is the era
            statement.ws.ColumnHeader.Cells(0, columnIndex).Value = Me

        End Sub

        Public Function contains(fact As classFacts.classFact) As Boolean
            ' A fact without a start date is an instant and matches on the end date alone;
            ' otherwise both dates must match. Its scenarios and segments must also fall within
            ' this column's bit sets.
            If IsNothing(fact.startDate) Then
                Return Equals(era.endDate, fact.endDate) AndAlso bitChecker.classBitCheck.contains(bcScenarios, fact.bcScenarios) AndAlso bitChecker.classBitCheck.contains(bcSegments, fact.bcSegments)
            Else
                Return Equals(era.startDate, fact.startDate) AndAlso Equals(era.endDate, fact.endDate) AndAlso bitChecker.classBitCheck.contains(bcScenarios, fact.bcScenarios) AndAlso bitChecker.classBitCheck.contains(bcSegments, fact.bcSegments)
            End If
        End Function

#End Region


#Region "event handling"

        Private Sub era_propertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' Only a lock change acts; a column title change is accepted and ignored.
                Case NameOf(era.isLocked)
                    setLocks()
                Case NameOf(era.columnTitle)
            End Select
        End Sub

        Public Sub setLocks()

            'now see that any era locking is either gets thrown over to the spread cells if unlocked or else,
            'if locked, locks the entire thing so that no data entry is possible'
            Dim cell As FarPoint.Win.Spread.Cell = statement.ws.Cells(0, columnIndex, statement.ws.RowCount - 1, columnIndex)
            Dim lineItem As classLineItem = Nothing
            ' A locked era locks the whole column. An unlocked one hands each row back to its line
            ' item's lock; a row without a line item keeps the column's unlock.
            If era.isLocked Then
                cell.Locked = True
            Else
                cell.Locked = False
                For index = 0 To statement.ws.RowCount - 1
                    If statement.tryGetLineItem(lineItem, index) Then
                        statement.ws.Cells(index, columnIndex).Locked = lineItem.isLocked
                    Else
                        If Debugger.IsAttached Then Stop
                    End If
                Next
            End If
            ' The back colour applies to every locked cell, whichever branch locked it.
            cell.LockBackColor = Color.PaleGoldenrod
        End Sub

#End Region

#Region "wsBase overrides"

        Public Overrides Function getTooltip() As String
            Return era.getToolTip
        End Function

#End Region

    End Class

End Class
