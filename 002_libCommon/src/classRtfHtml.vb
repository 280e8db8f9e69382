' Converts between XHTML and RTF by loading text into the one C1Editor held by each instance and
' saving it in the other format; each call replaces the editor's content.
Imports System.Text
Imports System.IO

Public Class classRtfHtml
    Private editor As New C1.Win.C1Editor.C1Editor

    Public Function toRtf(xhtml As String) As String
        Dim result As String = Nothing
        Me.editor.LoadXml(xhtml, New Uri("C:\\"))

        Using ms = New MemoryStream

            If Me.editor.SaveRtf(ms) Then
                ' Only the written length of the buffer is decoded, using the system default code
                ' page; if SaveRtf fails, the result stays Nothing.
                result = Encoding.Default.GetString(ms.GetBuffer, 0, CInt(ms.Length))
            End If

        End Using

        Return result

    End Function

    Public Function toXhtml(rtf As String) As String

        Using ms = New MemoryStream(Encoding.UTF8.GetBytes(rtf))
            Me.editor.LoadRtf(ms, New Uri("C:\\"))
        End Using

        Return Me.editor.SaveXml

    End Function

End Class
