''' <summary>
''' Paints and measures spreadsheet column header cells by extending the flat column header
''' renderer. PaintCell fills a theme-dependent background for the mouse-over, selected or normal
''' state. When the cell value is a classWsColumn, it then draws the column's header text, scaled by
''' the zoom factor and placed by the column's header alignment, followed by the grid line.
''' GetPreferredSize and getHeaderPreferredSize measure text plus zoomed padding, capped by a
''' maximum width. refreshTheme copies theme colors into the inherited renderer color properties.
''' </summary>
Public Class classWsColumnHeaderRenderer
    Inherits FarPoint.Win.Spread.CellType.FlatColumnHeaderRenderer

    Private vectorGraphics As classVectorGraphics
    Private imageForecolor As Color

    Private forecolorIsBlack As Boolean
    Private _font As Font

    Property cellHorizontalAlignment As FarPoint.Win.Spread.CellHorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.General
    Property cellVerticalAlignment As FarPoint.Win.Spread.CellVerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Bottom
    Property defaultMarginInTwips As Integer

    Sub New()
        MyBase.New()

        Me.ActiveFontStyle = FontStyle.Regular
        Me.WordWrap = False
        ' Each displayFontsChanged from fonts replaces _font with the new group's body font.
        AddHandler fonts.displayFontsChanged, AddressOf fonts_displayFontsChanged
        vectorGraphics = New classVectorGraphics
    End Sub

    Private Sub fonts_displayFontsChanged(sender As Object, e As classFonts.classFontGroup)
        _font = e.body
    End Sub

    Overrides Sub PaintCellGridLine(g As Graphics,
                                    x As Integer,
                                    y As Integer,
                                    width As Integer,
                                    height As Integer,
                                    appearance As FarPoint.Win.Spread.Appearance)

        Dim rect = New Rectangle(x, y, width, height)
        MyBase.PaintCellGridLine(g, x, y, width, height, appearance)
    End Sub


    Overrides Sub PaintCell(g As Graphics,
                                  r As Rectangle,
                                  appearance As FarPoint.Win.Spread.Appearance,
                                  value As Object,
                                  isSelected As Boolean,
                                  isLocked As Boolean,
                                  zoomFactor As Single)

        ' The text box width is the cell width minus horizontal padding; every horizontal
        ' alignment uses this same width and only moves its left edge.
        Dim columnWidth As Integer = r.Width - appearance.CellPadding.Horizontal
        Dim font As Font = appearance.Font
        Dim rect As Rectangle = New Rectangle(r.X, r.Y, r.Width, r.Height)
        Dim foreColor As Color
        Dim backBrush As Brush
        Dim applicationTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()

        If appearance.MouseOver Then
            backBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background",
                                                Color.Red, r, applicationTheme)

            foreColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", , applicationTheme)
        ElseIf appearance.ContainsSelection Then
            backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\SelectedColumnHeader\Background",
                                                Color.Red, r, applicationTheme)

            foreColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", , applicationTheme)
        Else
            backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\Fixed\Background",
                                                Color.Red, r, applicationTheme)

            foreColor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", , applicationTheme)
        End If

        ' The whole cell is filled before the value is checked, so non-column values still get the
        ' themed background, but the text and grid line below are painted only for a column value.
        g.FillRectangle(backBrush, rect)
        Dim textSize As Size

        Dim wsColumn As classWsColumn = TryCast(value, classWsColumn)

        If Not wsColumn Is Nothing Then
            ' A scaled font is created only when zoom differs from 1 and is disposed under the
            ' same condition after drawing; at zoom 1 appearance.Font is used as is and must not
            ' be disposed here.
            If zoomFactor <> 1 Then font = New Font(font.FontFamily, font.SizeInPoints * zoomFactor, font.Style)
            textSize = moduleSysGraphics.measureTextSize(wsColumn.header, g, font)
            Dim textY As Integer

            ' Worked example: r.Top = 0, r.Height = 25, top and bottom padding 2, text height 14
            ' gives rowHeight 20 and textRowHeight 14. Middle alignment puts the text at 0 + 2 + 1
            ' + 10 - 7 = 6, bottom alignment at 25 - 2 - 14 = 9. Text taller than the row is cut
            ' to rowHeight.
            Dim rowHeight = r.Height - 1 - appearance.CellPadding.Vertical
            Dim textRowHeight = Math.Min(rowHeight, textSize.Height)

            Select Case wsColumn.headerAlignment And enumAlignment.VAlign
                Case enumAlignment.VAlignTop
                    textY = r.Top + appearance.CellPadding.Top + 1
                Case enumAlignment.VAlignMiddle
                    ' The / operator yields a Double, and assigning it to the Integer textY rounds
                    ' to the nearest whole number with halves going to even.
                    textY = r.Top + appearance.CellPadding.Top + 1 + rowHeight / 2 - textRowHeight / 2
                Case Else
                    textY = r.Bottom - appearance.CellPadding.Bottom - textRowHeight
            End Select

            Dim textR As Rectangle

            ' Any alignment other than center or right, including an unset one, falls through to
            ' left alignment.
            Select Case wsColumn.headerAlignment And enumAlignment.HAlign
                Case enumAlignment.HAlignCenter
                    textR = New Rectangle(r.Left + appearance.CellPadding.Left + (r.Width - columnWidth) / 2, textY,
                                          columnWidth, textRowHeight)

                Case enumAlignment.HAlignRight
                    textR = New Rectangle(r.Right - 1 - appearance.CellPadding.Right - columnWidth, textY, columnWidth,
                                          textRowHeight)

                Case Else
                    textR = New Rectangle(r.Left + appearance.CellPadding.Left, textY, columnWidth, textRowHeight)
            End Select

            Dim flags As TextFormatFlags = moduleWbGeneral.getTextFormatFlagsFromAppearance(appearance)
            ' A transparent back color keeps the themed fill visible behind the text.
            TextRenderer.DrawText(g, wsColumn.header, font, textR, foreColor, Color.Transparent, flags)
            If zoomFactor <> 1 Then font.Dispose()
            PaintCellGridLine(g, rect.X, rect.Y, rect.Width, rect.Height, appearance)
        End If
        backBrush.Dispose()
    End Sub


    ''' <summary>
    ''' Declared Overloads rather than Overrides, so a call made through a FlatColumnHeaderRenderer
    ''' reference reaches the base implementation, not this one. For a classWsColumn value the
    ''' measured text is wsColumn.ToString, using the appearance font and padding at the given zoom.
    ''' </summary>
    Overloads Function GetPreferredSize(g As Graphics,
                                        size As Size,
                                        appearance As FarPoint.Win.Spread.Appearance,
                                        value As Object,
                                        zoomFactor As Single) As Size

        Dim result As Size

        Dim wsColumn = TryCast(value, classWsColumn)

        If Not IsNothing(wsColumn) Then
            result = Me.getHeaderPreferredSize(g,
                                               appearance.Font,
                                               wsColumn.ToString,
                                               appearance.CellPadding,
                                               zoomFactor:=zoomFactor)
        Else
            result = MyBase.GetPreferredSize(g, size, appearance, value, zoomFactor)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Measures text with the font scaled by zoomFactor and adds the zoomed padding. Only the width
    ''' is capped, by maxWidth after both are scaled by zoom and reduced by horizontal padding; the
    ''' height is never capped.
    ''' </summary>
    Function getHeaderPreferredSize(g As Graphics,
                                    font As Font,
                                    text As String,
                                    cellPadding As FarPoint.Win.Spread.CellPadding,
                                    Optional maxWidth As Integer = -1,
                                    Optional zoomFactor As Single = 1) As Size

        ' -1 selects the default cap, the maximum header width converted from twips to pixels.
        If maxWidth = -1 Then maxWidth = twipsToPixels(WS_MAXIMUM_COLUMN_HEADER_WIDTH_IN_TWIPS)
        Dim padding = zoomCellPadding(cellPadding, zoomFactor)

        If zoomFactor <> 1 Then
            font = New Font(font.FontFamily, font.SizeInPoints * zoomFactor, font.Style)
            maxWidth = maxWidth * zoomFactor
        End If

        ' Example at zoom 1 with horizontal padding 4 and maxWidth 300: the cap becomes 296, so a
        ' 120-pixel text gives width min(296, 124) = 124, while a 400-pixel text gives 296.
        maxWidth -= cellPadding.Horizontal * zoomFactor
        Dim textSize As Size = measureTextSize(text, g, font)
        ' The scaled font exists only for this measurement; at zoom 1 the caller's font is left
        ' alone.
        If zoomFactor <> 1 Then font.Dispose()

        Return New Rectangle(0, 0,
                             Math.Min(maxWidth, textSize.Width + padding.Horizontal),
                             textSize.Height + padding.Vertical).Size
    End Function

    Private Sub _DpiChangedBeforeParent(ByVal sender As Object, ByVal e As EventArgs)
        refreshDpi()
    End Sub

    Private Sub refreshDpi()
        ' Each DPI refresh replaces vectorGraphics with a new instance.
        vectorGraphics = New classVectorGraphics
    End Sub

    Private Sub ApplicationThemeChanged()
        refreshTheme()
    End Sub

    ''' <summary>
    ''' Fills the inherited renderer color properties from the current theme, used when the base
    ''' class paints its own parts such as the grid line. The selected and mouse-over backgrounds
    ''' both come from the selected column header background.
    ''' </summary>
    Private Sub refreshTheme()
        Dim applicationTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()
        ' SystemColors.ControlText is passed as the fallback for the theme foreground used for
        ' images.
        imageForecolor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", SystemColors.ControlText, applicationTheme)
        ' forecolorIsBlack is worked out here, so it follows only the color read in the latest
        ' refreshTheme.
        forecolorIsBlack = (imageForecolor = Color.Black)
        NormalBackgroundColor = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", , applicationTheme)

        GridLineNormalColor = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", ,
                                            applicationTheme)

        ContainSelectBackColor =
            getThemeBackgroundColor("C1FlexGrid\Styles\SelectedColumnHeader\Background", , applicationTheme)

        ActiveForeColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", , applicationTheme)

        ActiveMouseOverBackColor =
            getThemeBackgroundColor("C1FlexGrid\Styles\SelectedColumnHeader\Background", , applicationTheme)

        GridLineActiveColor =
            getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\Border\Color", , applicationTheme)
    End Sub
End Class
