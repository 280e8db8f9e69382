' Stand-in for ComponentOne SuperTooltip for WinForms, namespace C1.Win.C1SuperTooltip (not the vendor's code),
' written from this project's calls: a tooltip component with per-control texts, Show/Hide and the delays,
' shown through a WinForms ToolTip (HTML texts are shown as plain text); the Images list of ImageEntry. A text set
' while the mouse is already over its control shows after the initial delay, as a hover tooltip would.
Imports System.ComponentModel

Namespace C1.Win.C1SuperTooltip

    Public Class ImageEntry
        Public Property Name As String
        Public Property Image As Image
        Public Sub New(name As String, image As Image)
            Me.Name = name : Me.Image = image
        End Sub
    End Class

    Public Class C1SuperTooltip : Inherits Component
        Private ReadOnly tip As New ToolTip
        Private shownOn As Control
        Private ReadOnly tipped As New HashSet(Of Control)
        Private WithEvents hoverTimer As New Timer
        Private hoverControl As Control
        Private hoverText As String
        Public Property Font As Font
        ''' <summary>Images the HTML texts may refer to; kept, not drawn.</summary>
        Public ReadOnly Property Images As New List(Of ImageEntry)
        Public Property RightToLeft As RightToLeft

        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property InitialDelay As Integer
            Get
                Return tip.InitialDelay
            End Get
            Set(value As Integer)
                tip.InitialDelay = value
            End Set
        End Property
        Public Property AutomaticDelay As Integer
            Get
                Return tip.AutomaticDelay
            End Get
            Set(value As Integer)
                tip.AutomaticDelay = value
            End Set
        End Property
        Public Property AutoPopDelay As Integer
            Get
                Return tip.AutoPopDelay
            End Get
            Set(value As Integer)
                tip.AutoPopDelay = value
            End Set
        End Property
        Public Property Active As Boolean
            Get
                Return tip.Active
            End Get
            Set(value As Boolean)
                tip.Active = value
            End Set
        End Property

        Public Sub SetToolTip(control As Control, text As String)
            tip.SetToolTip(control, PlainText(text))
            If String.IsNullOrEmpty(text) Then tipped.Remove(control) Else tipped.Add(control)
            ' The WinForms tooltip only starts its delay when the mouse enters the control; a text given to the
            ' control under the mouse (a cell-by-cell tooltip) is shown after the initial delay here.
            hoverTimer.Stop()
            If Not String.IsNullOrEmpty(text) AndAlso Active AndAlso mouseIsOver(control) Then
                hoverControl = control
                hoverText = PlainText(text)
                hoverTimer.Interval = Math.Max(1, tip.InitialDelay)
                hoverTimer.Start()
            End If
        End Sub

        Private Shared Function mouseIsOver(control As Control) As Boolean
            Return control IsNot Nothing AndAlso control.IsHandleCreated AndAlso control.Visible AndAlso
                   control.ClientRectangle.Contains(control.PointToClient(Cursor.Position))
        End Function

        Private Sub hoverTimer_Tick(sender As Object, e As EventArgs) Handles hoverTimer.Tick
            hoverTimer.Stop()
            If Not Active OrElse Not mouseIsOver(hoverControl) OrElse tip.GetToolTip(hoverControl) <> hoverText Then Exit Sub
            Dim p As Point = hoverControl.PointToClient(Cursor.Position)
            tip.Show(hoverText, hoverControl, p.X + 12, p.Y + 20, Math.Max(1, tip.AutoPopDelay))
            shownOn = hoverControl
        End Sub
        Public Function GetToolTip(control As Control) As String
            Return tip.GetToolTip(control)
        End Function
        Public Sub Show(text As String, control As Control)
            tip.Show(PlainText(text), control)
            shownOn = control
        End Sub
        Public Sub Show(text As String, control As Control, point As Point)
            tip.Show(PlainText(text), control, point)
            shownOn = control
        End Sub
        Public Sub Hide(control As Control)
            hoverTimer.Stop()
            tip.Hide(control)
        End Sub
        ''' <summary>Hides the tooltip that is showing, on any control.</summary>
        Public Sub Hide()
            hoverTimer.Stop()
            If shownOn IsNot Nothing AndAlso Not shownOn.IsDisposed Then tip.Hide(shownOn)
            shownOn = Nothing
            For Each c As Control In tipped.Where(Function(x) Not x.IsDisposed).ToList
                tip.Hide(c)
            Next
        End Sub

        ''' <summary>Text of an HTML tooltip: line breaks kept, tags dropped, entities decoded.</summary>
        Private Shared Function PlainText(text As String) As String
            If String.IsNullOrEmpty(text) OrElse Not text.Contains("<") Then Return text
            Dim opts As System.Text.RegularExpressions.RegexOptions = System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline
            ' Style sheets and the head are not text; table cells are kept apart by a space.
            Dim t As String = System.Text.RegularExpressions.Regex.Replace(text, "<\s*(style|head)\b.*?</\s*\1\s*>", "", opts)
            t = System.Text.RegularExpressions.Regex.Replace(t, "\s*[\r\n]+\s*", " ")
            t = System.Text.RegularExpressions.Regex.Replace(t, "<\s*(br|/p|/div|/tr|/li|hr)\b[^>]*>", vbLf, opts)
            t = System.Text.RegularExpressions.Regex.Replace(t, "<\s*/(td|th)\s*>", " ", opts)
            t = System.Text.RegularExpressions.Regex.Replace(t, "<[^>]*>", "")
            t = System.Text.RegularExpressions.Regex.Replace(Net.WebUtility.HtmlDecode(t), "[ \t]*\n[ \t\n]*", vbLf)
            Return t.Trim
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                hoverTimer.Dispose()
                tip.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
