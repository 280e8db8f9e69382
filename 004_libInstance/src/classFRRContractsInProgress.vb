Imports libCommon

''' <summary>
''' Presents a list of contracts in progress as a cursor-driven recordset: the row count is taken
''' once from the list, setCurrent selects the row at cursor, and getValue reads the given property
''' of it.
''' </summary>
Public Class classFRRContractsInProgress
    Inherits classFRRecordset


    Private contractsInProgress As List(Of classContractInProgress)
    Private contractInProgress As classContractInProgress

    Public Sub New(contractsInProgress As List(Of classContractInProgress))
        MyBase.New(GetType(classContractInProgress))
        Me.contractsInProgress = contractsInProgress

        ' Set once here, so items added to the list later are not counted.
        _count = contractsInProgress.Count
    End Sub

    Public Overrides Sub setCurrent()
        If between(cursor, 0, Count - 1) Then
            contractInProgress = contractsInProgress(cursor)
        Else
            contractInProgress = Nothing
        End If
    End Sub

    Public Overrides Function getValue(pi As Reflection.PropertyInfo) As Object
        Return pi.GetValue(contractInProgress)
    End Function

End Class
