''' <summary>
''' Tells the handlers of a collection which record was added, updated or removed.
''' </summary>
Public Class classRecordChangedEventArgs
    Inherits EventArgs

    Public Enum enumChangeType
        add
        update
        remove
    End Enum

    Public Property record As Object
    Public Property changeType As enumChangeType

    Public Sub New(record As Object, changeType As enumChangeType)
        Me.record = record
        Me.changeType = changeType
    End Sub

End Class
