' Measures and draws the footer cells of numeric columns in a Spread sheet and colours them from
' the application theme. The constructor stores the sheet, culture, value type, decimals and
' format settings, applies the theme once, and subscribes to theme changes so that refreshTheme
' recolours the renderer again whenever the theme switches. GetPreferredSize and PaintCell pass
' the same stored settings to moduleWbGeneral and classNumericCellMeasurements, so a measured
' footer and a painted footer follow the same formatting rules.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Public Class classNumericColumnFooterRenderer
    Inherits FlatColumnFooterRenderer

    ''' <summary>
    ''' Supplies the zoom factor that GetPreferredSize uses for measuring.
    ''' </summary>
    Private WithEvents ws As SheetView

    Private wsValueType As enumWsValueType

    Private cultureInfo As Globalization.CultureInfo

    Private wsFormatSettings As enumWsFormatSettings

    Private decimals As Double

    Public Sub New(ws As SheetView, cultureInfo As Globalization.CultureInfo, wsValueType As enumWsValueType, decimals As Double, Optional wsFormatSettings As enumWsFormatSettings = enumWsFormatSettings.none)
        Me.ws = ws
        Me.cultureInfo = cultureInfo
        Me.wsValueType = wsValueType
        Me.wsFormatSettings = wsFormatSettings
        Me.decimals = decimals
        ' Calling refreshTheme here sets the colours before the first paint; the handler repeats
        ' it on each later theme change.
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        refreshTheme()
        ' Keeps footer text on a single line, which matches the single-line size that
        ' GetPreferredSize returns.
        WordWrap = False

    End Sub

    Private Sub applicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
        'Set the colors for the column headers
        refreshTheme()
    End Sub

    Public Sub refreshTheme()
        Dim t As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme
        'set the column headers to the background color of the fixed columns
        NormalBackgroundColor = moduleThemes.getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", Nothing, t)
        'set the grid line color to the border color of the header
        GridLineNormalColor = moduleThemes.getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", Nothing, t)
        'highlighted column header background color
        ContainSelectBackColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\Styles\Highlight\Background", Nothing, t)
        ' The active foreground is a fixed red, not a theme colour.
        ActiveForeColor = Color.Red
        ActiveMouseOverBackColor = moduleThemes.getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", Nothing, t)
        GridLineActiveColor = moduleThemes.getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\Border\Color", Nothing, t)
        ActiveFontStyle = FontStyle.Regular
    End Sub


    ''' <summary>
    ''' Declared Overrides, so it also runs when called through the base renderer's type.
    ''' </summary>
    Public Overrides Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size
        ' Padding is converted from twips to pixels here exactly as in PaintCell, so the measured
        ' width matches the painted one.
        appearance.CellPadding = moduleSysGraphics.twipsToPixels(moduleWbGeneral.defaultValueCellPaddingInTwips)
        ' Measures with the sheet's own ZoomFactor; the zoomFactor argument is not used.
        Dim returnvalue As Size = moduleWbGeneral.getPreferredSize(g, value, appearance, ws.ZoomFactor, cultureInfo, wsValueType, decimals, False, True, wsFormatSettings)
        ' Scales the measurement back to zoom 1, so at zoom 2 a measured 120 x 40 size is returned
        ' as 60 x 20.
        Return zoomSize(returnvalue, 1 / ws.ZoomFactor)
    End Function

    Public Overrides Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
        appearance.CellPadding = moduleSysGraphics.twipsToPixels(moduleWbGeneral.defaultValueCellPaddingInTwips)

        ' The measurements are taken from the real value before the base class paints.
        Dim numericCellMeasurments As New classNumericCellMeasurements(g, r, value, appearance, isSelected, isLocked, zoomFactor, cultureInfo, wsValueType, wsFormatSettings, decimals)

        ' The base renderer receives Nothing as its value, so it draws only the background; the
        ' numeric text is drawn afterwards by classNumericCellMeasurements.paint, and no text is
        ' drawn twice.
        MyBase.PaintCell(g, r, appearance, Nothing, isSelected, isLocked, zoomFactor)

        'set the font color for the hot, highlighted and normal states
        If appearance.MouseOver Then
            numericCellMeasurments.forecolor = moduleThemes.getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", Nothing)
        ElseIf appearance.ContainsSelection Then
            numericCellMeasurments.forecolor = moduleThemes.getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", Nothing)
        Else
            numericCellMeasurments.forecolor = moduleThemes.getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing)
        End If

        classNumericCellMeasurements.paint(g, r, numericCellMeasurments)
        ' The grid line is drawn last so that it stays on top of the painted text.
        PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)

    End Sub

End Class
