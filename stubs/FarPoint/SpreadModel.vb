' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: FarPoint.Win.Spread.Model (DefaultSheetDataModel with Changed, CellRange, event args) and GrapeCity.CalcEngine.RangeReference.
Imports FarPoint.CalcEngine

Namespace FarPoint.Win.Spread.Model
    Public Class CellRange
        Public Sub New(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            Me.Row = row : Me.Column = column : Me.RowCount = rowCount : Me.ColumnCount = columnCount
        End Sub
        Public Property Row As Integer
        Public Property Column As Integer
        Public Property RowCount As Integer
        Public Property ColumnCount As Integer
        Public Overrides Function ToString() As String
            Return String.Format("{0},{1},{2},{3}", Row, Column, RowCount, ColumnCount)
        End Function
    End Class

    Public Class SheetDataModelEventArgs
        Inherits EventArgs
        Public Sub New(type As SheetDataModelEventType, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            Me.Type = type : Me.Row = row : Me.Column = column : Me.RowCount = rowCount : Me.ColumnCount = columnCount
        End Sub
        Public ReadOnly Property Type As SheetDataModelEventType
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property RowCount As Integer
        Public ReadOnly Property ColumnCount As Integer
    End Class

    Public Delegate Sub SheetDataModelEventHandler(sender As Object, e As SheetDataModelEventArgs)

    Public Class FormulaDependentInfos
    End Class

    Friend Module CellKey
        Friend Function make(row As Integer, column As Integer) As Long
            Return (CLng(row) << 32) Or (CLng(column) And &HFFFFFFFFL)
        End Function
        Friend Function rowOf(key As Long) As Integer
            Return CInt(key >> 32)
        End Function
        Friend Function columnOf(key As Long) As Integer
            Return CInt(key And &HFFFFFFFFL)
        End Function

        ''' <summary>Rebuilds a cell-keyed dictionary after rows/columns were inserted, removed or moved.
        ''' map returns the new (row, column) or Nothing to drop the entry.</summary>
        Friend Sub remap(Of T)(d As Dictionary(Of Long, T), map As Func(Of Integer, Integer, Point?))
            Dim items = d.ToList()
            d.Clear()
            For Each kv In items
                Dim p = map(rowOf(kv.Key), columnOf(kv.Key))
                If p.HasValue Then d(make(p.Value.X, p.Value.Y)) = kv.Value
            Next
        End Sub

        Friend Function insertMap(at As Integer, count As Integer, isRow As Boolean) As Func(Of Integer, Integer, Point?)
            Return Function(r, c)
                       If isRow Then
                           Return New Point(If(r >= at, r + count, r), c)
                       Else
                           Return New Point(r, If(c >= at, c + count, c))
                       End If
                   End Function
        End Function

        Friend Function removeMap(at As Integer, count As Integer, isRow As Boolean) As Func(Of Integer, Integer, Point?)
            Return Function(r, c)
                       Dim i = If(isRow, r, c)
                       If i >= at AndAlso i < at + count Then Return Nothing
                       If i >= at + count Then i -= count
                       Return If(isRow, New Point(i, c), New Point(r, i))
                   End Function
        End Function

        ''' <summary>Moves count rows/columns starting at from so that they start at [to] (an index in the list after removal).</summary>
        Friend Function moveMap(from As Integer, [to] As Integer, count As Integer, isRow As Boolean) As Func(Of Integer, Integer, Point?)
            Return Function(r, c)
                       Dim i = If(isRow, r, c)
                       Dim j As Integer
                       If i >= from AndAlso i < from + count Then
                           j = [to] + (i - from)
                       Else
                           j = If(i >= from + count, i - count, i)
                           If j >= [to] Then j += count
                       End If
                       Return If(isRow, New Point(j, c), New Point(r, j))
                   End Function
        End Function
    End Module

    ''' <summary>
    ''' Cell value and formula storage of a sheet. SetValue, SetArray and Clear raise Changed (CellsUpdated).
    ''' GetFormula gives the cell's formula, or else the row formula set through Row.Formula.
    ''' </summary>
    Public Class DefaultSheetDataModel
        Private ReadOnly values As New Dictionary(Of Long, Object)
        Private ReadOnly formulas As New Dictionary(Of Long, String)
        Friend ReadOnly rowFormulas As New Dictionary(Of Integer, String)
        Private _rowCount As Integer
        Private _columnCount As Integer

        ''' <summary>The sheet this model serves (set by SheetView.Models.Data); evaluates formulas against it.</summary>
        Friend owner As SheetView

        Public Event Changed As SheetDataModelEventHandler

        Public Sub New()
        End Sub

        Public Sub New(rowCount As Integer, columnCount As Integer)
            _rowCount = rowCount : _columnCount = columnCount
        End Sub

        Public Overridable Property RowCount As Integer
            Get
                Return _rowCount
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                If value < _rowCount Then removeRowsCore(value, _rowCount - value)
                _rowCount = value
                CalcCache.invalidate()
            End Set
        End Property

        Public Overridable Property ColumnCount As Integer
            Get
                Return _columnCount
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                If value < _columnCount Then removeColumnsCore(value, _columnCount - value)
                _columnCount = value
                CalcCache.invalidate()
            End Set
        End Property

        Protected Overridable Sub OnChanged(e As SheetDataModelEventArgs)
            RaiseEvent Changed(Me, e)
        End Sub

        Private Sub raiseChanged(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            CalcCache.invalidate()
            If owner IsNot Nothing Then owner.invalidateView()
            OnChanged(New SheetDataModelEventArgs(SheetDataModelEventType.CellsUpdated, row, column, rowCount, columnCount))
        End Sub

        ''' <summary>The stored value (no override, no formula).</summary>
        Friend Function getStoredValue(row As Integer, column As Integer) As Object
            Dim v As Object = Nothing
            values.TryGetValue(CellKey.make(row, column), v)
            Return v
        End Function

        Friend Sub setStoredValue(row As Integer, column As Integer, value As Object)
            Dim k = CellKey.make(row, column)
            If value Is Nothing Then values.Remove(k) Else values(k) = value
        End Sub

        ''' <summary>The stored value, or the formula result when the cell (or its row) has a formula.</summary>
        Public Overridable Function GetValue(row As Integer, column As Integer) As Object
            If Not String.IsNullOrEmpty(GetFormula(row, column)) Then Return evaluateCell(row, column)
            Return getStoredValue(row, column)
        End Function

        ''' <summary>Result of the cell's formula, evaluated against the owning sheet (or this model alone).</summary>
        Friend Function evaluateCell(row As Integer, column As Integer) As Object
            If owner IsNot Nothing Then Return getCalcValue(row, column, owner, owner.isR1C1, AddressOf owner.storedValue)
            Dim source As New ModelCalcSource(Me)
            Return getCalcValue(row, column, source, isR1C1, AddressOf getStoredValue)
        End Function

        Public Overridable Sub SetValue(row As Integer, column As Integer, value As Object)
            setStoredValue(row, column, value)
            raiseChanged(row, column, 1, 1)
        End Sub

        Public Overridable Sub SetArray(row As Integer, column As Integer, value As Object(,))
            If value Is Nothing Then Return
            For r = 0 To value.GetLength(0) - 1
                For c = 0 To value.GetLength(1) - 1
                    setStoredValue(row + r, column + c, value(r, c))
                Next
            Next
            raiseChanged(row, column, value.GetLength(0), value.GetLength(1))
        End Sub

        Public Overridable Sub Clear(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            For Each k In values.Keys.Where(Function(x) inRange(x, row, column, rowCount, columnCount)).ToList()
                values.Remove(k)
            Next
            For Each k In formulas.Keys.Where(Function(x) inRange(x, row, column, rowCount, columnCount)).ToList()
                formulas.Remove(k)
            Next
            raiseChanged(row, column, rowCount, columnCount)
        End Sub

        Private Shared Function inRange(key As Long, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer) As Boolean
            Dim r = CellKey.rowOf(key), c = CellKey.columnOf(key)
            Return (row < 0 OrElse (r >= row AndAlso (rowCount < 0 OrElse r < row + rowCount))) AndAlso
                   (column < 0 OrElse (c >= column AndAlso (columnCount < 0 OrElse c < column + columnCount)))
        End Function

        ''' <summary>The cell's own formula, or else its row's formula; "" when neither.</summary>
        Public Overridable Function GetFormula(row As Integer, column As Integer) As String
            Dim f As String = Nothing
            If formulas.TryGetValue(CellKey.make(row, column), f) Then Return f
            If rowFormulas.TryGetValue(row, f) Then Return f
            Return ""
        End Function

        Friend Function getCellFormula(row As Integer, column As Integer) As String
            Dim f As String = Nothing
            formulas.TryGetValue(CellKey.make(row, column), f)
            Return If(f, "")
        End Function

        Public Overridable Sub SetFormula(row As Integer, column As Integer, formula As String)
            Dim k = CellKey.make(row, column)
            If String.IsNullOrEmpty(formula) Then formulas.Remove(k) Else formulas(k) = formula
            CalcCache.invalidate()
            If owner IsNot Nothing Then owner.invalidateView()
        End Sub

        Public Overridable Sub ClearFormulas(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            For Each k In formulas.Keys.Where(Function(x) inRange(x, row, column, rowCount, columnCount)).ToList()
                formulas.Remove(k)
            Next
            CalcCache.invalidate()
        End Sub

        Friend Function getRowFormula(row As Integer) As String
            Dim f As String = Nothing
            rowFormulas.TryGetValue(row, f)
            Return If(f, "")
        End Function

        Friend Sub setRowFormula(row As Integer, formula As String)
            If String.IsNullOrEmpty(formula) Then rowFormulas.Remove(row) Else rowFormulas(row) = formula
            CalcCache.invalidate()
        End Sub

        Public Property ReferenceStyle As ReferenceStyle

        Private ReadOnly Property isR1C1 As Boolean
            Get
                Return If(owner IsNot Nothing, owner.ReferenceStyle, ReferenceStyle) = ReferenceStyle.R1C1
            End Get
        End Property

        Public Function ParseFormula(row As Integer, column As Integer, formula As String) As Expression
            If String.IsNullOrEmpty(formula) Then Return Nothing
            Return CalcEngineHost.ParseFormula(formula, row, column, isR1C1)
        End Function

        Public Function EvaluateExpression(row As Integer, column As Integer, expression As Expression) As Object
            If expression Is Nothing Then Return Nothing
            Return CalcEngineHost.EvaluateExpression(expression, row, column, If(CType(owner, ICalcSource), New ModelCalcSource(Me)))
        End Function

        Private ReadOnly lastResults As New Dictionary(Of Long, Object)
        Private recalculating As Boolean

        ''' <summary>Recomputes every formula cell and raises Changed (CellsUpdated) for each cell whose result changed.</summary>
        Public Sub RecalculateAll()
            CalcCache.invalidate()
            If owner IsNot Nothing Then owner.invalidateView()
            If recalculating Then Return
            recalculating = True
            Try
                Dim keys As New HashSet(Of Long)(formulas.Keys)
                For Each rowFormula In rowFormulas.Keys
                    If rowFormula < 0 OrElse rowFormula >= _rowCount Then Continue For
                    For c = 0 To _columnCount - 1
                        keys.Add(CellKey.make(rowFormula, c))
                    Next
                Next
                For Each k In lastResults.Keys.Where(Function(x) Not keys.Contains(x)).ToList()
                    lastResults.Remove(k)
                Next
                Dim changedCells As New List(Of Long)
                For Each k In keys.OrderBy(Function(x) x)
                    Dim v = evaluateCell(CellKey.rowOf(k), CellKey.columnOf(k))
                    Dim old As Object = Nothing
                    If Not lastResults.TryGetValue(k, old) OrElse Not Object.Equals(old, v) Then changedCells.Add(k)
                    lastResults(k) = v
                Next
                For Each k In changedCells
                    OnChanged(New SheetDataModelEventArgs(SheetDataModelEventType.CellsUpdated, CellKey.rowOf(k), CellKey.columnOf(k), 1, 1))
                Next
            Finally
                recalculating = False
            End Try
        End Sub

        ''' <summary>Evaluated value for the calc engine: the formula result when the cell has one, else the stored value.</summary>
        Friend Function getCalcValue(row As Integer, column As Integer, source As ICalcSource, r1c1 As Boolean, stored As Func(Of Integer, Integer, Object)) As Object
            Dim f = GetFormula(row, column)
            If String.IsNullOrEmpty(f) Then Return stored(row, column)
            Return CalcCache.evaluate(Me, row, column, Function() CalcEngineHost.Evaluate(f, row, column, r1c1, source))
        End Function

        Friend Sub insertRowsCore(at As Integer, count As Integer)
            Dim m = CellKey.insertMap(at, count, True)
            CellKey.remap(values, m) : CellKey.remap(formulas, m)
            Dim rf = rowFormulas.ToList() : rowFormulas.Clear()
            For Each kv In rf
                rowFormulas(If(kv.Key >= at, kv.Key + count, kv.Key)) = kv.Value
            Next
            _rowCount += count
            CalcCache.invalidate()
        End Sub

        Friend Sub removeRowsCore(at As Integer, count As Integer)
            Dim m = CellKey.removeMap(at, count, True)
            CellKey.remap(values, m) : CellKey.remap(formulas, m)
            Dim rf = rowFormulas.ToList() : rowFormulas.Clear()
            For Each kv In rf
                If kv.Key < at Then
                    rowFormulas(kv.Key) = kv.Value
                ElseIf kv.Key >= at + count Then
                    rowFormulas(kv.Key - count) = kv.Value
                End If
            Next
            _rowCount = Math.Max(0, _rowCount - Math.Max(0, Math.Min(count, _rowCount - at)))
            CalcCache.invalidate()
        End Sub

        Friend Sub insertColumnsCore(at As Integer, count As Integer)
            Dim m = CellKey.insertMap(at, count, False)
            CellKey.remap(values, m) : CellKey.remap(formulas, m)
            _columnCount += count
            CalcCache.invalidate()
        End Sub

        Friend Sub removeColumnsCore(at As Integer, count As Integer)
            Dim m = CellKey.removeMap(at, count, False)
            CellKey.remap(values, m) : CellKey.remap(formulas, m)
            _columnCount = Math.Max(0, _columnCount - Math.Max(0, Math.Min(count, _columnCount - at)))
            CalcCache.invalidate()
        End Sub

        Friend Sub moveRowsCore(from As Integer, [to] As Integer, count As Integer)
            Dim m = CellKey.moveMap(from, [to], count, True)
            CellKey.remap(values, m) : CellKey.remap(formulas, m)
            Dim rf = rowFormulas.ToList() : rowFormulas.Clear()
            For Each kv In rf
                rowFormulas(m(kv.Key, 0).Value.X) = kv.Value
            Next
            CalcCache.invalidate()
        End Sub

        ''' <summary>Calc source for a model not attached to a sheet.</summary>
        Private Class ModelCalcSource
            Implements ICalcSource
            Private ReadOnly model As DefaultSheetDataModel
            Sub New(model As DefaultSheetDataModel)
                Me.model = model
            End Sub
            Public Function GetCalcValue(sheetName As String, row As Integer, column As Integer) As Object Implements ICalcSource.GetCalcValue
                Return model.getCalcValue(row, column, Me, model.isR1C1, AddressOf model.getStoredValue)
            End Function
            Public Function GetCalcRowCount(sheetName As String) As Integer Implements ICalcSource.GetCalcRowCount
                Return model.RowCount
            End Function
            Public Function GetCalcColumnCount(sheetName As String) As Integer Implements ICalcSource.GetCalcColumnCount
                Return model.ColumnCount
            End Function
            Public Function GetCustomFunction(name As String) As FunctionInfo Implements ICalcSource.GetCustomFunction
                Return Nothing
            End Function
        End Class
    End Class

    ''' <summary>Formula results memoised within one top-level evaluation (so bound or external values are read fresh each time), plus the guard against circular references.</summary>
    Friend Module CalcCache
        Private ReadOnly results As New Dictionary(Of Tuple(Of Object, Integer, Integer), Object)
        Private ReadOnly busy As New HashSet(Of Tuple(Of Object, Integer, Integer))

        Friend Sub invalidate()
            results.Clear()
        End Sub

        Friend Function evaluate(owner As Object, row As Integer, column As Integer, compute As Func(Of Object)) As Object
            Dim key = Tuple.Create(owner, row, column)
            If busy.Count = 0 Then results.Clear()
            Dim v As Object = Nothing
            If results.TryGetValue(key, v) Then Return v
            If busy.Contains(key) Then Return CalcError.Reference
            busy.Add(key)
            Try
                v = compute()
            Catch ex As Exception
                v = CalcError.Value
            Finally
                busy.Remove(key)
            End Try
            results(key) = v
            Return v
        End Function
    End Module
End Namespace

Namespace GrapeCity.CalcEngine
    Public Class RangeReference
        Public Sub New(row As Integer, column As Integer, row2 As Integer, column2 As Integer)
            Me.Row = row : Me.Column = column : Me.Row2 = row2 : Me.Column2 = column2
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property Row2 As Integer
        Public ReadOnly Property Column2 As Integer
    End Class
End Namespace
