''' <summary>
''' Sort settings shared by the grid indexers.
''' </summary>
Public Class classSort
    ''' <summary>
    ''' Field indexes are zero based; this value means that no field is sorted on.
    ''' </summary>
    Public Const NO_FIELD_INDEX As Integer = -1
End Class
