' Wraps the text of one submission <DOCUMENT> element and reads its parts on demand. Header values
' (type, sequence, filename) are taken from the first line holding their tag anywhere in the
' stored element. The description and the XBRL flag are read from the inner <text> section.
' Nothing is cached, so each property read rescans the string.
Partial Public Class classEdgarSubmissionDocument


    Public ReadOnly Property _xbrl As Boolean
        Get
            Return _text.IndexOf("<XBRL>") >= 0
        End Get
    End Property

    Public ReadOnly Property _type As String
        Get
            ' The first <TYPE> header line of the element, which comes before the <TEXT> section.
            Return getHeaderValue("<TYPE>")
        End Get
    End Property

    Public ReadOnly Property _sequence As String
        Get
            Return getHeaderValue("<SEQUENCE>")
        End Get
    End Property

    Public ReadOnly Property _filename As String
        Get
            Return getHeaderValue("<FILENAME>")
        End Get
    End Property

    Public ReadOnly Property _description As String
        Get
            Dim I As Integer = 0
            Return libCommon.moduleXML.getElementString(_text, "<description>", "</description>", I)
        End Get
    End Property

    Public ReadOnly Property _text As String
        Get
            Dim I As Integer = 0
            ' The XBRL flag and description are read from this inner text, not from the whole element.
            Return libCommon.moduleXML.getElementString(_element, "<text>", "</text>", I)
        End Get
    End Property

    Private _element As String

    Public Sub New(ByVal element As String)
        _element = element
    End Sub

    Private Function getHeaderValue(ByVal tag As String) As String
        Dim I As Integer = _element.IndexOf(tag, StringComparison.Ordinal)
        ' A missing tag gives an empty string rather than Nothing, so callers can compare without
        ' a null check.
        If I < 0 Then Return ""
        I += tag.Length
        Dim J As Integer = _element.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}, I)
        If J < 0 Then J = _element.Length
        Return _element.Substring(I, J - I).Trim()
    End Function

End Class
