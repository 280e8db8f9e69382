' Binds one contract, one of its fiscal-year records and one of its era records to the forms. Each
' property reads or writes straight through to one of those three objects, and most setters, on a
' real change, call the overridable calc hook and raise PropertyChanged under the caller's name.
' The three-argument constructor supplies the three objects; with the parameterless one they must
' be assigned before any property is read. calcContract derives the contract total, the adjusted
' costs and billings, the estimated cost to complete and the gross profit, picking formulas by
' completion method, estimate type and cost-plus settings, and writes some results back through
' the setters. getToolTip renders the contract's header fields as an HTML table.
Imports System.ComponentModel
Imports libCommon

Public Class classContractBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Source of the contract-level values (number, name, dates, original amount and profit) and
    ''' the route to the contracts collection and entity settings read by calcContract,
    ''' contractNumberOrName and getToolTip.
    ''' </summary>
    Friend contract As classContracts.classContract
    ''' <summary>
    ''' Holds the year-level values contractAmount, priorYearsRevenue and priorYearsCost; every
    ''' other editable figure below lives on eraData.
    ''' </summary>
    Friend fiscalYearData As classContracts.classContract.classFiscalYearData
    Friend eraData As classContracts.classContract.classFiscalYearData.classEraData
    Public index As Integer



#Region "Fields that have  binding on the forms"

    ''' <summary>
    ''' Raised only through NotifyPropertyChanged, which names the property that changed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Property ContractNumber As String
        Get
            Return contract.ContractNumber
        End Get
        Set(value As String)
            ' The shared Object.Equals accepts Nothing on either side, so assigning Nothing over
            ' Nothing raises no event.
            If Not Object.Equals(contract.ContractNumber, value) Then
                contract.ContractNumber = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property ContractName As String
        Get
            Return contract.ContractName
        End Get
        Set(value As String)
            If Not Object.Equals(contract.ContractName, value) Then
                contract.ContractName = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The choice between number and name comes from the entity-wide useContractNumber setting, not
    ''' from this contract.
    ''' </summary>
    Public ReadOnly Property contractNumberOrName As String
        Get
            If contract.contracts.instance.entity.useContractNumber Then
                Return ContractNumber
            Else
                Return ContractName
            End If
        End Get
    End Property
    Public ReadOnly Property contractAwardDate As Date?
        Get
            Return contract.contractAwardDate
        End Get
    End Property

    Public ReadOnly Property ContractStartDate As Date?
        Get
            Return contract.ContractStartDate
        End Get
    End Property

    Public ReadOnly Property ContractEndDate As Date?
        Get
            Return contract.ContractEndDate
        End Get
    End Property

    Public Property originalContractAmount As Decimal
        Get
            Return contract.originalContractAmount
        End Get
        Set(value As Decimal)
            If contract.originalContractAmount <> value Then
                contract.originalContractAmount = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Derived from the two original figures, for example an amount of 100,000 with a profit of
    ''' 15,000 gives a cost of 85,000.
    ''' </summary>
    Public ReadOnly Property originalEstimatedCost As Decimal
        Get
            Return contract.originalContractAmount - contract.originalEstimatedGrossProfit
        End Get
    End Property

    Public Property originalEstimatedGrossProfit As Decimal
        Get
            Return contract.originalEstimatedGrossProfit
        End Get
        Set(value As Decimal)
            If contract.originalEstimatedGrossProfit <> value Then
                contract.originalEstimatedGrossProfit = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses the same two original figures as originalEstimatedCost, passed to percentSingle as
    ''' amount then profit.
    ''' </summary>
    Public ReadOnly Property originalEstimatedGrossProfitPercent As Single
        Get
            Return percentSingle(contract.originalContractAmount, contract.originalEstimatedGrossProfit)
        End Get
    End Property
    ''' <summary>
    ''' Read from the fiscal-year record, not the era record, and used by calcContract as the base
    ''' of the contract total.
    ''' </summary>
    Public Property contractAmount As Decimal
        Get
            Return fiscalYearData.contractAmount
        End Get
        Set(value As Decimal)
            ' The inequality check keeps an unchanged value from calling calc or raising the
            ' event, which matters because calcContract writes several of these properties back
            ' through their setters.
            If fiscalYearData.contractAmount <> value Then
                fiscalYearData.contractAmount = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Added to contractAmount by calcContract to form the contract total whenever that total is
    ''' not built from costs.
    ''' </summary>
    Public Property changeOrdersAndExtras As Decimal
        Get
            Return eraData.changeOrdersAndExtras
        End Get
        Set(value As Decimal)
            If eraData.changeOrdersAndExtras <> value Then
                eraData.changeOrdersAndExtras = value
                NotifyPropertyChanged()
                calc()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept on the era record but not used by calcContract.
    ''' </summary>
    Public Property claimsAndPendingChanges As Decimal
        Get
            Return eraData.claimsAndPendingChanges
        End Get
        Set(value As Decimal)
            If eraData.claimsAndPendingChanges <> value Then
                eraData.claimsAndPendingChanges = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ContractCostsIncurredToDate As Decimal
        Get
            Return eraData.ContractCostsIncurredToDate
        End Get
        Set(value As Decimal)
            If eraData.ContractCostsIncurredToDate <> value Then
                eraData.ContractCostsIncurredToDate = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Added to ContractCostsIncurredToDate by calcContract only when the contracts collection has
    ''' useAdjustments set.
    ''' </summary>
    Public Property contractCostsIncurredToDateAdjustment As Decimal
        Get
            Return eraData.contractCostsIncurredToDateAdjustment
        End Get
        Set(value As Decimal)
            If eraData.contractCostsIncurredToDateAdjustment <> value Then
                eraData.contractCostsIncurredToDateAdjustment = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property InventoryForLongTermContractsOrPrograms As Decimal
        Get
            Return eraData.InventoryForLongTermContractsOrPrograms
        End Get
        Set(value As Decimal)
            If eraData.InventoryForLongTermContractsOrPrograms <> value Then
                eraData.InventoryForLongTermContractsOrPrograms = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property inventoryForLongTermContractsOrProgramsAdjustment As Decimal
        Get
            Return eraData.inventoryForLongTermContractsOrProgramsAdjustment
        End Get
        Set(value As Decimal)
            If eraData.inventoryForLongTermContractsOrProgramsAdjustment <> value Then
                eraData.inventoryForLongTermContractsOrProgramsAdjustment = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property ContractBillings As Decimal
        Get
            Return eraData.ContractBillings
        End Get
        Set(value As Decimal)
            If eraData.ContractBillings <> value Then
                eraData.ContractBillings = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Added to ContractBillings by calcContract only when useAdjustments is set.
    ''' </summary>
    Public Property contractBillingsAdjustment As Decimal
        Get
            Return eraData.contractBillingsAdjustment
        End Get
        Set(value As Decimal)
            If eraData.contractBillingsAdjustment <> value Then
                eraData.contractBillingsAdjustment = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' In calcContract, costRevenue makes the estimated cost to complete the input and derives
    ''' gross profit; any other value makes gross profit the input and derives the cost to complete.
    ''' </summary>
    Public Property estimateType As classContracts.classContract.enumEstimateType
        Get
            Return eraData.estimateType
        End Get
        Set(value As classContracts.classContract.enumEstimateType)
            If eraData.estimateType <> value Then
                eraData.estimateType = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property ContractCostsEstimatedCostToComplete As Decimal
        Get
            Return eraData.ContractCostsEstimatedCostToComplete
        End Get
        Set(value As Decimal)
            If eraData.ContractCostsEstimatedCostToComplete <> value Then
                eraData.ContractCostsEstimatedCostToComplete = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property estimatedGrossProfit As Decimal
        Get
            Return eraData.estimatedGrossProfit
        End Get
        Set(value As Decimal)
            If eraData.estimatedGrossProfit <> value Then
                eraData.estimatedGrossProfit = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Under useAdjustments, calcContract adds this to the cost to complete for costRevenue
    ''' estimates and to gross profit for the others.
    ''' </summary>
    Public Property estimateAdjustment As Decimal
        Get
            Return eraData.estimateAdjustment
        End Get
        Set(value As Decimal)
            If eraData.estimateAdjustment <> value Then
                eraData.estimateAdjustment = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds a short label for the method, for example a cost-plus fee of 5000 gives "Cost plus"
    ''' followed by 5000 in currency format, with "*" appended when a guaranteed maximum applies; a
    ''' method not listed gives an empty string. Format here uses the current thread culture, unlike
    ''' getToolTip, which uses the entity's culture.
    ''' </summary>
    Public ReadOnly Property completionCalculationText As String
        Get
            Dim strResult As String = ""
            Select Case eraData.completionCalculationMethod
                Case enumContractCompletionCalculationMethod.costToCost
                    strResult = "Cost to cost"
                Case enumContractCompletionCalculationMethod.costPlus
                    Select Case eraData.costPlusType
                        Case classContracts.classContract.enumCostPlusType.fee
                            strResult = $"Cost plus {Format(eraData.costPlusFee, "C0")}"
                        Case Else
                            strResult = $"Cost plus {Format(eraData.costPlusPercent, "P2")}"
                    End Select
                    If eraData.guaranteedMaximum Then strResult &= "*"
                Case enumContractCompletionCalculationMethod.fixedPercentComplete
                    strResult = $"Fixed {Format(eraData.fixedPercentageComplete, "P2")} complete"
                Case enumContractCompletionCalculationMethod.fixedContractEarnings
                    strResult = $"Fixed earnings:{Format(eraData._fixedContractEarnings, "C0")}"
            End Select
            Return strResult
        End Get
    End Property
    Public Property completionCalculationMethod As enumContractCompletionCalculationMethod
        Get
            Return eraData.completionCalculationMethod
        End Get
        Set(value As enumContractCompletionCalculationMethod)
            If eraData.completionCalculationMethod <> value Then
                eraData.completionCalculationMethod = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Exposes the method as its numeric value in text form. The setter writes the field through
    ''' Enum.TryParse, which accepts either the number or the member name and stores the enum's zero
    ''' value when parsing fails.
    ''' </summary>
    Public Property completionCalculationMethodItemData As String
        Get
            Return Int(eraData.completionCalculationMethod).ToString
        End Get
        Set(value As String)
            [Enum].TryParse(value, eraData.completionCalculationMethod)
        End Set
    End Property
    ''' <summary>
    ''' Exposes the method as its member name.
    ''' </summary>
    Public Property completionCalculationMethodToString As String
        Get
            Return completionCalculationMethod.ToString
        End Get
        Set(value As String)
            ' Passing a property ByRef makes VB copy the parsed value back through the
            ' completionCalculationMethod setter, so calc and the change event run if the value
            ' differs. A failed parse is written back as the enum's zero value.
            [Enum].TryParse(value, completionCalculationMethod)
        End Set
    End Property

    ''' <summary>
    ''' Fits an option-button binding: True selects costToCost, while False changes nothing and
    ''' leaves the choice to whichever other option is set.
    ''' </summary>
    Public Property completionCalculationMethodIsCostToCost As Boolean
        Get
            Return completionCalculationMethod = enumContractCompletionCalculationMethod.costToCost
        End Get
        Set(value As Boolean)
            If value Then completionCalculationMethod = enumContractCompletionCalculationMethod.costToCost
        End Set
    End Property
    Public Property costPlusType As classContracts.classContract.enumCostPlusType
        Get
            Return eraData.costPlusType
        End Get
        Set(value As classContracts.classContract.enumCostPlusType)
            If eraData.costPlusType <> value Then
                eraData.costPlusType = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' True selects the fee type and False selects percent, writing the era field directly.
    ''' </summary>
    Public Property costPlusTypeFee As Boolean
        Get
            Return eraData.costPlusType = classContracts.classContract.enumCostPlusType.fee
        End Get
        Set(value As Boolean)
            If value Then
                eraData.costPlusType = classContracts.classContract.enumCostPlusType.fee
            Else
                eraData.costPlusType = classContracts.classContract.enumCostPlusType.percent
            End If
        End Set
    End Property
    ''' <summary>
    ''' In cost plus, this fee is an input when estimateType is costRevenue; otherwise calcContract
    ''' overwrites it with the adjusted gross profit.
    ''' </summary>
    Public Property costPlusFee As Decimal
        Get
            Return eraData.costPlusFee
        End Get
        Set(value As Decimal)
            If eraData.costPlusFee <> value Then
                eraData.costPlusFee = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Treated as a fraction: calcContract multiplies costs by one plus this value, and the label
    ''' shows 0.1 as 10.00%.
    ''' </summary>
    Public Property costPlusPercent As Single
        Get
            Return eraData.costPlusPercent
        End Get
        Set(value As Single)
            If eraData.costPlusPercent <> value Then
                eraData.costPlusPercent = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' When set, calcContract caps a cost-plus contract total at guaranteedMaximumValue.
    ''' </summary>
    Public Property guaranteedMaximum As Boolean
        Get
            Return eraData.guaranteedMaximum
        End Get
        Set(value As Boolean)
            If eraData.guaranteedMaximum <> value Then
                eraData.guaranteedMaximum = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property guaranteedMaximumValue As Decimal
        Get
            Return eraData.guaranteedMaximumValue
        End Get
        Set(value As Decimal)
            If eraData.guaranteedMaximumValue <> value Then
                eraData.guaranteedMaximumValue = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only used by calcContract for cost-plus contracts with a guaranteed maximum whose total
    ''' stays at or below that maximum.
    ''' </summary>
    Public Property sharedSavings As Boolean
        Get
            Return eraData.sharedSavings
        End Get
        Set(value As Boolean)
            If eraData.sharedSavings <> value Then
                eraData.sharedSavings = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' A fraction of the savings under the guaranteed maximum that calcContract adds to gross
    ''' profit.
    ''' </summary>
    Public Property sharedSavingsPercent As Single
        Get
            Return eraData.sharedSavingsPercent
        End Get
        Set(value As Single)
            If eraData.sharedSavingsPercent <> value Then
                eraData.sharedSavingsPercent = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' A fraction, since the label formats it with "P2".
    ''' </summary>
    Public Property fixedPercentageComplete As Single
        Get
            Return eraData.fixedPercentageComplete
        End Get
        Set(value As Single)
            If eraData.fixedPercentageComplete <> value Then
                eraData.fixedPercentageComplete = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property fixedContractEarnings As Decimal
        Get
            Return eraData.fixedContractEarnings
        End Get
        Set(value As Decimal)
            eraData.fixedContractEarnings = value
            calc()
            NotifyPropertyChanged()
        End Set
    End Property
    Public Property priorYearsRevenue As Decimal
        Get
            Return fiscalYearData.priorYearsRevenue
        End Get
        Set(value As Decimal)
            If fiscalYearData.priorYearsRevenue <> value Then
                fiscalYearData.priorYearsRevenue = value
                calc()
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Public Property priorYearsCost As Decimal
        Get
            Return fiscalYearData.priorYearsCost
        End Get
        Set(value As Decimal)
            fiscalYearData.priorYearsCost = value
            calc()
            NotifyPropertyChanged()
        End Set
    End Property

#End Region


    Public Sub New()

    End Sub
    ''' <summary>
    ''' Keeps the three references as passed; the setters and calcContract read through them.
    ''' </summary>
    Public Sub New(contract As classContracts.classContract, fiscalYearData As classContracts.classContract.classFiscalYearData, eraData As classContracts.classContract.classFiscalYearData.classEraData)
        Me.contract = contract
        Me.fiscalYearData = fiscalYearData
        Me.eraData = eraData

    End Sub

    ''' <summary>
    ''' An empty hook here. Setters call it after storing a changed value so that a subclass can
    ''' recompute its derived figures.
    ''' </summary>
    Friend Overridable Sub calc()

    End Sub

    ''' <summary>
    ''' calculates the various fields of the contract, used by both the presentation of the contract on the main form and the contract running report
    ''' </summary>
    ''' <param name="totalContract">sum of contract amount and change orders</param>
    ''' <param name="ContractCostsIncurredToDateAdjusted">adjusted costs</param>
    ''' <param name="ContractBillingsAdjusted">Adjusted billings</param>
    ''' <param name="ContractCostsEstimatedCostToCompleteAdjusted">Adjusted estimated cost to complete</param>
    ''' <param name="estimatedGrossProfitAdjusted">adjusted estimated gross profit</param>
    Friend Sub calcContract(ByRef totalContract As Decimal, ByRef ContractCostsIncurredToDateAdjusted As Decimal, ByRef ContractBillingsAdjusted As Decimal, ByRef ContractCostsEstimatedCostToCompleteAdjusted As Decimal, ByRef estimatedGrossProfitAdjusted As Decimal)
        ' Adjustments apply only when the contracts collection has useAdjustments set, for example
        ' costs of 80,000 with an adjustment of 2,000 give adjusted costs of 82,000.
        If contract.contracts.useAdjustments Then
            ContractCostsIncurredToDateAdjusted = ContractCostsIncurredToDate + contractCostsIncurredToDateAdjustment

            ContractBillingsAdjusted = ContractBillings + contractBillingsAdjustment

        Else
            ContractCostsIncurredToDateAdjusted = ContractCostsIncurredToDate

            ContractBillingsAdjusted = ContractBillings

        End If
        ' The era record's flag is set for the length of the derivation and cleared at its end.
        eraData.calculatingEstimatesFlag = True

        ' Cost plus builds the contract total from costs and fee, unlike the other methods, which
        ' take it from contractAmount plus change orders.
        If eraData.completionCalculationMethod = enumContractCompletionCalculationMethod.costPlus Then

            ' With costRevenue, the cost to complete is the input. Incurred 60,000 plus cost to
            ' complete 40,000 plus a fee of 10,000 gives 110,000, and at 10 percent the rounded
            ' cost of 100,000 times 1.1 also gives 110,000.
            If estimateType = classContracts.classContract.enumEstimateType.costRevenue Then
                If contract.contracts.useAdjustments Then
                    ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete + estimateAdjustment
                Else
                    ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
                End If
                If costPlusType = classContracts.classContract.enumCostPlusType.fee Then
                    totalContract = ContractCostsIncurredToDateAdjusted + ContractCostsEstimatedCostToCompleteAdjusted + costPlusFee
                Else
                    totalContract = CDec(Math.Round(ContractCostsIncurredToDateAdjusted + ContractCostsEstimatedCostToCompleteAdjusted) * (1 + costPlusPercent))
                End If
                ' Written through the property, so a different value runs calc and raises its
                ' event; the adjusted result simply copies it.
                estimatedGrossProfit = totalContract - ContractCostsIncurredToDateAdjusted - ContractCostsEstimatedCostToCompleteAdjusted
                estimatedGrossProfitAdjusted = estimatedGrossProfit
            Else
                ' With profit as the input, the adjustment goes onto gross profit rather than onto
                ' the cost to complete.
                If contract.contracts.useAdjustments Then
                    estimatedGrossProfitAdjusted = estimatedGrossProfit + estimateAdjustment
                Else
                    estimatedGrossProfitAdjusted = estimatedGrossProfit
                End If
                ' In the fee case the fee becomes the adjusted profit and the cost to complete
                ' takes what is left. An amount of 100,000 plus changes of 10,000, with incurred
                ' costs of 60,000 and a profit of 10,000, gives a cost to complete of 40,000.
                If costPlusType = classContracts.classContract.enumCostPlusType.fee Then
                    totalContract = (contractAmount + changeOrdersAndExtras)
                    costPlusFee = estimatedGrossProfitAdjusted

                    ContractCostsEstimatedCostToComplete = totalContract - ContractCostsIncurredToDateAdjusted - costPlusFee
                    ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
                Else
                    ' A zero percent would make the division below fail, so the total comes from
                    ' the amount plus change orders and the cost to complete takes everything
                    ' after incurred costs.
                    If costPlusPercent = 0 Then
                        totalContract = (contractAmount + changeOrdersAndExtras)
                        ContractCostsEstimatedCostToComplete = totalContract - ContractCostsIncurredToDateAdjusted
                        ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
                    Else
                        ' The total cost is taken as profit divided by the percent. A profit of
                        ' 10,000 at 0.1 gives 100,000; minus incurred costs of 60,000 this leaves
                        ' a cost to complete of 40,000 and a total of 110,000.
                        ContractCostsEstimatedCostToComplete = CDec(Math.Round(estimatedGrossProfitAdjusted / costPlusPercent) - ContractCostsIncurredToDateAdjusted)
                        ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
                        totalContract = ContractCostsIncurredToDateAdjusted + ContractCostsEstimatedCostToCompleteAdjusted + estimatedGrossProfitAdjusted
                    End If
                End If

            End If
            ' A total of 110,000 over a maximum of 105,000 is cut to 105,000, leaving a profit of
            ' 105,000 - 60,000 - 40,000 = 5,000. Only the ByRef result changes here; the stored
            ' estimatedGrossProfit keeps its value.
            If guaranteedMaximum Then
                If totalContract > guaranteedMaximumValue Then
                    totalContract = guaranteedMaximumValue
                    estimatedGrossProfitAdjusted = totalContract - ContractCostsIncurredToDateAdjusted - ContractCostsEstimatedCostToCompleteAdjusted
                Else
                    estimatedGrossProfitAdjusted = totalContract - ContractCostsIncurredToDateAdjusted - ContractCostsEstimatedCostToCompleteAdjusted
                    ' Savings are the maximum less both cost figures, rounded after taking the
                    ' share. With a maximum of 105,000, costs of 60,000 and 30,000, a profit of
                    ' 9,000 and a share of 0.2, the profit becomes 12,000 and the total 102,000.
                    If sharedSavings Then
                        estimatedGrossProfitAdjusted += Math.Round((guaranteedMaximumValue - ContractCostsIncurredToDateAdjusted - ContractCostsEstimatedCostToCompleteAdjusted) * sharedSavingsPercent)
                        totalContract = ContractCostsIncurredToDateAdjusted + ContractCostsEstimatedCostToCompleteAdjusted + estimatedGrossProfitAdjusted
                    End If
                End If
            End If
        Else

            ' For the other methods, the adjustment lands on whichever figure is the input: the
            ' cost to complete for costRevenue, gross profit otherwise.
            If contract.contracts.useAdjustments Then
                If estimateType = classContracts.classContract.enumEstimateType.costRevenue Then
                    ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete + estimateAdjustment
                    estimatedGrossProfitAdjusted = estimatedGrossProfit
                Else
                    ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
                    estimatedGrossProfitAdjusted = estimatedGrossProfit + estimateAdjustment
                End If
            Else
                ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
                estimatedGrossProfitAdjusted = estimatedGrossProfit
            End If

            ' claimsAndPendingChanges is not part of this total.
            totalContract = contractAmount + changeOrdersAndExtras
            ' With costRevenue, profit is derived and overwrites the stored value, for example
            ' 110,000 - 60,000 - 40,000 = 10,000. Otherwise the cost to complete is derived from
            ' the adjusted profit, so a profit of 10,000 with an adjustment of 2,000 gives 110,000
            ' - 60,000 - 12,000 = 38,000.
            If estimateType = classContracts.classContract.enumEstimateType.costRevenue Then
                estimatedGrossProfit = totalContract - ContractCostsIncurredToDateAdjusted - ContractCostsEstimatedCostToCompleteAdjusted
                estimatedGrossProfitAdjusted = estimatedGrossProfit
            Else
                ContractCostsEstimatedCostToComplete = totalContract - ContractCostsIncurredToDateAdjusted - estimatedGrossProfitAdjusted
                ContractCostsEstimatedCostToCompleteAdjusted = ContractCostsEstimatedCostToComplete
            End If
        End If
        eraData.calculatingEstimatesFlag = False

    End Sub

    Public Function getToolTip() As String
        ' The CSS braces are doubled because this is an interpolated string. Dates and amounts use
        ' the entity's culture, and the original figures come straight from the contract.
        Return $"
<style type=""text/css"">
	table.tableizer-table {{
		font-size: 12px;
		border: 1px solid #CCC; 
		font-family: Arial, Helvetica, sans-serif;
	}} 
	.tableizer-table td {{
		padding: 4px;
		margin: 3px;
		border: 1px solid #CCC;
	}}
	.tableizer-table th {{
		background-color: #104E8B; 
		color: #FFF;
		font-weight: bold;
	}}
</style>
<table class=""tableizer-table"">
<thead><tr class=""tableizer-firstrow""><th>Contract number</th><th>{ContractNumber}</th></tr></thead><tbody>
 <tr><td>Contract name</td><td align='right'>{ContractName}</td></tr>
 <tr><td>Date Awarded</td><td align='right'>{dateToString(contractAwardDate, contract.contracts.instance.entity.cultureInfo)}</td></tr>
 <tr><td>Started</td><td align='right'>{dateToString(ContractStartDate, contract.contracts.instance.entity.cultureInfo)}</td></tr>
 <tr><td>Ended</td><td align='right'>{dateToString(ContractEndDate, contract.contracts.instance.entity.cultureInfo)}</td></tr>
 <tr><td> Original Contract</td><td align='right'>{contract.originalContractAmount.ToString("C0", contract.contracts.instance.entity.cultureInfo)}</td></tr>
 <tr><td>Original Est Profit</td><td align='right'>{contract.originalEstimatedGrossProfit.ToString("C0", contract.contracts.instance.entity.cultureInfo)}</td></tr>
</tbody></table>"
    End Function
    ''' <summary>
    ''' CallerMemberName fills in the calling property's name, so each setter, including one reached
    ''' from calcContract, raises the event under its own name.
    ''' </summary>
    Friend Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


End Class
