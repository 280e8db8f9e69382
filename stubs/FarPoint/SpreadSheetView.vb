' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: SheetView with its cells, rows, columns, headers, footer, selections, range groups, data binding and formula evaluation.
Imports System.ComponentModel
Imports FarPoint.CalcEngine
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread
    Friend Enum AreaKind
        Data
        RowHeader
        ColumnHeader
        ColumnFooter
    End Enum

    ''' <summary>Settings of one row or column (Nothing = inherit).</summary>
    Friend Class AxisInfo
        Friend size As Single?
        Friend visible As Boolean = True
        Friend resizable As Boolean = True
        Friend locked As Boolean?
        Friend tag As Object
        Friend dataField As String = ""
        Friend cellType As ICellType
        Friend renderer As IRenderer
        Friend hAlign As CellHorizontalAlignment?
        Friend vAlign As CellVerticalAlignment?
        Friend font As Font
        Friend lockFont As Font
        Friend cellPadding As CellPadding
        Friend foreColor, backColor, lockForeColor, lockBackColor As Color
    End Class

    ''' <summary>Settings of one cell (Nothing = inherit).</summary>
    Friend Class CellInfo
        Friend locked As Boolean?
        Friend tag As Object
        Friend note As String
        Friend noteStyle As NoteStyle = NoteStyle.PopupNote
        Friend cellType As ICellType
        Friend renderer As IRenderer
        Friend font As Font
        Friend hAlign As CellHorizontalAlignment?
        Friend vAlign As CellVerticalAlignment?
        Friend cellPadding As CellPadding
        Friend lockBackColor, backColor, foreColor As Color
    End Class

    ''' <summary>Row or column settings, index-aligned with the sheet, shifted on insert/remove/move.</summary>
    Friend Class AxisList
        Private ReadOnly items As New List(Of AxisInfo)
        Friend ReadOnly defaultInfo As New AxisInfo()
        Friend defaultSize As Single

        Friend Sub New(defaultSize As Single)
            Me.defaultSize = defaultSize
        End Sub

        Friend Function peek(index As Integer) As AxisInfo
            If index < 0 Then Return defaultInfo
            If index < items.Count Then Return If(items(index), defaultInfo)
            Return defaultInfo
        End Function

        Friend Function [get](index As Integer) As AxisInfo
            If index < 0 Then Return defaultInfo
            While items.Count <= index
                items.Add(Nothing)
            End While
            If items(index) Is Nothing Then items(index) = New AxisInfo()
            Return items(index)
        End Function

        Friend Function sizeOf(index As Integer) As Single
            Dim i = peek(index)
            If i.size.HasValue Then Return i.size.Value
            If defaultInfo.size.HasValue Then Return defaultInfo.size.Value
            Return defaultSize
        End Function

        Friend Sub insert(at As Integer, count As Integer)
            If at >= items.Count Then Return
            items.InsertRange(at, Enumerable.Repeat(Of AxisInfo)(Nothing, count))
        End Sub

        Friend Sub remove(at As Integer, count As Integer)
            If at >= items.Count Then Return
            items.RemoveRange(at, Math.Min(count, items.Count - at))
        End Sub

        Friend Sub move(from As Integer, [to] As Integer, count As Integer)
            [get](Math.Max(from + count, [to] + count))
            Dim moved = items.GetRange(from, count)
            items.RemoveRange(from, count)
            items.InsertRange([to], moved)
        End Sub

        Friend Sub truncate(count As Integer)
            If count < items.Count Then items.RemoveRange(count, items.Count - count)
        End Sub
    End Class

    ''' <summary>One part of a sheet (data area, row header, column header, column footer) with its storage.</summary>
    Friend Class SheetArea
        Friend ReadOnly kind As AreaKind
        Friend ReadOnly sheet As SheetView
        Friend ReadOnly ownModel As New DefaultSheetDataModel()
        Friend ReadOnly cells As New Dictionary(Of Long, CellInfo)
        Friend rows As AxisList
        Friend columns As AxisList
        Friend defaultStyle As New StyleInfo()

        Friend Sub New(kind As AreaKind, sheet As SheetView)
            Me.kind = kind : Me.sheet = sheet
        End Sub

        Friend ReadOnly Property model As DefaultSheetDataModel
            Get
                Return If(kind = AreaKind.Data, sheet.Models.Data, ownModel)
            End Get
        End Property

        Friend ReadOnly Property rowCount As Integer
            Get
                Select Case kind
                    Case AreaKind.Data, AreaKind.RowHeader : Return sheet.RowCount
                    Case Else : Return ownModel.RowCount
                End Select
            End Get
        End Property

        Friend ReadOnly Property columnCount As Integer
            Get
                Select Case kind
                    Case AreaKind.Data, AreaKind.ColumnHeader, AreaKind.ColumnFooter : Return sheet.ColumnCount
                    Case Else : Return ownModel.ColumnCount
                End Select
            End Get
        End Property

        Private Shared ReadOnly noInfo As New AxisInfo()

        ''' <summary>Row settings that apply to this area's cells (the row header does not take the data rows' cell types or styles).</summary>
        Private Function rowInfo(row As Integer) As AxisInfo
            Return If(kind = AreaKind.RowHeader, noInfo, rows.peek(row))
        End Function

        ''' <summary>Column settings that apply to this area's cells (header and footer do not take the data columns' cell types or styles).</summary>
        Private Function columnInfo(column As Integer) As AxisInfo
            Return If(kind = AreaKind.ColumnHeader OrElse kind = AreaKind.ColumnFooter, noInfo, columns.peek(column))
        End Function

        Private ReadOnly Property defaultRowInfo As AxisInfo
            Get
                Return If(kind = AreaKind.RowHeader, noInfo, rows.defaultInfo)
            End Get
        End Property

        Private ReadOnly Property defaultColumnInfo As AxisInfo
            Get
                Return If(kind = AreaKind.ColumnHeader OrElse kind = AreaKind.ColumnFooter, noInfo, columns.defaultInfo)
            End Get
        End Property

        Friend Function peekCell(row As Integer, column As Integer) As CellInfo
            Dim ci As CellInfo = Nothing
            cells.TryGetValue(CellKey.make(row, column), ci)
            Return ci
        End Function

        Friend Function cell(row As Integer, column As Integer) As CellInfo
            Dim k = CellKey.make(row, column)
            Dim ci As CellInfo = Nothing
            If Not cells.TryGetValue(k, ci) Then
                ci = New CellInfo()
                cells(k) = ci
            End If
            Return ci
        End Function

        Friend Function getValue(row As Integer, column As Integer) As Object
            If kind = AreaKind.Data Then Return sheet.getCellValue(row, column)
            If Not String.IsNullOrEmpty(ownModel.GetFormula(row, column)) Then
                Return ownModel.getCalcValue(row, column, sheet, sheet.isR1C1, AddressOf ownModel.getStoredValue)
            End If
            Return ownModel.getStoredValue(row, column)
        End Function

        Friend Sub setValue(row As Integer, column As Integer, value As Object)
            If kind = AreaKind.Data Then
                sheet.setCellValue(row, column, value)
            Else
                ownModel.setStoredValue(row, column, value)
                CalcCache.invalidate()
                sheet.invalidateView()
            End If
        End Sub

        Friend Function cellTypeOf(row As Integer, column As Integer) As ICellType
            Dim ci = peekCell(row, column)
            If ci IsNot Nothing AndAlso ci.cellType IsNot Nothing Then Return ci.cellType
            If rowInfo(row).cellType IsNot Nothing Then Return rowInfo(row).cellType
            If columnInfo(column).cellType IsNot Nothing Then Return columnInfo(column).cellType
            If defaultRowInfo.cellType IsNot Nothing Then Return defaultRowInfo.cellType
            Return defaultColumnInfo.cellType
        End Function

        Friend Function rendererOf(row As Integer, column As Integer) As IRenderer
            Dim ci = peekCell(row, column)
            If ci IsNot Nothing AndAlso ci.renderer IsNot Nothing Then Return ci.renderer
            If rowInfo(row).renderer IsNot Nothing Then Return rowInfo(row).renderer
            If columnInfo(column).renderer IsNot Nothing Then Return columnInfo(column).renderer
            If defaultStyle.Renderer IsNot Nothing Then Return defaultStyle.Renderer
            Dim ct = TryCast(cellTypeOf(row, column), IRenderer)
            If ct IsNot Nothing Then Return ct
            Return If(kind = AreaKind.Data, CType(SheetView.defaultCellType, IRenderer), SheetView.defaultHeaderRenderer)
        End Function

        Friend Function textOf(row As Integer, column As Integer) As String
            Dim v = getValue(row, column)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Dim ct = cellTypeOf(row, column)
            If ct IsNot Nothing Then
                Try
                    Return ct.Format(v)
                Catch ex As Exception
                End Try
            End If
            Return v.ToString()
        End Function

        Friend Function lockedOf(row As Integer, column As Integer) As Boolean
            Dim ci = peekCell(row, column)
            If ci IsNot Nothing AndAlso ci.locked.HasValue Then Return ci.locked.Value
            If rowInfo(row).locked.HasValue Then Return rowInfo(row).locked.Value
            If columnInfo(column).locked.HasValue Then Return columnInfo(column).locked.Value
            Return defaultStyle.Locked
        End Function

        ''' <summary>A locked cell refuses typing only while its sheet is protected.</summary>
        Friend Function lockedForEdit(row As Integer, column As Integer) As Boolean
            Return sheet.Protect AndAlso lockedOf(row, column)
        End Function

        Friend Function appearanceOf(row As Integer, column As Integer, zoomFactor As Single) As Appearance
            Dim a As New Appearance()
            Dim ci = peekCell(row, column)
            Dim ri = rowInfo(row), coli = columnInfo(column)
            a.Font = If(ci?.font, If(ri.font, If(coli.font, If(defaultColumnInfo.font, If(defaultRowInfo.font, If(defaultStyle.Font, sheet.fontOrDefault))))))
            a.LockFont = If(ri.lockFont, If(coli.lockFont, If(defaultColumnInfo.lockFont, If(defaultRowInfo.lockFont, a.Font))))
            a.SelectionFont = a.Font
            a.CellPadding = If(ci?.cellPadding, If(ri.cellPadding, If(coli.cellPadding, If(defaultColumnInfo.cellPadding, New CellPadding(1, 1, 1, 1)))))
            a.HorizontalAlignment = If(ci?.hAlign, If(ri.hAlign, If(coli.hAlign, If(defaultColumnInfo.hAlign, defaultStyle.HorizontalAlignment))))
            a.VerticalAlignment = If(ci?.vAlign, If(ri.vAlign, If(coli.vAlign, If(defaultColumnInfo.vAlign, defaultStyle.VerticalAlignment))))
            If kind = AreaKind.Data Then
                Dim alt = sheet.AlternatingRows(Math.Max(0, row) Mod Math.Max(1, sheet.AlternatingRows.Count))
                a.BackColor = firstColor(If(ci Is Nothing, Color.Empty, ci.backColor), ri.backColor, alt.BackColor, defaultRowInfo.backColor, defaultStyle.BackColor, SystemColors.Window)
                a.ForeColor = firstColor(If(ci Is Nothing, Color.Empty, ci.foreColor), ri.foreColor, alt.ForeColor, defaultRowInfo.foreColor, defaultStyle.ForeColor, SystemColors.WindowText)
                a.LockBackColor = firstColor(If(ci Is Nothing, Color.Empty, ci.lockBackColor), ri.lockBackColor, alt.LockBackColor, defaultRowInfo.lockBackColor, a.BackColor)
                a.LockForeColor = firstColor(ri.lockForeColor, alt.LockForeColor, defaultRowInfo.lockForeColor, sheet.LockForeColor, a.ForeColor)
            Else
                a.BackColor = firstColor(If(ci Is Nothing, Color.Empty, ci.backColor), defaultStyle.BackColor, SystemColors.Control)
                a.ForeColor = firstColor(If(ci Is Nothing, Color.Empty, ci.foreColor), defaultStyle.ForeColor, SystemColors.ControlText)
                a.LockBackColor = a.BackColor : a.LockForeColor = a.ForeColor
                ' a header shows the row or column of the active cell as containing the selection
                a.ContainsSelection = If(kind = AreaKind.RowHeader, row = sheet.ActiveRowIndex, kind = AreaKind.ColumnHeader AndAlso column = sheet.ActiveColumnIndex)
            End If
            a.SelectionBackColor = firstColor(sheet.SelectionBackColor, SystemColors.Highlight)
            a.SelectionForeColor = firstColor(sheet.SelectionForeColor, SystemColors.HighlightText)
            a.ScaleDimensionX = zoomFactor
            Return a
        End Function

        Private Shared Function firstColor(ParamArray colors As Color()) As Color
            For Each c In colors
                If Not c.IsEmpty Then Return c
            Next
            Return Color.Empty
        End Function

        Friend Sub insert(at As Integer, count As Integer, isRow As Boolean)
            CellKey.remap(cells, CellKey.insertMap(at, count, isRow))
            If kind <> AreaKind.Data Then
                If isRow Then ownModel.insertRowsCore(at, count) Else ownModel.insertColumnsCore(at, count)
            End If
        End Sub

        Friend Sub remove(at As Integer, count As Integer, isRow As Boolean)
            CellKey.remap(cells, CellKey.removeMap(at, count, isRow))
            If kind <> AreaKind.Data Then
                If isRow Then ownModel.removeRowsCore(at, count) Else ownModel.removeColumnsCore(at, count)
            End If
        End Sub

        Friend Sub moveRows(from As Integer, [to] As Integer, count As Integer)
            CellKey.remap(cells, CellKey.moveMap(from, [to], count, True))
            If kind <> AreaKind.Data Then ownModel.moveRowsCore(from, [to], count)
        End Sub
    End Class

    Public Class SheetViewModels
        Private ReadOnly sheet As SheetView
        Private _data As DefaultSheetDataModel
        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
            _data = New DefaultSheetDataModel(0, 0)
            _data.owner = sheet
        End Sub
        ''' <summary>The sheet's data model; assigning one makes the sheet read and write through it.</summary>
        Public Property Data As DefaultSheetDataModel
            Get
                Return _data
            End Get
            Set(value As DefaultSheetDataModel)
                If value Is Nothing Then value = New DefaultSheetDataModel(0, 0)
                If _data IsNot Nothing AndAlso _data IsNot value Then
                    For Each kv In _data.rowFormulas
                        If Not value.rowFormulas.ContainsKey(kv.Key) Then value.rowFormulas(kv.Key) = kv.Value
                    Next
                    If _data.owner Is sheet Then _data.owner = Nothing
                End If
                _data = value
                _data.owner = sheet
                CalcCache.invalidate()
                sheet.invalidateView()
            End Set
        End Property
    End Class

    ''' <summary>A cell or a block of cells of one sheet area; setters apply to every cell of the block.</summary>
    Public Class Cell
        Friend ReadOnly area As SheetArea
        Friend ReadOnly r1, c1, r2, c2 As Integer

        Friend Sub New(area As SheetArea, row As Integer, column As Integer, row2 As Integer, column2 As Integer)
            Me.area = area : Me.r1 = row : Me.c1 = column : Me.r2 = Math.Max(row, row2) : Me.c2 = Math.Max(column, column2)
        End Sub

        Private Iterator Function allCells() As IEnumerable(Of Point)
            For r = r1 To r2
                For c = c1 To c2
                    Yield New Point(r, c)
                Next
            Next
        End Function

        Private Sub setInfo(action As Action(Of CellInfo))
            For Each p In allCells()
                action(area.cell(p.X, p.Y))
            Next
            area.sheet.invalidateView()
        End Sub

        Public Property Value As Object
            Get
                Return area.getValue(r1, c1)
            End Get
            Set(value As Object)
                For Each p In allCells()
                    area.setValue(p.X, p.Y, value)
                Next
            End Set
        End Property

        Public Property Text As String
            Get
                Return area.textOf(r1, c1)
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property

        ''' <summary>The cell's own formula ("" if none).</summary>
        Public Property Formula As String
            Get
                Return area.model.getCellFormula(r1, c1)
            End Get
            Set(value As String)
                For Each p In allCells()
                    area.model.SetFormula(p.X, p.Y, value)
                Next
                area.sheet.invalidateView()
            End Set
        End Property

        Public Property Locked As Boolean
            Get
                Return area.lockedOf(r1, c1)
            End Get
            Set(value As Boolean)
                setInfo(Sub(ci) ci.locked = value)
            End Set
        End Property

        Public Property NoteStyle As NoteStyle
            Get
                Dim ci = area.peekCell(r1, c1)
                Return If(ci Is Nothing, NoteStyle.PopupNote, ci.noteStyle)
            End Get
            Set(value As NoteStyle)
                setInfo(Sub(ci) ci.noteStyle = value)
            End Set
        End Property

        Public Property CellType As ICellType
            Get
                Return area.cellTypeOf(r1, c1)
            End Get
            Set(value As ICellType)
                setInfo(Sub(ci) ci.cellType = value)
            End Set
        End Property

        ''' <summary>The renderer set on this cell itself (Nothing when it uses its row's, column's or cell type's).</summary>
        Public Property Renderer As IRenderer
            Get
                Return area.peekCell(r1, c1)?.renderer
            End Get
            Set(value As IRenderer)
                setInfo(Sub(ci) ci.renderer = value)
            End Set
        End Property

        Public Property Font As Font
            Get
                Return area.peekCell(r1, c1)?.font
            End Get
            Set(value As Font)
                setInfo(Sub(ci) ci.font = value)
            End Set
        End Property

        Public Property CellPadding As CellPadding
            Get
                Return area.appearanceOf(r1, c1, 1).CellPadding
            End Get
            Set(value As CellPadding)
                setInfo(Sub(ci) ci.cellPadding = value)
            End Set
        End Property

        Public Property HorizontalAlignment As CellHorizontalAlignment
            Get
                Return area.appearanceOf(r1, c1, 1).HorizontalAlignment
            End Get
            Set(value As CellHorizontalAlignment)
                setInfo(Sub(ci) ci.hAlign = value)
            End Set
        End Property

        Public Property VerticalAlignment As CellVerticalAlignment
            Get
                Return area.appearanceOf(r1, c1, 1).VerticalAlignment
            End Get
            Set(value As CellVerticalAlignment)
                setInfo(Sub(ci) ci.vAlign = value)
            End Set
        End Property

        Public Property LockBackColor As Color
            Get
                Return area.appearanceOf(r1, c1, 1).LockBackColor
            End Get
            Set(value As Color)
                setInfo(Sub(ci) ci.lockBackColor = value)
            End Set
        End Property

        Public ReadOnly Property Row As Row
            Get
                Return New Row(area, r1)
            End Get
        End Property

        Public ReadOnly Property Column As Column
            Get
                Return New Column(area, c1)
            End Get
        End Property

        Public Sub Invalidate()
            area.sheet.invalidateView()
        End Sub
    End Class

    ''' <summary>Shared members of Row and Column.</summary>
    Public MustInherit Class AxisItem
        Friend ReadOnly area As SheetArea
        Protected ReadOnly idx As Integer
        Friend Sub New(area As SheetArea, index As Integer)
            Me.area = area : Me.idx = index
        End Sub
        Friend MustOverride ReadOnly Property axis As AxisList
        Friend ReadOnly Property info As AxisInfo
            Get
                Return axis.get(idx)
            End Get
        End Property
        Friend ReadOnly Property peekInfo As AxisInfo
            Get
                Return axis.peek(idx)
            End Get
        End Property
        Protected Sub changed()
            area.sheet.invalidateView()
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return idx
            End Get
        End Property
        Public Property Visible As Boolean
            Get
                Return peekInfo.visible
            End Get
            Set(value As Boolean)
                info.visible = value : changed()
            End Set
        End Property
        Public Property Resizable As Boolean
            Get
                Return peekInfo.resizable
            End Get
            Set(value As Boolean)
                info.resizable = value
            End Set
        End Property
        Public Property Locked As Boolean
            Get
                Return If(peekInfo.locked, False)
            End Get
            Set(value As Boolean)
                info.locked = value : changed()
            End Set
        End Property
        Public Property Tag As Object
            Get
                Return peekInfo.tag
            End Get
            Set(value As Object)
                info.tag = value
            End Set
        End Property
        Public Property CellType As ICellType
            Get
                Return peekInfo.cellType
            End Get
            Set(value As ICellType)
                info.cellType = value : changed()
            End Set
        End Property
        Public Property Renderer As IRenderer
            Get
                Return peekInfo.renderer
            End Get
            Set(value As IRenderer)
                info.renderer = value : changed()
            End Set
        End Property
        Public Property HorizontalAlignment As CellHorizontalAlignment
            Get
                Return If(peekInfo.hAlign, CellHorizontalAlignment.General)
            End Get
            Set(value As CellHorizontalAlignment)
                info.hAlign = value : changed()
            End Set
        End Property
        Public Property VerticalAlignment As CellVerticalAlignment
            Get
                Return If(peekInfo.vAlign, CellVerticalAlignment.General)
            End Get
            Set(value As CellVerticalAlignment)
                info.vAlign = value : changed()
            End Set
        End Property
        Public Property Font As Font
            Get
                Return If(peekInfo.font, area.sheet.fontOrDefault)
            End Get
            Set(value As Font)
                info.font = value : changed()
            End Set
        End Property
        Public Property LockFont As Font
            Get
                Return peekInfo.lockFont
            End Get
            Set(value As Font)
                info.lockFont = value
            End Set
        End Property
        Public Property CellPadding As CellPadding
            Get
                Return If(peekInfo.cellPadding, New CellPadding(1, 1, 1, 1))
            End Get
            Set(value As CellPadding)
                info.cellPadding = value : changed()
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return peekInfo.foreColor
            End Get
            Set(value As Color)
                info.foreColor = value : changed()
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return peekInfo.backColor
            End Get
            Set(value As Color)
                info.backColor = value : changed()
            End Set
        End Property
        Public Property LockForeColor As Color
            Get
                Return peekInfo.lockForeColor
            End Get
            Set(value As Color)
                info.lockForeColor = value : changed()
            End Set
        End Property
        Public Property LockBackColor As Color
            Get
                Return peekInfo.lockBackColor
            End Get
            Set(value As Color)
                info.lockBackColor = value : changed()
            End Set
        End Property
        Public Sub Invalidate()
            changed()
        End Sub

        ''' <summary>Measures the cell with the cell's renderer (crude text measure as fallback).</summary>
        Friend Function measure(g As Graphics, row As Integer, column As Integer) As Size
            Dim value = area.getValue(row, column)
            Dim a = area.appearanceOf(row, column, 1)
            Try
                Dim rnd = area.rendererOf(row, column)
                If rnd IsNot Nothing Then Return rnd.GetPreferredSize(g, New Size(Integer.MaxValue, Integer.MaxValue), a, value, 1)
            Catch ex As Exception
            End Try
            Return CellPaint.measureText(a, area.textOf(row, column))
        End Function
    End Class

    Public Class Row
        Inherits AxisItem
        Friend Sub New(area As SheetArea, index As Integer)
            MyBase.New(area, index)
        End Sub
        Friend Overrides ReadOnly Property axis As AxisList
            Get
                Return area.rows
            End Get
        End Property
        Public Property Height As Single
            Get
                Return axis.sizeOf(idx)
            End Get
            Set(value As Single)
                info.size = value : changed()
            End Set
        End Property
        ''' <summary>Formula applied to every cell of the row that has no formula of its own.</summary>
        Public Property Formula As String
            Get
                Return area.model.getRowFormula(idx)
            End Get
            Set(value As String)
                area.model.setRowFormula(idx, value) : changed()
            End Set
        End Property
        Public Function GetPreferredHeight() As Single
            Dim h As Single = 0
            Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
                For c = 0 To area.columnCount - 1
                    h = Math.Max(h, measure(g, idx, c).Height)
                Next
            End Using
            If h <= 0 Then h = CellPaint.measureText(area.appearanceOf(idx, 0, 1), "Xg").Height
            Return h
        End Function
    End Class

    Public Class Column
        Inherits AxisItem
        Friend Sub New(area As SheetArea, index As Integer)
            MyBase.New(area, index)
        End Sub
        Friend Overrides ReadOnly Property axis As AxisList
            Get
                Return area.columns
            End Get
        End Property
        Public Property Width As Single
            Get
                Return axis.sizeOf(idx)
            End Get
            Set(value As Single)
                info.size = value : changed()
            End Set
        End Property
        ''' <summary>Name of the bound item's property shown in this column.</summary>
        Public Property DataField As String
            Get
                Return If(peekInfo.dataField, "")
            End Get
            Set(value As String)
                info.dataField = If(value, "") : changed()
            End Set
        End Property
        ''' <summary>The widest value of the column as its renderers measure it; for a data column its column header and footer cells too.</summary>
        Public Function GetPreferredWidth() As Single
            Dim w As Single = 0
            Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
                For r = 0 To Math.Min(area.rowCount, 5000) - 1
                    w = Math.Max(w, measure(g, r, idx).Width)
                Next
                If area.kind = AreaKind.Data Then
                    For Each part In {area.sheet.ColumnHeader, area.sheet.ColumnFooter}
                        If Not part.Visible Then Continue For
                        Dim partColumn As New Column(part.area, idx)
                        For r = 0 To part.RowCount - 1
                            w = Math.Max(w, partColumn.measure(g, r, idx).Width)
                        Next
                    Next
                End If
            End Using
            Return w
        End Function
    End Class

    Public Class Cells
        Private ReadOnly area As SheetArea
        Friend Sub New(area As SheetArea)
            Me.area = area
        End Sub
        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(area, row, column, row, column)
            End Get
        End Property
        Default Public ReadOnly Property Item(row As Integer, column As Integer, row2 As Integer, column2 As Integer) As Cell
            Get
                Return New Cell(area, row, column, row2, column2)
            End Get
        End Property
    End Class

    Public Class Rows
        Implements IEnumerable
        Private ReadOnly area As SheetArea
        Friend Sub New(area As SheetArea)
            Me.area = area
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(area, index)
            End Get
        End Property
        ''' <summary>The block index..index2; Invalidate repaints it, other members act on its first row.</summary>
        Default Public ReadOnly Property Item(index As Integer, index2 As Integer) As Row
            Get
                Return New Row(area, index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return area.rowCount
            End Get
        End Property
        Public ReadOnly Property [Default] As Row
            Get
                Return New Row(area, -1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Columns
        Implements IEnumerable
        Private ReadOnly area As SheetArea
        Friend Sub New(area As SheetArea)
            Me.area = area
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column(area, index)
            End Get
        End Property
        ''' <summary>The block index..index2; Invalidate repaints it, other members act on its first column.</summary>
        Default Public ReadOnly Property Item(index As Integer, index2 As Integer) As Column
            Get
                Return New Column(area, index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return area.columnCount
            End Get
        End Property
        Public ReadOnly Property [Default] As Column
            Get
                Return New Column(area, -1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>Common part of the header and footer areas.</summary>
    Public MustInherit Class HeaderArea
        Friend ReadOnly area As SheetArea
        Friend Sub New(area As SheetArea)
            Me.area = area
        End Sub
        Public ReadOnly Property Cells As Cells
            Get
                Return New Cells(area)
            End Get
        End Property
        Public ReadOnly Property Rows As Rows
            Get
                Return New Rows(area)
            End Get
        End Property
        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns(area)
            End Get
        End Property
        Public Property DefaultStyle As StyleInfo
            Get
                Return area.defaultStyle
            End Get
            Set(value As StyleInfo)
                area.defaultStyle = If(value, New StyleInfo())
                area.sheet.invalidateView()
            End Set
        End Property
        Public Property Visible As Boolean = True
    End Class

    Public Class ColumnHeader
        Inherits HeaderArea
        Friend Sub New(area As SheetArea)
            MyBase.New(area)
        End Sub
        Public Property RowCount As Integer
            Get
                Return area.ownModel.RowCount
            End Get
            Set(value As Integer)
                area.ownModel.RowCount = value
                area.rows.truncate(value)
                area.sheet.invalidateView()
            End Set
        End Property
    End Class

    Public Class ColumnFooter
        Inherits ColumnHeader
        Friend Sub New(area As SheetArea)
            MyBase.New(area)
            Visible = False
        End Sub
        Public Property HorizontalGridLine As GridLine
        Public Property VerticalGridLine As GridLine
    End Class

    Public Class RowHeader
        Inherits HeaderArea
        Friend Sub New(area As SheetArea)
            MyBase.New(area)
        End Sub
        Public Property ColumnCount As Integer
            Get
                Return area.ownModel.ColumnCount
            End Get
            Set(value As Integer)
                area.ownModel.ColumnCount = value
                area.columns.truncate(value)
                area.sheet.invalidateView()
            End Set
        End Property
        Public Property AutoText As HeaderAutoText
    End Class

    ''' <summary>One outline group as kept by the sheet.</summary>
    Friend Class RangeGroup
        Friend start, count As Integer
        Friend state As GroupState
    End Class

    ''' <summary>One sheet of a spread: data area, headers, footer, selection, outline, binding and formulas.</summary>
    Public Class SheetView
        Implements ICalcSource

        Friend Shared ReadOnly defaultCellType As New TextCellType()
        Friend Shared ReadOnly defaultHeaderRenderer As New ColumnHeaderRenderer()

        Friend ReadOnly dataArea, rowHeaderArea, columnHeaderArea, footerArea As SheetArea
        Private ReadOnly _models As SheetViewModels
        Private ReadOnly customFunctions As New Dictionary(Of String, FunctionInfo)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly selections As New List(Of CellRange)
        Private ReadOnly rowGroups As New List(Of RangeGroup)
        Private ReadOnly columnGroups As New List(Of RangeGroup)
        Private _sheetName As String = "Sheet1"
        Private _zoomFactor As Single = 1
        Private _dataSource As Object
        Private boundList As IList
        Private unboundRows As Integer
        Private _activeRow, _activeColumn As Integer
        Friend owner As FpSpread
        Friend topRow, leftColumn As Integer

        Public Event PropertyChanged As EventHandler(Of SheetViewPropertyChangeEventArgs)

        Public Sub New()
            dataArea = New SheetArea(AreaKind.Data, Me)
            rowHeaderArea = New SheetArea(AreaKind.RowHeader, Me)
            columnHeaderArea = New SheetArea(AreaKind.ColumnHeader, Me)
            footerArea = New SheetArea(AreaKind.ColumnFooter, Me)
            Dim rows As New AxisList(20), columns As New AxisList(60)
            dataArea.rows = rows : dataArea.columns = columns
            rowHeaderArea.rows = rows : rowHeaderArea.columns = New AxisList(40)
            columnHeaderArea.rows = New AxisList(20) : columnHeaderArea.columns = columns
            footerArea.rows = New AxisList(20) : footerArea.columns = columns
            rowHeaderArea.ownModel.ColumnCount = 1
            columnHeaderArea.ownModel.RowCount = 1
            footerArea.ownModel.RowCount = 1
            _RowHeader = New RowHeader(rowHeaderArea)
            _ColumnHeader = New ColumnHeader(columnHeaderArea)
            _ColumnFooter = New ColumnFooter(footerArea)
            _models = New SheetViewModels(Me)
            _models.Data.RowCount = 500 : _models.Data.ColumnCount = 26
        End Sub

        Public Sub New(name As String)
            Me.New()
            _sheetName = name
        End Sub

#Region "structure"
        Public ReadOnly Property Models As SheetViewModels
            Get
                Return _models
            End Get
        End Property

        Public ReadOnly Property FpSpread As FpSpread
            Get
                Return owner
            End Get
        End Property

        Public Property SheetName As String
            Get
                Return _sheetName
            End Get
            Set(value As String)
                If value = _sheetName Then Return
                _sheetName = value
                RaiseEvent PropertyChanged(Me, New SheetViewPropertyChangeEventArgs("SheetName"))
                invalidateView()
            End Set
        End Property

        Public Property Tag As Object
        Public ReadOnly Property TitleInfo As New TitleInfo()
        Public ReadOnly Property AlternatingRows As New AlternatingRows()
        Public Property Protect As Boolean = True
        Public Property LockForeColor As Color
        Public Property SelectionBackColor As Color
        Public Property SelectionForeColor As Color
        Public Property GrayAreaBackColor As Color = SystemColors.AppWorkspace
        Public Property SelectionStyle As SelectionStyles
        Public Property SelectionRenderer As ISelectionRenderer
        Public Property HorizontalGridLine As GridLine
        Public Property VerticalGridLine As GridLine
        Public Property RowHeaderAutoText As HeaderAutoText
        Public Property ColumnHeaderAutoText As HeaderAutoText
        Public Property ReferenceStyle As ReferenceStyle

        Public Property DefaultStyle As StyleInfo
            Get
                Return dataArea.defaultStyle
            End Get
            Set(value As StyleInfo)
                dataArea.defaultStyle = If(value, New StyleInfo())
                invalidateView()
            End Set
        End Property

        Public Property ZoomFactor As Single
            Get
                Return _zoomFactor
            End Get
            Set(value As Single)
                If value <= 0 Then Return
                _zoomFactor = value
                invalidateView()
            End Set
        End Property

        Public Property RowCount As Integer
            Get
                Return Models.Data.RowCount
            End Get
            Set(value As Integer)
                Dim old = RowCount
                If value < old Then RemoveRows(value, old - value) Else Models.Data.RowCount = value
                invalidateView()
            End Set
        End Property

        Public Property ColumnCount As Integer
            Get
                Return Models.Data.ColumnCount
            End Get
            Set(value As Integer)
                Dim old = ColumnCount
                If value < old Then RemoveColumns(value, old - value) Else Models.Data.ColumnCount = value
                invalidateView()
            End Set
        End Property

        Public ReadOnly Property Cells As Cells
            Get
                Return New Cells(dataArea)
            End Get
        End Property

        Public ReadOnly Property Rows As Rows
            Get
                Return New Rows(dataArea)
            End Get
        End Property

        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns(dataArea)
            End Get
        End Property

        Public ReadOnly Property RowHeader As RowHeader
        Public ReadOnly Property ColumnHeader As ColumnHeader
        Public ReadOnly Property ColumnFooter As ColumnFooter

        Public Sub AddRows(row As Integer, count As Integer)
            If count <= 0 Then Return
            Models.Data.insertRowsCore(row, count)
            dataArea.insert(row, count, True) : rowHeaderArea.insert(row, count, True)
            dataArea.rows.insert(row, count)
            shiftGroups(rowGroups, row, count)
            invalidateView()
        End Sub

        Public Sub RemoveRows(row As Integer, count As Integer)
            If count <= 0 Then Return
            Models.Data.removeRowsCore(row, count)
            dataArea.remove(row, count, True) : rowHeaderArea.remove(row, count, True)
            dataArea.rows.remove(row, count)
            shiftGroups(rowGroups, row, -count)
            If _activeRow >= RowCount Then _activeRow = Math.Max(0, RowCount - 1)
            invalidateView()
        End Sub

        Public Sub AddColumns(column As Integer, count As Integer)
            If count <= 0 Then Return
            Models.Data.insertColumnsCore(column, count)
            dataArea.insert(column, count, False) : columnHeaderArea.insert(column, count, False) : footerArea.insert(column, count, False)
            dataArea.columns.insert(column, count)
            shiftGroups(columnGroups, column, count)
            invalidateView()
        End Sub

        Public Sub RemoveColumns(column As Integer, count As Integer)
            If count <= 0 Then Return
            Models.Data.removeColumnsCore(column, count)
            dataArea.remove(column, count, False) : columnHeaderArea.remove(column, count, False) : footerArea.remove(column, count, False)
            dataArea.columns.remove(column, count)
            shiftGroups(columnGroups, column, -count)
            If _activeColumn >= ColumnCount Then _activeColumn = Math.Max(0, ColumnCount - 1)
            invalidateView()
        End Sub

        ''' <summary>Moves count rows from fromIndex so that the first of them ends up at toIndex, with their values, formulas, settings and row headers.</summary>
        Public Sub MoveRow(fromIndex As Integer, toIndex As Integer, count As Integer, moveSelection As Boolean)
            If count <= 0 OrElse fromIndex = toIndex Then Return
            Dim target = Math.Max(0, Math.Min(toIndex, RowCount - count))
            Models.Data.moveRowsCore(fromIndex, target, count)
            dataArea.moveRows(fromIndex, target, count) : rowHeaderArea.moveRows(fromIndex, target, count)
            dataArea.rows.move(fromIndex, target, count)
            If moveSelection Then _activeRow = target
            invalidateView()
        End Sub

        Friend Sub invalidateView()
            If owner IsNot Nothing AndAlso owner.ActiveSheet Is Me Then owner.requestRepaint()
        End Sub

        Friend ReadOnly Property fontOrDefault As Font
            Get
                Return If(owner IsNot Nothing, owner.Font, Control.DefaultFont)
            End Get
        End Property

        Public Function GetNote(row As Integer, column As Integer) As String
            Return dataArea.peekCell(row, column)?.note
        End Function

        ''' <summary>
        ''' Always returns False in this stub, whatever the column's settings, unlike Spread, which
        ''' reports whether the column shows a sort indicator.
        ''' </summary>
        Public Function GetColumnShowSortIndicator(column As Integer) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Always returns Nothing in this stub, even for a header cell inside a span, unlike
        ''' Spread, which returns the span's range when the cell belongs to one.
        ''' </summary>
        Public Function GetColumnHeaderSpanCell(row As Integer, column As Integer) As CellRange
            Return Nothing
        End Function

        Public Function GetPreferredColumnWidth(column As Integer, options As Integer) As Single
            Return Columns(column).GetPreferredWidth()
        End Function

#End Region

#Region "values and formulas"
        Friend ReadOnly Property isR1C1 As Boolean
            Get
                Return ReferenceStyle = ReferenceStyle.R1C1
            End Get
        End Property

        ''' <summary>Value of a data cell: the bound item's property when the column has a DataField (and no formula applies), else the data model's GetValue.</summary>
        Friend Function getCellValue(row As Integer, column As Integer) As Object
            Dim model = Models.Data
            Dim bound As Object = Nothing
            If String.IsNullOrEmpty(model.GetFormula(row, column)) AndAlso tryGetBound(row, column, bound) Then Return bound
            Return model.GetValue(row, column)
        End Function

        Friend Function storedValue(row As Integer, column As Integer) As Object
            Dim bound As Object = Nothing
            If tryGetBound(row, column, bound) Then Return bound
            Return Models.Data.getStoredValue(row, column)
        End Function

        Friend Sub setCellValue(row As Integer, column As Integer, value As Object)
            If trySetBound(row, column, value) Then
                CalcCache.invalidate() : invalidateView()
                Return
            End If
            Models.Data.SetValue(row, column, value)
        End Sub

        Public Function GetValue(row As Integer, column As Integer) As Object
            Return getCellValue(row, column)
        End Function

        Public Sub SetValue(row As Integer, column As Integer, value As Object)
            setCellValue(row, column, value)
        End Sub

        Public Sub SetArray(row As Integer, column As Integer, value As Object(,))
            Models.Data.SetArray(row, column, value)
        End Sub

        Public Sub RecalculateAll()
            Models.Data.RecalculateAll()
            invalidateView()
        End Sub

        Public Sub AddCustomFunction(functionInfo As FunctionInfo)
            If functionInfo IsNot Nothing Then customFunctions(functionInfo.Name) = functionInfo
            CalcCache.invalidate()
        End Sub

        Public Sub ClearCustomFunctions()
            customFunctions.Clear()
            CalcCache.invalidate()
        End Sub

        Private Function findSheet(sheetName As String) As SheetView
            If String.IsNullOrEmpty(sheetName) OrElse String.Equals(sheetName, _sheetName, StringComparison.OrdinalIgnoreCase) Then Return Me
            If owner Is Nothing Then Return Nothing
            Return owner.Sheets.Find(sheetName)
        End Function

        Public Function GetCalcValue(sheetName As String, row As Integer, column As Integer) As Object Implements ICalcSource.GetCalcValue
            Dim s = findSheet(sheetName)
            If s Is Nothing Then Return CalcError.Reference
            Return s.Models.Data.getCalcValue(row, column, s, s.isR1C1, AddressOf s.storedValue)
        End Function

        Public Function GetCalcRowCount(sheetName As String) As Integer Implements ICalcSource.GetCalcRowCount
            Dim s = findSheet(sheetName)
            Return If(s Is Nothing, 0, s.RowCount)
        End Function

        Public Function GetCalcColumnCount(sheetName As String) As Integer Implements ICalcSource.GetCalcColumnCount
            Dim s = findSheet(sheetName)
            Return If(s Is Nothing, 0, s.ColumnCount)
        End Function

        Public Function GetCustomFunction(name As String) As FunctionInfo Implements ICalcSource.GetCustomFunction
            Dim f As FunctionInfo = Nothing
            If customFunctions.TryGetValue(name, f) Then Return f
            If owner IsNot Nothing Then
                For Each s As SheetView In owner.Sheets
                    If s IsNot Me AndAlso s.customFunctions.TryGetValue(name, f) Then Return f
                Next
            End If
            Return Nothing
        End Function
#End Region

#Region "active cell and selections"
        Public Property ActiveRowIndex As Integer
            Get
                Return _activeRow
            End Get
            Set(value As Integer)
                _activeRow = value : invalidateView()
            End Set
        End Property

        Public Property ActiveColumnIndex As Integer
            Get
                Return _activeColumn
            End Get
            Set(value As Integer)
                _activeColumn = value : invalidateView()
            End Set
        End Property

        Public ReadOnly Property ActiveCell As Cell
            Get
                Return Cells(_activeRow, _activeColumn)
            End Get
        End Property

        Public Sub SetActiveCell(row As Integer, column As Integer)
            SetActiveCell(row, column, True)
        End Sub

        Public Sub SetActiveCell(row As Integer, column As Integer, clearSelection As Boolean)
            _activeRow = row : _activeColumn = column
            If clearSelection Then
                selections.Clear()
                selections.Add(New CellRange(row, column, 1, 1))
            End If
            invalidateView()
        End Sub

        Public ReadOnly Property SelectionCount As Integer
            Get
                Return selections.Count
            End Get
        End Property

        Public Function GetSelection(index As Integer) As CellRange
            If index < 0 OrElse index >= selections.Count Then Return Nothing
            Return selections(index)
        End Function

        Public Function GetSelections() As CellRange()
            Return selections.ToArray()
        End Function

        Public Sub AddSelection(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            selections.Add(New CellRange(row, column, rowCount, columnCount))
            invalidateView()
        End Sub

        Public Sub ClearSelection()
            selections.Clear()
            invalidateView()
        End Sub

        ''' <summary>True when a selection of more than one cell covers the cell (a single cell is just the active cell).</summary>
        Friend Function isSelected(row As Integer, column As Integer) As Boolean
            For Each s In selections
                If s.RowCount = 1 AndAlso s.ColumnCount = 1 Then Continue For
                If (s.Row < 0 OrElse (row >= s.Row AndAlso row < s.Row + s.RowCount)) AndAlso
                   (s.Column < 0 OrElse (column >= s.Column AndAlso column < s.Column + s.ColumnCount)) Then Return True
            Next
            Return False
        End Function
#End Region

#Region "range groups"
        Private Function groupsOf(isRow As Boolean) As List(Of RangeGroup)
            Return If(isRow, rowGroups, columnGroups)
        End Function

        Private Shared Sub shiftGroups(groups As List(Of RangeGroup), at As Integer, delta As Integer)
            For Each g In groups.ToList()
                If delta > 0 Then
                    If g.start >= at Then
                        g.start += delta
                    ElseIf g.start + g.count > at Then
                        g.count += delta
                    End If
                Else
                    Dim removedEnd = at - delta
                    Dim s = g.start, e = g.start + g.count
                    Dim keepBefore = Math.Max(0, Math.Min(e, at) - s)
                    Dim keepAfter = Math.Max(0, e - Math.Max(s, removedEnd))
                    g.count = keepBefore + keepAfter
                    g.start = If(s < at, s, Math.Max(at, s + delta))
                    If g.count <= 0 Then groups.Remove(g)
                End If
            Next
        End Sub

        Public Sub AddRangeGroup(index As Integer, count As Integer, isRowGroup As Boolean)
            If count <= 0 Then Return
            groupsOf(isRowGroup).Add(New RangeGroup With {.start = index, .count = count})
            invalidateView()
        End Sub

        Public Sub RemoveRangeGroup(index As Integer, count As Integer, isRowGroup As Boolean)
            Dim groups = groupsOf(isRowGroup)
            Dim exact = groups.LastOrDefault(Function(g) g.start = index AndAlso g.count = count)
            If exact IsNot Nothing Then
                groups.Remove(exact)
            Else
                groups.RemoveAll(Function(g) g.start >= index AndAlso g.start + g.count <= index + count)
            End If
            invalidateView()
        End Sub

        Public Sub ClearRangeGroup(isRowGroup As Boolean)
            groupsOf(isRowGroup).Clear()
            invalidateView()
        End Sub

        ''' <summary>Nesting depth of a group: how many other groups contain it.</summary>
        Private Function depthOf(groups As List(Of RangeGroup), g As RangeGroup) As Integer
            Dim d = 0
            For Each o In groups
                If o IsNot g AndAlso o.start <= g.start AndAlso o.start + o.count >= g.start + g.count AndAlso
                   (o.count > g.count OrElse groups.IndexOf(o) < groups.IndexOf(g)) Then d += 1
            Next
            Return d
        End Function

        ''' <summary>Number of nesting levels of the groups (0 without groups).</summary>
        Public Function GetRangeGroupLevels(isRowGroup As Boolean) As Integer
            Dim groups = groupsOf(isRowGroup)
            If groups.Count = 0 Then Return 0
            Return groups.Max(Function(g) depthOf(groups, g)) + 1
        End Function

        ''' <summary>The groups at a nesting level (0 = outermost), each with its nested groups as Children.</summary>
        Public Function GetRangeGroupInfo(level As Integer, isRowGroup As Boolean) As RangeGroupInfo()
            Dim groups = groupsOf(isRowGroup)
            Return groups.Where(Function(g) depthOf(groups, g) = level).OrderBy(Function(g) g.start).Select(Function(g) toInfo(groups, g, level)).ToArray()
        End Function

        Private Function toInfo(groups As List(Of RangeGroup), g As RangeGroup, level As Integer) As RangeGroupInfo
            Dim info As New RangeGroupInfo(g.start, g.start + g.count - 1, level) With {.State = g.state}
            Dim children = groups.Where(Function(o) o IsNot g AndAlso depthOf(groups, o) = level + 1 AndAlso o.start >= g.start AndAlso o.start + o.count <= g.start + g.count).OrderBy(Function(o) o.start).ToList()
            If children.Count > 0 Then info.Children = children.Select(Function(o) toInfo(groups, o, level + 1)).ToArray()
            Return info
        End Function

        Public Sub ExpandRangeGroup(rangeGroupInfo As RangeGroupInfo, isRowGroup As Boolean, expand As Boolean)
            If rangeGroupInfo Is Nothing Then Return
            For Each g In groupsOf(isRowGroup)
                If g.start = rangeGroupInfo.Start AndAlso g.start + g.count - 1 = rangeGroupInfo.End Then g.state = If(expand, GroupState.Expanded, GroupState.Collapsed)
            Next
            rangeGroupInfo.State = If(expand, GroupState.Expanded, GroupState.Collapsed)
            invalidateView()
        End Sub

        ''' <summary>True when the row lies inside a collapsed row group (not painted).</summary>
        Friend Function isRowCollapsed(row As Integer) As Boolean
            For Each g In rowGroups
                If g.state = GroupState.Collapsed AndAlso row >= g.start AndAlso row < g.start + g.count Then Return True
            Next
            Return False
        End Function
#End Region

#Region "data binding"
        Public Property AutoGenerateColumns As Boolean = True
        Public Property DataAutoSizeColumns As Boolean = True
        Public Property DataAutoCellTypes As Boolean = True
        Public Property DataAllowAddNew As Boolean

        ''' <summary>A list of items; rows follow the list and columns with a DataField show that property of the row's item.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                Dim oldBinding = TryCast(boundList, IBindingList)
                If oldBinding IsNot Nothing Then RemoveHandler oldBinding.ListChanged, AddressOf boundListChanged
                _dataSource = value
                boundList = TryCast(value, IList)
                If boundList Is Nothing AndAlso TypeOf value Is IListSource Then boundList = DirectCast(value, IListSource).GetList()
                unboundRows = 0
                If boundList IsNot Nothing Then
                    Dim newBinding = TryCast(boundList, IBindingList)
                    If newBinding IsNot Nothing Then AddHandler newBinding.ListChanged, AddressOf boundListChanged
                    If AutoGenerateColumns Then generateColumns()
                    RowCount = boundList.Count
                End If
                CalcCache.invalidate()
                invalidateView()
            End Set
        End Property

        Private Function itemProperties() As PropertyDescriptorCollection
            Dim typed = TryCast(boundList, ITypedList)
            If typed IsNot Nothing Then Return typed.GetItemProperties(Nothing)
            If boundList.Count > 0 AndAlso boundList(0) IsNot Nothing Then Return TypeDescriptor.GetProperties(boundList(0))
            Return TypeDescriptor.GetProperties(itemType())
        End Function

        Private Function itemType() As Type
            Dim t = boundList.GetType()
            For Each i In t.GetInterfaces()
                If i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(IList(Of )) Then Return i.GetGenericArguments()(0)
            Next
            If boundList.Count > 0 AndAlso boundList(0) IsNot Nothing Then Return boundList(0).GetType()
            Return GetType(Object)
        End Function

        Private Sub generateColumns()
            Dim props = itemProperties().Cast(Of PropertyDescriptor)().Where(Function(p) p.IsBrowsable).ToList()
            ColumnCount = props.Count
            For c = 0 To props.Count - 1
                Columns(c).DataField = props(c).Name
                ColumnHeader.Cells(ColumnHeader.RowCount - 1, c).Value = If(String.IsNullOrEmpty(props(c).DisplayName), props(c).Name, props(c).DisplayName)
            Next
        End Sub

        Private Function boundProperty(row As Integer, column As Integer, ByRef item As Object) As PropertyDescriptor
            If boundList Is Nothing OrElse row < 0 OrElse row >= boundList.Count Then Return Nothing
            Dim field = dataArea.columns.peek(column).dataField
            If String.IsNullOrEmpty(field) Then Return Nothing
            item = boundList(row)
            If item Is Nothing Then Return Nothing
            Return TypeDescriptor.GetProperties(item).Find(field, True)
        End Function

        Private Function tryGetBound(row As Integer, column As Integer, ByRef value As Object) As Boolean
            Dim item As Object = Nothing
            Dim p = boundProperty(row, column, item)
            If p Is Nothing Then Return False
            value = p.GetValue(item)
            Return True
        End Function

        Private Function trySetBound(row As Integer, column As Integer, value As Object) As Boolean
            Dim item As Object = Nothing
            Dim p = boundProperty(row, column, item)
            If p Is Nothing OrElse p.IsReadOnly Then Return p IsNot Nothing
            If value IsNot Nothing AndAlso Not p.PropertyType.IsInstanceOfType(value) Then
                Dim target = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
                If target.IsEnum Then
                    value = [Enum].Parse(target, CStr(value))
                Else
                    value = If(TypeOf value Is String AndAlso CStr(value) = "" AndAlso target IsNot GetType(String), Nothing, Convert.ChangeType(value, target, Globalization.CultureInfo.CurrentCulture))
                End If
            End If
            p.SetValue(item, value)
            Return True
        End Function

        Private Sub boundListChanged(sender As Object, e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.ItemAdded
                    If unboundRows > 0 Then
                        unboundRows -= 1
                    Else
                        AddRows(e.NewIndex, 1)
                    End If
                Case ListChangedType.ItemDeleted
                    RemoveRows(e.NewIndex, 1)
                Case ListChangedType.Reset
                    RowCount = boundList.Count + unboundRows
            End Select
            CalcCache.invalidate()
            invalidateView()
        End Sub

        ''' <summary>Inserts rows not backed by the data source.</summary>
        Public Sub AddUnboundRows(row As Integer, count As Integer)
            AddRows(row, count)
            unboundRows += count
        End Sub

        ''' <summary>Adds a new item to the data source for an unbound row.</summary>
        Public Sub AddRowToDataSource(row As Integer, convertToBound As Boolean)
            If boundList Is Nothing Then Return
            Dim bl = TryCast(boundList, IBindingList)
            If bl IsNot Nothing AndAlso bl.AllowNew Then
                bl.AddNew()
                Dim cancelAdd = TryCast(bl, ICancelAddNew)
                If cancelAdd IsNot Nothing Then cancelAdd.EndNew(bl.Count - 1)
            Else
                boundList.Add(Activator.CreateInstance(itemType()))
                If bl Is Nothing AndAlso unboundRows > 0 Then unboundRows -= 1
            End If
            CalcCache.invalidate()
            invalidateView()
        End Sub

        ''' <summary>
        ''' Returns the index unchanged in this stub, unlike Spread, where sorting can make the view
        ''' row order differ from the model row order.
        ''' </summary>
        Public Function GetModelRowFromViewRow(viewRowIndex As Integer) As Integer
            Return viewRowIndex
        End Function

        ''' <summary>
        ''' Returns the index unchanged in this stub, unlike Spread, which maps model rows through
        ''' the current sort order.
        ''' </summary>
        Public Function GetViewRowFromModelRow(modelRowIndex As Integer) As Integer
            Return modelRowIndex
        End Function
#End Region

        Public Overrides Function ToString() As String
            Return _sheetName
        End Function
    End Class
End Namespace
