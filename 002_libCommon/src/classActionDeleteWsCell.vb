''' <summary>
''' Implements a Spread action that deletes the facts in the active sheet's selected cells. It first
''' scores the selection, then moves each unlocked cell one step along a delete cycle.
''' getCellTypeCount reads every selected cell through the sheet's classWsDataModel and tallies it
''' by state. PerformAction uses those tallies to decide whether the selection is mixed and whether
''' to ask the user to confirm. Cells on a calculated axis are changed by writing NULL() or NIL()
''' formulas or by clearing the formula, while other cells have their stored value replaced. The
''' sheet is recalculated whether the user confirms or cancels.
''' </summary>
Public Class classActionDeleteWsCell
    Inherits FarPoint.Win.Spread.Action

    ''' <summary>
    ''' Tallies of selected cells by state. total counts every cell in the ranges, while the other
    ''' fields count only cells that hold a value and are unlocked or included by the caller.
    ''' </summary>
    Public Structure structCellTypeCount
        Dim value As Integer
        Dim calc As Integer
        Dim calcNull As Integer
        Dim calcForced As Integer
        Dim nil As Integer
        Dim total As Integer
    End Structure

    ''' <summary>
    ''' Uses the same branch order as PerformAction: on a calculated axis forced wins over null and
    ''' null wins over nil, while elsewhere nil wins and null cells are counted only in total.
    ''' </summary>
    Public Shared Function getCellTypeCount(ByVal ws As FarPoint.Win.Spread.SheetView,
                                            Optional ByVal dm As classWsDataModel = Nothing, Optional ByVal selections() As FarPoint.Win.Spread.Model.CellRange = Nothing,
                                            Optional ByVal includeLockedCells As Boolean = False) As structCellTypeCount

        ' Without a model, the sheet's own data model is used, so it must be a classWsDataModel or
        ' the CType cast throws.
        If IsNothing(dm) Then
            dm = CType(ws.Models.Data, classWsDataModel)

        End If

        ' With no selections the whole sheet is scored as one range from (0,0) spanning RowCount
        ' by ColumnCount.
        If IsNothing(selections) Then
            ReDim selections(0)
            selections(0) = New FarPoint.Win.Spread.Model.CellRange(0, 0, ws.RowCount, ws.ColumnCount)

        End If

        Dim cellTypeCount As New structCellTypeCount
        Dim wsCells As New List(Of classWsCell)

        For Each selection In selections
            normalize(ws, selection)
            ' total comes from the area of the normalized range and includes locked and empty
            ' cells, so a 3x4 range adds 12.
            cellTypeCount.total = cellTypeCount.total + selection.RowCount * selection.ColumnCount

            For r = selection.Row To selection.Row + selection.RowCount - 1
                For c = selection.Column To selection.Column + selection.ColumnCount - 1
                    Dim wsCellTest = CType(dm.GetValue(r, c), classWsCell)

                    ' Cells whose cellValue is Nothing add to no tally except total.
                    If Not IsNothing(wsCellTest.cellValue) Then
                        If includeLockedCells OrElse Not wsCellTest.isLocked Then
                            If wsCellTest.dominantWsAxis.isCalculated Then
                                If wsCellTest.isForced Then
                                    cellTypeCount.calcForced = cellTypeCount.calcForced + 1
                                ElseIf wsCellTest.isNull Then
                                    cellTypeCount.calcNull = cellTypeCount.calcNull + 1
                                ElseIf wsCellTest.isNil Then
                                    cellTypeCount.nil = cellTypeCount.nil + 1
                                Else
                                    cellTypeCount.calc = cellTypeCount.calc + 1
                                End If
                            Else
                                If wsCellTest.isNil Then
                                    cellTypeCount.nil = cellTypeCount.nil + 1
                                ElseIf wsCellTest.isNull Then
                                    'dont delete NULLS
                                Else
                                    cellTypeCount.value = cellTypeCount.value + 1

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        Return cellTypeCount

    End Function

    ''' <summary>
    ''' True when at least two of the counts are non-zero. For example, (3,0,3,0)
    ''' gives True and (3,0,0,0) gives False.
    ''' </summary>
    Private Function isVaried(ParamArray vals() As Integer) As Boolean
        Return (From val In vals Where val > 0).Count > 1

    End Function

    ''' <summary>
    ''' Runs against the active sheet of the SpreadView that raised it; any other sender is ignored
    ''' and nothing is recalculated.
    ''' </summary>
    Public Overrides Sub PerformAction(ByVal sender As Object)

        If TypeOf sender Is FarPoint.Win.Spread.SpreadView Then
            Dim sv As FarPoint.Win.Spread.SpreadView = CType(sender, FarPoint.Win.Spread.SpreadView)
            Dim ws As FarPoint.Win.Spread.SheetView = sv.Sheets(sv.ActiveSheetIndex)
            Dim dm = CType(ws.Models.Data, classWsDataModel)
            Dim ranges() As FarPoint.Win.Spread.Model.CellRange = ws.GetSelections()

            Dim deleteMessageFlag As Boolean = True
            ' Counts are taken with locked cells excluded, which matches the isLocked check in the
            ' delete loop.
            Dim cellTypeCount = getCellTypeCount(ws, dm, ranges)

            ' calcNull is left out, so calculated nulls never make a selection mixed. For example,
            ' value=2 and calc=1 gives isMix True, so every calculated cell becomes NULL() and
            ' every other cell is emptied.
            Dim isMix As Boolean = isVaried(cellTypeCount.value, cellTypeCount.nil, cellTypeCount.calc, cellTypeCount.calcForced)
            ' Calculated nulls are not counted as deletions; with 0 or 1 cells no prompt appears
            ' and deleteMessageFlag stays True.
            Dim cellsToDelete As Integer = cellTypeCount.value + cellTypeCount.calc + cellTypeCount.calcForced + cellTypeCount.nil

            'msg if cells to delete > 1
            If cellsToDelete > 1 Then
                ' Cancel is the default button, so pressing Enter keeps the facts.
                deleteMessageFlag = DialogResult.OK = _messageBox.Show(cellsToDelete.ToString &
                                " facts will be deleted." & vbCrLf &
                                "OK to delete?", "Deleting Facts", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)

            End If

            'delete Selection
            If deleteMessageFlag = True Then

                'YES
                For Each selection In ranges
                    normalize(ws, selection)

                    For r = selection.Row To selection.Row + selection.RowCount - 1
                        For c = selection.Column To selection.Column + selection.ColumnCount - 1

                            Dim wsCellTest = CType(dm.GetValue(r, c), classWsCell)

                            ' Unlike the count, this loop does not skip cells whose cellValue is
                            ' Nothing.
                            If Not wsCellTest.isLocked Then
                                ' Repeated deletes move a calculated cell through a cycle: a plain
                                ' or forced value becomes NULL(), NULL() becomes NIL(), and NIL()
                                ' is cleared. A mixed selection sends every calculated cell
                                ' straight to NULL().
                                If wsCellTest.dominantWsAxis.isCalculated Then
                                    If isMix Then
                                        dm.SetFormula(r, c, "NULL()")
                                    ElseIf wsCellTest.isNil Then
                                        'delete NIL
                                        wsCellTest.isForced = False
                                        ' The cleared forced flag is saved to the worksheet before
                                        ' the cell's own formula is removed.
                                        wsCellTest.wsRow.worksheet.addOrUpdate(wsCellTest)
                                        dm.ClearFormulas(r, c, 1, 1)
                                    ElseIf wsCellTest.isNull Then
                                        dm.SetFormula(r, c, "NIL()")
                                    Else
                                        dm.SetFormula(r, c, "NULL()")
                                    End If
                                    Console.WriteLine("rowIndex:{0} columnIndex{1} formula:{2}", r, c, ws.Cells(r, c).Formula)

                                ElseIf isMix Then
                                    dm.SetValue(r, c, Nothing)

                                Else
                                    ' Non-calculated cells are emptied unless they are null and
                                    ' not nil, in which case they receive the CalcEngine
                                    ' not-available error value.
                                    If wsCellTest.isNil OrElse Not wsCellTest.isNull Then
                                        dm.SetValue(r, c, Nothing)
                                    ElseIf wsCellTest.isNull Then
                                        dm.SetValue(r, c, FarPoint.CalcEngine.CalcError.NotAvailable)
                                    End If

                                    Console.WriteLine("REMOVE rowIndex:{0} columnIndex{1} value:{2}", r, c, dm.getCellValue(r, c))

                                End If

                            End If

                        Next

                    Next

                Next

            Else
                'CANCEL Deleting ...

            End If

            ' Runs after both confirm and cancel, so formulas written above are evaluated before
            ' the action returns.
            dm.RecalculateAll()

        End If

    End Sub

End Class
