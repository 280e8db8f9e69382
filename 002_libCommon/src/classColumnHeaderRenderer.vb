''' <summary>
''' Column header painter for sheets whose header cells hold any object: the object's text (line
''' breaks kept, long lines wrapped) is drawn on a theme background, aligned by the cell's
''' alignment and scaled with the sheet zoom.
''' </summary>
Public Class classColumnHeaderRenderer
    Inherits FarPoint.Win.Spread.CellType.FlatColumnHeaderRenderer

    Private ws As FarPoint.Win.Spread.SheetView
    ''' <summary>
    ''' Refilled by every parse, so it holds the lines of the cell handled last.
    ''' </summary>
    Private paragraphLines As New classParagraphLines

    Sub New(ByVal ws As FarPoint.Win.Spread.SheetView)
        MyBase.New()
        Me.ws = ws
        Me.ActiveFontStyle = FontStyle.Regular
        Me.WordWrap = False
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        refreshTheme()
    End Sub

    Private Sub applicationThemeChanged(ByVal e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub

    Private Sub refreshTheme()
        Dim applicationTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()
        NormalBackgroundColor = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", , applicationTheme)
        GridLineNormalColor = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", , applicationTheme)
        ContainSelectBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedColumnHeader\Background", , applicationTheme)
        ActiveForeColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", , applicationTheme)
        ActiveMouseOverBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedColumnHeader\Background", , applicationTheme)
        GridLineActiveColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\Border\Color", , applicationTheme)
    End Sub

    ''' <summary>
    ''' Mouse-over wins over selection when the colours are chosen. The grid line is drawn last.
    ''' </summary>
    Public Overrides Sub PaintCell(ByVal g As Graphics, ByVal r As Rectangle, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single)
        Dim applicationTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()
        Dim foreColor As Color
        Dim backBrush As Brush
        If appearance.MouseOver Then
            backBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background", Color.Red, r, applicationTheme)
            foreColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", , applicationTheme)
        ElseIf appearance.ContainsSelection Then
            backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\SelectedColumnHeader\Background", Color.Red, r, applicationTheme)
            foreColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", , applicationTheme)
        Else
            backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\Fixed\Background", Color.Red, r, applicationTheme)
            foreColor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", , applicationTheme)
        End If
        g.FillRectangle(backBrush, r)
        backBrush.Dispose()

        If Not IsNothing(value) Then
            Dim rText As Rectangle = wsParseHeader(g, paragraphLines, value.ToString, r, appearance, zoomFactor)
            Dim flags As TextFormatFlags = getTextFormatFlagsFromAppearance(appearance)
            Dim top As Integer = rText.Top
            For iLine As Integer = 0 To paragraphLines.lines.Count - 1
                Dim lineRectangle As Rectangle = Rectangle.Intersect(New Rectangle(rText.Left, top, rText.Width, paragraphLines.lineHeight), r)
                TextRenderer.DrawText(g, paragraphLines.lines(iLine), appearance.Font, lineRectangle, foreColor, flags)
                top += paragraphLines.lineHeight
            Next
        End If

        PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
    End Sub

    ''' <summary>
    ''' The wrapped text at the sheet zoom, scaled back to zoom 1, plus padding. Lines are wrapped
    ''' at the widest column header allowed.
    ''' </summary>
    Public Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal size As Size, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal zoomFactor As Single) As Size
        If IsNothing(value) Then Return MyBase.GetPreferredSize(g, size, appearance, value, zoomFactor)
        Dim zoom As Single = ws.ZoomFactor
        Dim font As Font = getZoomFont(appearance.Font, zoom)
        Dim padding As FarPoint.Win.Spread.CellPadding = zoomCellPadding(appearance.CellPadding, zoom)
        Dim maxWidth As Integer = CInt(twipsToPixels(WS_MAXIMUM_COLUMN_HEADER_WIDTH_IN_TWIPS) * zoom) - padding.Horizontal
        Dim textSize As Size = paragraphLines.parse(g, font, value.ToString, 0, maxWidth)
        Dim result As Size = zoomSize(textSize, 1 / zoom)
        padCellSize(result, appearance.CellPadding)
        Return result
    End Function

End Class
