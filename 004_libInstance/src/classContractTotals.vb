''' <summary>
''' Caches contract totals for each era and hands them out as named values. Each era maps to a
''' classTotals entry that holds a completed-contract group and an in-progress group, both taken
''' from the contracts collection. Entries are built in three ways: eagerly through load, lazily
''' through getTotals on the first read, or again through refresh when an era is flagged dirty or an
''' update is forced. Callers read the cached numbers either as whole arrays of classValue items
''' named "group:property", or one at a time by that qualified name through getContractTotalsValue.
''' That method splits the name and dispatches to the matching try-get method. Reads never rebuild
''' an entry, so refresh has to run after the underlying contracts change.
''' </summary>
Public Class classContractTotals

    ''' <summary>
    ''' Snapshot of both total groups for one era, taken when the object is constructed; the cache
    ''' updates an era by replacing this object with a new one, not by changing its fields.
    ''' </summary>
    Public Class classTotals
        Public era As classEras.classEra
        Public completedContractTotals As classCompletedContractTotals
        Public contractInProgressTotals As classContractInProgressTotals

        Sub New(era As classEras.classEra)
            me.era = era
            ' Both groups come from the instance's contracts, reached through the era's own
            ' back-references, so the era passed in must already belong to an eras collection with
            ' an instance attached.
            completedContractTotals = era.eras.instance.contracts.getCompletedContractTotals(era)
            contractInProgressTotals = era.eras.instance.contracts.getContractInProgressTotals(era)
            ' Clearing the dirty flag here marks the era as matching this snapshot, so every path
            ' that constructs a classTotals (load, either overload, and refresh) leaves the era
            ' clean.
            era.isDirtyContractTotals = False
        End Sub

    End Class

    ''' <summary>
    ''' Owning contracts collection; it supplies the era list used by load and the fallback totals
    ''' used by getTotals on a cache miss.
    ''' </summary>
    Dim contracts As classContracts
    ''' <summary>
    ''' Cache keyed by era object; entries are only ever overwritten whole, never edited in place.
    ''' </summary>
    Dim dicTotals As New Dictionary(Of classEras.classEra, classTotals)


    Sub New(ByVal contracts As classContracts)
        me.contracts = contracts
    End Sub

    ''' <summary>
    ''' Rebuilds totals for every era the instance currently knows, overwriting cached entries and
    ''' adding missing ones; eras that are cached but no longer in dicEras keep their old entry.
    ''' </summary>
    Sub load()
        For Each era In contracts.instance.eras.dicEras.Values
            dicTotals(era) = New classTotals(era)
            era.isDirtyContractTotals = False
        Next
    End Sub
    ''' <summary>
    ''' A call with no arguments binds to the parameterless overload above, so this one only
    ''' rebuilds the eras passed in; an empty array rebuilds nothing.
    ''' </summary>
    Sub load(ParamArray eras() As classEras.classEra)
        For Each era In eras
            dicTotals(era) = New classTotals(era)
            era.isDirtyContractTotals = False
        Next
    End Sub
    ''' <summary>
    ''' Only eras already in the cache are considered, and eras never loaded or read stay absent
    ''' until getTotals builds them. For example, with era A dirty and era B clean in the cache,
    ''' refresh() rebuilds A only, while refresh(True) rebuilds both.
    ''' </summary>
    Sub refresh(Optional ByVal forceUpdate As Boolean = False)
        ' ToList takes a snapshot of the keys, so the loop does not walk the dictionary's live key
        ' collection while it assigns new entries into that same dictionary.
        For Each era In dicTotals.Keys.ToList

            If era.isDirtyContractTotals = True OrElse forceUpdate = True Then
                dicTotals(era) = New classTotals(era)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Lazy lookup: a hit is returned as-is without checking isDirtyContractTotals, so a stale
    ''' entry is served until refresh or load replaces it. On a miss the entry comes from
    ''' contracts.getContractTotals rather than New classTotals, and it is stored so later reads hit
    ''' the cache.
    ''' </summary>
    Private Function getTotals(era As classEras.classEra) As classTotals
        Dim totals As classTotals = Nothing
        If dicTotals.TryGetValue(era, totals) = False Then
            totals = contracts.getContractTotals(era)
            dicTotals(era) = totals
        End If

        Return totals
    End Function

    ''' <summary>
    ''' Returns the completed-contract items followed by the in-progress items. Union also drops any
    ''' element equal to an earlier one under classValue's default equality, so the result can be
    ''' shorter than the two arrays combined.
    ''' </summary>
    Function getContractsTotalsArray(ByVal era As classEras.classEra) As classInstance.classValue()
        Return getCompletedContractsTotalsArray(era).Union(getContractsInProgressTotalsArray(era)).ToArray
    End Function

    ''' <summary>
    ''' Builds 24 values, each named "completedContracts:" plus a property name that
    ''' tryGetCompletedContractTotalsValue also accepts, so every item can be looked up again by
    ''' name. finalGrossProfitPercent is available only through the lookup, not in this array.
    ''' </summary>
    Function getCompletedContractsTotalsArray(era As classEras.classEra) As classInstance.classValue()
        ' Reading through getTotals builds and caches the era's entry if it is missing.
        Dim totals = getTotals(era)
        Return {
            New classInstance.classValue("completedContracts:originalContractAmount", era, totals.completedContractTotals.originalContractAmount),
            New classInstance.classValue("completedContracts:originalEstimatedCost", era, totals.completedContractTotals.originalEstimatedCost),
            New classInstance.classValue("completedContracts:originalEstimatedGrossProfit", era, totals.completedContractTotals.originalEstimatedGrossProfit),
            New classInstance.classValue("completedContracts:contractAmount", era, totals.completedContractTotals.contractAmount),
            New classInstance.classValue("completedContracts:changeOrdersAndExtras", era, totals.completedContractTotals.changeOrdersAndExtras),
            New classInstance.classValue("completedContracts:claimsAndPendingChanges", era, totals.completedContractTotals.claimsAndPendingChanges),
            New classInstance.classValue("completedContracts:ContractCostsIncurredToDate", era, totals.completedContractTotals.ContractCostsIncurredToDate),
            New classInstance.classValue("completedContracts:contractCostsIncurredToDateAdjustment", era, totals.completedContractTotals.contractCostsIncurredToDateAdjustment),
            New classInstance.classValue("completedContracts:InventoryForLongTermContractsOrPrograms", era, totals.completedContractTotals.InventoryForLongTermContractsOrPrograms),
            New classInstance.classValue("completedContracts:inventoryForLongTermContractsOrProgramsAdjustment", era, totals.completedContractTotals.inventoryForLongTermContractsOrProgramsAdjustment),
            New classInstance.classValue("completedContracts:ContractBillings", era, totals.completedContractTotals.ContractBillings),
            New classInstance.classValue("completedContracts:contractBillingsAdjustment", era, totals.completedContractTotals.contractBillingsAdjustment),
            New classInstance.classValue("completedContracts:ContractCostsEstimatedCostToComplete", era, totals.completedContractTotals.ContractCostsEstimatedCostToComplete),
            New classInstance.classValue("completedContracts:estimatedGrossProfit", era, totals.completedContractTotals.estimatedGrossProfit),
            New classInstance.classValue("completedContracts:estimateAdjustment", era, totals.completedContractTotals.estimateAdjustment),
            New classInstance.classValue("completedContracts:priorYearsRevenue", era, totals.completedContractTotals.priorYearsRevenue),
            New classInstance.classValue("completedContracts:priorYearsCost", era, totals.completedContractTotals.priorYearsCost),
            New classInstance.classValue("completedContracts:finalCost", era, totals.completedContractTotals.finalCost),
            New classInstance.classValue("completedContracts:accruedCostToComplete", era, totals.completedContractTotals.accruedCostToComplete),
            New classInstance.classValue("completedContracts:finalGrossProfit", era, totals.completedContractTotals.finalGrossProfit),
            New classInstance.classValue("completedContracts:priorYearsGrossProfit", era, totals.completedContractTotals.priorYearsGrossProfit),
            New classInstance.classValue("completedContracts:currentYearsRevenue", era, totals.completedContractTotals.currentYearsRevenue),
            New classInstance.classValue("completedContracts:currentYearsCost", era, totals.completedContractTotals.currentYearsCost),
            New classInstance.classValue("completedContracts:currentYearsGrossProfit", era, totals.completedContractTotals.currentYearsGrossProfit)
            }


    End Function

    ''' <summary>
    ''' Builds 32 values named "contractsInProgress:" plus a property name. It includes the
    ''' in-progress-only figures such as totalContract, accruedLoss, the billing excess pair and the
    ''' backlog amounts, but not estimatedGrossProfitPercent, which only the lookup computes.
    ''' </summary>
    Function getContractsInProgressTotalsArray(era As classEras.classEra) As classInstance.classValue()
        Dim totals = getTotals(era)
        Return {
            New classInstance.classValue("contractsInProgress:originalContractAmount", era, totals.contractInProgressTotals.originalContractAmount),
            New classInstance.classValue("contractsInProgress:originalEstimatedCost", era, totals.contractInProgressTotals.originalEstimatedCost),
            New classInstance.classValue("contractsInProgress:originalEstimatedGrossProfit", era, totals.contractInProgressTotals.originalEstimatedGrossProfit),
            New classInstance.classValue("contractsInProgress:contractAmount", era, totals.contractInProgressTotals.contractAmount),
            New classInstance.classValue("contractsInProgress:changeOrdersAndExtras", era, totals.contractInProgressTotals.changeOrdersAndExtras),
            New classInstance.classValue("contractsInProgress:claimsAndPendingChanges", era, totals.contractInProgressTotals.claimsAndPendingChanges),
            New classInstance.classValue("contractsInProgress:ContractCostsIncurredToDate", era, totals.contractInProgressTotals.ContractCostsIncurredToDate),
            New classInstance.classValue("contractsInProgress:contractCostsIncurredToDateAdjustment", era, totals.contractInProgressTotals.contractCostsIncurredToDateAdjustment),
            New classInstance.classValue("contractsInProgress:InventoryForLongTermContractsOrPrograms", era, totals.contractInProgressTotals.InventoryForLongTermContractsOrPrograms),
            New classInstance.classValue("contractsInProgress:inventoryForLongTermContractsOrProgramsAdjustment", era, totals.contractInProgressTotals.inventoryForLongTermContractsOrProgramsAdjustment),
            New classInstance.classValue("contractsInProgress:ContractBillings", era, totals.contractInProgressTotals.ContractBillings),
            New classInstance.classValue("contractsInProgress:contractBillingsAdjustment", era, totals.contractInProgressTotals.contractBillingsAdjustment),
            New classInstance.classValue("contractsInProgress:ContractCostsEstimatedCostToComplete", era, totals.contractInProgressTotals.ContractCostsEstimatedCostToComplete),
            New classInstance.classValue("contractsInProgress:estimatedGrossProfit", era, totals.contractInProgressTotals.estimatedGrossProfit),
            New classInstance.classValue("contractsInProgress:estimateAdjustment", era, totals.contractInProgressTotals.estimateAdjustment),
            New classInstance.classValue("contractsInProgress:priorYearsRevenue", era, totals.contractInProgressTotals.priorYearsRevenue),
            New classInstance.classValue("contractsInProgress:priorYearsCost", era, totals.contractInProgressTotals.priorYearsCost),
            New classInstance.classValue("contractsInProgress:totalContract", era, totals.contractInProgressTotals.totalContract),
            New classInstance.classValue("contractsInProgress:estimatedGrossProfitAdjusted", era, totals.contractInProgressTotals.estimatedGrossProfitAdjusted),
            New classInstance.classValue("contractsInProgress:ContractCostsEstimatedCostToCompleteAdjusted", era, totals.contractInProgressTotals.ContractCostsEstimatedCostToCompleteAdjusted),
            New classInstance.classValue("contractsInProgress:ContractRevenueEarnedToDate", era, totals.contractInProgressTotals.ContractRevenueEarnedToDate),
            New classInstance.classValue("contractsInProgress:contractCostsIncurredToDateAdjusted", era, totals.contractInProgressTotals.contractCostsIncurredToDateAdjusted),
            New classInstance.classValue("contractsInProgress:accruedLoss", era, totals.contractInProgressTotals.accruedLoss),
            New classInstance.classValue("contractsInProgress:progressBilling", era, totals.contractInProgressTotals.progressBilling),
            New classInstance.classValue("contractsInProgress:CostsAndEarningsInExcessOfBillings", era, totals.contractInProgressTotals.CostsAndEarningsInExcessOfBillings),
            New classInstance.classValue("contractsInProgress:BillingsInExcessOfCostAndEarnings", era, totals.contractInProgressTotals.BillingsInExcessOfCostAndEarnings),
            New classInstance.classValue("contractsInProgress:currentYearsRevenue", era, totals.contractInProgressTotals.currentYearsRevenue),
            New classInstance.classValue("contractsInProgress:currentYearsCost", era, totals.contractInProgressTotals.currentYearsCost),
            New classInstance.classValue("contractsInProgress:currentYearsGrossProfit", era, totals.contractInProgressTotals.currentYearsGrossProfit),
            New classInstance.classValue("contractsInProgress:ContractRevenueRevenueToComplete", era, totals.contractInProgressTotals.ContractRevenueRevenueToComplete),
            New classInstance.classValue("contractsInProgress:backlogCostToComplete", era, totals.contractInProgressTotals.backlogCostToComplete),
            New classInstance.classValue("contractsInProgress:ContractGrossProfitToBeEarned", era, totals.contractInProgressTotals.ContractGrossProfitToBeEarned)
            }
    End Function

    ''' <summary>
    ''' Resolves a single qualified name to a classValue. Names in the form the array methods
    ''' produce, such as "contractsInProgress:accruedLoss", carry the group before the colon and the
    ''' property after it. Failures are not thrown: an unknown group or property yields a value of 0
    ''' with state notFound.
    ''' </summary>
    Function getContractTotalsValue(qName As String, era As classEras.classEra) As classInstance.classValue
        Dim prefix As String = Nothing
        Dim propName As String = Nothing
        ' qNameSplit fills prefix and propName from qName; prefix picks the group below and
        ' propName is passed on unchanged to the try-get method.
        libCommon.moduleXML.qNameSplit(qName, prefix, propName)
        Select Case prefix
            Case "contractsInProgress"
                ' Value starts at 0 and state at ok. The try-get call overwrites value through
                ' ByRef, and only a false return downgrades the state, so a miss reports 0 with
                ' notFound.
                Dim value As Decimal = 0
                Dim state As classInstance.classValue.enumState = classInstance.classValue.enumState.ok
                If tryGetContractsInProgressTotalsValue(value, propName, era) = False Then
                    state = classInstance.classValue.enumState.notFound
                End If
                Return New classInstance.classValue(qName, era, value, state)
            Case "completedContracts"
                Dim value As Decimal = 0
                Dim state As classInstance.classValue.enumState = classInstance.classValue.enumState.ok
                If tryGetCompletedContractTotalsValue(value, propName, era) = False Then
                    state = classInstance.classValue.enumState.notFound
                End If
                Return New classInstance.classValue(qName, era, value, state)
            ' Any other prefix returns notFound without touching the cache, so no era totals are
            ' built for it.
            Case Else
                Return New classInstance.classValue(qName, era, 0, classInstance.classValue.enumState.notFound)
        End Select
    End Function

    ''' <summary>
    ''' Looks up one completed-contract figure by property name, writing it into value and returning
    ''' True. An unmatched name sets value to 0 and returns False.
    ''' </summary>
    Function tryGetCompletedContractTotalsValue(ByRef value As Decimal, propertyName As String, era As classEras.classEra) As Boolean

        Dim found As Boolean = True
        ' Totals are fetched before the name is checked, so even an unknown property name causes
        ' the era's entry to be built and cached.
        Dim totals = getTotals(era)


        Select Case propertyName
            Case "originalContractAmount"
                value = totals.completedContractTotals.originalContractAmount
            Case "originalEstimatedCost"
                value = totals.completedContractTotals.originalEstimatedCost
            Case "originalEstimatedGrossProfit"
                value = totals.completedContractTotals.originalEstimatedGrossProfit
            Case "contractAmount"
                value = totals.completedContractTotals.contractAmount
            Case "changeOrdersAndExtras"
                value = totals.completedContractTotals.changeOrdersAndExtras
            Case "claimsAndPendingChanges"
                value = totals.completedContractTotals.claimsAndPendingChanges
            Case "ContractCostsIncurredToDate"
                value = totals.completedContractTotals.ContractCostsIncurredToDate
            Case "contractCostsIncurredToDateAdjustment"
                value = totals.completedContractTotals.contractCostsIncurredToDateAdjustment
            Case "InventoryForLongTermContractsOrPrograms"
                value = totals.completedContractTotals.InventoryForLongTermContractsOrPrograms
            Case "inventoryForLongTermContractsOrProgramsAdjustment"
                value = totals.completedContractTotals.inventoryForLongTermContractsOrProgramsAdjustment
            Case "ContractBillings"
                value = totals.completedContractTotals.ContractBillings
            Case "contractBillingsAdjustment"
                value = totals.completedContractTotals.contractBillingsAdjustment
            Case "ContractCostsEstimatedCostToComplete"
                value = totals.completedContractTotals.ContractCostsEstimatedCostToComplete
            Case "estimatedGrossProfit"
                value = totals.completedContractTotals.estimatedGrossProfit
            Case "estimateAdjustment"
                value = totals.completedContractTotals.estimateAdjustment
            Case "priorYearsRevenue"
                value = totals.completedContractTotals.priorYearsRevenue
            Case "finalCost"
                value = totals.completedContractTotals.finalCost
            Case "accruedCostToComplete"
                value = totals.completedContractTotals.accruedCostToComplete
            Case "finalGrossProfit"
                value = totals.completedContractTotals.finalGrossProfit
            ' Not stored in the totals; it is derived on each request by passing contractAmount
            ' and finalGrossProfit to percentDecimal, which is why it has no entry in the
            ' completed-contract array.
            Case "finalGrossProfitPercent"
                value = libCommon.moduleSysGeneral.percentDecimal(totals.completedContractTotals.contractAmount, totals.completedContractTotals.finalGrossProfit)
            Case "priorYearsGrossProfit"
                value = totals.completedContractTotals.priorYearsGrossProfit
            Case "currentYearsRevenue"
                value = totals.completedContractTotals.currentYearsRevenue
            Case "currentYearsCost"
                value = totals.completedContractTotals.currentYearsCost
            Case "currentYearsGrossProfit"
                value = totals.completedContractTotals.currentYearsGrossProfit
            Case "priorYearsCost"
                value = totals.completedContractTotals.priorYearsCost

            ' No matching name: value is reset to 0 and found turns False; this is the only branch
            ' that changes found from its initial True.
            Case Else
                value = 0
                found = False

        End Select

        Return found
    End Function

    ''' <summary>
    ''' In-progress counterpart of tryGetCompletedContractTotalsValue, with the same contract (ByRef
    ''' value, True on match, 0 and False otherwise) and its own larger set of names.
    ''' </summary>
    Function tryGetContractsInProgressTotalsValue(ByRef value As Decimal, propertyName As String, era As classEras.classEra) As Boolean

        Dim found As Boolean = True
        ' As in the completed-contract lookup, this read builds and caches the era's totals before
        ' the name is matched.
        Dim totals = getTotals(era)

        Select Case propertyName
            Case "originalContractAmount"
                value = totals.contractInProgressTotals.originalContractAmount
            Case "originalEstimatedCost"
                value = totals.contractInProgressTotals.originalEstimatedCost
            Case "originalEstimatedGrossProfit"
                value = totals.contractInProgressTotals.originalEstimatedGrossProfit
            Case "contractAmount"
                value = totals.contractInProgressTotals.contractAmount
            Case "changeOrdersAndExtras"
                value = totals.contractInProgressTotals.changeOrdersAndExtras
            Case "claimsAndPendingChanges"
                value = totals.contractInProgressTotals.claimsAndPendingChanges
            Case "ContractCostsIncurredToDate"
                value = totals.contractInProgressTotals.ContractCostsIncurredToDate
            Case "contractCostsIncurredToDateAdjustment"
                value = totals.contractInProgressTotals.contractCostsIncurredToDateAdjustment
            Case "InventoryForLongTermContractsOrPrograms"
                value = totals.contractInProgressTotals.InventoryForLongTermContractsOrPrograms
            Case "inventoryForLongTermContractsOrProgramsAdjustment"
                value = totals.contractInProgressTotals.inventoryForLongTermContractsOrProgramsAdjustment
            Case "ContractBillings"
                value = totals.contractInProgressTotals.ContractBillings
            Case "contractBillingsAdjustment"
                value = totals.contractInProgressTotals.contractBillingsAdjustment
            Case "ContractCostsEstimatedCostToComplete"
                value = totals.contractInProgressTotals.ContractCostsEstimatedCostToComplete
            Case "estimatedGrossProfit"
                value = totals.contractInProgressTotals.estimatedGrossProfit
            ' Computed on request from the in-progress contractAmount and estimatedGrossProfit
            ' through percentDecimal, so it is reachable only by name and not through
            ' getContractsInProgressTotalsArray.
            Case "estimatedGrossProfitPercent"
                value = libCommon.moduleSysGeneral.percentDecimal(totals.contractInProgressTotals.contractAmount, totals.contractInProgressTotals.estimatedGrossProfit)
            Case "estimateAdjustment"
                value = totals.contractInProgressTotals.estimateAdjustment
            Case "priorYearsRevenue"
                value = totals.contractInProgressTotals.priorYearsRevenue
            Case "priorYearsCost"
                value = totals.contractInProgressTotals.priorYearsCost
            Case "totalContract"
                value = totals.contractInProgressTotals.totalContract
            Case "estimatedGrossProfitAdjusted"
                value = totals.contractInProgressTotals.estimatedGrossProfitAdjusted
            Case "ContractCostsEstimatedCostToCompleteAdjusted"
                value = totals.contractInProgressTotals.ContractCostsEstimatedCostToCompleteAdjusted
            Case "ContractRevenueEarnedToDate"
                value = totals.contractInProgressTotals.ContractRevenueEarnedToDate
            Case "contractCostsIncurredToDateAdjusted"
                value = totals.contractInProgressTotals.contractCostsIncurredToDateAdjusted
            Case "accruedLoss"
                value = totals.contractInProgressTotals.accruedLoss
            Case "progressBilling"
                value = totals.contractInProgressTotals.progressBilling
            Case "CostsAndEarningsInExcessOfBillings"
                value = totals.contractInProgressTotals.CostsAndEarningsInExcessOfBillings
            Case "BillingsInExcessOfCostAndEarnings"
                value = totals.contractInProgressTotals.BillingsInExcessOfCostAndEarnings
            Case "currentYearsRevenue"
                value = totals.contractInProgressTotals.currentYearsRevenue
            Case "currentYearsCost"
                value = totals.contractInProgressTotals.currentYearsCost
            Case "currentYearsGrossProfit"
                value = totals.contractInProgressTotals.currentYearsGrossProfit
            Case "ContractRevenueRevenueToComplete"
                value = totals.contractInProgressTotals.ContractRevenueRevenueToComplete
            Case "backlogCostToComplete"
                value = totals.contractInProgressTotals.backlogCostToComplete
            Case "ContractGrossProfitToBeEarned"
                value = totals.contractInProgressTotals.ContractGrossProfitToBeEarned

            ' Unmatched names, including the completed-only ones such as finalCost or
            ' finalGrossProfit, fall through here and report 0 as not found.
            Case Else
                value = 0
                found = False

        End Select

        Return found
    End Function


End Class
