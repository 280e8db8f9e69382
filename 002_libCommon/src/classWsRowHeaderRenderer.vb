' Paints row header cells whose value is a worksheet row, drawing its wrapped header text in theme
' colours plus a mode-dependent icon and an alert icon, and reports their preferred size. A
' FlatRowHeaderRenderer in rndr is rebuilt from the application theme at construction and on each
' theme change. rndr handles values that are not rows, PDF painting, serialization and grid lines.
' PaintCell hands the public paragraphLines to the row's parseHeader and then reads its lines,
' indents and line height, so the field holds the layout of the last row painted.
Imports FarPoint.Win.Spread.CellType

Public Class classWsRowHeaderRenderer
    Implements FarPoint.Win.ISerializeSupport
    Implements FarPoint.Win.Spread.CellType.IHeaderImages
    Implements FarPoint.Win.Spread.CellType.IPdfSupport
    Implements FarPoint.Win.Spread.CellType.IRenderCellGridLine
    Implements FarPoint.Win.Spread.CellType.IRenderer
    Implements FarPoint.Win.Spread.CellType.IShrinkToFitSupport
    Implements FarPoint.Win.Spread.CellType.IWordWrapSupport
    Implements IDisposable

    ''' <summary>
    ''' The constructor replaces this instance at once through refreshTheme, and every theme change
    ''' replaces it again, so settings made on it don't survive a theme switch.
    ''' </summary>
    Public rndr As New FarPoint.Win.Spread.CellType.FlatRowHeaderRenderer
    ''' <summary>
    ''' Filled by wsRow.parseHeader during PaintCell; read outside a paint, it gives the last
    ''' painted row's lines.
    ''' </summary>
    Public paragraphLines As New classParagraphLines

    ''' <summary>
    ''' Only the theme is tracked here; the text font is taken from each row's wsFont at paint time.
    ''' </summary>
    Sub New()
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        refreshTheme()
    End Sub
    Private Sub applicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub
    ''' <summary>
    ''' Creates a fresh FlatRowHeaderRenderer and colours it from the theme; unlike
    ''' classRowHeaderRenderer it sets no alignment. Word wrap is off on rndr because row text is
    ''' laid out through paragraphLines.
    ''' </summary>
    Sub refreshTheme()
        rndr = New FarPoint.Win.Spread.CellType.FlatRowHeaderRenderer
        With Me.rndr
            Dim theme = getApplicationTheme()
            .NormalBackgroundColor = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", , theme)
            .GridLineNormalColor = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", , theme)

            .ContainSelectBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", , theme)
            .ActiveForeColor = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", , theme)
            .ActiveMouseOverBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", , theme)

            .GridLineActiveColor = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\Border\Color", , theme)

            .ActiveFontStyle = FontStyle.Regular
            .WordWrap = False
        End With
    End Sub
    ''' <summary>
    ''' The interface properties act on whichever rndr refreshTheme built last.
    ''' </summary>
    Private Property Images() As System.Drawing.Image() Implements FarPoint.Win.Spread.CellType.IHeaderImages.Images
        Get
            Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).Images
        End Get
        Set(ByVal value As System.Drawing.Image())
            CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).Images = value
        End Set
    End Property
    Private Property WordWrap() As Boolean Implements FarPoint.Win.Spread.CellType.IWordWrapSupport.WordWrap
        Get
            Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).WordWrap
        End Get
        Set(ByVal value As Boolean)
            CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).WordWrap = value
        End Set
    End Property
    Private Property ShrinkToFit() As Boolean Implements FarPoint.Win.Spread.CellType.IShrinkToFitSupport.ShrinkToFit
        Get
            Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).ShrinkToFit
        End Get
        Set(ByVal value As Boolean)
            CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).ShrinkToFit = value
        End Set
    End Property
    ''' <summary>
    ''' Public twin of PaintCell_pdf with the same delegation.
    ''' </summary>
    Public Sub PaintCell(g As FarPoint.PDF.PdfGraphics, r As System.Drawing.RectangleF, appearance As FarPoint.Win.Spread.Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub
    ''' <summary>
    ''' Unsubscribing from the Shared theme event stops it holding this renderer and rebuilding rndr
    ''' on theme changes.
    ''' </summary>
    Public Sub Dispose()
        RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).Dispose()
    End Sub
    ''' <summary>
    ''' Rows measure themselves; Nothing and every non-row value fall back to rndr. The row's size
    ''' is divided by the worksheet's zoomFactor, not the zoomFactor argument. Example: at worksheet
    ''' zoom 1.5, a row size of 90x30 becomes 60x20 before padding.
    ''' </summary>
    Public Function GetPreferredSize(g As System.Drawing.Graphics, size As System.Drawing.Size, appearance As FarPoint.Win.Spread.Appearance, value As Object, zoomFactor As Single) As System.Drawing.Size Implements FarPoint.Win.Spread.CellType.IRenderer.GetPreferredSize
        If value Is Nothing Then Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).GetPreferredSize(g, size, appearance, value, zoomFactor)
        Dim wsRow = TryCast(value, classWsRow)
        If wsRow IsNot Nothing Then
            Dim rText = wsRow.getHeaderPreferredSize(g, , -1)
            Dim size1 = zoomSize(rText, 1 / wsRow.worksheet.zoomFactor)
            ' Padding is whatever the appearance already carries; this class never writes
            ' CellPadding.
            padCellSize(size1, appearance.CellPadding)
            Return size1
        End If
        Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).GetPreferredSize(g, size, appearance, value, zoomFactor)
    End Function
    ''' <summary>
    ''' Only classWsRow values get text and icons; any other value, including Nothing, gets just the
    ''' grid line.
    ''' </summary>
    Private Sub PaintCell(g As System.Drawing.Graphics, r As System.Drawing.Rectangle, appearance As FarPoint.Win.Spread.Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements FarPoint.Win.Spread.CellType.IRenderer.PaintCell
        If Not IsNothing(value) Then
            Dim wsRow = TryCast(value, classWsRow)
            If Not IsNothing(wsRow) Then
                ' The font is taken per row at the paint zoom, so rows can draw in different
                ' fonts.
                Dim rowFont = wsRow.wsFont.getFont(, zoomFactor)
                Dim theme = getApplicationTheme()

                Dim foreColor As Color, backBrush As Brush
                ' Hover beats selection, and selection beats the normal look; background and text
                ' colour are chosen together.
                If appearance.MouseOver Then
                    backBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background", Color.Red, r, theme)
                    foreColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", , theme)
                ElseIf appearance.ContainsSelection Then
                    backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\SelectedColumnHeader\Background", Color.Red, r, theme)
                    foreColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", , theme)
                Else
                    backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\Fixed\Background", Color.Red, r, theme)
                    foreColor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", , theme)
                End If

                ' A row flagged invisible keeps its background but switches to the disabled text
                ' colour.
                If wsRow.isInvisible Then
                    foreColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Disabled\ForeColor", , theme)
                End If

                g.FillRectangle(backBrush, r)
                ' The brush is created for this one fill and disposed right after it.
                backBrush.Dispose()

                Dim leftTextPadding As Integer, topTextPadding As Integer, textWidth As Integer

                ' The row's parseHeader lays out its header and lines into paragraphLines and
                ' returns the text block, which is then clipped to the cell.
                Dim rText = wsRow.parseHeader(g, paragraphLines, r, wsRow.header, wsRow.lines, -1)
                rText.Intersect(r)

                leftTextPadding = rText.Left + paragraphLines.paragraphIndent
                topTextPadding = rText.Top
                textWidth = rText.Width - paragraphLines.paragraphIndent

                For iLine = 0 To paragraphLines.lines.Count - 1
                    Dim textRectangle = New Rectangle(leftTextPadding, topTextPadding, textWidth, paragraphLines.lineHeight)
                    ' Drawing flags come from the row's headerTextFlags rather than from the
                    ' appearance.
                    TextRenderer.DrawText(g, paragraphLines.lines(iLine), rowFont, textRectangle, foreColor, wsRow.headerTextFlags)
                    topTextPadding += paragraphLines.lineHeight
                    leftTextPadding = rText.Left + paragraphLines.lineIndent
                    textWidth = rText.Width - paragraphLines.lineIndent
                Next

                ' The icon depends on the workbook mode; any mode not listed draws none.
                Dim iToDraw As Image = Nothing
                Select Case wsRow.worksheet.workbook.wsMode
                    Case enumWsMode.edit
                        ' In edit mode, the lock icon shows only on a locked row inside the
                        ' selection.
                        If appearance.ContainsSelection Then
                            If wsRow.isLocked Then
                                iToDraw = wsRow.worksheet.iLockedSelected
                            End If
                        End If
                    Case enumWsMode.settings
                        If wsRow.isCalculated Then
                            iToDraw = wsRow.worksheet.iEquals
                        End If
                    ' Formula mode checks in order, and the first match wins: the row whose
                    ' formulaObject matches the formula helper's result row gets iEqualsEdit; a
                    ' positive weight gets iPlus and a negative one iMinus; a numeric row under
                    ' the mouse gets iBlank.
                    Case enumWsMode.formula
                        If objectsEqual(wsRow.worksheet.workbook.wsFormulaHelper.resultWsRow.formulaObject, wsRow.formulaObject) Then
                            iToDraw = wsRow.worksheet.iEqualsEdit
                        ElseIf wsRow.weight = enumEditWeight.positive Then
                            iToDraw = wsRow.worksheet.iPlus
                        ElseIf wsRow.weight = enumEditWeight.negative Then
                            iToDraw = wsRow.worksheet.iMinus
                        ElseIf appearance.MouseOver AndAlso wsRow.isNumeric Then
                            iToDraw = wsRow.worksheet.iBlank
                        End If
                End Select

                ' Drawn at its own size, without scaling, and clipped to the box from
                ' getImageRectangle.
                If iToDraw IsNot Nothing Then
                    Dim rImageToDraw = getImageRectangle(wsRow, iToDraw.Size, r)
                    g.DrawImageUnscaledAndClipped(iToDraw, rImageToDraw)
                End If

                ' The alert icon is placed by the same right-edge rule and drawn after the mode
                ' icon, so it covers that icon where they overlap.
                If wsRow.hasAlert Then
                    iToDraw = wsRow.worksheet.iAlert
                    Dim rImageToDraw = getImageRectangle(wsRow, iToDraw.Size, r)
                    g.DrawImageUnscaledAndClipped(iToDraw, rImageToDraw)
                End If
            End If
        End If

        ' A grid line is painted for every value, row or not, and last, so it sits above fill,
        ' text and icons.
        rndr.PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
    End Sub

    Sub getHeaderSizes()
    End Sub

    ''' <summary>
    ''' Shared, so no renderer instance is needed. It returns a right-aligned icon box positioned
    ''' vertically by the row's header alignment. Example: r 0,0,120x30, a 16x16 image, zoomed
    ''' padding bottom 2 and left 3, bottom-aligned: top = 30 - 2 - 16 = 12 and x = 120 - 3 - 16 =
    ''' 101.
    ''' </summary>
    Shared Function getImageRectangle(wsRow As classWsRow, imageSize As Size, r As Rectangle) As Rectangle
        Dim padding = moduleWbGeneral.zoomCellPadding(wsRow.cellPadding, wsRow.worksheet.zoomFactor)
        Dim top As Integer
        Select Case wsRow.headerAlignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop
                top = r.Top + padding.Top
            Case enumAlignment.VAlignBottom
                top = r.Bottom - padding.Bottom - imageSize.Height
            ' Centring rounds through CInt, which rounds halves to even: a height of 21 with a 16
            ' px image gives 2.5, so 2.
            Case Else
                top = r.Top + CInt(r.Height / 2 - imageSize.Height / 2)
        End Select
        Dim r_result = New Rectangle(r.Right - padding.Left - imageSize.Width, top, imageSize.Width, imageSize.Height)
        ' A narrow cell cuts the box; with no overlap the box becomes empty.
        r_result.Intersect(r)
        Return r_result
    End Function

    ''' <summary>
    ''' Overflow answers come from rndr.
    ''' </summary>
    Private Function CanOverflow() As Boolean Implements FarPoint.Win.Spread.CellType.IRenderer.CanOverflow
        Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).CanOverflow
    End Function
    Private Function CanBeOverflown() As Boolean Implements FarPoint.Win.Spread.CellType.IRenderer.CanBeOverflown
        Return CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).CanBeOverflown()
    End Function
    ''' <summary>
    ''' Only rndr's settings are serialized; paragraphLines and the event link are not.
    ''' </summary>
    Private Function Serialize(w As System.Xml.XmlTextWriter) As Boolean Implements FarPoint.Win.ISerializeSupport.Serialize
        Return CType(rndr, FarPoint.Win.Spread.CellType.BaseHeaderFlatStyleRenderer).Serialize(w)
    End Function
    Private Function Deserialize(r As System.Xml.XmlNodeReader) As Boolean Implements FarPoint.Win.ISerializeSupport.Deserialize
        Return CType(rndr, FarPoint.Win.Spread.CellType.BaseHeaderFlatStyleRenderer).Deserialize(r)
    End Function
    ''' <summary>
    ''' PDF output uses rndr's painting, so it has none of the row text layout or icons that
    ''' PaintCell draws.
    ''' </summary>
    Private Sub PaintCell_pdf(g As FarPoint.PDF.PdfGraphics, r As System.Drawing.RectangleF, appearance As FarPoint.Win.Spread.Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements FarPoint.Win.Spread.CellType.IPdfSupport.PaintCell
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub
    ''' <summary>
    ''' IDisposable entry point with the same steps as the public Dispose.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).Dispose()
    End Sub
    ''' <summary>
    ''' Grid lines use the colours refreshTheme set on rndr.
    ''' </summary>
    Sub PaintCellGridLine(g As System.Drawing.Graphics, x As Integer, y As Integer, width As Integer, height As Integer, appearance As FarPoint.Win.Spread.Appearance) Implements FarPoint.Win.Spread.CellType.IRenderCellGridLine.PaintCellGridLine
        rndr.PaintCellGridLine(g, x, y, width, height, appearance)
    End Sub
End Class
