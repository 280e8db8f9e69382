' Stand-in for ComponentOne Windows 7 Control Pack, namespace C1.Win.C1Win7Pack (not the vendor's code), written
' from this project's calls: C1TaskDialog (a modal dialog with a main instruction, content, expandable details,
' common and custom buttons; Show raises ButtonClick before it returns) and the taskbar progress indicator.
Imports System.ComponentModel

Namespace C1.Win.C1Win7Pack

    <Flags>
    Public Enum TaskDialogCommonButtons
        None = 0
        OK = 1
        Yes = 2
        No = 4
        Cancel = 8
        Retry = 16
        Close = 32
    End Enum

    Public Enum TaskDialogResult
        None = 0
        OK = 1
        Cancel = 2
        Retry = 4
        Yes = 6
        No = 7
        Close = 8
        CustomButtonClicked = 100
    End Enum

    Public Enum TaskDialogStartPosition
        CenterScreen
        CenterOwner
    End Enum

    Public Class C1CustomButton
        Public Property Text As String = ""
        Public Property Enabled As Boolean = True
    End Class

    Public Class TaskDialogButtonClickEventArgs : Inherits EventArgs
        Public ReadOnly Property DialogResult As TaskDialogResult
        ''' <summary>The custom button clicked (DialogResult is CustomButtonClicked), else Nothing.</summary>
        Public ReadOnly Property CustomButton As C1CustomButton
        Public Sub New(result As TaskDialogResult, customButton As C1CustomButton)
            DialogResult = result
            Me.CustomButton = customButton
        End Sub
    End Class

    Public Delegate Sub TaskDialogButtonClickEventHandler(sender As Object, e As TaskDialogButtonClickEventArgs)

    Public Class C1TaskDialog : Inherits Component
        Public Property WindowTitle As String = ""
        Public Property MainInstruction As String = ""
        Public Property Content As String
        Public Property ExpandedInformation As String
        Public Property MainCustomIcon As Icon
        Public Property CommonButtons As TaskDialogCommonButtons = TaskDialogCommonButtons.OK
        Public Property StartPosition As TaskDialogStartPosition = TaskDialogStartPosition.CenterOwner
        Public Property SizeToContent As Boolean
        Public Property CheckBoxText As String
        Public Property EnableCheckBox As Boolean
        Public Property CheckBoxChecked As Boolean
        Public Property ExpandedByDefault As Boolean
        ''' <summary>The common button that Enter answers; None for the first button.</summary>
        Public Property DefaultButton As TaskDialogCommonButtons
        Public ReadOnly Property CustomButtons As New List(Of C1CustomButton)
        Public Event ButtonClick As TaskDialogButtonClickEventHandler

        ''' <summary>Shows the dialog modally. The clicked button is reported through ButtonClick before Show
        ''' returns its result; closing the window counts as Cancel (or Close when there is no Cancel).</summary>
        Public Function Show() As TaskDialogResult
            Dim result As TaskDialogResult = TaskDialogResult.None
            Dim custom As C1CustomButton = Nothing
            Using f As New Form
                f.Text = WindowTitle
                f.FormBorderStyle = FormBorderStyle.FixedDialog
                f.MinimizeBox = False
                f.MaximizeBox = False
                f.ShowInTaskbar = False
                f.StartPosition = If(StartPosition = TaskDialogStartPosition.CenterScreen, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)
                Const textWidth As Integer = 420
                Dim left As Integer = 12
                If MainCustomIcon IsNot Nothing Then
                    f.Controls.Add(New PictureBox With {.Image = MainCustomIcon.ToBitmap, .Bounds = New Rectangle(12, 12, 32, 32), .SizeMode = PictureBoxSizeMode.Zoom})
                    left = 56
                End If
                Dim y As Integer = 12
                Dim addLabel = Sub(text As String, font As Font, color As Color)
                                   Dim l As New Label With {.Text = text, .Font = font, .ForeColor = color, .AutoSize = False}
                                   Dim h As Integer = TextRenderer.MeasureText(text, font, New Size(textWidth, 0), TextFormatFlags.WordBreak).Height
                                   l.Bounds = New Rectangle(left, y, textWidth, h + 4)
                                   f.Controls.Add(l)
                                   y += h + 10
                               End Sub
                addLabel(MainInstruction, New Font(f.Font.FontFamily, f.Font.Size * 1.3F, FontStyle.Bold), Color.FromArgb(0, 51, 153))
                If Not String.IsNullOrEmpty(Content) Then addLabel(Content, f.Font, SystemColors.ControlText)
                ' Expanded information is always shown here as a grey label below the content, and
                ' ExpandedByDefault is never read. The Windows task dialog that these button and
                ' result values follow keeps that text hidden behind a details toggle until the
                ' user expands it.
                If Not String.IsNullOrEmpty(ExpandedInformation) Then addLabel(ExpandedInformation, f.Font, SystemColors.GrayText)
                y = Math.Max(y, 56)
                Dim checkBox As CheckBox = Nothing
                If EnableCheckBox Then
                    checkBox = New CheckBox With {.Text = CheckBoxText, .Checked = CheckBoxChecked, .Bounds = New Rectangle(left, y, textWidth, 24)}
                    f.Controls.Add(checkBox)
                    y += 30
                End If

                ' Buttons in display order: custom buttons, then OK, Yes, No, Retry, Cancel, Close.
                Dim specs As New List(Of Tuple(Of String, TaskDialogResult, C1CustomButton))
                For Each cb As C1CustomButton In CustomButtons
                    specs.Add(Tuple.Create(cb.Text, TaskDialogResult.CustomButtonClicked, cb))
                Next
                For Each c In {(TaskDialogCommonButtons.OK, TaskDialogResult.OK, "OK"), (TaskDialogCommonButtons.Yes, TaskDialogResult.Yes, "Yes"),
                               (TaskDialogCommonButtons.No, TaskDialogResult.No, "No"), (TaskDialogCommonButtons.Retry, TaskDialogResult.Retry, "Retry"),
                               (TaskDialogCommonButtons.Cancel, TaskDialogResult.Cancel, "Cancel"), (TaskDialogCommonButtons.Close, TaskDialogResult.Close, "Close")}
                    If (CommonButtons And c.Item1) <> 0 Then specs.Add(Tuple.Create(c.Item3, c.Item2, CType(Nothing, C1CustomButton)))
                Next
                If specs.Count = 0 Then specs.Add(Tuple.Create("OK", TaskDialogResult.OK, CType(Nothing, C1CustomButton)))
                Dim widths As List(Of Integer) = specs.Select(Function(b) Math.Max(80, TextRenderer.MeasureText(b.Item1, f.Font).Width + 24)).ToList
                Dim clientWidth As Integer = Math.Max(left + textWidth + 12, widths.Sum + 8 * specs.Count + 16)
                Dim x As Integer = clientWidth - 12 - widths.Sum - 8 * (specs.Count - 1)
                For i As Integer = 0 To specs.Count - 1
                    Dim spec = specs(i)
                    Dim b As New Button With {.Text = spec.Item1, .Bounds = New Rectangle(x, y + 8, widths(i), 28), .Enabled = spec.Item3 Is Nothing OrElse spec.Item3.Enabled}
                    AddHandler b.Click, Sub()
                                            result = spec.Item2
                                            custom = spec.Item3
                                            f.Close()
                                        End Sub
                    f.Controls.Add(b)
                    If i = 0 OrElse (DefaultButton <> 0 AndAlso spec.Item3 Is Nothing AndAlso spec.Item1 = DefaultButton.ToString) Then
                        f.AcceptButton = b
                        f.ActiveControl = b
                    End If
                    x += widths(i) + 8
                Next
                f.ClientSize = New Size(clientWidth, y + 48)
                f.ShowDialog()
                If checkBox IsNot Nothing Then CheckBoxChecked = checkBox.Checked
            End Using
            If result = TaskDialogResult.None Then
                result = If((CommonButtons And TaskDialogCommonButtons.Cancel) <> 0, TaskDialogResult.Cancel, TaskDialogResult.Close)
            End If
            RaiseEvent ButtonClick(Me, New TaskDialogButtonClickEventArgs(result, custom))
            Return result
        End Function
    End Class

    Public Class TaskbarProgressIndicator
        Public Property Value As Integer
        Public Property Visible As Boolean
        ''' <summary>
        ''' In this stub, Show and Hide only flip Visible, and Value is only stored, so nothing
        ''' appears on the taskbar button. The vendor's indicator draws the progress on the window's
        ''' taskbar button.
        ''' </summary>
        Public Sub Show()
            Visible = True
        End Sub
        Public Sub Hide()
            Visible = False
        End Sub
    End Class

    ''' <summary>Taskbar button of a form; only its progress state is kept.</summary>
    Public Class C1TaskbarButton : Inherits Component
        Public ReadOnly Property ProgressIndicator As New TaskbarProgressIndicator
    End Class
End Namespace
