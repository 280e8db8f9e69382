Public Class tabChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Set by the constructor, but the field stays public and writable.
    ''' </summary>
    Public flags As enumTabChangedFlags

    Sub New(ByVal newFlags As enumTabChangedFlags)
        flags = newFlags
    End Sub
End Class
