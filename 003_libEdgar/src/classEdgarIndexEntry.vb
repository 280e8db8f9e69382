''' <summary>
''' Holds one EDGAR index entry. title joins cik and companyName with a hyphen and also serves as
''' ToString. report joins formType with dateFiled as a current-culture short date. guessFileName
''' passes companyName_formType through fixFileName.
''' </summary>
Public Class classEdgarIndexEntry
    Public Property cik As String
    Public Property companyName As String
    Public Property formType As String
    Public Property dateFiled As Date
    Public Property fileName As String

    Public ReadOnly Property title As String
        Get
            Return cik & "-" & companyName
        End Get
    End Property

    Public ReadOnly Property report As String
        Get
            Return formType & "-" & dateFiled.ToShortDateString
        End Get
    End Property

    Public ReadOnly Property guessFileName As String
        Get

            Return libCommon.moduleSysGeneral.fixFileName(companyName & "_" & formType)
        End Get
    End Property

    Public Overrides Function toString() As String
        Return title
    End Function
End Class
