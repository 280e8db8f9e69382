' Shows one era of a contract in progress through properties that read and write the eraData
' record held by the base class. calc derives the era's figures with the chosen completion method.
' It measures percent complete, earned revenue and profit to date, then splits the gap between
' billing and earned revenue into over- and under-billing. After that it works out current-year,
' still-to-earn and ratio figures and rounds the amounts. The two over/under-billing setters rerun
' calc when their value changes, and calc writes those same properties, so one calc run can
' re-enter calc.
Imports libCommon

Public Class classContractInProgress
    Inherits classContractBase
    ''' <summary>
    ''' Stored on this object, not in eraData; isAwardedNotStarted's status parameter hides it.
    ''' </summary>
    Public Property status As classContracts.classContract.enumStatus
    ''' <summary>
    ''' From here on each property reads and writes the matching eraData member, so the figures
    ''' persist in the era record rather than on this object.
    ''' </summary>
    Public Property totalContract As Decimal
        Get
            totalContract = eraData.totalContract
        End Get
        Set(value As Decimal)
            eraData.totalContract = value
        End Set
    End Property

    Public Property estimatedGrossProfitAdjusted As Decimal
        Get
            estimatedGrossProfitAdjusted = eraData.estimatedGrossProfitAdjusted
        End Get
        Set(value As Decimal)
            eraData.estimatedGrossProfitAdjusted = value
        End Set
    End Property

    Public Property estimatedGrossProfitPercent As Single
        Get
            Return eraData.estimatedGrossProfitPercent
        End Get
        Set(value As Single)
            eraData.estimatedGrossProfitPercent = value
        End Set
    End Property

    Public Property ContractCostsEstimatedCostToCompleteAdjusted As Decimal
        Get
            Return eraData.ContractCostsEstimatedCostToCompleteAdjusted
        End Get
        Set(value As Decimal)
            eraData.ContractCostsEstimatedCostToCompleteAdjusted = value
        End Set
    End Property

    Public Property PercentageComplete As Single
        Get
            Return eraData.percentComplete
        End Get
        Set(value As Single)
            eraData.percentComplete = value
        End Set
    End Property

    Public Property ContractRevenueEarnedToDate As Decimal
        Get
            Return eraData.ContractRevenueEarnedToDate
        End Get
        Set(value As Decimal)
            eraData.ContractRevenueEarnedToDate = value
        End Set
    End Property

    Public Property contractCostsIncurredToDateAdjusted As Decimal
        Get
            contractCostsIncurredToDateAdjusted = eraData.ContractCostsIncurredToDateAdjusted
        End Get
        Set(value As Decimal)
            eraData.ContractCostsIncurredToDateAdjusted = value
        End Set
    End Property

    Public Property accruedLoss As Decimal
        Get
            accruedLoss = eraData.accruedLoss
        End Get
        Set(value As Decimal)
            eraData.accruedLoss = value
        End Set
    End Property

    Public Property ContractGrossProfitFromInceptionToDate As Decimal
        Get
            Return eraData.ContractGrossProfitFromInceptionToDate
        End Get
        Set(value As Decimal)
            eraData.ContractGrossProfitFromInceptionToDate = value
        End Set
    End Property

    Public Property ContractGrossProfitFromInceptionToDatePercent As Single
        Get
            Return eraData.ContractGrossProfitFromInceptionToDatePercent
        End Get
        Set(value As Single)
            eraData.ContractGrossProfitFromInceptionToDatePercent = value
        End Set
    End Property

    Public Property progressBilling As Decimal
        Get
            progressBilling = eraData.progressBilling
        End Get
        Set(value As Decimal)
            eraData.progressBilling = value
        End Set
    End Property

    Public Property combinedOpenContractBillingOption As classContracts.enumCombinedOpenContractBillingOption
        Get
            combinedOpenContractBillingOption = eraData.combinedOpenContractBillingOption
        End Get
        Set(value As classContracts.enumCombinedOpenContractBillingOption)
            ' Writes only on change. The two setters below use this option to record which
            ' over/under-billing side last received a new value.
            If eraData.combinedOpenContractBillingOption <> value Then
                eraData.combinedOpenContractBillingOption = value
            End If
        End Set
    End Property

    Public Property CostsAndEarningsInExcessOfBillings As Decimal
        Get
            CostsAndEarningsInExcessOfBillings = eraData.CostsAndEarningsInExcessOfBillings
        End Get
        Set(value As Decimal)
            ' A changed value is stored, the option is switched to force this side, and calc
            ' reruns. calc writes this property too, so the nested call stops recursing only once
            ' the value it writes equals the stored one. On the miscellaneous-contracts path, calc
            ' puts eraData.overUnderBillingsForceValue into this field.
            If eraData.CostsAndEarningsInExcessOfBillings <> value Then
                eraData.CostsAndEarningsInExcessOfBillings = value
                combinedOpenContractBillingOption = classContracts.enumCombinedOpenContractBillingOption.forceCostsAndEarningsInExcessOfBillings
                calc()
            End If
        End Set
    End Property

    Public Property BillingsInExcessOfCostAndEarnings As Decimal
        Get
            BillingsInExcessOfCostAndEarnings = eraData.BillingsInExcessOfCostAndEarnings
        End Get
        Set(value As Decimal)
            ' Billings-side counterpart of the setter above, with the same forcing and re-entry
            ' into calc.
            If eraData.BillingsInExcessOfCostAndEarnings <> value Then
                eraData.BillingsInExcessOfCostAndEarnings = value
                combinedOpenContractBillingOption = classContracts.enumCombinedOpenContractBillingOption.forceBillingsInExcessOfCostAndEarnings
                calc()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter and the ones below only skip writing an unchanged value; they never trigger
    ''' calc.
    ''' </summary>
    Public Property currentYearsRevenue As Decimal
        Get
            Return eraData.currentYearsRevenue
        End Get
        Set(value As Decimal)
            If eraData.currentYearsRevenue <> value Then
                eraData.currentYearsRevenue = value
            End If
        End Set
    End Property

    Public Property currentYearsCost As Decimal
        Get
            Return eraData.currentYearsCost
        End Get
        Set(value As Decimal)
            If eraData.currentYearsCost <> value Then
                eraData.currentYearsCost = value
            End If
        End Set
    End Property

    Public Property currentYearsGrossProfit As Decimal
        Get
            Return eraData.currentYearsGrossProfit
        End Get
        Set(value As Decimal)
            If eraData.currentYearsGrossProfit <> value Then
                eraData.currentYearsGrossProfit = value
            End If
            eraData.currentYearsGrossProfit = value
        End Set
    End Property

    Public Property currentYearsGrossProfitPercent As Single
        Get
            Return eraData.currentYearsGrossProfitPercent
        End Get
        Set(value As Single)
            If eraData.currentYearsGrossProfitPercent <> value Then
                eraData.currentYearsGrossProfitPercent = value
            End If
        End Set
    End Property

    'Returns the revenue amount still to be earned
    Public Property ContractRevenueRevenueToComplete As Decimal
        Get
            Return eraData.ContractRevenueRevenueToComplete
        End Get
        Set(value As Decimal)
            If eraData.ContractRevenueRevenueToComplete <> value Then
                eraData.ContractRevenueRevenueToComplete = value
            End If
        End Set
    End Property

    Public Property backlogCostToComplete As Decimal
        Get
            Return eraData.backlogCostToComplete
        End Get
        Set(value As Decimal)
            If eraData.backlogCostToComplete <> value Then
                eraData.backlogCostToComplete = value
            End If
        End Set
    End Property

    Public Property ContractGrossProfitToBeEarned As Decimal
        Get
            Return eraData.ContractGrossProfitToBeEarned
        End Get
        Set(value As Decimal)
            If eraData.ContractGrossProfitToBeEarned <> value Then
                eraData.ContractGrossProfitToBeEarned = value
            End If
        End Set
    End Property


    Public Property ContractGrossProfitToBeEarnedPercent As Single
        Get
            Return eraData.ContractGrossProfitToBeEarnedPercent
        End Get
        Set(value As Single)
            If eraData.ContractGrossProfitToBeEarnedPercent <> value Then
                eraData.ContractGrossProfitToBeEarnedPercent = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes the records to the base class; nothing is computed until calc runs.
    ''' </summary>
    Public Sub New(contract As classContracts.classContract, fiscalYearData As classContracts.classContract.classFiscalYearData, eraData As classContracts.classContract.classFiscalYearData.classEraData)
        MyBase.New(contract, fiscalYearData, eraData)
    End Sub

    ''' <summary>
    ''' Running example: total 1000, incurred 300, cost to complete 500, estimated profit 200,
    ''' billing 400, and PercentageComplete coming out as 0.375.
    ''' </summary>
    Friend Overrides Sub calc()
        Dim decimalPlaces As Integer
        Dim progressBillingsInExcessOfEarnings As Decimal

        Dim roundingDecimalPlaces As Integer

        calcContract(totalContract, contractCostsIncurredToDateAdjusted, progressBilling, ContractCostsEstimatedCostToCompleteAdjusted, estimatedGrossProfitAdjusted)

        decimalPlaces = 0
        ' Later steps use PercentageComplete as a fraction of 1, as in 1 - PercentageComplete.
        ' costToCost and costPlus both measure it as incurred cost over incurred plus cost to
        ' complete. For any value not listed, the stored PercentageComplete is left unchanged.
        Select Case completionCalculationMethod
            Case enumContractCompletionCalculationMethod.costToCost
                PercentageComplete = moduleSysGeneral.percentSingle((contractCostsIncurredToDateAdjusted + ContractCostsEstimatedCostToCompleteAdjusted), contractCostsIncurredToDateAdjusted)
            Case enumContractCompletionCalculationMethod.costPlus
                PercentageComplete = moduleSysGeneral.percentSingle((contractCostsIncurredToDateAdjusted + ContractCostsEstimatedCostToCompleteAdjusted), contractCostsIncurredToDateAdjusted)
            Case enumContractCompletionCalculationMethod.fixedPercentComplete
                PercentageComplete = fixedPercentageComplete
                If PercentageComplete <> 0 Then
                    ' Back-solves the cost to complete so that incurred / (incurred + cost to
                    ' complete) equals the fixed fraction: 300 at 0.25 gives 300*0.75/0.25 = 900.
                    ' The arithmetic is done in Single. A zero fraction takes the else branch
                    ' instead of dividing by zero.
                    ContractCostsEstimatedCostToCompleteAdjusted = Math.Round((Convert.ToSingle(contractCostsIncurredToDateAdjusted) * (1 - PercentageComplete)) / PercentageComplete, decimalPlaces)
                Else
                    ContractCostsEstimatedCostToCompleteAdjusted = 0
                End If
            Case enumContractCompletionCalculationMethod.fixedContractEarnings
                ' Here earned revenue is fixed and percent complete follows from it, the reverse
                ' of the other methods. The earned-revenue and profit steps below treat this
                ' method separately.
                ContractRevenueEarnedToDate = fixedContractEarnings
                PercentageComplete = moduleSysGeneral.percentSingle(totalContract, ContractRevenueEarnedToDate)
        End Select
        accruedLoss = 0
        If completionCalculationMethod <> enumContractCompletionCalculationMethod.fixedContractEarnings Then
            ' Estimated profit -100 with incurred 60 accrues the full 100 loss and gives earned
            ' revenue -40. Incurred 500 accrues nothing and gives earned revenue 400.
            If estimatedGrossProfitAdjusted < 0 Then
                If contractCostsIncurredToDateAdjusted <= Math.Abs(estimatedGrossProfitAdjusted) Then
                    accruedLoss = -estimatedGrossProfitAdjusted
                End If
                ContractRevenueEarnedToDate = contractCostsIncurredToDateAdjusted + estimatedGrossProfitAdjusted
            Else
                ' Incurred cost plus the completed share of profit, done in Single: 200*0.375 +
                ' 300 = 375.
                ContractRevenueEarnedToDate = Math.Round((Convert.ToSingle(estimatedGrossProfitAdjusted) * PercentageComplete) + Convert.ToSingle(contractCostsIncurredToDateAdjusted), decimalPlaces)
            End If
        End If
        If completionCalculationMethod <> enumContractCompletionCalculationMethod.fixedContractEarnings Then
            ' Only a positive estimate is spread by percent complete; a zero or negative estimate
            ' is taken in full to date.
            If estimatedGrossProfitAdjusted > 0 Then
                ContractGrossProfitFromInceptionToDate = Math.Round(PercentageComplete * Convert.ToSingle(estimatedGrossProfitAdjusted), decimalPlaces)
            Else
                ContractGrossProfitFromInceptionToDate = estimatedGrossProfitAdjusted
            End If
        Else
            ContractGrossProfitFromInceptionToDate = ContractRevenueEarnedToDate - contractCostsIncurredToDateAdjusted
        End If

        ' In the accrued-loss case, profit to date becomes -100 + 100 = 0; where no loss was
        ' accrued, the full -100 stays.
        ContractGrossProfitFromInceptionToDate += accruedLoss

        ' Billing 400 against earned revenue 375 gives 25; a positive value means billing runs
        ' ahead.
        progressBillingsInExcessOfEarnings = progressBilling - ContractRevenueEarnedToDate

        ' Every branch keeps CostsAndEarningsInExcessOfBillings +
        ' BillingsInExcessOfCostAndEarnings = -progressBillingsInExcessOfEarnings, so over-billing
        ' is held as a negative billings figure: 25 gives billings -25. Each write that changes
        ' one of them goes through its setter and re-enters calc.
        If contract.MiscellaneousContractsFlag Then
            'If so, we will be looking if there's an entry into the progressBillingsInExcessOfEarnings as total for this group, and then separate into the costs vs billings amounts                
            Select Case combinedOpenContractBillingOption
                Case classContracts.enumCombinedOpenContractBillingOption.noForce 'We don't have a record of this group, so we are potentially going to create the first one. Assume that it has to be either billings or costs but not both. Force the larger of the two to 0       
                    If progressBillingsInExcessOfEarnings > 0 Then 'Billing! Make the costs portion 0
                        BillingsInExcessOfCostAndEarnings = -progressBillingsInExcessOfEarnings
                        CostsAndEarningsInExcessOfBillings = 0
                    Else
                        CostsAndEarningsInExcessOfBillings = -progressBillingsInExcessOfEarnings
                        BillingsInExcessOfCostAndEarnings = 0
                    End If
                Case classContracts.enumCombinedOpenContractBillingOption.forceCostsAndEarningsInExcessOfBillings
                    'To force, we will just do the progressBillings so that it adds out to the 1 field we find, the rest will be forced into the billings field
                    CostsAndEarningsInExcessOfBillings = eraData.overUnderBillingsForceValue
                    ' With force value 30 and excess 25, costs is 30 and billings is -55, still
                    ' summing to -25.
                    BillingsInExcessOfCostAndEarnings = -(CostsAndEarningsInExcessOfBillings + progressBillingsInExcessOfEarnings)
                Case classContracts.enumCombinedOpenContractBillingOption.forceBillingsInExcessOfCostAndEarnings
                    'To force, we will just do the progressBillings so that it adds out to the 1 field we find, the rest will be forced into the costs field
                    BillingsInExcessOfCostAndEarnings = eraData.overUnderBillingsForceValue
                    CostsAndEarningsInExcessOfBillings = -BillingsInExcessOfCostAndEarnings - progressBillingsInExcessOfEarnings
            End Select
        Else
            ' Contracts without the flag always take this split, whatever the billing option
            ' holds.
            If progressBillingsInExcessOfEarnings > 0 Then 'Billing! Make the costs portion 0
                BillingsInExcessOfCostAndEarnings = -progressBillingsInExcessOfEarnings
                CostsAndEarningsInExcessOfBillings = 0
            Else
                CostsAndEarningsInExcessOfBillings = -progressBillingsInExcessOfEarnings
                BillingsInExcessOfCostAndEarnings = 0
            End If
        End If
        Dim intactRevenueByYear As Decimal = priorYearsRevenue - fiscalYearData.priorYearsCost
        ' With prior revenue 100 and prior cost 80, the example gives current-year revenue 275,
        ' cost 220 and profit 55.
        currentYearsRevenue = ContractRevenueEarnedToDate - priorYearsRevenue
        currentYearsCost = contractCostsIncurredToDateAdjusted - fiscalYearData.priorYearsCost

        currentYearsGrossProfit = currentYearsRevenue - currentYearsCost

        ContractRevenueRevenueToComplete = totalContract - ContractRevenueEarnedToDate

        ' Remaining estimated cost is 1000 - 200 - 300 = 500. Revenue to complete is 625, so
        ' profit still to earn is 125, which with the 75 earned to date makes up the 200 estimate.
        ' accruedLoss is added here as it was to profit to date.
        backlogCostToComplete = totalContract - estimatedGrossProfitAdjusted - contractCostsIncurredToDateAdjusted

        ContractGrossProfitToBeEarned = (ContractRevenueRevenueToComplete - backlogCostToComplete) + accruedLoss

        ' These four ratios are plain fractions: 125/625 gives 0.2. A denominator of zero or less
        ' yields 0. The Decimal results are narrowed to Single.
        If ContractRevenueRevenueToComplete > 0 Then
            ContractGrossProfitToBeEarnedPercent = (ContractGrossProfitToBeEarned / ContractRevenueRevenueToComplete)
        Else
            ContractGrossProfitToBeEarnedPercent = 0
        End If

        If ContractRevenueEarnedToDate > 0 Then
            ContractGrossProfitFromInceptionToDatePercent = (ContractGrossProfitFromInceptionToDate / ContractRevenueEarnedToDate)
        Else
            ContractGrossProfitFromInceptionToDatePercent = 0
        End If

        If currentYearsRevenue > 0 Then
            currentYearsGrossProfitPercent = (currentYearsGrossProfit / currentYearsRevenue)
        Else
            currentYearsGrossProfitPercent = 0
        End If

        If totalContract > 0 Then
            estimatedGrossProfitPercent = (estimatedGrossProfitAdjusted / totalContract)
        Else
            estimatedGrossProfitPercent = 0
        End If

        '' compensate for lack of rounding when calculations were made
        roundingDecimalPlaces = 0
        ' Amounts are rounded half to even after the ratios were taken. PercentageComplete and the
        ' cost to complete are not rounded here. If rounding changes an over/under-billing figure,
        ' its setter forces that side and reruns calc.
        totalContract = Decimal.Round(totalContract, roundingDecimalPlaces)
        estimatedGrossProfitAdjusted = Decimal.Round(estimatedGrossProfitAdjusted, roundingDecimalPlaces)
        ContractRevenueEarnedToDate = Decimal.Round(ContractRevenueEarnedToDate, roundingDecimalPlaces)
        contractCostsIncurredToDateAdjusted = Decimal.Round(contractCostsIncurredToDateAdjusted, roundingDecimalPlaces)
        accruedLoss = Decimal.Round(accruedLoss, roundingDecimalPlaces)
        ContractGrossProfitFromInceptionToDate = Decimal.Round(ContractGrossProfitFromInceptionToDate, roundingDecimalPlaces)
        progressBilling = Decimal.Round(progressBilling, roundingDecimalPlaces)
        CostsAndEarningsInExcessOfBillings = Decimal.Round(CostsAndEarningsInExcessOfBillings, roundingDecimalPlaces)
        BillingsInExcessOfCostAndEarnings = Decimal.Round(BillingsInExcessOfCostAndEarnings, roundingDecimalPlaces)
        currentYearsRevenue = Decimal.Round(currentYearsRevenue, roundingDecimalPlaces)
        currentYearsCost = Decimal.Round(currentYearsCost, roundingDecimalPlaces)
        currentYearsGrossProfit = Decimal.Round(currentYearsGrossProfit, roundingDecimalPlaces)
        ContractRevenueRevenueToComplete = Decimal.Round(ContractRevenueRevenueToComplete, roundingDecimalPlaces)
        backlogCostToComplete = Decimal.Round(backlogCostToComplete, roundingDecimalPlaces)
        ContractGrossProfitToBeEarned = Decimal.Round(ContractGrossProfitToBeEarned, roundingDecimalPlaces)
    End Sub

    ''' <summary>
    ''' With no status passed in, the status comes from the award, start and end dates measured
    ''' against the window. Both bounds are moved one day later, a bound without a value stays
    ''' Nothing, and the pair is passed twice to getStatus. If a status is passed in, the dates are
    ''' ignored.
    ''' </summary>
    Public Function isAwardedNotStarted(dateAfter As Date?, dateBefore As Date?, Optional status As classContracts.classContract.enumStatus = classContracts.classContract.enumStatus.unknown) As Boolean
        Dim inclusiveDateAfter As Date?
        Dim inclusiveDateBefore As Date?

        If status = classContracts.classContract.enumStatus.unknown Then
            inclusiveDateAfter = Nothing
            inclusiveDateBefore = Nothing
            If Not IsNothing(dateAfter) Then inclusiveDateAfter = DateAdd(DateInterval.Day, 1, dateAfter.Value)
            If Not IsNothing(dateBefore) Then inclusiveDateBefore = DateAdd(DateInterval.Day, 1, dateBefore.Value)
            status = classContracts.classContract.getStatus(contractAwardDate, ContractStartDate, ContractEndDate, inclusiveDateAfter, inclusiveDateBefore, inclusiveDateAfter, inclusiveDateBefore)
        End If
        Return classContracts.classContract.isAwardedNotStarted(status)
    End Function

End Class
