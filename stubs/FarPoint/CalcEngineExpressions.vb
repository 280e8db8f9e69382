' Stand-in for FarPoint Spread's calc engine (not the vendor's code), written from this project's calls: the expression
' tree that DefaultSheetDataModel.ParseFormula returns and that classWsFormulaHelper.parseFormula (002_libCommon) and
' classFormulas.parseFormula (004_libInstance) walk by exact GetType(): BinaryOperatorExpression (.Operator.Name, .Arg0,
' .Arg1), UnaryOperatorExpression (.Operator.Name, .Arg), CellExpression (.Row = absolute 0-based row index), and the
' other node kinds, which the walkers only recognise.

Namespace FarPoint.CalcEngine

    ''' <summary>Base of every node of a parsed formula.</summary>
    Public MustInherit Class Expression
    End Class

    ''' <summary>An operator of a formula; Name is its text: "+", "-", "*", "/", "^", "&amp;", "=", "&lt;&gt;", "&lt;", "&gt;", "&lt;=", "&gt;=".</summary>
    Public NotInheritable Class OperatorInfo
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>Arg0 Operator Arg1; chains of one precedence level are left-associative (A-B-C = (A-B)-C).</summary>
    Public Class BinaryOperatorExpression
        Inherits Expression
        Public ReadOnly Property [Operator] As OperatorInfo
        Public ReadOnly Property Arg0 As Expression
        Public ReadOnly Property Arg1 As Expression

        Public Sub New([operator] As OperatorInfo, arg0 As Expression, arg1 As Expression)
            Me.Operator = [operator]
            Me.Arg0 = arg0
            Me.Arg1 = arg1
        End Sub
    End Class

    ''' <summary>A prefix "+" or "-" applied to Arg ("+R4C" is Unary(+, Cell)).</summary>
    Public Class UnaryOperatorExpression
        Inherits Expression
        Public ReadOnly Property [Operator] As OperatorInfo
        Public ReadOnly Property Arg As Expression

        Public Sub New([operator] As OperatorInfo, arg As Expression)
            Me.Operator = [operator]
            Me.Arg = arg
        End Sub
    End Class

    ''' <summary>"(" Arg ")".</summary>
    Public Class ParenthesesExpression
        Inherits Expression
        Public ReadOnly Property Arg As Expression

        Public Sub New(arg As Expression)
            Me.Arg = arg
        End Sub
    End Class

    ''' <summary>A number (Double), text (String), TRUE/FALSE (Boolean) or error literal (CalcError).</summary>
    Public Class ConstantExpression
        Inherits Expression
        Public ReadOnly Property Value As Object

        Public Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>One index of a reference: an absolute index, or an offset from the base cell when Relative.</summary>
    Friend Structure CalcCoordinate
        Friend Value As Integer
        Friend Relative As Boolean

        Friend Sub New(value As Integer, relative As Boolean)
            Me.Value = value
            Me.Relative = relative
        End Sub

        Friend Function resolve(baseIndex As Integer) As Integer
            Return If(Relative, baseIndex + Value, Value)
        End Function
    End Structure

    ''' <summary>
    ''' A single cell. Row and Column are the 0-based indices resolved against the cell the formula was parsed for
    ''' ("R4C" parsed for column 2 gives Row 3, Column 2); relative parts follow the base cell when evaluated.
    ''' </summary>
    Public Class CellExpression
        Inherits Expression
        Friend ReadOnly rowCoordinate As CalcCoordinate
        Friend ReadOnly columnCoordinate As CalcCoordinate
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Friend Sub New(rowCoordinate As CalcCoordinate, columnCoordinate As CalcCoordinate, baseRow As Integer, baseColumn As Integer)
            Me.rowCoordinate = rowCoordinate
            Me.columnCoordinate = columnCoordinate
            Row = rowCoordinate.resolve(baseRow)
            Column = columnCoordinate.resolve(baseColumn)
        End Sub

        Public ReadOnly Property RowRelative As Boolean
            Get
                Return rowCoordinate.Relative
            End Get
        End Property

        Public ReadOnly Property ColumnRelative As Boolean
            Get
                Return columnCoordinate.Relative
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A range of cells: "R1C1:R5C3", a whole column "C5" (Row and Row2 are -1), a whole row "R4" (Column and Column2
    ''' are -1). Indices are resolved against the cell the formula was parsed for.
    ''' </summary>
    Public Class ReferenceExpression
        Inherits Expression
        Friend ReadOnly rowCoordinate, columnCoordinate, row2Coordinate, column2Coordinate As CalcCoordinate
        Friend ReadOnly allRows, allColumns As Boolean
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property Row2 As Integer
        Public ReadOnly Property Column2 As Integer

        Friend Sub New(rowCoordinate As CalcCoordinate, columnCoordinate As CalcCoordinate, row2Coordinate As CalcCoordinate, column2Coordinate As CalcCoordinate,
                       allRows As Boolean, allColumns As Boolean, baseRow As Integer, baseColumn As Integer)
            Me.rowCoordinate = rowCoordinate
            Me.columnCoordinate = columnCoordinate
            Me.row2Coordinate = row2Coordinate
            Me.column2Coordinate = column2Coordinate
            Me.allRows = allRows
            Me.allColumns = allColumns
            Row = If(allRows, -1, rowCoordinate.resolve(baseRow))
            Row2 = If(allRows, -1, row2Coordinate.resolve(baseRow))
            Column = If(allColumns, -1, columnCoordinate.resolve(baseColumn))
            Column2 = If(allColumns, -1, column2Coordinate.resolve(baseColumn))
        End Sub
    End Class

    ''' <summary>A reference qualified by a sheet name: 'In progress'!C5. Reference is the CellExpression or ReferenceExpression.</summary>
    Public Class ExternalReferenceExpression
        Inherits Expression
        Public ReadOnly Property SheetName As String
        Public ReadOnly Property Reference As Expression

        Public Sub New(sheetName As String, reference As Expression)
            Me.SheetName = sheetName
            Me.Reference = reference
        End Sub
    End Class

    ''' <summary>A function call NAME(arg, ...); FunctionName is upper case.</summary>
    Public Class FunctionExpression
        Inherits Expression
        Public ReadOnly Property FunctionName As String
        Public ReadOnly Property Args As Expression()

        Public Sub New(functionName As String, args As Expression())
            Me.FunctionName = functionName
            Me.Args = args
        End Sub
    End Class

    ''' <summary>A bare name that is neither a reference nor a function; evaluates to #NAME?.</summary>
    Public Class NameExpression
        Inherits Expression
        Public ReadOnly Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>A name qualified by a sheet name (Sheet1!Total); evaluates to #NAME?.</summary>
    Public Class ExternalNameExpression
        Inherits Expression
        Public ReadOnly Property SheetName As String
        Public ReadOnly Property Name As String

        Public Sub New(sheetName As String, name As String)
            Me.SheetName = sheetName
            Me.Name = name
        End Sub
    End Class

    ''' <summary>Node kind the project's walkers recognise; this parser never produces it.</summary>
    Public Class MultiRangeExpression
        Inherits Expression
    End Class

    ''' <summary>Node kind the project's walkers recognise; this parser never produces it.</summary>
    Public Class TableReferenceExpression
        Inherits Expression
    End Class

End Namespace
