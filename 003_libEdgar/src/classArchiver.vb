''' <summary>
''' Holds an archive file name, set once through the constructor and exposed read-only afterwards.
''' </summary>
Public Class classArchiver
    Private myArchiveFileName As String
    Public ReadOnly Property archiveFileName As String
        Get
            Return myArchiveFileName
        End Get
    End Property

    Public Sub New(newArchiveFileName As String)
        myArchiveFileName = newArchiveFileName
    End Sub

End Class
