' Wraps one raw submission document. The constructor reads the TYPE, SEQUENCE, FILENAME and
' DESCRIPTION headers, and each value ends at a line feed. SEQUENCE is kept only when it is
' numeric. text and xDocument are recomputed from the raw string on every access. text returns the
' part between TEXT tags, or Nothing when the tag is absent. xDocument parses the XBRL block found
' inside text.
Imports System.Xml.Linq

Public Class classEdgarSubmissionDocument
    Public type As String
    Public sequence As String
    Public fileName As String
    Public description As String
    Public document As String
    Public ReadOnly Property xDocument As XDocument
        Get
            Dim xd As XDocument = Nothing

            If IsNothing(text) Then
                Return Nothing
            End If
            ' Strips surrounding CR, LF, tab and space characters before the XBRL block is
            ' searched for.
            Dim xdString As String = text.Trim((vbCrLf & vbTab & " ").ToCharArray)
            Dim p As Integer = 0

            ' The opening tag must be followed directly by a line feed to match.
            xdString = libCommon.moduleXML.getElementString(xdString, "<XBRL>" & vbLf, "</XBRL>", p, False)
            Try
                If Not xdString Is Nothing Then
                    xd = XDocument.Parse(xdString)
                End If
            Catch ex As Exception
                xd = Nothing
            End Try

            Return xd
        End Get
    End Property

    Public ReadOnly Property text As String
        Get
            'return between tags TEXT. if not found return null
            Dim p As Integer = 0
            Dim s As String = libCommon.moduleXML.getElementString(document, "<TEXT>", "</TEXT>", p, True)
            ' p = -1 marks a missing tag, and that case is reported as Nothing.
            If p = -1 Then
                s = Nothing
            End If
            Return s
        End Get
    End Property

    Public Sub New(s As String)
        document = s

        type = libCommon.moduleXML.getStringBetween(document, "<TYPE>", vbLf, 0)
        Dim ss As String = libCommon.moduleXML.getStringBetween(document, "<SEQUENCE>", vbLf, 0)
        If IsNumeric(ss) Then sequence = ss
        fileName = libCommon.moduleXML.getStringBetween(document, "<FILENAME>", vbLf, 0)
        description = libCommon.moduleXML.getStringBetween(document, "<DESCRIPTION>", vbLf, 0)

    End Sub
End Class
