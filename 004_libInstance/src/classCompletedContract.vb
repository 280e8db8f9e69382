' Computes the final figures of a finished contract. calc gets the contract, billing and estimate
' amounts from the base class's calcContract. It splits the final contract into cost incurred,
' cost still to accrue and gross profit, then divides the result between earlier years and the
' current year. Every property is a plain stored value that calc overwrites, so they mean nothing
' until calc has run. Amounts are rounded to whole units at the end, after the percentages are
' taken.
Imports libCommon

Public Class classCompletedContract
    Inherits classContractBase
    ''' <summary>
    ''' Outputs of calc. Apart from finalContract, which is handed to calcContract, calc assigns
    ''' each of these before it reads them, so a value set from outside is lost on the next calc.
    ''' </summary>
    Private _finalContract As Decimal
    Private _unbilledContractAmount As Decimal
    Private _finalCost As Decimal
    Private _accruedCostToComplete As Decimal
    Private _finalGrossProfit As Decimal
    Private _finalGrossProfitPercent As Single
    Private _priorYearsGrossProfit As Decimal
    Private _priorYearsGrossProfitPercent As Single
    Private _currentYearsRevenue As Decimal
    Private _currentYearsCost As Decimal
    Private _currentYearsGrossProfit As Decimal
    Private _currentYearsGrossProfitPercent As Single

    Public Property finalContract() As Decimal
        Get
            finalContract = _finalContract
        End Get
        Set(ByVal value As Decimal)
            _finalContract = value
        End Set
    End Property

    Public Property unbilledContractAmount() As Decimal
        Get
            unbilledContractAmount = _unbilledContractAmount
        End Get
        Set(ByVal value As Decimal)
            _unbilledContractAmount = value
        End Set
    End Property

    Public Property finalCost() As Decimal
        Get
            finalCost = _finalCost
        End Get
        Set(ByVal value As Decimal)
            _finalCost = value
        End Set
    End Property

    Public Property accruedCostToComplete() As Decimal
        Get
            accruedCostToComplete = _accruedCostToComplete
        End Get
        Set(ByVal value As Decimal)
            _accruedCostToComplete = value
        End Set
    End Property

    Public Property finalGrossProfit() As Decimal
        Get
            finalGrossProfit = _finalGrossProfit
        End Get
        Set(ByVal value As Decimal)
            _finalGrossProfit = value
        End Set
    End Property

    Public Property finalGrossProfitPercent() As Single
        Get
            finalGrossProfitPercent = _finalGrossProfitPercent
        End Get
        Set(ByVal value As Single)
            _finalGrossProfitPercent = value
        End Set
    End Property

    Public Property priorYearsGrossProfit() As Decimal
        Get
            priorYearsGrossProfit = _priorYearsGrossProfit
        End Get
        Set(ByVal value As Decimal)
            _priorYearsGrossProfit = value
        End Set
    End Property

    Public Property priorYearsGrossProfitPercent() As Single
        Get
            priorYearsGrossProfitPercent = _priorYearsGrossProfitPercent
        End Get
        Set(ByVal value As Single)
            _priorYearsGrossProfitPercent = value
        End Set
    End Property

    Public Property currentYearsRevenue() As Decimal
        Get
            currentYearsRevenue = _currentYearsRevenue
        End Get
        Set(ByVal value As Decimal)
            _currentYearsRevenue = value
        End Set
    End Property

    Public Property currentYearsCost() As Decimal
        Get
            currentYearsCost = _currentYearsCost
        End Get
        Set(ByVal value As Decimal)
            _currentYearsCost = value
        End Set
    End Property

    Public Property currentYearsGrossProfit() As Decimal
        Get
            currentYearsGrossProfit = _currentYearsGrossProfit
        End Get
        Set(ByVal value As Decimal)
            _currentYearsGrossProfit = value
        End Set
    End Property

    Public Property currentYearsGrossProfitPercent() As Single
        Get
            currentYearsGrossProfitPercent = _currentYearsGrossProfitPercent
        End Get
        Set(ByVal value As Single)
            _currentYearsGrossProfitPercent = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the contract, its fiscal-year record and its era record to the base class; no figures
    ''' exist until calc runs.
    ''' </summary>
    Public Sub New(contract As classContracts.classContract, fiscalYearData As classContracts.classContract.classFiscalYearData, eraData As classContracts.classContract.classFiscalYearData.classEraData)
        MyBase.New(contract, fiscalYearData, eraData)
    End Sub

    ''' <summary>
    ''' Example: final contract 1000, incurred 700 and progress billing 800 give unbilled 200. With
    ''' costRevenue and 200 still to spend, accrued cost is 200, profit 100 and final cost 900.
    ''' </summary>
    Friend Overrides Sub calc()
        Dim finalEstimatedCostToComplete As Decimal
        Dim estimatedGrossProfitToBeEarned As Decimal

        Dim contractCostsIncurredToDate As Decimal
        Dim progressBilling As Decimal

        Dim decimalPlaces As Integer

        ' The four locals get values in this method only through calcContract, so every later step
        ' depends on what that call leaves in them.
        calcContract(finalContract, contractCostsIncurredToDate, progressBilling, finalEstimatedCostToComplete, estimatedGrossProfitToBeEarned)
        unbilledContractAmount = finalContract - progressBilling
        ' With type costRevenue the cost to complete is given and profit is derived. Any other type takes
        ' profit as given and derives the cost. Either way, final contract = incurred + accrued
        ' cost + profit.
        Select Case estimateType
            Case classContracts.classContract.enumEstimateType.costRevenue
                accruedCostToComplete = finalEstimatedCostToComplete
                finalGrossProfit = finalContract - contractCostsIncurredToDate - finalEstimatedCostToComplete
            Case Else
                accruedCostToComplete = finalContract - contractCostsIncurredToDate - estimatedGrossProfitToBeEarned
                finalGrossProfit = estimatedGrossProfitToBeEarned
        End Select
        ' Both branches give finalCost + finalGrossProfit = finalContract before rounding.
        finalCost = contractCostsIncurredToDate + accruedCostToComplete
        finalGrossProfitPercent = percentSingle(finalContract, finalGrossProfit)


        ' Prior-year profit uses only amounts recorded for earlier years, so the estimate type
        ' does not affect it. Unlike the current-year amounts, it is not rounded below.
        priorYearsGrossProfit = priorYearsRevenue - fiscalYearData.priorYearsCost
        priorYearsGrossProfitPercent = percentSingle(priorYearsRevenue, priorYearsGrossProfit)

        ' Whatever the earlier years have not recognised lands in the current year. With prior
        ' revenue 600 and prior cost 550, the example gives revenue 400, cost 350 and profit 50.
        currentYearsRevenue = finalContract - priorYearsRevenue
        currentYearsCost = finalCost - fiscalYearData.priorYearsCost
        currentYearsGrossProfit = currentYearsRevenue - currentYearsCost
        currentYearsGrossProfitPercent = percentSingle(currentYearsRevenue, currentYearsGrossProfit)

        '' compensate for lack of rounding when calculations were made
        decimalPlaces = 0
        ' Decimal.Round with no mode rounds halves to even, so 2.5 becomes 2. The Single
        ' percentages were taken from the unrounded amounts and stay as they are.
        finalContract = Decimal.Round(finalContract, decimalPlaces)
        unbilledContractAmount = Decimal.Round(unbilledContractAmount, decimalPlaces)

        finalCost = Decimal.Round(finalCost, decimalPlaces)
        accruedCostToComplete = Decimal.Round(accruedCostToComplete, decimalPlaces)
        finalGrossProfit = Decimal.Round(finalGrossProfit, decimalPlaces)
        currentYearsRevenue = Decimal.Round(currentYearsRevenue, decimalPlaces)
        currentYearsCost = Decimal.Round(currentYearsCost, decimalPlaces)
        currentYearsGrossProfit = Decimal.Round(currentYearsGrossProfit, decimalPlaces)
    End Sub
End Class
