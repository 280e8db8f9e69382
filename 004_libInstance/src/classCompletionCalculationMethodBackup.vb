''' <summary>
''' Saves the ten completion-calculation settings of a classContractBase and can write them back
''' later. copy reads each setting from a contract into this object's properties, and undo assigns
''' the same ten values back to a contract. A caller calls copy before changing those settings and
''' undo to restore them. undo touches no other contract values.
''' </summary>
Public Class classCompletionCalculationMethodBackup

    Public Property completionCalculationMethod As enumContractCompletionCalculationMethod
    Public Property costPlusType As classContracts.classContract.enumCostPlusType
    Public Property costPlusFee As Decimal
    Public Property costPlusPercent As Single
    Public Property guaranteedMaximum As Boolean
    Public Property guaranteedMaximumValue As Decimal
    Public Property sharedSavings As Boolean
    Public Property sharedSavingsPercent As Single
    Public Property fixedPercentageComplete As Single
    Public Property fixedContractEarnings As Decimal

    ''' <summary>
    ''' Every stored value is overwritten, so calling copy again replaces the earlier snapshot.
    ''' </summary>
    Public Sub copy(contractBase As classContractBase)

        completionCalculationMethod = contractBase.completionCalculationMethod
        costPlusType = contractBase.costPlusType
        costPlusFee = contractBase.costPlusFee
        costPlusPercent = contractBase.costPlusPercent
        guaranteedMaximum = contractBase.guaranteedMaximum
        guaranteedMaximumValue = contractBase.guaranteedMaximumValue
        sharedSavings = contractBase.sharedSavings
        sharedSavingsPercent = contractBase.sharedSavingsPercent
        fixedPercentageComplete = contractBase.fixedPercentageComplete
        fixedContractEarnings = contractBase.fixedContractEarnings


    End Sub

    ''' <summary>
    ''' Restores what the last copy stored; if copy was never called, default values such as zero
    ''' and False are written into the contract.
    ''' </summary>
    Public Sub undo(contractBase As classContractBase)
        contractBase.completionCalculationMethod = completionCalculationMethod
        contractBase.costPlusType = costPlusType
        contractBase.costPlusFee = costPlusFee
        contractBase.costPlusPercent = costPlusPercent
        contractBase.guaranteedMaximum = guaranteedMaximum
        contractBase.guaranteedMaximumValue = guaranteedMaximumValue
        contractBase.sharedSavings = sharedSavings
        contractBase.sharedSavingsPercent = sharedSavingsPercent
        contractBase.fixedPercentageComplete = fixedPercentageComplete
        contractBase.fixedContractEarnings = fixedContractEarnings
    End Sub

End Class
