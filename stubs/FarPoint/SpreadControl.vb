' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: the FpSpread control, its sheet collection, the grid painter (headers, cells, footer, tabs, scroll bars) through the cell types and renderers, hit testing, mouse and keyboard.
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread
    ''' <summary>
    ''' Keeps the workbook's sheets in a list, and after every insert or removal it has the owning
    ''' FpSpread re-pick its active index, so that the same sheet stays active or, if that sheet was
    ''' removed, the sheet now at its place becomes active. Each paint, hit test and scroll works
    ''' out a fresh layout of the active sheet: tab strip, headers, visible rows and columns, footer
    ''' and scroll bars. Clicks and keys then go through that layout to change the active cell,
    ''' start or commit the cell editor, resize a column, switch the sheet tab, zoom or scroll.
    ''' </summary>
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
        Private ReadOnly editing As CellEditing
        Private WithEvents vScroll As New VScrollBar With {.Visible = False, .TabStop = False}
        Private WithEvents hScroll As New HScrollBar With {.Visible = False, .TabStop = False}

        Public Event ActiveSheetChanged As EventHandler
        Public Event TopChange As EventHandler(Of TopChangeEventArgs)
        Public Event RowHeightChanging As EventHandler(Of RowHeightChangingEventArgs)
        Public Event ColumnWidthChanged As EventHandler(Of ColumnWidthChangedEventArgs)
        Public Event UserZooming As EventHandler(Of ZoomEventArgs)
        Public Event EnterCell As EventHandler(Of EnterCellEventArgs)
        Public Event LeaveCell As EventHandler(Of LeaveCellEventArgs)
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)
        Public Event RowDragMoveCompleted As EventHandler(Of DragMoveCompletedEventArgs)
        ''' <summary>
        ''' The control declares RowHeightChanging, RowDragMoveCompleted and ClipboardPasting, but
        ''' nothing in this stub raises them. The real Spread control raises them when the user
        ''' resizes a row, drags a row, or pastes.
        ''' </summary>
        Public Event ClipboardPasting As EventHandler(Of ClipboardPastingEventArgs)

        Public Sub New()
            _sheets = New SheetViewCollection(Me)
            editing = New CellEditing(Me)
            DoubleBuffered = True
            BackColor = SystemColors.AppWorkspace
            Controls.Add(vScroll) : Controls.Add(hScroll)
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
            editing.commit()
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

        ''' <summary>True while a cell editor is open; False commits it, True opens it on the active cell.</summary>
        Public Property EditMode As Boolean
            Get
                Return editing.active
            End Get
            Set(value As Boolean)
                If Not value Then
                    editing.commit()
                ElseIf ActiveSheet IsNot Nothing Then
                    editing.start(ActiveSheet, ActiveSheet.ActiveRowIndex, ActiveSheet.ActiveColumnIndex, Nothing)
                End If
            End Set
        End Property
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
        ''' <summary>
        ''' This stub always reports a single row viewport with index 0 as the active one. The real
        ''' Spread control can be split into several viewports. Because of this, the viewport index
        ''' arguments of GetViewportTopRow, GetViewportBottomRow, SetViewportTopRow,
        ''' GetCellRectangle and GetRowHeaderCellRectangle have no effect here: each of them works
        ''' on the one view of the active sheet.
        ''' </summary>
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

        ''' <summary>The last row shown, wholly or in part.</summary>
        Public Function GetViewportBottomRow(rowViewportIndex As Integer) As Integer
            Dim s = ActiveSheet
            If s Is Nothing Then Return 0
            Dim l = layout(s)
            Dim y = l.dataTop, last = s.topRow
            For r = s.topRow To s.RowCount - 1
                If y >= l.rowsBottom Then Exit For
                last = r
                y += rowHeight(s, r)
            Next
            Return last
        End Function

        Public Sub SetViewportTopRow(rowViewportIndex As Integer, row As Integer)
            Dim s = ActiveSheet
            If s Is Nothing Then Return
            Dim old = s.topRow
            s.topRow = Math.Max(0, Math.Min(row, Math.Max(0, s.RowCount - 1)))
            If old <> s.topRow Then
                editing.commit()
                RaiseEvent TopChange(Me, New TopChangeEventArgs(rowViewportIndex, old, s.topRow))
            End If
            Invalidate()
        End Sub

        Private Sub setViewportLeftColumn(column As Integer)
            Dim s = ActiveSheet
            If s Is Nothing Then Return
            If column <> s.leftColumn Then editing.commit()
            s.leftColumn = Math.Max(0, Math.Min(column, Math.Max(0, s.ColumnCount - 1)))
            Invalidate()
        End Sub

        ''' <summary>Scrolls the least needed to show the cell.</summary>
        Private Sub showCell(s As SheetView, row As Integer, column As Integer)
            Dim l = layout(s)
            If row >= 0 AndAlso row < s.RowCount Then
                Dim top = Math.Min(s.topRow, row)
                While top < row AndAlso l.dataTop + spanOf(s, top, row, True) > l.rowsBottom
                    top += 1
                End While
                If top <> s.topRow Then SetViewportTopRow(0, top)
            End If
            If column >= 0 AndAlso column < s.ColumnCount Then
                Dim left = Math.Min(s.leftColumn, column)
                While left < column AndAlso l.rowHeaderWidth + spanOf(s, left, column, False) > l.gridRight
                    left += 1
                End While
                If left <> s.leftColumn Then setViewportLeftColumn(left)
            End If
        End Sub

        ''' <summary>Height of rows (or width of columns) first..last, as shown.</summary>
        Private Shared Function spanOf(s As SheetView, first As Integer, last As Integer, rows As Boolean) As Integer
            Dim total = 0
            For i = first To last
                total += If(rows, rowHeight(s, i), columnWidth(s, i))
            Next
            Return total
        End Function

        ''' <summary>Moves the active cell as the user does: LeaveCell, the move, EnterCell and SelectionChanged; the cell is scrolled into view.</summary>
        Friend Sub userMoveTo(s As SheetView, row As Integer, column As Integer)
            Dim oldRow = s.ActiveRowIndex, oldColumn = s.ActiveColumnIndex
            If oldRow <> row OrElse oldColumn <> column Then
                Dim e As New LeaveCellEventArgs(GetRootWorkbook(), oldRow, oldColumn, row, column)
                RaiseEvent LeaveCell(Me, e)
                If e.Cancel Then Return
            End If
            s.SetActiveCell(row, column)
            showCell(s, row, column)
            If oldRow <> row OrElse oldColumn <> column Then RaiseEvent EnterCell(Me, New EnterCellEventArgs(GetRootWorkbook(), row, column))
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(GetRootWorkbook(), s.GetSelection(0)))
        End Sub

        ''' <summary>Moves the active cell by rows and columns, over hidden columns, staying on the sheet.</summary>
        Friend Sub moveBy(s As SheetView, rows As Integer, columns As Integer)
            If s.RowCount = 0 OrElse s.ColumnCount = 0 Then Return
            Dim r = Math.Max(0, Math.Min(s.RowCount - 1, s.ActiveRowIndex + rows))
            Dim c = Math.Max(0, Math.Min(s.ColumnCount - 1, s.ActiveColumnIndex))
            If columns <> 0 Then
                Dim n = c + columns
                While n >= 0 AndAlso n < s.ColumnCount AndAlso columnWidth(s, n) = 0
                    n += Math.Sign(columns)
                End While
                If n >= 0 AndAlso n < s.ColumnCount Then c = n
            End If
            userMoveTo(s, r, c)
        End Sub

        Private Sub vScroll_Scroll(sender As Object, e As ScrollEventArgs) Handles vScroll.Scroll
            SetViewportTopRow(0, e.NewValue)
        End Sub

        Private Sub hScroll_Scroll(sender As Object, e As ScrollEventArgs) Handles hScroll.Scroll
            setViewportLeftColumn(e.NewValue)
        End Sub
#End Region

#Region "layout, painting and hit testing"
        ''' <summary>Where the parts of the active sheet lie: the grid between tab strip and scroll bars, headers, rows and footer.</summary>
        Private Structure GridLayout
            Friend gridTop, gridBottom, gridRight As Integer
            Friend rowHeaderWidth, columnHeaderHeight, dataTop, rowsBottom, dataBottom, footerTop, footerHeight As Integer
            Friend showVertical, showHorizontal As Boolean
            Friend tabRect As Rectangle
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

        Private Shared Function shows(policy As ScrollBarPolicy, needed As Boolean) As Boolean
            Return policy = ScrollBarPolicy.Always OrElse (policy = ScrollBarPolicy.AsNeeded AndAlso needed)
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
            If s.ColumnFooter.Visible Then
                For r = 0 To s.ColumnFooter.RowCount - 1
                    l.footerHeight += zoom(s, s.footerArea.rows.sizeOf(r))
                Next
            End If
            Dim tabs = showTabs, tabsOnTop = TabStripPlacement = TabStripPlacement.Top
            l.gridTop = If(tabs AndAlso tabsOnTop, tabStripHeight, 0)
            ' Always shows a scroll bar, Never hides it, AsNeeded shows it when the rows or columns do not fit
            l.showHorizontal = shows(HorizontalScrollBarPolicy, l.rowHeaderWidth + spanOf(s, 0, s.ColumnCount - 1, False) > ClientSize.Width)
            Dim bottomBar = Math.Max(If(l.showHorizontal, HorizontalScrollBarHeight, 0), If(tabs AndAlso Not tabsOnTop, tabStripHeight, 0))
            l.showVertical = shows(VerticalScrollBarPolicy, l.gridTop + l.columnHeaderHeight + spanOf(s, 0, s.RowCount - 1, True) + l.footerHeight > ClientSize.Height - bottomBar)
            l.gridBottom = ClientSize.Height - bottomBar
            l.gridRight = ClientSize.Width - If(l.showVertical, VerticalScrollBarWidth, 0)
            l.dataTop = l.gridTop + l.columnHeaderHeight
            l.rowsBottom = l.gridBottom - l.footerHeight
            ' the footer follows the last row, or sits at the bottom when the rows fill the view
            Dim y = l.dataTop
            For r = s.topRow To s.RowCount - 1
                If y >= l.rowsBottom Then Exit For
                y += rowHeight(s, r)
            Next
            l.dataBottom = Math.Min(y, l.rowsBottom)
            l.footerTop = l.dataBottom
            If tabs AndAlso tabsOnTop Then
                l.tabRect = New Rectangle(0, 0, ClientSize.Width, tabStripHeight)
            ElseIf tabs Then
                Dim w = If(l.showHorizontal, Math.Min(tabWidths().Sum() + 4, ClientSize.Width \ 2), l.gridRight)
                l.tabRect = New Rectangle(0, l.gridBottom, w, bottomBar)
            End If
            Return l
        End Function

        Private ReadOnly Property showTabs As Boolean
            Get
                Return TabStripPolicy = TabStripPolicy.Always OrElse (TabStripPolicy = TabStripPolicy.AsNeeded AndAlso _sheets.Count > 1)
            End Get
        End Property

        ''' <summary>Places the scroll bars beside the grid and sets their range from the sheet.</summary>
        Private Sub arrangeScrollBars(s As SheetView, l As GridLayout)
            If vScroll.Visible <> l.showVertical Then vScroll.Visible = l.showVertical
            If hScroll.Visible <> l.showHorizontal Then hScroll.Visible = l.showHorizontal
            If l.showVertical Then
                Dim b As New Rectangle(l.gridRight, l.gridTop, VerticalScrollBarWidth, Math.Max(0, l.gridBottom - l.gridTop))
                If vScroll.Bounds <> b Then vScroll.Bounds = b
                setRange(vScroll, s.RowCount, Math.Max(1, GetViewportBottomRow(0) - s.topRow), s.topRow)
            End If
            If l.showHorizontal Then
                Dim left = If(showTabs AndAlso TabStripPlacement <> TabStripPlacement.Top, l.tabRect.Right, 0)
                Dim b As New Rectangle(left, l.gridBottom, Math.Max(0, l.gridRight - left), HorizontalScrollBarHeight)
                If hScroll.Bounds <> b Then hScroll.Bounds = b
                Dim shown = 0, x = l.rowHeaderWidth
                For c = s.leftColumn To s.ColumnCount - 1
                    x += columnWidth(s, c)
                    If x > l.gridRight Then Exit For
                    shown += 1
                Next
                setRange(hScroll, s.ColumnCount, Math.Max(1, shown), s.leftColumn)
            End If
        End Sub

        Private Shared Sub setRange(bar As ScrollBar, count As Integer, shown As Integer, first As Integer)
            Dim maximum = Math.Max(0, count - 1)
            If bar.Value > maximum Then bar.Value = 0
            If bar.Maximum <> maximum Then bar.Maximum = maximum
            If bar.LargeChange <> shown Then bar.LargeChange = shown
            Dim v = Math.Max(0, Math.Min(first, maximum))
            If bar.Value <> v Then bar.Value = v
        End Sub

        ''' <summary>Paints one cell through its renderer (the cell type or the renderer set on it), on the cell's background; plain text if the renderer fails.</summary>
        Private Sub paintCell(g As Graphics, area As SheetArea, r As Integer, c As Integer, rect As Rectangle, selected As Boolean)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim s = area.sheet
            Dim a = area.appearanceOf(r, c, s.ZoomFactor)
            Dim locked = If(area.kind = AreaKind.Data, area.lockedForEdit(r, c), area.lockedOf(r, c))
            Using b As New SolidBrush(If(selected, a.SelectionBackColor, If(locked AndAlso Not a.LockBackColor.IsEmpty, a.LockBackColor, a.BackColor)))
                g.FillRectangle(b, rect)
            End Using
            Dim state = g.Save()
            g.IntersectClip(rect)
            Try
                area.rendererOf(r, c).PaintCell(g, rect, a, area.getValue(r, c), selected, locked, s.ZoomFactor)
            Catch ex As Exception
                CellPaint.paintText(g, rect, area.appearanceOf(r, c, s.ZoomFactor), area.textOf(r, c), selected, s.ZoomFactor, locked)
            End Try
            g.Restore(state)
            If area.kind = AreaKind.Data Then paintGridLines(g, s.HorizontalGridLine, s.VerticalGridLine, rect)
        End Sub

        ''' <summary>The bottom and right grid lines of a cell, as the sheet's grid line settings say (none for type None).</summary>
        Private Shared Sub paintGridLines(g As Graphics, horizontal As GridLine, vertical As GridLine, rect As Rectangle)
            If horizontal Is Nothing OrElse horizontal.Type <> GridLineType.None Then
                Using p As New Pen(If(horizontal Is Nothing OrElse horizontal.Color.IsEmpty, Color.LightGray, horizontal.Color))
                    g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If
            If vertical Is Nothing OrElse vertical.Type <> GridLineType.None Then
                Using p As New Pen(If(vertical Is Nothing OrElse vertical.Color.IsEmpty, Color.LightGray, vertical.Color))
                    g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If
        End Sub

        ''' <summary>A plain header cell (corner, the row-header part of the footer).</summary>
        Private Shared Sub paintPlainHeader(g As Graphics, s As SheetView, rect As Rectangle)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Using b As New SolidBrush(If(s.ColumnHeader.DefaultStyle.BackColor.IsEmpty, SystemColors.Control, s.ColumnHeader.DefaultStyle.BackColor))
                g.FillRectangle(b, rect)
            End Using
            g.DrawLine(SystemPens.ControlDark, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
            g.DrawLine(SystemPens.ControlDark, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
        End Sub

        ''' <summary>A text cell with a sub-editor shows its drop-down button where ButtonDrawMode says.</summary>
        Friend Function showsButton(s As SheetView, r As Integer, c As Integer) As Boolean
            Dim t = TryCast(s.dataArea.cellTypeOf(r, c), TextCellType)
            If t Is Nothing OrElse Not t.DropDownButton OrElse t.SubEditor Is Nothing Then Return False
            If ButtonDrawMode = ButtonDrawModes.Always Then Return True
            Return ((ButtonDrawMode And ButtonDrawModes.CurrentRow) <> 0 AndAlso r = s.ActiveRowIndex) OrElse
                   ((ButtonDrawMode And ButtonDrawModes.CurrentColumn) <> 0 AndAlso c = s.ActiveColumnIndex) OrElse
                   (r = s.ActiveRowIndex AndAlso c = s.ActiveColumnIndex)
        End Function

        Private Shared Function buttonRect(cell As Rectangle) As Rectangle
            Dim w = Math.Min(cell.Width, SystemInformation.VerticalScrollBarWidth)
            Return New Rectangle(cell.Right - w, cell.Top, w, cell.Height)
        End Function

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
            If s.topRow >= s.RowCount Then s.topRow = Math.Max(0, s.RowCount - 1)
            If s.leftColumn >= s.ColumnCount Then s.leftColumn = Math.Max(0, s.ColumnCount - 1)
            Dim l = layout(s)
            arrangeScrollBars(s, l)
            Using b As New SolidBrush(If(s.GrayAreaBackColor.IsEmpty, SystemColors.AppWorkspace, s.GrayAreaBackColor))
                g.FillRectangle(b, ClientRectangle)
            End Using
            Dim outer = g.Save()
            ' rows: row header cells, then the data cells
            g.SetClip(New Rectangle(0, l.dataTop, l.gridRight, Math.Max(0, l.dataBottom - l.dataTop)))
            Dim top = l.dataTop
            For r = s.topRow To s.RowCount - 1
                If top >= l.dataBottom Then Exit For
                Dim h = rowHeight(s, r)
                If h = 0 Then Continue For
                Dim x = 0
                If s.RowHeader.Visible Then
                    For hc = 0 To s.RowHeader.ColumnCount - 1
                        Dim w = zoom(s, s.rowHeaderArea.columns.sizeOf(hc))
                        paintCell(g, s.rowHeaderArea, r, hc, New Rectangle(x, top, w, h), False)
                        x += w
                    Next
                End If
                For c = s.leftColumn To s.ColumnCount - 1
                    If x >= l.gridRight Then Exit For
                    Dim w = columnWidth(s, c)
                    If w = 0 Then Continue For
                    Dim cell As New Rectangle(x, top, w, h)
                    paintCell(g, s.dataArea, r, c, cell, s.isSelected(r, c) AndAlso Not (r = s.ActiveRowIndex AndAlso c = s.ActiveColumnIndex))
                    If showsButton(s, r, c) Then ControlPaint.DrawComboButton(g, buttonRect(cell), ButtonState.Normal)
                    x += w
                Next
                top += h
            Next
            ' the active cell's frame
            If s.ActiveRowIndex >= s.topRow AndAlso s.ActiveRowIndex < s.RowCount AndAlso s.ActiveColumnIndex >= s.leftColumn AndAlso s.ActiveColumnIndex < s.ColumnCount Then
                Dim a = GetCellRectangle(0, 0, s.ActiveRowIndex, s.ActiveColumnIndex)
                If a.Width > 0 AndAlso a.Height > 0 Then
                    If FocusRenderer IsNot Nothing Then
                        FocusRenderer.Paint(g, a.X, a.Y, a.Width, a.Height, True, True, True, True)
                    Else
                        Using p As New Pen(SystemColors.WindowText, 2)
                            g.DrawRectangle(p, a.X + 1, a.Y + 1, a.Width - 3, a.Height - 3)
                        End Using
                    End If
                End If
            End If
            ' column header and footer, column by column
            g.SetClip(New Rectangle(l.rowHeaderWidth, l.gridTop, Math.Max(0, l.gridRight - l.rowHeaderWidth), Math.Max(0, l.gridBottom - l.gridTop)))
            Dim hx = l.rowHeaderWidth
            For c = s.leftColumn To s.ColumnCount - 1
                If hx >= l.gridRight Then Exit For
                Dim w = columnWidth(s, c)
                If w = 0 Then Continue For
                Dim y = l.gridTop
                If s.ColumnHeader.Visible Then
                    For hr = 0 To s.ColumnHeader.RowCount - 1
                        Dim h = zoom(s, s.columnHeaderArea.rows.sizeOf(hr))
                        paintCell(g, s.columnHeaderArea, hr, c, New Rectangle(hx, y, w, h), False)
                        y += h
                    Next
                End If
                If s.ColumnFooter.Visible Then
                    y = l.footerTop
                    For fr = 0 To s.ColumnFooter.RowCount - 1
                        Dim h = zoom(s, s.footerArea.rows.sizeOf(fr))
                        Dim cell As New Rectangle(hx, y, w, h)
                        paintCell(g, s.footerArea, fr, c, cell, False)
                        If s.ColumnFooter.HorizontalGridLine IsNot Nothing OrElse s.ColumnFooter.VerticalGridLine IsNot Nothing Then paintGridLines(g, s.ColumnFooter.HorizontalGridLine, s.ColumnFooter.VerticalGridLine, cell)
                        y += h
                    Next
                End If
                hx += w
            Next
            g.Restore(outer)
            ' the corner and the row-header part of the footer
            If l.rowHeaderWidth > 0 Then
                paintPlainHeader(g, s, New Rectangle(0, l.gridTop, l.rowHeaderWidth, l.columnHeaderHeight))
                paintPlainHeader(g, s, New Rectangle(0, l.footerTop, l.rowHeaderWidth, Math.Min(l.footerHeight, l.gridBottom - l.footerTop)))
            End If
            If showTabs Then paintTabs(g, l)
            If l.showVertical AndAlso l.showHorizontal Then g.FillRectangle(SystemBrushes.Control, l.gridRight, l.gridBottom, VerticalScrollBarWidth, HorizontalScrollBarHeight)
        End Sub

        Private Function tabWidths() As List(Of Integer)
            Dim widths As New List(Of Integer)
            For i = 0 To _sheets.Count - 1
                Dim t = If(i = _activeIndex, TabStrip.ActiveSheetTab, TabStrip.DefaultSheetTab)
                widths.Add(TextRenderer.MeasureText(_sheets(i).SheetName, If(t.Font, Font)).Width + 12)
            Next
            Return widths
        End Function

        Private Sub paintTabs(g As Graphics, l As GridLayout)
            Using b As New SolidBrush(If(TabStrip.BackColor.IsEmpty, SystemColors.Control, TabStrip.BackColor))
                g.FillRectangle(b, l.tabRect)
            End Using
            Dim widths = tabWidths()
            Dim x = l.tabRect.X + 2
            For i = 0 To _sheets.Count - 1
                Dim active = i = _activeIndex
                Dim t = If(active, TabStrip.ActiveSheetTab, TabStrip.DefaultSheetTab)
                Dim rect As New Rectangle(x, l.tabRect.Y + If(active, 1, 3), widths(i), l.tabRect.Height - If(active, 2, 4))
                Using b As New SolidBrush(If(t.BackColor.IsEmpty, If(active, SystemColors.Window, SystemColors.Control), t.BackColor))
                    g.FillRectangle(b, rect)
                End Using
                g.DrawRectangle(SystemPens.ControlDark, rect)
                TextRenderer.DrawText(g, _sheets(i).SheetName, If(t.Font, Font), rect, If(t.ForeColor.IsEmpty, SystemColors.ControlText, t.ForeColor), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
                x += widths(i)
            Next
        End Sub

        Private Function tabAt(l As GridLayout, px As Integer) As Integer
            Dim x = l.tabRect.X + 2
            Dim widths = tabWidths()
            For i = 0 To widths.Count - 1
                If px >= x AndAlso px < x + widths(i) Then Return i
                x += widths(i)
            Next
            Return -1
        End Function

        Private Function columnAt(s As SheetView, l As GridLayout, px As Integer) As Integer
            Dim x = l.rowHeaderWidth
            For c = s.leftColumn To s.ColumnCount - 1
                If x >= l.gridRight Then Exit For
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

        ''' <summary>The right edge of a resizable column header cell near px (within 3 pixels), or -1.</summary>
        Private Function columnEdgeAt(s As SheetView, l As GridLayout, px As Integer, py As Integer) As Integer
            If py < l.gridTop OrElse py >= l.dataTop Then Return -1
            Dim x = l.rowHeaderWidth
            For c = s.leftColumn To s.ColumnCount - 1
                Dim w = columnWidth(s, c)
                x += w
                If x > l.gridRight + 3 Then Exit For
                If w > 0 AndAlso Math.Abs(px - x) <= 3 Then Return If(s.dataArea.columns.peek(c).resizable, c, -1)
            Next
            Return -1
        End Function

        ''' <summary>What lies at a point: tab strip, corner, column or row header, a cell, the footer; None where no cell is.</summary>
        Public Function HitTest(x As Integer, y As Integer) As HitTestInformation
            Dim hti As New HitTestInformation()
            Dim s = ActiveSheet
            If s Is Nothing Then Return hti
            Dim l = layout(s)
            If showTabs AndAlso l.tabRect.Contains(x, y) Then
                hti.Type = HitTestType.TabStrip
                hti.TabStripInfo.Sheet = tabAt(l, x)
            ElseIf x >= l.gridRight OrElse y < l.gridTop OrElse y >= l.gridBottom Then
                Return hti
            ElseIf y < l.dataTop AndAlso x < l.rowHeaderWidth Then
                hti.Type = HitTestType.UpperLeft
            ElseIf y < l.dataTop Then
                Dim c = columnAt(s, l, x)
                If c < 0 Then Return hti
                hti.Type = HitTestType.ColumnHeader
                hti.HeaderInfo.Column = c
                Dim top = l.gridTop
                For r = 0 To s.ColumnHeader.RowCount - 1
                    Dim h = zoom(s, s.columnHeaderArea.rows.sizeOf(r))
                    If y >= top AndAlso y < top + h Then hti.HeaderInfo.Row = r
                    top += h
                Next
            ElseIf y < l.dataBottom Then
                Dim r = rowAt(s, l, y)
                If r < 0 Then Return hti
                If x < l.rowHeaderWidth Then
                    hti.Type = HitTestType.RowHeader
                    hti.HeaderInfo.Row = r
                    Dim left = 0
                    For c = 0 To s.RowHeader.ColumnCount - 1
                        Dim w = zoom(s, s.rowHeaderArea.columns.sizeOf(c))
                        If x >= left AndAlso x < left + w Then hti.HeaderInfo.Column = c
                        left += w
                    Next
                Else
                    Dim c = columnAt(s, l, x)
                    If c < 0 Then Return hti
                    hti.Type = HitTestType.Viewport
                    hti.ViewportInfo.Row = r
                    hti.ViewportInfo.Column = c
                End If
            ElseIf s.ColumnFooter.Visible AndAlso y < l.footerTop + l.footerHeight Then
                hti.Type = HitTestType.ColumnFooter
                hti.HeaderInfo.Column = columnAt(s, l, x)
            End If
            Return hti
        End Function

        ''' <summary>A data cell's rectangle in the control, as scrolled and zoomed.</summary>
        Public Function GetCellRectangle(rowViewportIndex As Integer, columnViewportIndex As Integer, row As Integer, column As Integer) As Rectangle
            Dim s = ActiveSheet
            If s Is Nothing Then Return Rectangle.Empty
            Dim l = layout(s)
            Dim x = l.rowHeaderWidth + If(column >= s.leftColumn, spanOf(s, s.leftColumn, column - 1, False), -spanOf(s, column, s.leftColumn - 1, False))
            Dim y = l.dataTop + If(row >= s.topRow, spanOf(s, s.topRow, row - 1, True), -spanOf(s, row, s.topRow - 1, True))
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
#End Region

#Region "mouse and keyboard"
        Private resizeColumn As Integer = -1
        Private resizeStartX, resizeStartWidth As Integer

        ''' <summary>A left click picks a sheet tab, starts a column resize on a header edge, or moves the active cell (a cell's drop-down button opens its sub-editor, a check box toggles); then MouseDown is raised.</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            editing.commit()
            Focus()
            Dim s = ActiveSheet
            If s IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
                Dim l = layout(s)
                Dim edge = columnEdgeAt(s, l, e.X, e.Y)
                If edge >= 0 Then
                    resizeColumn = edge : resizeStartX = e.X : resizeStartWidth = columnWidth(s, edge)
                Else
                    Dim hti = HitTest(e.X, e.Y)
                    Select Case hti.Type
                        Case HitTestType.TabStrip
                            If hti.TabStripInfo.Sheet >= 0 Then ActiveSheetIndex = hti.TabStripInfo.Sheet
                        Case HitTestType.Viewport
                            Dim r = hti.ViewportInfo.Row, c = hti.ViewportInfo.Column
                            Dim onButton = showsButton(s, r, c) AndAlso buttonRect(GetCellRectangle(0, 0, r, c)).Contains(e.Location)
                            userMoveTo(s, r, c)
                            If onButton Then
                                editing.showSubEditor(s, r, c)
                            ElseIf TypeOf s.dataArea.cellTypeOf(r, c) Is CheckBoxCellType Then
                                editing.start(s, r, c, Nothing)
                            End If
                        Case HitTestType.RowHeader
                            userMoveTo(s, hti.HeaderInfo.Row, Math.Max(0, s.ActiveColumnIndex))
                            s.ClearSelection()
                            s.AddSelection(hti.HeaderInfo.Row, -1, 1, -1)
                        Case HitTestType.ColumnHeader
                            userMoveTo(s, Math.Max(0, s.ActiveRowIndex), hti.HeaderInfo.Column)
                            s.ClearSelection()
                            s.AddSelection(-1, hti.HeaderInfo.Column, -1, 1)
                    End Select
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>Drags a column width, or shows the resize cursor over a column header edge.</summary>
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim s = ActiveSheet
            If s IsNot Nothing Then
                If resizeColumn >= 0 Then
                    s.Columns(resizeColumn).Width = Math.Max(0, resizeStartWidth + e.X - resizeStartX) / s.ZoomFactor
                Else
                    Cursor = If(columnEdgeAt(s, layout(s), e.X, e.Y) >= 0, GetCursor(CursorType.ColumnResize), Cursors.Default)
                End If
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If resizeColumn >= 0 Then
                Dim c = resizeColumn
                resizeColumn = -1
                RaiseEvent ColumnWidthChanged(Me, New ColumnWidthChangedEventArgs({New ColumnWidthChangeExtents(c, c)}, False))
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim hti = HitTest(e.X, e.Y)
            If e.Button = MouseButtons.Left AndAlso hti.Type = HitTestType.Viewport AndAlso Not TypeOf ActiveSheet.dataArea.cellTypeOf(hti.ViewportInfo.Row, hti.ViewportInfo.Column) Is CheckBoxCellType Then
                editing.start(ActiveSheet, hti.ViewportInfo.Row, hti.ViewportInfo.Column, Nothing)
            End If
        End Sub

        ''' <summary>Ctrl+wheel zooms (UserZooming first); the wheel alone scrolls three rows.</summary>
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If ActiveSheet Is Nothing Then Return
            editing.commit()
            If (ModifierKeys And Keys.Control) = Keys.Control Then
                Dim newZoom = Math.Max(MinZoomFactor, Math.Min(MaxZoomFactor, ZoomFactor + If(e.Delta > 0, 0.1F, -0.1F)))
                RaiseEvent UserZooming(Me, New ZoomEventArgs(ZoomFactor, newZoom))
                ZoomFactor = newZoom
            Else
                SetViewportTopRow(0, ActiveSheet.topRow - Math.Sign(e.Delta) * 3)
            End If
        End Sub

        ''' <summary>Keys run the action bound in the focused input map; else arrows, Tab and Enter move the active cell, F2 edits, F4 opens a sub-editor.</summary>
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
                Case Keys.Up : moveBy(s, -1, 0)
                Case Keys.Down : moveBy(s, 1, 0)
                Case Keys.Left : moveBy(s, 0, -1)
                Case Keys.Right : moveBy(s, 0, 1)
                Case Keys.PageUp : moveBy(s, -Math.Max(1, GetViewportBottomRow(0) - s.topRow), 0)
                Case Keys.PageDown : moveBy(s, Math.Max(1, GetViewportBottomRow(0) - s.topRow), 0)
                Case Keys.Enter : moveBy(s, If(e.Shift, -1, 1), 0)
                Case Keys.Tab : moveBy(s, 0, If(e.Shift, -1, 1))
                Case Keys.F2 : editing.start(s, s.ActiveRowIndex, s.ActiveColumnIndex, Nothing)
                Case Keys.F4 : editing.showSubEditor(s, s.ActiveRowIndex, s.ActiveColumnIndex)
                Case Else : Return
            End Select
            e.Handled = True
        End Sub

        ''' <summary>A typed character opens the editor on the active cell, replacing its text.</summary>
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            Dim s = ActiveSheet
            If e.Handled OrElse s Is Nothing OrElse Char.IsControl(e.KeyChar) OrElse (ModifierKeys And (Keys.Control Or Keys.Alt)) <> 0 Then Return
            editing.start(s, s.ActiveRowIndex, s.ActiveColumnIndex, e.KeyChar.ToString())
            e.Handled = True
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab, Keys.Enter, Keys.PageUp, Keys.PageDown : Return True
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
