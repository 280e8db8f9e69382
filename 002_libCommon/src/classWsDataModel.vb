' Backs a worksheet's Spread sheet with a data model whose GetValue returns the worksheet's
' classWsCell objects rather than raw values, while getCellValue and setCellValue reach the stored
' values. Assigning the worksheet installs the model on its sheet and registers the NULL and NIL
' custom functions. Edits raised through the Changed event are copied back to the worksheet with
' addOrUpdate unless updateSuspended is set; clearIt and refreshCellValues set it for their bulk
' writes. refreshCellValues loads values from the worksheet, recalculates, and then pins cells
' whose stored value disagrees with their row formula. updateCell writes one cell back on the same
' terms.
Imports FarPoint.CalcEngine
Imports FarPoint.Win.Spread.Model

Public Class classWsDataModel

    Inherits DefaultSheetDataModel

    ''' <summary>
    ''' While True, dataModel_Changed ignores every event, so bulk writes are not pushed back to the
    ''' worksheet one cell at a time.
    ''' </summary>
    Private updateSuspended As Boolean

    ''' <summary>
    ''' The constructor runs this setter before any cell access, because GetValue and the Changed
    ''' handler both go through worksheet.
    ''' </summary>
    Public Property worksheet As classWorksheet
        Set(value As classWorksheet)
            _worksheet = value
            worksheet.ws.Models.Data = Me

            worksheet.ws.AddCustomFunction(New classNullFunction)
            worksheet.ws.AddCustomFunction(New classNilFunction)

        End Set
        Get
            Return _worksheet
        End Get
    End Property
    Private _worksheet As classWorksheet

    Sub New(worksheet As classWorksheet)
        MyBase.New
        Me.worksheet = worksheet
    End Sub

    ''' <summary>
    ''' This is a single flag, not a counter, so one resumeUpdate ends every earlier suspend.
    ''' </summary>
    Public Sub suspendUpdate()
        Me.updateSuspended = True
    End Sub

    Public Sub resumeUpdate()
        Me.updateSuspended = False
    End Sub

    ''' <summary>
    ''' Clears every cell with suspension on, so the worksheet is not told about the cleared cells;
    ''' afterwards updateSuspended is False whatever it was before.
    ''' </summary>
    Public Sub clearIt()
        Me.updateSuspended = True
        Clear(0, 0, Me.RowCount, Me.ColumnCount)
        Me.updateSuspended = False
    End Sub

    ''' <summary>
    ''' A row counts as calculated when its row-level formula is not empty.
    ''' </summary>
    Private Function isCalculated(rowIndex As Integer) As Boolean
        Return Not Me.worksheet.ws.Rows.Item(rowIndex).Formula = ""

    End Function
    '============================================================= VALUES
    Public Overloads Function getCellValue(row As Integer, column As Integer) As Object
        Return MyBase.GetValue(row, column)

    End Function
    Public Overloads Sub setCellValue(row As Integer, column As Integer, value As Object)
        MyBase.SetValue(row, column, value)

    End Sub
    ''' <summary>
    ''' Passes False to worksheet.getValue, where refreshCellValues passes True; callers cast the
    ''' result to classWsCell.
    ''' </summary>
    Public Overrides Function GetValue(row As Integer, column As Integer) As Object
        Return Me.worksheet.getValue(row, column, False)

    End Function

    Public Overrides Sub SetValue(row As Integer, column As Integer, value As Object)
        MyBase.SetValue(row, column, value)

    End Sub
    '============================================================= VALUES

    Private Sub dataModel_Changed(sender As Object, e As SheetDataModelEventArgs) Handles MyBase.Changed

        ' Only CellsUpdated events are forwarded. Each cell in the normalized range is read as a
        ' classWsCell and saved with addOrUpdate.
        If updateSuspended Then
            Exit Sub

        ElseIf e.Type = SheetDataModelEventType.CellsUpdated Then
            'UPDATE
            Dim cr = New CellRange(e.Row, e.Column, e.RowCount, e.ColumnCount)
            moduleWbGeneral.normalize(Me.worksheet.ws, cr)
            For r = cr.Row To cr.Row + cr.RowCount - 1
                For c = cr.Column To cr.Column + cr.ColumnCount - 1
                    Dim cell = CType(GetValue(r, c), classWsCell)
                    Me.worksheet.addOrUpdate(cell)

                Next

            Next

        End If

    End Sub

    ''' <summary>
    ''' invalidateFlag is only ever set to True here, so the caller must reset it. It ends True when
    ''' a formula was written or when value already matched the cell.
    ''' </summary>
    Public Sub updateCell(rowIndex As Integer, columnIndex As Integer, value As Object, ByRef invalidateFlag As Boolean)
        Dim wsCell = CType(GetValue(rowIndex, columnIndex), classWsCell)

        ' value decides only whether anything is written; what gets written comes from the cell's
        ' own state.
        If Not Object.Equals(wsCell.cellValue, value) Then
            ' On a calculated axis the cell's state becomes a formula: NIL(), NULL(), or the
            ' forced value as literal text, so a forced 10 gives the formula 10. Any other state
            ' writes a Nothing formula.
            If wsCell.dominantWsAxis.isCalculated Then
                Dim formula As String = Nothing
                If wsCell.isNil Then
                    formula = "NIL()"
                ElseIf wsCell.isNull Then
                    formula = "NULL()"
                ElseIf wsCell.isForced Then
                    formula = CStr(wsCell.cellValue)
                End If
                Me.SetFormula(rowIndex, columnIndex, formula)
                wsCell.dominantWsAxis.worksheet.ws.Cells(rowIndex, columnIndex).Invalidate()
                invalidateFlag = True
            Else
                ' Non-calculated cells receive their own cellValue as a plain value.
                SetValue(rowIndex, columnIndex, wsCell.cellValue)
                Console.WriteLine("updateCell Value rowIndex:{0} columnIndex:{1} value:{2}", rowIndex, columnIndex, value)
            End If
        Else
            'flag to update bc set by CE
            invalidateFlag = True
        End If

    End Sub
    ' refresh values 
    Public Sub refreshCellValues(Optional cellRange As CellRange = Nothing)

        ' Suspends events so the Clear and SetArray below do not echo back through addOrUpdate.
        Me.updateSuspended = True

        normalize(Me.worksheet.ws, cellRange)
        ' The offsets map sheet positions into the zero-based arrays; for example, with a range
        ' starting at row 5, column 2, cell (7,3) is stored at (2,1).
        Dim rowOffset = cellRange.Row
        Dim columnOffset = cellRange.Column

        'clear
        Clear(cellRange.Row, cellRange.Column, cellRange.RowCount, cellRange.ColumnCount)

        'get values 
        Dim value(cellRange.RowCount - 1, cellRange.ColumnCount - 1) As Object
        ' Calculated cells are held back so the sheet formulas compute them; their slots in value
        ' stay Nothing.
        Dim cellsCalculated(cellRange.RowCount - 1, cellRange.ColumnCount - 1) As classWsCell

        For rowIndex As Integer = cellRange.Row To cellRange.Row + cellRange.RowCount - 1
            For columnIndex = cellRange.Column To cellRange.Column + cellRange.ColumnCount - 1
                Dim cell = Me.worksheet.getValue(rowIndex, columnIndex, True)

                If (cell.dominantWSAxis.isCalculated) Then
                    cellsCalculated(rowIndex - rowOffset, columnIndex - columnOffset) = cell

                Else
                    value(rowIndex - rowOffset, columnIndex - columnOffset) = cell.cellValue

                End If

            Next
        Next

        'set values 
        Me.worksheet.ws.SetArray(cellRange.Row, cellRange.Column, value)

        ' recalc values
        Me.worksheet.ws.RecalculateAll()

        'get raw results of formula
        For rowIndex As Integer = cellRange.Row To cellRange.Row + cellRange.RowCount - 1
            ' Only rows with a row formula are revisited after the recalculation.
            If isCalculated(rowIndex) Then
                'rowcalculated

                For columnIndex As Integer = cellRange.Column To cellRange.Column + cellRange.ColumnCount - 1
                    'normalise formula

                    Dim cell = cellsCalculated(rowIndex - cellRange.Row, columnIndex - cellRange.Column)
                    ' Nil and null cells are pinned with their marker formula and flagged forced
                    ' the first time, so later refreshes skip the addOrUpdate call.
                    If cell.isNil Then
                        Me.worksheet.ws.Cells.Item(rowIndex, columnIndex).Formula = "NIL()"

                        If Not cell.isForced Then
                            'update state of cell on first update only
                            cell.isForced = True
                            Me.worksheet.addOrUpdate(cell)
                        End If

                    ElseIf cell.isNull Then
                        Me.worksheet.ws.Cells.Item(rowIndex, columnIndex).Formula = "NULL()"

                        If Not cell.isForced Then
                            'update state of cell on first update only
                            cell.isForced = True
                            Me.worksheet.addOrUpdate(cell)
                        End If

                    Else
                        ' Other cells keep the row formula unless its result differs from the
                        ' stored value. For example, a stored 10 against an evaluated 12 writes
                        ' the literal formula 10 and marks the cell forced. Both values must
                        ' convert with CDec.
                        Dim valueEvaluted = Me.evaluateFormula(rowIndex, columnIndex)

                        If Not (CDec(cell.cellValue) = CDec(valueEvaluted)) Then
                            Me.worksheet.ws.Cells.Item(rowIndex, columnIndex).Formula = CStr(cell.cellValue)

                            'update state of cell on first update only
                            If Not cell.isForced Then
                                cell.isForced = True
                                Me.worksheet.addOrUpdate(cell)
                            End If
                        End If
                    End If

                Next

            End If

        Next

        Me.updateSuspended = False

    End Sub

    ''' <summary>
    ''' Parses the cell's current formula text on every call and evaluates it at the cell's own
    ''' position.
    ''' </summary>
    Public Function evaluateFormula(rowIndex As Integer, columnIndex As Integer) As Object
        Dim formula = GetFormula(rowIndex, columnIndex)
        Dim expression = ParseFormula(rowIndex, columnIndex, formula)
        Return EvaluateExpression(rowIndex, columnIndex, expression)

    End Function

End Class
