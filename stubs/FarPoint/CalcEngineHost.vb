' Stand-in for FarPoint Spread's calc engine (not the vendor's code), written from this project's calls: the entry points
' that this stand-in's SheetView and DefaultSheetDataModel use for Formula, ParseFormula, EvaluateExpression and
' RecalculateAll (002_libCommon classWsDataModel.evaluateFormula/refreshCellValues, classActionDeleteWsCell; 004_libInstance
' classWbContracts footer totals). The sheet supplies cell values, sizes and its custom functions through ICalcSource.

Namespace FarPoint.CalcEngine

    ''' <summary>What a sheet gives the engine.</summary>
    Public Interface ICalcSource
        ''' <summary>sheetName Nothing/"" = the current sheet; returns the evaluated value (Double, String, Boolean, CalcError, or Nothing for empty).</summary>
        Function GetCalcValue(sheetName As String, row As Integer, column As Integer) As Object
        Function GetCalcRowCount(sheetName As String) As Integer
        Function GetCalcColumnCount(sheetName As String) As Integer
        ''' <summary>The function registered under name (upper case, as parsed), or Nothing.</summary>
        Function GetCustomFunction(name As String) As FunctionInfo
    End Interface

    Public Module CalcEngineHost

        ''' <summary>
        ''' The expression tree of formula for the cell (baseRow, baseColumn), R1C1 or A1 style; Nothing for an empty
        ''' formula. A formula that cannot be read throws FormatException (as setting a bad formula does).
        ''' </summary>
        Public Function ParseFormula(formula As String, baseRow As Integer, baseColumn As Integer, r1c1 As Boolean) As Expression
            If String.IsNullOrWhiteSpace(formula) Then Return Nothing
            Return New CalcFormulaParser(formula, baseRow, baseColumn, r1c1).parse()
        End Function

        ''' <summary>
        ''' The value of expr for the cell (baseRow, baseColumn): Double, String, Boolean or CalcError; a formula that is
        ''' only a reference to an empty cell gives 0; Nothing for no expression.
        ''' </summary>
        Public Function EvaluateExpression(expr As Expression, baseRow As Integer, baseColumn As Integer, source As ICalcSource) As Object
            If expr Is Nothing Then Return Nothing
            Dim evaluator As New CalcEvaluator(baseRow, baseColumn, source)
            Dim result = evaluator.scalar(evaluator.evaluate(expr))
            Return If(result Is Nothing, CObj(0.0), result)
        End Function

        Public Function Evaluate(formula As String, baseRow As Integer, baseColumn As Integer, r1c1 As Boolean, source As ICalcSource) As Object
            Return EvaluateExpression(ParseFormula(formula, baseRow, baseColumn, r1c1), baseRow, baseColumn, source)
        End Function

    End Module

    ''' <summary>A reference resolved for one evaluation: a rectangle of one sheet.</summary>
    Friend NotInheritable Class CalcRange
        Friend sheetName As String
        Friend row, column, row2, column2 As Integer
    End Class

    Friend NotInheritable Class CalcEvaluator
        Private ReadOnly baseRow As Integer
        Private ReadOnly baseColumn As Integer
        Private ReadOnly source As ICalcSource

        Friend Sub New(baseRow As Integer, baseColumn As Integer, source As ICalcSource)
            Me.baseRow = baseRow
            Me.baseColumn = baseColumn
            Me.source = source
        End Sub

        ''' <summary>A value, a CalcError, or a CalcRange for a reference.</summary>
        Friend Function evaluate(expr As Expression) As Object
            Select Case True
                Case TypeOf expr Is ConstantExpression
                    Return DirectCast(expr, ConstantExpression).Value
                Case TypeOf expr Is ParenthesesExpression
                    Return evaluate(DirectCast(expr, ParenthesesExpression).Arg)
                Case TypeOf expr Is UnaryOperatorExpression
                    Dim u = DirectCast(expr, UnaryOperatorExpression)
                    Dim value = scalar(evaluate(u.Arg))
                    If u.Operator.Name = "+" Then Return If(value Is Nothing, CObj(0.0), value)
                    Dim number = CalcOperations.toNumber(value)
                    If TypeOf number Is CalcError Then Return number
                    Return -DirectCast(number, Double)
                Case TypeOf expr Is BinaryOperatorExpression
                    Dim b = DirectCast(expr, BinaryOperatorExpression)
                    Return binary(b.Operator.Name, scalar(evaluate(b.Arg0)), scalar(evaluate(b.Arg1)))
                Case TypeOf expr Is CellExpression, TypeOf expr Is ReferenceExpression
                    Return resolve(Nothing, expr)
                Case TypeOf expr Is ExternalReferenceExpression
                    Dim e = DirectCast(expr, ExternalReferenceExpression)
                    Return resolve(e.SheetName, e.Reference)
                Case TypeOf expr Is FunctionExpression
                    Return callFunction(DirectCast(expr, FunctionExpression))
                Case Else
                    Return CalcError.Name
            End Select
        End Function

        ''' <summary>A CalcRange becomes the value of its cell; a column or row range the cell in the base row or column.</summary>
        Friend Function scalar(value As Object) As Object
            Dim range = TryCast(value, CalcRange)
            If range Is Nothing Then Return value
            Dim row = range.row, column = range.column
            If range.row2 <> range.row Then
                If baseRow < range.row OrElse baseRow > range.row2 Then Return CalcError.Value
                row = baseRow
            End If
            If range.column2 <> range.column Then
                If baseColumn < range.column OrElse baseColumn > range.column2 Then Return CalcError.Value
                column = baseColumn
            End If
            Return source.GetCalcValue(range.sheetName, row, column)
        End Function

        ''' <summary>The rectangle a reference names for this base cell; #REF! when it falls before the first row or column.</summary>
        Private Function resolve(sheetName As String, expr As Expression) As Object
            Dim range As New CalcRange With {.sheetName = sheetName}
            Dim cell = TryCast(expr, CellExpression)
            If cell IsNot Nothing Then
                range.row = cell.rowCoordinate.resolve(baseRow)
                range.column = cell.columnCoordinate.resolve(baseColumn)
                range.row2 = range.row
                range.column2 = range.column
            Else
                Dim reference = DirectCast(expr, ReferenceExpression)
                If reference.allRows Then
                    range.row = 0
                    range.row2 = source.GetCalcRowCount(sheetName) - 1
                Else
                    range.row = Math.Min(reference.rowCoordinate.resolve(baseRow), reference.row2Coordinate.resolve(baseRow))
                    range.row2 = Math.Max(reference.rowCoordinate.resolve(baseRow), reference.row2Coordinate.resolve(baseRow))
                End If
                If reference.allColumns Then
                    range.column = 0
                    range.column2 = source.GetCalcColumnCount(sheetName) - 1
                Else
                    range.column = Math.Min(reference.columnCoordinate.resolve(baseColumn), reference.column2Coordinate.resolve(baseColumn))
                    range.column2 = Math.Max(reference.columnCoordinate.resolve(baseColumn), reference.column2Coordinate.resolve(baseColumn))
                End If
            End If
            If range.row < 0 OrElse range.column < 0 Then Return CalcError.Reference
            Return range
        End Function

        Private Function binary(name As String, a As Object, b As Object) As Object
            If TypeOf a Is CalcError Then Return a
            If TypeOf b Is CalcError Then Return b
            Select Case name
                Case "&"
                    Return CalcOperations.toText(a) & CalcOperations.toText(b)
                Case "=" : Return CalcOperations.compare(a, b) = 0
                Case "<>" : Return CalcOperations.compare(a, b) <> 0
                Case "<" : Return CalcOperations.compare(a, b) < 0
                Case ">" : Return CalcOperations.compare(a, b) > 0
                Case "<=" : Return CalcOperations.compare(a, b) <= 0
                Case ">=" : Return CalcOperations.compare(a, b) >= 0
            End Select
            Dim x = CalcOperations.toNumber(a)
            If TypeOf x Is CalcError Then Return x
            Dim y = CalcOperations.toNumber(b)
            If TypeOf y Is CalcError Then Return y
            Dim left = DirectCast(x, Double), right = DirectCast(y, Double)
            Select Case name
                Case "+" : Return left + right
                Case "-" : Return left - right
                Case "*" : Return left * right
                Case "/"
                    If right = 0 Then Return CalcError.DivideByZero
                    Return left / right
                Case Else
                    Dim power = Math.Pow(left, right)
                    If Double.IsNaN(power) OrElse Double.IsInfinity(power) Then Return CalcError.Number
                    Return power
            End Select
        End Function

        ''' <summary>SUM is built in; any other name is looked up among the sheet's custom functions, else #NAME?.</summary>
        Private Function callFunction(f As FunctionExpression) As Object
            If f.FunctionName = "SUM" Then Return sum(f)
            Dim info = source.GetCustomFunction(f.FunctionName)
            If info Is Nothing Then Return CalcError.Name
            If f.Args.Length < info.MinArgs OrElse (info.MaxArgs >= 0 AndAlso f.Args.Length > info.MaxArgs) Then Return CalcError.Value
            Dim args(f.Args.Length - 1) As Object
            For i = 0 To f.Args.Length - 1
                Dim value = evaluate(f.Args(i))
                Dim range = TryCast(value, CalcRange)
                If range IsNot Nothing Then
                    value = New CalcReference(source, range.sheetName, range.row, range.column, range.row2 - range.row + 1, range.column2 - range.column + 1)
                End If
                args(i) = value
            Next
            Return info.Evaluate(args)
        End Function

        ''' <summary>Numbers in referenced cells are added, their text, booleans and empty cells skipped; direct arguments must be numbers. The first error is the result.</summary>
        Private Function sum(f As FunctionExpression) As Object
            Dim total As Double = 0
            For Each arg In f.Args
                Dim value = evaluate(arg)
                Dim range = TryCast(value, CalcRange)
                If range IsNot Nothing Then
                    For r = range.row To range.row2
                        For c = range.column To range.column2
                            Dim cellValue = source.GetCalcValue(range.sheetName, r, c)
                            If TypeOf cellValue Is CalcError Then Return cellValue
                            If CalcOperations.isNumber(cellValue) Then total += Convert.ToDouble(cellValue, Globalization.CultureInfo.InvariantCulture)
                        Next
                    Next
                Else
                    Dim number = CalcOperations.toNumber(value)
                    If TypeOf number Is CalcError Then Return number
                    total += DirectCast(number, Double)
                End If
            Next
            Return total
        End Function

    End Class

End Namespace
