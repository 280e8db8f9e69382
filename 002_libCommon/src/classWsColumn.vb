Imports FarPoint.Win.Spread

''' <summary>
''' A worksheet column, held in its column header cell (row 0). Its sizes line up the parts of the
''' values painted in it.
''' </summary>
Public Class classWsColumn
    Inherits classWsAxis

    Public Property columnIndex As Integer

    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property maximumHeaderWidthInTwips As Integer
        Get
            Return WS_MAXIMUM_COLUMN_HEADER_WIDTH_IN_TWIPS
        End Get
    End Property

    Protected Overrides Sub refreshSizes()
        refreshSizesFrom(worksheet.ws.RowCount, Function(rowIndex) worksheet.getValue(rowIndex, columnIndex, False))
    End Sub

    ''' <summary>
    ''' The column width fits the widest value and the header, never below the minimum column
    ''' width.
    ''' </summary>
    Protected Overrides Sub setPreferredSize(ByVal force As Boolean)
        Dim zoom As Single = worksheet.zoomFactor
        Dim valueWidth As Integer = sizes.width + sizes.valueCellPadding.Horizontal
        If hasWarnings AndAlso Not IsNothing(worksheet.iAlert) Then valueWidth += worksheet.iAlert.Width
        Dim headerWidth As Integer
        Using g As Graphics = worksheet.ws.FpSpread.CreateGraphics
            headerWidth = getHeaderPreferredSize(g).Width + zoomCellPadding(cellPadding, zoom).Horizontal
        End Using
        Dim width As Integer = Math.Max(twipsToPixels(WS_MINIMUM_COLUMN_WIDTH_IN_TWIPS), CInt(Math.Max(valueWidth, headerWidth) / zoom))
        Dim column As Column = worksheet.ws.Columns(columnIndex)
        If force OrElse width > column.Width Then column.Width = width
    End Sub

End Class
