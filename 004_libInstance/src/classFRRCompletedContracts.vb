Imports libCommon

''' <summary>
''' Presents a list of completed contracts as a cursor-driven recordset: the row count is fixed from
''' the list at construction, setCurrent picks the row at cursor, and getValue reads a property from
''' that row.
''' </summary>
Public Class classFRRCompletedContracts
    Inherits classFRRecordset


    Private completedContracts As List(Of classCompletedContract)
    Private completedContract As classCompletedContract

    Public Sub New(completedContracts As List(Of classCompletedContract))
        MyBase.New(GetType(classCompletedContract))
        Me.completedContracts = completedContracts

        _count = completedContracts.Count

    End Sub

    ''' <summary>
    ''' A cursor outside the range leaves no current contract.
    ''' </summary>
    Public Overrides Sub setCurrent()
        If between(cursor, 0, Count - 1) Then
            completedContract = completedContracts(cursor)
        Else
            completedContract = Nothing
        End If
    End Sub

    Public Overrides Function getValue(pi As Reflection.PropertyInfo) As Object
        Return pi.GetValue(completedContract)
    End Function

End Class
