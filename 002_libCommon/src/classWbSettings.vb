' Builds a themed look for FarPoint Spread workbooks from the application's ComponentOne theme
' colors, and applies it to workbooks on request. refreshSkin reads the theme colors into a
' SpreadSkin and into horizontal and vertical grid line objects. It runs at construction, whenever
' the application theme changes, and whenever alternatingRows changes. skinWorkbook applies that
' skin to a workbook, sets its fonts and tab strip colors, then calls skinWs for each sheet, which
' writes row, lock, header, selection and grid line colors directly onto the sheet. No workbook is
' stored here, so changes to the shared settings only raise PropertyChanged and existing workbooks
' change only when a caller skins them again.
Option Explicit On
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports C1.Win.C1Themes

Public Class classWbSettings
    Implements ComponentModel.INotifyPropertyChanged
    ''' <summary>
    ''' Holds the most recent skin built by refreshSkin; skinWorkbook applies it whenever the caller
    ''' passes no skin of its own.
    ''' </summary>
    Private _skin As FarPoint.Win.Spread.SpreadSkin
    ''' <summary>
    ''' Starts as the system default font; refreshFonts copies whatever this holds onto each
    ''' workbook and its sheet tabs.
    ''' </summary>
    Private _font As Font = SystemFonts.DefaultFont
    ''' <summary>
    ''' Cached bold tab font together with the font object it was derived from; refreshFonts
    ''' compares the source by reference to decide whether to rebuild it.
    ''' </summary>
    Private _boldFont As Font
    Private _boldFontSource As Font

    ''' <summary>
    ''' Read by skinWs to choose between a two-row alternating cycle and a single default row style.
    ''' </summary>
    Private _alternatingRows As Boolean = True
    ''' <summary>
    ''' Drives getGridLineHorizontal and getGridLineVertical; the default Both gives flat lines in
    ''' both directions.
    ''' </summary>
    Private _gridlines As FarPoint.Win.Spread.GridLines = FarPoint.Win.Spread.GridLines.Both
    Public headerCellPadding As New FarPoint.Win.Spread.CellPadding(2, 2, 2, 2)
    Public borderWidth As Integer = 1
    Private _defaultColumnHeaderAlignment As enumAlignment = enumAlignment.bottomCenter
    Private _defaultRowHeaderAlignment As enumAlignment = enumAlignment.bottomLeft
    Private _defaultValueAlignment As enumAlignment = enumAlignment.bottomRight

    ''' <summary>
    ''' Assigning raises PropertyChanged every time, with no equality check, so each refreshSkin run
    ''' notifies listeners even if nothing visible changed.
    ''' </summary>
    Property skin As FarPoint.Win.Spread.SpreadSkin
        Get
            Return _skin
        End Get
        Set(value As FarPoint.Win.Spread.SpreadSkin)
            _skin = value
            NotifyPropertyChanged()
        End Set
    End Property

    Private _horizontalGridLine As FarPoint.Win.Spread.GridLine
    ''' <summary>
    ''' Set by refreshSkin and by the gridlines setter from getGridLineHorizontal; the setter raises
    ''' no event, and skinWs copies the value onto each sheet and its column footer.
    ''' </summary>
    Property horizontalGridLine As FarPoint.Win.Spread.GridLine
        Get
            Return _horizontalGridLine
        End Get
        Set(value As FarPoint.Win.Spread.GridLine)
            _horizontalGridLine = value
        End Set
    End Property

    Private _verticalGridLine As FarPoint.Win.Spread.GridLine

    ''' <summary>
    ''' Counterpart of horizontalGridLine for vertical lines, built by getGridLineVertical and
    ''' likewise raising no event of its own.
    ''' </summary>
    Property verticalGridLine As FarPoint.Win.Spread.GridLine
        Get
            Return _verticalGridLine
        End Get
        Set(value As FarPoint.Win.Spread.GridLine)
            _verticalGridLine = value
        End Set
    End Property


    ''' <summary>
    ''' A change rebuilds the whole skin instead of raising its own name: refreshSkin assigns skin,
    ''' so listeners receive PropertyChanged named skin. Setting the current value again does
    ''' nothing.
    ''' </summary>
    Property alternatingRows As Boolean
        Get
            Return _alternatingRows
        End Get
        Set(value As Boolean)
            If Object.Equals(_alternatingRows, value) = False Then
                _alternatingRows = value
                refreshSkin()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both line objects are rebuilt before the event is raised, so a listener reacting to
    ''' gridlines already sees matching horizontalGridLine and verticalGridLine. Example: switching
    ''' to Horizontal yields a Flat horizontal line and a vertical line of type None.
    ''' </summary>
    Property gridlines As FarPoint.Win.Spread.GridLines
        Get
            Return _gridlines
        End Get
        Set(value As FarPoint.Win.Spread.GridLines)
            If _gridlines <> value Then
                _gridlines = value
                horizontalGridLine = getGridLineHorizontal()
                verticalGridLine = getGridLineVertical()
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Font.Equals compares the font's attributes, so assigning a different Font object with the
    ''' same family, size and style raises no event.
    ''' </summary>
    Property font As Font
        Get
            Return _font
        End Get
        Set(value As Font)
            If Object.Equals(_font, value) = False Then
                _font = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each of the three alignment setters raises PropertyChanged only when the value actually
    ''' changes.
    ''' </summary>
    Property defaultColumnHeaderAlignment As enumAlignment
        Get
            Return _defaultColumnHeaderAlignment
        End Get
        Set(value As enumAlignment)
            If Object.Equals(_defaultColumnHeaderAlignment, value) = False Then
                _defaultColumnHeaderAlignment = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Property defaultRowHeaderAlignment As enumAlignment
        Get
            Return _defaultRowHeaderAlignment
        End Get
        Set(value As enumAlignment)
            If Object.Equals(_defaultRowHeaderAlignment, value) = False Then
                _defaultRowHeaderAlignment = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Property defaultValueAlignment As enumAlignment
        Get
            Return _defaultValueAlignment
        End Get
        Set(value As enumAlignment)
            If Object.Equals(_defaultValueAlignment, value) = False Then
                _defaultValueAlignment = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' These four members are created in the constructor, so a new instance starts with all of them
    ''' set; skinWorkbook reads cellNoteInfo for its note indicator renderer.
    ''' </summary>
    Property DefaultRenderer As FarPoint.Win.Spread.FlatFocusIndicatorRenderer

    Property PrimaryLostFocusIndicator As classWbLostFocusIndicator

    Property SecondaryLostFocusIndicator As classWbLostFocusIndicatorBlank


    Property cellNoteInfo As classCellNoteInfo


    ''' <summary>
    ''' Helper objects are created first and the initial skin is built last, so skin and both grid
    ''' line properties hold values before any workbook can be skinned. The theme handler is
    ''' attached to a shared event, which keeps this instance referenced for as long as it stays
    ''' subscribed.
    ''' </summary>
    Public Sub New()
        DefaultRenderer = New FarPoint.Win.Spread.FlatFocusIndicatorRenderer()
        PrimaryLostFocusIndicator = New classWbLostFocusIndicator()
        SecondaryLostFocusIndicator = New classWbLostFocusIndicatorBlank()
        cellNoteInfo = New classCellNoteInfo()
        AddHandler C1ThemeController.ApplicationThemeChanged, AddressOf ApplicationThemeChanged
        refreshSkin()

    End Sub

    ''' <summary>
    ''' Rebuilds the skin for the new theme; workbooks skinned earlier keep their old colors until
    ''' skinWorkbook or skinWs runs on them again.
    ''' </summary>
    Private Sub ApplicationThemeChanged(e As ThemeEventArgs)
        refreshSkin()
    End Sub


    ''' <summary>
    ''' Both overloads skin each workbook in turn with the current skin and current font.
    ''' </summary>
    Public Sub skinWorkbooks(ParamArray workbooks() As FarPoint.Win.Spread.FpSpread)
        For Each item In workbooks
            skinWorkbook(item)
        Next
    End Sub

    Public Sub skinWorkbooks(workbooks As List(Of FarPoint.Win.Spread.FpSpread))
        For Each item In workbooks
            skinWorkbook(item)
        Next
    End Sub


    ''' <summary>
    ''' Re-colors only the sheets of each workbook through skinWs, leaving the workbook skin, fonts
    ''' and tab strip as they are.
    ''' </summary>
    Public Sub skinWorksheets(workbooks As List(Of FarPoint.Win.Spread.FpSpread))

        For Each wb As FarPoint.Win.Spread.FpSpread In workbooks
            For Each ws In wb.Sheets
                skinWs(ws)

            Next

        Next

    End Sub

    ''' <summary>
    ''' Order matters: the skin is applied first, then fonts, tab strip colors and per-sheet colors,
    ''' so the explicit settings made here are the last ones written and are not replaced by the
    ''' skin's defaults.
    ''' </summary>
    Public Sub skinWorkbook(wb As FarPoint.Win.Spread.FpSpread, Optional wbSkin As FarPoint.Win.Spread.SpreadSkin = Nothing)

        Dim ct As C1Theme = getApplicationTheme()

        ' Nothing falls back to the shared skin most recently built by refreshSkin.
        If wbSkin Is Nothing Then wbSkin = skin
        wb.PaintActiveCellInSelection = True

        wbSkin.Apply(wb)
        wb.VisualStyles = FarPoint.Win.VisualStyles.On


        refreshFonts(wb)

        ' The tab strip takes its colors from the docking tab and pressed-button theme entries
        ' rather than from the skin, and its scroll buttons are hidden.
        With wb.TabStrip
            .BackColor = getThemeBackgroundColor("C1Command\C1DockingTab\BackColor", Nothing, ct)
            .DefaultSheetTab.BackColor = getThemeBackgroundColor("C1Command\C1DockingTab\BackColor", Nothing, ct)
            .DefaultSheetTab.ForeColor = getThemeColor("C1Command\C1DockingTab\Tabs\Default\ForeColor", Nothing, ct)
            .ActiveSheetTab.BackColor = getThemeBackgroundColor("BaseThemeProperties\Styles\Clickable\Pressed\Background", Nothing, ct)
            .ActiveSheetTab.ForeColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Pressed\ForeColor", Nothing, ct)
            .ButtonPolicy = FarPoint.Win.Spread.TabStripButtonPolicy.Never

        End With

        ' Cell note indicators are drawn by the renderer held in cellNoteInfo, one object shared
        ' by every workbook this instance skins.
        wb.CellNoteIndicatorRenderer = cellNoteInfo.cellNoteIndicatorRenderer

        ' Each sheet gets the row, lock, header, selection and grid line settings of the current
        ' theme.
        For Each ws In wb.Sheets

            skinWs(CType(ws, FarPoint.Win.Spread.SheetView))

        Next

        wb.VisualStyles = FarPoint.Win.VisualStyles.On

    End Sub

    ''' <summary>
    ''' Can be called alone to push a changed font onto a workbook that was already skinned, without
    ''' reapplying colors.
    ''' </summary>
    Public Sub refreshFonts(wb As FarPoint.Win.Spread.FpSpread)
        wb.Font = font
        wb.TabStrip.DefaultSheetTab.Font = font
        ' The active tab shows the bold form of the shared font. The bold Font object is created
        ' again only when the font property holds a different object.
        If _boldFont Is Nothing OrElse _boldFontSource IsNot font Then
            _boldFont = New Font(font, FontStyle.Bold)
            _boldFontSource = font
        End If
        wb.TabStrip.ActiveSheetTab.Font = _boldFont

    End Sub

    ''' <summary>
    ''' Reads theme colors afresh on each call, so running it after a theme change brings a sheet up
    ''' to date without reapplying the skin. Locked cells keep their row's back color and take the
    ''' frozen fore color.
    ''' </summary>
    Public Sub skinWs(ws As FarPoint.Win.Spread.SheetView)


        Dim ct As C1Theme = getApplicationTheme()


        Dim fixedForeColor As Color = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing, ct)
        Dim headerForeColor As Color = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing, ct)


        ws.SelectionStyle = FarPoint.Win.Spread.SelectionStyles.SelectionRenderer

        Dim normalForeColor As Color = getThemeColor("C1FlexGrid\Styles\Normal\ForeColor", Nothing, ct)
        Dim normalBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Normal\Background", Nothing, ct)
        Dim alternateForeColor As Color = getThemeColor("C1FlexGrid\Styles\Alternate\ForeColor", Nothing, ct)
        Dim alternateBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Alternate\Background", Nothing, ct)

        Dim frozenForeColor As Color = getThemeColor("C1FlexGrid\Styles\Frozen\ForeColor", Nothing, ct)

        ' When the theme gives frozen text the same color as normal text, the locked text color is
        ' taken from getLockedColor applied to the normal color instead.
        If Object.Equals(normalForeColor, frozenForeColor) Then
            frozenForeColor = getLockedColor(normalForeColor)
        End If

        ' Count 2 makes rows cycle through two styles: rows 0, 2, 4 take item 0 with the normal
        ' colors, rows 1, 3, 5 take item 1 with the alternate colors.
        If alternatingRows Then

            With ws.AlternatingRows
                .Count = 2
                .Item(0).ForeColor = normalForeColor
                .Item(0).BackColor = normalBackColor
                .Item(1).ForeColor = alternateForeColor
                .Item(1).BackColor = alternateBackColor

                ' Lock colors apply to locked cells; each keeps the back color of its own row
                ' style and changes only the text color.
                .Item(0).LockForeColor = frozenForeColor
                .Item(0).LockBackColor = normalBackColor
                .Item(1).LockForeColor = frozenForeColor
                .Item(1).LockBackColor = alternateBackColor

            End With

        Else

            ' Without alternating rows every row takes the normal colors from the sheet's default
            ' row style.
            With ws.Rows.Default
                .ForeColor = normalForeColor
                .BackColor = normalBackColor

                .LockForeColor = frozenForeColor
                .LockBackColor = normalBackColor

            End With

            ' Alternating styles left over from an earlier call with alternatingRows on are reset,
            ' so their colors no longer apply over the default row style.
            For i = 0 To ws.AlternatingRows.Count - 1

                With ws.AlternatingRows.Item(i)

                    .ResetForeColor()
                    .ResetBackColor()
                    .ResetLockForeColor()
                    .ResetLockBackColor()
                End With

            Next

        End If

        ' The grid line objects come from the last refreshSkin or gridlines change, not from the
        ' theme read in this call.
        ws.HorizontalGridLine = horizontalGridLine
        ws.VerticalGridLine = verticalGridLine

        ' Any fore color already on the header default style is cleared before the theme color is
        ' set.
        ws.ColumnHeader.DefaultStyle.ResetForeColor()
        ws.ColumnHeader.DefaultStyle.ForeColor = headerForeColor


        With ws.RowHeader
            .DefaultStyle.ResetForeColor()
            .DefaultStyle.ForeColor = fixedForeColor
        End With

        ws.ColumnFooter.HorizontalGridLine = horizontalGridLine
        ws.ColumnFooter.VerticalGridLine = verticalGridLine


        ' Selection and gray area colors come from the grid's Highlight and EmptyArea theme
        ' entries.
        ws.SelectionBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\Highlight\Background", Nothing, ct)
        ws.SelectionForeColor = getThemeColor("C1FlexGrid\Styles\Highlight\ForeColor", Nothing, ct)

        ws.GrayAreaBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\EmptyArea\Background", Nothing, ct)

    End Sub

    ''' <summary>
    ''' Builds a new SpreadSkin from the current application theme: reads the needed colors, builds
    ''' header, row header, corner and data area named styles, an enhanced interface renderer and
    ''' flat scroll bar and focus renderers, then recomputes the grid lines and assigns skin, which
    ''' raises PropertyChanged. Workbooks see the new skin only when skinWorkbook runs on them
    ''' again.
    ''' </summary>
    Public Sub refreshSkin()

        Dim ct As C1Theme = getApplicationTheme()

        'fixed
        Dim fixedBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", , ct)
        Dim fixedForeColor As Color = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing, ct)


        'selected
        Dim SelectedBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedColumnHeader\Background", Nothing, ct)
        Dim selectedForecolor As Color = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", Nothing, ct)
        Dim solidBorderColor As Color = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\Border\Color", Nothing, ct)
        'row header

        Dim rowHeaderBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", , ct)
        Dim rowHeaderForecolor As Color = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", , ct)

        Dim rowHeaderSelectedBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", Nothing, ct)
        Dim rowHeaderSelectedForecolor As Color = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", Nothing, ct)
        Dim rowHeaderSolidBorderColor As Color = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\Border\Color", Nothing, ct)


        Dim normalBackColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Normal\Background", Nothing, ct)
        Dim normalForecolor As Color = getThemeColor("C1FlexGrid\Styles\Normal\ForeColor", , ct)

        ' Falls back to the header border color when the grid border entry is empty; see
        ' getGridColor.
        Dim gridBorderColor As Color = getGridColor(ct)
        Dim interfaceBorderColor As Color = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", Nothing, ct)

        Dim sheetTabBackColor As Color = getThemeBackgroundColor("C1Command\C1DockingTab\BackColor", Nothing, ct)
        Dim sheetTabForecolor As Color = getThemeColor("C1Command\C1DockingTab\Tabs\Default\ForeColor", Nothing, ct)
        Dim sheetTabSelectedBackColor As Color = getThemeBackgroundColor("C1Command\C1DockingTab\Tabs\Selected\Background", , ct)
        Dim sheetTabSelectedForecolor As Color = getThemeColor("C1Command\C1DockingTab\Tabs\Selected\ForeColor", , ct)

        Dim sheetTabHotBackColor As Color = getThemeBackgroundColor("C1Ribbon\Tabs\Hot\Background", , ct)
        Dim sheetTabHotForecolor As Color = getThemeColor("C1Command\C1DockingTab\Tabs\Hot\ForeColor", , ct)

        Dim sheetTabBorderColor As Color = getThemeColor("C1Ribbon\Palette\Colors\TabBorder", , ct)

        Dim SplitterColor As Color = getThemeColor("C1SplitContainer\Splitter\SplitterColor", Nothing, ct)


        Dim ScrollBarArrowColor As Color = getThemeBackgroundColor("C1ScrollBar\Buttons\Default\ArrowColor", Nothing, ct)
        Dim scrollBarButtonBackColor As Color = getThemeBackgroundColor("BaseThemeProperties\Styles\Clickable\Default\Background", , ct)
        Dim scrollBarButtonBorderColor As Color = getThemeColor("BaseThemeProperties\Styles\Content\BorderColor", , ct)
        Dim scrollBarButtonBorderHotColor As Color = getThemeColor("BaseThemeProperties\Styles\Highlight\BorderColor", , ct)
        Dim scrollBarTrackBackColor As Color = getThemeColor("C1ScrollBar\Common\Background", , ct)

        'cell
        Dim cellBorderColor As Color = getGridColor(ct)

        'grayarea
        Dim GrayAreaColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\EmptyArea\Background", Nothing, ct)
        Dim GrayAreaForecolor As Color = getThemeColor("C1FlexGrid\Styles\EmptyArea\ForeColor", Nothing, ct)

        'rangegroup
        Dim RangeGroupBackColor As Color = GrayAreaColor
        Dim RangeGroupLineColor As Color = GrayAreaForecolor
        Dim RangeGroupButtonBorderColor As Color = GrayAreaForecolor

        'scrollbox
        Dim ScrollBoxBackColor As Color = GrayAreaColor

        'tab strip buttons
        Dim TabStripButtonLowerNormalColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Alternate\Background", Nothing, ct)
        Dim alternateForecolor As Color = getThemeColor("C1FlexGrid\Styles\Alternate\ForeColor", Nothing, ct)
        Dim TabStripButtonUpperNormalColor As Color = TabStripButtonLowerNormalColor
        Dim TabStripButtonLowerActiveColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\Highlight\Background", Nothing, ct)
        Dim TabStripButtonUpperActiveColor As Color = TabStripButtonLowerActiveColor
        Dim PressedBackColor As Color = TabStripButtonUpperActiveColor
        Dim PressedBorderColor As Color = getThemeColor("C1FlexGrid\Styles\Highlight\ForeColor", Nothing, ct)
        Dim TabStripButtonBorderColor As Color = cellBorderColor
        Dim ArrowColorDisabled As Color = GrayAreaColor
        Dim ArrowColorEnabled As Color = PressedBorderColor


        Dim interfaceFixedRowStyle As FarPoint.Win.Spread.StyleInfo
        interfaceFixedRowStyle = New FarPoint.Win.Spread.StyleInfo()
        interfaceFixedRowStyle.BackColor = fixedBackColor
        interfaceFixedRowStyle.ForeColor = fixedForeColor

        Dim interfaceFixedColumnStyle As FarPoint.Win.Spread.StyleInfo
        interfaceFixedColumnStyle = New FarPoint.Win.Spread.StyleInfo()
        interfaceFixedColumnStyle.BackColor = fixedBackColor
        interfaceFixedColumnStyle.ForeColor = fixedForeColor

        Dim RowHeaderStyle As FarPoint.Win.Spread.StyleInfo
        RowHeaderStyle = New FarPoint.Win.Spread.StyleInfo()
        RowHeaderStyle.BackColor = rowHeaderBackColor
        RowHeaderStyle.ForeColor = rowHeaderForecolor

        Dim normalNamedStyle As FarPoint.Win.Spread.StyleInfo
        ' Data cells default to unlocked, right and bottom aligned, focusable and tab stops, with
        ' notes shown on hover and focus; the note indicator size is converted from twips to
        ' pixels.
        normalNamedStyle = New FarPoint.Win.Spread.StyleInfo() With {.BackColor = normalBackColor,
                                                                      .ForeColor = normalForecolor,
                                                                      .HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Right,
                                                                      .Locked = False,
                                                                      .VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Bottom,
                                                                      .CanFocus = True,
                                                                      .TabStop = True,
                                                                      .NoteStyle = FarPoint.Win.Spread.NoteStyle.HoverShowAndFocus,
                                                                      .NoteIndicatorPosition = FarPoint.Win.Spread.NoteIndicatorPosition.TopRight,
                                                                      .NoteIndicatorSize = twipsToPixels(defaultNoteIndicatorSizeInTwips),
                                                                      .NoteIndicatorColor = defaultNoteIndicatorcolor,
                                                                      .VisualStyles = FarPoint.Win.VisualStyles.Off
                                                                      }


        ' Width for the border lines built below; 1 is passed as the fallback when the theme has
        ' no value.
        Dim selectedBorderWidth As Integer = getThemeInt("C1FlexGrid\Styles\SelectedColumnHeader\Border\Width", 1, ct)

        Dim titleBarRowHeaderStyle As FarPoint.Win.Spread.StyleInfo = New FarPoint.Win.Spread.StyleInfo() With {.BackColor = fixedBackColor,
                                                                                                               .ForeColor = fixedForeColor,
                                                                                                               .Renderer = New classWsRowHeaderRenderer
                                                                                                               }

        ' The title bar row header gets a right edge in the interface border color and a left edge
        ' in its own background color, so only the right edge stands out.
        Dim rightBorderSide As FarPoint.Win.ComplexBorderSide = New FarPoint.Win.ComplexBorderSide(True, interfaceBorderColor, selectedBorderWidth, Drawing2D.DashStyle.Solid, Nothing, New Single() {0, 1})
        Dim leftBorderSide As FarPoint.Win.ComplexBorderSide = New FarPoint.Win.ComplexBorderSide(True, fixedBackColor, selectedBorderWidth, Drawing2D.DashStyle.Solid, Nothing, New Single() {0, 1})
        Dim titleBarRowHeaderBorder As FarPoint.Win.ComplexBorder = New FarPoint.Win.ComplexBorder(Nothing, Nothing, leftBorderSide, rightBorderSide)

        titleBarRowHeaderStyle.Border = titleBarRowHeaderBorder

        Dim titleBarCellStyle As FarPoint.Win.Spread.StyleInfo = New FarPoint.Win.Spread.StyleInfo() With {.BackColor = fixedBackColor,
                                                                                                               .ForeColor = fixedForeColor,
                                                                                                               .Renderer = New classWsRowHeaderRenderer
                                                                                                               }

        ' The second argument names a parent style, so values not set in titleBarRowHeaderStyle
        ' come from RowHeaders.
        Dim titleBarRowHeaderNamedStyle As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("titleBarRowHeader", "RowHeaders", titleBarRowHeaderStyle)


        Dim titleBarCellNamedStyle As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("titleBarCell", Nothing, titleBarCellStyle)

        Dim enhancedInterfaceRenderer As classEnhancedInterfaceRenderer

        enhancedInterfaceRenderer = New classEnhancedInterfaceRenderer()

        ' The range group button images are drawn from vector resources in the empty-area fore
        ' color while vectorgraphics is in scope.
        Using vectorgraphics As New classVectorGraphics

            Dim RangeGroupingGraphicColor As Color = getThemeColor("C1FlexGrid\Styles\EmptyArea\ForeColor", Nothing, Nothing)

            enhancedInterfaceRenderer.iRangeGroupButtonExpanded = vectorgraphics.getResourceImage(My.Resources.svgRangeGroupExpanded, defaultSmallImageSizeInTwips, RangeGroupingGraphicColor)
            enhancedInterfaceRenderer.iRangeGroupButtonCollapsed = vectorgraphics.getResourceImage(My.Resources.svgRangeGroupCollapsed, defaultSmallImageSizeInTwips, RangeGroupingGraphicColor)

            enhancedInterfaceRenderer.RangeGroupBackgroundColor = RangeGroupBackColor
            enhancedInterfaceRenderer.RangeGroupButtonBorderColor = RangeGroupButtonBorderColor
            enhancedInterfaceRenderer.RangeGroupLineColor = RangeGroupLineColor
            enhancedInterfaceRenderer.ScrollBoxBackgroundColor = ScrollBoxBackColor


            enhancedInterfaceRenderer.tabShape = FarPoint.Win.Spread.EnhancedInterfaceRenderer.SheetTabShape.Default

            enhancedInterfaceRenderer.TabStripButtonStyle = FarPoint.Win.Spread.EnhancedInterfaceRenderer.ButtonStyles.Single

            enhancedInterfaceRenderer.TabStripButtonFlatStyle = FlatStyle.Flat
            enhancedInterfaceRenderer.TabStripButtonBorderColor = cellBorderColor


            enhancedInterfaceRenderer.TabStripButtonLowerNormalColor = TabStripButtonUpperNormalColor
            enhancedInterfaceRenderer.TabStripButtonUpperNormalColor = TabStripButtonLowerNormalColor

            enhancedInterfaceRenderer.TabStripButtonLowerActiveColor = TabStripButtonLowerActiveColor
            enhancedInterfaceRenderer.TabStripButtonUpperActiveColor = TabStripButtonUpperActiveColor

            enhancedInterfaceRenderer.TabStripButtonLowerPressedColor = TabStripButtonLowerActiveColor
            enhancedInterfaceRenderer.TabStripButtonUpperPressedColor = TabStripButtonUpperActiveColor

            enhancedInterfaceRenderer.ArrowColorDisabled = ArrowColorDisabled
            enhancedInterfaceRenderer.ArrowColorEnabled = ArrowColorEnabled

            enhancedInterfaceRenderer.SheetTabBorderColor = sheetTabBorderColor
            enhancedInterfaceRenderer.ForeColor = RangeGroupButtonBorderColor
            enhancedInterfaceRenderer.SheetTabUpperNormalColor = normalBackColor
            enhancedInterfaceRenderer.SheetTabLowerNormalColor = fixedBackColor
            enhancedInterfaceRenderer.SheetTabUpperActiveColor = normalBackColor
            enhancedInterfaceRenderer.SheetTabLowerActiveColor = normalBackColor
            enhancedInterfaceRenderer.SplitBarBackgroundColor = GrayAreaColor
            enhancedInterfaceRenderer.SplitBarDarkColor = gridBorderColor
            enhancedInterfaceRenderer.SplitBarLightColor = gridBorderColor
            enhancedInterfaceRenderer.SplitBoxBackgroundColor = GrayAreaColor
            enhancedInterfaceRenderer.SplitBoxBorderColor = gridBorderColor
            enhancedInterfaceRenderer.TabStripBackgroundColor = GrayAreaColor

        End Using

        Dim flatinterfaceRenderer As New FarPoint.Win.Spread.FlatInterfaceRenderer()

        flatinterfaceRenderer.ActiveFontStyle = FontStyle.Bold
        flatinterfaceRenderer.ActiveForeColor = sheetTabSelectedForecolor

        flatinterfaceRenderer.ArrowColorDisabled = ArrowColorDisabled
        flatinterfaceRenderer.ArrowColorEnabled = ArrowColorEnabled

        flatinterfaceRenderer.BackColor = sheetTabBackColor
        flatinterfaceRenderer.BorderColor = sheetTabBorderColor

        flatinterfaceRenderer.ButtonActiveColor = sheetTabHotForecolor

        flatinterfaceRenderer.ButtonNormalColor = sheetTabForecolor
        flatinterfaceRenderer.ForeColor = sheetTabForecolor

        flatinterfaceRenderer.GrayAreaColor = GrayAreaColor

        flatinterfaceRenderer.SplitBarBackgroundColor = SplitterColor
        flatinterfaceRenderer.SplitBoxBackgroundColor = SplitterColor
        flatinterfaceRenderer.SplitBoxBorderColor = sheetTabBorderColor

        Dim flatSelectionRenderer As New FarPoint.Win.Spread.FlatSelectionRenderer

        Dim selectionRenderer As New FarPoint.Win.Spread.DefaultSelectionRenderer()

        ' Draws only the right and bottom edges of each header cell, so neighbouring cells share a
        ' single line instead of drawing two.
        Dim tableBorder As FarPoint.Win.LineBorder = New FarPoint.Win.LineBorder(gridBorderColor, selectedBorderWidth, False, False, True, True)

        Dim columnHeadeStyle As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("ColumnHeaders", "ColoumnHeaderDefaultEnhanced", interfaceFixedRowStyle) With {.Border = tableBorder}

        Dim cornerHeadeStyle As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("CornerHeaders", "ColoumnHeaderFlat", interfaceFixedColumnStyle) With {.Border = New FarPoint.Win.LineBorder(Color.Red, 0, True, True, True, True)}

        Dim rowHeaderNamedStyle As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("RowHeaders", "RowHeaderDefaultEnhanced", RowHeaderStyle) With {.Border = tableBorder}

        Dim dataAreaDefault As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("Default", "DataAreaDefault", normalNamedStyle)

        ' The focus indicator uses the highlight background for both of its colors.
        Dim focusIndicatorRenderer = New FarPoint.Win.Spread.FlatFocusIndicatorRenderer()
        Dim scrollBarRenderer = New FarPoint.Win.Spread.FlatScrollBarRenderer()

        focusIndicatorRenderer.BackColor = PressedBackColor
        focusIndicatorRenderer.Color = PressedBackColor


        scrollBarRenderer.ArrowColor = ScrollBarArrowColor
        scrollBarRenderer.BackColor = scrollBarButtonBackColor
        scrollBarRenderer.BorderColor = scrollBarButtonBorderColor
        scrollBarRenderer.BorderActiveColor = scrollBarButtonBorderHotColor
        scrollBarRenderer.TrackBarBackColor = scrollBarTrackBackColor

        ' Argument order sets the interface, scroll bar, focus indicator and selection renderers,
        ' then the data area, column header, row header and corner styles; the column footer and
        ' filter bar styles reuse the column header style.
        Dim s As New FarPoint.Win.Spread.SpreadSkin("MySkin", enhancedInterfaceRenderer, scrollBarRenderer, focusIndicatorRenderer, selectionRenderer, dataAreaDefault, columnHeadeStyle, rowHeaderNamedStyle, cornerHeadeStyle)

        s.ColumnFooterDefaultStyle = columnHeadeStyle
        s.FilterBarDefaultStyle = columnHeadeStyle
        s.FilterBarHeaderDefaultStyle = columnHeadeStyle

        ' Grid lines are rebuilt from the current gridlines value before skin is assigned, so
        ' listeners reacting to the skin change find matching lines.
        horizontalGridLine = getGridLineHorizontal()
        verticalGridLine = getGridLineVertical()

        skin = s

    End Sub


    ''' <summary>
    ''' The line type depends only on gridlines and the color only on the theme; Nothing means the
    ''' application theme. Example: gridlines = Vertical gives type None here and Flat in
    ''' getGridLineVertical. The width is a local 1, not the public borderWidth field.
    ''' </summary>
    Public Function getGridLineHorizontal(Optional ByVal theme As C1.Win.C1Themes.C1Theme = Nothing) As FarPoint.Win.Spread.GridLine

        If IsNothing(theme) Then theme = getApplicationTheme()

        Dim gridColor As Color = getGridColor(theme)

        Dim gridlineType As FarPoint.Win.Spread.GridLineType
        Dim borderWidth As Integer = 1


        If gridlines = FarPoint.Win.Spread.GridLines.Both Or gridlines = FarPoint.Win.Spread.GridLines.Horizontal Then
            gridlineType = FarPoint.Win.Spread.GridLineType.Flat
        Else
            gridlineType = FarPoint.Win.Spread.GridLineType.None
        End If

        Dim gridLine As New FarPoint.Win.Spread.GridLine(gridlineType, gridColor, gridColor, gridColor, borderWidth)
        Console.WriteLine("getGridLineHorizontal color:{0}", gridColor)
        Return gridLine

    End Function


    ''' <summary>
    ''' Mirror of getGridLineHorizontal for the vertical direction: Flat for Both or Vertical, None
    ''' for any other value.
    ''' </summary>
    Public Function getGridLineVertical(Optional ByVal theme As C1.Win.C1Themes.C1Theme = Nothing) As FarPoint.Win.Spread.GridLine

        If IsNothing(theme) Then theme = getApplicationTheme()

        Dim gridColor As Color = getGridColor(theme)

        Dim gridlineType As FarPoint.Win.Spread.GridLineType
        Dim borderWidth As Integer = 1


        If gridlines = FarPoint.Win.Spread.GridLines.Both Or gridlines = FarPoint.Win.Spread.GridLines.Vertical Then
            gridlineType = FarPoint.Win.Spread.GridLineType.Flat
        Else
            gridlineType = FarPoint.Win.Spread.GridLineType.None
        End If

        Dim gridLine As New FarPoint.Win.Spread.GridLine(gridlineType, gridColor, gridColor, gridColor, borderWidth)
        Console.WriteLine("getGridLineVertical color:{0}", gridColor)
        Return gridLine

    End Function

    ''' <summary>
    ''' Tries the grid's normal border color first and uses the header border color only when that
    ''' lookup returns Color.Empty.
    ''' </summary>
    Private Function getGridColor(Optional ByVal theme As C1.Win.C1Themes.C1Theme = Nothing) As Color

        If IsNothing(theme) Then theme = getApplicationTheme()


        Dim result As Color = getThemeColor("C1FlexGrid\Styles\Normal\Border\Color", , theme)

        If result.IsEmpty Then result = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", , theme)

        Return result

    End Function




    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' CallerMemberName fills propertyName with the calling property's name, so a call from the
    ''' skin setter raises skin and one from the font setter raises font. The name is also written
    ''' to the console before the event is raised.
    ''' </summary>
    Friend Sub NotifyPropertyChanged(
            <System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        Console.WriteLine("PropertyChanged:{0}", propertyName)

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))

    End Sub

End Class
