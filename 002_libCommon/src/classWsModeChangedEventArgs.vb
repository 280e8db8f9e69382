''' <summary>
''' Passes the worksheet mode before and after a change to event handlers. The constructor sets both
''' values, and the properties store them in plain backing fields with no checks.
''' </summary>
Public Class classWsModeChangedEventArgs
    Inherits EventArgs

    Private _oldWsMode As enumWsMode
    Public Property oldWsMode As enumWsMode
        Get
            Return _oldWsMode
        End Get
        Set(value As enumWsMode)
            _oldWsMode = value
        End Set
    End Property
    Private _newWsMode As enumWsMode
    Public Property newWsMode As enumWsMode
        Get
            Return _newWsMode
        End Get
        Set(value As enumWsMode)
            _newWsMode = value
        End Set
    End Property
    Public Sub New(ByVal oldWsMode As enumWsMode, ByVal newWsMode As enumWsMode)
        Me.oldWsMode = oldWsMode
        Me.newWsMode = newWsMode
    End Sub

End Class
