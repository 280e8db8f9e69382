' Stand-in for ComponentOne Ribbon for WinForms, namespace C1.Win.Ribbon (not the vendor's code): the on-screen part
' of the ribbon and status bar stand-ins. Tabs, groups and items are drawn as plain small buttons; clicks run the
' item (PerformClick, toggling, drop-downs of menu/split/combo items as context menus, track bar values), tab clicks
' select the tab, a tab double-click minimizes the ribbon, and RibbonButton.ShortcutKeys work on the ribbon form.
' The colours are those of the application theme's palette (Themes.vb); a theme change repaints both bars.
Namespace C1.Win.Ribbon

    ''' <summary>Drawing and clicking shared by the ribbon and the status bar.</summary>
    Friend Module RibbonView
        Friend ReadOnly Property Palette As C1.Win.C1Themes.ThemePalette
            Get
                Return C1.Win.C1Themes.C1ThemeController.CurrentPalette
            End Get
        End Property
        Friend ReadOnly Property BarColor As Color
            Get
                Return Palette.Bar
            End Get
        End Property
        Friend ReadOnly Property HotColor As Color
            Get
                Return C1.Win.C1Themes.ThemePalette.Blend(Palette.Selection, Palette.Group)
            End Get
        End Property
        Friend ReadOnly Property PressedColor As Color
            Get
                Return Palette.Selection
            End Get
        End Property
        Friend ReadOnly Property LineColor As Color
            Get
                Return Palette.Grid
            End Get
        End Property
        Friend Const ItemHeight As Integer = 22
        Private Const ArrowWidth As Integer = 12

        Friend Function ItemWidth(g As Graphics, item As RibbonItem, font As Font) As Integer
            If TypeOf item Is RibbonSeparator Then Return 7
            If TypeOf item Is RibbonProgressBar Then Return DirectCast(item, RibbonProgressBar).Width
            If TypeOf item Is RibbonTrackBar Then Return 100
            If TypeOf item Is RibbonComboBox Then Return DirectCast(item, RibbonComboBox).TextAreaWidth + ArrowWidth + 4
            If TypeOf item Is RibbonToolBar Then
                Return DirectCast(item, RibbonToolBar).Items.Where(Function(i) i.Visible).Sum(Function(i) ItemWidth(g, i, font))
            End If
            Dim w As Integer = 6
            If item.DisplayImage(False) IsNot Nothing Then w += 18
            If item.Text <> "" Then w += TextRenderer.MeasureText(g, item.Text, font).Width
            If TypeOf item Is RibbonMenu OrElse TypeOf item Is RibbonSplitButton Then w += ArrowWidth
            Return Math.Max(w, ItemHeight)
        End Function

        Private Function IsPressed(item As RibbonItem) As Boolean
            If TypeOf item Is RibbonToggleButton Then Return DirectCast(item, RibbonToggleButton).Pressed
            If TypeOf item Is RibbonSplitButton Then Return DirectCast(item, RibbonSplitButton).Pressed
            Return False
        End Function

        ''' <summary>Draws item in r and records the clickable rectangles (tool bars record their own items).</summary>
        Friend Sub PlaceItem(g As Graphics, item As RibbonItem, r As Rectangle, font As Font, hot As Object, hits As List(Of KeyValuePair(Of Rectangle, Object)), Optional onBar As Boolean = False)
            If TypeOf item Is RibbonToolBar Then
                Dim x As Integer = r.Left
                For Each i As RibbonItem In DirectCast(item, RibbonToolBar).Items.Where(Function(c) c.Visible)
                    Dim w As Integer = ItemWidth(g, i, font)
                    PlaceItem(g, i, New Rectangle(x, r.Top, w, r.Height), font, hot, hits, onBar)
                    x += w
                Next
                Exit Sub
            End If
            hits.Add(New KeyValuePair(Of Rectangle, Object)(r, item))
            Dim text As Color = If(onBar AndAlso Not IsPressed(item), Palette.BarText, If(IsPressed(item), Palette.Text, Palette.GroupText))
            Dim fore As Color = If(item.Enabled, text, C1.Win.C1Themes.ThemePalette.Blend(text, If(onBar, Palette.Bar, Palette.Group)))
            If IsPressed(item) Then
                Using b As New SolidBrush(PressedColor) : g.FillRectangle(b, r) : End Using
            ElseIf hot Is item AndAlso item.Enabled AndAlso Not TypeOf item Is RibbonLabel Then
                Using b As New SolidBrush(HotColor) : g.FillRectangle(b, r) : End Using
            End If
            Dim tf As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis
            Select Case True
                Case TypeOf item Is RibbonSeparator
                    Using p As New Pen(LineColor) : g.DrawLine(p, r.Left + 3, r.Top + 2, r.Left + 3, r.Bottom - 2) : End Using
                Case TypeOf item Is RibbonProgressBar
                    Dim pb As RibbonProgressBar = DirectCast(item, RibbonProgressBar)
                    Dim box As New Rectangle(r.Left + 2, r.Top + 6, r.Width - 4, r.Height - 12)
                    Dim span As Integer = Math.Max(1, pb.Maximum - pb.Minimum)
                    Dim fill As Integer = CInt(box.Width * Math.Max(0, Math.Min(1.0, (pb.Value - pb.Minimum) / span)))
                    g.FillRectangle(Brushes.White, box)
                    g.FillRectangle(Brushes.SeaGreen, New Rectangle(box.Left, box.Top, fill, box.Height))
                    Using p As New Pen(LineColor) : g.DrawRectangle(p, box) : End Using
                Case TypeOf item Is RibbonTrackBar
                    Dim tb As RibbonTrackBar = DirectCast(item, RibbonTrackBar)
                    Dim span As Integer = Math.Max(1, tb.Maximum - tb.Minimum)
                    Dim mid As Integer = r.Top + r.Height \ 2
                    Using p As New Pen(SystemColors.ControlDark) : g.DrawLine(p, r.Left + 4, mid, r.Right - 4, mid) : End Using
                    Dim tx As Integer = r.Left + 4 + CInt((r.Width - 8) * Math.Max(0, Math.Min(1.0, (tb.Value - tb.Minimum) / span)))
                    g.FillRectangle(SystemBrushes.ControlDarkDark, New Rectangle(tx - 2, mid - 6, 5, 12))
                Case TypeOf item Is RibbonComboBox
                    Dim cb As RibbonComboBox = DirectCast(item, RibbonComboBox)
                    Dim box As New Rectangle(r.Left + 1, r.Top + 2, r.Width - 3, r.Height - 5)
                    g.FillRectangle(Brushes.White, box)
                    Using p As New Pen(LineColor) : g.DrawRectangle(p, box) : End Using
                    Dim shown As String = If(cb.Text <> "", cb.Text, cb.CueBanner)
                    TextRenderer.DrawText(g, shown, font, New Rectangle(box.Left + 2, box.Top, box.Width - ArrowWidth - 2, box.Height),
                                          If(cb.Text <> "", SystemColors.WindowText, SystemColors.GrayText), tf)
                    DrawArrow(g, New Rectangle(box.Right - ArrowWidth, box.Top, ArrowWidth, box.Height), SystemColors.ControlText)
                Case Else
                    Dim x As Integer = r.Left + 3
                    ' Only the small image (or the icon set's 16-pixel icon) is ever drawn, so
                    ' LargeImage never appears in this stub, unlike ComponentOne, which draws
                    ' large ribbon buttons with their large image.
                    Dim img As Image = item.DisplayImage(False)
                    If img IsNot Nothing Then
                        g.DrawImage(img, New Rectangle(x, r.Top + (r.Height - 16) \ 2, 16, 16))
                        x += 18
                    End If
                    Dim textRight As Integer = r.Right - If(TypeOf item Is RibbonMenu OrElse TypeOf item Is RibbonSplitButton, ArrowWidth, 0)
                    TextRenderer.DrawText(g, item.Text, font, New Rectangle(x, r.Top, Math.Max(0, textRight - x), r.Height), fore, tf)
                    If textRight < r.Right Then DrawArrow(g, New Rectangle(textRight, r.Top, ArrowWidth, r.Height), fore)
            End Select
        End Sub

        Private Sub DrawArrow(g As Graphics, r As Rectangle, color As Color)
            Dim cx As Integer = r.Left + r.Width \ 2
            Dim cy As Integer = r.Top + r.Height \ 2
            Using b As New SolidBrush(color)
                g.FillPolygon(b, {New Point(cx - 3, cy - 1), New Point(cx + 4, cy - 1), New Point(cx, cy + 3)})
            End Using
        End Sub

        ''' <summary>The topmost recorded target under pt.</summary>
        Friend Function HitTest(hits As List(Of KeyValuePair(Of Rectangle, Object)), pt As Point, ByRef r As Rectangle) As Object
            For i As Integer = hits.Count - 1 To 0 Step -1
                If hits(i).Key.Contains(pt) Then
                    r = hits(i).Key
                    Return hits(i).Value
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Runs a click on item drawn at r: drop-downs for menus, split arrows and combo boxes,
        ''' track bar positioning, otherwise PerformClick.</summary>
        Friend Sub ItemClicked(owner As Control, item As RibbonItem, r As Rectangle, pt As Point)
            If Not item.Enabled Then Exit Sub
            Dim below As New Point(r.Left, r.Bottom)
            Select Case True
                Case TypeOf item Is RibbonMenu
                    Dim m As RibbonMenu = DirectCast(item, RibbonMenu)
                    m.OnDropDown()
                    ShowDropDown(owner, below, BuildDropDown(m.Items))
                Case TypeOf item Is RibbonSplitButton AndAlso pt.X >= r.Right - ArrowWidth
                    ShowDropDown(owner, below, BuildDropDown(DirectCast(item, RibbonSplitButton).Items))
                Case TypeOf item Is RibbonComboBox
                    Dim cb As RibbonComboBox = DirectCast(item, RibbonComboBox)
                    Dim cms As New ContextMenuStrip
                    For index As Integer = 0 To cb.Items.Count - 1
                        Dim i As Integer = index
                        Dim mi As New ToolStripMenuItem(cb.Items(i).Text) With {.Checked = (i = cb.SelectedIndex)}
                        AddHandler mi.Click, Sub() cb.Commit(i)
                        cms.Items.Add(mi)
                    Next
                    If cb.MenuItems.Count > 0 Then
                        If cms.Items.Count > 0 Then cms.Items.Add(New ToolStripSeparator)
                        AddMenuItems(cms.Items, cb.MenuItems)
                    End If
                    ShowDropDown(owner, below, cms)
                Case TypeOf item Is RibbonTrackBar
                    Dim tb As RibbonTrackBar = DirectCast(item, RibbonTrackBar)
                    Dim f As Double = Math.Max(0, Math.Min(1.0, (pt.X - r.Left - 4) / Math.Max(1, r.Width - 8)))
                    tb.Value = tb.Minimum + CInt(Math.Round(f * (tb.Maximum - tb.Minimum)))
                Case TypeOf item Is RibbonLabel, TypeOf item Is RibbonSeparator, TypeOf item Is RibbonProgressBar
                Case Else
                    item.PerformClick()
            End Select
        End Sub

        Friend Sub ShowDropDown(owner As Control, pt As Point, cms As ContextMenuStrip)
            If cms.Items.Count = 0 Then
                cms.Dispose()
                Exit Sub
            End If
            AddHandler cms.Closed, Sub() owner.BeginInvoke(New MethodInvoker(AddressOf cms.Dispose))
            ThemeMenu(cms.Items)
            cms.Show(owner, pt)
        End Sub

        ''' <summary>Menu entries in the group colours of the theme (item images are drawn in its group text colour).</summary>
        Private Sub ThemeMenu(items As ToolStripItemCollection)
            For Each i As ToolStripItem In items
                i.BackColor = Palette.Group
                i.ForeColor = Palette.GroupText
            Next
            If items.Count > 0 AndAlso items(0).Owner IsNot Nothing Then items(0).Owner.BackColor = Palette.Group
        End Sub

        Friend Function BuildDropDown(items As IEnumerable(Of RibbonItem)) As ContextMenuStrip
            Dim cms As New ContextMenuStrip
            AddMenuItems(cms.Items, items)
            Return cms
        End Function

        ''' <summary>Menu entries for visible ribbon items; nested menus and split buttons become sub-menus.</summary>
        Friend Sub AddMenuItems(target As ToolStripItemCollection, items As IEnumerable(Of RibbonItem))
            For Each item As RibbonItem In items.ToList
                Dim ri As RibbonItem = item
                If Not ri.Visible Then Continue For
                If TypeOf ri Is RibbonSeparator Then
                    target.Add(New ToolStripSeparator)
                    Continue For
                End If
                Dim mi As New ToolStripMenuItem(ri.Text, ri.DisplayImage(False)) With {.Enabled = ri.Enabled, .Checked = IsPressed(ri), .ToolTipText = ri.ToolTip}
                If TypeOf ri Is RibbonButton AndAlso DirectCast(ri, RibbonButton).ShortcutKeys <> Keys.None Then
                    mi.ShortcutKeyDisplayString = New KeysConverter().ConvertToString(DirectCast(ri, RibbonButton).ShortcutKeys)
                End If
                Dim children As IEnumerable(Of RibbonItem) = Nothing
                If TypeOf ri Is RibbonMenu Then children = DirectCast(ri, RibbonMenu).Items
                If TypeOf ri Is RibbonSplitButton Then children = DirectCast(ri, RibbonSplitButton).Items
                If TypeOf ri Is RibbonToolBar Then children = DirectCast(ri, RibbonToolBar).Items
                If children IsNot Nothing Then
                    mi.DropDownItems.Add(New ToolStripSeparator)
                    AddHandler mi.DropDownOpening, Sub()
                                                       If TypeOf ri Is RibbonMenu Then DirectCast(ri, RibbonMenu).OnDropDown()
                                                       mi.DropDownItems.Clear()
                                                       AddMenuItems(mi.DropDownItems, children)
                                                       ThemeMenu(mi.DropDownItems)
                                                   End Sub
                    ' A click outside every level of the menu closes the whole menu (Mono would leave the
                    ' parents open); a click on a parent level, or Esc, closes this level only.
                    AddHandler mi.DropDown.Closed, Sub(sender As Object, e As ToolStripDropDownClosedEventArgs)
                                                       If e.CloseReason <> ToolStripDropDownCloseReason.AppClicked Then Exit Sub
                                                       Dim root As ToolStrip = mi.Owner
                                                       Do
                                                           If root.RectangleToScreen(root.ClientRectangle).Contains(Control.MousePosition) Then Exit Sub
                                                           If Not TypeOf root Is ToolStripDropDown OrElse DirectCast(root, ToolStripDropDown).OwnerItem Is Nothing Then Exit Do
                                                           root = DirectCast(root, ToolStripDropDown).OwnerItem.Owner
                                                       Loop
                                                       If TypeOf root Is ToolStripDropDown Then DirectCast(root, ToolStripDropDown).Close(e.CloseReason)
                                                   End Sub
                End If
                If TypeOf ri Is RibbonLabel Then
                    mi.Enabled = False
                ElseIf Not TypeOf ri Is RibbonMenu AndAlso Not TypeOf ri Is RibbonToolBar Then
                    AddHandler mi.Click, Sub() ri.PerformClick()
                End If
                target.Add(mi)
            Next
        End Sub

        ''' <summary>Every item under container, depth first.</summary>
        Friend Iterator Function AllItems(container As IRibbonItemContainer) As IEnumerable(Of RibbonItem)
            For Each i As RibbonItem In container.ChildItems.ToList
                Yield i
                For Each c As RibbonItem In AllItems(i)
                    Yield c
                Next
            Next
        End Function
    End Module

    Partial Public Class C1Ribbon
        Private Const TabRowHeight As Integer = 26
        Private Const GroupAreaHeight As Integer = 94
        Private ReadOnly hits As New List(Of KeyValuePair(Of Rectangle, Object))
        Private hot As Object
        Private ReadOnly tip As New ToolTip

        Private Sub InitView()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            ' The bars do not take the focus, so their buttons click while a field fails validation.
            SetStyle(ControlStyles.Selectable, False)
            AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf themeChanged
        End Sub

        Private Sub themeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
            If Not IsDisposed Then Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf themeChanged
            MyBase.Dispose(disposing)
        End Sub

        Friend Function DesiredHeight() As Integer
            Return If(_minimized, TabRowHeight + 1, TabRowHeight + GroupAreaHeight)
        End Function

        ''' <summary>The ribbon keeps its own height (tab row, plus the group area unless minimized).</summary>
        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            MyBase.SetBoundsCore(x, y, width, DesiredHeight(), specified)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            hits.Clear()
            g.Clear(BarColor)
            Dim x As Integer = 4
            If ApplicationMenuHolder IsNot Nothing AndAlso ApplicationMenuHolder.Visible Then
                Dim r As New Rectangle(x, 2, 50, TabRowHeight - 2)
                Using b As New SolidBrush(If(hot Is ApplicationMenuHolder, Color.FromArgb(40, 110, 190), Color.FromArgb(30, 90, 160)))
                    g.FillRectangle(b, r)
                End Using
                ' In this stub the application button always reads "File", whatever the
                ' application menu's Text or images are, unlike ComponentOne, which shows the
                ' menu's own caption.
                TextRenderer.DrawText(g, "File", Font, r, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                hits.Add(New KeyValuePair(Of Rectangle, Object)(r, ApplicationMenuHolder))
                x = r.Right + 4
            End If
            Dim selected As RibbonTab = SelectedTab
            For Each t As RibbonTab In Tabs.Where(Function(tab) tab.Visible)
                ' A tab shows its image (drawn by the project in the theme's tab text colour) before its text.
                Dim img As Image = t.DisplayImage(False)
                Dim r As New Rectangle(x, 2, TextRenderer.MeasureText(g, t.Text, Font).Width + 20 + If(img Is Nothing, 0, 18), TabRowHeight - 1)
                If t Is selected AndAlso Not _minimized Then
                    Using b As New SolidBrush(Palette.Group) : g.FillRectangle(b, r) : End Using
                    Using p As New Pen(LineColor)
                        g.DrawLines(p, {New Point(r.Left, r.Bottom), New Point(r.Left, r.Top), New Point(r.Right, r.Top), New Point(r.Right, r.Bottom)})
                    End Using
                ElseIf hot Is t Then
                    Using b As New SolidBrush(HotColor) : g.FillRectangle(b, r) : End Using
                End If
                Dim textRect As Rectangle = r
                If img IsNot Nothing Then
                    g.DrawImage(img, New Rectangle(r.Left + 8, r.Top + (r.Height - 16) \ 2, 16, 16))
                    textRect = New Rectangle(r.Left + 18, r.Top, r.Width - 18, r.Height)
                End If
                TextRenderer.DrawText(g, t.Text, Font, textRect, If(t Is selected AndAlso Not _minimized, Palette.GroupText, Palette.BarText), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                hits.Add(New KeyValuePair(Of Rectangle, Object)(r, t))
                x = r.Right + 2
            Next
            ' The top tool bar sits at the right end of the tab row, the config tool bar just left of it.
            Dim barRight As Integer = Width - 4
            If TopToolBarHolder IsNot Nothing AndAlso TopToolBarHolder.Visible Then
                Dim w As Integer = ItemWidth(g, TopToolBarHolder, Font)
                barRight -= w
                PlaceItem(g, TopToolBarHolder, New Rectangle(barRight, 2, w, TabRowHeight - 4), Font, hot, hits, True)
                barRight -= 6
            End If
            If ConfigToolBarHolder IsNot Nothing AndAlso ConfigToolBarHolder.Visible Then
                Dim w As Integer = ItemWidth(g, ConfigToolBarHolder, Font)
                PlaceItem(g, ConfigToolBarHolder, New Rectangle(barRight - w, 2, w, TabRowHeight - 4), Font, hot, hits, True)
            End If
            If _minimized OrElse selected Is Nothing Then
                Using p As New Pen(LineColor) : g.DrawLine(p, 0, Height - 1, Width, Height - 1) : End Using
                Exit Sub
            End If
            Dim area As New Rectangle(0, TabRowHeight, Width, GroupAreaHeight)
            Using b As New SolidBrush(Palette.Group) : g.FillRectangle(b, area) : End Using
            Using p As New Pen(LineColor)
                g.DrawLine(p, 0, area.Top, Width, area.Top)
                g.DrawLine(p, 0, area.Bottom - 1, Width, area.Bottom - 1)
            End Using
            Dim gx As Integer = 4
            Dim captionTop As Integer = area.Bottom - 20
            For Each grp As RibbonGroup In selected.Groups.Where(Function(gr) gr.Visible)
                Dim start As Integer = gx
                Dim colX As Integer = gx + 2
                Dim colWidth As Integer = 0
                Dim row As Integer = 0
                For Each item As RibbonItem In grp.Items.Where(Function(i) i.Visible)
                    Dim w As Integer = ItemWidth(g, item, Font)
                    If row = 3 OrElse (TypeOf item Is RibbonSeparator AndAlso row > 0) Then
                        colX += colWidth + 2
                        colWidth = 0
                        row = 0
                    End If
                    If TypeOf item Is RibbonSeparator Then
                        PlaceItem(g, item, New Rectangle(colX, area.Top + 4, w, 3 * (ItemHeight + 1)), Font, hot, hits)
                        colX += w + 2
                        Continue For
                    End If
                    PlaceItem(g, item, New Rectangle(colX, area.Top + 4 + row * (ItemHeight + 1), w, ItemHeight), Font, hot, hits)
                    colWidth = Math.Max(colWidth, w)
                    row += 1
                Next
                Dim right As Integer = Math.Max(colX + colWidth + 4, start + TextRenderer.MeasureText(g, grp.Text, Font).Width + 12)
                TextRenderer.DrawText(g, grp.Text, Font, New Rectangle(start, captionTop, right - start, 18), C1.Win.C1Themes.ThemePalette.Blend(Palette.GroupText, Palette.Group),
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
                Using p As New Pen(LineColor) : g.DrawLine(p, right, area.Top + 4, right, area.Bottom - 6) : End Using
                gx = right + 4
            Next
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim r As Rectangle
            Dim h As Object = HitTest(hits, e.Location, r)
            If h IsNot hot Then
                hot = h
                Invalidate()
                Dim item As RibbonItem = TryCast(h, RibbonItem)
                If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.ToolTip) Then
                    tip.Show(item.ToolTip, Me, r.Left, r.Bottom + 2, 4000)
                Else
                    tip.Hide(Me)
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            hot = Nothing
            tip.Hide(Me)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Exit Sub
            Dim r As Rectangle
            Dim h As Object = HitTest(hits, e.Location, r)
            If TypeOf h Is RibbonTab Then
                SelectedTab = DirectCast(h, RibbonTab)
            ElseIf TypeOf h Is RibbonApplicationMenu Then
                Dim am As RibbonApplicationMenu = DirectCast(h, RibbonApplicationMenu)
                Dim cms As ContextMenuStrip = BuildDropDown(am.LeftPaneItems)
                If am.BottomPaneItems.Count > 0 Then
                    cms.Items.Add(New ToolStripSeparator)
                    AddMenuItems(cms.Items, am.BottomPaneItems)
                End If
                ShowDropDown(Me, New Point(r.Left, r.Bottom), cms)
            ElseIf TypeOf h Is RibbonItem Then
                ItemClicked(Me, DirectCast(h, RibbonItem), r, e.Location)
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim r As Rectangle
            If TypeOf HitTest(hits, e.Location, r) Is RibbonTab Then Minimized = Not Minimized
        End Sub
    End Class

    Partial Public Class C1StatusBar
        Private ReadOnly hits As New List(Of KeyValuePair(Of Rectangle, Object))
        Private hot As Object
        Private ReadOnly tip As New ToolTip

        Private Sub InitView()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            ' The bars do not take the focus, so their buttons click while a field fails validation.
            SetStyle(ControlStyles.Selectable, False)
            AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf themeChanged
        End Sub

        Private Sub themeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
            If Not IsDisposed Then Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf themeChanged
            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            hits.Clear()
            g.Clear(BarColor)
            Using p As New Pen(LineColor) : g.DrawLine(p, 0, 0, Width, 0) : End Using
            Dim x As Integer = 4
            For Each item As RibbonItem In LeftPaneItems.Where(Function(i) i.Visible)
                Dim w As Integer = ItemWidth(g, item, Font)
                PlaceItem(g, item, New Rectangle(x, 1, w, Height - 2), Font, hot, hits, True)
                x += w + 2
            Next
            x = Width - If(SizingGrip, 16, 4)
            For Each item As RibbonItem In RightPaneItems.Where(Function(i) i.Visible).Reverse
                Dim w As Integer = ItemWidth(g, item, Font)
                x -= w
                PlaceItem(g, item, New Rectangle(x, 1, w, Height - 2), Font, hot, hits, True)
                x -= 2
            Next
            ' The grip is only painted. Dragging it does not resize the form in this stub, unlike
            ' a working status bar sizing grip.
            If SizingGrip Then ControlPaint.DrawSizeGrip(g, BarColor, Width - 14, Height - 14, 14, 14)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim r As Rectangle
            Dim h As Object = HitTest(hits, e.Location, r)
            If h IsNot hot Then
                hot = h
                Invalidate()
                Dim item As RibbonItem = TryCast(h, RibbonItem)
                If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.ToolTip) Then
                    tip.Show(item.ToolTip, Me, r.Left, -20, 4000)
                Else
                    tip.Hide(Me)
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            hot = Nothing
            tip.Hide(Me)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Exit Sub
            Dim r As Rectangle
            Dim item As RibbonItem = TryCast(HitTest(hits, e.Location, r), RibbonItem)
            If item IsNot Nothing Then ItemClicked(Me, item, r, e.Location)
        End Sub
    End Class

    Partial Public Class C1RibbonForm
        ''' <summary>Runs the visible, enabled RibbonButton of this form whose ShortcutKeys match.</summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            For Each bar As IRibbonItemContainer In RibbonBars(Me)
                For Each b As RibbonButton In AllItems(bar).OfType(Of RibbonButton)
                    If b.ShortcutKeys = keyData AndAlso b.ShortcutKeys <> Keys.None AndAlso b.Enabled AndAlso b.Visible Then
                        b.PerformClick()
                        Return True
                    End If
                Next
            Next
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Private Iterator Function RibbonBars(c As Control) As IEnumerable(Of IRibbonItemContainer)
            For Each child As Control In c.Controls
                If TypeOf child Is IRibbonItemContainer Then Yield DirectCast(child, IRibbonItemContainer)
                For Each inner As IRibbonItemContainer In RibbonBars(child)
                    Yield inner
                Next
            Next
        End Function
    End Class
End Namespace
