' Carries a downloaded web file's URI, temp file path and type in event arguments.
Imports System.IO

Public Class classWebFile
    Public uri As Uri
    Public tempFileName As String
    Public type As String
    Public Property tag As Object
End Class

Public Class webFileArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' cancelled starts True.
    ''' </summary>
    Public Property cancelled As Boolean = True
    Public Property webFile As classWebFile

    Public ReadOnly Property stream As Stream
        Get
            ' Each access opens a new FileStream on the temp file, which the caller must dispose.
            Return New FileStream(webFile.tempFileName, FileMode.Open)
        End Get
    End Property

End Class
