' Splits a local path that runs through a .zip file into the archive path and the entry name
' inside it. The shared get overloads and tryGet yield Nothing or False when no such segment
' exists, and isZipFilePath only reports whether the split succeeds.
Imports System.IO

Public Class zipFileInfo
    Public Property zipFilePath As String
    Public Property entryName As String

    Public Sub New()

    End Sub
    Public Sub New(uri As System.Uri)
        If uri.IsFile Then
            With Me
                trySplit(uri.LocalPath, .zipFilePath, .entryName)
            End With
        End If
    End Sub
    Public Shared Function [get](filePath As String) As zipFileInfo
        Dim zipFileInfo As zipFileInfo = Nothing
        Dim zipFilePath As String = Nothing
        Dim entryName As String = Nothing
        If trySplit(filePath, zipFilePath, entryName) Then
            zipFileInfo = New zipFileInfo
            zipFileInfo.zipFilePath = zipFilePath
            zipFileInfo.entryName = entryName
        End If
        Return zipFileInfo
    End Function
    Public Shared Function [get](uri As System.Uri) As zipFileInfo
        Dim zipFileInfo As zipFileInfo = Nothing
        If uri.IsFile Then
            zipFileInfo = [get](uri.LocalPath)
        End If
        Return zipFileInfo
    End Function
    Public Shared Function tryGet(uri As System.Uri, ByRef zipFileInfo As zipFileInfo) As Boolean
        zipFileInfo = [get](uri)
        Return zipFileInfo IsNot Nothing
    End Function
    Public Shared Function isZipFilePath(uri As System.Uri) As Boolean
        Dim zipFilePath As String = Nothing
        Dim entryName As String = Nothing
        isZipFilePath = False
        If uri.IsFile Then
            With New zipFileInfo
                isZipFilePath = trySplit(uri.LocalPath, zipFilePath, entryName)
            End With
        End If
    End Function
    ''' <summary>
    ''' Example: C:\a\b.zip\dir\f.txt tests C:, then C:\a, then stops at C:\a\b.zip, with entry
    ''' dir/f.txt. The search starts at index 1, so a leading separator is skipped. The first .zip
    ''' segment wins, in any letter case. A path ending in .zip with no separator after it fails. On
    ''' failure _zipFilePath keeps the last prefix tested.
    ''' </summary>
    Private Shared Function trySplit(_filePath As String, ByRef _zipFilePath As String, ByRef _entryName As String) As Boolean
        Dim tmpIndex As Integer = 0
        Do
            tmpIndex = _filePath.IndexOf(Path.DirectorySeparatorChar, tmpIndex + 1)
            If tmpIndex = -1 Then
                Exit Do
            End If
            _zipFilePath = _filePath.Substring(0, tmpIndex)
        Loop While (New FileInfo(_zipFilePath).Extension.ToLower <> ".zip")
        If tmpIndex <> -1 Then
            _entryName = _filePath.Substring(tmpIndex + 1).Replace(Path.DirectorySeparatorChar, "/")
        End If
        Return tmpIndex <> -1
    End Function
End Class
