Imports C1.Win.C1Win7Pack

''' <summary>
''' Task dialog for an exception. The texts come from the exception's Data, as loadExceptionData
''' puts them there (WindowTitle, MainInstruction, Content, ExpandedInformation, CheckBoxText,
''' exceptionIcon); where Data has none, the title is "Error", the instruction the exception's message
''' and the expanded information the exception's details.
''' </summary>
Public Class classTaskDialog
    Inherits C1TaskDialog

    Public Sub New(ex As Exception)
        MyBase.New()
        Dim data As IDictionary = ex.Data
        WindowTitle = getDataString(data, "WindowTitle", "Error")
        MainInstruction = getDataString(data, "MainInstruction", ex.Message)
        Content = getDataString(data, "Content", Nothing)
        ExpandedInformation = getDataString(data, "ExpandedInformation", ex.ToString)
        CheckBoxText = getDataString(data, "CheckBoxText", Nothing)
        StartPosition = TaskDialogStartPosition.CenterScreen

        Dim resource As Byte() = My.Resources.svgWarning
        If data.Contains("exceptionIcon") Then
            Select Case CType(data("exceptionIcon"), enumExceptionIcon)
                Case enumExceptionIcon.info
                    resource = My.Resources.svgInfo
                Case enumExceptionIcon.critical
                    resource = My.Resources.svgWarningColored
            End Select
        End If
        Using v As New classVectorGraphics
            MainCustomIcon = v.getIcon(resource, defaultLargeImageSizeInTwips)
        End Using
    End Sub

    Private Shared Function getDataString(data As IDictionary, key As String, [default] As String) As String
        If data.Contains(key) AndAlso data(key) IsNot Nothing Then Return data(key).ToString
        Return [default]
    End Function

End Class
