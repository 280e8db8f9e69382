' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: the FpSpread control, its sheet collection, a simple grid painter and hit testing.
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread
    Public Class SheetViewCollection
        Implements IEnumerable
        Private ReadOnly owner As FpSpread
        Private ReadOnly items As New List(Of SheetView)

        Friend Sub New(owner As FpSpread)
            Me.owner = owner
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As SheetView
            Get
                Return items(index)
            End Get
        End Property

        ''' <summary>Setting a smaller count removes sheets from the end; a larger one adds new sheets.</summary>
        Public Property Count As Integer
            Get
                Return items.Count
            End Get
            Set(value As Integer)
                While items.Count > value
                    RemoveAt(items.Count - 1)
                End While
                While items.Count < value
                    Add(New SheetView("Sheet" & (items.Count + 1).ToString()))
                End While
            End Set
        End Property

        Public Function Add(sheet As SheetView) As Integer
            Insert(items.Count, sheet)
            Return items.Count - 1
        End Function

        Public Sub Insert(index As Integer, sheet As SheetView)
            If sheet Is Nothing Then Return
            If sheet.owner IsNot Nothing AndAlso sheet.owner IsNot owner Then sheet.owner.Sheets.Remove(sheet)
            Dim active = owner.ActiveSheet
            items.Remove(sheet)
            items.Insert(Math.Max(0, Math.Min(index, items.Count)), sheet)
            sheet.owner = owner
            owner.sheetsChanged(active, -1)
        End Sub

        Public Sub Remove(sheet As SheetView)
            Dim i = items.IndexOf(sheet)
            If i >= 0 Then RemoveAt(i)
        End Sub

        Public Sub RemoveAt(index As Integer)
            Dim sheet = items(index)
            Dim active = owner.ActiveSheet
            items.RemoveAt(index)
            If sheet.owner Is owner Then sheet.owner = Nothing
            owner.sheetsChanged(active, index)
        End Sub

        Public Sub Clear()
            While items.Count > 0
                RemoveAt(items.Count - 1)
            End While
        End Sub

        Public Function IndexOf(sheet As SheetView) As Integer
            Return items.IndexOf(sheet)
        End Function

        ''' <summary>The sheet with this name (case-insensitive), or Nothing.</summary>
        Public Function Find(sheetName As String) As SheetView
            Return items.FirstOrDefault(Function(s) String.Equals(s.SheetName, sheetName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>Spreadsheet control: a collection of sheets, the active sheet shown as a plain grid.</summary>
    Public Class FpSpread
        Inherits UserControl

        Private ReadOnly _sheets As SheetViewCollection
        Private _activeIndex As Integer = -1
        Private ReadOnly inputMaps As New Dictionary(Of InputMapMode, InputMap)
        Private ReadOnly _actionMap As New ActionMap()
        Private ReadOnly cursorMap As New Dictionary(Of CursorType, Cursor)
        Private _view As SpreadView

        Public Event ActiveSheetChanged As EventHandler
        Public Event TopChange As EventHandler(Of TopChangeEventArgs)
        Public Event RowHeightChanging As EventHandler(Of RowHeightChangingEventArgs)
        Public Event ColumnWidthChanged As EventHandler(Of ColumnWidthChangedEventArgs)
        Public Event UserZooming As EventHandler(Of ZoomEventArgs)
        Public Event EnterCell As EventHandler(Of EnterCellEventArgs)
        Public Event LeaveCell As EventHandler(Of LeaveCellEventArgs)
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)
        Public Event RowDragMoveCompleted As EventHandler(Of DragMoveCompletedEventArgs)
        Public Event ClipboardPasting As EventHandler(Of ClipboardPastingEventArgs)

        Public Sub New()
            _sheets = New SheetViewCollection(Me)
            DoubleBuffered = True
            BackColor = SystemColors.AppWorkspace
            _sheets.Add(New SheetView("Sheet1"))
        End Sub

        Public ReadOnly Property Sheets As SheetViewCollection
            Get
                Return _sheets
            End Get
        End Property

        ''' <summary>Keeps the active sheet active after sheets moved; when it was removed, the sheet now at its place becomes active.</summary>
        Friend Sub sheetsChanged(previousActive As SheetView, removedIndex As Integer)
            Dim i = If(previousActive Is Nothing, -1, _sheets.IndexOf(previousActive))
            If i >= 0 Then
                _activeIndex = i
            ElseIf _sheets.Count = 0 Then
                setActive(-1)
            Else
                Dim target = If(removedIndex >= 0, Math.Min(removedIndex, _sheets.Count - 1), 0)
                _activeIndex = -1
                setActive(target)
            End If
            Invalidate()
        End Sub

        Private Sub setActive(index As Integer)
            If index = _activeIndex Then Return
            _activeIndex = index
            RaiseEvent ActiveSheetChanged(Me, EventArgs.Empty)
            Invalidate()
        End Sub

        Public Property ActiveSheetIndex As Integer
            Get
                Return _activeIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= _sheets.Count Then Return
                setActive(value)
            End Set
        End Property

        Public Property ActiveSheet As SheetView
            Get
                If _activeIndex < 0 OrElse _activeIndex >= _sheets.Count Then Return Nothing
                Return _sheets(_activeIndex)
            End Get
            Set(value As SheetView)
                Dim i = _sheets.IndexOf(value)
                If i >= 0 Then setActive(i)
            End Set
        End Property

        Public ReadOnly Property TabStrip As New TabStrip()
        Public ReadOnly Property TitleInfo As New TitleInfo()

        ''' <summary>Zoom of the active sheet; a change raises UserZooming first.</summary>
        Public Property ZoomFactor As Single
            Get
                Return If(ActiveSheet Is Nothing, 1.0F, ActiveSheet.ZoomFactor)
            End Get
            Set(value As Single)
                If ActiveSheet Is Nothing Then Return
                value = Math.Max(MinZoomFactor, Math.Min(MaxZoomFactor, value))
                ActiveSheet.ZoomFactor = value
            End Set
        End Property
        Public Property MinZoomFactor As Single = 0.1F
        Public Property MaxZoomFactor As Single = 4.0F

        Public Property VerticalScrollBarPolicy As ScrollBarPolicy
        Public Property HorizontalScrollBarPolicy As ScrollBarPolicy
        Public Property ScrollBarTrackPolicy As ScrollBarTrackPolicy
        Public Property HorizontalScrollBarHeight As Integer = SystemInformation.HorizontalScrollBarHeight
        Public Property VerticalScrollBarWidth As Integer = SystemInformation.VerticalScrollBarWidth
        Public Property TabStripPolicy As TabStripPolicy
        Public Property TabStripPlacement As TabStripPlacement
        Public Property TabStripInsertTab As Boolean
        Public Property AllowSheetMove As Boolean
        Public Property AllowRowMove As Boolean
        Public Property AllowColumnMove As Boolean
        Public Property AutoClipboard As Boolean = True
        Public Property ClipboardOptions As ClipboardOptions
        Public Property ButtonDrawMode As ButtonDrawModes
        Public Property LegacyBehaviors As LegacyBehaviors
        Public Property EditModeReplace As Boolean
        Public Property EditMode As Boolean
        Public Property SpreadScaleMode As ScaleMode
        Public Property AutoFitRowOptions As PreferredSizeRowOptions
        Public Property AutoFitColumnOptions As PreferredSizeColumnOptions
        Public Property PaintActiveCellInSelection As Boolean
        Public Property VisualStyles As FarPoint.Win.VisualStyles
        Public Property FocusRenderer As IFocusIndicatorRenderer
        Public Property InterfaceRenderer As Object
        Public Property ScrollBarRenderer As IScrollBarRenderer
        Public Property CellNoteIndicatorRenderer As INoteIndicatorRenderer

        Public Function GetRootWorkbook() As SpreadView
            If _view Is Nothing Then _view = New SpreadView(Me)
            Return _view
        End Function

        Public Function GetInputMap(mode As InputMapMode) As InputMap
            Dim m As InputMap = Nothing
            If Not inputMaps.TryGetValue(mode, m) Then
                m = New InputMap()
                inputMaps(mode) = m
            End If
            Return m
        End Function

        Public Function GetActionMap() As ActionMap
            Return _actionMap
        End Function

        ''' <summary>Reads &lt;Key&gt; entries (KeyCode, Modifiers, Action attributes or elements) into the focused input map.</summary>
        Public Sub LoadXmlInputMapFile(stream As IO.Stream, mode As OperationMode)
            Try
                Dim doc = XDocument.Load(stream)
                Dim map = GetInputMap(InputMapMode.WhenFocused)
                For Each e In doc.Descendants().Where(Function(x) x.Attribute("Action") IsNot Nothing OrElse x.Element("Action") IsNot Nothing)
                    Dim keyText = If(e.Attribute("KeyCode")?.Value, e.Element("KeyCode")?.Value)
                    Dim modText = If(e.Attribute("Modifiers")?.Value, If(e.Element("Modifiers")?.Value, "None"))
                    Dim action = If(e.Attribute("Action")?.Value, e.Element("Action")?.Value)
                    Dim key, modifiers As Keys
                    If keyText IsNot Nothing AndAlso [Enum].TryParse(keyText.Replace("|", ","), True, key) AndAlso [Enum].TryParse(modText.Replace("|", ","), True, modifiers) Then
                        map.Put(New Keystroke(key, modifiers), action)
                    End If
                Next
            Catch ex As Xml.XmlException
            End Try
        End Sub

        Public Sub SetCursor(type As CursorType, cursor As Cursor)
            cursorMap(type) = cursor
        End Sub

        Public Function GetCursor(type As CursorType) As Cursor
            Dim c As Cursor = Nothing
            If cursorMap.TryGetValue(type, c) Then Return c
            Return If(type = CursorType.ColumnResize, Cursors.VSplit, Cursors.Default)
        End Function

#Region "viewport"
        Public Function GetRowViewportCount() As Integer
            Return 1
        End Function

        Public Function GetActiveRowViewportIndex() As Integer
            Return 0
        End Function

        Public Function GetActiveColumnViewportIndex() As Integer
            Return 0
        End Function

        Public Function GetViewportTopRow(rowViewportIndex As Integer) As Integer
            Return If(ActiveSheet Is Nothing, 0, ActiveSheet.topRow)
        End Function

        Public Function GetViewportBottomRow(rowViewportIndex As Integer) As Integer
            Dim s = ActiveSheet
            If s Is Nothing Then Return 0
            Dim l = layout(s)
            Dim y = l.dataTop, r = s.topRow
            While r < s.RowCount - 1 AndAlso y + rowHeight(s, r) < l.dataBottom
                y += rowHeight(s, r) : r += 1
            End While
            Return r
        End Function

        Public Sub SetViewportTopRow(rowViewportIndex As Integer, row As Integer)
            Dim s = ActiveSheet
            If s Is Nothing Then Return
            Dim old = s.topRow
            s.topRow = Math.Max(0, Math.Min(row, Math.Max(0, s.RowCount - 1)))
            If old <> s.topRow Then RaiseEvent TopChange(Me, New TopChangeEventArgs(rowViewportIndex, old, s.topRow))
            Invalidate()
        End Sub

        ''' <summary>Moves the active cell as the user does: LeaveCell, the move, EnterCell and SelectionChanged.</summary>
        Private Sub userMoveTo(s As SheetView, row As Integer, column As Integer)
            Dim oldRow = s.ActiveRowIndex, oldColumn = s.ActiveColumnIndex
            If oldRow <> row OrElse oldColumn <> column Then
                Dim e As New LeaveCellEventArgs(GetRootWorkbook(), oldRow, oldColumn, row, column)
                RaiseEvent LeaveCell(Me, e)
                If e.Cancel Then Return
            End If
            s.SetActiveCell(row, column)
            If oldRow <> row OrElse oldColumn <> column Then RaiseEvent EnterCell(Me, New EnterCellEventArgs(GetRootWorkbook(), row, column))
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(GetRootWorkbook(), s.GetSelection(0)))
        End Sub
#End Region

#Region "layout, painting and hit testing"
        Private Structure GridLayout
            Friend rowHeaderWidth, columnHeaderHeight, dataTop, dataBottom, footerTop As Integer
        End Structure

        Private Const tabStripHeight As Integer = 20

        Private Shared Function zoom(s As SheetView, v As Single) As Integer
            Return CInt(Math.Round(v * s.ZoomFactor))
        End Function

        Private Shared Function rowHeight(s As SheetView, r As Integer) As Integer
            If Not s.dataArea.rows.peek(r).visible OrElse s.isRowCollapsed(r) Then Return 0
            Return zoom(s, s.dataArea.rows.sizeOf(r))
        End Function

        Private Shared Function columnWidth(s As SheetView, c As Integer) As Integer
            If Not s.dataArea.columns.peek(c).visible Then Return 0
            Return zoom(s, s.dataArea.columns.sizeOf(c))
        End Function

        Private Function layout(s As SheetView) As GridLayout
            Dim l As GridLayout
            If s.RowHeader.Visible Then
                For c = 0 To s.RowHeader.ColumnCount - 1
                    l.rowHeaderWidth += zoom(s, s.rowHeaderArea.columns.sizeOf(c))
                Next
            End If
            If s.ColumnHeader.Visible Then
                For r = 0 To s.ColumnHeader.RowCount - 1
                    l.columnHeaderHeight += zoom(s, s.columnHeaderArea.rows.sizeOf(r))
                Next
            End If
            Dim footerHeight = 0
            If s.ColumnFooter.Visible Then
                For r = 0 To s.ColumnFooter.RowCount - 1
                    footerHeight += zoom(s, s.footerArea.rows.sizeOf(r))
                Next
            End If
            l.dataTop = l.columnHeaderHeight
            Dim bottom = ClientSize.Height - If(showTabs, tabStripHeight, 0)
            l.footerTop = bottom - footerHeight
            l.dataBottom = l.footerTop
            Return l
        End Function

        Private ReadOnly Property showTabs As Boolean
            Get
                Return TabStripPolicy = TabStripPolicy.Always OrElse (TabStripPolicy = TabStripPolicy.AsNeeded AndAlso _sheets.Count > 1)
            End Get
        End Property

        Private Sub paintCell(g As Graphics, area As SheetArea, r As Integer, c As Integer, rect As Rectangle, selected As Boolean)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim s = area.sheet
            Dim a = area.appearanceOf(r, c, s.ZoomFactor)
            If Not a.Font Is Nothing AndAlso s.ZoomFactor <> 1 Then a.Font = New Font(a.Font.FontFamily, Math.Max(1, a.Font.Size * s.ZoomFactor), a.Font.Style)
            Dim locked = area.lockedOf(r, c)
            Dim state = g.Save()
            g.SetClip(rect)
            Try
                area.rendererOf(r, c).PaintCell(g, rect, a, area.getValue(r, c), selected, locked, s.ZoomFactor)
            Catch ex As Exception
                CellPaint.paintText(g, rect, a, area.textOf(r, c), selected, s.ZoomFactor)
            End Try
            g.Restore(state)
            If area.kind = AreaKind.Data Then
                Using p As New Pen(If(s.HorizontalGridLine IsNot Nothing, s.HorizontalGridLine.Color, Color.LightGray))
                    If s.HorizontalGridLine Is Nothing OrElse s.HorizontalGridLine.Type <> GridLineType.None Then g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                End Using
                Using p As New Pen(If(s.VerticalGridLine IsNot Nothing, s.VerticalGridLine.Color, Color.LightGray))
                    If s.VerticalGridLine Is Nothing OrElse s.VerticalGridLine.Type <> GridLineType.None Then g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If
        End Sub

        Private painting As Boolean

        ''' <summary>Repaints later; requests made by renderers while painting are ignored.</summary>
        Friend Sub requestRepaint()
            If Not painting Then Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            painting = True
            Try
                paintGrid(e.Graphics)
            Finally
                painting = False
            End Try
        End Sub

        Private Sub paintGrid(g As Graphics)
            Dim s = ActiveSheet
            If s Is Nothing Then Return
            Dim l = layout(s)
            Using b As New SolidBrush(If(s.GrayAreaBackColor.IsEmpty, SystemColors.AppWorkspace, s.GrayAreaBackColor))
                g.FillRectangle(b, ClientRectangle)
            End Using
            ' column header and footer, column by column
            Dim x = l.rowHeaderWidth
            For c = 0 To s.ColumnCount - 1
                Dim w = columnWidth(s, c)
                If x > ClientSize.Width Then Exit For
                If w = 0 Then Continue For
                Dim y = 0
                If s.ColumnHeader.Visible Then
                    For hr = 0 To s.ColumnHeader.RowCount - 1
                        Dim h = zoom(s, s.columnHeaderArea.rows.sizeOf(hr))
                        paintCell(g, s.columnHeaderArea, hr, c, New Rectangle(x, y, w, h), False)
                        y += h
                    Next
                End If
                If s.ColumnFooter.Visible Then
                    y = l.footerTop
                    For fr = 0 To s.ColumnFooter.RowCount - 1
                        Dim h = zoom(s, s.footerArea.rows.sizeOf(fr))
                        paintCell(g, s.footerArea, fr, c, New Rectangle(x, y, w, h), False)
                        y += h
                    Next
                End If
                x += w
            Next
            ' rows: row header cells then data cells
            Dim top = l.dataTop
            For r = s.topRow To s.RowCount - 1
                If top >= l.dataBottom Then Exit For
                Dim h = rowHeight(s, r)
                If h = 0 Then Continue For
                h = Math.Min(h, l.dataBottom - top)
                x = 0
                If s.RowHeader.Visible Then
                    For hc = 0 To s.RowHeader.ColumnCount - 1
                        Dim w = zoom(s, s.rowHeaderArea.columns.sizeOf(hc))
                        paintCell(g, s.rowHeaderArea, r, hc, New Rectangle(x, top, w, h), False)
                        x += w
                    Next
                End If
                For c = 0 To s.ColumnCount - 1
                    If x > ClientSize.Width Then Exit For
                    Dim w = columnWidth(s, c)
                    If w = 0 Then Continue For
                    paintCell(g, s.dataArea, r, c, New Rectangle(x, top, w, h), s.isSelected(r, c) AndAlso Not (r = s.ActiveRowIndex AndAlso c = s.ActiveColumnIndex))
                    If r = s.ActiveRowIndex AndAlso c = s.ActiveColumnIndex AndAlso Focused Then
                        Using p As New Pen(Color.Black, 2)
                            g.DrawRectangle(p, x + 1, top + 1, w - 3, h - 3)
                        End Using
                    End If
                    x += w
                Next
                top += h
            Next
            If showTabs Then paintTabs(g)
        End Sub

        Private Sub paintTabs(g As Graphics)
            Dim y = ClientSize.Height - tabStripHeight
            Using b As New SolidBrush(If(TabStrip.BackColor.IsEmpty, SystemColors.Control, TabStrip.BackColor))
                g.FillRectangle(b, 0, y, ClientSize.Width, tabStripHeight)
            End Using
            Dim x = 2
            For i = 0 To _sheets.Count - 1
                Dim t = If(i = _activeIndex, TabStrip.ActiveSheetTab, TabStrip.DefaultSheetTab)
                Dim f = If(t.Font, Font)
                Dim w = TextRenderer.MeasureText(_sheets(i).SheetName, f).Width + 12
                Dim rect As New Rectangle(x, y, w, tabStripHeight - 2)
                Using b As New SolidBrush(If(t.BackColor.IsEmpty, If(i = _activeIndex, SystemColors.Window, SystemColors.Control), t.BackColor))
                    g.FillRectangle(b, rect)
                End Using
                g.DrawRectangle(SystemPens.ControlDark, rect)
                TextRenderer.DrawText(g, _sheets(i).SheetName, f, rect, If(t.ForeColor.IsEmpty, SystemColors.ControlText, t.ForeColor), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                x += w
            Next
        End Sub

        Private Function tabAt(px As Integer) As Integer
            Dim x = 2
            For i = 0 To _sheets.Count - 1
                Dim t = If(i = _activeIndex, TabStrip.ActiveSheetTab, TabStrip.DefaultSheetTab)
                Dim w = TextRenderer.MeasureText(_sheets(i).SheetName, If(t.Font, Font)).Width + 12
                If px >= x AndAlso px < x + w Then Return i
                x += w
            Next
            Return -1
        End Function

        Private Function columnAt(s As SheetView, l As GridLayout, px As Integer) As Integer
            Dim x = l.rowHeaderWidth
            For c = 0 To s.ColumnCount - 1
                Dim w = columnWidth(s, c)
                If px >= x AndAlso px < x + w Then Return c
                x += w
            Next
            Return -1
        End Function

        Private Function rowAt(s As SheetView, l As GridLayout, py As Integer) As Integer
            Dim y = l.dataTop
            For r = s.topRow To s.RowCount - 1
                If y >= l.dataBottom Then Exit For
                Dim h = rowHeight(s, r)
                If py >= y AndAlso py < y + h Then Return r
                y += h
            Next
            Return -1
        End Function

        Public Function HitTest(x As Integer, y As Integer) As HitTestInformation
            Dim hti As New HitTestInformation()
            Dim s = ActiveSheet
            If s Is Nothing Then Return hti
            Dim l = layout(s)
            If showTabs AndAlso y >= ClientSize.Height - tabStripHeight Then
                hti.Type = HitTestType.TabStrip
                hti.TabStripInfo.Sheet = tabAt(x)
            ElseIf y < l.columnHeaderHeight AndAlso x < l.rowHeaderWidth Then
                hti.Type = HitTestType.UpperLeft
            ElseIf y < l.columnHeaderHeight Then
                hti.Type = HitTestType.ColumnHeader
                hti.HeaderInfo.Column = columnAt(s, l, x)
                Dim top = 0
                For r = 0 To s.ColumnHeader.RowCount - 1
                    Dim h = zoom(s, s.columnHeaderArea.rows.sizeOf(r))
                    If y >= top AndAlso y < top + h Then hti.HeaderInfo.Row = r
                    top += h
                Next
            ElseIf y < l.dataBottom AndAlso x < l.rowHeaderWidth Then
                hti.Type = HitTestType.RowHeader
                hti.HeaderInfo.Row = rowAt(s, l, y)
                Dim left = 0
                For c = 0 To s.RowHeader.ColumnCount - 1
                    Dim w = zoom(s, s.rowHeaderArea.columns.sizeOf(c))
                    If x >= left AndAlso x < left + w Then hti.HeaderInfo.Column = c
                    left += w
                Next
            ElseIf y < l.dataBottom Then
                hti.Type = HitTestType.Viewport
                hti.ViewportInfo.Row = rowAt(s, l, y)
                hti.ViewportInfo.Column = columnAt(s, l, x)
            ElseIf s.ColumnFooter.Visible AndAlso y >= l.footerTop Then
                hti.Type = HitTestType.ColumnFooter
            End If
            Return hti
        End Function

        Public Function GetCellRectangle(rowViewportIndex As Integer, columnViewportIndex As Integer, row As Integer, column As Integer) As Rectangle
            Dim s = ActiveSheet
            If s Is Nothing Then Return Rectangle.Empty
            Dim l = layout(s)
            Dim x = l.rowHeaderWidth
            For c = 0 To column - 1
                x += columnWidth(s, c)
            Next
            Dim y = l.dataTop
            For r = s.topRow To row - 1
                y += rowHeight(s, r)
            Next
            Return New Rectangle(x, y, columnWidth(s, column), rowHeight(s, row))
        End Function

        Public Function GetRowHeaderCellRectangle(rowViewportIndex As Integer, row As Integer, column As Integer) As Rectangle
            Dim s = ActiveSheet
            If s Is Nothing Then Return Rectangle.Empty
            Dim cell = GetCellRectangle(rowViewportIndex, 0, row, 0)
            Dim x = 0
            For c = 0 To column - 1
                x += zoom(s, s.rowHeaderArea.columns.sizeOf(c))
            Next
            Return New Rectangle(x, cell.Y, zoom(s, s.rowHeaderArea.columns.sizeOf(column)), cell.Height)
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            Dim hti = HitTest(e.X, e.Y)
            Dim s = ActiveSheet
            If hti.Type = HitTestType.TabStrip AndAlso hti.TabStripInfo.Sheet >= 0 Then
                ActiveSheetIndex = hti.TabStripInfo.Sheet
            ElseIf hti.Type = HitTestType.Viewport AndAlso s IsNot Nothing AndAlso hti.ViewportInfo.Row >= 0 AndAlso hti.ViewportInfo.Column >= 0 Then
                userMoveTo(s, hti.ViewportInfo.Row, hti.ViewportInfo.Column)
            ElseIf hti.Type = HitTestType.RowHeader AndAlso s IsNot Nothing AndAlso hti.HeaderInfo.Row >= 0 Then
                userMoveTo(s, hti.HeaderInfo.Row, 0)
                s.ClearSelection()
                s.AddSelection(hti.HeaderInfo.Row, -1, 1, -1)
            ElseIf hti.Type = HitTestType.ColumnHeader AndAlso s IsNot Nothing AndAlso hti.HeaderInfo.Column >= 0 Then
                userMoveTo(s, 0, hti.HeaderInfo.Column)
                s.ClearSelection()
                s.AddSelection(-1, hti.HeaderInfo.Column, -1, 1)
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If ActiveSheet Is Nothing Then Return
            If (ModifierKeys And Keys.Control) = Keys.Control Then
                Dim newZoom = Math.Max(MinZoomFactor, Math.Min(MaxZoomFactor, ZoomFactor + If(e.Delta > 0, 0.1F, -0.1F)))
                RaiseEvent UserZooming(Me, New ZoomEventArgs(ZoomFactor, newZoom))
                ZoomFactor = newZoom
            Else
                SetViewportTopRow(0, ActiveSheet.topRow - Math.Sign(e.Delta) * 3)
            End If
        End Sub

        ''' <summary>Keys run the action bound in the focused input map; arrows move the active cell.</summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Dim actionName = GetInputMap(InputMapMode.WhenFocused).Get(New Keystroke(e.KeyCode, e.Modifiers))
            Dim action = _actionMap.Get(actionName)
            If action IsNot Nothing Then
                action.PerformAction(GetRootWorkbook())
                e.Handled = True
                Return
            End If
            Dim s = ActiveSheet
            If s Is Nothing Then Return
            Select Case e.KeyCode
                Case Keys.Up : userMoveTo(s, Math.Max(0, s.ActiveRowIndex - 1), s.ActiveColumnIndex)
                Case Keys.Down : userMoveTo(s, Math.Min(s.RowCount - 1, s.ActiveRowIndex + 1), s.ActiveColumnIndex)
                Case Keys.Left : userMoveTo(s, s.ActiveRowIndex, Math.Max(0, s.ActiveColumnIndex - 1))
                Case Keys.Right : userMoveTo(s, s.ActiveRowIndex, Math.Min(s.ColumnCount - 1, s.ActiveColumnIndex + 1))
                Case Else : Return
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right : Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub
#End Region
    End Class
End Namespace
