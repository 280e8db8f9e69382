' Provides a WinForms MessageBox-style call over the C1 task dialog. get builds a configured
' _messageBox from MessageBox arguments: it turns the button set into common buttons, picks the
' default button by its position among the shown buttons, and renders a vector icon from
' resources. Show builds the dialog through get and displays it. It then reads the click args that
' the shared td_ButtonClick handler stored in _taskDialogButtonClickEventArgs, and turns their
' TaskDialogResult into a DialogResult with getDialogResult.
Imports C1.Win.C1Win7Pack

Public Class _messageBox : Inherits C1TaskDialog
    'click on button cancel      _taskDialogButtonClickEventArgs.dialogresult == taskdialogresult.Cancel ()
    Public _taskDialogButtonClickEventArgs As TaskDialogButtonClickEventArgs
    Public Overloads Shared Function [Show](message As String, title As String, MessageBoxButtons As System.Windows.Forms.MessageBoxButtons, Optional icon As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.None, Optional defaultButton As System.Windows.Forms.MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As System.Windows.Forms.DialogResult
        Dim td As _messageBox = [get](message, title, MessageBoxButtons, icon, defaultButton)
        AddHandler td.ButtonClick, AddressOf td_ButtonClick
        td.Show()
        Return td.getDialogResult(td._taskDialogButtonClickEventArgs.DialogResult)
    End Function
    Public Shared Function [get](message As String, title As String, MessageBoxButtons As System.Windows.Forms.MessageBoxButtons, Optional icon As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.None, Optional defaultButton As System.Windows.Forms.MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As _messageBox
        Dim td As _messageBox = New _messageBox()
        td.SizeToContent = True
        td.StartPosition = TaskDialogStartPosition.CenterScreen
        td.MainInstruction = message
        td.WindowTitle = title

        ' Each MessageBoxButtons value sets one combination of common buttons; a value not listed
        ' leaves CommonButtons as the dialog had it.
        Select Case MessageBoxButtons
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                td.CommonButtons = TaskDialogCommonButtons.Cancel Or TaskDialogCommonButtons.Retry Or TaskDialogCommonButtons.Yes
            Case System.Windows.Forms.MessageBoxButtons.OK
                td.CommonButtons = TaskDialogCommonButtons.OK
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                td.CommonButtons = TaskDialogCommonButtons.Cancel Or TaskDialogCommonButtons.OK
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
                td.CommonButtons = TaskDialogCommonButtons.Cancel Or TaskDialogCommonButtons.Retry
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                td.CommonButtons = TaskDialogCommonButtons.No Or TaskDialogCommonButtons.Yes
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                td.CommonButtons = TaskDialogCommonButtons.Cancel Or TaskDialogCommonButtons.No Or TaskDialogCommonButtons.Yes
        End Select

        ' Button1, Button2 and Button3 (0, 256, 512) count the buttons in the order they are shown.
        Dim shownButtons = {TaskDialogCommonButtons.OK, TaskDialogCommonButtons.Yes, TaskDialogCommonButtons.No, TaskDialogCommonButtons.Retry, TaskDialogCommonButtons.Cancel}.Where(Function(b) (td.CommonButtons And b) <> 0).ToList
        ' shownButtons keeps the fixed order OK, Yes, No, Retry, Cancel, filtered to the buttons
        ' set above. For YesNo the list is Yes, No, so Button2 gives index 256 \ 256 = 1 and makes
        ' No the default. Button3 gives index 2, which is not below the count 2, so the default is
        ' left as it was.
        If defaultButton \ 256 < shownButtons.Count Then td.DefaultButton = shownButtons(defaultButton \ 256)

        Dim resource As Byte() = Nothing
        ' Information, Stop and Warning all use the same warning graphic and Question uses the
        ' help graphic. None leaves resource as Nothing, so no custom icon is set.
        Select Case icon
            Case System.Windows.Forms.MessageBoxIcon.Information
                resource = My.Resources.svgWarning
            Case System.Windows.Forms.MessageBoxIcon.Stop
                resource = My.Resources.svgWarning
            Case System.Windows.Forms.MessageBoxIcon.Warning
                resource = My.Resources.svgWarning
            Case System.Windows.Forms.MessageBoxIcon.Question
                resource = My.Resources.svgHelp
            Case System.Windows.Forms.MessageBoxIcon.None
                'no icon
        End Select

        If resource IsNot Nothing Then
            ' The vector converter is disposed right after it produces the icon at the default
            ' large image size; the icon itself stays on the dialog.
            Using cvg As New classVectorGraphics
                td.MainCustomIcon = cvg.getIcon(resource, defaultLargeImageSizeInTwips)
            End Using
        End If

        AddHandler td.ButtonClick, AddressOf td_ButtonClick

        Return td
    End Function
    Public Shared Sub td_ButtonClick(sender As Object, e As TaskDialogButtonClickEventArgs)
        ' The sender is cast to _messageBox, so this handler only fits dialogs of this class.
        CType(sender, _messageBox)._taskDialogButtonClickEventArgs = e
    End Sub
    ''' <summary>
    ''' Builds a separate plain C1TaskDialog with one custom button per text, in the order given;
    ''' none of this instance's settings are carried over to it.
    ''' </summary>
    Public Function getMessageBox(ParamArray buttonTexts() As String) As C1TaskDialog
        Dim x As New C1TaskDialog
        Dim ct As C1TaskDialog

        For Each buttonText As String In buttonTexts
            Dim cb As New C1.Win.C1Win7Pack.C1CustomButton
            cb.Text = buttonText
            x.CustomButtons.Add(cb)
        Next

        Return x
    End Function
    ''' <summary>
    ''' Close maps to OK and a custom button click maps to Cancel. Any value not listed falls
    ''' through with no Return, so the function yields the zero default DialogResult.None.
    ''' </summary>
    Private Function getDialogResult(value As TaskDialogResult) As System.Windows.Forms.DialogResult
        Select Case value
            Case TaskDialogResult.Cancel
                Return System.Windows.Forms.DialogResult.Cancel
            Case TaskDialogResult.Close
                Return System.Windows.Forms.DialogResult.OK
            Case TaskDialogResult.CustomButtonClicked
                Return System.Windows.Forms.DialogResult.Cancel
            Case TaskDialogResult.No
                Return System.Windows.Forms.DialogResult.No
            Case TaskDialogResult.None
                Return System.Windows.Forms.DialogResult.None
            Case TaskDialogResult.OK
                Return System.Windows.Forms.DialogResult.OK
            Case TaskDialogResult.Retry
                Return System.Windows.Forms.DialogResult.Retry
            Case TaskDialogResult.Yes
                Return System.Windows.Forms.DialogResult.Yes
        End Select
    End Function
End Class
