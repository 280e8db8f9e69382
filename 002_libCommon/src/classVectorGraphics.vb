' Turns SVG markup into raster images and puts them on C1 ribbon items, Windows icons and image
' lists. Every path ends in an SvgDocument from the Svg library that is sized, drawn with Draw
' and, for most callers, recolored by recolorImage. The source can be a file path, a markup
' string, a byte array or an XmlDocument. Overloads taking a Size treat it as twips and convert it
' with twipsToPixels, the SizeF overload uses it directly with a Ppi, and getResourceBitmapPoints
' treats it as points. The ribbon setters clear an icon set and then append a large icon before a
' small one through setRibbonItemIconSet, colored from theme keys read with getThemeColor.
Imports System.Drawing
Imports System.IO
Imports C1.Framework
Imports Svg
Imports System.Xml
Imports C1.Win.Ribbon
Imports System.Windows.Forms

''' <summary>
''' Every method below parses its input afresh and keeps nothing between calls, so calls can come in
''' any order on one instance.
''' </summary>
Public Class classVectorGraphics : Implements IDisposable

  ''' <summary>
  ''' Scales each axis from 96-per-inch units to dpi, rounding up so a fraction is never lost: 16 x
  ''' 16 at a dpi of 120 gives 20 x 20, and at 110 gives 18.33, rounded up to 19.
  ''' </summary>
  Public Function translateSize(sizeIn As Size) As Size
    Return New Size(
      Math.Ceiling(sizeIn.Width * dpi.X / 96),
      Math.Ceiling(sizeIn.Height * dpi.Y / 96))
  End Function

  ''' <summary>
  ''' svg is handed to XmlDocument.Load as a path or URI, so any read, parse or render failure lands
  ''' in the Catch.
  ''' </summary>
  Public Function getResourceBitmap(svg As String, size As Size, Optional recolor As Color = Nothing, Optional defaultResource As Byte() = Nothing) As Image
    Try
      Dim xmlDoc As New XmlDocument()
      xmlDoc.Load(svg)
      Dim result As Bitmap = CType(getResourceBitmap(xmlDoc, size), Bitmap)
      ' A recolor left at its default Color value skips recoloring, the same test the other
      ' overloads use.
      If recolor <> Nothing Then
        recolorImage(result, recolor)
      End If
      Return result
    Catch ex As Exception
      ' On failure, defaultResource is rendered through the byte overload with the same twips size
      ' and recolor; a failure in that fallback is not caught here and reaches the caller.
      If defaultResource Is Nothing Then
        Return Nothing
      Else
        Return getResourceBitmap(defaultResource, size, recolor)
      End If
    End Try
  End Function

  ''' <summary>
  ''' The markup is encoded as UTF-16 bytes and parsed once here, so malformed markup fails inside
  ''' the Try. The same bytes are then parsed again by the byte overload, and its failures are
  ''' caught here too because that call sits inside the Try.
  ''' </summary>
  Public Function getResourceBitmapFromSvgMarkup(resourceString As String, size As Size, Optional recolor As Color = Nothing, Optional defaultResource As Byte() = Nothing) As Image
    Dim svgBytes As Byte() = System.Text.Encoding.Unicode.GetBytes(resourceString)
    Dim svgStream As New MemoryStream(svgBytes)
    Try
      Dim xmlDoc As New XmlDocument()
      xmlDoc.Load(svgStream)
      svgStream.Close()
      ' size is a Size, so this resolves to the twips overload.
      Return getResourceBitmap(svgBytes, size, recolor)
    Catch ex As Exception
      If defaultResource Is Nothing Then
        Return Nothing
      Else
        svgStream.Close()
        Return getResourceBitmap(defaultResource, size, recolor)
      End If
    End Try
  End Function

  ''' <summary>
  ''' Treats size as twips. Draw runs inside the Using, and recoloring runs on the finished bitmap
  ''' after the stream is closed.
  ''' </summary>
  Public Function getResourceBitmap(resource() As Byte, size As Size, Optional recolor As Color = Nothing) As Image
    Dim result As Bitmap
    Using s As New MemoryStream(resource)
      Dim xmlDoc As New XmlDocument()
      xmlDoc.Load(s)
      Dim svg As SvgDocument = SvgDocument.Open(xmlDoc)
      ' X and Y are reset to 0 so the drawing starts at the bitmap's corner, whatever x and y the
      ' markup declares.
      svg.X = 0
      svg.Y = 0
      size = twipsToPixels(size)
      svg.Width = size.Width
      svg.Height = size.Height
      result = svg.Draw()
    End Using
    If recolor <> Nothing Then
      recolorImage(result, recolor)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Unlike the Size overload, size is not converted from twips: it becomes the document width and
  ''' height, with Ppi taken from ppi or, when ppi is -1, from dpi.X.
  ''' </summary>
  Public Function getResourceBitmap(resource() As Byte, size As SizeF, Optional recolor As Color = Nothing, Optional ppi As Integer = -1) As Image
    Dim result As Bitmap
    Dim xmlDoc As SvgDocument
    Using s As New MemoryStream(resource)
      Dim xd As New XmlDocument()
      xd.Load(s)
      xmlDoc = SvgDocument.Open(xd)
    End Using
    If ppi = -1 Then
      ppi = CInt(dpi.X)
    End If
    xmlDoc.Ppi = ppi
    xmlDoc.X = 0
    xmlDoc.Y = 0
    xmlDoc.Width = size.Width
    xmlDoc.Height = size.Height
    result = xmlDoc.Draw()
    If recolor <> Nothing Then
      recolorImage(result, recolor)
    End If
    Return result
  End Function

  ''' <summary>
  ''' size is in points, 72 to the inch, scaled to pixels at ppiOut: 12 x 12 points at 300 ppi gives
  ''' 12 / 72 * 300 = 50 pixels a side. The Ppi used to draw comes from printerDpi, and the
  ''' resolution stamped on the result is ppiOut.
  ''' </summary>
  Public Function getResourceBitmapPoints(resource() As Byte, size As SizeF, Optional ppiOut As Integer = -1, Optional recolor As Color = Nothing) As Image
    Dim svg As SvgDocument
    Dim ppiSource As Single
    Dim widthIn As Single
    Dim heightIn As Single
    Dim result As Bitmap

    Using s As New MemoryStream(resource)
      Dim xd As New XmlDocument()
      xd.Load(s)
      svg = SvgDocument.Open(xd)
    End Using
    ' -1 is the marker for no ppiOut given, which falls back to dpi.X.
    If ppiOut = -1 Then
      ppiOut = CInt(dpi.X)
    End If
    ppiSource = 72

    ' widthIn and heightIn hold pixel counts, not inches: 24 points at 96 ppi gives 24 / 72 * 96 =
    ' 32.
    widthIn = size.Width / ppiSource * ppiOut
    heightIn = size.Height / ppiSource * ppiOut

    svg.Width = widthIn
    svg.Height = heightIn

    ' X and Y are not reset here, unlike the other overloads, so any offsets in the markup remain.
    svg.Ppi = printerDpi
    result = svg.Draw()
    If recolor <> Nothing Then
      recolorImage(result, recolor)
    End If
    ' SetResolution changes only the stamped DPI, not the pixel count, so at ppiOut the image
    ' measures the requested points: 50 pixels at 300 ppi is 1/6 inch, or 12 points.
    result.SetResolution(CSng(ppiOut), CSng(ppiOut))
    Return result
  End Function

  ''' <summary>
  ''' Shared end point for the path overload and getLinesImage; size is in twips, and no recoloring
  ''' or pixel adjustment is applied here.
  ''' </summary>
  Public Function getResourceBitmap(xmlDoc As XmlDocument, size As Size) As Image
    Dim svg As SvgDocument = SvgDocument.Open(xmlDoc)
    svg.X = 0
    svg.Y = 0
    size = twipsToPixels(size)
    svg.Width = size.Width
    svg.Height = size.Height
    Return svg.Draw()
  End Function

  ''' <summary>
  ''' Same rendering as the twips byte overload, but the result is never recolored and always goes
  ''' through kludgeFixPixel.
  ''' </summary>
  Public Function getResourceImage(resource() As Byte, sizeInTwips As Size) As Image
    Dim result As Bitmap
    Using s As New MemoryStream(resource)
      Dim xmlDoc As New XmlDocument()
      xmlDoc.Load(s)
      Dim svg As SvgDocument = SvgDocument.Open(xmlDoc)
      svg.X = 0
      svg.Y = 0
      Dim size As Size = twipsToPixels(sizeInTwips)
      svg.Width = size.Width
      svg.Height = size.Height
      result = svg.Draw()
      kludgeFixPixel(result)
    End Using
    Return result
  End Function

  ''' <summary>
  ''' XmlDocument counterpart of the byte getResourceImage: twips size, no recoloring, then the
  ''' one-pixel adjustment.
  ''' </summary>
  Public Function getResourceImage(xmlDoc As XmlDocument, sizeInTwips As Size) As Image
    Dim svg As SvgDocument = SvgDocument.Open(xmlDoc)
    svg.X = 0
    svg.Y = 0
    Dim result As Bitmap
    Dim size As Size = twipsToPixels(sizeInTwips)
    svg.Width = size.Width
    svg.Height = size.Height
    result = svg.Draw()
    kludgeFixPixel(result)
    Return result
  End Function

  ''' <summary>
  ''' Recolors only when forecolor differs from Color.Black, so callers passing Black keep the
  ''' markup's own colors. The pixel adjustment runs after recoloring, on the final bitmap.
  ''' </summary>
  Public Function getResourceImage(resource() As Byte, sizeInTwips As Size, forecolor As Color) As Image
    Dim result As Bitmap
    Using s As New MemoryStream(resource)
      Dim xmlDoc As New XmlDocument()
      xmlDoc.Load(s)
      Dim svg As SvgDocument = SvgDocument.Open(xmlDoc)
      svg.X = 0
      svg.Y = 0
      Dim size As Size = twipsToPixels(sizeInTwips)
      svg.Width = size.Width
      svg.Height = size.Height
      result = svg.Draw()
    End Using
    If forecolor <> Color.Black Then
      recolorImage(result, forecolor)
    End If
    kludgeFixPixel(result)
    Return result
  End Function

  ''' <summary>
  ''' sizeInTwips is a Size, so rendering and recoloring go through the twips byte overload before
  ''' the bitmap becomes an icon.
  ''' </summary>
  Public Function getIcon(resource() As Byte, sizeInTwips As Size, Optional recolor As Color = Nothing) As Icon
    Using bm As Bitmap = CType(getResourceBitmap(resource, sizeInTwips, recolor), Bitmap)
      ' Icon.FromHandle does not take ownership of the handle from GetHicon. The clone is what is
      ' returned, so the handle can be destroyed in Finally after the temporary Icon is disposed.
      Dim hIcon As IntPtr = bm.GetHicon()
      Try
        Using tmp As Icon = Icon.FromHandle(hIcon)
          Return CType(tmp.Clone(), Icon)
        End Using
      Finally
        ' user32 exists only on Windows.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
      End Try
    End Using
  End Function

  ''' <summary>
  ''' Frees the handle that GetHicon creates in getIcon.
  ''' </summary>
  Private Declare Function DestroyIcon Lib "user32.dll" (hIcon As IntPtr) As Boolean

  ''' <summary>
  ''' Lowers the red channel of the bottom-left pixel by one, or raises it to 1 when it is 0, and
  ''' keeps alpha, green and blue. An opaque black corner (255,0,0,0) becomes (255,1,0,0), and a red
  ''' of 128 becomes 127. The bitmap is changed in place.
  ''' </summary>
  Private Sub kludgeFixPixel(ByRef bm As Bitmap)
    Dim cIn As Color = bm.GetPixel(0, bm.Height - 1)
    Dim r = IIf(cIn.R = 0, 1, cIn.R - 1)
    Dim cOut As Color = Color.FromArgb(cIn.A, r, cIn.G, cIn.B)
    bm.SetPixel(0, bm.Height - 1, cOut)
  End Sub

  ''' <summary>
  ''' Black makes getResourceImage skip recoloring. The whole IconSet is replaced by one large-size
  ''' icon whose size is the rendered pixel size.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonApplicationMenu As RibbonApplicationMenu, resource() As Byte)
    Dim forecolor As Color = Color.Black
    Dim img As Image = getResourceImage(resource, defaultLargeImageSizeInTwips, forecolor)
    Dim bmi As New C1BitmapIcon("bitmap", img.Size, Color.Transparent, img)
    ribbonApplicationMenu.IconSet.Clear()
    ribbonApplicationMenu.IconSet.Add(bmi)
  End Sub

  ''' <summary>
  ''' The IconSet is cleared first because setRibbonItemIconSet only appends. Large is added before
  ''' small, and with both flags False the set stays empty.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonItem As RibbonGallery, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If
  End Sub

  ''' <summary>
  ''' Same steps as the RibbonGallery overload, with the button glyph theme color.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonItem As RibbonButton, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If
  End Sub

  ''' <summary>
  ''' Same steps as setRibbonItemImage for RibbonButton, but the color comes from the menu text
  ''' theme key.
  ''' </summary>
  Public Sub setRibbonMenuItemImage(ribbonItem As RibbonButton, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Palette\Colors\MenuText")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If
  End Sub

  ''' <summary>
  ''' Renders at the given twips size with forecolor, then wraps the bitmap in a C1BitmapIcon
  ''' flagged monochrome, with Color set to the same forecolor. The icon's Size is the rendered
  ''' pixel size, not the twips size passed in.
  ''' </summary>
  Private Sub setRibbonItemIconSet(iconSet As IconSet, resource() As Byte, size As Size, forecolor As Color)
    Dim image As Image = getResourceImage(resource, size, forecolor)
    Dim bmi As New C1BitmapIcon
    bmi.Source = image
    bmi.Color = forecolor
    bmi.ShowAsMonochrome = ShowAsMonochrome.True
    bmi.Size = image.Size
    iconSet.Add(bmi)
  End Sub

  ''' <summary>
  ''' This does not look so great, unless it is really needed due to having specific colors in the svg that would not work with recoloring
  ''' </summary>
  Private Sub setRibbonItemIconSetNew(iconSet As IconSet, resource() As Byte, size As Size, forecolor As Color)
    Dim pi As New C1PathIcon
    Dim resourceKludge As String = System.Text.Encoding.ASCII.GetString(resource)
    resourceKludge = kludgeFixSvg(resourceKludge)
    pi.Data = resourceKludge
    pi.Size = twipsToPixels(size)
    iconSet.Add(pi)
  End Sub

  ''' <summary>
  ''' Builds an svg with no namespace that keeps only height, width and viewBox; Add ignores an
  ''' attribute that is Nothing. Each top-level g is then flattened. Paths directly under svg, and
  ''' any element other than g and path, are not carried over. If the root is not svg in its default
  ''' namespace, xeSvg is Nothing and the attribute reads throw.
  ''' </summary>
  Private Function kludgeFixSvg(resource As String) As String
    Dim xdIn As XDocument = XDocument.Parse(resource)
    Dim ns As XNamespace = xdIn.Root.GetDefaultNamespace()
    Dim xeSvg As XElement = xdIn.Element(ns + "svg")
    Dim xeOut As XElement = New XElement("svg")
    xeOut.Add(xeSvg.Attribute("height"))
    xeOut.Add(xeSvg.Attribute("width"))
    xeOut.Add(xeSvg.Attribute("viewBox"))
    For Each xeG As XElement In xeSvg.Elements(ns + "g")
      kludgeFixSvg(xeOut, ns, xeG)
    Next
    Return xeOut.ToString
  End Function

  ''' <summary>
  ''' Emits one new g for each input group that has direct path children, each path copied with only
  ''' d and style. It then recurses into nested groups, adding their output to the top-level svg
  ''' instead of nesting it. The output g has no attributes, so group transforms and ids are
  ''' dropped, and a group's own paths come before those of its subgroups.
  ''' </summary>
  Private Sub kludgeFixSvg(ByRef xeOut As XElement, ns As XNamespace, xeInG As XElement)
    Dim xeG As XElement
    Dim xePath As XElement

    Dim xePaths As IEnumerable(Of XElement)
    xePaths = xeInG.Elements(ns + "path")
    ' A group that holds only subgroups adds no empty g of its own.
    If xePaths.Count > 0 Then
      xeG = New XElement("g")
      For Each xePathIn As XElement In xePaths
        xePath = New XElement("path")
        kludgeFixSvg(xePath, xePathIn.Attribute("d"))
        kludgeFixSvg(xePath, xePathIn.Attribute("style"))
        xeG.Add(xePath)
      Next
      xeOut.Add(xeG)
    End If
    For Each xG As XElement In xeInG.Elements(ns + "g")
      kludgeFixSvg(xeOut, ns, xG)
    Next
  End Sub

  ''' <summary>
  ''' Copies one attribute when it is present. A d value whose very first character is m has that
  ''' character replaced by M and keeps the rest: "m 2,3 h 4" becomes "M 2,3 h 4". A leading space
  ''' or any other first character leaves the value as it is.
  ''' </summary>
  Private Sub kludgeFixSvg(ByRef xePathOut As XElement, xaIn As XAttribute)
    If Not IsNothing(xaIn) Then
      Dim xaOut As XAttribute = New XAttribute(xaIn.Name, "")
      If xaIn.Name = "d" AndAlso xaIn.Value.Length > 0 AndAlso xaIn.Value.Substring(0, 1) = "m" Then
        xaOut.Value = "M" & xaIn.Value.Substring(1)
      Else
        xaOut.Value = xaIn.Value
      End If
      xePathOut.Add(xaOut)
    End If
  End Sub

  ''' <summary>
  ''' PressedIconSet is always cleared, so without pressedResource it ends empty. The pressed icons
  ''' use the same forecolor and flags as the normal ones.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonItem As RibbonSplitButton, resource() As Byte, Optional pressedResource() As Byte = Nothing, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If

    ribbonItem.PressedIconSet.Clear()
    If Not IsNothing(pressedResource) Then
      If setLargeImage Then
        setRibbonItemIconSet(ribbonItem.PressedIconSet, pressedResource, defaultLargeImageSizeInTwips, forecolor)
      End If
      If setSmallImage Then
        setRibbonItemIconSet(ribbonItem.PressedIconSet, pressedResource, defaultSmallImageSizeInTwips, forecolor)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Tabs get only a small icon, in a forecolor chosen by the caller rather than by the theme.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonItem As RibbonTab, resource() As Byte, forecolor As Color)
    ribbonItem.IconSet.Clear()
    setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
  End Sub

  ''' <summary>
  ''' Same clear-then-append steps as the other ribbon overloads, with the button glyph theme color.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonItem As RibbonMenu, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If

  End Sub

  ''' <summary>
  ''' Same steps again for a group, with large before small.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonItem As RibbonGroup, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If
  End Sub

  ''' <summary>
  ''' Passes straight through to the RibbonButton overload of setRibbonItemImage.
  ''' </summary>
  Public Sub setRibbonButtonImage(ribbonItem As RibbonButton, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    setRibbonItemImage(ribbonItem, resource, setLargeImage, setSmallImage)
  End Sub

  ''' <summary>
  ''' Black means no recoloring. The icons are plain C1BitmapIcon objects with no Color or
  ''' monochrome flag set, unlike those from setRibbonItemIconSet.
  ''' </summary>
  Public Sub setRibbonButtonImageOld(ribbonItem As RibbonButton, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = Color.Black
    If setLargeImage Then
      Dim imge As Image = getResourceImage(resource, defaultLargeImageSizeInTwips, forecolor)
      Dim bmi As New C1BitmapIcon
      bmi.Source = imge
      bmi.Size = imge.Size
      ribbonItem.IconSet.Add(bmi)
    End If
    If setSmallImage Then
      Dim imge As Image = getResourceImage(resource, defaultSmallImageSizeInTwips, forecolor)
      Dim bmi As New C1BitmapIcon
      bmi.Source = imge
      bmi.Size = imge.Size
      ribbonItem.IconSet.Add(bmi)
    End If
  End Sub

  ''' <summary>
  ''' Same steps as the RibbonSplitButton overload, applied to a toggle button.
  ''' </summary>
  Public Sub setRibbonToggleButtonImage(ribbonItem As RibbonToggleButton, resource() As Byte, Optional pressedResource() As Byte = Nothing, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If

    ribbonItem.PressedIconSet.Clear()
    If Not IsNothing(pressedResource) Then
      If setLargeImage Then
        setRibbonItemIconSet(ribbonItem.PressedIconSet, pressedResource, defaultLargeImageSizeInTwips, forecolor)
      End If
      If setSmallImage Then
        setRibbonItemIconSet(ribbonItem.PressedIconSet, pressedResource, defaultSmallImageSizeInTwips, forecolor)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Same steps as setRibbonToggleButtonImage, including the button glyph theme color.
  ''' </summary>
  Public Sub setRibbonMenuToggleButtonImage(ribbonItem As RibbonToggleButton, resource() As Byte, Optional pressedResource() As Byte = Nothing, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    ribbonItem.IconSet.Clear()
    Dim forecolor As Color = getThemeColor("C1Ribbon365\Form\Buttons\Default\GlyphColor")

    If setLargeImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultLargeImageSizeInTwips, forecolor)
    End If
    If setSmallImage Then
      setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    End If

    ribbonItem.PressedIconSet.Clear()
    If Not IsNothing(pressedResource) Then
      If setLargeImage Then
        setRibbonItemIconSet(ribbonItem.PressedIconSet, pressedResource, defaultLargeImageSizeInTwips, forecolor)
      End If
      If setSmallImage Then
        setRibbonItemIconSet(ribbonItem.PressedIconSet, pressedResource, defaultSmallImageSizeInTwips, forecolor)
      End If
    End If
  End Sub

  ''' <summary>
  ''' useDisabledForecolor defaults to False, since Nothing for a Boolean is False. Status bar
  ''' colors come from C1Ribbon keys rather than C1Ribbon365 ones, and only the small size is set.
  ''' </summary>
  Public Sub setStatusBarItemImage(ribbonItem As RibbonButton, resource() As Byte, Optional useDisabledForecolor As Boolean = Nothing)
    Dim forecolor As Color
    If useDisabledForecolor Then
      forecolor = getThemeColor("C1Ribbon\StatusBar\Disabled\TextColor")
    Else
      forecolor = getThemeColor("C1Ribbon\StatusBar\Default\TextColor")
    End If
    ribbonItem.IconSet.Clear()
    setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
  End Sub

  ''' <summary>
  ''' RibbonMenu counterpart of the status bar button overload, with the same color choice.
  ''' </summary>
  Public Sub setStatusBarItemImage(ribbonItem As RibbonMenu, resource() As Byte, Optional useDisabledForecolor As Boolean = Nothing)
    Dim forecolor As Color
    If useDisabledForecolor Then
      forecolor = getThemeColor("C1Ribbon\StatusBar\Disabled\TextColor")
    Else
      forecolor = getThemeColor("C1Ribbon\StatusBar\Default\TextColor")
    End If
    ribbonItem.IconSet.Clear()
    setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
  End Sub

  Public Sub setStatusBarToggleButtonImage(ribbonItem As RibbonToggleButton, resource() As Byte, Optional pressedResource() As Byte = Nothing, Optional useDisabledForecolor As Boolean = Nothing)
    'there is an issue with RibbonToggleButton not behaving as a toggle, regardless of my efforts to make it work

    Dim forecolor As Color
    If useDisabledForecolor Then
      forecolor = getThemeColor("C1Ribbon\StatusBar\Disabled\TextColor")
    Else
      forecolor = getThemeColor("C1Ribbon\StatusBar\Default\TextColor")
    End If
    ribbonItem.IconSet.Clear()
    ribbonItem.PressedIconSet.Clear()
    setRibbonItemIconSet(ribbonItem.IconSet, resource, defaultSmallImageSizeInTwips, forecolor)
    ' The pressed image is appended to IconSet after the normal one, so IconSet then holds two
    ' small icons and PressedIconSet stays empty.
    If Not IsNothing(pressedResource) Then
      'By this point, I've given up on this causing any toggle state change and am simply changing the image
      'The state of the "button" is known contextually by state of the monitored device in my projects
      setRibbonItemIconSet(ribbonItem.IconSet, pressedResource, defaultSmallImageSizeInTwips, forecolor)
    End If
  End Sub

  ''' <summary>
  ''' Sets LargeImage and SmallImage directly instead of the IconSet, through the twips byte
  ''' overload with no recoloring and no pixel adjustment.
  ''' </summary>
  Public Sub setRibbonItemImage(ribbonApplicationMenu As RibbonApplicationMenu, resource() As Byte, Optional setLargeImage As Boolean = True, Optional setSmallImage As Boolean = True)
    If setLargeImage Then
      ribbonApplicationMenu.LargeImage = getResourceBitmap(resource, defaultLargeImageSizeInTwips)
    End If
    If setSmallImage Then
      ribbonApplicationMenu.SmallImage = getResourceBitmap(resource, defaultSmallImageSizeInTwips)
    End If
  End Sub

  ''' <summary>
  ''' Each id is looked up by name in the project resources, and the returned object goes to
  ''' getResourceBitmap as is, so the overload is picked from its runtime type; a byte array takes
  ''' the twips overload. ImageSize is taken from the first image's pixel size. An empty id array
  ''' returns an empty list with the default ImageSize.
  ''' </summary>
  Public Function getImageList(size As Size, id() As String) As ImageList
    Dim rv As New ImageList
    rv.ColorDepth = ColorDepth.Depth32Bit
    If id.Count > 0 Then
      Dim img = getResourceBitmap(My.Resources.ResourceManager.GetObject(id(0)), size)
      rv.ImageSize = New Size(img.width, img.height)
      rv.Images.Add(id(0), img)
      For i As Integer = 1 To id.Count - 1
        rv.Images.Add(id(i), getResourceBitmap(My.Resources.ResourceManager.GetObject(id(i)), size))
      Next
    End If
    Return rv
  End Function

  ''' <summary>
  ''' Draws four horizontal strokes in a 16 x 16 viewBox at y = 1 and 5 at the top and y = 11 and 15
  ''' at the bottom. A topLineCount of 1 darkens y = 1, and 2 darkens y = 1 and 5. A bottomLineCount
  ''' of 1 darkens y = 15, and 2 darkens y = 11 and 15. Any other count leaves that pair at opacity
  ''' .15.
  ''' </summary>
  Public Function getLinesImage(topLineCount As Integer, bottomLineCount As Integer, size As Size) As Image
    'C1Ribbon overflow button images are predicated upon lines
    Dim topLine1 As Boolean = (topLineCount = 1 Or topLineCount = 2)
    Dim topLine2 As Boolean = (topLineCount = 2)
    Dim bottomLine1 As Boolean = (bottomLineCount = 2)
    Dim bottomLine0 As Boolean = (bottomLineCount = 1 Or bottomLineCount = 2)

    Dim doc As New XDocument(New XDeclaration("1.0", "UTF-8", "no"), Nothing)
    doc.Add(
  New XElement(XName.Get("svg", "http://www.w3.org/2000/svg"),
    New XAttribute(XName.Get("dc", "http://www.w3.org/2000/xmlns/"), "http://purl.org/dc/elements/1.1/"),
    New XAttribute(XName.Get("cc", "http://www.w3.org/2000/xmlns/"), "http://creativecommons.org/ns#"),
    New XAttribute(XName.Get("rdf", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/1999/02/22-rdf-syntax-ns#"),
    New XAttribute(XName.Get("svg", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2000/svg"),
    New XAttribute(XName.Get("xmlns", ""), "http://www.w3.org/2000/svg"),
    New XAttribute(XName.Get("version", ""), "1.1"),
    New XAttribute(XName.Get("id", ""), "svg7084"),
    New XAttribute(XName.Get("viewBox", ""), "0 0 16 16"),
    New XAttribute(XName.Get("height", ""), "16"),
    New XAttribute(XName.Get("width", ""), "16"),
      New XElement(XName.Get("defs", "http://www.w3.org/2000/svg"),
        New XAttribute(XName.Get("id", ""), "defs7086")),
      New XElement(XName.Get("metadata", "http://www.w3.org/2000/svg"),
        New XAttribute(XName.Get("id", ""), "metadata7089"),
        New XElement(XName.Get("RDF", "http://www.w3.org/1999/02/22-rdf-syntax-ns#"),
          New XElement(XName.Get("Work", "http://creativecommons.org/ns#"),
            New XAttribute(XName.Get("about", "http://www.w3.org/1999/02/22-rdf-syntax-ns#"), ""),
            New XElement(XName.Get("format", "http://purl.org/dc/elements/1.1/"), "image/svg+xml"),
          New XElement(XName.Get("type", "http://purl.org/dc/elements/1.1/"), New XAttribute(XName.Get("resource", "http://www.w3.org/1999/02/22-rdf-syntax-ns#"), "http://purl.org/dc/dcmitype/StillImage")),
            New XElement(XName.Get("title", "http://purl.org/dc/elements/1.1/"), ""))))))

    Dim layer As New XElement(XName.Get("g", ""),
        New XAttribute(XName.Get("transform", ""), "translate(0,0)"),
        New XAttribute(XName.Get("id", ""), "layer1"), "")
    ' The string ends with stroke-opacity: so each path appends "1" for a drawn line or ".15" for
    ' a faint one. With stroke-width 2, the line at y = 1 covers 0 to 2 and the one at y = 15
    ' covers 14 to 16.
    Dim styleBase As String = "fill:none;stroke:#000000;stroke-width:2;stroke-linecap:butt;stroke-linejoin:miter;stroke-miterlimit:4;stroke-dasharray:none;stroke-dashoffset:0;stroke-opacity:"

    Dim pathTop0 As New XElement(XName.Get("path", ""),
        New XAttribute(XName.Get("id", ""), "pathLineTop0"),
        New XAttribute(XName.Get("d", ""), "M 0,1 H 16"))
    pathTop0.SetAttributeValue("style", styleBase & IIf(topLine1, "1", ".15"))
    layer.Add(pathTop0)

    Dim pathTop1 As New XElement(XName.Get("path", ""),
        New XAttribute(XName.Get("id", ""), "pathLineTop1"),
        New XAttribute(XName.Get("d", ""), "M 0,5 H 16"))
    pathTop1.SetAttributeValue("style", styleBase & IIf(topLine2, "1", ".15"))
    layer.Add(pathTop1)

    Dim pathBottom1 As New XElement(XName.Get("path", ""),
        New XAttribute(XName.Get("id", ""), "pathLineBottom1"),
        New XAttribute(XName.Get("d", ""), "M 0,11 H 16"))
    pathBottom1.SetAttributeValue("style", styleBase & IIf(bottomLine1, "1", ".15"))
    layer.Add(pathBottom1)

    Dim pathBottom0 As New XElement(XName.Get("path", ""),
        New XAttribute(XName.Get("id", ""), "pathLineBottom0"),
        New XAttribute(XName.Get("d", ""), "M 0,15 H 16"))
    pathBottom0.SetAttributeValue("style", styleBase & IIf(bottomLine0, "1", ".15"))
    layer.Add(pathBottom0)

    doc.Root.Add(layer)

    ' The XDocument is copied into an XmlDocument through a reader because the render overload
    ' takes an XmlDocument; size is treated as twips there.
    Dim xmlDoc As New XmlDocument()
    Using xr As XmlReader = doc.CreateReader()
      xmlDoc.Load(xr)
    End Using
    Return getResourceBitmap(xmlDoc, size)

  End Function

#Region "IDisposable Support"
  ''' <summary>
  ''' Set by Dispose; none of the drawing methods above check it.
  ''' </summary>
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
  End Sub
#End Region

End Class
