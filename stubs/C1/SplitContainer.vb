' Stand-in for ComponentOne SplitContainer for WinForms, namespace C1.Win.C1SplitContainer (not the vendor's
' code), written from this project's calls: a container whose splitter panels are laid side by side (Dock,
' SizeRatio in percent, splitter width, a header strip showing each panel's Text in the application theme's bar
' colours) and resized by dragging the splitter between them.
Imports System.ComponentModel

Namespace C1.Win.C1SplitContainer

    Public Enum PanelDockStyle
        Left
        Right
        Top
        Bottom
        Fill
    End Enum

    Public Enum ToolTipGradient
        None
        Solid
        Linear
    End Enum

    Public Class C1SplitterPanelCollection : Inherits System.Collections.ObjectModel.Collection(Of C1SplitterPanel)
        Private ReadOnly owner As C1SplitContainer
        Friend Sub New(owner As C1SplitContainer)
            Me.owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As C1SplitterPanel)
            MyBase.InsertItem(index, item)
            owner.Controls.Add(item)
            owner.PerformLayout()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            owner.Controls.Remove(Me(index))
            MyBase.RemoveItem(index)
            owner.PerformLayout()
        End Sub
    End Class

    ''' <summary>Lays its Panels out in order: Left/Right panels across, Top/Bottom panels down; a panel's
    ''' SizeRatio is its percentage of the space left after the splitters, the last panel takes the rest.</summary>
    Public Class C1SplitContainer : Inherits Panel
        Private _splitterWidth As Integer = 4
        Private _headerHeight As Integer = 21
        Private dragIndex As Integer = -1
        Public Property AutoSizeElement As C1.Framework.AutoSizeElement
        Public Property ToolTipGradient As ToolTipGradient
        Public Property UseParentVisualStyle As Boolean = True
        Public ReadOnly Property Panels As C1SplitterPanelCollection

        Public Sub New()
            Panels = New C1SplitterPanelCollection(Me)
            DoubleBuffered = True
        End Sub

        Public Property SplitterWidth As Integer
            Get
                Return _splitterWidth
            End Get
            Set(value As Integer)
                _splitterWidth = Math.Max(0, value)
                PerformLayout()
            End Set
        End Property

        Public Property HeaderHeight As Integer
            Get
                Return _headerHeight
            End Get
            Set(value As Integer)
                _headerHeight = Math.Max(0, value)
                For Each p As C1SplitterPanel In Panels
                    p.Padding = New Padding(0, _headerHeight, 0, 0)
                Next
                PerformLayout()
            End Set
        End Property

        Private Function Horizontal() As Boolean
            Return Panels.Count = 0 OrElse Panels(0).Dock = PanelDockStyle.Left OrElse Panels(0).Dock = PanelDockStyle.Right
        End Function

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim visible As List(Of C1SplitterPanel) = Panels.Where(Function(p) p.Visible).ToList
            If visible.Count = 0 Then Exit Sub
            Dim r As Rectangle = DisplayRectangle
            Dim across As Boolean = Horizontal()
            Dim total As Integer = If(across, r.Width, r.Height) - _splitterWidth * (visible.Count - 1)
            Dim pos As Integer = If(across, r.Left, r.Top)
            For i As Integer = 0 To visible.Count - 1
                Dim p As C1SplitterPanel = visible(i)
                p.Padding = New Padding(0, _headerHeight, 0, 0)
                Dim size As Integer
                If i = visible.Count - 1 Then
                    size = If(across, r.Right, r.Bottom) - pos
                ElseIf p.SizeRatio > 0 Then
                    size = CInt(total * p.SizeRatio / 100)
                Else
                    size = If(across, p.Width, p.Height)
                End If
                size = Math.Max(size, If(across, p.MinWidth, p.MinHeight))
                If across Then
                    p.SetBounds(pos, r.Top, Math.Max(0, size), r.Height)
                Else
                    p.SetBounds(r.Left, pos, r.Width, Math.Max(0, size))
                End If
                pos += size + _splitterWidth
            Next
        End Sub

        ''' <summary>Index of the visible panel whose trailing splitter is under pt, or -1.</summary>
        Private Function SplitterAt(pt As Point) As Integer
            Dim visible As List(Of C1SplitterPanel) = Panels.Where(Function(p) p.Visible).ToList
            For i As Integer = 0 To visible.Count - 2
                Dim b As Rectangle = visible(i).Bounds
                Dim gap As Rectangle = If(Horizontal(), New Rectangle(b.Right, b.Top, _splitterWidth, b.Height),
                                          New Rectangle(b.Left, b.Bottom, b.Width, _splitterWidth))
                If gap.Contains(pt) Then Return Panels.IndexOf(visible(i))
            Next
            Return -1
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left Then dragIndex = SplitterAt(e.Location)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If dragIndex >= 0 Then
                Dim p As C1SplitterPanel = Panels(dragIndex)
                Dim visibleCount As Integer = Panels.Where(Function(x) x.Visible).Count
                Dim total As Integer = If(Horizontal(), DisplayRectangle.Width, DisplayRectangle.Height) - _splitterWidth * (visibleCount - 1)
                Dim size As Integer = If(Horizontal(), e.X - p.Left, e.Y - p.Top)
                If total > 0 Then p.SizeRatio = Math.Max(0, Math.Min(100, size * 100.0 / total))
                PerformLayout()
            ElseIf SplitterAt(e.Location) >= 0 Then
                Cursor = If(Horizontal(), Cursors.VSplit, Cursors.HSplit)
            Else
                Cursor = Cursors.Default
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            dragIndex = -1
        End Sub
    End Class

    ''' <summary>Panel of a C1SplitContainer; its client area starts under the header strip showing Text.</summary>
    Public Class C1SplitterPanel : Inherits Panel
        Private _sizeRatio As Double
        Public Shadows Property Dock As PanelDockStyle = PanelDockStyle.Left
        Public Property KeepRelativeSize As Boolean = True
        Public Property MinHeight As Integer
        Public Property MinWidth As Integer
        ''' <summary>
        ''' Ignored here: the panel is always resized live while its splitter is dragged, whereas
        ''' the ComponentOne panel resizes during the drag only when this is true.
        ''' </summary>
        Public Property ResizeWhileDragging As Boolean
        ''' <summary>
        ''' Only stored: this stub draws no close button in the header strip, whereas the
        ''' ComponentOne panel shows one there when this is true.
        ''' </summary>
        Public Property ShowCloseButton As Boolean

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Public Property SizeRatio As Double
            Get
                Return _sizeRatio
            End Get
            Set(value As Double)
                _sizeRatio = value
                If Parent IsNot Nothing Then Parent.PerformLayout()
            End Set
        End Property

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Padding.Top <= 0 Then Exit Sub
            Dim header As New Rectangle(0, 0, Width, Padding.Top)
            ' The header strip takes the bar colours of the application theme.
            Dim palette As C1.Win.C1Themes.ThemePalette = C1.Win.C1Themes.C1ThemeController.CurrentPalette
            Using b As New SolidBrush(palette.Bar)
                e.Graphics.FillRectangle(b, header)
            End Using
            Dim f As Font = If(Parent IsNot Nothing, Parent.Font, Font)
            TextRenderer.DrawText(e.Graphics, Text, f, New Rectangle(4, 0, Width - 8, Padding.Top), palette.BarText,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        End Sub
    End Class
End Namespace
