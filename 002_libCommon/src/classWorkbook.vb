Imports FarPoint.Win.Spread

''' <summary>
''' A workbook: one FpSpread whose sheets are classWorksheets (each SheetView.Tag holds its
''' worksheet). It keeps the view mode, the formula helper, the cell types shared by its sheets and
''' the row, column and cell context menus, and shows the tooltip of whatever the mouse is over.
''' </summary>
Public Class classWorkbook
    Implements IDisposable

    Public WithEvents wb As FpSpread
    Public wsFormulaHelper As classWsFormulaHelper

    Public cmRow As classWbContextMenu
    Public cmColumn As classWbContextMenu
    Public cmCell As classWbContextMenu

    ''' <summary>
    ''' Cell types for numeric and for text rows; one instance serves every sheet.
    ''' </summary>
    Public ctNumber As classWsDecimalCellType
    Public ctText As classWsTextCellType

    Private WithEvents wbMouseHelper As classWbMouseHelper
    Private xName As XName
    Private disposedValue As Boolean

    Public Event wsModeChanged(ByVal sender As Object, ByVal e As classWsModeChangedEventArgs)
    Public Event activeWorksheetChanged(ByVal sender As Object, ByVal e As classWorksheet)

    Private _wsMode As enumWsMode = enumWsMode.none
    ''' <summary>
    ''' Setting a different mode raises wsModeChanged and repaints the row headers, whose icons
    ''' depend on the mode.
    ''' </summary>
    Public Property wsMode As enumWsMode
        Get
            Return _wsMode
        End Get
        Set(value As enumWsMode)
            If value <> _wsMode Then
                Dim oldWsMode As enumWsMode = _wsMode
                _wsMode = value
                RaiseEvent wsModeChanged(Me, New classWsModeChangedEventArgs(oldWsMode, value))
                If Not IsNothing(wb) AndAlso Not IsNothing(wb.ActiveSheet) Then wb.ActiveSheet.RowHeader.Columns(0).Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The workbook element. Its name is the one last read, or else the class name without
    ''' "class" (classStatements gives "statements"), so a saved element reads back under the
    ''' same name.
    ''' </summary>
    Public Property xElement As XElement
        Get
            If IsNothing(xName) Then
                Dim name As String = Me.GetType.Name.Replace("class", "")
                xName = applicationNamespace + (Char.ToLowerInvariant(name(0)) & name.Substring(1))
            End If
            Return New XElement(xName)
        End Get
        Set(value As XElement)
            If Not IsNothing(value) Then xName = value.Name
        End Set
    End Property

    Public Property activeWorksheet As classWorksheet
        Get
            Dim worksheet As classWorksheet = Nothing
            tryGetActiveWorksheet(worksheet)
            Return worksheet
        End Get
        Set(value As classWorksheet)
            wb.ActiveSheet = value.ws
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the spread, the shared cell types and the formula helper and starts in edit mode.
    ''' </summary>
    Public Sub initialize()
        wb = getWb()
        ctNumber = New classWsDecimalCellType
        ctText = New classWsTextCellType
        wsFormulaHelper = New classWsFormulaHelper(Me)
        wbMouseHelper = New classWbMouseHelper(wb)
        wsMode = enumWsMode.edit
    End Sub

    ''' <summary>
    ''' False when no sheet is active or the active sheet is not a worksheet's.
    ''' </summary>
    Public Function tryGetActiveWorksheet(ByRef worksheet As classWorksheet) As Boolean
        If IsNothing(wb) OrElse IsNothing(wb.ActiveSheet) Then Return False
        Dim activeWs = TryCast(wb.ActiveSheet.Tag, classWorksheet)
        If IsNothing(activeWs) Then Return False
        worksheet = activeWs
        Return True
    End Function

    Private Sub wb_ActiveSheetChanged_workbook(sender As Object, e As EventArgs) Handles wb.ActiveSheetChanged
        Dim worksheet As classWorksheet = Nothing
        If tryGetActiveWorksheet(worksheet) Then RaiseEvent activeWorksheetChanged(Me, worksheet)
    End Sub

    ''' <summary>
    ''' Gives the mouse helper the tooltip and the context menu of the row header, column header or
    ''' cell under the mouse.
    ''' </summary>
    Private Sub wbMouseHelper_mouseItemChanged(sender As Object, e As classWbMouseHelper.classWbMouseEventArgs) Handles wbMouseHelper.mouseItemChanged
        Dim worksheet As classWorksheet = Nothing
        If Not tryGetActiveWorksheet(worksheet) Then Exit Sub
        e.toolTipType = enumTooltipType.info
        Select Case e.cellInfo.HitTestType
            Case HitTestType.RowHeader
                Dim wsRow As classWsRow = Nothing
                If worksheet.tryGetWsRow(wsRow, e.cellInfo.rowIndex) Then e.tooltip = wsRow.getTooltip
                If Not IsNothing(cmRow) Then e.cm = cmRow.cm
            Case HitTestType.ColumnHeader
                Dim wsColumn As classWsColumn = Nothing
                If worksheet.tryGetWsColumn(wsColumn, e.cellInfo.columnIndex) Then e.tooltip = wsColumn.getTooltip
                If Not IsNothing(cmColumn) Then e.cm = cmColumn.cm
            Case HitTestType.Viewport
                If e.cellInfo.rowIndex > -1 AndAlso e.cellInfo.columnIndex > -1 Then
                    e.tooltip = worksheet.getValue(e.cellInfo.rowIndex, e.cellInfo.columnIndex, True).getToolTip
                End If
                If Not IsNothing(cmCell) Then e.cm = cmCell.cm
            Case HitTestType.TabStrip
                Dim tabWorksheet = TryCast(e.cellInfo.ws?.Tag, classWorksheet)
                If Not IsNothing(tabWorksheet) Then e.tooltip = tabWorksheet.getTooltip
        End Select
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing AndAlso Not IsNothing(wb) Then
                wb.Dispose()
            End If
            wb = Nothing
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
