''' <summary>
''' Holds one &lt;DOCUMENT&gt; block of a submission. Nothing is cached, so every property read
''' searches the text again.
''' </summary>
Public Class classEdgarSubmissionDocument


    Public ReadOnly Property _xbrl As Boolean
        Get
            ' True when an <XBRL> tag appears anywhere in the document text.
            Return _text.IndexOf("<XBRL>") >= 0
        End Get
    End Property

    Public ReadOnly Property _type As String
        Get
            Dim I As Integer = 0
            ' Searching from 0 returns the first <type> element in the text.
            Return libCommon.moduleXML.getElementString(_text, "<type>", "</type>", I)
        End Get
    End Property

    Public ReadOnly Property _sequence As String
        Get
            Dim I As Integer = 0
            Return libCommon.moduleXML.getElementString(_text, "<sequence>", "</sequence>", I)
        End Get
    End Property

    Public ReadOnly Property _filename As String
        Get
            Dim I As Integer = 0
            Return libCommon.moduleXML.getElementString(_text, "<filename>", "</filename>", I)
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
            ' The other fields are read from this inner text, not from the whole element.
            Return libCommon.moduleXML.getElementString(_element, "<text>", "</text>", I)
        End Get
    End Property

    Private _element As String

    Public Sub New(ByVal element As String)
        _element = element
    End Sub

End Class
