Imports FarPoint.Win.Spread

''' <summary>
''' One worksheet cell as handed out by the data model: its position, row and column, value and
''' state. A NIL value is CalcError.NotAvailable (from NIL()), a NULL value CalcError.Null (from
''' NULL()). A forced cell on a calculated row holds its own value instead of the row formula.
''' </summary>
Public Class classWsCell

    Public worksheet As classWorksheet
    Public rowIndex As Integer
    Public columnIndex As Integer
    Public hasWarning As Boolean
    Public isForced As Boolean

    Private _cellValue As Object

    ''' <summary>
    ''' With refreshValue the value is loaded through the worksheet's setWsCellValue, otherwise it
    ''' is read from the sheet (stored value or formula result).
    ''' </summary>
    Public Sub New(ByVal worksheet As classWorksheet, ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal hasWarning As Boolean, ByVal isForced As Boolean, ByVal refreshValue As Boolean)
        Me.worksheet = worksheet
        Me.rowIndex = rowIndex
        Me.columnIndex = columnIndex
        Me.hasWarning = hasWarning
        Me.isForced = isForced
        If refreshValue Then
            worksheet.setWsCellValue(Me)
        Else
            _cellValue = worksheet.wsDataModel.getCellValue(rowIndex, columnIndex)
        End If
    End Sub

    Public Property cellValue As Object
        Get
            Return _cellValue
        End Get
        Set(value As Object)
            _cellValue = value
        End Set
    End Property

    Public ReadOnly Property cell As Cell
        Get
            Return worksheet.ws.Cells(rowIndex, columnIndex)
        End Get
    End Property

    Public ReadOnly Property wsRow As classWsRow
        Get
            Dim result As classWsRow = Nothing
            worksheet.tryGetWsRow(result, rowIndex)
            Return result
        End Get
    End Property

    Public ReadOnly Property wsColumn As classWsColumn
        Get
            Dim result As classWsColumn = Nothing
            worksheet.tryGetWsColumn(result, columnIndex)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The axis whose settings (value type, format, calculation, font) apply to the cell: the row,
    ''' or the column when the row has no classWsRow.
    ''' </summary>
    Public ReadOnly Property dominantWsAxis As classWsAxis
        Get
            Dim row As classWsRow = wsRow
            If IsNothing(row) Then Return wsColumn
            Return row
        End Get
    End Property

    Public ReadOnly Property isLocked As Boolean
        Get
            Return cell.Locked
        End Get
    End Property

    Public ReadOnly Property isNil As Boolean
        Get
            Return wsValueIsNil(_cellValue)
        End Get
    End Property

    Public ReadOnly Property isNull As Boolean
        Get
            Return Object.Equals(_cellValue, FarPoint.CalcEngine.CalcError.Null)
        End Get
    End Property

    ''' <summary>
    ''' The measured part sizes of the cell's column, so that the parts of every cell in a column
    ''' line up. A cell without a column gets its dominant axis' sizes.
    ''' </summary>
    Public Function getSizes() As classWsAxis.classSizes
        Dim wsAxis As classWsAxis = wsColumn
        If IsNothing(wsAxis) Then wsAxis = dominantWsAxis
        Return wsAxis.sizes.copy
    End Function

    Public Overridable Function getToolTip() As String
        Return Nothing
    End Function

End Class
