' Lets the user build a row's formula as a signed sum of other rows, using the keyboard and clicks
' on row-header images. The arguments live in dicArguments, keyed by each row's formulaObject with
' a weight of +1 or -1. Both output strings are regenerated from it: the formula as R1C1-style row
' references and the calculation as {key} tokens. Setting resultWsRow parses that row's formula
' into the dictionary and records a restore point for cancel. Each edit pushes the weights onto
' every row for header drawing and writes both strings back to the rows that share the result's
' formulaObject. The spread's input handlers are bound only while the workbook is in settings or
' formula mode.
Imports FarPoint.Win
Imports FarPoint.Win.Spread

Public Class classWsFormulaHelper
    Public Class classInfo
        Public Enum enumOver
            plus = 1
            equals = 2
            [nothing] = 0
            minus = -1
        End Enum

        Public rowIndex As Integer
        Public wsRow As classWsRow
        Public point As Point
        Public rectangle As Rectangle
        Public imageRectangle As Rectangle
        Public isInImage As Boolean = False

        ''' <summary>
        ''' Hit-tests the point against the spread and succeeds only on a row header with a valid
        ''' row. It then fills in the header rectangle, the row's classWsRow (stored as the header
        ''' cell value), the image rectangle and whether the point falls inside that image. On
        ''' failure, info is left as passed in.
        ''' </summary>
        Public Shared Function tryGet(ByRef info As classWsFormulaHelper.classInfo, ws As SheetView, point As Point) As Boolean
            Dim fp As FpSpread = ws.FpSpread
            Dim hit As HitTestInformation
            Dim hti As New HeaderHitTestInformation
            hit = fp.HitTest(point.X, point.Y)
            hti = hit.HeaderInfo
            Dim result As Boolean = False
            If hit.Type = HitTestType.RowHeader Then
                info = New classWsFormulaHelper.classInfo
                info.rowIndex = hti.Row
                If info.rowIndex > -1 Then
                    info.rectangle = fp.GetRootWorkbook.GetRowHeaderCellRectangle(hit.RowViewport, info.rowIndex, 0)
                    info.wsRow = ws.RowHeader.Cells(info.rowIndex, 0).Value
                    ' The default image size is zoomed in twips and then converted to pixels, so
                    ' the hit area matches the drawn image at any zoom factor.
                    Dim defaultSmallImageSizeInPixels As Size = twipsToPixels(zoomSize(defaultSmallImageSizeInTwips, ws.ZoomFactor))
                    info.imageRectangle = classWsRowHeaderRenderer.getImageRectangle(info.wsRow, defaultSmallImageSizeInPixels, info.rectangle)
                    info.isInImage = info.imageRectangle.Contains(point)

                    result = True
                End If
            End If
            Return result
        End Function

        Public Class classItem
            Public index As Integer
            Public weight As Integer
        End Class
    End Class ' classInfo


    Private WithEvents workbook As classWorkbook
    ''' <summary>
    ''' WithEvents, so assigning this field moves the key and mouse handlers to the new spread, and
    ''' assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents wb As FpSpread
    Private _worksheet As classWorksheet
    Private _resultWsRow As classWsRow
    ''' <summary>
    ''' The calculation captured when the formula or calculation was last set; cancel compares
    ''' against it and restores it.
    ''' </summary>
    Private oldCalculation As String
    ''' <summary>
    ''' The header row pressed on mouse down, or -1; mouse up acts only when released over the image
    ''' of this same row.
    ''' </summary>
    Private argumentRowIndex As Integer
    Private originalCursor As Cursor

    ''' <summary>
    ''' Maps formulaObject to weight 1 or -1; a weight of 0 is expressed by removing the key. It
    ''' stays Nothing until a formula or calculation is set. Terms are emitted in the dictionary's
    ''' enumeration order, not in row order.
    ''' </summary>
    Private dicArguments As Concurrent.ConcurrentDictionary(Of Object, Integer)

    Public Property worksheet As classWorksheet
        Set(value As classWorksheet)
            _worksheet = value
        End Set
        Get
            Return _worksheet
        End Get
    End Property
    ''' <summary>
    ''' Stores the row first, because the formula setter below parses its formula against it and
    ''' records the restore point.
    ''' </summary>
    Public Property resultWsRow As classWsRow
        Set(value As classWsRow)
            _resultWsRow = value
            formula = _resultWsRow.formula
        End Set
        Get
            Return _resultWsRow
        End Get
    End Property

    Public Property formula As String
        Set(value As String)
            ' Rebuild the arguments before reading the calculation, so the restore point reflects
            ' the parsed formula.
            setFormula(value)
            oldCalculation = getCalculation()
        End Set
        Get
            Return getFormula()
        End Get
    End Property

    Public Property calculation As String
        Set(value As String)
            ' Records the string as given, before parsing, so cancel restores exactly it even if
            ' some tokens match no row.
            oldCalculation = value
            setCalculation(value)
        End Set
        Get
            Return getCalculation()
        End Get
    End Property


    Public Sub New(workbook As classWorkbook)
        Me.workbook = workbook
        ' Passing the property ByRef makes VB write the result back through the worksheet setter.
        workbook.tryGetActiveWorksheet(worksheet)
    End Sub

    ''' <summary>
    ''' Resolves each argument to its current row position. Keys A at index 2 with weight 1 and B at
    ''' index 4 with weight -1 give "+R3C-R5C". With no resolvable arguments, the result is "+0",
    ''' never an empty string.
    ''' </summary>
    Private Function getFormula() As String
        Dim result As String = ""
        Dim rowIndex As Integer = 0
        Dim wsRows As classWsRow() = worksheet.getWsRows
        For Each kvp As KeyValuePair(Of Object, Integer) In dicArguments
            If tryGetFirstRowIndex(rowIndex, kvp.Key, wsRows) Then
                Dim rowPart As String
                rowPart = "R" & (rowIndex + 1).ToString & "C"
                If kvp.Value = 1 Then
                    result &= "+" & rowPart
                ElseIf kvp.Value = -1 Then
                    result &= "-" & rowPart
                End If
            End If
        Next
        If String.IsNullOrEmpty(result) Then result = "+0"
        Return result
    End Function
    ''' <summary>
    ''' The For variable is the ByRef rowIndex itself, so on success it holds the first matching
    ''' index. This assumes wsRows covers at least RowCount rows.
    ''' </summary>
    Private Function tryGetFirstRowIndex(ByRef rowIndex As Integer, formulaObject As Object, wsRows As classWsRow()) As Boolean
        For rowIndex = 0 To worksheet.ws.RowCount - 1
            If Object.Equals(wsRows(rowIndex).formulaObject, formulaObject) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub setFormula(formula As String)
        Dim wsRow As classWsRow = Nothing
        Dim sdm As classWsDataModel = worksheet.ws.Models.Data
        ' Replaces rather than clears the dictionary, so every argument comes only from the new
        ' formula.
        dicArguments = New Concurrent.ConcurrentDictionary(Of Object, Integer)
        Dim parsedFormula As List(Of Tuple(Of Integer, Integer)) = parseFormula(sdm, formula)
        For Each item As Tuple(Of Integer, Integer) In parsedFormula
            If worksheet.tryGetWsRow(wsRow, item.Item1) Then
                ' A row referenced twice keeps its last weight: "R2C-R2C" stores -1. References to
                ' rows that do not exist are skipped.
                dicArguments.Item(wsRow.formulaObject) = item.Item2
            End If
        Next
        refreshwsRowWeights()
    End Sub

    ''' <summary>
    ''' Returns one (row, weight) pair per cell reference, with the formula parsed relative to the
    ''' given cell. A formula that does not parse yields an empty list.
    ''' </summary>
    Public Shared Function parseFormula(dm As classWsDataModel, formula As String, Optional rowIndex As Integer = 0, Optional columnIndex As Integer = 0) As List(Of Tuple(Of Integer, Integer))
        Dim calculationExpression As FarPoint.CalcEngine.Expression = dm.ParseFormula(rowIndex, columnIndex, formula)
        Dim result As New List(Of Tuple(Of Integer, Integer))
        If Not IsNothing(calculationExpression) Then
            parseFormula(result, calculationExpression, 1)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Signs do not compose: each operator sets its operand's weight outright instead of
    ''' multiplying the inherited one. The left operand of a binary + or - always gets 1.
    ''' "R1C+R3C-R5C" parses as (R1C+R3C)-R5C, giving R1C and R3C weight 1 and R5C weight -1. Any
    ''' operator other than + or - throws.
    ''' </summary>
    Private Shared Sub parseFormula(ByRef l As List(Of Tuple(Of Integer, Integer)), expression As FarPoint.CalcEngine.Expression, Optional weight As Integer = 0)
        Select Case expression.GetType
            Case GetType(FarPoint.CalcEngine.BinaryOperatorExpression)
                Dim e As FarPoint.CalcEngine.BinaryOperatorExpression = expression
                Select Case e.Operator.Name
                    Case "+"
                        weight = 1
                    Case "-"
                        weight = -1
                    Case Else
                        Throw New Exception("operator")
                End Select
                parseFormula(l, e.Arg0, 1)
                parseFormula(l, e.Arg1, weight)
            Case GetType(FarPoint.CalcEngine.ConstantExpression)
            ' Constants, names, functions, ranges, parenthesized groups and the other listed kinds
            ' add nothing, so cell references inside them are not collected.
            Case GetType(FarPoint.CalcEngine.ExternalNameExpression)
            Case GetType(FarPoint.CalcEngine.ExternalReferenceExpression)
            Case GetType(FarPoint.CalcEngine.FunctionExpression)
            Case GetType(FarPoint.CalcEngine.MultiRangeExpression)
            Case GetType(FarPoint.CalcEngine.NameExpression)
            Case GetType(FarPoint.CalcEngine.ParenthesesExpression)
            Case GetType(FarPoint.CalcEngine.ReferenceExpression)
            Case GetType(FarPoint.CalcEngine.TableReferenceExpression)
            Case GetType(FarPoint.CalcEngine.UnaryOperatorExpression)
                Dim e As FarPoint.CalcEngine.UnaryOperatorExpression = expression
                Select Case e.Operator.Name
                    Case "+"
                        weight = 1
                    Case "-"
                        weight = -1
                    Case Else
                        Throw New Exception("operator")
                End Select
                parseFormula(l, e.Arg, weight)
            ' Only the row is kept; the column of the reference is ignored.
            Case GetType(FarPoint.CalcEngine.CellExpression)
                Dim cellExpression As FarPoint.CalcEngine.CellExpression = expression
                l.Add(New Tuple(Of Integer, Integer)(cellExpression.Row, weight))
        End Select
    End Sub

    ''' <summary>
    ''' Writes both strings to every row whose formulaObject equals the result's, since several rows
    ''' may share one.
    ''' </summary>
    Private Sub loadFormula()
        Dim wsRow As classWsRow = Nothing
        Dim formulaString As String = getFormula()
        Dim calculationString As String = getCalculation()
        For i As Integer = 0 To worksheet.ws.RowCount - 1
            If worksheet.tryGetWsRow(wsRow, i) AndAlso Object.Equals(wsRow.formulaObject, resultWsRow.formulaObject) Then
                wsRow.formula = formulaString
                wsRow.calculation = calculationString
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds position-independent tokens from formulaObject.ToString, so keys A (+1) and B (-1)
    ''' give "+{A}-{B}". An empty result becomes Nothing, so "no arguments" compares equal to a
    ''' Nothing restore point in cancel.
    ''' </summary>
    Public Function getCalculation() As String
        Dim result As String = ""
        Dim wsRows As classWsRow() = worksheet.getWsRows
        Dim wsRow As classWsRow = Nothing
        For Each kvp As KeyValuePair(Of Object, Integer) In dicArguments
            If tryGetFirstWsRow(wsRow, kvp.Key, wsRows) Then
                Dim rowPart As String = "{" & wsRow.formulaObject.ToString & "}"
                If kvp.Value = 1 Then
                    result &= "+" & rowPart
                ElseIf kvp.Value = -1 Then
                    result &= "-" & rowPart
                End If
            End If
        Next
        If String.IsNullOrEmpty(result) Then result = Nothing
        Return result
    End Function
    ''' <summary>
    ''' Same search as tryGetFirstRowIndex, but it returns the matching row object instead of its
    ''' index.
    ''' </summary>
    Private Function tryGetFirstWsRow(ByRef wsRow As classWsRow, formulaObject As Object, wsRows As classWsRow()) As Boolean
        For rowIndex As Integer = 0 To worksheet.ws.RowCount - 1
            If Object.Equals(wsRows(rowIndex).formulaObject, formulaObject) Then
                wsRow = wsRows(rowIndex)
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub setCalculation(calculation As String)
        Dim wsRows As classWsRow() = worksheet.getWsRows
        dicArguments = New Concurrent.ConcurrentDictionary(Of Object, Integer)
        For Each kvp As Tuple(Of String, Integer) In parseCalculation(calculation)
            For Each wsRow As classWsRow In wsRows
                ' Matches by the key's text. Every row whose text matches is added, so rows
                ' sharing a key collapse into one entry, and tokens that name no row are dropped.
                If Object.Equals(wsRow.formulaObject.ToString, kvp.Item1) Then
                    dicArguments.Item(wsRow.formulaObject) = kvp.Item2
                End If
            Next
        Next
        refreshwsRowWeights()
    End Sub

    ''' <summary>
    ''' A + or - outside braces sets the sign for the following tokens; the sign starts at 1 and
    ''' persists until changed. Text inside braces is taken literally, and other characters outside
    ''' braces are ignored. "+{a}-{b}{c}" gives (a,1), (b,-1), (c,-1). An unterminated final token
    ''' is discarded, and Nothing gives an empty list.
    ''' </summary>
    Private Shared Function parseCalculation(calculation As String) As List(Of Tuple(Of String, Integer))
        Dim result As New List(Of Tuple(Of String, Integer))
        Dim weight As Integer = 1
        Dim item As String = ""
        Dim inItem As Boolean = False
        If calculation Is Nothing Then Return result
        For Each c As Char In calculation.ToCharArray
            If inItem Then
                Select Case c
                    Case "}"
                        inItem = False
                        result.Add(New Tuple(Of String, Integer)(item, weight))
                        item = ""
                    Case Else
                        item &= c
                End Select
            Else
                Select Case c
                    Case "+"
                        weight = 1
                    Case "-"
                        weight = -1
                    Case "{"
                        inItem = True
                End Select
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Copies the weights onto every row, with 0 for rows that are not arguments. It then
    ''' invalidates the header column so the renderer redraws the markers.
    ''' </summary>
    Private Sub refreshwsRowWeights()
        Dim weight As Integer = 0
        For i As Integer = 0 To worksheet.ws.RowCount - 1
            Dim wsRow As classWsRow = worksheet.ws.RowHeader.Cells(i, 0).Value
            If dicArguments.TryGetValue(wsRow.formulaObject, weight) Then
                wsRow.weight = weight
            Else
                wsRow.weight = 0
            End If
        Next
        worksheet.ws.RowHeader.Columns(0).Invalidate()
    End Sub

    ''' <summary>
    ''' Writes only the formula string to the matching rows and leaves their calculation unchanged.
    ''' </summary>
    Private Sub refreshworksheetFormula()
        Dim formula As String = getFormula()
        For Each wsRow As classWsRow In worksheet.getWsRows
            If Object.Equals(wsRow.formulaObject, resultWsRow.formulaObject) Then
                wsRow.formula = formula
            End If
        Next
    End Sub

    ''' <summary>
    ''' The result row can never be its own argument. Setting the same weight, or weight 0 on a row
    ''' that is absent, returns False and refreshes nothing. Weight 0 removes the key, and TryUpdate
    ''' replaces the value only if it still equals the value just read.
    ''' </summary>
    Public Function tryUpdate(wsRow As classWsRow, weight As Integer) As Boolean
        Dim result As Boolean = False
        If Object.Equals(wsRow.formulaObject, resultWsRow.formulaObject) Then Return False
        If dicArguments.ContainsKey(wsRow.formulaObject) Then
            Dim dicWeight As Integer = 0
            If dicArguments.TryGetValue(wsRow.formulaObject, dicWeight) AndAlso
               (dicWeight <> weight) Then
                If weight = 0 Then
                    result = dicArguments.TryRemove(wsRow.formulaObject, dicWeight)
                Else
                    result = dicArguments.TryUpdate(wsRow.formulaObject, weight, dicWeight)
                End If
            End If
        ElseIf weight <> 0 Then
            result = dicArguments.TryAdd(wsRow.formulaObject, weight)
        End If
        If result Then
            refreshwsRowWeights()
            refreshFormula()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Cycles a row from absent to +1, then to -1, then back to absent. A stored value other than
    ''' ±1 leaves newWeight at 0, which removes the row.
    ''' </summary>
    Public Function tryToggle(wsRow As classWsRow) As Boolean
        Dim result As Boolean = False
        If Not Object.Equals(wsRow.formulaObject, resultWsRow.formulaObject) Then
            Dim newWeight As Integer
            If dicArguments.ContainsKey(wsRow.formulaObject) Then
                Dim dicWeight As Integer = 0
                If dicArguments.TryGetValue(wsRow.formulaObject, dicWeight) Then
                    If dicWeight = 1 Then
                        newWeight = -1
                    ElseIf dicWeight = -1 Then
                        newWeight = 0
                    End If
                End If
                If newWeight = 0 Then
                    result = dicArguments.TryRemove(wsRow.formulaObject, dicWeight)
                Else
                    result = dicArguments.TryUpdate(wsRow.formulaObject, newWeight, dicWeight)
                End If
            Else
                newWeight = 1
                result = dicArguments.TryAdd(wsRow.formulaObject, newWeight)
            End If
            If result Then
                refreshwsRowWeights()
                refreshFormula()
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' If nothing changed since the restore point, this leaves formula mode for settings. Otherwise
    ''' it restores the saved calculation and writes it back while staying in formula mode, so a
    ''' second Escape exits.
    ''' </summary>
    Public Sub cancel()
        Dim formula As String = getFormula()
        Dim calculation As String = getCalculation()
        If Object.Equals(oldCalculation, calculation) Then
            worksheet.workbook.wsMode = enumWsMode.settings
        Else
            Me.calculation = oldCalculation
            loadFormula()
        End If
    End Sub

    ''' <summary>
    ''' loadFormula regenerates both strings itself from the current arguments.
    ''' </summary>
    Private Sub refreshFormula()
        Dim formula As String = getFormula()
        loadFormula()
    End Sub

    ''' <summary>
    ''' In formula mode, Escape cancels and Enter returns to settings while keeping the edits. The
    ''' other keys act on the selected row, without modifiers except Shift for the plus/equals key:
    ''' plus adds +1, minus sets -1, Delete removes and Space cycles. In settings mode, the
    ''' unshifted plus/equals key switches to formula mode.
    ''' </summary>
    Private Sub wb_keydown(sender As Object, e As KeyEventArgs) Handles wb.KeyDown
        If workbook.wsMode = enumWsMode.formula Then
            Dim wsRow As classWsRow = Nothing

            Select Case e.KeyCode
                Case Keys.Escape
                    cancel()
                Case Keys.Enter
                    worksheet.workbook.wsMode = enumWsMode.settings
                Case Keys.Add
                    If e.Modifiers = 0 AndAlso worksheet.tryGetSelectedWsRow(wsRow) Then
                        tryUpdate(wsRow, 1)
                    End If
                Case Keys.Oemplus
                    If e.Modifiers = Keys.Shift AndAlso worksheet.tryGetSelectedWsRow(wsRow) Then
                        tryUpdate(wsRow, 1)
                    End If
                Case Keys.Subtract, Keys.OemMinus
                    If e.Modifiers = 0 AndAlso worksheet.tryGetSelectedWsRow(wsRow) Then
                        tryUpdate(wsRow, -1)
                    End If
                Case Keys.Delete
                    If e.Modifiers = 0 AndAlso worksheet.tryGetSelectedWsRow(wsRow) Then
                        tryUpdate(wsRow, 0)
                    End If
                Case Keys.Space
                    If e.Modifiers = 0 AndAlso worksheet.tryGetSelectedWsRow(wsRow) Then
                        tryToggle(wsRow)
                    End If
                Case Else
            End Select
        ElseIf workbook.wsMode = enumWsMode.settings Then
            Select Case e.KeyCode
                Case Keys.Oemplus
                    If e.Modifiers = 0 Then
                        workbook.wsMode = enumWsMode.formula
                    End If
            End Select
        End If
        Console.WriteLine("keycode:{0}", e.KeyCode)
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over a header image that can be clicked: a calculated row in settings
    ''' mode, or an allowed argument in formula mode. The swap goes through the spread's
    ''' ColumnResize cursor slot.
    ''' </summary>
    Private Sub wb_mouseMove(sender As Object, e As MouseEventArgs) Handles wb.MouseMove

        If Not IsNothing(worksheet) Then
            Dim currentCursor As Cursor = worksheet.ws.FpSpread.GetCursor(FarPoint.Win.Spread.CursorType.ColumnResize)
            ' Remember the last cursor that is not the hand, so it can be put back when the
            ' pointer leaves an image.
            If Not Object.Equals(currentCursor, cursorHandAction) Then originalCursor = currentCursor
            Dim defaultCursor As Cursor = originalCursor
            Dim c As Cursor = defaultCursor
            If workbook.wsMode = enumWsMode.settings Then
                Dim info As classWsFormulaHelper.classInfo = Nothing
                If classWsFormulaHelper.classInfo.tryGet(info, worksheet.ws, New Point(e.X, e.Y)) AndAlso
                   info.isInImage AndAlso
                   info.wsRow.isCalculated Then
                    c = cursorHandAction
                End If
            ElseIf workbook.wsMode = enumWsMode.formula Then
                Dim info As classWsFormulaHelper.classInfo = Nothing
                If classWsFormulaHelper.classInfo.tryGet(info, worksheet.ws, New Point(e.X, e.Y)) AndAlso
                   info.isInImage AndAlso
                   resultWsRow.canBeAnArgument(info.wsRow) Then
                    c = cursorHandAction
                End If
            End If
            If Not Object.Equals(currentCursor, c) Then
                worksheet.ws.FpSpread.SetCursor(FarPoint.Win.Spread.CursorType.ColumnResize, c)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Arms a click only when the press lands on the image of a numeric row in settings or formula
    ''' mode. The value is left unchanged if there is no active sheet.
    ''' </summary>
    Private Sub wb_mouseDown(sender As Object, e As MouseEventArgs) Handles wb.MouseDown
        If Not IsNothing(wb.ActiveSheet) Then
            If workbook.wsMode = enumWsMode.settings OrElse workbook.wsMode = enumWsMode.formula Then
                Dim info As classInfo = Nothing
                If classInfo.tryGet(info, worksheet.ws, New Point(e.X, e.Y)) AndAlso
                   info.isInImage AndAlso info.wsRow.isNumeric Then
                    argumentRowIndex = info.rowIndex
                Else
                    argumentRowIndex = -1
                End If
            Else
                argumentRowIndex = -1
            End If
        End If
    End Sub

    ''' <summary>
    ''' A click counts only when the release is on the same row's image that was pressed.
    ''' argumentRowIndex is not reset here, so it stays armed until the next mouse down.
    ''' </summary>
    Private Sub wb_mouseUp(sender As Object, e As MouseEventArgs) Handles wb.MouseUp
        If Not IsNothing(wb.ActiveSheet) Then
            Dim info As classInfo = Nothing
            If argumentRowIndex > -1 Then
                If classInfo.tryGet(info, worksheet.ws, New Point(e.X, e.Y)) Then
                    If info.isInImage AndAlso
                       info.rowIndex = argumentRowIndex Then
                        If worksheet.workbook.wsMode = enumWsMode.settings Then
                            If info.wsRow.isCalculated Then
                                ' Setting the result first loads its arguments, so the
                                ' formula-mode handlers start from that row's existing formula.
                                resultWsRow = info.wsRow
                                worksheet.workbook.wsMode = enumWsMode.formula
                            End If
                        ElseIf worksheet.workbook.wsMode = enumWsMode.formula Then
                            ' Clicking the result row's own image again ends editing; clicking any
                            ' other numeric row cycles its weight.
                            If Object.Equals(resultWsRow.formulaObject, info.wsRow.formulaObject) AndAlso
                               info.wsRow.isCalculated Then
                                worksheet.workbook.wsMode = enumWsMode.settings
                            ElseIf info.wsRow.isNumeric Then
                                tryToggle(info.wsRow)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub workbook_wsModeChanged(sender As Object, e As classWsModeChangedEventArgs) Handles workbook.wsModeChanged
        ' Binding the spread only in these two modes keeps the key and mouse handlers silent in
        ' every other mode.
        If e.newWsMode = enumWsMode.settings OrElse e.newWsMode = enumWsMode.formula Then
            wb = workbook.wb
        Else
            wb = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Follows the active worksheet so that all row lookups target the sheet being shown.
    ''' </summary>
    Private Sub workbook_activeWorksheetChanged(sender As Object, e As classWorksheet) Handles workbook.activeWorksheetChanged
        worksheet = e
    End Sub
End Class
