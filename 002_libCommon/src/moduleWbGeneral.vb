Option Explicit On
Option Infer On
Imports GrapeCity.CalcEngine
Imports System.Runtime.InteropServices
Imports libCommon.moduleSysGeneral
Imports FarPoint.Win.Spread
Imports libCommon.modeGlobal
Imports libCommon.modeGlobal.enumRecordKeyType
Imports FarPoint.Win.Spread.Model
Imports libCommon.moduleSysGraphics
Imports libCommon.moduleSysEnums.enumAlignment



Partial Public Module moduleWbGeneral
    Public wbSettings As classWbSettings


#Region "Spreadsheet module constants"
    ''' <summary>
    ''' 480 twips is one third of an inch, which is the height of header row 1 when range groups
    ''' exist and there are no columns.
    ''' </summary>
    Public Const WS_MINIMUM_COLUMNHEADER_HEIGHT_WITH_RANGEGROUPS_IN_TWIPS As Integer = 480
    ''' <summary>
    ''' There are 1440 twips per inch, so at 96 DPI one pixel is 15 twips and 300 twips is 20
    ''' pixels.
    ''' </summary>
    Public Const WS_MINIMUM_ROW_HEIGHT_IN_TWIPS As Integer = 300
    Public Const WS_MAXIMUM_ROW_HEIGHT_IN_TWIPS As Integer = 7200
    Public Const WS_MINIMUM_COLUMN_WIDTH_IN_TWIPS As Integer = 240
    Public Const WS_MAXIMUM_COLUMN_HEADER_WIDTH_IN_TWIPS As Integer = 2880
    Public Const WS_MAXIMUM_COLUMN_HEADER_HEIGHT_IN_TWIPS As Integer = 7200
    Public Const WS_MINIMUM_ROW_HEADER_COLUMN_WIDTH_IN_TWIPS As Integer = 1440 '1 inch
    Public Const WS_MAXIMUM_ROW_HEADER_COLUMN_WIDTH_IN_TWIPS As Integer = 3600 '2.5 inch


    'Enable forcing the texyt to just stay inside the cell and not the bleed to adjacent cells - named forcedtextclipping in excel
    Public Const textFormatFlagsRightBottom As TextFormatFlags = TextFormatFlags.NoPadding _
                                                                  Or TextFormatFlags.Right _
                                                                  Or TextFormatFlags.NoPrefix _
                                                                  Or TextFormatFlags.Bottom
    ''' <summary>
    ''' Without the Right flag the text aligns left, and it is still kept inside the cell at the
    ''' bottom.
    ''' </summary>
    Public Const textFormatFlagsLeftBottom As TextFormatFlags = TextFormatFlags.NoPadding _
                                                                 Or TextFormatFlags.NoPrefix _
                                                                 Or TextFormatFlags.Bottom
#End Region

#Region "Spread workbook related delegates, events and related subroutines"
    ''' <summary>
    ''' These are module level events, so a subscriber is referenced until its handler is removed.
    ''' The Boolean arrives as the event argument.
    ''' </summary>
    Public Event wbRecalculateRequested As EventHandler(Of Boolean)
    Public Sub raiseEventWbRecalculateRequested(sender As Object, allWorksheets As Boolean)
        RaiseEvent wbRecalculateRequested(sender, allWorksheets)
    End Sub

    Public Event wbOptimizeRequested As EventHandler(Of Boolean)
    Public Sub raiseEventWbOptimizeRequested(sender As Object, allWorksheets As Boolean)
        RaiseEvent wbOptimizeRequested(sender, allWorksheets)
    End Sub
#End Region

#Region "Spreadsheet workbook related functions"
    Public Function getWbSimple() As FpSpread
        Dim wb = New FpSpread
        wb.SpreadScaleMode = ScaleMode.Normal

        ' Unlike getWb, this version gets no Delete key action and no note style toggle on mouse
        ' down.
        Call setWb(wb)
        Call setWbExcelKeyMap(wb)

        Return wb
    End Function
    Public Function getWb() As FpSpread
        Dim wb = New FpSpread
        wb.SpreadScaleMode = ScaleMode.Normal
        Call setWb(wb)
        Call setWbExcelKeyMap(wb)

        ' The Delete key is bound only in the WhenFocused input map.
        Dim keymap As InputMap = wb.GetInputMap(InputMapMode.WhenFocused)
        Dim actionmap As ActionMap = wb.GetActionMap()
        'Map the Delete key to run our deleteAction action
        keymap.Put(New Keystroke(Keys.Delete, Keys.None), "DeleteWsCellAction")
        actionmap.Put("DeleteWsCellAction", New classActionDeleteWsCell())

        AddHandler wb.MouseDown, AddressOf wbToggleNoteStyle

        Return wb

    End Function

    Public Sub setWb(ParamArray workbooks() As FpSpread)
        For Each wb As FpSpread In workbooks
            ' Setting the count to zero removes every existing sheet. Calling this on a filled
            ' workbook throws its sheets away, and callers must add their own.
            wb.Sheets.Count = 0
            wb.ClipboardOptions = ClipboardOptions.NoHeaders
            ' The handler is added on every call, so calling setWb twice on the same control
            ' attaches it twice.
            AddHandler wb.ClipboardPasting, AddressOf clipboardPasting
            Call setWbCursors(wb)
            wb.HorizontalScrollBarPolicy = ScrollBarPolicy.AsNeeded
            wb.VerticalScrollBarPolicy = ScrollBarPolicy.AsNeeded
            ' The scroll bar sizes follow the Windows system metrics instead of the control's
            ' defaults.
            wb.HorizontalScrollBarHeight = SystemInformation.HorizontalScrollBarHeight
            wb.VerticalScrollBarWidth = SystemInformation.VerticalScrollBarWidth
            '3/5/2013
            wb.TabStripPolicy = TabStripPolicy.AsNeeded
            wb.TabStrip.ButtonPolicy = TabStripButtonPolicy.Never
            wb.TabStrip.Editable = True
            '3/6/2013
            wb.AllowSheetMove = True
            '3/10/2013 - Terminology change to Worksheet/Workbook Users see a worksheet. They do not see a sheet.
            wb.TabStripInsertTab = True
            wb.BorderStyle = BorderStyle.None
            wb.Dock = DockStyle.Fill
            ' --8/9/2013 - allow all scrollbars to appear even if not necessary
            wb.ScrollBarTrackPolicy = ScrollBarTrackPolicy.Both
            wb.AutoFitRowOptions = PreferredSizeRowOptions.IgnoreNone
            wb.AutoFitColumnOptions = PreferredSizeColumnOptions.IgnoreNone
        Next

    End Sub

    Public Sub setWs(ws As SheetView)
        With ws
            .RowHeaderAutoText = HeaderAutoText.Blank

            .RowHeader.Columns.Default.HorizontalAlignment = CellHorizontalAlignment.Left
            .RowHeader.Columns.Default.VerticalAlignment = CellVerticalAlignment.Bottom
            .ColumnHeaderAutoText = HeaderAutoText.Blank
            .ColumnHeader.Columns.Default.HorizontalAlignment = CellHorizontalAlignment.Distributed
            .ColumnHeader.Columns.Default.VerticalAlignment = CellVerticalAlignment.Bottom
            ' 8/21/2013 - Moved from On Row/Column Action Event. We don't need them. We activated row header resizing.
            ' so make sure we allow it for programs that don't allow user row header resize for row group
            .RowHeader.Columns(0).Resizable = True
            .ColumnHeader.Rows(0).Resizable = True

            .Columns.Default.Width = twipsToPixels(1080.0) '3/25/2013 Increse from the default width of 1,000 twips to 1080 twips to allow
            .Rows.Default.Height = twipsToPixels(288.0) '3/25/2013 Increse from the default height of 240 twips to 288 twips to allow



            ' With R1C1 referencing, formulas and references on this sheet are read and shown by
            ' row and column numbers.
            .ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
            .DefaultStyle.NoteIndicatorSize = twipsToPixels(defaultNoteIndicatorSizeInTwips)
            .DefaultStyle.NoteIndicatorColor = defaultNoteIndicatorcolor

            ' wbSettings must be assigned before any worksheet is set up, or this call fails on
            ' Nothing.
            wbSettings.skinWs(ws)
        End With
    End Sub

    Public Sub syncRowHeights(ByVal wb As FpSpread, ByVal e As RowHeightChangingEventArgs)
        Dim rows As FarPoint.Win.Spread.Rows
        ' The Header flag is checked before Footer. Rows that are neither fall back to the data
        ' rows.
        If e.Header = True Then
            rows = wb.ActiveSheet.ColumnHeader.Rows
        ElseIf e.Footer = True Then
            rows = wb.ActiveSheet.ColumnFooter.Rows
        Else
            rows = wb.ActiveSheet.Rows
        End If

        For Each changeRange As RowHeightChangeExtents In e.RowList
            For rowIndex = changeRange.FirstRow To changeRange.LastRow
                ' Every row in each inclusive FirstRow to LastRow range takes the new height, so a
                ' multi row resize stays uniform.
                rows(rowIndex).Height = e.Height
            Next
        Next
    End Sub

    ''' <summary>
    ''' This copies heights from the source's active sheet to the target's, using the same indices.
    ''' The target needs at least as many rows as the changed source indices.
    ''' </summary>
    Public Sub syncRowHeights(ByVal wbSource As FpSpread, ByVal wbTarget As FpSpread, ByVal e As RowHeightChangedEventArgs)
        Dim rowSource As FarPoint.Win.Spread.Rows
        Dim rowTarget As FarPoint.Win.Spread.Rows

        If e.Header = True Then
            rowSource = wbSource.ActiveSheet.ColumnHeader.Rows
            rowTarget = wbTarget.ActiveSheet.ColumnHeader.Rows
        ElseIf e.Footer = True Then
            rowSource = wbSource.ActiveSheet.ColumnFooter.Rows
            rowTarget = wbTarget.ActiveSheet.ColumnFooter.Rows
        Else
            rowSource = wbSource.ActiveSheet.Rows
            rowTarget = wbTarget.ActiveSheet.Rows
        End If

        For Each changeRange As RowHeightChangeExtents In e.RowList
            For rowIndex = changeRange.FirstRow To changeRange.LastRow
                rowTarget(rowIndex).Height = rowSource(rowIndex).Height
            Next
        Next
    End Sub

#End Region


#Region "Spreadsheet related events and related methods"
    ' 2/28/2017 - running macros receive this event notification. Change reservedKeywords.vb as needed.
    Public Event wsRecalculateAll As wsRecalculateAllEventHandler
    ''' <summary>
    ''' Every subscriber in the application gets this notification, because the event belongs to the
    ''' shared module. The workbooks listen to wbRecalculateRequested, which is raised for all their
    ''' worksheets as well.
    ''' </summary>
    Public Sub raiseEventWsRecalculateAll()
        RaiseEvent wsRecalculateAll()
        RaiseEvent wbRecalculateRequested(Nothing, True)
    End Sub

    '2/14/2019
    Public Event wsRangeGroupChange As EventHandler(Of Boolean)
    Public Sub raiseEventwsRangeGroupChange(sender As Object, e As Boolean)
        RaiseEvent wsRangeGroupChange(sender, e)
    End Sub

#End Region


#Region "Custom Spreadsheet functions that may not exist in the Spread library and therefore, have to help with some common spreadsheet functionality"
    '8/1/2013 - optimizeColumnWidths
    Public Sub normalize(ByVal ws As SheetView, ByRef cellRange As CellRange)
        'This sub converts given cellrange spreadsheet to its absolute values, 
        'i.e. if any/all of the items of the rowcount,row,columncount and column 
        '=-1 then assign the maximum rows/columns in the spreadsheet
        '1. Validate that a cellrange is not selected because cellRangeSelected = Nothing is True
        If IsNothing(cellRange) Then
            ' A missing range becomes the whole sheet. CellRange holds counts, so RowCount and
            ' ColumnCount are used as they are, not minus one.
            cellRange = New CellRange(0, 0, ws.RowCount, ws.ColumnCount)
            Exit Sub
            '2. The value -1 is an FYI throughout this subroutine. If returned from FP or are already absolute but it is '-1' then convert it the absolute value
        Else
            ' Row must be fixed before RowCount is worked out, because the count is taken from the
            ' new Row. For example, Row -1 and RowCount -1 on a 100 row sheet give Row 0 and
            ' RowCount 100, while Row 5 and RowCount -1 give RowCount 95.
            If cellRange.Row = -1 Then cellRange.Row = 0
            If cellRange.RowCount = -1 Then cellRange.RowCount = ws.RowCount - cellRange.Row
            If cellRange.Column = -1 Then cellRange.Column = 0
            If cellRange.ColumnCount = -1 Then cellRange.ColumnCount = ws.ColumnCount - cellRange.Column
        End If
    End Sub
    ''' <summary>
    ''' RangeReference holds inclusive end indices, so a -1 end becomes the last index. For example,
    ''' 100 rows give Row2 99. Each -1 is replaced on its own, and the other values are kept.
    ''' </summary>
    Public Function normalize(rangeReference As RangeReference, rowCount As Integer, columnCount As Integer) As RangeReference
        'This sub converts given cellrange spreadsheet to its absolute values, 
        'i.e. if any/all of the items of the rowcount,row,columncount and column 
        '=-1 then assign the maximum rows/columns in the spreadsheet
        '1. Validate that a cellrange is not selected because cellRangeSelected = Nothing is True
        If IsNothing(rangeReference) Then
            normalize = New RangeReference(0, 0, rowCount - 1, columnCount - 1)
            '      2. The value -1 is an FYI throughout this subroutine. If returned from FP or are already absolute but it is '-1' then convert it the absolute value
        Else
            Dim row = rangeReference.Row
            Dim row2 = rangeReference.Row2
            Dim column = rangeReference.Column
            Dim column2 = rangeReference.Column2
            If rangeReference.Row = -1 Then row = 0
            If rangeReference.Row2 = -1 Then row2 = rowCount - 1
            If rangeReference.Column = -1 Then column = 0
            If rangeReference.Column2 = -1 Then column2 = columnCount - 1

            normalize = New RangeReference(row, column, row2, column2)
        End If
    End Function


    Public Sub wbOptimize(wb As FpSpread, e As wsOptimizeEventArgs)
        'Don't need to do anything while the spreadsheet is active. This call is expensive for the
        'Most scheduling work which takes several seconds to perform. Therefore, keep it in the background
        If e.allSheets = True Then
            For Each ws As SheetView In wb.Sheets
                wbOptimize(ws, e)
            Next
        Else
            ' A workbook with no active sheet is left alone.
            If IsNothing(wb.ActiveSheet) Then Exit Sub
            Call wbOptimize(wb.ActiveSheet, e)
        End If
    End Sub
    ''' <summary>
    ''' Columns are sized before rows, so preferred row heights are taken at the new widths.
    ''' </summary>
    Private Sub wbOptimize(ws As SheetView, e As wsOptimizeEventArgs)
        If e.columns = True Then optimizeColumnWidths(ws, e.columnHeaders, e.rowHeaders)
        If e.rows = True Then optimizeRowHeights(ws, e.rowHeaders)
    End Sub


    Public Sub wbOptimize(ParamArray wbs() As FpSpread)
        For Each wb In wbs
            For Each ws As SheetView In wb.Sheets
                wsOptimize(ws)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rows are sized first, then columns. The header row height becomes the tallest header text
    ''' plus cell padding plus header padding.
    ''' </summary>
    Public Sub wsOptimize(ws As SheetView)
        Using g = ws.FpSpread.CreateGraphics()
            For rowIndex = 0 To ws.RowCount - 1
                ws.Rows(rowIndex).Height = ws.Rows(rowIndex).GetPreferredHeight()
            Next

            Dim maxColumnHeaderHeight As Integer = 0
            Dim padding As CellPadding = twipsToPixels(defaultValueCellPaddingInTwips)
            Dim headerPadding As CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)
            Dim dropDownButtonWidth As Integer = twipsToPixels(moduleSysGeneral.defaultDropDownButtonWidth)

            For columnIndex = 0 To ws.ColumnCount - 1
                Dim cell As FarPoint.Win.Spread.Cell = ws.ColumnHeader.Cells(0, columnIndex)
                Dim size = moduleSysGraphics.measureTextSize(cell.Text, g, ws.FpSpread.Font)
                size.Width += cell.CellPadding.Horizontal
                size.Height += cell.CellPadding.Vertical
                ' A sorted column needs room for its indicator, so the drop down button width is
                ' added to the header text width.
                If ws.GetColumnShowSortIndicator(columnIndex) Then size.Width += dropDownButtonWidth
                maxColumnHeaderHeight = Math.Max(maxColumnHeaderHeight, size.Height)

                Dim columnPreferredWidth = Math.Max(ws.Columns(columnIndex).GetPreferredWidth, size.Width)

                If IsNothing(ws.Columns(columnIndex).CellType) = False Then
                    If Equals(ws.Columns(columnIndex).CellType.GetType(), GetType(CellType.ComboBoxCellType)) Then
                        Dim combo As CellType.ComboBoxCellType = ws.Columns(columnIndex).CellType
                        Dim maxItemWidth As Integer = 0
                        For Each item In combo.Items
                            maxItemWidth = Math.Max(measureTextSize(item, g, ws.FpSpread.Font).Width, maxItemWidth)
                        Next
                        maxItemWidth += dropDownButtonWidth + padding.Horizontal
                        columnPreferredWidth = Math.Max(columnPreferredWidth, maxItemWidth)
                    ElseIf Equals(ws.Columns(columnIndex).CellType.GetType(), GetType(CellType.DateTimeCellType)) Then
                        ' Date columns are sized from a fixed sample date formatted with
                        ' ToShortDateString, so the width follows the current culture's date
                        ' pattern.
                        columnPreferredWidth = Math.Max(columnPreferredWidth, measureTextSize(New Date(2222, 12, 22).ToShortDateString, g, ws.FpSpread.Font).Width + twipsToPixels(defaultValueCellPaddingInTwips).Horizontal)
                    End If
                End If
                ws.Columns(columnIndex).Width = columnPreferredWidth
            Next
            ws.ColumnHeader.Rows(0).Height = maxColumnHeaderHeight + headerPadding.Vertical
        End Using
    End Sub

    ''' <summary>
    ''' When the column has no cell type the function returns 0. Combo columns use their widest item
    ''' plus the button and the padding. Other typed columns use the library's preferred width
    ''' rounded up.
    ''' </summary>
    Public Function getWsColumnPreferredWidth(g As Graphics, column As FarPoint.Win.Spread.Column) As Integer
        If IsNothing(column.CellType) = False Then
            If Equals(column.CellType.GetType(), GetType(CellType.ComboBoxCellType)) Then
                Dim dropDownButtonWidth As Integer = twipsToPixels(moduleSysGeneral.defaultDropDownButtonWidth)
                Dim combo As CellType.ComboBoxCellType = column.CellType
                Dim maxItemWidth As Integer = 0
                For Each item In combo.Items
                    maxItemWidth = Math.Max(measureTextSize(item, g, column.Font).Width, maxItemWidth)
                Next
                maxItemWidth += dropDownButtonWidth + column.CellPadding.Horizontal
                getWsColumnPreferredWidth = Math.Max(getWsColumnPreferredWidth, maxItemWidth)
            ElseIf Equals(column.CellType.GetType(), GetType(CellType.DateTimeCellType)) Then
                getWsColumnPreferredWidth = Math.Max(getWsColumnPreferredWidth, measureTextSize(New Date(2222, 12, 22).ToShortDateString, g, column.Font).Width + twipsToPixels(defaultValueCellPaddingInTwips).Horizontal)
            Else
                getWsColumnPreferredWidth = CInt(Math.Ceiling(column.GetPreferredWidth))
            End If
        End If
    End Function
    ''' <summary>
    ''' No row, header or data, ends up shorter than the minimum row height, even when its content
    ''' is smaller.
    ''' </summary>
    Public Sub optimizeRowHeights(ws As SheetView, Optional includeHeaders As Boolean = True)
        Dim rowHeight As Integer = twipsToPixels(WS_MINIMUM_ROW_HEIGHT_IN_TWIPS)
        If includeHeaders = True Then
            For Each row As FarPoint.Win.Spread.Row In ws.ColumnHeader.Rows
                ' 3/21/2013 The default up for the row height after AutoFit is 10.5 pixels which doesn't handle the notation well even if set at the
                ' correct pixel height (should be 11).  Using Math.ceiling won't work because it breaks when the default is manually reset at a
                ' higher value than 10.5.  Therefore, we'll need to fix when the chagn history is completed.
                ' 7/18/18 - Old whem spreadsheet was displaying a column header and ws.row... had column headers. This mean that the presence of column headers
                '          required that column headers appear for the lower level.
                row.Height = Math.Max(rowHeight, row.GetPreferredHeight())
            Next
        End If
        For rowIndex As Integer = 0 To ws.Rows.Count - 1
            ' 3/21/2013 The default up for the row height after AutoFit is 10.5 pixels which doesn't handle the notation well even if set at the
            ' correct pixel height (should be 11).  Using Math.ceiling won't work because it breaks when the default is manually reset at a
            ' higher value than 10.5.  Therefore, we'll need to fix when the chagn history is completed.
            ws.Rows(rowIndex).Height = Math.Max(rowHeight, ws.Rows(rowIndex).GetPreferredHeight())
        Next rowIndex
    End Sub
    Public Sub optimizeColumnWidths(ws As SheetView, Optional includeColumnHeaders As Boolean = True, Optional includeRowsHeaders As Boolean = False)
        Using g As Drawing.Graphics = ws.FpSpread.CreateGraphics()
            For columnIndex As Integer = 0 To ws.ColumnCount - 1
                ' 11/20/2013 - take combobox with maxLen into account. We need to enable this approach for other cellTypes in the future
                ' Right now it handles console and selection boxes only.
                Dim preferredWidth As Single = ws.GetPreferredColumnWidth(columnIndex, 4)

                If includeColumnHeaders = True Then
                    Dim padding As CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)
                    Dim defaultFont As Font = ws.FpSpread.Font

                    '11/25/2013 - make sure to take the maximum rowHeader widths that are for each of the column header rows
                    Dim horizontalPadding = Math.Max(padding.Horizontal, 12)
                    For rowIndex = 0 To ws.ColumnHeader.RowCount - 1
                        Dim headerCell As FarPoint.Win.Spread.Cell = ws.ColumnHeader.Cells(rowIndex, columnIndex)
                        ' Once a header cell in this column has its own font, lower header rows
                        ' without a font are measured with that font rather than the spreadsheet
                        ' font. The font is reset for each column.
                        If headerCell.Font IsNot Nothing Then defaultFont = headerCell.Font

                        preferredWidth = Math.Max(preferredWidth, measureTextSize(headerCell.Text, g, defaultFont).Width + horizontalPadding)
                        ' Changed from FarPoint.Win.Spread.Column methods in near preparation for spreadsheet standardization for Excel-like functionalities
                    Next
                End If

                ws.Columns(columnIndex).Width = preferredWidth
            Next
        End Using
    End Sub

    Public Sub wbSetAllColumnHeaderHeights(wb As FpSpread)
        For Each ws As SheetView In wb.Sheets
            setColumnHeaderHeights(ws)
        Next
    End Sub

    ' 7/11/13 -  Added columnSpanCell and column=columnSpanCell.column + columnSpanCell.ColumnSpan - 1 and FarPoint.Win.Spread.Cell
    ' 8/1/2013 - optimizeColumnWidths
    Public Sub setColumnHeaderHeights(ws As SheetView)
        Dim defaultRowHeight As Integer = twipsToPixels(WS_MINIMUM_ROW_HEIGHT_IN_TWIPS)
        ' With no columns but more than one header row, only header row 1 gets the range group
        ' minimum height, and the other header rows are left as they are.
        If ws.ColumnCount = 0 AndAlso ws.ColumnHeader.Rows.Count > 1 Then
            ws.ColumnHeader.Rows(1).Height = twipsToPixels(WS_MINIMUM_COLUMNHEADER_HEIGHT_WITH_RANGEGROUPS_IN_TWIPS)
            Exit Sub
        End If
        Using g As Drawing.Graphics = ws.FpSpread.CreateGraphics()
            For rowIndex = 0 To ws.ColumnHeader.RowCount - 1
                Dim rowHeight = 0
                For columnIndex = 0 To ws.ColumnCount - 1
                    Dim text As String = ws.ColumnHeader.Cells(rowIndex, columnIndex).Text
                    Dim font As Font = ws.ColumnHeader.Cells(rowIndex, columnIndex).Font
                    If font Is Nothing Then font = ws.FpSpread.Font
                    ' Each column is kept at least as wide as the widest single word in its header
                    ' plus margin, so no word has to break across lines.
                    Dim maxWidChar As Integer = getMaxWordWidth(g, font, text) + 4
                    Dim columnWidth As Integer = 0
                    Dim headerCellSpanCell As FarPoint.Win.Spread.Model.CellRange = ws.GetColumnHeaderSpanCell(rowIndex, columnIndex)
                    If headerCellSpanCell Is Nothing = True Then
                        columnWidth = Math.Max(ws.Columns(columnIndex).Width, maxWidChar + 4)
                        rowHeight = Math.Max(rowHeight, g.MeasureString(text, font, columnWidth).Height)
                        ' If User Width > System Width Then, resize the current sheet's Column(ColumnIndex) to reflect the User Width
                        If columnWidth > ws.Columns(columnIndex).Width Then ws.Columns(columnIndex).Width = columnWidth
                    Else
                        ' Moving columnIndex to the last column of the span makes the For loop
                        ' skip the spanned columns. The text is measured against their summed
                        ' widths. For example, a span at column 2 with ColumnCount 3 sets
                        ' columnIndex to 4 and adds the widths of columns 2, 3 and 4.
                        columnIndex = headerCellSpanCell.Column + headerCellSpanCell.ColumnCount - 1
                        For columnIndex2 = headerCellSpanCell.Column To columnIndex
                            columnWidth = columnWidth + ws.Columns(columnIndex2).Width
                        Next
                        rowHeight = Math.Max(rowHeight, g.MeasureString(text, font, columnWidth).Height)
                    End If
                Next columnIndex
                ' A 4 pixel margin is added to the tallest header text in the row, and the row
                ' never goes below the minimum row height.
                rowHeight = Math.Max(defaultRowHeight, rowHeight + 4)
                ws.ColumnHeader.Rows(rowIndex).Height = rowHeight
            Next rowIndex
        End Using
    End Sub

    ''' <summary>
    ''' This returns the widest text in the given row header column with no padding added, or 0 when
    ''' the sheet has no rows.
    ''' </summary>
    Public Function getPreferredRowHeaderWidth(ws As SheetView, Optional columnIndex As Integer = 0) As Integer
        Dim maxWidth As Integer = 0
        Using g As Drawing.Graphics = ws.FpSpread.CreateGraphics()
            For rowIndex As Integer = 0 To ws.RowCount - 1
                Dim cell As FarPoint.Win.Spread.Cell = ws.RowHeader.Cells(rowIndex, columnIndex)
                Dim font As Font = cell.Font
                If font Is Nothing Then font = ws.FpSpread.Font
                Dim sizef = measureTextSize(cell.Text, g, font)
                maxWidth = Math.Max(maxWidth, sizef.Width)
            Next
        End Using
        Return maxWidth
    End Function


#End Region

    Private Sub clipboardPasting(sender As Object, e As ClipboardPastingEventArgs)
        Dim ws As SheetView = CType(sender, FpSpread).ActiveSheet
        ' Setting Handled cancels every paste, so no clipboard content ever reaches a workbook set
        ' up by setWb.
        e.Handled = True
        Exit Sub
    End Sub

    Public defaultNoteIndicatorSizeInTwips As New Size(120, 120)
    Public defaultNoteIndicatorcolor As Color = Color.Green


    Public defaultStickyNoteSizeInTwips As New Size(3600, 3600)
    Public defaultStickyNoteShadowOffsetInTwips As New Point(120, 120)

    Public defaultGridlineWidthInTwips As Integer = 15

#Region "ws Range Groups"
    Public defaultRangeGroupButtonSizeInTwips As New Size(270, 270)
    Public defaultRangeGroupButtonSize As New Size(17, 17)
#End Region


    Public defaultHeaderCellPaddingInTwips As New FarPoint.Win.Spread.CellPadding(30)
    Public defaultValueCellPaddingInTwips As New FarPoint.Win.Spread.CellPadding(30, 30, 30, 30)

    Public defaultNumericColumnHeaderAlignment As enumAlignment = bottomCenter
    Public defaultTextColumnHeaderAlignment As enumAlignment = bottomCenter


    ''' <summary>
    ''' Decimal cell values are limited to twelve digits either side of zero, from -999,999,999,999
    ''' to 999,999,999,999.
    ''' </summary>
    Public Const WS_MAXIMUM_DECIMAL_VALUE As Decimal = 999999999999D
    Public Const WS_MINIMUM_DECIMAL_VALUE As Decimal = -999999999999D
End Module
