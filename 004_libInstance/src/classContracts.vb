Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports libCommon

''' <summary>
''' The contracts of an instance. Each contract keeps its figures per fiscal year
''' (classFiscalYearData) and per era (classEraData); the era data of all contracts is held in
''' dicEraData. The view wrappers classContractInProgress and classCompletedContract read and write
''' these figures and calculate the derived ones into the era data.
''' </summary>
Public Class classContracts

    ''' <summary>
    ''' Read through overUnderBillingsForceValue; it also decides whether the era data element
    ''' writes the two over/under billing figures.
    ''' </summary>
    Public Enum enumCombinedOpenContractBillingOption
        noForce
        forceCostsAndEarningsInExcessOfBillings
        forceBillingsInExcessOfCostAndEarnings
    End Enum

    ''' <summary>
    ''' The owning instance; Validate uses its entity and eras, and the fiscal year and era data
    ''' setters use its eras to resolve era ids.
    ''' </summary>
    Public instance As classInstance
    ''' <summary>
    ''' When True the adjustment columns (costs, billings and estimate adjustments) enter the
    ''' calculations.
    ''' </summary>
    Public useAdjustments As Boolean
    ''' <summary>
    ''' Every contract by its id.
    ''' </summary>
    Public dicContracts As New Dictionary(Of Integer, classContract)
    ''' <summary>
    ''' The era data of every contract, keyed by classEraData.key (contract id and era id).
    ''' </summary>
    Public dicEraData As New ConcurrentDictionary(Of String, classContract.classFiscalYearData.classEraData)

    ''' <summary>
    ''' Raised by tryUpdate and tryRemove; the record is the classContract added, updated or removed.
    ''' </summary>
    Public Event contractChanged(sender As Object, e As classRecordChangedEventArgs)

    ''' <summary>
    ''' Reads and writes the whole tree: each contract writes its fiscal years and each fiscal year
    ''' pulls its era data out of dicEraData.
    ''' </summary>
    Public Property xElement As XElement
        Get
            Dim xe As New XElement(applicationNamespace + "contracts")
            xmlSetAttributeBoolean(xe, applicationNamespace + NameOf(useAdjustments), useAdjustments)
            ' Ordering by id makes the written element independent of the dictionary's insertion
            ' order.
            xe.Add(dicContracts.Values.OrderBy(Function(c) c.id).Select(Function(c) c.xElement))
            Return xe
        End Get
        Set(value As XElement)
            ' Both dictionaries are replaced before reading, because the fiscal year readers write
            ' into this object's dicEraData while the loop runs; the era data of the old contracts
            ' is dropped.
            dicContracts = New Dictionary(Of Integer, classContract)
            dicEraData = New ConcurrentDictionary(Of String, classContract.classFiscalYearData.classEraData)
            ' A missing element gives an empty set of contracts.
            If IsNothing(value) Then Return
            ' This line comes after the Nothing check, so a Nothing element keeps the previous
            ' useAdjustments value.
            useAdjustments = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(useAdjustments)), False)
            For Each xeContract In value.Elements(applicationNamespace + "contract")
                ' The contract reads its id, its fiscal years and their era data from the element.
                Dim contract As New classContract(Me, xeContract)
                ' A contract whose id attribute is missing reads as 0 and gets the next free id;
                ' an id already read makes Dictionary.Add throw ArgumentException.
                add(contract, contract.id)
            Next
        End Set
    End Property

    Public Sub New(instance As classInstance, xe As XElement)
        Me.instance = instance
        ' Reading goes through the xElement setter, so Nothing gives an empty set of contracts.
        Me.xElement = xe
    End Sub

#Region "add, update and remove"

    ''' <summary>
    ''' Adds the contract under the given id; an id of 0 takes the next free id.
    ''' No event is raised.
    ''' </summary>
    Public Sub add(contract As classContract, id As Integer)
        ' The next id is one above the highest, so gaps are not refilled: with ids 1, 2 and 5 the
        ' new contract gets 6; an empty set starts at 1.
        If id = 0 Then id = If(dicContracts.Count = 0, 1, dicContracts.Keys.Max + 1)
        contract.id = id
        ' The back reference is set here, so a contract made with another contracts object belongs
        ' to this one from now on.
        contract.contracts = Me
        ' A nonzero id already in use makes Add throw ArgumentException.
        dicContracts.Add(id, contract)
    End Sub

    ''' <summary>
    ''' Applies an edit: a new record is added, a changed one updated and one marked remove is
    ''' removed. Returns False, changing nothing, when the edit has a critical error.
    ''' </summary>
    Public Function tryUpdate(editContract As classEditContract) As Boolean
        If editContract.remove Then
            ' A new record marked remove was never stored, so it succeeds without change; removal
            ' is not validated.
            Return editContract.isNew OrElse tryRemove(editContract.contract.id)
        End If

        Dim errorLevel As enumRecordErrorLevel
        ' Only the level decides; the error flags returned are not used, and a warning does not
        ' stop the update.
        classContract.Validate(editContract, errorLevel)
        If errorLevel = enumRecordErrorLevel.critical Then Return False

        If editContract.isNew Then
            ' Made with no element, so it starts from the constructor defaults; copyTo fills in
            ' the edited values and add gives it an id.
            Dim contract As New classContract(Me, Nothing)
            editContract.copyTo(contract)
            add(contract, 0)
            ' From now on the edit refers to the stored contract, so a second call updates it.
            editContract.contract = contract
            ' Raised only after the contract is stored, so handlers can look it up by its id.
            RaiseEvent contractChanged(Me, New classRecordChangedEventArgs(contract, classRecordChangedEventArgs.enumChangeType.add))
        Else
            ' The stored contract is changed in place; its id, fiscal year data and era data stay
            ' as they are.
            editContract.copyTo(editContract.contract)
            RaiseEvent contractChanged(Me, New classRecordChangedEventArgs(editContract.contract, classRecordChangedEventArgs.enumChangeType.update))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes the contract with all its fiscal year and era data.
    ''' </summary>
    Public Function tryRemove(id As Integer) As Boolean
        Dim contract As classContract = Nothing
        ' An unknown id returns False and raises no event.
        If Not dicContracts.TryGetValue(id, contract) Then Return False

        dicContracts.Remove(id)
        ' Era data is matched to the contract by reference; ToList takes a snapshot so entries are
        ' removed outside the enumeration of the values.
        For Each eraData In dicEraData.Values.Where(Function(x) x.fiscalYearData.contract Is contract).ToList
            dicEraData.TryRemove(eraData.key, Nothing)
        Next
        ' The fiscal year data needs no separate step; it lives in the removed contract's own
        ' dictionary.
        RaiseEvent contractChanged(Me, New classRecordChangedEventArgs(contract, classRecordChangedEventArgs.enumChangeType.remove))
        Return True
    End Function

    ''' <summary>
    ''' One edit record per contract, for the contract list editor.
    ''' </summary>
    Public Function getEditContractList() As List(Of classEditContract)
        ' In dictionary enumeration order, not sorted; classEditContractComparitor sorts them by
        ' number.
        Return dicContracts.Values.Select(Function(c) New classEditContract(Me, c)).ToList
    End Function

    ''' <summary>
    ''' Applies every edit record whose state calls for an update (added, changed or removed).
    ''' </summary>
    Public Sub updateContracts(editContracts As List(Of classEditContract))
        For Each editContract In editContracts
            ' The result of tryUpdate is not checked, so a record with a critical error is left
            ' unapplied and the loop goes on.
            If recordStateUpdate(editContract.state) Then tryUpdate(editContract)
        Next
    End Sub

#End Region

#Region "contracts for an era"

    ''' <summary>
    ''' Gets the era data of the contract for the era, creating it (and the fiscal year data) when
    ''' the contract has none yet.
    ''' </summary>
    Friend Function getEraData(contract As classContract, era As classEras.classEra) As classContract.classFiscalYearData.classEraData
        Dim eraData As classContract.classFiscalYearData.classEraData = Nothing
        ' The key is "contract id|era id", as built by classEraData.getKey.
        If dicEraData.TryGetValue(classContract.classFiscalYearData.classEraData.getKey(contract, era), eraData) Then Return eraData

        ' Creates the fiscal year data as well when the contract has none for the era's fiscal
        ' year.
        Dim fiscalYearData = contract.getFiscalYearData(era)
        ' A new era data record starts from the contract's original estimated gross profit; the
        ' other entered figures are zero, the estimate type cost and the method costToCost.
        eraData = New classContract.classFiscalYearData.classEraData(era, fiscalYearData, estimatedGrossProfit:=contract.originalEstimatedGrossProfit)
        ' GetOrAdd returns the record already stored under the key when there is one, and this new
        ' one is then dropped.
        Return dicEraData.GetOrAdd(eraData.key, eraData)
    End Function

    ''' <summary>
    ''' The in-progress view of the contract for the era, not yet calculated. A status of none is
    ''' replaced by the contract's status for the era.
    ''' </summary>
    Public Function getContractInProgress(contract As classContract, era As classEras.classEra, status As classContract.enumStatus) As classContractInProgress
        ' Has a side effect: era data is created and stored when missing, so it is written out
        ' with the contracts from then on.
        Dim eraData = getEraData(contract, era)
        Dim contractInProgress As New classContractInProgress(contract, eraData.fiscalYearData, eraData)
        ' Callers that already know the status pass it in so it is not worked out twice.
        If status = classContract.enumStatus.none Then status = classContract.getStatus(contract, era)
        ' calc is not run here; getContractsInProgress calls it once its list is complete.
        contractInProgress.status = status
        Return contractInProgress
    End Function

    ''' <summary>
    ''' The completed view of the contract for the era, not yet calculated.
    ''' </summary>
    Public Function getCompletedContract(contract As classContract, era As classEras.classEra) As classCompletedContract
        Dim eraData = getEraData(contract, era)
        Return New classCompletedContract(contract, eraData.fiscalYearData, eraData)
    End Function

    ''' <summary>
    ''' The calculated contracts in progress at the end of the era, in id order. With
    ''' includeAwardedNotStarted the contracts awarded after awardedNotStartedAfter and up to
    ''' awardedNotStartedBefore, and not started by then, are included too.
    ''' </summary>
    Public Function getContractsInProgress(era As classEras.classEra, includeAwardedNotStarted As Boolean, awardedNotStartedAfter As Date, awardedNotStartedBefore As Date) As List(Of classContractInProgress)
        Dim contractsInProgress As New List(Of classContractInProgress)
        For Each contract In dicContracts.Values.OrderBy(Function(c) c.id)
            ' The status is taken for the period from the era's start to its end; see getStatus.
            Dim status = classContract.getStatus(contract, era)
            ' In progress means the started bit without the completed bit.
            If classContract.isInProgress(status) Then
                ' The status found is passed on, so getContractInProgress does not recompute it.
                contractsInProgress.Add(getContractInProgress(contract, era, status))
            ElseIf includeAwardedNotStarted AndAlso
                New classContractInProgress(contract, Nothing, Nothing).isAwardedNotStarted(awardedNotStartedAfter, awardedNotStartedBefore) Then
                ' The test reads only the contract's dates, so no era data is made for the others.
                contractsInProgress.Add(getContractInProgress(contract, era, classContract.enumStatus.received))
            End If
        Next
        ' Each view is calculated only after the list is complete; calc stores its results in the
        ' era data of the contract.
        For Each contractInProgress In contractsInProgress
            contractInProgress.calc()
        Next
        Return contractsInProgress
    End Function

    ''' <summary>
    ''' The calculated contracts completed within the era, in id order.
    ''' </summary>
    Public Function getCompletedContracts(era As classEras.classEra) As List(Of classCompletedContract)
        Dim completedContracts As New List(Of classCompletedContract)
        For Each contract In dicContracts.Values.OrderBy(Function(c) c.id)
            ' Completed within the era means completed by its end but not closed before its start.
            If classContract.isCompleted(classContract.getStatus(contract, era)) Then
                Dim completedContract = getCompletedContract(contract, era)
                ' Calculated here one by one, unlike getContractsInProgress, which calculates
                ' after collecting.
                completedContract.calc()
                completedContracts.Add(completedContract)
            End If
        Next
        Return completedContracts
    End Function

    Public Function getContractTotals(era As classEras.classEra) As classContractTotals.classTotals
        ' Only the era is handed over; the contracts are not passed.
        Return New classContractTotals.classTotals(era)
    End Function

    Public Function getContractInProgressTotals(era As classEras.classEra) As classContractInProgressTotals
        Return New classContractInProgressTotals(era)
    End Function

    Public Function getCompletedContractTotals(era As classEras.classEra) As classCompletedContractTotals
        Return New classCompletedContractTotals(era)
    End Function

#End Region

#Region "comparers"

    ''' <summary>
    ''' Compares the named property of two contract views, Nothing first; equal values fall back
    ''' to the contract number.
    ''' </summary>
    Private Shared Function compareProperty(x As classContractBase, y As classContractBase, sortPropertyName As String, sortAscending As Boolean) As Integer
        ' 0 means equal, and an equal pair falls back to the contract number below.
        Dim result As Integer = 0
        If Not String.IsNullOrEmpty(sortPropertyName) Then
            ' The property is found on x's runtime type by name; an unknown name gives Nothing and
            ' the sort falls back to the contract number alone.
            Dim pi = x.GetType.GetProperty(sortPropertyName)
            ' Comparer.Default puts Nothing before any value and throws ArgumentException for
            ' values that do not implement IComparable.
            If Not IsNothing(pi) Then result = Comparer.Default.Compare(pi.GetValue(x), pi.GetValue(y))
        End If
        ' Example: equal sort values with numbers "a10" and "A20" give a negative result, as the
        ' case is ignored.
        If result = 0 Then result = String.Compare(x.ContractNumber, y.ContractNumber, StringComparison.CurrentCultureIgnoreCase)
        ' Negating for a descending sort also reverses the contract number fallback.
        Return If(sortAscending, result, -result)
    End Function

    ''' <summary>
    ''' Sorts contracts in progress by sortPropertyName. With includeAwardedNotStarted the
    ''' contracts awarded but not started (within the awarded-not-started dates) follow all the
    ''' others.
    ''' </summary>
    Public Class classContractInProgressComparitor
        Implements IComparer(Of classContractInProgress)

        ''' <summary>
        ''' The default sort is by contract number, ascending.
        ''' </summary>
        Public Property sortPropertyName As String = NameOf(classContractBase.ContractNumber)
        Public Property sortAscending As Boolean = True
        Public Property includeAwardedNotStarted As Boolean
        Public Property awardedNotStartedAfter As Date?
        Public Property awardedNotStartedBefore As Date?

        Public Function Compare(x As classContractInProgress, y As classContractInProgress) As Integer Implements IComparer(Of classContractInProgress).Compare
            ' The group test runs before the sort property, so it wins over every property value.
            If includeAwardedNotStarted Then
                Dim xIsAwardedNotStarted = x.isAwardedNotStarted(awardedNotStartedAfter, awardedNotStartedBefore)
                Dim yIsAwardedNotStarted = y.isAwardedNotStarted(awardedNotStartedAfter, awardedNotStartedBefore)
                ' 1 places x after y; this is not negated for a descending sort, so
                ' awarded-not-started contracts stay at the end either way.
                If xIsAwardedNotStarted <> yIsAwardedNotStarted Then Return If(xIsAwardedNotStarted, 1, -1)
            End If
            ' Within each group the order is that of the chosen property.
            Return compareProperty(x, y, sortPropertyName, sortAscending)
        End Function
    End Class

    Public Class classCompletedContractComparitor
        Implements IComparer(Of classCompletedContract)

        Public Property sortPropertyName As String = NameOf(classContractBase.ContractNumber)
        Public Property sortAscending As Boolean = True

        Public Function Compare(x As classCompletedContract, y As classCompletedContract) As Integer Implements IComparer(Of classCompletedContract).Compare
            ' No grouping here; only the property and the contract number fallback.
            Return compareProperty(x, y, sortPropertyName, sortAscending)
        End Function
    End Class

#End Region

    ''' <summary>
    ''' A contract: its identity, dates and original amounts. The figures are kept per fiscal year
    ''' and per era.
    ''' </summary>
    Public Class classContract

        ''' <summary>
        ''' A contract's status at the end of a period, as flags: received (awarded, or started
        ''' when no award date is given), started, completed (ended by the period's end) and
        ''' closed (ended before the period began).
        ''' </summary>
        <Flags>
        Public Enum enumStatus
            ''' <summary>
            ''' Each value is its own bit, so one status can hold several: received Or started is 1
            ''' + 2 = 3.
            ''' </summary>
            none = 0
            received = 2 ^ 0
            started = 2 ^ 1
            completed = 2 ^ 2
            closed = 2 ^ 3
            ''' <summary>
            ''' getStatus never sets this bit; statusToString checks it before all others.
            ''' </summary>
            unknown = 2 ^ 4
        End Enum

        ''' <summary>
        ''' costRevenue: the cost to complete is entered and the gross profit derived; cost: the
        ''' gross profit is entered and the cost to complete derived.
        ''' </summary>
        Public Enum enumEstimateType
            ''' <summary>
            ''' The era data constructor and its reader both default to cost.
            ''' </summary>
            costRevenue = 0
            cost = 1
        End Enum

        Public Enum enumCostPlusType
            fee
            percent
        End Enum

        <Flags>
        Public Enum enumError
            ''' <summary>
            ''' Validate combines these flags; a record can carry several at once.
            ''' </summary>
            none = 0
            ''' <summary>
            ''' Set when another contract has the same contract number, not the same id.
            ''' </summary>
            idInUse = 2 ^ 0
            contractAwardDateAfterStartDate = 2 ^ 1
            startDateAfterEndDate = 2 ^ 2
            ''' <summary>
            ''' Only a warning: the contract is still stored.
            ''' </summary>
            contractIsNotInAnyEra = 2 ^ 3
        End Enum

        ''' <summary>
        ''' The key in dicContracts and the first part of every era data key; assigned by
        ''' classContracts.add.
        ''' </summary>
        Public Property id As Integer
        ''' <summary>
        ''' Set by classContracts.add; the xml readers of the fiscal years and era data reach the
        ''' eras and dicEraData through it.
        ''' </summary>
        Public Property contracts As classContracts
        Public Property ContractNumber As String
        Public Property ContractName As String
        Public Property description As String
        Public Property contractAwardDate As Date?
        Public Property ContractStartDate As Date?
        Public Property ContractEndDate As Date?
        ''' <summary>
        ''' Seeds the contract amount of each new fiscal year data in getFiscalYearData.
        ''' </summary>
        Public Property originalContractAmount As Decimal
        ''' <summary>
        ''' Seeds the estimated gross profit of each new era data in getEraData.
        ''' </summary>
        Public Property originalEstimatedGrossProfit As Decimal
        ''' <summary>
        ''' True, False or Nothing (unknown).
        ''' </summary>
        Public Property ContractBondedFlag As Boolean?
        ''' <summary>
        ''' The contract stands for several small contracts combined.
        ''' </summary>
        Public Property MiscellaneousContractsFlag As Boolean

        ''' <summary>
        ''' The fiscal year data by the id of the fiscal year era.
        ''' </summary>
        Friend dicFiscalYearData As New Dictionary(Of String, classFiscalYearData)

        ''' <summary>
        ''' With an element the contract, its fiscal years and their era data are read from it and
        ''' the other arguments are ignored.
        ''' </summary>
        Public Sub New(contracts As classContracts, xe As XElement,
                       Optional ContractNumber As String = "",
                       Optional ContractName As String = "",
                       Optional description As String = "",
                       Optional contractAwardDate As Date? = Nothing,
                       Optional ContractStartDate As Date? = Nothing,
                       Optional ContractEndDate As Date? = Nothing,
                       Optional originalContractAmount As Decimal = 0,
                       Optional originalEstimatedGrossProfit As Decimal = 0,
                       Optional ContractBondedFlag As Boolean? = Nothing,
                       Optional MiscellaneousContractsFlag As Boolean = False)
            ' Set before the element is read, because the fiscal year and era data readers reach
            ' the eras and dicEraData through contracts.
            Me.contracts = contracts
            If IsNothing(xe) Then
                Me.ContractNumber = ContractNumber
                Me.ContractName = ContractName
                Me.description = description
                Me.contractAwardDate = contractAwardDate
                Me.ContractStartDate = ContractStartDate
                Me.ContractEndDate = ContractEndDate
                Me.originalContractAmount = originalContractAmount
                Me.originalEstimatedGrossProfit = originalEstimatedGrossProfit
                Me.ContractBondedFlag = ContractBondedFlag
                Me.MiscellaneousContractsFlag = MiscellaneousContractsFlag
            Else
                ' With an element the optional arguments are not used at all.
                Me.xElement = xe
            End If
        End Sub

        Public Property xElement As XElement
            Get
                Dim xe As New XElement(applicationNamespace + "contract")
                ' Written so that reading keeps the id; the era data keys depend on it.
                xmlSetAttributeInteger(xe, applicationNamespace + NameOf(id), id)
                xmlSetAttributeString(xe, applicationNamespace + NameOf(ContractNumber), ContractNumber)
                xmlSetAttributeString(xe, applicationNamespace + NameOf(ContractName), ContractName)
                xmlSetAttributeString(xe, applicationNamespace + NameOf(description), description)
                xmlSetAttributeDate(xe, applicationNamespace + NameOf(contractAwardDate), contractAwardDate)
                xmlSetAttributeDate(xe, applicationNamespace + NameOf(ContractStartDate), ContractStartDate)
                xmlSetAttributeDate(xe, applicationNamespace + NameOf(ContractEndDate), ContractEndDate)
                xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(originalContractAmount), originalContractAmount)
                xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(originalEstimatedGrossProfit), originalEstimatedGrossProfit)
                ' SetAttributeValue with Nothing writes no attribute, which reads back as unknown.
                xe.SetAttributeValue(applicationNamespace + NameOf(ContractBondedFlag), ContractBondedFlag)
                xmlSetAttributeBoolean(xe, applicationNamespace + NameOf(MiscellaneousContractsFlag), MiscellaneousContractsFlag)
                ' In dictionary order; each fiscal year embeds its own era data.
                xe.Add(dicFiscalYearData.Values.Select(Function(fy) fy.xElement))
                Return xe
            End Get
            Set(value As XElement)
                ' The id is read before the fiscal years, since the era data keys built while
                ' reading them use contract.id.
                id = xmlGetAttributeInteger(value.Attribute(applicationNamespace + NameOf(id)), 0)
                ContractNumber = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(ContractNumber)), "")
                ContractName = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(ContractName)), "")
                description = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(description)), "")
                contractAwardDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + NameOf(contractAwardDate)), Nothing)
                ContractStartDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + NameOf(ContractStartDate)), Nothing)
                ContractEndDate = xmlGetAttributeDateNullable(value.Attribute(applicationNamespace + NameOf(ContractEndDate)), Nothing)
                originalContractAmount = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(originalContractAmount)), 0)
                originalEstimatedGrossProfit = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(originalEstimatedGrossProfit)), 0)
                Dim xaBonded = value.Attribute(applicationNamespace + NameOf(ContractBondedFlag))
                ' A missing attribute gives Nothing; text CBool cannot convert throws
                ' InvalidCastException.
                ContractBondedFlag = If(IsNothing(xaBonded), New Boolean?, CBool(xaBonded.Value))
                MiscellaneousContractsFlag = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(MiscellaneousContractsFlag)), False)
                ' The fiscal year readers add their era data to contracts.dicEraData, so the
                ' contract must already belong to a contracts object here.
                dicFiscalYearData = New Dictionary(Of String, classFiscalYearData)
                For Each xeFiscalYear In value.Elements(applicationNamespace + "fiscalYear")
                    Dim fiscalYearData As New classFiscalYearData(Me, xeFiscalYear)
                    ' Two fiscal year elements for the same era make Add throw ArgumentException.
                    dicFiscalYearData.Add(fiscalYearData.era.id, fiscalYearData)
                Next
            End Set
        End Property

        ''' <summary>
        ''' Gets the data of the era's fiscal year, creating it with the original contract amount
        ''' when there is none yet.
        ''' </summary>
        Friend Function getFiscalYearData(era As classEras.classEra) As classFiscalYearData
            Dim fiscalYearData As classFiscalYearData = Nothing
            ' Keyed by the era's fiscal year, so all eras of one fiscal year share one fiscal year
            ' data.
            If Not dicFiscalYearData.TryGetValue(era.fiscalYear.id, fiscalYearData) Then
                ' Prior years' revenue and cost start at 0.
                fiscalYearData = New classFiscalYearData(Me, era.fiscalYear, contractAmount:=originalContractAmount)
                dicFiscalYearData.Add(era.fiscalYear.id, fiscalYearData)
            End If
            Return fiscalYearData
        End Function

#Region "status"

        Public Shared Function getStatus(contract As classContract, era As classEras.classEra) As enumStatus
            ' The era's end date is inclusive; the bounds below are exclusive, hence the day added.
            Dim periodEnd As Date? = era.endDate?.AddDays(1)
            ' receivedAfter is Nothing and receivedBefore is the period end: a contract counts as
            ' received when it was awarded any time before the end of the era.
            Return getStatus(contract.contractAwardDate, contract.ContractStartDate, contract.ContractEndDate, era.startDate, periodEnd, Nothing, periodEnd)
        End Function

        ''' <summary>
        ''' The status of a contract with the given dates for the period from periodStart up to
        ''' (not including) periodEnd. It is received when awarded (or, with no award date, started)
        ''' on or after receivedAfter and before receivedBefore; started and completed when its
        ''' start and end dates fall before periodEnd; closed when it ended before periodStart. A
        ''' bound of Nothing does not limit.
        ''' </summary>
        Public Shared Function getStatus(contractAwardDate As Date?, ContractStartDate As Date?, ContractEndDate As Date?,
                                         periodStart As Date?, periodEnd As Date?,
                                         receivedAfter As Date?, receivedBefore As Date?) As enumStatus
            Dim status As enumStatus = enumStatus.none
            ' The award date when given, otherwise the start date; with neither the contract is
            ' never received.
            Dim receivedDate As Date? = If(contractAwardDate, ContractStartDate)

            ' receivedAfter is inclusive and receivedBefore exclusive: with bounds A and B a date
            ' equal to A counts and one equal to B does not.
            If receivedDate.HasValue AndAlso
                (Not receivedAfter.HasValue OrElse receivedDate.Value >= receivedAfter.Value) AndAlso
                (Not receivedBefore.HasValue OrElse receivedDate.Value < receivedBefore.Value) Then
                status = status Or enumStatus.received
            End If
            ' There is no lower bound, so a contract started long before the period still counts
            ' as started.
            If ContractStartDate.HasValue AndAlso (Not periodEnd.HasValue OrElse ContractStartDate.Value < periodEnd.Value) Then
                status = status Or enumStatus.started
            End If
            ' Completed does not need a start date; a contract with only an end date before
            ' periodEnd gets completed without started.
            If ContractEndDate.HasValue AndAlso (Not periodEnd.HasValue OrElse ContractEndDate.Value < periodEnd.Value) Then
                status = status Or enumStatus.completed
                ' Example: for the period from S up to E, an end date between them gives
                ' completed, and one before S gives completed Or closed (4 + 8 = 12), which
                ' isCompleted rejects.
                If periodStart.HasValue AndAlso ContractEndDate.Value < periodStart.Value Then status = status Or enumStatus.closed
            End If
            Return status
        End Function

        ''' <summary>
        ''' Started and not yet completed.
        ''' </summary>
        Public Shared Function isInProgress(status As enumStatus) As Boolean
            ' Masking drops the other bits: started alone (2) or with received (3) is in progress,
            ' started Or completed (6) masks to 6 and is not.
            Return (status And (enumStatus.started Or enumStatus.completed)) = enumStatus.started
        End Function

        ''' <summary>
        ''' Completed within the period, not closed before it.
        ''' </summary>
        Public Shared Function isCompleted(status As enumStatus) As Boolean
            ' completed alone masks to 4 and passes; completed Or closed masks to 12 and fails.
            Return (status And (enumStatus.completed Or enumStatus.closed)) = enumStatus.completed
        End Function

        ''' <summary>
        ''' Received but neither started nor completed.
        ''' </summary>
        Public Shared Function isAwardedNotStarted(status As enumStatus) As Boolean
            ' received Or started masks to 3, not 1, so a started contract is not
            ' awarded-not-started.
            Return (status And (enumStatus.received Or enumStatus.started Or enumStatus.completed)) = enumStatus.received
        End Function

        Public Shared Function statusToString(status As enumStatus) As String
            ' The checks run in order: unknown first, then closed, so a closed contract never
            ' reads completed.
            If (status And enumStatus.unknown) <> 0 Then Return "unknown"
            If (status And enumStatus.closed) <> 0 Then Return "closed"
            If isCompleted(status) Then Return "completed"
            If isInProgress(status) Then Return "in progress"
            If isAwardedNotStarted(status) Then Return "awarded not started"
            ' Also covers a status of none, and one with received and completed but no start.
            Return "not received"
        End Function

#End Region

        ''' <summary>
        ''' Checks an edit against the rules of a contract and returns the errors found as flags.
        ''' errorLevel is set to the highest level: a contract number in use (when the entity
        ''' does not allow duplicates), an award date after the start date and a start date after
        ''' the end date are critical; a contract in no era, or a duplicate number that is
        ''' allowed, is a warning.
        ''' </summary>
        Public Shared Function Validate(editContract As classEditContract, ByRef errorLevel As enumRecordErrorLevel) As enumError
            ' Each rule adds its flag; the level is chosen once at the end from the two Booleans.
            Dim result As enumError = enumError.none
            Dim critical As Boolean = False
            Dim warning As Boolean = False
            ' The edit must have contracts set, or the next line fails on Nothing.
            Dim contracts = editContract.contracts

            ' Object.Equals compares the numbers exactly and case-sensitively; the edited contract
            ' is skipped by reference, and for a new record (contract Nothing) every stored
            ' contract is compared.
            If contracts.dicContracts.Values.Any(Function(c) c IsNot editContract.contract AndAlso Object.Equals(c.ContractNumber, editContract.ContractNumber)) Then
                result = result Or enumError.idInUse
                If contracts.instance.entity.allowDuplicateContractNumbers Then warning = True Else critical = True
            End If

            ' Both dates must be given; equal dates pass.
            If editContract.contractAwardDate.HasValue AndAlso editContract.ContractStartDate.HasValue AndAlso
                editContract.contractAwardDate.Value > editContract.ContractStartDate.Value Then
                result = result Or enumError.contractAwardDateAfterStartDate
                critical = True
            End If

            ' Both dates must be given; a start and end on the same day pass.
            If editContract.ContractStartDate.HasValue AndAlso editContract.ContractEndDate.HasValue AndAlso
                editContract.ContractStartDate.Value > editContract.ContractEndDate.Value Then
                result = result Or enumError.startDateAfterEndDate
                critical = True
            End If

            ' The contract is in an era when it is awarded, in progress or completed there.
            Dim inAnyEra = contracts.instance.eras.dicEras.Values.Any(
                Function(era)
                    ' Built the same way as in the era overload of getStatus.
                    Dim periodEnd As Date? = era.endDate?.AddDays(1)
                    Dim status = getStatus(editContract.contractAwardDate, editContract.ContractStartDate, editContract.ContractEndDate, era.startDate, periodEnd, Nothing, periodEnd)
                    ' An era without a start date never counts; a contract closed before the era
                    ' began does not count for that era.
                    Return era.startDate.HasValue AndAlso (isInProgress(status) OrElse isCompleted(status) OrElse isAwardedNotStarted(status))
                End Function)
            ' With no eras at all Any returns False, so every contract then gets this warning.
            If Not inAnyEra Then
                result = result Or enumError.contractIsNotInAnyEra
                warning = True
            End If

            ' Critical wins over warning.
            If critical Then
                errorLevel = enumRecordErrorLevel.critical
            ElseIf warning Then
                errorLevel = enumRecordErrorLevel.warning
            Else
                errorLevel = enumRecordErrorLevel.ok
            End If
            ' The flags are returned for the caller; tryUpdate reads only errorLevel.
            Return result
        End Function

        ''' <summary>
        ''' A contract's figures for one fiscal year: the contract amount and the revenue and cost
        ''' reported in earlier years.
        ''' </summary>
        Public Class classFiscalYearData
            ''' <summary>
            ''' The owning contract; era data reaches the contracts and the instance through it.
            ''' </summary>
            Public Property contract As classContract
            ''' <summary>
            ''' The fiscal year era.
            ''' </summary>
            Public Property era As classEras.classEra
            Public Property dateNumber As String
            Public Property description As String
            ''' <summary>
            ''' Starts at the contract's original amount when getFiscalYearData creates the data.
            ''' </summary>
            Public Property contractAmount As Decimal
            Public Property priorYearsRevenue As Decimal
            Public Property priorYearsCost As Decimal

            Public Sub New(contract As classContract, era As classEras.classEra,
                           Optional dateNumber As String = "",
                           Optional description As String = "",
                           Optional contractAmount As Decimal = 0,
                           Optional priorYearsRevenue As Decimal = 0,
                           Optional priorYearsCost As Decimal = 0)
                Me.contract = contract
                Me.era = era
                Me.dateNumber = dateNumber
                Me.description = description
                Me.contractAmount = contractAmount
                Me.priorYearsRevenue = priorYearsRevenue
                Me.priorYearsCost = priorYearsCost
            End Sub

            ''' <summary>
            ''' Reads the fiscal year and its era data; the era data is added to the contracts'
            ''' dicEraData.
            ''' </summary>
            Public Sub New(contract As classContract, xe As XElement)
                Me.contract = contract
                Me.xElement = xe
            End Sub

            Public Property xElement As XElement
                Get
                    Dim xe As New XElement(applicationNamespace + "fiscalYear")
                    ' Saved under "eraId", the key by which the reader finds the era again.
                    xmlSetAttributeString(xe, applicationNamespace + "eraId", era.id)
                    xmlSetAttributeString(xe, applicationNamespace + NameOf(dateNumber), dateNumber)
                    xmlSetAttributeString(xe, applicationNamespace + NameOf(description), description)
                    xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(contractAmount), contractAmount)
                    xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(priorYearsRevenue), priorYearsRevenue)
                    xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(priorYearsCost), priorYearsCost)
                    ' The era data is found by scanning the era data of all contracts for those
                    ' that point to this object, ordered by era id.
                    xe.Add(contract.contracts.dicEraData.Values.Where(Function(x) x.fiscalYearData Is Me).OrderBy(Function(x) x.era.id).Select(Function(x) x.xElement))
                    Return xe
                End Get
                Set(value As XElement)
                    ' The indexer throws KeyNotFoundException when the era id is missing or names
                    ' no known era.
                    era = contract.contracts.instance.eras.dicEras(xmlGetAttributeString(value.Attribute(applicationNamespace + "eraId"), ""))
                    dateNumber = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(dateNumber)), "")
                    description = xmlGetAttributeString(value.Attribute(applicationNamespace + NameOf(description)), "")
                    contractAmount = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(contractAmount)), 0)
                    priorYearsRevenue = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(priorYearsRevenue)), 0)
                    priorYearsCost = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(priorYearsCost)), 0)
                    For Each xeEraData In value.Elements(applicationNamespace + "eraData")
                        Dim eraData As New classEraData(Me, xeEraData)
                        ' Assigned through the indexer, so a later element with the same key
                        ' replaces an earlier one.
                        contract.contracts.dicEraData(eraData.key) = eraData
                    Next
                End Set
            End Property

            ''' <summary>
            ''' Finds the contract with the given number and gets its data for the era's fiscal
            ''' year. When it has none and create is True, the data is created with the given
            ''' values. Returns False when no such contract or data exists.
            ''' </summary>
            Public Shared Function tryGet(ByRef fiscalYearData As classFiscalYearData, contracts As classContracts, ContractNumber As String, era As classEras.classEra,
                                          dateNumber As String, description As String,
                                          contractAmount As Decimal, priorYearsRevenue As Decimal, priorYearsCost As Decimal,
                                          create As Boolean) As Boolean
                ' Compared with =; when duplicate numbers are allowed, the first match in
                ' dictionary order is used.
                Dim contract = contracts.dicContracts.Values.FirstOrDefault(Function(c) c.ContractNumber = ContractNumber)
                If IsNothing(contract) Then Return False

                ' Existing data is returned as it is; the given values are then ignored.
                If contract.dicFiscalYearData.TryGetValue(era.fiscalYear.id, fiscalYearData) Then Return True
                If Not create Then Return False

                ' Only the fiscal year data is created; its era data appears later through
                ' getEraData.
                fiscalYearData = New classFiscalYearData(contract, era.fiscalYear, dateNumber, description, contractAmount, priorYearsRevenue, priorYearsCost)
                contract.dicFiscalYearData.Add(era.fiscalYear.id, fiscalYearData)
                Return True
            End Function

            ''' <summary>
            ''' A contract's figures for one era. The entered figures come first; the calculated
            ''' ones are stored here by classContractInProgress.calc.
            ''' </summary>
            Public Class classEraData
                ''' <summary>
                ''' The era these figures are for; the fiscal year it belongs to is reached through
                ''' fiscalYearData.
                ''' </summary>
                Public Property era As classEras.classEra
                Public Property fiscalYearData As classFiscalYearData

#Region "entered figures"
                Public Property changeOrdersAndExtras As Decimal
                Public Property claimsAndPendingChanges As Decimal
                Public Property ContractCostsIncurredToDate As Decimal
                Public Property contractCostsIncurredToDateAdjustment As Decimal
                Public Property InventoryForLongTermContractsOrPrograms As Decimal
                Public Property inventoryForLongTermContractsOrProgramsAdjustment As Decimal
                Public Property ContractBillings As Decimal
                Public Property contractBillingsAdjustment As Decimal
                Public Property estimateType As enumEstimateType
                Public Property ContractCostsEstimatedCostToComplete As Decimal
                Public Property estimatedGrossProfit As Decimal
                Public Property estimateAdjustment As Decimal
                Public Property completionCalculationMethod As enumContractCompletionCalculationMethod
                Public Property costPlusType As enumCostPlusType
                Public Property costPlusFee As Decimal
                Public Property costPlusPercent As Single
                Public Property guaranteedMaximum As Boolean
                Public Property guaranteedMaximumValue As Decimal
                Public Property sharedSavings As Boolean
                Public Property sharedSavingsPercent As Single
                Public Property fixedPercentageComplete As Single
                ''' <summary>
                ''' The backing field is Friend, so code elsewhere in the assembly can set the value
                ''' without going through the property.
                ''' </summary>
                Friend _fixedContractEarnings As Decimal
                Public Property fixedContractEarnings As Decimal
                    Get
                        Return _fixedContractEarnings
                    End Get
                    Set(value As Decimal)
                        _fixedContractEarnings = value
                    End Set
                End Property
                ''' <summary>
                ''' For a miscellaneous contract, which of the two over/under billing figures is
                ''' entered; the other one is calculated.
                ''' </summary>
                Public Property combinedOpenContractBillingOption As enumCombinedOpenContractBillingOption
#End Region

#Region "calculated figures"
                ''' <summary>
                ''' True while calcContract works out the estimates.
                ''' </summary>
                Public Property calculatingEstimatesFlag As Boolean
                ''' <summary>
                ''' The calculated figures are not written to the element and read as zero until
                ''' calc runs for the era.
                ''' </summary>
                Public Property totalContract As Decimal
                Public Property estimatedGrossProfitAdjusted As Decimal
                Public Property estimatedGrossProfitPercent As Single
                Public Property ContractCostsEstimatedCostToCompleteAdjusted As Decimal
                Public Property percentComplete As Single
                Public Property ContractRevenueEarnedToDate As Decimal
                Public Property ContractCostsIncurredToDateAdjusted As Decimal
                Public Property accruedLoss As Decimal
                Public Property ContractGrossProfitFromInceptionToDate As Decimal
                Public Property ContractGrossProfitFromInceptionToDatePercent As Single
                Public Property progressBilling As Decimal
                ''' <summary>
                ''' This figure and the next are the exception: they are saved when
                ''' combinedOpenContractBillingOption forces one of them.
                ''' </summary>
                Public Property CostsAndEarningsInExcessOfBillings As Decimal
                Public Property BillingsInExcessOfCostAndEarnings As Decimal
                Public Property currentYearsRevenue As Decimal
                Public Property currentYearsCost As Decimal
                Public Property currentYearsGrossProfit As Decimal
                Public Property currentYearsGrossProfitPercent As Single
                Public Property ContractRevenueRevenueToComplete As Decimal
                Public Property backlogCostToComplete As Decimal
                Public Property ContractGrossProfitToBeEarned As Decimal
                Public Property ContractGrossProfitToBeEarnedPercent As Single
#End Region

                ''' <summary>
                ''' The over/under billing figure entered for a miscellaneous contract: costs and
                ''' earnings in excess of billings, or billings in excess of costs and earnings,
                ''' as combinedOpenContractBillingOption forces; 0 without a force.
                ''' </summary>
                Public ReadOnly Property overUnderBillingsForceValue As Decimal
                    Get
                        ' Only the forced figure is returned, the one entered by hand.
                        Select Case combinedOpenContractBillingOption
                            Case enumCombinedOpenContractBillingOption.forceCostsAndEarningsInExcessOfBillings
                                Return CostsAndEarningsInExcessOfBillings
                            Case enumCombinedOpenContractBillingOption.forceBillingsInExcessOfCostAndEarnings
                                Return BillingsInExcessOfCostAndEarnings
                            Case Else
                                Return 0
                        End Select
                    End Get
                End Property

                Public ReadOnly Property key As String
                    Get
                        ' Worked out on each read from the contract's current id and the era id.
                        Return getKey(fiscalYearData.contract, era)
                    End Get
                End Property

                Friend Shared Function getKey(contract As classContract, era As classEras.classEra) As String
                    ' Example: contract 7 in era "E1" gives "7|E1".
                    Return contract.id & "|" & era.id
                End Function

                Public Sub New(era As classEras.classEra, fiscalYearData As classFiscalYearData,
                               Optional changeOrdersAndExtras As Decimal = 0,
                               Optional claimsAndPendingChanges As Decimal = 0,
                               Optional ContractCostsIncurredToDate As Decimal = 0,
                               Optional contractCostsIncurredToDateAdjustment As Decimal = 0,
                               Optional InventoryForLongTermContractsOrPrograms As Decimal = 0,
                               Optional inventoryForLongTermContractsOrProgramsAdjustment As Decimal = 0,
                               Optional ContractBillings As Decimal = 0,
                               Optional contractBillingsAdjustment As Decimal = 0,
                               Optional estimateType As enumEstimateType = enumEstimateType.cost,
                               Optional ContractCostsEstimatedCostToComplete As Decimal = 0,
                               Optional estimatedGrossProfit As Decimal = 0,
                               Optional estimateAdjustment As Decimal = 0,
                               Optional completionCalculationMethod As enumContractCompletionCalculationMethod = enumContractCompletionCalculationMethod.costToCost,
                               Optional costPlusType As enumCostPlusType = enumCostPlusType.fee,
                               Optional costPlusFee As Decimal = 0,
                               Optional costPlusPercent As Single = 0,
                               Optional guaranteedMaximum As Boolean = False,
                               Optional guaranteedMaximumValue As Decimal = 0,
                               Optional sharedSavings As Boolean = False,
                               Optional sharedSavingsPercent As Single = 0,
                               Optional fixedPercentageComplete As Single = 0,
                               Optional calculatingEstimatesFlag As Boolean = False,
                               Optional fixedContractEarnings As Decimal = 0,
                               Optional combinedOpenContractBillingOption As enumCombinedOpenContractBillingOption = enumCombinedOpenContractBillingOption.noForce,
                               Optional CostsAndEarningsInExcessOfBillings As Decimal = 0,
                               Optional BillingsInExcessOfCostAndEarnings As Decimal = 0)
                    ' getEraData passes only era, fiscal year data and estimatedGrossProfit, so
                    ' the other values come from the defaults here.
                    Me.era = era
                    Me.fiscalYearData = fiscalYearData
                    Me.changeOrdersAndExtras = changeOrdersAndExtras
                    Me.claimsAndPendingChanges = claimsAndPendingChanges
                    Me.ContractCostsIncurredToDate = ContractCostsIncurredToDate
                    Me.contractCostsIncurredToDateAdjustment = contractCostsIncurredToDateAdjustment
                    Me.InventoryForLongTermContractsOrPrograms = InventoryForLongTermContractsOrPrograms
                    Me.inventoryForLongTermContractsOrProgramsAdjustment = inventoryForLongTermContractsOrProgramsAdjustment
                    Me.ContractBillings = ContractBillings
                    Me.contractBillingsAdjustment = contractBillingsAdjustment
                    Me.estimateType = estimateType
                    Me.ContractCostsEstimatedCostToComplete = ContractCostsEstimatedCostToComplete
                    Me.estimatedGrossProfit = estimatedGrossProfit
                    Me.estimateAdjustment = estimateAdjustment
                    Me.completionCalculationMethod = completionCalculationMethod
                    Me.costPlusType = costPlusType
                    Me.costPlusFee = costPlusFee
                    Me.costPlusPercent = costPlusPercent
                    Me.guaranteedMaximum = guaranteedMaximum
                    Me.guaranteedMaximumValue = guaranteedMaximumValue
                    Me.sharedSavings = sharedSavings
                    Me.sharedSavingsPercent = sharedSavingsPercent
                    Me.fixedPercentageComplete = fixedPercentageComplete
                    Me.calculatingEstimatesFlag = calculatingEstimatesFlag
                    Me.fixedContractEarnings = fixedContractEarnings
                    Me.combinedOpenContractBillingOption = combinedOpenContractBillingOption
                    Me.CostsAndEarningsInExcessOfBillings = CostsAndEarningsInExcessOfBillings
                    Me.BillingsInExcessOfCostAndEarnings = BillingsInExcessOfCostAndEarnings
                End Sub

                Public Sub New(fiscalYearData As classFiscalYearData, xe As XElement)
                    ' Set before reading, because the setter resolves the era through
                    ' fiscalYearData.contract.
                    Me.fiscalYearData = fiscalYearData
                    Me.xElement = xe
                End Sub

                ''' <summary>
                ''' Only the entered figures are saved; the calculated ones are worked out again
                ''' when the contracts are read for an era.
                ''' </summary>
                Public Property xElement As XElement
                    Get
                        Dim xe As New XElement(applicationNamespace + "eraData")
                        ' Saved as "eraId" so that the reader can find the era in dicEras.
                        xmlSetAttributeString(xe, applicationNamespace + "eraId", era.id)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(changeOrdersAndExtras), changeOrdersAndExtras)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(claimsAndPendingChanges), claimsAndPendingChanges)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(ContractCostsIncurredToDate), ContractCostsIncurredToDate)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(contractCostsIncurredToDateAdjustment), contractCostsIncurredToDateAdjustment)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(InventoryForLongTermContractsOrPrograms), InventoryForLongTermContractsOrPrograms)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(inventoryForLongTermContractsOrProgramsAdjustment), inventoryForLongTermContractsOrProgramsAdjustment)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(ContractBillings), ContractBillings)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(contractBillingsAdjustment), contractBillingsAdjustment)
                        ' Enums are written by name and read back with the same defaults as the
                        ' constructor.
                        xe.SetAttributeValue(applicationNamespace + NameOf(estimateType), estimateType.ToString)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(ContractCostsEstimatedCostToComplete), ContractCostsEstimatedCostToComplete)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(estimatedGrossProfit), estimatedGrossProfit)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(estimateAdjustment), estimateAdjustment)
                        xe.SetAttributeValue(applicationNamespace + NameOf(completionCalculationMethod), completionCalculationMethod.ToString)
                        xe.SetAttributeValue(applicationNamespace + NameOf(costPlusType), costPlusType.ToString)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(costPlusFee), costPlusFee)
                        xmlSetAttributeSingle(xe, applicationNamespace + NameOf(costPlusPercent), costPlusPercent)
                        xmlSetAttributeBoolean(xe, applicationNamespace + NameOf(guaranteedMaximum), guaranteedMaximum)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(guaranteedMaximumValue), guaranteedMaximumValue)
                        xmlSetAttributeBoolean(xe, applicationNamespace + NameOf(sharedSavings), sharedSavings)
                        xmlSetAttributeSingle(xe, applicationNamespace + NameOf(sharedSavingsPercent), sharedSavingsPercent)
                        xmlSetAttributeSingle(xe, applicationNamespace + NameOf(fixedPercentageComplete), fixedPercentageComplete)
                        xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(fixedContractEarnings), fixedContractEarnings)
                        xe.SetAttributeValue(applicationNamespace + NameOf(combinedOpenContractBillingOption), combinedOpenContractBillingOption.ToString)
                        ' The two over/under billing figures are entered only for a forced
                        ' miscellaneous contract.
                        If combinedOpenContractBillingOption <> enumCombinedOpenContractBillingOption.noForce Then
                            ' The value of the force option decides whether these two attributes
                            ' exist at all.
                            xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(CostsAndEarningsInExcessOfBillings), CostsAndEarningsInExcessOfBillings)
                            xmlSetAttributeDecimal(xe, applicationNamespace + NameOf(BillingsInExcessOfCostAndEarnings), BillingsInExcessOfCostAndEarnings)
                        End If
                        Return xe
                    End Get
                    Set(value As XElement)
                        ' Throws KeyNotFoundException when the era id is missing or names no known
                        ' era.
                        era = fiscalYearData.contract.contracts.instance.eras.dicEras(xmlGetAttributeString(value.Attribute(applicationNamespace + "eraId"), ""))
                        changeOrdersAndExtras = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(changeOrdersAndExtras)), 0)
                        claimsAndPendingChanges = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(claimsAndPendingChanges)), 0)
                        ContractCostsIncurredToDate = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(ContractCostsIncurredToDate)), 0)
                        contractCostsIncurredToDateAdjustment = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(contractCostsIncurredToDateAdjustment)), 0)
                        InventoryForLongTermContractsOrPrograms = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(InventoryForLongTermContractsOrPrograms)), 0)
                        inventoryForLongTermContractsOrProgramsAdjustment = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(inventoryForLongTermContractsOrProgramsAdjustment)), 0)
                        ContractBillings = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(ContractBillings)), 0)
                        contractBillingsAdjustment = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(contractBillingsAdjustment)), 0)
                        ' cost, costToCost, fee and noForce match the constructor's defaults.
                        estimateType = CType(xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(estimateType)), enumEstimateType.cost), enumEstimateType)
                        ContractCostsEstimatedCostToComplete = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(ContractCostsEstimatedCostToComplete)), 0)
                        estimatedGrossProfit = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(estimatedGrossProfit)), 0)
                        estimateAdjustment = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(estimateAdjustment)), 0)
                        completionCalculationMethod = CType(xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(completionCalculationMethod)), enumContractCompletionCalculationMethod.costToCost), enumContractCompletionCalculationMethod)
                        costPlusType = CType(xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(costPlusType)), enumCostPlusType.fee), enumCostPlusType)
                        costPlusFee = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(costPlusFee)), 0)
                        costPlusPercent = xmlGetAttributeSingle(value.Attribute(applicationNamespace + NameOf(costPlusPercent)), 0)
                        guaranteedMaximum = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(guaranteedMaximum)), False)
                        guaranteedMaximumValue = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(guaranteedMaximumValue)), 0)
                        sharedSavings = xmlGetAttributeBoolean(value.Attribute(applicationNamespace + NameOf(sharedSavings)), False)
                        sharedSavingsPercent = xmlGetAttributeSingle(value.Attribute(applicationNamespace + NameOf(sharedSavingsPercent)), 0)
                        fixedPercentageComplete = xmlGetAttributeSingle(value.Attribute(applicationNamespace + NameOf(fixedPercentageComplete)), 0)
                        fixedContractEarnings = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(fixedContractEarnings)), 0)
                        combinedOpenContractBillingOption = CType(xmlGetAttributeEnum(value.Attribute(applicationNamespace + NameOf(combinedOpenContractBillingOption)), enumCombinedOpenContractBillingOption.noForce), enumCombinedOpenContractBillingOption)
                        ' Missing under noForce, so both read as 0.
                        CostsAndEarningsInExcessOfBillings = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(CostsAndEarningsInExcessOfBillings)), 0)
                        BillingsInExcessOfCostAndEarnings = xmlGetAttributeDecimal(value.Attribute(applicationNamespace + NameOf(BillingsInExcessOfCostAndEarnings)), 0)
                    End Set
                End Property

            End Class

        End Class

    End Class

    ''' <summary>
    ''' An editable copy of a contract (or a new one, when contract is Nothing) for the contract
    ''' forms. tryUpdate writes it back.
    ''' </summary>
    Public Class classEditContract
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Needed by Validate and state; the parameterless constructor leaves it Nothing.
        ''' </summary>
        Public Property contracts As classContracts
        ''' <summary>
        ''' The contract edited; Nothing for a new one.
        ''' </summary>
        Public Property contract As classContract

        ''' <summary>
        ''' The text fields start out empty so a record from the parameterless constructor has no
        ''' Nothing strings.
        ''' </summary>
        Private _ContractNumber As String = ""
        Private _ContractName As String = ""
        Private _description As String = ""
        Private _originalContractAmount As Decimal
        Private _originalEstimatedGrossProfit As Decimal
        Private _ContractBondedFlag As Boolean?
        Private _MiscellaneousContractsFlag As Boolean
        Private _contractAwardDate As Date?
        Private _ContractStartDate As Date?
        Private _ContractEndDate As Date?
        Private _remove As Boolean

        Public ReadOnly Property isNew As Boolean
            Get
                ' A record is new exactly as long as it points to no stored contract.
                Return IsNothing(contract)
            End Get
        End Property

        Public Property ContractNumber As String
            Get
                Return _ContractNumber
            End Get
            Set(value As String)
                _ContractNumber = value
                ' With no argument, CallerMemberName passes this property's name to the event.
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property ContractName As String
            Get
                Return _ContractName
            End Get
            Set(value As String)
                _ContractName = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property description As String
            Get
                Return _description
            End Get
            Set(value As String)
                _description = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property originalContractAmount As Decimal
            Get
                Return _originalContractAmount
            End Get
            Set(value As Decimal)
                _originalContractAmount = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property originalEstimatedGrossProfit As Decimal
            Get
                Return _originalEstimatedGrossProfit
            End Get
            Set(value As Decimal)
                _originalEstimatedGrossProfit = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property ContractBondedFlag As Boolean?
            Get
                Return _ContractBondedFlag
            End Get
            Set(value As Boolean?)
                _ContractBondedFlag = value
                NotifyPropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' The bonded flag as the index of the Yes/No/Unknown radio buttons: 0 True, 1 False, 2
        ''' unknown.
        ''' </summary>
        Public Property contractBondedIndex As Integer
            Get
                ' Example: True gives 0, False 1 and Nothing 2.
                If Not ContractBondedFlag.HasValue Then Return 2
                Return If(ContractBondedFlag.Value, 0, 1)
            End Get
            Set(value As Integer)
                ' Any index other than 0 or 1, such as -1 or 3, gives Nothing.
                Select Case value
                    Case 0
                        ' Goes through the ContractBondedFlag setter, so that property's change is
                        ' announced.
                        ContractBondedFlag = True
                    Case 1
                        ContractBondedFlag = False
                    Case Else
                        ContractBondedFlag = Nothing
                End Select
            End Set
        End Property
        Public Property MiscellaneousContractsFlag As Boolean
            Get
                Return _MiscellaneousContractsFlag
            End Get
            Set(value As Boolean)
                _MiscellaneousContractsFlag = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property contractAwardDate As Date?
            Get
                Return _contractAwardDate
            End Get
            Set(value As Date?)
                _contractAwardDate = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property ContractStartDate As Date?
            Get
                Return _ContractStartDate
            End Get
            Set(value As Date?)
                _ContractStartDate = value
                NotifyPropertyChanged()
            End Set
        End Property
        Public Property ContractEndDate As Date?
            Get
                Return _ContractEndDate
            End Get
            Set(value As Date?)
                _ContractEndDate = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Marks the contract to be removed when the edits are applied.
        ''' </summary>
        Public Property remove As Boolean
            Get
                Return _remove
            End Get
            Set(value As Boolean)
                _remove = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The record state as flags: new, changed (differs from the contract, or a new record
        ''' with a number), removed, and error (a critical validation error).
        ''' </summary>
        Public ReadOnly Property state As enumRecordState
            Get
                ' The flags add up: a changed record marked remove with an error carries all
                ' three.
                Dim result As enumRecordState = enumRecordState.noChange
                If isNew Then
                    result = result Or enumRecordState.new
                    ' A new record counts as changed only once it has a contract number.
                    If Not String.IsNullOrEmpty(ContractNumber) Then result = result Or enumRecordState.changed
                ElseIf Not Object.Equals(ContractNumber, contract.ContractNumber) OrElse
                       Not Object.Equals(ContractName, contract.ContractName) OrElse
                       Not Object.Equals(description, contract.description) OrElse
                       originalContractAmount <> contract.originalContractAmount OrElse
                       originalEstimatedGrossProfit <> contract.originalEstimatedGrossProfit OrElse
                       Not Object.Equals(ContractBondedFlag, contract.ContractBondedFlag) OrElse
                       MiscellaneousContractsFlag <> contract.MiscellaneousContractsFlag OrElse
                       Not Object.Equals(contractAwardDate, contract.contractAwardDate) OrElse
                       Not Object.Equals(ContractStartDate, contract.ContractStartDate) OrElse
                       Not Object.Equals(ContractEndDate, contract.ContractEndDate) Then
                    ' Strings and nullable values are compared with Object.Equals, exactly and
                    ' case-sensitively.
                    result = result Or enumRecordState.changed
                End If
                ' The remove mark is added to the other flags rather than replacing them.
                If remove Then result = result Or enumRecordState.removed
                ' Validation runs on every read of state, scanning all contracts and eras each
                ' time.
                If Not IsNothing(contracts) Then
                    Dim errorLevel As enumRecordErrorLevel
                    classContract.Validate(Me, errorLevel)
                    ' Only a critical level sets error; a warning leaves the state as it is.
                    If errorLevel = enumRecordErrorLevel.critical Then result = result Or enumRecordState.error
                End If
                Return result
            End Get
        End Property

        ''' <summary>
        ''' A new, empty record; contracts must be set before it is validated or applied.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(contracts As classContracts, contract As classContract)
            Me.contracts = contracts
            Me.contract = contract
            ' reload fills the fields from the contract or empties them for a new record.
            reload()
        End Sub

        ''' <summary>
        ''' Discards the edits: the values of the contract are read again (a new record is
        ''' emptied) and the remove mark is cleared.
        ''' </summary>
        Public Sub reload()
            If isNew Then
                ' The backing fields are set directly, so no event is raised for each field; one
                ' event follows at the end.
                _ContractNumber = ""
                _ContractName = ""
                _description = ""
                _originalContractAmount = 0
                _originalEstimatedGrossProfit = 0
                _ContractBondedFlag = Nothing
                _MiscellaneousContractsFlag = False
                _contractAwardDate = Nothing
                _ContractStartDate = Nothing
                _ContractEndDate = Nothing
            Else
                ' Copied from the stored contract, so state reads noChange straight after.
                _ContractNumber = contract.ContractNumber
                _ContractName = contract.ContractName
                _description = contract.description
                _originalContractAmount = contract.originalContractAmount
                _originalEstimatedGrossProfit = contract.originalEstimatedGrossProfit
                _ContractBondedFlag = contract.ContractBondedFlag
                _MiscellaneousContractsFlag = contract.MiscellaneousContractsFlag
                _contractAwardDate = contract.contractAwardDate
                _ContractStartDate = contract.ContractStartDate
                _ContractEndDate = contract.ContractEndDate
            End If
            ' Clearing the mark means reload also undoes a pending removal.
            _remove = False
            ' An empty name announces that every property changed.
            NotifyPropertyChanged(String.Empty)
        End Sub

        Friend Sub copyTo(target As classContract)
            ' Copies the edited fields only; the target's id, contracts, fiscal year data and era
            ' data are left as they are.
            target.ContractNumber = ContractNumber
            target.ContractName = ContractName
            target.description = description
            target.originalContractAmount = originalContractAmount
            target.originalEstimatedGrossProfit = originalEstimatedGrossProfit
            target.ContractBondedFlag = ContractBondedFlag
            target.MiscellaneousContractsFlag = MiscellaneousContractsFlag
            target.contractAwardDate = contractAwardDate
            target.ContractStartDate = ContractStartDate
            target.ContractEndDate = ContractEndDate
        End Sub

        Private Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            ' An empty property name, as reload sends, tells listeners that every property
            ' changed.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Sorts edit records by contract number.
        ''' </summary>
        Public Class classEditContractComparitor
            Implements IComparer(Of classEditContract)

            Public Function Compare(x As classEditContract, y As classEditContract) As Integer Implements IComparer(Of classEditContract).Compare
                ' Ignores case; a Nothing number sorts before any other.
                Return String.Compare(x.ContractNumber, y.ContractNumber, StringComparison.CurrentCultureIgnoreCase)
            End Function
        End Class

    End Class

End Class
