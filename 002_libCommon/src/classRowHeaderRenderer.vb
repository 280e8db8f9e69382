' Paints row header cells for one Spread sheet: it fills them with theme colours, draws their
' header text as wrapped lines, and reports a preferred size. A FlatRowHeaderRenderer held in rndr
' is rebuilt from the application theme at construction and on every theme change. The body font
' used for measuring is re-read whenever the display fonts change, and both event subscriptions
' last until Dispose. GetPreferredSize and PaintCell each lay out text through paragraphLines and
' then read its lines, indents and line height, so that field holds the layout of the most
' recently handled cell. Images, word wrap, shrink-to-fit, overflow, serialization, PDF painting
' and grid lines are passed through to rndr.
Imports FarPoint.Win.Spread.CellType

Public Class classRowHeaderRenderer
    Implements FarPoint.Win.ISerializeSupport
    Implements FarPoint.Win.Spread.CellType.IHeaderImages
    Implements FarPoint.Win.Spread.CellType.IPdfSupport
    Implements FarPoint.Win.Spread.CellType.IRenderCellGridLine
    Implements FarPoint.Win.Spread.CellType.IRenderer
    Implements FarPoint.Win.Spread.CellType.IShrinkToFitSupport
    Implements FarPoint.Win.Spread.CellType.IWordWrapSupport
    Implements IDisposable

    ''' <summary>
    ''' Sheet whose ZoomFactor stands in when GetPreferredSize or parseHeader is given a zoom of -1.
    ''' </summary>
    Private ws As FarPoint.Win.Spread.SheetView
    ''' <summary>
    ''' Font that parseHeader zooms and measures with; refreshFonts reloads it from the display font
    ''' group, so preferred sizes follow display font changes.
    ''' </summary>
    Private bodyFont As Font
    ''' <summary>
    ''' refreshTheme replaces this object outright, so anything set on it, directly or through
    ''' Images, WordWrap or ShrinkToFit, is gone after a theme change.
    ''' </summary>
    Public rndr As FarPoint.Win.Spread.CellType.FlatRowHeaderRenderer
    ''' <summary>
    ''' Scratch layout reused by every sizing and painting call; it only ever holds the lines of the
    ''' last header parsed.
    ''' </summary>
    Private paragraphLines As New classParagraphLines

    ''' <summary>
    ''' Handlers attached here are detached in both Dispose methods; refreshFonts has to run before
    ''' any sizing call because parseHeader zooms bodyFont.
    ''' </summary>
    Sub New(ByVal ws As FarPoint.Win.Spread.SheetView)
        Me.ws = ws
        AddHandler fonts.displayFontsChanged, AddressOf fonts_displayFontsChanged
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged

        refreshFonts()
        refreshTheme()
    End Sub
    Private Sub applicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub
    ''' <summary>
    ''' Builds a fresh renderer instead of recolouring the old one, then takes normal, selected and
    ''' hover colours and grid-line colours from the current theme. The selected-row background
    ''' serves both rows containing the selection and hover over an active header. rndr's own word
    ''' wrap is off; the text PaintCell draws is laid out by paragraphLines.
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
        ' Set on the same new instance after the colours, so every theme change restores left and
        ' bottom alignment.
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).HorizontalAlignment = FarPoint.Win.HorizontalAlignment.Left
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).VerticalAlignment = FarPoint.Win.VerticalAlignment.Bottom
    End Sub
    Private Sub fonts_displayFontsChanged(sender As Object, e As classFonts.classFontGroup)
        refreshFonts()
    End Sub
    Private Sub refreshFonts()
        bodyFont = fonts.fontGroupDisplay.body
    End Sub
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
    ''' Public twin of PaintCell_pdf with the same delegation, callable without going through
    ''' IPdfSupport.
    ''' </summary>
    Public Sub PaintCell(g As FarPoint.PDF.PdfGraphics, r As System.Drawing.RectangleF, appearance As FarPoint.Win.Spread.Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub
    ''' <summary>
    ''' Detaches both handlers and disposes rndr. The theme event is Shared, so without removal it
    ''' keeps a reference to this renderer and keeps rebuilding rndr on each theme change.
    ''' </summary>
    Public Sub Dispose()
        RemoveHandler fonts.displayFontsChanged, AddressOf fonts_displayFontsChanged
        RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).Dispose()
    End Sub
    ''' <summary>
    ''' Text is measured at the requested zoom, and the size is scaled back to 100% before padding is
    ''' added. Example: at zoom 1.5 the width limit is 5400, and text measuring 120 px comes back as
    ''' 80 px plus padding.
    ''' </summary>
    Public Function GetPreferredSize(g As System.Drawing.Graphics, size As System.Drawing.Size, appearance As FarPoint.Win.Spread.Appearance, value As Object, zoomFactor As Single) As System.Drawing.Size Implements FarPoint.Win.Spread.CellType.IRenderer.GetPreferredSize
        ' A zoom of -1 means the sheet's current zoom.
        If zoomFactor = -1 Then zoomFactor = ws.ZoomFactor

        Dim limit = New Size(3600 * zoomFactor, 7200 * zoomFactor)
        ' PaintCell writes the same padding into the appearance before painting, so measured and
        ' painted text use the same inset.
        appearance.CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)
        ' The measuring box sits at the origin, so only its size counts; value goes through as the
        ' header text.
        Dim rText = parseHeader(g, New Rectangle(Nothing, limit), value, appearance.CellPadding, getAlignment(appearance), zoomFactor)
        Dim size1 = zoomSize(rText.Size, 1 / zoomFactor)
        padCellSize(size1, appearance.CellPadding)
        Return size1
    End Function
    ''' <summary>
    ''' Lays text out inside rCell minus the zoomed padding and returns a rectangle of the laid-out
    ''' size, positioned in that inner box by alignment. Example: rCell 0,0,200x100 with zoomed
    ''' padding 3 on every side gives an inner box 3,3,194x94, so lines wrap at 194 px.
    ''' </summary>
    Private Function parseHeader(ByVal g As Graphics, ByVal rCell As Rectangle, ByVal text As String, ByVal cellPadding As FarPoint.Win.Spread.CellPadding, ByVal alignment As enumAlignment, Optional ByVal zoomFactor As Single = -1) As Rectangle
        If zoomFactor = -1 Then zoomFactor = ws.ZoomFactor
        Dim zoomCellPadding = moduleWbGeneral.zoomCellPadding(cellPadding, zoomFactor)
        ' No first-line indent is requested.
        Dim indent = 0
        ' Font and wrap width are both at the same zoom, so wrap points match a zoomed display.
        Dim fontZoomed = getZoomFont(Me.bodyFont, zoomFactor)
        Dim rText = New Rectangle(rCell.Left + zoomCellPadding.Left, rCell.Top + zoomCellPadding.Top, rCell.Width - zoomCellPadding.Horizontal, rCell.Height - zoomCellPadding.Vertical)
        paragraphLines.parse(g, fontZoomed, text, indent, rText.Width)
        ' Only the size of the parsed block is kept; its position comes from placeRectInRect.
        Dim rResult = New Rectangle(Nothing, paragraphLines.size)
        placeRectInRect(rResult, rText, alignment, True, True)
        Return rResult
    End Function
    ''' <summary>
    ''' Background first, then text lines, then grid line, so the grid line sits above the fill and
    ''' the text.
    ''' </summary>
    Private Sub PaintCell(g As System.Drawing.Graphics, r As System.Drawing.Rectangle, appearance As FarPoint.Win.Spread.Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements FarPoint.Win.Spread.CellType.IRenderer.PaintCell
        Dim theme = getApplicationTheme()

        appearance.CellPadding = twipsToPixels(defaultHeaderCellPaddingInTwips)

        Dim foreColor As New Color, backBrush As Brush
        ' Hover wins over selection, and selection over the normal look; this path reads the
        ' SelectedColumnHeader theme entries.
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

        g.FillRectangle(backBrush, r)
        ' The brush is created for this call and used for one fill, so it is disposed straight
        ' away.
        backBrush.Dispose()

        Dim leftTextPadding As Integer, topTextPadding As Integer, textWidth As Integer
        Dim textFlags = getTextFormatFlagsFromAppearance(appearance)

        ' wsParseHeader lays out this value into paragraphLines and returns the text block;
        ' clipping it to r keeps the text inside the cell.
        Dim rText = wsParseHeader(g, paragraphLines, value, r, appearance, zoomFactor)
        rText.Intersect(r)

        leftTextPadding = rText.Left + paragraphLines.paragraphIndent
        topTextPadding = rText.Top
        textWidth = rText.Width - paragraphLines.paragraphIndent

        For iLine = 0 To paragraphLines.lines.Count - 1
            Dim textRectangle = New Rectangle(leftTextPadding, topTextPadding, textWidth, paragraphLines.lineHeight)
            ' Each line is clipped to the cell as well, so lines past the cell bottom shrink to an
            ' empty rectangle.
            textRectangle = Rectangle.Intersect(textRectangle, r)

            ' Drawn with appearance.Font, while parseHeader measures with bodyFont.
            TextRenderer.DrawText(g, paragraphLines.lines(iLine), appearance.Font, textRectangle, foreColor, textFlags)

            topTextPadding += paragraphLines.lineHeight
            leftTextPadding = rText.Left + paragraphLines.lineIndent
            textWidth = rText.Width - paragraphLines.lineIndent
        Next

        rndr.PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
    End Sub

    ''' <summary>
    ''' Icon box at the cell's right edge, placed vertically by the column's header alignment and
    ''' clipped to r. Example: r 0,0,100x21, a 16x16 image, zoomed padding left 2, centred: top =
    ''' CInt(10.5 - 8) = 2, since CInt rounds halves to even; x = 100 - 2 - 16 = 82, giving
    ''' 82,2,16x16.
    ''' </summary>
    Function getImageRectangle(wsColumn As classWsColumn, imageSize As Size, r As Rectangle) As Rectangle
        Dim padding = moduleWbGeneral.zoomCellPadding(wsColumn.cellPadding, wsColumn.worksheet.zoomFactor)
        Dim top As Integer
        Select Case wsColumn.headerAlignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop
                top = r.Top + padding.Top
            Case enumAlignment.VAlignBottom
                top = r.Bottom - padding.Bottom - imageSize.Height
            Case Else
                top = r.Top + CInt(r.Height / 2 - imageSize.Height / 2)
        End Select
        ' The horizontal inset uses padding.Left, measured back from the right edge.
        Dim r_result = New Rectangle(r.Right - padding.Left - imageSize.Width, top, imageSize.Width, imageSize.Height)
        ' A cell narrower than image plus padding cuts the box; with no overlap it becomes empty.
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
    ''' Only rndr's settings are written or read; ws, bodyFont and paragraphLines are not.
    ''' </summary>
    Private Function Serialize(w As System.Xml.XmlTextWriter) As Boolean Implements FarPoint.Win.ISerializeSupport.Serialize
        Return CType(rndr, FarPoint.Win.Spread.CellType.BaseHeaderFlatStyleRenderer).Serialize(w)
    End Function
    Private Function Deserialize(r As System.Xml.XmlNodeReader) As Boolean Implements FarPoint.Win.ISerializeSupport.Deserialize
        Return CType(rndr, FarPoint.Win.Spread.CellType.BaseHeaderFlatStyleRenderer).Deserialize(r)
    End Function
    ''' <summary>
    ''' PDF output uses rndr's own painting, not the themed line layout drawn by PaintCell.
    ''' </summary>
    Private Sub PaintCell_pdf(g As FarPoint.PDF.PdfGraphics, r As System.Drawing.RectangleF, appearance As FarPoint.Win.Spread.Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements FarPoint.Win.Spread.CellType.IPdfSupport.PaintCell
        CType(rndr, FarPoint.Win.Spread.CellType.ColumnHeaderRenderer).PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub
    ''' <summary>
    ''' IDisposable entry point with the same steps as the public Dispose.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        RemoveHandler fonts.displayFontsChanged, AddressOf fonts_displayFontsChanged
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
