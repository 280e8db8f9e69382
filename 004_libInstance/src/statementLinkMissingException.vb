''' <summary>
''' Exception that holds the statement and has loadExceptionData fill Data with a warning icon,
''' fixed message texts and a CRLF-separated detail of the statement's number, short title and
''' presentation type. The constructor reads the statement's members, so the statement must not be
''' Nothing.
''' </summary>
Public Class statementLinkMissingException : Inherits System.Exception

    Public Property statement As classStatements.classStatement
    Public Sub New(newStatement As classStatements.classStatement)
        MyBase.New
        Me.statement = newStatement

        libCommon.moduleSysControls.loadExceptionData(Me.Data, libCommon.moduleSysEnums.enumExceptionIcon.warning, "Invalid statement error", "Press OK to continue", "There are missing components of this statement",
                                                     "Number:" & Me.statement.number.ToString & vbCrLf & "Title:" & Me.statement.shortTitle & vbCrLf & "Type:" & Me.statement.presentationType.ToString, Nothing, Nothing)
    End Sub
End Class
