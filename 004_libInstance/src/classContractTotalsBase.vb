''' <summary>
''' Sums per-contract figures into report totals for one era. classContractTotalsBase holds the
''' figures common to both kinds of contract, and add accumulates one contract's values into them.
''' Each derived class gets its own set of contracts from the era's instance in its constructor,
''' calls add for each, then sums its own extra figures. The completed totals can also return any
''' public total by name through GetFieldValue, which reads the summed value by reflection.
''' </summary>
Public Class classContractTotalsBase

    Public Property originalContractAmount As Decimal
    Public Property originalEstimatedCost As Decimal
    Public Property originalEstimatedGrossProfit As Decimal

    Public Property contractAmount As Decimal
    Public Property changeOrdersAndExtras As Decimal
    Public Property claimsAndPendingChanges As Decimal
    Public Property ContractCostsIncurredToDate As Decimal
    Public Property contractCostsIncurredToDateAdjustment As Decimal
    Public Property InventoryForLongTermContractsOrPrograms As Decimal
    Public Property inventoryForLongTermContractsOrProgramsAdjustment As Decimal
    Public Property ContractBillings As Decimal
    Public Property contractBillingsAdjustment As Decimal
    Public Property ContractCostsEstimatedCostToComplete As Decimal
    Public Property estimatedGrossProfit As Decimal
    Public Property estimateAdjustment As Decimal
    Public Property priorYearsRevenue As Decimal

    Public Property priorYearsCost As Decimal

    ''' <summary>
    ''' Adds rather than assigns, so each call accumulates one more contract; the totals start at
    ''' zero only because a new object's Decimal properties do, and passing the same contract twice
    ''' counts it twice.
    ''' </summary>
    Friend Sub add(contractBase As classContractBase)
        originalContractAmount += contractBase.originalContractAmount
        originalEstimatedCost += contractBase.originalEstimatedCost
        originalEstimatedGrossProfit += contractBase.originalEstimatedGrossProfit
        contractAmount += contractBase.contractAmount
        changeOrdersAndExtras += contractBase.changeOrdersAndExtras
        claimsAndPendingChanges += contractBase.claimsAndPendingChanges
        ContractCostsIncurredToDate += contractBase.ContractCostsIncurredToDate
        contractCostsIncurredToDateAdjustment += contractBase.contractCostsIncurredToDateAdjustment
        InventoryForLongTermContractsOrPrograms += contractBase.InventoryForLongTermContractsOrPrograms
        inventoryForLongTermContractsOrProgramsAdjustment += contractBase.inventoryForLongTermContractsOrProgramsAdjustment
        ContractBillings += contractBase.ContractBillings
        contractBillingsAdjustment += contractBase.contractBillingsAdjustment
        ContractCostsEstimatedCostToComplete += contractBase.ContractCostsEstimatedCostToComplete
        estimatedGrossProfit += contractBase.estimatedGrossProfit
        estimateAdjustment += contractBase.estimateAdjustment
        priorYearsRevenue += contractBase.priorYearsRevenue
        priorYearsCost += contractBase.priorYearsCost
    End Sub

End Class


''' <summary>
''' Totals are computed once in the constructor, so later changes to the contracts show up only in a
''' newly built object.
''' </summary>
Public Class classContractInProgressTotals
    Inherits classContractTotalsBase

    Public Property totalContract As Decimal

    Public Property estimatedGrossProfitAdjusted As Decimal
    Public Property ContractCostsEstimatedCostToCompleteAdjusted As Decimal
    Public Property ContractRevenueEarnedToDate As Decimal
    Public Property contractCostsIncurredToDateAdjusted As Decimal
    Public Property accruedLoss As Decimal
    Public Property progressBilling As Decimal
    Public Property CostsAndEarningsInExcessOfBillings As Decimal
    Public Property BillingsInExcessOfCostAndEarnings As Decimal
    Public Property currentYearsRevenue As Decimal
    Public Property currentYearsCost As Decimal
    Public Property currentYearsGrossProfit As Decimal
    Public Property ContractRevenueRevenueToComplete As Decimal
    Public Property backlogCostToComplete As Decimal
    Public Property ContractGrossProfitToBeEarned As Decimal

    Public Sub New(era As classEras.classEra)
        ' Shared figures go through add and the in-progress-only ones are summed inline below; an
        ' era with no contracts in progress leaves every total at zero.
        For Each c In era.eras.instance.contracts.getContractsInProgress(era, False, DateTime.MinValue, DateTime.MinValue)
            add(c)

            totalContract += c.totalContract
            estimatedGrossProfitAdjusted += c.estimatedGrossProfitAdjusted
            ContractCostsEstimatedCostToCompleteAdjusted += c.ContractCostsEstimatedCostToCompleteAdjusted
            ContractRevenueEarnedToDate += c.ContractRevenueEarnedToDate
            contractCostsIncurredToDateAdjusted += c.contractCostsIncurredToDateAdjusted
            accruedLoss += c.accruedLoss
            progressBilling += c.progressBilling
            CostsAndEarningsInExcessOfBillings += c.CostsAndEarningsInExcessOfBillings
            BillingsInExcessOfCostAndEarnings += c.BillingsInExcessOfCostAndEarnings
            currentYearsRevenue += c.currentYearsRevenue
            currentYearsCost += c.currentYearsCost
            currentYearsGrossProfit += c.currentYearsGrossProfit
            ContractRevenueRevenueToComplete += c.ContractRevenueRevenueToComplete
            backlogCostToComplete += c.backlogCostToComplete
            ContractGrossProfitToBeEarned += c.ContractGrossProfitToBeEarned
        Next
    End Sub

End Class

''' <summary>
''' Adds final, accrued and prior- and current-year figures to the base totals; its current-year
''' properties are declared here, apart from the in-progress class.
''' </summary>
Public Class classCompletedContractTotals
    Inherits classContractTotalsBase

    ''' <summary>
    ''' Runtime type of this object, cached by the constructor for the property lookup in
    ''' GetFieldValue.
    ''' </summary>
    Private t As Type

    Public Property finalCost As Decimal
    Public Property accruedCostToComplete As Decimal
    Public Property finalGrossProfit As Decimal
    Public Property priorYearsGrossProfit As Decimal

    Public Property currentYearsRevenue As Decimal
    Public Property currentYearsCost As Decimal
    Public Property currentYearsGrossProfit As Decimal

    Public Sub New(era As classEras.classEra)

        For Each c In era.eras.instance.contracts.getCompletedContracts(era)
            add(c)

            finalCost += c.finalCost
            accruedCostToComplete += c.accruedCostToComplete
            finalGrossProfit += c.finalGrossProfit
            priorYearsGrossProfit += c.priorYearsGrossProfit

            currentYearsRevenue += c.currentYearsRevenue
            currentYearsCost += c.currentYearsCost
            currentYearsGrossProfit += c.currentYearsGrossProfit
        Next
        ' Set after the loop so GetFieldValue can use it once construction finishes; GetType
        ' returns the runtime type, whose public properties include the inherited base totals.
        t = Me.GetType
    End Sub

    ''' <summary>
    ''' Returns a summed total chosen by its exact property name, as from a report field name. For
    ''' example, GetFieldValue("finalCost") returns the summed finalCost, while an unknown name
    ''' returns 0 unless throwException is True.
    ''' </summary>
    Public Function GetFieldValue(fieldName As String, Optional throwException As Boolean = False) As Decimal

        GetFieldValue = 0D

        Dim pi As Reflection.PropertyInfo
        pi = t.GetProperty(fieldName)

        ' A name that matches no public property either raises MissingFieldException or leaves the
        ' 0 set above as the result.
        If IsNothing(pi) Then
            If throwException Then Throw New MissingFieldException("classCompletedContractTotals", fieldName)
            Exit Function
        End If

        ' Every public property in these classes is Decimal, so CDec only unboxes the value.
        GetFieldValue = CDec(pi.GetValue(Me))

    End Function

End Class
