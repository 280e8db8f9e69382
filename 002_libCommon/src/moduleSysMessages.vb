' Builds a task dialog that reports an exception, but does not show it. The exception message
' becomes the main instruction, a warning icon is drawn from a vector resource, and the content
' gives one instruction for each requested button. The caller receives the dialog ready to
' display.
Option Strict Off
Option Explicit On


Public Module moduleSysMessages
    Public Function getErrorMessage(ex As Exception, Optional windowTitle As String = "Error", Optional commonButtons As C1.Win.C1Win7Pack.TaskDialogCommonButtons = (C1.Win.C1Win7Pack.TaskDialogCommonButtons.Cancel Or
                                                                                                                                                                       C1.Win.C1Win7Pack.TaskDialogCommonButtons.Retry)) As C1.Win.C1Win7Pack.C1TaskDialog
        Dim vg As New classVectorGraphics

        Dim taskDialog As New C1.Win.C1Win7Pack.C1TaskDialog()
        taskDialog.CommonButtons = commonButtons
        taskDialog.SizeToContent = True
        taskDialog.StartPosition = C1.Win.C1Win7Pack.TaskDialogStartPosition.CenterScreen
        taskDialog.MainInstruction = ex.Message
        taskDialog.WindowTitle = windowTitle
        taskDialog.MainCustomIcon = vg.getIcon(My.Resources.svgWarning, defaultLargeImageSizeInTwips, Nothing)

        Dim s As String = Nothing
        ' With Option Strict Off, the And of the flags is nonzero exactly when that button is
        ' requested, and nonzero converts to True. The default Cancel Or Retry therefore yields
        ' the Cancel and Retry lines.
        If commonButtons And C1.Win.C1Win7Pack.TaskDialogCommonButtons.Cancel Then
            s = stringAdd(s, "Press Cancel to quit", Chr(13) + Chr(10))
        End If
        If commonButtons And C1.Win.C1Win7Pack.TaskDialogCommonButtons.Retry Then
            s = stringAdd(s, "Press Retry to try again", Chr(13) + Chr(10))
        End If
        If commonButtons And C1.Win.C1Win7Pack.TaskDialogCommonButtons.OK Then
            ' The OK line is added last and passes an empty argument instead of the CR LF the
            ' other two lines pass.
            s = stringAdd(s, "Press Ok to ignore the error", "")
        End If
        taskDialog.Content = s

        ' The inner exception's message goes only into the expandable section, and only one level
        ' of inner exception is shown.
        If Not IsNothing(ex.InnerException) Then
            taskDialog.ExpandedInformation = ex.InnerException.Message
        End If
        Return taskDialog
    End Function
End Module
