' Custom painting for FarPoint Spread grids: renderers that suppress column footer and focus
' drawing, scroll bar renderers whose colors follow the application's C1 theme, and a layout
' helper for numeric cells. Both scroll bar renderers read the same theme paths at construction
' and again whenever the application theme changes. For a numeric cell, the
' classNumericCellMeasurements constructor runs load, measure and place in that order, and each
' step reads what the previous one set. The shared paint method then draws the sign, the negative
' signs and the value from the stored rectangles.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Themes
Imports FarPoint.Win.Spread
Imports FarPoint.Win
Imports FarPoint.Win.Spread.CellType
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleSysEnums
Imports libCommon.moduleSvg
Imports libCommon.moduleSysGraphics
Imports libCommon.moduleWbGeneral


''' <summary>
''' Both overrides are empty, so column footers draw neither grid lines nor any header face, text or
''' image.
''' </summary>
Public Class classBlankColumnFooterRenderer

    Inherits FarPoint.Win.Spread.CellType.FlatColumnFooterRenderer


    Public Overrides Sub PaintCellGridLine(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, appearance As FarPoint.Win.Spread.Appearance)
    End Sub


    Public Overrides Sub PaintHeader(g As Graphics, r As Rectangle, rectTextIn As Rectangle, backColor As Color, foreColor As Color, font As Font, halign As FarPoint.Win.HorizontalAlignment, valign As FarPoint.Win.VerticalAlignment, pressed As Boolean, focus As Boolean, text As String, textDown As String, nAlign As FarPoint.Win.ButtonTextAlign, textOrientation As FarPoint.Win.TextOrientation, wordWrap As Boolean, shadowSize As Integer, darkColor As Color, lightColor As Color, pictUp As Image, pictDown As Image, bLocked As Boolean, prefix As System.Drawing.Text.HotkeyPrefix, style As FarPoint.Win.VisualStyles, mouseOver As Boolean, rightToLeft As Boolean, appearance As FarPoint.Win.Spread.Appearance, textRotationAngle As Double, zoomFactor As Single)
    End Sub

End Class

Public Class classFlatScrollBarRenderer


    Inherits FlatScrollBarRenderer

    ''' <summary>
    ''' Handler for the theme-changed event hooked in the constructor. New colors take effect only
    ''' after refreshTheme resets them.
    ''' </summary>
    Private Sub ApplicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)

        refreshTheme()

    End Sub

    Private Sub refreshTheme()

        ' Reads the current theme once, so all five colors come from the same theme. The two
        ' border colors share one theme path, as do the back color and the track background.
        Dim c1theme As C1Theme = moduleThemes.getApplicationTheme

        ArrowColor = moduleThemes.getThemeColor("C1ScrollBar\Buttons\Default\ArrowColor", Nothing, c1theme)
        BackColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\TrackBackground", Nothing, c1theme)
        BorderActiveColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\Default\BorderColor", Nothing, c1theme)
        BorderColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\Default\BorderColor", Nothing, c1theme)
        TrackBarBackColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\TrackBackground", Nothing, c1theme)

    End Sub

    Public Sub New()

        MyBase.New()

        ' Subscribing before the first refresh means any later theme change recolors this renderer
        ' too.
        AddHandler C1ThemeController.ApplicationThemeChanged, AddressOf ApplicationThemeChanged
        refreshTheme()

    End Sub

End Class

''' <summary>
''' Wraps its own FlatScrollBarRenderer and forwards every drawing call to it unchanged. The look is
''' the flat renderer's with theme colors, and the wrapper adds cloning and serialization.
''' </summary>
Public Class classMyScrollbarRenderer
    Implements FarPoint.Win.Spread.IScrollBarRenderer, ISerializeSupport

    ''' <summary>
    ''' Owned by this instance: refreshTheme writes its colors and each Draw method delegates to it.
    ''' </summary>
    Private renderer As New FarPoint.Win.Spread.FlatScrollBarRenderer

    Private Sub ApplicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)

        refreshTheme()

    End Sub

    Private Sub refreshTheme()

        Dim c1theme As C1Theme = moduleThemes.getApplicationTheme

        ' Uses the same theme paths as classFlatScrollBarRenderer, but applies them to the wrapped
        ' renderer instead of a base class.
        renderer.ArrowColor = moduleThemes.getThemeColor("C1ScrollBar\Buttons\Default\ArrowColor", Nothing, c1theme)
        renderer.BackColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\TrackBackground", Nothing, c1theme)
        renderer.BorderActiveColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\Default\BorderColor", Nothing, c1theme)
        renderer.BorderColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\Default\BorderColor", Nothing, c1theme)
        renderer.TrackBarBackColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\TrackBackground", Nothing, c1theme)

    End Sub

    Public Sub New()

        AddHandler C1ThemeController.ApplicationThemeChanged, AddressOf ApplicationThemeChanged
        refreshTheme()

    End Sub

    Public Sub DrawArrowButton(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawArrowButton
        renderer.DrawArrowButton(g, bounds, element)
    End Sub

    Public Sub DrawHorizontalThumb(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawHorizontalThumb

        renderer.DrawHorizontalThumb(g, bounds, element)

    End Sub

    Public Sub DrawHorizontalThumbGrip(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawHorizontalThumbGrip
        renderer.DrawHorizontalThumbGrip(g, bounds, element)
    End Sub

    Public Sub DrawLeftHorizontalTrack(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawLeftHorizontalTrack
        renderer.DrawLeftHorizontalTrack(g, bounds, element)
    End Sub

    Public Sub DrawLowerVerticalTrack(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawLowerVerticalTrack
        renderer.DrawLowerVerticalTrack(g, bounds, element)
    End Sub

    Public Sub DrawRightHorizontalTrack(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawRightHorizontalTrack
        renderer.DrawRightHorizontalTrack(g, bounds, element)
    End Sub

    Public Sub DrawUpperVerticalTrack(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawUpperVerticalTrack
        renderer.DrawUpperVerticalTrack(g, bounds, element)
    End Sub

    Public Sub DrawVerticalThumb(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawVerticalThumb
        renderer.DrawVerticalThumb(g, bounds, element)
    End Sub

    Public Sub DrawVerticalThumbGrip(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawVerticalThumbGrip
        renderer.DrawVerticalThumbGrip(g, bounds, element)
    End Sub

    Public Sub DrawCustomButton(g As Graphics, bounds As Rectangle, element As FarPoint.Win.Spread.FpScrollBarButton) Implements FarPoint.Win.Spread.IScrollBarRenderer.DrawCustomButton
        renderer.DrawCustomButton(g, bounds, element)
    End Sub

    ''' <summary>
    ''' Returns a fresh instance rather than copying fields. The new one hooks the theme event and
    ''' reads the current theme itself. This instance's only state is those theme-derived colors.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Clone = New classMyScrollbarRenderer
    End Function

    ''' <summary>
    ''' Nothing is assigned to the result, so the function returns its default value, False.
    ''' </summary>
    Public Function Deserialize(r As Xml.XmlNodeReader) As Boolean Implements ISerializeSupport.Deserialize
        'do nothing!
    End Function

    ''' <summary>
    ''' As with Deserialize, no result is assigned, so False is returned.
    ''' </summary>
    Public Function Serialize(w As Xml.XmlTextWriter) As Boolean Implements ISerializeSupport.Serialize
        'do nothing!
    End Function

End Class


''' <summary>
''' Focus indicator that outlines the cell in pink and ignores the edge flags.
''' </summary>
Public Class classWbLostFocusIndicator
    Implements FarPoint.Win.Spread.IFocusIndicatorRenderer

    Public Sub New()

    End Sub

    Public Sub Paint(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, left As Boolean, top As Boolean, right As Boolean, bottom As Boolean) Implements FarPoint.Win.Spread.IFocusIndicatorRenderer.Paint

        ' create pen
        Using pen As New Pen(Color.Pink)

            ' DrawRectangle covers width + 1 by height + 1 pixels, so shrinking by 2 keeps the
            ' outline inside the cell, and Math.Max stops a one-pixel cell from giving a negative
            ' size. Example: a 64 by 20 cell is outlined from x to x+62 and from y to y+18.
            width = Math.Max(width - 2, 0)
            height = Math.Max(height - 2, 0)

            Dim rectFocus As New Rectangle(x, y, width, height)

            ' draw focus rectangle
            g.DrawRectangle(pen, rectFocus)

        End Using

    End Sub

End Class

''' <summary>
''' Focus indicator whose Paint draws nothing, which hides the focus rectangle wherever it is
''' assigned.
''' </summary>
Public Class classWbLostFocusIndicatorBlank
    Implements FarPoint.Win.Spread.IFocusIndicatorRenderer

    Public Sub New()

    End Sub

    Public Sub Paint(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, left As Boolean, top As Boolean, right As Boolean, bottom As Boolean) Implements FarPoint.Win.Spread.IFocusIndicatorRenderer.Paint
    End Sub

End Class

''' <summary>
''' Holds the text pieces of one numeric cell, their measured sizes (s prefix) and their placed
''' rectangles (r prefix), built by the constructor and read by the shared paint method.
''' </summary>
Public Class classNumericCellMeasurements

    Public Property leftSign As String
    Public Property leftNegativeSign As String
    Public Property absoluteValue As String
    Public Property rightNegativeSign As String
    Public Property rightSign As String

    Public Property sLeftSign As Drawing.Size
    Public Property sLeftNegativeSign As Drawing.Size
    Public Property sAbsoluteValue As Drawing.Size
    Public Property sRightNegativeSign As Drawing.Size
    Public Property sRightSign As Drawing.Size

    ''' <summary>
    ''' The cell rectangle minus the zoomed padding. The oversize test and all placement measure
    ''' against it.
    ''' </summary>
    Public Property rAvailable As Drawing.Rectangle
    Public Property rLeftSign As Drawing.Rectangle
    Public Property rLeftNegativeSign As Drawing.Rectangle
    Public Property rAbsoluteValue As Drawing.Rectangle
    Public Property rRightNegativeSign As Drawing.Rectangle
    Public Property rRightSign As Drawing.Rectangle

    ReadOnly Property preferredSize() As Drawing.Size

    Public Property zoomFont As Font
    Public Property zoomCellPadding As CellPadding

    Public Property forecolor As Color
    Public Property backcolor As Color

    Public Property isError As Boolean
    Public Property isNegative As Boolean
    Public Property isZero As Boolean
    Public Property isNil As Boolean
    Public Property hideSign As Boolean

    Public Property signAlignment As enumAlignment
    Public Property negativeSignLocation As enumNegativeSignLocation

    ''' <summary>
    ''' True when the pieces do not fit in rAvailable. The value is then replaced by asterisks and
    ''' every sign text is cleared.
    ''' </summary>
    Public Property oversize As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fonts and colors come from the selection settings first, then the lock settings, then the
    ''' normal appearance, so a selected locked cell shows selection styling.
    ''' </summary>
    Public Sub New(g As Graphics, rCell As Rectangle, value As Object, ByRef appearance As Appearance,
                   isSelected As Boolean, isLocked As Boolean,
                       zoomfactor As Single, cultureInfo As System.Globalization.CultureInfo, wsValueType As enumWsValueType, wsFormatSettings As enumWsFormatSettings,
                       decimals As Double)

        '*** set text cell attributes based on whether cell is selected or locked
        If isSelected Then
            zoomFont = getZoomFont(appearance.SelectionFont, zoomfactor)
            forecolor = appearance.SelectionForeColor
            backcolor = appearance.SelectionBackColor

        ElseIf isLocked Then
            zoomFont = getZoomFont(appearance.LockFont, zoomfactor)
            forecolor = appearance.LockForeColor
            backcolor = appearance.LockBackColor

        Else
            zoomFont = getZoomFont(appearance.Font, zoomfactor)
            forecolor = appearance.ForeColor
            backcolor = appearance.BackColor

        End If

        '*** get zoomed cellPadding
        zoomCellPadding = moduleWbGeneral.zoomCellPadding(appearance.CellPadding, zoomfactor)

        '*** get cell padded rectangle
        rAvailable = moduleWbGeneral.padCellRectangle(rCell, zoomCellPadding)

        ' load must come first, because measure branches on signAlignment, negativeSignLocation,
        ' isError and hideSign. place then needs every size that measure sets.
        load(value, cultureInfo, wsValueType, wsFormatSettings)

        measure(g, value, cultureInfo, wsValueType, wsFormatSettings, decimals)

        place(rCell, appearance)

    End Sub

    ''' <summary>
    ''' Sets the error, nil, zero and negative flags and chooses the sign texts. Value types other
    ''' than number, currency and percent leave isZero and isNegative False.
    ''' </summary>
    Private Sub load(value As Object, cultureInfo As System.Globalization.CultureInfo, wsValueType As enumWsValueType, wsFormatSettings As enumWsFormatSettings)

        '*** assess value
        If wsValueIsError(value) Then

            '*** value is an error
            isNegative = False

            ' Nil counts as a kind of error value here, but only isNil is set. isError stays
            ' False, so later code handles nil through the non-error branches.
            If wsValueIsNil(value) Then
                isNil = True
                ' Either the nil-specific flag or the general hideSign flag hides the sign.
                ' Example: with only hideNilSign set, a nil value hides its sign but a normal
                ' number does not.
                hideSign = (wsFormatSettings And (enumWsFormatSettings.hideNilSign Or enumWsFormatSettings.hideSign)) <> 0
            Else
                isError = True
                hideSign = (wsFormatSettings And (enumWsFormatSettings.hideErrorSign Or enumWsFormatSettings.hideSign)) <> 0
            End If

        Else

            '*** value is not an error
            isError = False

            '*** if value has decimals then assess the numeric value
            Select Case wsValueType

                Case enumWsValueType.number, enumWsValueType.currency

                    Dim v As Decimal

                    ' The TryParse result is ignored. Text that does not parse leaves v at 0, so
                    ' it counts as zero and not negative.
                    Decimal.TryParse(value, v)

                    isZero = v = 0

                    isNegative = v < 0

                Case enumWsValueType.percent

                    Dim v As Single

                    ' Percent values are parsed as Single, and the same zero-on-failure rule
                    ' applies.
                    Single.TryParse(value, v)

                    isZero = v = 0

                    isNegative = v < 0

            End Select

            ' Value types outside the Select never set isZero, so only the general hideSign flag
            ' can hide their sign.
            If isZero Then
                hideSign = (wsFormatSettings And (enumWsFormatSettings.hideZeroSign Or enumWsFormatSettings.hideSign)) <> 0
            Else
                hideSign = (wsFormatSettings And enumWsFormatSettings.hideSign) <> 0
            End If

        End If

        ' The returned alignment decides whether the left or the right sign is measured, placed
        ' and painted.
        signAlignment _
            = setSigns(leftSign, rightSign, isNegative, cultureInfo, wsValueType)

        ' The returned location says which negative-sign texts take room. They are measured even
        ' for positive values, so positive and negative cells reserve the same space.
        negativeSignLocation _
            = setNegativeSigns(leftNegativeSign, rightNegativeSign, cultureInfo, wsValueType)

    End Sub

    Private Sub measure(g As Graphics, value As Object, cultureInfo As System.Globalization.CultureInfo, wsValueType As enumWsValueType, wsFormatSettings As enumWsFormatSettings, decimals As Double)

        '*** get measurements

        Select Case signAlignment

            Case enumAlignment.HAlignLeft

                sLeftSign = measureTextSize(leftSign, g, zoomFont)

                sRightSign = New Size(0, 0)

            Case enumAlignment.HAlignRight

                sLeftSign = New Size(0, 0)

                sRightSign = measureTextSize(rightSign, g, zoomFont)

        End Select

        Select Case negativeSignLocation

            Case enumNegativeSignLocation.left

                sLeftNegativeSign = measureTextSize(leftNegativeSign, g, zoomFont)

                sRightNegativeSign = New Size(0, 0)

            Case enumNegativeSignLocation.right

                sLeftNegativeSign = New Size(0, 0)

                sRightNegativeSign = measureTextSize(rightNegativeSign, g, zoomFont)

            Case enumNegativeSignLocation.both

                sLeftNegativeSign = measureTextSize(leftNegativeSign, g, zoomFont)
                sRightNegativeSign = measureTextSize(rightNegativeSign, g, zoomFont)

        End Select

        ' Formats with hideSign forced on, so the number text carries no sign. The signs are
        ' measured and drawn as separate pieces around it.
        absoluteValue _
            = formatWsValue(value, wsValueType, cultureInfo, decimals, True, False, wsFormatSettings Or enumWsFormatSettings.hideSign, False)

        If String.IsNullOrEmpty(absoluteValue) Then
            ' An empty value gets zero width but keeps a text line's height, so vertical placement
            ' still has a height to work with.
            sAbsoluteValue = New Size(0, measureTextSize("(", g, zoomFont).Height)
        Else
            sAbsoluteValue = measureTextSize(absoluteValue, g, zoomFont)
        End If

        '*** is it oversize
        If isError Then
            ' Errors count the value with the right-side pieces only; the left sign and left
            ' negative sign are left out.
            oversize = sAbsoluteValue.Width + sRightNegativeSign.Width + sRightSign.Width > rAvailable.Width
        Else
            ' A hidden sign is not painted, so it takes no room.
            oversize = If(hideSign, 0, sLeftSign.Width + sRightSign.Width) + sLeftNegativeSign.Width + sAbsoluteValue.Width + sRightNegativeSign.Width > rAvailable.Width
        End If

        If oversize Then

            '*** set text for oversize
            Dim widthText As Integer = measureTextSize("*", g, zoomFont).Width

            '*** find number of character that will fit into the available width
            Dim nChars As Integer = 0

            If rAvailable.Width > 0 Then
                ' Fix truncates, so only whole asterisks fit. Example: 50 pixels available and a
                ' 7-pixel asterisk give 7 asterisks (49 pixels). With no positive width the text
                ' stays empty.
                nChars = CInt(Fix(rAvailable.Width / widthText))
            End If

            '*** text of stars to fill cell
            absoluteValue = New String("*"c, nChars)
            sAbsoluteValue = measureTextSize(absoluteValue, g, zoomFont)

            ' Clearing the texts leaves nothing to draw for the signs, though their sizes and
            ' rectangles keep the earlier measurements.
            leftSign = ""
            leftNegativeSign = ""
            rightNegativeSign = ""
            rightSign = ""

        End If

    End Sub

    Private Sub place(rCell As Rectangle, appearance As Appearance)

        '*** vertical placement
        Dim yText As Integer

        ' Top and bottom align the value's height to the padded edges, and any other setting
        ' centers it. Example: top 10, height 20 and a text height of 14 give 10 + 10 - 7 = 13.
        Select Case appearance.VerticalAlignment

            Case CellVerticalAlignment.Top

                yText = rAvailable.Top

            Case CellVerticalAlignment.Bottom

                yText = rAvailable.Bottom - sAbsoluteValue.Height

            Case Else

                yText = rAvailable.Top + rAvailable.Height / 2 - sAbsoluteValue.Height / 2

        End Select

        '*** horizontal placement
        rLeftSign = New Rectangle(New Point(rAvailable.Left, yText), sLeftSign)
        ' The left pieces stack from the left edge (sign, then left negative sign). The right
        ' pieces stack from the right edge (sign outermost, then the right negative sign inside
        ' it). Zero-width pieces collapse, so their neighbours take their place.
        rLeftNegativeSign = New Rectangle(New Point(rLeftSign.Right, yText), sLeftNegativeSign)
        rRightSign = New Rectangle(New Point(rAvailable.Right - sRightSign.Width, yText), sRightSign)
        rRightNegativeSign = New Rectangle(New Point(rRightSign.Left - sRightNegativeSign.Width, yText), sRightNegativeSign)

        '*** horizontal alignment
        Select Case appearance.HorizontalAlignment

            ' Left alignment starts the value just after the left negative sign. Right alignment
            ' ends it at the right negative sign.
            Case CellHorizontalAlignment.Left
                rAbsoluteValue = New Rectangle(New Point(rLeftNegativeSign.Right, yText), sAbsoluteValue)

            Case CellHorizontalAlignment.Right
                rAbsoluteValue = New Rectangle(New Point(rRightNegativeSign.Left - sAbsoluteValue.Width, yText), sAbsoluteValue)

            Case Else
                ' Centers the value in the gap between the negative signs. Example: a gap from 20
                ' to 100 and a value width of 30 give 20 + 40 - 15 = 45.
                rAbsoluteValue = New Rectangle(New Point(rLeftNegativeSign.Right + (rRightNegativeSign.Left - rLeftNegativeSign.Right) / 2 - sAbsoluteValue.Width / 2, yText), sAbsoluteValue)

        End Select

    End Sub

    ''' <summary>
    ''' Draws from a finished measurements object, with r as the area to clip to. The sign and value
    ''' rectangles are intersected with r, and all text is drawn without prefix handling or padding.
    ''' </summary>
    Public Shared Sub paint(g As Graphics, r As Rectangle, measurements As classNumericCellMeasurements)

        '*** paint
        Dim text As String
        Dim rText As Rectangle

        ' Error values skip every sign and draw only the value text.
        If Not measurements.isError Then

            If Not measurements.hideSign Then

                '*** paint sign
                If measurements.signAlignment = enumAlignment.HAlignLeft Then
                    text = measurements.leftSign
                    rText = Rectangle.Intersect(r, measurements.rLeftSign)
                Else
                    text = measurements.rightSign
                    rText = Rectangle.Intersect(r, measurements.rRightSign)
                End If
                TextRenderer.DrawText(g, text, measurements.zoomFont, rText, measurements.forecolor, TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.NoPadding)

            End If

            ' Negative signs are drawn only for negative values, although their space was reserved
            ' for every value.
            If measurements.isNegative Then

                '*** left negative sign
                If measurements.negativeSignLocation And enumNegativeSignLocation.left Then
                    TextRenderer.DrawText(g, measurements.leftNegativeSign, measurements.zoomFont, measurements.rLeftNegativeSign, measurements.forecolor, TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.NoPadding)
                End If

                '*** right negative sign
                If measurements.negativeSignLocation And enumNegativeSignLocation.right Then
                    TextRenderer.DrawText(g, measurements.rightNegativeSign, measurements.zoomFont, measurements.rRightNegativeSign, measurements.forecolor, TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.NoPadding)
                End If

            End If

        End If

        '*** paint value
        TextRenderer.DrawText(g, measurements.absoluteValue, measurements.zoomFont, Rectangle.Intersect(r, measurements.rAbsoluteValue), measurements.forecolor, TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping Or TextFormatFlags.NoPadding)

    End Sub

End Class
