Imports FarPoint.Win.Spread

''' <summary>
''' One sheet of a classWorkbook. The row headers hold the classWsRows, the column headers the
''' classWsColumns, and the data model hands out classWsCells built by getValue. ws is created by
''' initializeWs, so a worksheet can exist (and be loaded) before it is shown.
''' </summary>
Public Class classWorksheet

    Public WithEvents ws As SheetView
    Public workbook As classWorkbook
    Public wsDataModel As classWsDataModel

#Region "images"
    ''' <summary>
    ''' Shared by every worksheet. The sheet code fills them for the current theme and zoom; a
    ''' Nothing image is not drawn.
    ''' </summary>
    Public Shared iWarning As Image
    Public Shared iBlank As Image
    Public Shared iEquals As Image
    Public Shared iEqualsEdit As Image
    Public Shared iPlus As Image
    Public Shared iMinus As Image
    Public Shared iCorner As Image
    Public Shared iCornerMouseOver As Image
    Public Shared iEqualsSelected As Image
    Public Shared iEqualsEditSelected As Image
    Public Shared iPlusSelected As Image
    Public Shared iMinusSelected As Image
    Public Shared iMode As Image
    Public Shared iModeMouseOver As Image
    Public Shared iLockedSelected As Image

    ''' <summary>
    ''' The alert drawn on cells with a warning and on rows with an alert is the warning image.
    ''' </summary>
    Public Shared ReadOnly Property iAlert As Image
        Get
            Return iWarning
        End Get
    End Property
#End Region

    Public Sub New(ByVal workbook As classWorkbook)
        Me.workbook = workbook
    End Sub

    ''' <summary>
    ''' The worksheet's base font: the display body font.
    ''' </summary>
    Public ReadOnly Property font As Font
        Get
            Return fonts.fontGroupDisplay.body
        End Get
    End Property

    Public ReadOnly Property zoomFactor As Single
        Get
            Return ws.ZoomFactor
        End Get
    End Property

    ''' <summary>
    ''' Width of over- and underlines at the current zoom, at least one pixel.
    ''' </summary>
    Public ReadOnly Property zoomLinePenWidth As Integer
        Get
            Return Math.Max(1, CInt(twipsToPixels(defaultGridlineWidthInTwips) * zoomFactor))
        End Get
    End Property

    ''' <summary>
    ''' Creates the sheet with its data model, header renderers and settings.
    ''' </summary>
    Public Sub initializeWs()
        ws = New SheetView
        ws.Tag = Me
        wsDataModel = New classWsDataModel(Me)
        setWs(ws)
        ws.RowHeader.Columns(0).Renderer = New classWsRowHeaderRenderer
        ws.ColumnHeader.Rows(0).Renderer = New classWsColumnHeaderRenderer
        ' Images a derived sheet leaves unset get their plain form.
        Using vg As New classVectorGraphics
            If IsNothing(iWarning) Then iWarning = vg.getResourceImage(My.Resources.svgWarningColored, defaultTinyImageSizeInTwips)
            If IsNothing(iLockedSelected) Then iLockedSelected = vg.getResourceImage(My.Resources.svgLocked, defaultSmallImageSizeInTwips)
        End Using
    End Sub

    ''' <summary>
    ''' Fits every row and column, then the row header width and the column header height. With
    ''' force each size is set to its preferred size, otherwise sizes only grow.
    ''' </summary>
    Public Sub optimize(ByVal force As Boolean)
        Dim headerWidth As Integer = twipsToPixels(WS_MINIMUM_ROW_HEADER_COLUMN_WIDTH_IN_TWIPS)
        Dim headerHeight As Integer = twipsToPixels(WS_MINIMUM_ROW_HEIGHT_IN_TWIPS)
        Using g As Graphics = ws.FpSpread.CreateGraphics
            ' The row header width comes first, as the row heights depend on how the headers wrap.
            For Each wsRow In getWsRows()
                If IsNothing(wsRow) Then Continue For
                Dim size As Size = zoomSize(wsRow.getHeaderPreferredSize(g), 1 / zoomFactor)
                padCellSize(size, wsRow.cellPadding)
                headerWidth = Math.Max(headerWidth, size.Width)
            Next
            headerWidth = Math.Min(headerWidth, twipsToPixels(WS_MAXIMUM_ROW_HEADER_COLUMN_WIDTH_IN_TWIPS))
            If force OrElse headerWidth > ws.RowHeader.Columns(0).Width Then ws.RowHeader.Columns(0).Width = headerWidth
            For Each wsRow In getWsRows()
                If Not IsNothing(wsRow) Then wsRow.optimize(force)
            Next
            Dim wsColumn As classWsColumn = Nothing
            For columnIndex As Integer = 0 To ws.ColumnCount - 1
                If tryGetWsColumn(wsColumn, columnIndex) Then
                    wsColumn.optimize(force)
                    Dim size As Size = zoomSize(wsColumn.getHeaderPreferredSize(g), 1 / zoomFactor)
                    padCellSize(size, wsColumn.cellPadding)
                    headerHeight = Math.Max(headerHeight, size.Height)
                End If
            Next
        End Using
        If force OrElse headerHeight > ws.ColumnHeader.Rows(0).Height Then ws.ColumnHeader.Rows(0).Height = headerHeight
    End Sub

#Region "cells"
    ''' <summary>
    ''' The cell at rowIndex, columnIndex. With refreshValue its value comes through
    ''' setWsCellValue, otherwise from the sheet.
    ''' </summary>
    Public Overridable Function getValue(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal refreshValue As Boolean) As classWsCell
        Return New classWsCell(Me, rowIndex, columnIndex, False, False, refreshValue)
    End Function

    ''' <summary>
    ''' The values of a worksheet that keeps its own, by row and column index. Derived sheets
    ''' with another source override setWsCellValue and addOrUpdate.
    ''' </summary>
    Private values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

    ''' <summary>
    ''' Loads the cell's value from its source. Here the source is the worksheet's own values.
    ''' </summary>
    Public Overridable Sub setWsCellValue(ByRef wsCell As classWsCell)
        Dim value As Object = Nothing
        values.TryGetValue(Tuple.Create(wsCell.rowIndex, wsCell.columnIndex), value)
        wsCell.cellValue = value
    End Sub

    ''' <summary>
    ''' Stores a changed cell, here in the worksheet's own values, and repaints its row.
    ''' </summary>
    Public Overridable Sub addOrUpdate(ByVal wsCell As classWsCell)
        values(Tuple.Create(wsCell.rowIndex, wsCell.columnIndex)) = wsCell.cellValue
        ws.Rows(wsCell.rowIndex).Invalidate()
    End Sub

    Public Overridable Function getTooltip() As String
        Return Nothing
    End Function
#End Region

#Region "rows and columns"
    ''' <summary>
    ''' The row header values in row order; rows without a classWsRow give Nothing.
    ''' </summary>
    Public Function getWsRows() As classWsRow()
        Dim wsRows(ws.RowCount - 1) As classWsRow
        For rowIndex As Integer = 0 To ws.RowCount - 1
            wsRows(rowIndex) = TryCast(ws.RowHeader.Cells(rowIndex, 0).Value, classWsRow)
        Next
        Return wsRows
    End Function

    Public Function tryGetWsRow(ByRef wsRow As classWsRow, ByVal rowIndex As Integer) As Boolean
        If rowIndex < 0 OrElse rowIndex >= ws.RowCount Then Return False
        wsRow = TryCast(ws.RowHeader.Cells(rowIndex, 0).Value, classWsRow)
        Return Not IsNothing(wsRow)
    End Function

    Public Function tryGetWsColumn(ByRef wsColumn As classWsColumn, ByVal columnIndex As Integer) As Boolean
        If columnIndex < 0 OrElse columnIndex >= ws.ColumnCount Then Return False
        wsColumn = TryCast(ws.ColumnHeader.Cells(0, columnIndex).Value, classWsColumn)
        Return Not IsNothing(wsColumn)
    End Function

    ''' <summary>
    ''' The row of the top of the last selection.
    ''' </summary>
    Public Function tryGetSelectedWsRow(ByRef wsRow As classWsRow) As Boolean
        Dim rowIndex As Integer
        Return tryGetSelectedRowIndex(rowIndex, ws) AndAlso tryGetWsRow(wsRow, rowIndex)
    End Function
#End Region

End Class
