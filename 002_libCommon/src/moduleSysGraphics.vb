' Shared drawing helpers for the forms and grids. The code picks readable background and
' foreground colour pairs, measures and paints text and numbers into padded, optionally rotated
' rectangles, recolours images through GDI+ colour matrices, and converts between RGB and HSV,
' between images and PNG or Base64, and between twips, points and pixels. The colour-pair methods
' draw on the palette arrays, and every candidate pair passes through colorPairOk. Recolouring
' runs BlackIt before translate: translate only adds offsets, so the channels must be zeroed first
' to land on the exact target colour. Unit conversions use either the dpi held by moduleSysGeneral
' or the dpi of a given Graphics.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports FarPoint.Win.Spread

Public Module moduleSysGraphics

    ''' <summary>
    ''' Eleven blue and purple shades, with BlueViolet listed twice, kept as a second fixed palette
    ''' beside cPastel.
    ''' </summary>
    Private cBerry() As Color = {Color.BlueViolet, Color.MediumOrchid, Color.RoyalBlue,
                                 Color.MediumVioletRed, Color.Blue, Color.BlueViolet,
                                 Color.Orchid, Color.MediumSlateBlue, Color.FromArgb(192, 0, 192), Color.MediumBlue, Color.Purple}


    ''' <summary>
    ''' Sixteen light colours. An index into this array identifies a series colour, and the array's
    ''' length sets the range of indices that getColorPair and getColorPairFromSeries use.
    ''' </summary>
    Private cPastel() As Color = {
        Color.SkyBlue, Color.LimeGreen, Color.MediumOrchid, Color.LightCoral, Color.SteelBlue, Color.YellowGreen,
        Color.Turquoise, Color.HotPink, Color.Khaki, Color.Tan, Color.DarkSeaGreen, Color.CornflowerBlue, Color.Plum,
        Color.CadetBlue, Color.PeachPuff, Color.LightSalmon
    }

    ''' <summary>
    ''' Returns a colour pair for a series index that is not yet taken, or a random readable pair
    ''' when all sixteen indices are listed in inUse. inUse must not be Nothing, because Contains is
    ''' called on it for every palette index.
    ''' </summary>
    public Function getColorPair(inUse() As Integer) As Tuple(Of Color, Color)
        Dim CP As Tuple(Of Color, Color) = Nothing

        ' The loop does not stop at the first free index, so CP is overwritten each time and the
        ' highest free index wins. For example, inUse = {15} yields index 14 (PeachPuff), and
        ' inUse = {} yields index 15 (LightSalmon).
        For i As Integer = 0 To cPastel.Count - 1
            If Not inUse.Contains(i) Then
                CP = getColorPairFromSeries(i)
            End If
        Next
        ' CP stays Nothing only when every index from 0 to 15 is in inUse.
        If CP Is Nothing Then
            CP = getRandomColorPair()
        End If

        Return CP
    End Function
    ''' <summary>
    ''' Generate two random colors and see if they are different enough to be visible.
    ''' </summary>
    Public Function getRandomColorPair() As Tuple(Of Color, Color)

        Dim f1 As Color
        Dim f2 As Color
        ' This keeps drawing two independent random colours until colorPairOk accepts them. The
        ' loop has no iteration limit, so the time it takes depends on chance.
        Do
            f1 = getRandomColor()
            f2 = getRandomColor()
        Loop Until colorPairOk(f1, f2)

        Return New Tuple(Of Color, Color)(f1, f2)
    End Function

    Public Function getRandomColor() As Color
        ' A Static local is created once and reused on every call, so rapid calls do not produce
        ' repeated sequences, as fresh time-seeded Random instances would.
        Static Randomizer As System.Random = New System.Random()

        Dim c1 As Color
        ' NextDouble is in [0, 1), so each channel is a value in 0.0 to 255.0 rounded by CInt,
        ' giving 0 to 255. Alpha is fixed at 255, so the colour is always opaque.
        c1 = Color.FromArgb(255, CInt(Randomizer.NextDouble() * 255), CInt(Randomizer.NextDouble() * 255),
                            CInt(Randomizer.NextDouble() * 255))

        Return c1
    End Function
    ''' <summary>
    ''' A pair is accepted only if both tests pass: the summed RGB channel distance must exceed 500,
    ''' and the brightness gap scaled to 0 to 255 must exceed 127. For example, SkyBlue
    ''' (135,206,235) on black gives a distance of 576 and brightness (235+135)/2 = 185, so the pair
    ''' is accepted. SteelBlue (70,130,180) gives a distance of only 380, so it is rejected.
    ''' </summary>
    Public Function colorPairOk(backcolor As Color, forecolor As Color) As Boolean
        Dim d As Integer
        d = colorPairDifference(backcolor, forecolor)
        If d <= 500 Then Return False

        d = colorPairBrightnessDifference(backcolor, forecolor)
        If d <= 127 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Color.GetBrightness is the HSL lightness (max+min)/2 as a fraction from 0 to 1, so this
    ''' yields 0 to 255. Black against white gives 255.
    ''' </summary>
    Public Function colorPairBrightnessDifference(backcolor As Color, foreColor As Color) As Integer
        Return CInt(Math.Abs(backcolor.GetBrightness() - foreColor.GetBrightness()) * 255)
    End Function
    ''' <summary>
    ''' Piecewise-linear ramp from q1 to q2 over a hue in degrees, as used when turning
    ''' hue/luminance/saturation back into one RGB channel. It rises over 0 to 60, holds q2 over 60
    ''' to 180, falls over 180 to 240, and is q1 elsewhere. For example, hue 30 returns the midpoint
    ''' of q1 and q2.
    ''' </summary>
    Private Function QqhToRgb(q1 As Double, q2 As Double, hue As Double) As Double
        ' Only one wrap is applied, so the hue is expected to lie within one turn of the 0 to 360
        ' range. A value such as 800 stays above 360 and falls through to q1.
        If hue > 360 Then
            hue -= 360
        ElseIf hue < 0 Then
            hue += 360
        End If
        If hue < 60 Then
            Return q1 + (q2 - q1)*hue/60
        End If
        If hue < 180 Then
            Return q2
        End If
        If hue < 240 Then
            Return q1 + (q2 - q1)*(240 - hue)/60
        End If
        Return q1
    End Function

    ''' <summary>
    ''' Returns a tint of c that marks it as locked by mixing it half and half with pure blue, or
    ''' with pure red when the blue channel is already high. For example, (200,100,50) mixed with
    ''' Blue gives (100,50,152), because CInt rounds 152.5 to the even value 152.
    ''' </summary>
    Public Function getLockedColor(c As Color) As Color

        '        Varying the Blue value instead of the Red in the color now, as the prior function was causing issues
        '        with some color browns. 

        Dim lockedColor As Color
        ' Above 240 on blue, mixing with blue would barely change the colour, so red is used
        ' instead to keep the locked tint visible.
        If c.B > 240 Then
            lockedColor = mixColor(c, Color.Red, 0.5)
        Else
            lockedColor = mixColor(c, Color.Blue, 0.5)
        End If
        Return lockedColor

    End Function
    ''' <summary>
    ''' mixes two colors, weighting the first by a
    ''' </summary>
    ''' <param name="c1"> color</param>
    ''' <param name="c2"> color</param>
    ''' <param name="a"> weight of c1</param>
    Public Function mixColor(c1 As Color, c2 As Color, a As Single) As Color

        ' b is the complementary weight, so a = 1 gives c1 unchanged, a = 0 gives c2, and 0.5
        ' gives the average. With a outside 0 to 1, a channel can fall outside 0 to 255, and
        ' Color.FromArgb then throws ArgumentException.
        Dim b As Single = 1 - a
        Dim Rv As Integer
        Rv = CInt(c1.R*a + c2.R*b)
        Dim Gv As Integer
        Dim Bv As Integer

        Gv = CInt(c1.G*a + c2.G*b)
        Bv = CInt(c1.B*a + c2.B*b)
        ' The three-argument FromArgb produces an opaque colour, so the alpha values of both
        ' inputs are dropped.
        Return Color.FromArgb(Rv, Gv, Bv)

    End Function

    ''' <summary>
    ''' Sum of the absolute differences of R, G and B, in the range 0 to 765. Max minus min is used
    ''' per channel so that the result does not depend on argument order. Rmax is a Byte, but the
    ''' subtraction is done as Integer, so no byte underflow occurs.
    ''' </summary>
    Public Function colorPairDifference(backcolor As Color, foreColor As Color) As Integer
        Dim Rmax As Byte = Math.Max(backcolor.R, foreColor.R)
        Dim Rmin As Integer = Math.Min(backcolor.R, foreColor.R)

        Dim Gmax As Integer = Math.Max(backcolor.G, foreColor.G)
        Dim Gmin As Integer = Math.Min(backcolor.G, foreColor.G)

        Dim Bmax As Integer = Math.Max(backcolor.B, foreColor.B)
        Dim Bmin As Integer = Math.Min(backcolor.B, foreColor.B)

        Return ((Rmax - Rmin) + (Gmax - Gmin) + (Bmax - Bmin))
    End Function

    ''' <summary>
    ''' Maps any non-negative index onto the palette, wrapping around, and pairs the colour with
    ''' black text if that pair is readable, or otherwise with white.
    ''' </summary>
    Public Function getColorPairFromSeries(index As Integer) As Tuple(Of Color, Color)

        ' The palette is copied to ARGB integers on every call, and cPastelA.Count is what the
        ' wrap below divides by.
        Dim cPastelA(cPastel.Count - 1) As Integer
        For i As Integer = 0 To cPastel.Count - 1
            cPastelA(i) = cPastel(i).ToArgb()
        Next
        ' The fractional part of index/16, times 16, gives index mod 16. For example, index 18
        ' gives cgVal 1.125, a fraction of 0.125, and 0.125×16 = 2, which is MediumOrchid.
        Dim cgVal As Single = CSng(index/cPastelA.Count)
        index = CInt((cgVal - Int(cgVal))*cPastelA.Count)
        Dim f1 As Color = Color.FromArgb(cPastelA(index))

        ' Black is tried first. White is returned as the fallback without being checked by
        ' colorPairOk.
        Dim f2 As Color = Color.Black
        If colorPairOk(f1, f2) Then
            Return New Tuple(Of Color, Color)(f1, f2)
        End If

        Return New Tuple(Of Color, Color)(f1, Color.White)
    End Function

    ''' <summary>
    ''' Matches the text against the enum member names exactly, so case matters. Any other text,
    ''' including an empty string, gives right.
    ''' </summary>
    Public Function getHorizontalAlignmentfromString(HorizontalAlignment As String) As enumHorizontalAlignment
        Select Case HorizontalAlignment
            Case enumHorizontalAlignment.left.ToString() : Return enumHorizontalAlignment.left
            Case enumHorizontalAlignment.center.ToString() : Return enumHorizontalAlignment.center
            Case Else : Return enumHorizontalAlignment.right
        End Select
    End Function

    ''' <summary>
    ''' Same rule as the horizontal parser: only the exact names top and middle are recognised, and
    ''' everything else gives bottom.
    ''' </summary>
    Public Function getVerticalAlignmentfromString(verticalAlignment As String) As enumVerticalAlignment
        Select Case verticalAlignment
            Case enumVerticalAlignment.top.ToString() : Return enumVerticalAlignment.top
            Case enumVerticalAlignment.middle.ToString() : Return enumVerticalAlignment.middle
            Case Else : Return enumVerticalAlignment.bottom
        End Select
    End Function

    ''' <summary>
    ''' Converts the alignment bit flags into TextRenderer flags by masking the horizontal and
    ''' vertical groups separately. The left-center and right-center variants both collapse to
    ''' HorizontalCenter.
    ''' </summary>
    Public Function getTextFormatAlignmentFlags(alignment As enumAlignment) As TextFormatFlags

        Dim f As TextFormatFlags
        ' horizontal
        Select Case alignment And enumAlignment.HAlign   ' build with flags
            ' If no horizontal case matches, f stays 0, which TextRenderer treats as Left. An
            ' unmatched vertical group likewise adds nothing, which means Top.
            Case enumAlignment.HAlignLeft : f = TextFormatFlags.Left
            Case enumAlignment.HAlignCenter, enumAlignment.HAlignLeftCenter, enumAlignment.HAlignRightCenter : f = TextFormatFlags.HorizontalCenter
            Case enumAlignment.HAlignRight : f = TextFormatFlags.Right
        End Select

        'vertical
        Select Case alignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop : f = f Or TextFormatFlags.top
            Case enumAlignment.VAlignMiddle : f = f Or TextFormatFlags.VerticalCenter
            Case enumAlignment.VAlignBottom : f = f Or TextFormatFlags.Bottom
        End Select

        ' NoPadding drops TextRenderer's built-in side margin so that callers control spacing, and
        ' NoPrefix keeps an ampersand from being drawn as a mnemonic underline.
        f = f Or TextFormatFlags.NoPadding Or TextFormatFlags.NoPrefix
        Return f
    End Function

    ''' <summary>
    ''' Index values passed to GetDeviceCaps: VERTRES is the logical vertical resolution, and
    ''' DESKTOPVERTRES is the physical desktop height in pixels.
    ''' </summary>
    Enum DeviceCap
        VERTRES = 10
        DESKTOPVERTRES = 117
    End Enum
    ''' <summary>
    ''' P/Invoke declarations for the Windows shell helpers that convert between a packed RGB
    ''' integer and hue, luminance and saturation. The three ByRef arguments receive the converted
    ''' components.
    ''' </summary>
    Public Declare Function ColorRGBToHLS Lib "shlwapi.dll" (ByVal clrRGB As Integer, ByRef pwHue As Integer, ByRef pwLuminance As Integer, ByRef pwSaturation As Integer) As Integer
    Public Declare Function ColorHLSToRGB Lib "shlwapi.dll" (ByVal wHue As Integer, ByVal wLuminance As Integer, ByVal wSaturation As Integer) As Integer
    ''' <summary>
    ''' The body is empty because the DllImport attribute binds the call to the gdi32 export.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("gdi32.dll")>
    Public Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
    End Function
    'Draw functions
    Public Function pointInCircle(point As Point, circlePoint As Point, radius As Integer) As Boolean
        ' Uses the Euclidean distance from the centre, so a point exactly on the rim counts as
        ' inside. For example, the centre (0,0), the point (3,4) and radius 5 give True.
        Return (radius >= Math.Sqrt(Math.Pow(CDbl(circlePoint.X - point.X), 2) _
                                    + Math.Pow(CDbl(circlePoint.Y - point.Y), 2)))
    End Function

    ''' <summary>
    ''' The string measurement overloads use Graphics.MeasureString, which includes GDI+'s own
    ''' overhang. Results are rounded up with Size.Ceiling so that the text never gets a box that is
    ''' too small.
    ''' </summary>
    Public Function measureStringSize(s As String, g As Graphics, f As Font) As Size
        Return Size.Ceiling(g.MeasureString(s, f))
    End Function

    Public Function measureStringSize(s As String, g As Graphics, f As Font, p As Padding) As Size
        Return padSize(Size.Ceiling(g.MeasureString(s, f)), p)
    End Function

    Public Function measureStringSizeF(s As String, g As Graphics, f As Font, p As Padding) As SizeF
        Return padSizeF(g.MeasureString(s, f), p)
    End Function

    ''' <summary>
    ''' halfWidth is the inset for half a pen stroke. For a pen width of 1, CInt(0.5) is 0 and Mod
    ''' adds 1, giving 1. Width 2 gives 1 + 0 = 1. Width 3 gives CInt(1.5) = 2 plus 1 = 3, because
    ''' CInt rounds halves to even. The padding is widened by halfWidth on every side before padSize
    ''' applies it.
    ''' </summary>
    Public Function measureStringSize(s As String, g As Graphics, f As Font, p As Padding, penWidth As Integer) As Size
        Dim halfWidth As Integer = CInt(penWidth/2) + penWidth Mod 2
        Return padSize(g.MeasureString(s, f),
                       New Padding(p.Left + halfWidth, p.Top + halfWidth, p.Right + halfWidth, p.Bottom + halfWidth))
    End Function

    ''' <summary>
    ''' Measures within maxSize, so text that is too wide wraps and the height grows instead of the
    ''' width.
    ''' </summary>
    Public Function measureStringSize(s As String, g As Graphics, f As Font, maxSize As SizeF) As Size
        Return Size.Ceiling(g.MeasureString(s, f, maxSize))
    End Function

    Public Function measureStringSizeF(s As String, g As Graphics, f As Font, p As Padding, penWidth As Integer) As SizeF
        Dim halfWidth As Integer = CInt(penWidth/2) + penWidth Mod 2
        Return padSize(g.MeasureString(s, f),
                       New Padding(p.Left + halfWidth, p.Top + halfWidth, p.Right + halfWidth, p.Bottom + halfWidth))
    End Function

    ''' <summary>
    ''' The width argument lets the text wrap at that many pixels. The ceiling Size is returned
    ''' widened to SizeF.
    ''' </summary>
    Public Function measureStringSize(s As String, g As Graphics, f As Font, width As Integer) As SizeF
        Return Size.Ceiling(g.MeasureString(s, f, width))
    End Function

    ''' <summary>
    ''' Formats the number with the given .NET format string and then measures it like plain text
    ''' with the padding and pen inset.
    ''' </summary>
    Public Function measureStringSize(value As Double, format As String, g As Graphics, f As Font, p As Padding, penWidth As Integer) As Size
        Dim s As String = value.ToString(format)
        Return measureStringSize(s, g, f, p, penWidth)
    End Function

    ''' <summary>
    ''' Same steps as the overload above, but inlined, and returned as SizeF.
    ''' </summary>
    Public Function measureStringSizeF(value As Double, format As String, g As Graphics, f As Font, p As Padding, penWidth As Integer) As SizeF
        Dim s As String = value.ToString(format)
        Dim halfWidth As Integer = CInt(penWidth/2) + penWidth Mod 2
        Return padSize(g.MeasureString(s, f),
                       New Padding(p.Left + halfWidth, p.Top + halfWidth, p.Right + halfWidth, p.Bottom + halfWidth))
    End Function
    Public Function measureTextSize(value As Double, format As String, g As Graphics, font As Font, padding As Padding) As SizeF
        Return padSize(measureTextSize(value, format, g, font), padding)
    End Function

    ''' <summary>
    ''' Measures a formatted number with TextRenderer, the GDI engine used when drawing text with
    ''' TextRenderer. It also reserves space for a closing parenthesis so that positive and negative
    ''' values line up.
    ''' </summary>
    Public Function measureTextSize(value As Double, format As String, g As Graphics, f As Font) As SizeF

        Dim sizeProposed As New Size()
        Dim s As String = value.ToString(format)
        ' This first pass gives an unconstrained proposal, which the second pass then uses as the
        ' proposed size for the given Graphics and flags.
        sizeProposed = TextRenderer.MeasureText(s, f)
        ' Calibrate our initial proposal with what the system actually wants to draw
        sizeProposed = TextRenderer.MeasureText(g, s, f, sizeProposed,
                                                TextFormatFlags.NoPrefix _
                                                Or TextFormatFlags.PreserveGraphicsClipping _
                                                Or TextFormatFlags.NoPadding)
        ' Only zero and positive values get the extra width, because a negative value's own text
        ' already contains the parenthesis.
        If value >= 0 Then
            ' Formatting -1 shows whether the format puts negatives in parentheses. With "0;(0)",
            ' -1 formats as "(1)", so a positive value gets the width of ")" added.
            If (-1).ToString(format).IndexOf(")") > -1 Then
                Dim s2 As Size = measureTextSize(")", g, f)
                sizeProposed.Width += s2.Width      ' add width of parenthesis
            End If
        End If
        Return sizeProposed
    End Function
    Public Function measureTextSize(s As String, g As Graphics, font As Font, padding As Padding) As SizeF
        Return padSize(measureTextSize(s, g, font), padding)
    End Function

    ''' <summary>
    ''' Measures a string with the same two-pass TextRenderer method, using NoPadding so that the
    ''' result matches text drawn with the same flags.
    ''' </summary>
    Public Function measureTextSize(s As String, g As Graphics, f As Font) As Size

        Dim sizeProposed As New Size()
        sizeProposed = TextRenderer.MeasureText(s, f)
        ' Calibrate our initial proposal with what the system actually wants to draw
        Return TextRenderer.MeasureText(g, s, f, sizeProposed,
                                        TextFormatFlags.NoPrefix _
                                        Or TextFormatFlags.PreserveGraphicsClipping _
                                        Or TextFormatFlags.NoPadding)
    End Function

    ''' <summary>
    ''' Measures text as it would appear at a zoom factor by building a font with its point size
    ''' scaled. For example, a 10 pt font at zoom 1.5 is measured as 15 pt.
    ''' </summary>
    Public Function measureTextSize(g As Graphics, MyFont As Font, ns As String, Zoom As Single) As Size
        Dim sz As New Size()
        ' A new font is created only when zooming, so only that temporary font is disposed below,
        ' and the caller's font is never disposed.
        If Zoom <> 1 Then MyFont = New Font(MyFont.FontFamily, MyFont.SizeInPoints*Zoom, MyFont.Style)
        sz = TextRenderer.MeasureText(g, ns, MyFont)
        ' Calibrate our initial proposal with what the system actually wants to draw
        sz = TextRenderer.MeasureText(g, ns, MyFont, sz,
                                      TextFormatFlags.NoPrefix _
                                      Or TextFormatFlags.PreserveGraphicsClipping _
                                      Or TextFormatFlags.NoPadding)
        If Zoom <> 1 Then MyFont.Dispose()
        Return sz
    End Function
    ''' <summary>
    ''' measure the size of a character
    ''' </summary>
    ''' <remarks>Use Trim() to eliminate spaces</remarks>
    Public Function measureCharacterSize(s As String, g As Graphics, f As Font) As SizeF
        ' Measures only the first character of s, using the character range (0,1), within a
        ' 1000×1000 layout box centred both ways. Leading spaces therefore count as that
        ' character.
        Dim sf As New StringFormat()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        Dim ranges As CharacterRange() = New CharacterRange() {New CharacterRange(0, 1)}
        sf.SetMeasurableCharacterRanges(ranges)
        Dim rgs As Region() = g.MeasureCharacterRanges(s, f, New RectangleF(0, 0, 1000, 1000), sf)
        ' When GDI+ returns no region, a zero size is returned instead of indexing an empty array.
        If rgs.Count = 0 Then
            Return New Size(0, 0)
        End If
        Return Size.Ceiling(rgs(0).GetBounds(g).Size)
    End Function

    ''' <summary>
    ''' Sets the list box row height from the measured height of the sample text "Testing", raised
    ''' to minItemHeight if needed, plus the list box's vertical padding.
    ''' </summary>
    Public Sub setListboxItemHeightInPx(ByRef lb As ListBox, g As Graphics, f As Font, Optional minItemHeight As Integer = 0)
        Dim i As Integer = measureTextSize("Testing", g, f).Height
        i = Math.Max(i, minItemHeight)
        lb.ItemHeight = i + lb.Padding.Vertical
    End Sub
    ''' <summary>
    ''' Copies a screen area of regionSize into a new bitmap, with the destination offset inside it.
    ''' The caller owns the returned image and must dispose it.
    ''' </summary>
    Public Function captureScreen(sourceX As Integer, sourceY As Integer, destX As Integer, destY As Integer, regionSize As Size) As Image
        Dim snap = New Bitmap(regionSize.Width, regionSize.Height)
        Using g As Graphics = Graphics.FromImage(snap)
            g.CopyFromScreen(sourceX, sourceY, destX, destY, regionSize)
        End Using
        Return snap
    End Function

    ''' <summary>
    ''' Returns the ratio of the physical to the logical screen height, which is above 1 when
    ''' Windows scales the display for this process.
    ''' </summary>
    Public Function getScalingFactor() As Single
        Dim ScreenScalingFactor As Single
        ' Off Windows there is no gdi32 and no display scaling of unaware processes: the factor is 1.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return 1.0F
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Dim desktop As IntPtr = g.GetHdc()
            Dim LogicalScreenHeight As Integer = GetDeviceCaps(desktop, DeviceCap.VERTRES)
            Dim PhysicalScreenHeight As Integer = GetDeviceCaps(desktop, DeviceCap.DESKTOPVERTRES)
            ' For example, a physical height of 2160 over a logical height of 1440 gives 1.5, and
            ' an unscaled display gives 1.0.
            ScreenScalingFactor = CSng(PhysicalScreenHeight)/CSng(LogicalScreenHeight)
        End Using
        Return ScreenScalingFactor
    End Function

    'Debugging
    Public Sub drawTextRectangle(g As Graphics, text As String, r As RectangleF, Optional c As Color = Nothing)
        ' An Optional Color parameter can only default to Nothing, which arrives as Color.Empty,
        ' so pink is substituted as the visible default.
        If Object.Equals(c, Color.Empty) Then
            c = Color.Pink
        End If
        Using p As New Pen(c, 1)
            g.DrawRectangle(p, System.Drawing.Rectangle.Ceiling(r))
            Using b As New SolidBrush(c)
                Dim sf As New StringFormat(StringFormatFlags.NoWrap Or _
                                               StringFormatFlags.NoClip)
                sf.Alignment = StringAlignment.near
                sf.LineAlignment = StringAlignment.near
                g.DrawString(text, SystemFonts.DefaultFont, b, r, sf)
            End Using
        End Using
    End Sub
#Region "paint graph elements"
    ''' <summary>
    ''' Draws s with GDI+ DrawString inside the bounding rectangle shrunk by the padding, truncating
    ''' with an ellipsis at a word boundary when it does not fit. NoClip by default lets the glyphs
    ''' overhang the box.
    ''' </summary>
    Public Sub paintGraphTextSimple(g As Graphics, s As String, font As Font, boundingRectangle As Rectangle,
                                  padding As Padding, forecolorBrush As Brush, alignment As enumAlignment,
                                  Optional formatFlags As StringFormatFlags = StringFormatFlags.NoClip, Optional vertical As Boolean = False)

        Using gp As New GraphicsPath()
            ' The inner box moves by Left and Top and shrinks by Horizontal (Left+Right) and
            ' Vertical (Top+Bottom).
            Dim bb = New Rectangle(boundingRectangle.Left + padding.Left, boundingRectangle.Top + padding.Top,
                                   boundingRectangle.Width - padding.Horizontal,
                                   boundingRectangle.Height - padding.Vertical)
            Dim sf As New StringFormat()
            sf.Alignment = getHStringAlignment(alignment)
            sf.LineAlignment = getVStringAlignment(alignment)
            sf.FormatFlags = formatFlags
            sf.Trimming = StringTrimming.EllipsisWord
            g.DrawString(s, font, forecolorBrush, bb, sf)
        End Using
    End Sub

    ''' <summary>
    ''' This overload also paints the full background and outline first, then lays the text inside
    ''' the padding and the pen stroke, so the text never covers the border. NoWrap is the default
    ''' here.
    ''' </summary>
    Public Sub paintGraphTextSimple(g As Graphics, s As String, font As Font, boundingRectangle As Rectangle,
                             padding As Padding, outlinePen As Pen, backcolorBrush As Brush, forecolorBrush As Brush, alignment As enumAlignment,
                             Optional formatFlags As StringFormatFlags = StringFormatFlags.NoWrap, Optional vertical As Boolean = False)

        ' The fill comes before the outline so that the border stays visible on top of the
        ' background.
        g.FillRectangle(backcolorBrush, boundingRectangle)
        g.DrawRectangle(outlinePen, boundingRectangle)

        Using gp As New GraphicsPath()
            ' Same half-pen rule as the measuring code. A 1-pixel pen gives 0 + 1 = 1, so the text
            ' box is inset by padding + 1 on each side and shrinks by padding×2 + 2 overall.
            Dim penWidth As Single = CInt(outlinePen.Width/2) + outlinePen.Width Mod 2
            Dim bb = New Rectangle(CInt(boundingRectangle.Left + padding.Left + penWidth),
                                   CInt(boundingRectangle.Top + padding.Top + penWidth),
                                   CInt(boundingRectangle.Width - padding.Horizontal - penWidth*2),
                                   CInt(boundingRectangle.Height - padding.Vertical - penWidth*2))
            Dim sf As New StringFormat(StringFormat.GenericDefault)
            sf.Alignment = getHStringAlignment(alignment)
            sf.LineAlignment = getVStringAlignment(alignment)
            sf.FormatFlags = formatFlags
            sf.Trimming = StringTrimming.EllipsisWord
            g.DrawString(s, font, forecolorBrush, bb, sf)
        End Using
    End Sub
    ''' <summary>
    ''' Draws text as filled glyph outlines through a GraphicsPath rather than DrawString. This
    ''' allows the path to be rotated for vertical labels before it is filled.
    ''' </summary>
    Public Sub paintGraphText(g As Graphics, s As String, font As Font, boundingRectangle As Rectangle,
                             padding As Padding, forecolorBrush As Brush, alignment As enumAlignment,
                             Optional formatFlags As StringFormatFlags = StringFormatFlags.NoClip, Optional vertical As Boolean = False)

        Using gp As New GraphicsPath()
            Dim bb = New Rectangle(boundingRectangle.Left + padding.Left, boundingRectangle.Top + padding.Top,
                                   boundingRectangle.Width - padding.Horizontal,
                                   boundingRectangle.Height - padding.Vertical)
            Dim sf As New StringFormat()
            sf.Alignment = getHStringAlignment(alignment)
            sf.LineAlignment = getVStringAlignment(alignment)
            sf.FormatFlags = formatFlags
            sf.Trimming = StringTrimming.EllipsisWord
            ' For vertical text, the box is laid out with its width and height swapped and its
            ' origin at the original bottom-left corner, so that after rotation it covers the
            ' original rectangle again.
            If vertical Then
                bb = New Rectangle(bb.X, bb.Bottom, bb.Height, bb.Width)
            End If
            ' AddString takes the em size in pixels, so the point size is converted with the
            ' vertical dpi. A 9 pt font at 96 dpi becomes 12 pixels. This assumes font.Size is in
            ' points.
            gp.AddString(s, font.FontFamily, font.Style, g.DpiY * font.Size / 72, bb, sf)

            ' Rotating 270° about the bottom-left corner maps a layout point (x+dx, bottom+dy) to
            ' (x+dy, bottom−dx), so the text reads from bottom to top inside the original box.
            If vertical Then
                Dim m As New Matrix()
                Dim p = New Point(bb.X, bb.Y)
                m.RotateAt(270, p, MatrixOrder.Append)
                gp.Transform(m)
            End If
            g.FillPath(forecolorBrush, gp)
        End Using

    End Sub

    ''' <summary>
    ''' Path-based counterpart of the boxed paintGraphTextSimple: it fills the background, draws the
    ''' outline, and insets by padding plus the half-pen width before laying out and optionally
    ''' rotating the glyphs.
    ''' </summary>
    Public Sub paintGraphText(g As Graphics, s As String, font As Font, boundingRectangle As Rectangle,
                              padding As Padding, outlinePen As Pen, backcolorBrush As Brush, forecolorBrush As Brush,
                              alignment As enumAlignment,
                              Optional formatFlags As StringFormatFlags = StringFormatFlags.NoWrap,
                              Optional vertical As Boolean = False)

        g.FillRectangle(backcolorBrush, boundingRectangle)
        g.DrawRectangle(outlinePen, boundingRectangle)

        Using gp As New GraphicsPath()
            ' For a pen width of 2, CInt(1.0) = 1 plus 2 Mod 2 = 0 gives 1, the same inset as a
            ' 1-pixel pen.
            Dim penWidth As Single = CInt(outlinePen.Width/2) + outlinePen.Width Mod 2
            Dim bb = New Rectangle(CInt(boundingRectangle.Left + padding.Left + penWidth),
                                   CInt(boundingRectangle.Top + padding.Top + penWidth),
                                   CInt(boundingRectangle.Width - padding.Horizontal - penWidth*2),
                                   CInt(boundingRectangle.Height - padding.Vertical - penWidth*2))
            Dim sf As New StringFormat(StringFormat.GenericDefault)
            sf.Alignment = getHStringAlignment(alignment)
            sf.LineAlignment = getVStringAlignment(alignment)
            sf.FormatFlags = formatFlags
            sf.Trimming = StringTrimming.EllipsisWord

            If vertical Then
                bb = New Rectangle(bb.X, bb.Bottom, bb.Height, bb.Width)
            End If
            gp.AddString(s, font.FontFamily, font.Style, g.DpiY * font.Size / 72, bb, sf)


            If vertical Then
                Dim m As New Matrix()
                Dim p = New Point(bb.X, bb.Y)
                m.RotateAt(270, p, MatrixOrder.Append)
                gp.Transform(m)
            End If
            g.FillPath(forecolorBrush, gp)
        End Using

    End Sub
    ''' <summary>
    ''' Paints a numeric cell: background, outline, then either a warning icon for NaN or the
    ''' formatted number as filled glyphs. negativeParenthesisWidth keeps right-aligned positive
    ''' numbers in line with negatives shown in parentheses.
    ''' </summary>
    Public Sub paintGraphValue(g As Graphics, value As Double, errorCode As Integer, format As String, myFont As Font,
                         boundingRectangle As Rectangle, padding As Padding, myOutlinePen As Pen,
                         myBackcolorBrush As Brush, myForecolorBrush As SolidBrush, alignment As enumAlignment,
                         Optional vertical As Boolean = False, Optional negativeParenthesisWidth As Integer = 0)

        g.FillRectangle(myBackcolorBrush, boundingRectangle)
        g.DrawRectangle(myOutlinePen, boundingRectangle)

        ' The half-pen inset works as in paintGraphText. Its result is used only for the number's
        ' box, while the warning icon is placed from the raw bounding rectangle.
        Dim penWidth As Single = CInt(myOutlinePen.Width/2) + myOutlinePen.Width Mod 2
        Dim boundingRectangle1 = New Rectangle(CInt(boundingRectangle.Left + padding.Left + penWidth),
                                               CInt(boundingRectangle.Top + padding.Top + penWidth),
                                               CInt(boundingRectangle.Width - padding.Horizontal - penWidth*2),
                                               CInt(boundingRectangle.Height - padding.Vertical - penWidth*2))

        If Double.IsNaN(value) Then
            ' error
            Dim ir = New Rectangle(boundingRectangle.Right - boundingRectangle.Height - padding.Right -
                                   negativeParenthesisWidth, boundingRectangle.Top, boundingRectangle.Height,
                                   boundingRectangle.Height)
            ' The icon is a square as tall as the cell, set against the right edge and moved left
            ' by the right padding and the parenthesis width. A cell with no height draws nothing
            ' more after the background and border.
            If ir.Height <= 0 Then Return
            Using vg As New classVectorGraphics()
                Dim bm As Image = vg.getResourceBitmap(My.Resources.svgWarning, pixelsToTwips(ir.Size),
                                                       myForecolorBrush.Color)
                g.DrawImage(bm, ir)
            End Using
        Else
            ' draw value
            Using gp = New GraphicsPath()

                Dim sf As New StringFormat(StringFormat.GenericDefault)
                sf.Alignment = getHStringAlignment(alignment)
                sf.LineAlignment = getVStringAlignment(alignment)
                sf.Trimming = StringTrimming.EllipsisCharacter
                sf.FormatFlags = StringFormatFlags.NoWrap

                ' Without NoWrap the number could break across lines, and EllipsisCharacter cuts
                ' it mid-digit with "…" when the cell is too narrow.
                Dim s As String = value.ToString(format)
                If vertical Then
                    boundingRectangle1 = New Rectangle(boundingRectangle1.X, boundingRectangle1.Bottom,
                                                       boundingRectangle1.Height, boundingRectangle1.Width)
                End If

                ' The em size is converted from points to pixels with DpiY/72, as in
                ' paintGraphText.
                gp.AddString(s, myFont.FontFamily, myFont.Style, g.DpiY*myFont.Size/72, boundingRectangle1, sf)

                If vertical Then
                    Dim m As New Matrix()
                    Dim p = New Point(boundingRectangle1.X, boundingRectangle1.Y)
                    m.RotateAt(270, p, MatrixOrder.Append)
                    gp.Transform(m)
                Else
                    ' Only right-aligned, non-negative values are shifted, because negatives
                    ' already end in ")". For example, a parenthesis width of 6 moves "12" 6
                    ' pixels left so that its last digit sits under the last digit of "(12)".
                    If (alignment.HasFlag(enumAlignment.HAlignRight) AndAlso negativeParenthesisWidth <> 0 AndAlso
                        value >= 0) Then
                        ' add space to right to accommodate negative parenthesis
                        Dim m2 As New Matrix()
                        m2.Translate(-1*negativeParenthesisWidth, 0)
                        gp.Transform(m2)
                    End If
                End If

                g.FillPath(myForecolorBrush, gp)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Fills and then outlines a circle of the given radius centred on point. The bounding square
    ''' starts at centre minus radius and has a side of twice the radius.
    ''' </summary>
    Public Sub paintGraphCircle(g As Graphics, myBrush As Brush, circleOutlinePen As Pen, point As Point, radius As Integer)
        Dim bounds = New Rectangle(point.X - radius, point.Y - radius, radius*2, radius*2)
        g.FillEllipse(myBrush, bounds)
        g.DrawEllipse(circleOutlinePen, bounds)
    End Sub
#End Region
#Region "Code from C1"
    ''' <summary>
    ''' Draws s so that its baseline, not its top, sits on pos.Y. GenericTypographic avoids the
    ''' extra leading and padding of the default format, which would shift the text.
    ''' </summary>
    Private Sub DrawOnBaseline(s As String, g As Graphics, f As Font, b As Brush,
                               pos As Point)
        'compute baseline offset for current font
        Dim ascent As Single =
                f.SizeInPoints/f.FontFamily.GetEmHeight(f.Style)*f.FontFamily.GetCellAscent(f.Style)
        ' The cell ascent is scaled from design units to points, then converted to pixels. For a
        ' 12 pt font with an em height of 2048 and an ascent of 1854, that is 10.86 pt, or 14.48
        ' px at 96 dpi, and the +0.5 rounds the offset to 15.
        Dim off As Single = g.DpiY/72*ascent
        g.DrawString(s, f, b,
                     New Point(pos.X, pos.Y - CInt((off + 0.5F))),
                     StringFormat.GenericTypographic)
    End Sub

#End Region

#Region "Image recoloring Functions"
   
    ''' <summary>
    ''' Produces a CSS rgb() string from the three channels, and alpha is dropped. For example,
    ''' Color.Red gives "rgb(255,0,0)".
    ''' </summary>
    Public Function colorToHTML(c As Color) As String
        Return "rgb(" & c.R.ToString & "," & c.G.ToString & "," & c.B.ToString & ")"
    End Function

    ''' <summary>
    ''' Recolours every visible pixel of bm in place to NewColor, keeping each pixel's alpha. The
    ''' final argument adds 1/255 to alpha.
    ''' </summary>
    Public Sub recolorImage(ByRef bm As Bitmap, NewColor As Color)
        BlackIt(bm)
        translate(bm, NewColor.R, NewColor.G, NewColor.B, 1)
    End Sub

    ''' <summary>
    ''' Same recolouring as recolorImage, but applied to a clone, so the caller's bitmap is left
    ''' unchanged. The result is a new bitmap that the caller owns.
    ''' </summary>
    Public Function getRecolorImage(ByRef bm As Bitmap, NewColor As Color) As Bitmap
        Dim Result As Image
        Result = CType(bm.Clone(), Bitmap)
        BlackIt(Result)
        translate(Result, NewColor.R, NewColor.G, NewColor.B, 0)
        Return CType(Result, Bitmap)
    End Function

    ''' <summary>
    ''' Returns a new, larger transparent bitmap with bm drawn at its original pixel size at the
    ''' top-left padding offset. For example, a 16×16 image with padding 2 becomes 20×20.
    ''' </summary>
    Public Function padBitMap(ByRef bm As Bitmap, padding As Padding) As Bitmap

        Dim bm1 As New Bitmap(bm.Width + padding.Horizontal, bm.Height + padding.Vertical)
        Using g As Graphics = Graphics.FromImage(bm1)
            g.Clear(Color.Transparent)
            g.DrawImageUnscaled(bm, New Point(padding.Left, padding.Top))
        End Using
        Return bm1
    End Function

    ''' <summary>
    ''' Image counterpart of padBitMap, with the same size arithmetic and unscaled placement.
    ''' </summary>
    Public Function padImage(ByRef i As Image, padding As Padding) As Image

        Dim bm1 As New Bitmap(i.Width + padding.Horizontal, i.Height + padding.Vertical)
        Using g As Graphics = Graphics.FromImage(bm1)
            g.Clear(Color.Transparent)
            g.DrawImageUnscaled(i, New Point(padding.Left, padding.Top))
        End Using
        Return bm1
    End Function

    ''' <summary>
    ''' Builds a colour matrix whose last row adds a constant to each channel. Offsets are given in
    ''' 0 to 255 and divided by 255 because the matrix works on values from 0 to 1. For example,
    ''' (0,128,255) becomes the offsets 0, 0.502 and 1.0.
    ''' </summary>
    Public Function translate(ByRef img As Image, red As Single, green As Single, blue As Single,
                               Optional alpha As Single = 0) As Boolean

        Dim r As Single
        Dim g As Single
        Dim b As Single
        Dim a As Single
        r = red/255
        g = green/255
        b = blue/255
        a = alpha/255

        ' The identity upper rows keep the existing channels, so on an image already blackened by
        ' BlackIt, the added row sets RGB to exactly the target colour, and results above 1 are
        ' clamped.
        Dim cm As New ColorMatrix(New Single()() _
                                      {
                                          New Single() {1, 0, 0, 0, 0},
                                          New Single() {0, 1, 0, 0, 0},
                                          New Single() {0, 0, 1, 0, 0},
                                          New Single() {0, 0, 0, 1, 0},
                                          New Single() {r, g, b, a, 1}
                                      })
        Return draw_adjusted_image(img, cm)

    End Function

    ' Set all pixels in the image to black.
    Public Function BlackIt(ByRef img As Image) As Boolean
        ' The zeroed first three rows remove the R, G and B contributions, while the alpha row and
        ' the translation row pass alpha through, so transparency and antialiased edges survive.
        Dim cm As New ColorMatrix(New Single()() _
                                      {
                                          New Single(4) {},
                                          New Single(4) {},
                                          New Single(4) {},
                                          New Single() {0, 0, 0, 1, 0},
                                          New Single() {0, 0, 0, 0, 1}
                                      })
        Return draw_adjusted_image(img, cm)
    End Function
    ''' <summary>
    ''' Change pixel of alpha color im to backcolor,
    ''' replacing forecolor
    ''' </summary>
    Public Function imageAlphaToColor(ByRef im As Image, BackColor As Color, ForeColor As Color) As Image


        ' bmRes starts as a copy of the original image at the same size, and it is cleared to
        ' BackColor below before the recoloured image is drawn over it.
        Dim bmRes = New Bitmap(im)
        ' clear source image, replace Alpha by backcolor
        BlackIt(im)

        ' change black (which used to be alpha by replace forecolor>)
        translate(im, ForeColor.R, ForeColor.G, ForeColor.B)

        ' draw source image onto background
        Dim g = Graphics.FromImage(bmRes)
        ' Clearing to BackColor before drawing means that fully transparent source pixels end up
        ' as BackColor, opaque ones as ForeColor, and partly transparent edges as a blend of the
        ' two. The caller's im is left recoloured to ForeColor.
        g.Clear(BackColor)
        g.DrawImage(im, 0, 0)
        g.Dispose()
        Return bmRes
    End Function

    ''' <summary>
    ''' Applies a colour matrix to img in place: it copies the pixels aside, clears img and redraws
    ''' the copy through the matrix. It returns False instead of throwing when any GDI+ step fails,
    ''' for example Graphics.FromImage on an image with an indexed pixel format.
    ''' </summary>
    Private Function draw_adjusted_image(ByRef img As Image, cm As ColorMatrix) As Boolean
        Try
            ' The copy is needed because img cannot be read and overwritten by the same draw call.
            Dim bm As New Bitmap(img)
            Dim attributes As New ImageAttributes()
            Dim rect = New Rectangle(0, 0, img.Width, img.Height)
            Dim g As Graphics = Graphics.FromImage(img)
            attributes.SetColorMatrix(cm)
            ' Clearing to transparent first stops the old pixels from showing through wherever the
            ' adjusted copy is partly transparent.
            g.Clear(Color.Transparent)
            g.DrawImage(bm, rect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, attributes)
            g.Dispose()
            bm.Dispose()
            attributes.Dispose()
            Return True
        Catch ex As System.Exception
            Return False
        End Try

    End Function

    '    Codes for matrix:
    'Red, Green, Blue, Alpha, Brightening
    '1, 0, 0, 0, 1
    '0, 1, 0, 0, 1
    '0, 0, 1, 0, 0
    '0, 0, 0, 1, 0
    '0, 0, 0, 0, 1
#End Region
#Region "color conversions"
    ''' <summary>
    ''' lighten up color leaving it enabled
    ''' </summary>
    ''' <param name="c"> color</param> 
    ''' <param name="percent"> single</param>
    Public Function lightenColor(c As Color, percent As Single) As Color
        Dim hue As Double
        Dim saturation As Double
        Dim value As Double
        ColorToHSV(c, hue, saturation, value)
        ' Adds percent to the HSV value and clamps it to 0 to 1, so hue and saturation keep the
        ' colour recognisable. For example, a value of 0.5 with percent 0.2 gives 0.7, and a value
        ' of 0.9 with percent 0.2 is capped at 1.
        value = Math.Max(0, Math.Min(1, value + percent))
        Return ColorFromHSV(hue, saturation, value)
    End Function
    ''' <summary>
    ''' darken color leaving it enabled
    ''' </summary>
    ''' <param name="c"> color</param>
    ''' <param name="percent"> single</param>
    Public Function darkenColor(c As Color, percent As Single) As Color
        Dim hue As Double
        Dim saturation As Double
        Dim value As Double
        ColorToHSV(c, hue, saturation, value)
        ' Scales the value by (1 − percent), so 0.25 turns a value of 0.8 into 0.6. The Min with 1
        ' only matters for negative percents.
        value = Math.Min(1, value*(1 - percent))
        Return ColorFromHSV(hue, saturation, value)
    End Function

    Public Sub ColorToHSV(color As Color, ByRef hue As Double, ByRef saturation As Double, ByRef value As Double)
        ' Integer maximum and minimum of the three channels drive both saturation and value. Hue
        ' comes from Color.GetHue, which gives the same hue for HSV as for HSL.
        Dim max As Integer = Math.Max(color.R, Math.Max(color.G, color.B))
        Dim min As Integer = Math.Min(color.R, Math.Min(color.G, color.B))

        hue = color.GetHue()
        ' For black, max is 0, so saturation is set to 0 rather than computed with a division by
        ' zero.
        saturation = (If(max = 0, 0, 1.0 - (1.0*min)/max))
        value = max/255.0
    End Sub

    Public Function ColorFromHSV(hue As Double, saturation As Double, value As Double) As Color
        ' Standard six-sector HSV to RGB conversion. hi picks the 60° sector, and Mod 6 folds a
        ' hue of exactly 360 back to sector 0. f is the position within the sector, from 0 to 1.
        Dim hi As Integer = Convert.ToInt32(Math.Floor(hue/60)) Mod 6
        Dim f As Double = hue/60 - Math.Floor(hue/60)

        value = value*255
        Dim v As Integer = Convert.ToInt32(value)
        Dim p As Integer = Convert.ToInt32(value*(1 - saturation))
        Dim q As Integer = Convert.ToInt32(value*(1 - f*saturation))
        Dim t As Integer = Convert.ToInt32(value*(1 - (1 - f)*saturation))

        ' For example, hue 30, saturation 1 and value 1 give sector 0, f = 0.5, v = 255, p = 0,
        ' and t = Convert.ToInt32(127.5) = 128, so the result is (255,128,0).
        If hi = 0 Then
            Return Color.FromArgb(255, v, t, p)
        ElseIf hi = 1 Then
            Return Color.FromArgb(255, q, v, p)
        ElseIf hi = 2 Then
            Return Color.FromArgb(255, p, v, t)
        ElseIf hi = 3 Then
            Return Color.FromArgb(255, p, q, v)
        ElseIf hi = 4 Then
            Return Color.FromArgb(255, t, p, v)
        Else
            Return Color.FromArgb(255, v, p, q)
        End If
    End Function

#End Region
#Region "images"
    ''' <summary>
    ''' Encodes the bitmap as PNG in memory, which keeps alpha. ToArray copies the bytes out, so
    ''' they remain valid after the stream is disposed.
    ''' </summary>
    Public Function bitmapToBytes(bitmap As Bitmap) As Byte()
        Using ms = New MemoryStream()
            bitmap.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    Public Function imageToBytes(image As Image) As Byte()
        Using ms = New MemoryStream()
            image.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Returns the image as Base64 text of its PNG bytes, and imageFromString reverses the process.
    ''' </summary>
    Public Function imageToString(image As Image) As String
        Return Convert.ToBase64String(imageToBytes(image))
    End Function

    ''' <summary>
    ''' Convert.FromBase64String throws FormatException for text that is not valid Base64, and
    ''' Image.FromStream throws on bytes that are not an image.
    ''' </summary>
    Public Function imageFromString(value As String) As Image
        Dim bytes As Byte() = Convert.FromBase64String(value)
        Using ms = New MemoryStream(bytes)
            Using img = Image.FromStream(ms)
                ' GDI+ needs the source stream to stay open for as long as an image loaded from it
                ' is alive, so the pixels are copied into a new Bitmap before both the stream and
                ' the loaded image are disposed.
                Return New Bitmap(img)
            End Using
        End Using
    End Function

#End Region
#Region "Rectangle Extension Functions"
    ' pad rectangle on all sides by padding (values multiplied by 2 on width and height)
    Public Sub padRectangle(ByRef r As Rectangle, padding As Padding)
        ' Changes the caller's rectangle through ByRef. For example, (10,10,100,50) with 5 on
        ' every side becomes (15,15,90,40).
        r = New Rectangle(New Point(r.Left + padding.Left, r.Top + padding.Top),
                          New Size(r.Width - padding.Horizontal, r.Height - padding.Vertical))
    End Sub

    ' inset rectangle within rectangle allowing for padding
    Public Function getRectangleInRectangle(r As Rectangle, padding As Padding) As Rectangle
        ' Same inset as padRectangle, but returned as a new value instead of changing the
        ' argument.
        Return New Rectangle(New Point(r.Left + padding.Left, r.Top + padding.Top),
                             New Size(r.Width - padding.Horizontal, r.Height - padding.Vertical))
    End Function

    Public Function getRectangleInRectangle(r As RectangleF, padding As Padding) As RectangleF
        Return New RectangleF(New PointF(r.Left + padding.Left, r.Top + padding.Top),
                              New SizeF(r.Width - padding.Horizontal, r.Height - padding.Vertical))
    End Function

    'place rect1 in rect2 based on alignment ' returns left, top
    Public Function placeRectInRect(ByRef rect1 As Rectangle, rect2 As Rectangle, a As enumAlignment, Optional minLeft As Boolean = True, Optional minTop As Boolean = True) As Point
        Dim Left As Integer
        Dim Top As Integer
        ' The horizontal and vertical groups of the alignment flags are tested separately. For
        ' example, a 30-wide rect1 in a rect2 starting at X 0 and 100 wide gets a left of 35 when
        ' centred and 70 when right-aligned.
        Select Case (a And enumAlignment.HAlign)
            Case enumAlignment.HAlignLeft : Left = rect2.X
            Case enumAlignment.HAlignCenter : Left = CInt(rect2.X + (rect2.Width - rect1.Width)/2)
            Case enumAlignment.HAlignRight : Left = rect2.Right - rect1.Width
            ' Any value that is not exactly left, centre or right, such as the combined centre
            ' variants, is centred.
            Case Else : Left = CInt(rect2.X + (rect2.Width - rect1.Width)/2)
        End Select
        ' When rect1 is wider than rect2, centring or right alignment would start before rect2.
        ' The clamp pins it to rect2's left edge, so a 120-wide box centred in a 100-wide box gets
        ' a left of 0 instead of −10.
        If minLeft Then
            Left = Math.Max(Left, rect2.X)
        End If
        Select Case (a And enumAlignment.VAlign)
            Case enumAlignment.VAlignTop : Top = rect2.Y
            Case enumAlignment.VAlignMiddle : Top = CInt(rect2.Y + (rect2.Height - rect1.Height)/2)
            Case enumAlignment.VAlignBottom : Top = rect2.Bottom - rect1.Height
            Case Else : Top = CInt(rect2.Y + (rect2.Height - rect1.Height)/2)
        End Select
        If minTop Then
            Top = Math.Max(Top, rect2.Y)
        End If
        ' Both the ByRef rect1 and the returned point carry the new position, and the size is
        ' kept.
        rect1 = New Rectangle(New Point(Left, Top), rect1.Size)
        Return New Point(Left, Top)
    End Function

    ''' <summary>
    ''' Floating-point counterpart with the same cases and clamping. Only the returned point is
    ''' rounded with CInt, while rect1 keeps the exact fractional position.
    ''' </summary>
    Public Function placeRectInRect(ByRef rect1 As RectangleF, rect2 As RectangleF, a As enumAlignment, Optional minLeft As Boolean = True, Optional minTop As Boolean = True) As Point
        Dim left As Single
        Dim top As Single

        Select Case (a And enumAlignment.HAlign)
            Case enumAlignment.HAlignLeft : left = rect2.X
            Case enumAlignment.HAlignCenter : left = rect2.X + (rect2.Width - rect1.Width)/2
            Case enumAlignment.HAlignRight : left = rect2.Right - rect1.Width
            Case Else : left = rect2.X + (rect2.Width - rect1.Width)/2
        End Select
        If minLeft Then
            left = Math.Max(left, rect2.X)
        End If

        Select Case (a And enumAlignment.VAlign)
            Case enumAlignment.VAlignTop : top = rect2.Y
            Case enumAlignment.VAlignMiddle : top = rect2.Y + (rect2.Height - rect1.Height)/2
            Case enumAlignment.VAlignBottom : top = rect2.Bottom - rect1.Height
            Case Else : top = rect2.Y + (rect2.Height - rect1.Height)/2
        End Select
        If minTop Then
            top = Math.Max(top, rect2.Y)
        End If

        rect1 = New RectangleF(New PointF(left, top), rect1.Size)
        Return New Point(CInt(left), CInt(top))
    End Function

#End Region
#Region "instamize"
    ''' <summary>
    ''' set color for clickable if color is 0 (produces black): uses systen color highlight
    ''' </summary>
    ''' <param name="backgroundBrush"></param>
    ''' <param name="ForeColor"></param>
    ''' <param name="state"></param>
    ''' <param name="rectangle"></param>
    Public Sub setClickableBrushAndForecolor(ByRef backgroundBrush As Brush,
                                           ByRef ForeColor As Color, state As DrawItemState,
                                           rectangle As Rectangle)
        ' Turns the list-drawing state bits into the clickable state flags: a selected and focused
        ' item is selected|hot, a selected item without focus is selected|unfocused, and an
        ' unselected item starts from default.
        Dim clickableState As enumClickableState
        If (state And DrawItemState.Selected) <> 0 Then
            clickableState = clickableState Or enumClickableState.selected
            If (state And DrawItemState.Focus) <> 0 Then
                clickableState = clickableState Or enumClickableState.hot
            Else
                clickableState = clickableState Or enumClickableState.unfocused
            End If
        Else
            clickableState = enumClickableState.default
        End If
        ' This applies to unselected items too, so a focused but unselected row gets the hot bit
        ' added to default. For a selected row, the hot bit is already set, so the OR has no
        ' further effect.
        If (state And DrawItemState.Focus) <> 0 Then
            clickableState = clickableState Or enumClickableState.hot
        End If
        setClickableBrushAndForecolor(backgroundBrush, ForeColor, clickableState, rectangle)
    End Sub
    ''' <summary>
    ''' Picks the background brush and text colour for each clickable state from theme paths. The
    ''' ByRef arguments return the new brush and colour, and the caller is responsible for the brush
    ''' it receives.
    ''' </summary>
    Public Sub setClickableBrushAndForecolor(ByRef backgroundBrush As Brush,
                                           ByRef forecolor As Color, state As enumClickableState,
                                           rectangle As Rectangle)
        Select Case state
            Case enumClickableState.default
                ' The default state reads the tree view's background brush and falls back to the
                ' palette control colour when that brush is a transparent solid brush.
                backgroundBrush = getBackgrounBrushNotTransparent("C1TreeView\TreeViewStyles\Default\BackBrush", "C1TreeView\Palette\Colors\ControlBackColor", rectangle)
                forecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\Default\ForeColor", Color.Red, Nothing)
            Case enumClickableState.hot
                backgroundBrush = New SolidBrush(getThemeBackgroundColor("BaseThemeProperties\Styles\Clickable\Hot\Background", Nothing, Nothing))
                forecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", Nothing, Nothing)
            Case enumClickableState.selected
                backgroundBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Pressed\Background", Color.Red, rectangle, Nothing)
                forecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\Pressed\ForeColor", Nothing, Nothing)
            ' Selected and hot share the hot-pressed style whether or not unfocused is also set.
            Case enumClickableState.selected Or enumClickableState.hot, enumClickableState.selected Or enumClickableState.hot Or enumClickableState.unfocused
                backgroundBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\HotPressed\Background", Color.Red, rectangle, Nothing)
                forecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\HotPressed\ForeColor", Nothing, Nothing)
            Case enumClickableState.selected Or enumClickableState.unfocused
                backgroundBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background", Color.Red, rectangle, Nothing)
                forecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", Nothing, Nothing)
            ' Any flag combination not listed above, for example hot|unfocused, uses the default
            ' clickable style.
            Case Else
                ' error 
                backgroundBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Default\Background", Color.Red, rectangle, Nothing)
                forecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\Default\ForeColor", Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the theme brush at pathDefalt unless it is a plain transparent SolidBrush, in which
    ''' case a solid brush of the colour at pathAlternate is returned.
    ''' </summary>
    Public Function getBackgrounBrushNotTransparent(pathDefalt As String, pathAlternate As String, rectangle As Rectangle) As Brush
        Dim b As Brush
        b = getThemeBackgroundBrush(pathDefalt, Color.Red, rectangle, Nothing)
        If isTransparentBrush(b) Then
            b = New SolidBrush(getThemeColor(pathAlternate, Nothing, Nothing))
        End If
        Return b
    End Function
    ''' <summary>
    ''' Counts a brush as transparent only when it is exactly a SolidBrush whose Color equals
    ''' Color.Transparent. Gradient or texture brushes always give False.
    ''' </summary>
    Public Function isTransparentBrush(b As Brush) As Boolean
        Static x As SolidBrush = New SolidBrush(Color.Transparent)
        Static solidBrushType As Type = GetType(SolidBrush)
        Dim isTransparent As Boolean = False
        ' Color equality also compares whether the colour is a named known colour, so
        ' Color.FromArgb(0,255,255,255) does not equal Color.Transparent, and such a brush is not
        ' reported as transparent.
        If b.GetType() Is solidBrushType Then
            isTransparent = (CType(b, SolidBrush).Color = Color.Transparent)
        End If
        Return isTransparent
    End Function
#End Region
#Region "Units Conversions"

    ''' <summary>
    ''' 1440 twips make an inch, so pixels are twips/1440 × dpi, using the dpi held by
    ''' moduleSysGeneral. VB's / divides in floating point, and the result is rounded up. At 96 dpi,
    ''' 1440 twips give 96 px and 10 twips give 0.67, rounded up to 1.
    ''' </summary>
    Public Function twipsToPixels(twips As Integer) As Integer
        Return CInt(Math.Ceiling(twips/1440*moduleSysGeneral.dpi.X))
    End Function

    ''' <summary>
    ''' A NaN input is treated as 0 twips instead of being passed to CInt, which throws
    ''' OverflowException for NaN.
    ''' </summary>
    Public Function twipsToPixels(twips As Double) As Integer
        If Double.IsNaN(twips) Then twips = 0
        Return CInt(Math.Ceiling(twips/1440*moduleSysGeneral.dpi.X))
    End Function

    ''' <summary>
    ''' Unlike the scalar overloads, the Size, Point and Padding overloads round to nearest with
    ''' CInt, halves to even, instead of rounding up. For example, 10 twips become 1 px here as
    ''' well, but 5 twips (0.33) become 0.
    ''' </summary>
    Public Function twipsToPixels(size As Size) As Size
        Return New Size(CInt(size.Width/1440*moduleSysGeneral.dpi.X), CInt(size.Height/1440*moduleSysGeneral.dpi.Y))
    End Function
    Public Function twipsToPixels(point As Point) As Point
        Return New Point(CInt(point.X/1440*moduleSysGeneral.dpi.X), CInt(point.Y/1440*moduleSysGeneral.dpi.Y))
    End Function
    Public Function twipsToPixels(padding As Padding) As Padding
        Return New Padding(CInt(padding.Left/1440*moduleSysGeneral.dpi.X), CInt(padding.Top/1440*moduleSysGeneral.dpi.Y),
                           CInt(padding.Right/1440*moduleSysGeneral.dpi.X), CInt(padding.Bottom/1440*moduleSysGeneral.dpi.Y))
    End Function
    ''' <summary>
    ''' Converts twips padding to pixels as a FarPoint Spread CellPadding, for use in grid cell
    ''' styles.
    ''' </summary>
    Public Function twipsToPixelsCellPadding(padding As Padding) As CellPadding
        Return New CellPadding(CInt(padding.Left/1440*moduleSysGeneral.dpi.X), CInt(padding.Top/1440*moduleSysGeneral.dpi.Y),
                           CInt(padding.Right/1440*moduleSysGeneral.dpi.X), CInt(padding.Bottom/1440*moduleSysGeneral.dpi.Y))
    End Function
    Public Function twipsToPixels(padding As CellPadding) As CellPadding
        Return New CellPadding(CInt(padding.Left/1440*moduleSysGeneral.dpi.X), CInt(padding.Top/1440*moduleSysGeneral.dpi.Y),
                           CInt(padding.Right/1440*moduleSysGeneral.dpi.X), CInt(padding.Bottom/1440*moduleSysGeneral.dpi.Y))
    End Function

    ''' <summary>
    ''' These overloads use the Graphics' own DpiX and DpiY instead of the module dpi, so they
    ''' follow the device being drawn on, such as a printer.
    ''' </summary>
    Public Function twipsToPixels(g As Graphics, twips As Integer) As Integer
        Return CInt(Math.Ceiling(twips/1440*g.DpiX))
    End Function

    Public Function twipsToPixels(g As Graphics, size As Size) As Size
        Return New Size(CInt(size.Width/1440*g.DpiX), CInt(size.Height/1440*g.DpiY))
    End Function
    Public Function twipsToPixels(g As Graphics, padding As Padding) As Padding
        Return New Padding(CInt(padding.Left/1440*g.DpiX), CInt(padding.Top/1440*g.DpiY),
                           CInt(padding.Right/1440*g.DpiX), CInt(padding.Bottom/1440*g.DpiY))
    End Function
    Public Function twipsToPixels(g As Graphics, padding As CellPadding) As CellPadding
        Return New CellPadding(CInt(padding.Left/1440*g.DpiX), CInt(padding.Top/1440*g.DpiY),
                           CInt(padding.Right/1440*g.DpiX), CInt(padding.Bottom/1440*g.DpiY))
    End Function


    ''' <summary>
    ''' Inverse of twipsToPixels, rounded to nearest. For example, at 96 dpi, 96 px become 1440
    ''' twips and 1 px becomes 15.
    ''' </summary>
    Public Function pixelsToTwips(pixels As Integer) As Integer
        Return CInt((pixels/moduleSysGeneral.dpi.X)*1440)
    End Function

    Public Function pixelsToTwips(size As Size) As Size
        Return New Size(CInt((size.Width/moduleSysGeneral.dpi.X)*1440), CInt((size.Height/moduleSysGeneral.dpi.Y)*1440))
    End Function

    ''' <summary>
    ''' Converts a grid CellPadding in pixels back to a WinForms Padding in twips, using the
    ''' horizontal dpi for left and right and the vertical dpi for top and bottom.
    ''' </summary>
    Public Function pixelsToTwips(cp As CellPadding) As Padding
        Return New Padding(CInt((cp.Left/moduleSysGeneral.dpi.X)*1440), CInt((cp.Top/moduleSysGeneral.dpi.Y)*1440),
                           CInt((cp.Right/moduleSysGeneral.dpi.X)*1440), CInt((cp.Bottom/moduleSysGeneral.dpi.Y)*1440))
    End Function
    ''' <summary>
    ''' CInt rounds each product, so 10.5 pt becomes 210 twips exactly and 10.53 pt becomes 211.
    ''' </summary>
    Public Function pointsToTwips(size As SizeF) As Size '1440 Twips Per Inch divided by 72 points per inch = 20 Twips Per Point. 
        Return New Size(CInt(size.Width*20), CInt(size.Height*20))
    End Function

    ''' <summary>
    ''' Multiplying by 0.05 is dividing by 20, and CInt rounds halves to even, so 30 twips give 2 pt
    ''' and 50 twips also give 2 pt.
    ''' </summary>
    Public Function twipsToPoints(length As Integer) As Integer
        Return CInt((length*0.05))

        '1440 Twips Per Inch divided by 72 points per inch = 20 Twips Per Point. 
    End Function

    ''' <summary>
    ''' The Single overload keeps the fraction, so 30 twips give 1.5 pt.
    ''' </summary>
    Public Function twipsToPoints(length As Single) As Single
        Return CType(length*0.05, Single)
        '1440 Twips Per Inch divided by 72 points per inch = 20 Twips Per Point. 
    End Function

    Public Function twipsToPoints(size As Size) As Size '1440 Twips Per Inch divided by 72 points per inch = 20 Twips Per Point. 
        Return New Size(CInt((size.Width*0.05)), CInt((size.Height*0.05)))
    End Function

    Public Function twipsToPoints(padding As Padding) As Padding '1440 Twips Per Inch divided by 72 points per inch = 20 Twips Per Point. 
        Return New Padding(CInt((padding.Left*0.05)), CInt((padding.Top*0.05)),
                           CInt((padding.Right*0.05)), CInt((padding.Bottom*0.05)))
    End Function

#End Region
End Module
