Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Public Class classEnhancedInterfaceRenderer
    Implements IEnhancedInterfaceRenderer
    Implements ICustomizeColor
    Implements ISerializeSupport

    ''' <summary>
    ''' Nothing in this class reads or writes these three fields. The tab shape and button styles
    ''' that er uses come only from the constructor arguments of the same names.
    ''' </summary>
    Public tabShape As FarPoint.Win.Spread.EnhancedInterfaceRenderer.SheetTabShape
    Public TabStripButtonStyle As FarPoint.Win.Spread.EnhancedInterfaceRenderer.ButtonStyles
    Public TabStripButtonFlatStyle As System.Windows.Forms.FlatStyle

    ''' <summary>
    ''' Set both images before the sheet paints any row group. PaintRangeGroupButton uses them
    ''' without a null check.
    ''' </summary>
    Public iRangeGroupButtonCollapsed As Image
    Public iRangeGroupButtonExpanded As Image

    ''' <summary>
    ''' Every colour property and paint method delegates to this instance, so the colours live only
    ''' in er and this class keeps no copies.
    ''' </summary>
    Private er As FarPoint.Win.Spread.EnhancedInterfaceRenderer

#Region "constructors"
    ''' <summary>
    ''' Both constructors assign er before calling initialize, and no other member assigns it, so
    ''' every property and paint method below finds er already set from its first call onward.
    ''' </summary>
    Sub New()
        ' The parameterless library renderer keeps the library's own settings until the properties
        ' below overwrite them.
        er = New FarPoint.Win.Spread.EnhancedInterfaceRenderer
        initialize()
    End Sub

    ''' <summary>
    ''' Arguments are passed to the library constructor in the same order. Keep the two lists
    ''' aligned when either changes.
    ''' </summary>
    Sub New(ByVal arrowColorEnabled As System.Drawing.Color, ByVal arrowColorDisabled As System.Drawing.Color, ByVal foreColor As System.Drawing.Color, ByVal grayAreaColor As System.Drawing.Color, ByVal rangeGroupBackgroundColor As System.Drawing.Color, ByVal rangeGroupButtonBorderColor As System.Drawing.Color, ByVal rangeGroupLineColor As System.Drawing.Color, ByVal scrollBoxBackgroundColor As System.Drawing.Color, ByVal sheetTabBorderColor As System.Drawing.Color, ByVal sheetTabLowerActiveColor As System.Drawing.Color, ByVal sheetTabLowerNormalColor As System.Drawing.Color, ByVal sheetTabUpperActiveColor As System.Drawing.Color, ByVal sheetTabUpperNormalColor As System.Drawing.Color, ByVal splitBarBackgroundColor As System.Drawing.Color, ByVal splitBarDarkColor As System.Drawing.Color, ByVal splitBarLightColor As System.Drawing.Color, ByVal splitBoxBackgroundColor As System.Drawing.Color, ByVal splitBoxBorderColor As System.Drawing.Color, ByVal tabShape As FarPoint.Win.Spread.EnhancedInterfaceRenderer.SheetTabShape, ByVal tabStripBackgroundColor As System.Drawing.Color, ByVal tabStripButtonFlatStyle As System.Windows.Forms.FlatStyle, ByVal tabStripButtonLowerActiveColor As System.Drawing.Color, ByVal tabStripButtonLowerNormalColor As System.Drawing.Color, ByVal tabStripButtonLowerPressedColor As System.Drawing.Color, ByVal tabStripButtonStyle As FarPoint.Win.Spread.EnhancedInterfaceRenderer.ButtonStyles, ByVal tabStripButtonUpperActiveColor As System.Drawing.Color, ByVal tabStripButtonUpperNormalColor As System.Drawing.Color, ByVal tabStripButtonUpperPressedColor As System.Drawing.Color, ByVal tabStripButtonBorderColor As System.Drawing.Color)
        ' Inside this constructor the parameters tabShape, tabStripButtonFlatStyle and
        ' tabStripButtonStyle hide the public fields of the same names, because Visual Basic names
        ' ignore case, so all twenty-nine values go to er and none reach the fields.
        er = New FarPoint.Win.Spread.EnhancedInterfaceRenderer(arrowColorEnabled, arrowColorDisabled, foreColor, grayAreaColor, rangeGroupBackgroundColor, rangeGroupButtonBorderColor, rangeGroupLineColor, scrollBoxBackgroundColor, sheetTabBorderColor, sheetTabLowerActiveColor, sheetTabLowerNormalColor, sheetTabUpperActiveColor, sheetTabUpperNormalColor, splitBarBackgroundColor, splitBarDarkColor, splitBarLightColor, splitBoxBackgroundColor, splitBoxBorderColor, tabShape, tabStripBackgroundColor, tabStripButtonFlatStyle, tabStripButtonLowerActiveColor, tabStripButtonLowerNormalColor, tabStripButtonLowerPressedColor, tabStripButtonStyle, tabStripButtonUpperActiveColor, tabStripButtonUpperNormalColor, tabStripButtonUpperPressedColor, tabStripButtonBorderColor)
        initialize()
    End Sub
#End Region

    Sub initialize()
    End Sub

#Region "properties"
    ''' <summary>
    ''' Every colour property from here to the end of the region passes straight through to er and
    ''' keeps no storage of its own. A get returns whatever er holds now, including values given to
    ''' the constructor, and a set changes what er itself reads back.
    ''' </summary>
    Public Property ScrollBoxBackgroundColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.ScrollBoxBackgroundColor
        Get
            Return er.ScrollBoxBackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            er.ScrollBoxBackgroundColor = value
        End Set
    End Property

    Public Property TabStripBackgroundColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripBackgroundColor
        Get
            Return er.TabStripBackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripBackgroundColor = value
        End Set
    End Property

    Public Property SheetTabUpperNormalColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SheetTabUpperNormalColor
        Get
            Return er.SheetTabUpperNormalColor
        End Get
        Set(value As System.Drawing.Color)
            er.SheetTabUpperNormalColor = value
        End Set
    End Property

    Public Property SheetTabLowerNormalColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SheetTabLowerNormalColor
        Get
            Return er.SheetTabLowerNormalColor
        End Get
        Set(value As System.Drawing.Color)
            er.SheetTabLowerNormalColor = value
        End Set
    End Property

    Public Property SheetTabUpperActiveColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SheetTabUpperActiveColor
        Get
            Return er.SheetTabUpperActiveColor
        End Get
        Set(value As System.Drawing.Color)
            er.SheetTabUpperActiveColor = value
        End Set
    End Property

    Public Property SheetTabLowerActiveColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SheetTabLowerActiveColor
        Get
            Return er.SheetTabLowerActiveColor
        End Get
        Set(value As System.Drawing.Color)
            er.SheetTabLowerActiveColor = value
        End Set
    End Property

    Public Property SheetTabBorderColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SheetTabBorderColor
        Get
            Return er.SheetTabBorderColor
        End Get
        Set(value As System.Drawing.Color)
            er.SheetTabBorderColor = value
        End Set
    End Property

    Public Property TabStripButtonUpperNormalColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripButtonUpperNormalColor
        Get
            Return er.TabStripButtonUpperNormalColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonUpperNormalColor = value
        End Set
    End Property

    Public Property TabStripButtonLowerNormalColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripButtonLowerNormalColor
        Get
            Return er.TabStripButtonLowerNormalColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonLowerNormalColor = value
        End Set
    End Property

    Public Property TabStripButtonUpperActiveColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripButtonUpperActiveColor
        Get
            Return er.TabStripButtonUpperActiveColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonUpperActiveColor = value
        End Set
    End Property

    Public Property TabStripButtonLowerActiveColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripButtonLowerActiveColor
        Get
            Return er.TabStripButtonLowerActiveColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonLowerActiveColor = value
        End Set
    End Property

    Public Property TabStripButtonUpperPressedColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripButtonUpperPressedColor
        Get
            Return er.TabStripButtonUpperPressedColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonUpperPressedColor = value
        End Set
    End Property

    Public Property TabStripButtonLowerPressedColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.TabStripButtonLowerPressedColor
        Get
            Return er.TabStripButtonLowerPressedColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonLowerPressedColor = value
        End Set
    End Property

    Public Property SplitBoxBackgroundColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SplitBoxBackgroundColor
        Get
            Return er.SplitBoxBackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            er.SplitBoxBackgroundColor = value
        End Set
    End Property

    Public Property SplitBoxBorderColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SplitBoxBorderColor
        Get
            Return er.SplitBoxBorderColor
        End Get
        Set(value As System.Drawing.Color)
            er.SplitBoxBorderColor = value
        End Set
    End Property

    Public Property SplitBarBackgroundColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SplitBarBackgroundColor
        Get
            Return er.SplitBarBackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            er.SplitBarBackgroundColor = value
        End Set
    End Property

    Public Property SplitBarDarkColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SplitBarDarkColor
        Get
            Return er.SplitBarDarkColor
        End Get
        Set(value As System.Drawing.Color)
            er.SplitBarDarkColor = value
        End Set
    End Property

    Public Property SplitBarLightColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.SplitBarLightColor
        Get
            Return er.SplitBarLightColor
        End Get
        Set(value As System.Drawing.Color)
            er.SplitBarLightColor = value
        End Set
    End Property

    Public Property ForeColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.ForeColor
        Get
            Return er.ForeColor
        End Get
        Set(value As System.Drawing.Color)
            er.ForeColor = value
        End Set
    End Property

    Public Property GrayAreaColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.GrayAreaColor
        Get
            Return er.GrayAreaColor
        End Get
        Set(value As System.Drawing.Color)
            er.GrayAreaColor = value
        End Set
    End Property

    Public Property RangeGroupBackgroundColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.RangeGroupBackgroundColor
        Get
            Return er.RangeGroupBackgroundColor
        End Get
        Set(value As System.Drawing.Color)
            er.RangeGroupBackgroundColor = value
        End Set
    End Property

    Public Property RangeGroupLineColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.RangeGroupLineColor
        Get
            Return er.RangeGroupLineColor
        End Get
        Set(value As System.Drawing.Color)
            er.RangeGroupLineColor = value
        End Set
    End Property

    Public Property RangeGroupButtonBorderColor As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.RangeGroupButtonBorderColor
        Get
            Return er.RangeGroupButtonBorderColor
        End Get
        Set(value As System.Drawing.Color)
            er.RangeGroupButtonBorderColor = value
        End Set
    End Property

    Public Property ArrowColorEnabled As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.ArrowColorEnabled
        Get
            Return er.ArrowColorEnabled
        End Get
        Set(value As System.Drawing.Color)
            er.ArrowColorEnabled = value
        End Set
    End Property

    Public Property ArrowColorDisabled As System.Drawing.Color Implements Spread.IEnhancedInterfaceRenderer.ArrowColorDisabled
        Get
            Return er.ArrowColorDisabled
        End Get
        Set(value As System.Drawing.Color)
            er.ArrowColorDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' This one names the interface without the Spread prefix. The Imports of FarPoint.Win.Spread
    ''' at the top makes both spellings refer to the same interface.
    ''' </summary>
    Public Property TabStripButtonBorderColor As System.Drawing.Color Implements IEnhancedInterfaceRenderer.TabStripButtonBorderColor
        Get
            Return er.TabStripButtonBorderColor
        End Get
        Set(value As System.Drawing.Color)
            er.TabStripButtonBorderColor = value
        End Set
    End Property

#End Region

#Region "methods"
    ''' <summary>
    ''' The interface declares two PaintSpecialSheetTab signatures, and each overload implements
    ''' one. This overload also hands newSheetImage to er, and both forward every argument in its
    ''' original order.
    ''' </summary>
    Public Sub PaintSpecialSheetTab(g As System.Drawing.Graphics, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, placementbStrip As FarPoint.Win.Spread.TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As System.Drawing.Font, activeFont As System.Drawing.Font, newSheetImage As System.Drawing.Image) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSpecialSheetTab
        er.PaintSpecialSheetTab(g, x, y, width, height, mouseOver, placementbStrip, isLeftToRight, enabled, font, activeFont, newSheetImage)
    End Sub

    Public Sub PaintSpecialSheetTab(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal mouseOver As Boolean, ByVal placementbStrip As FarPoint.Win.Spread.TabStripPlacement, ByVal isLeftToRight As Boolean, ByVal enabled As Boolean, ByVal font As System.Drawing.Font, ByVal activeFont As System.Drawing.Font) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSpecialSheetTab
        er.PaintSpecialSheetTab(g, x, y, width, height, mouseOver, placementbStrip, isLeftToRight, enabled, font, activeFont)
    End Sub

    ''' <summary>
    ''' This and the following paint methods up to the range groups region add nothing of their own.
    ''' Each passes its graphics, bounds and flags to er unchanged, so what is drawn depends only on
    ''' er's state.
    ''' </summary>
    Public Sub PaintGrayArea(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintGrayArea
        er.PaintGrayArea(g, x, y, width, height)
    End Sub

    Public Sub PaintSplitBox(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSplitBox
        er.PaintSplitBox(g, x, y, width, height)
    End Sub

    Public Sub PaintSplitBar(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSplitBar
        er.PaintSplitBar(g, x, y, width, height)
    End Sub

    Public Sub PaintSplitBarCrossover(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSplitBarCrossover
        er.PaintSplitBarCrossover(g, x, y, width, height)
    End Sub

    Public Sub PaintScrollBox(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintScrollBox
        er.PaintScrollBox(g, x, y, width, height)
    End Sub

    Public Sub PaintTabStripBackground(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal placement As FarPoint.Win.Spread.TabStripPlacement) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintTabStripBackground
        er.PaintTabStripBackground(g, x, y, width, height, placement)
    End Sub

#Region "range groups"
    ''' <summary>
    ''' The group area, level box, line and point all go straight to er, so the row-group button
    ''' below is the only range-group part that departs from the library drawing.
    ''' </summary>
    Public Sub PaintRangeGroupArea(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintRangeGroupArea
        er.PaintRangeGroupArea(g, x, y, width, height)
    End Sub

    Public Sub PaintRangeGroupLevelBox(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal groupLevel As Integer, ByVal rowGroup As Boolean, ByVal isLeftToRight As Boolean) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintRangeGroupLevelBox
        er.PaintRangeGroupLevelBox(g, x, y, width, height, groupLevel, rowGroup, isLeftToRight)
    End Sub

    Public Sub PaintRangeGroupButton(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal groupState As FarPoint.Win.Spread.GroupState, ByVal rowGroup As Boolean, ByVal isLeftToRight As Boolean) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintRangeGroupButton
        ' Only row-group buttons are drawn from the two image fields. Column-group buttons go to
        ' the library renderer at the bottom of this method.
        If rowGroup Then
            ' rect is the button cell the sheet hands in, and rect2 starts at the origin holding
            ' just the collapsed image's size, ready to be placed inside rect.
            Dim rect As New Rectangle(x, y, width, height)
            Dim rect2 As Rectangle = New Rectangle(New System.Drawing.Point(0, 0), iRangeGroupButtonCollapsed.Size)
            ' The returned point becomes the top-left corner of the drawn image. isLeftToRight
            ' plays no part on this path, so a right-to-left sheet gets the same centred position.
            Dim location As System.Drawing.Point = placeRectInRect(rect2, rect, enumAlignment.middleCenter, True, True)
            ' The expanded image is drawn into a rectangle sized from the collapsed image, so an
            ' expanded image of another size is stretched to match.
            rect2 = New Rectangle(location, iRangeGroupButtonCollapsed.Size)

            ' Only the Collapsed state picks the collapsed image. Every other GroupState value
            ' falls through to the expanded image.
            If groupState = FarPoint.Win.Spread.GroupState.Collapsed Then
                ' DrawImage with a destination rectangle scales the image to fit rect2. Because
                ' rect2 has the collapsed image's own size, the collapsed image appears at its
                ' natural pixel size.
                g.DrawImage(iRangeGroupButtonCollapsed, rect2)
            Else
                g.DrawImage(iRangeGroupButtonExpanded, rect2)
            End If
        Else
            ' Column groups keep the library drawing, so neither image field is read for them and
            ' both may still be Nothing when only column groups are painted.
            er.PaintRangeGroupButton(g, x, y, width, height, groupState, rowGroup, isLeftToRight)
        End If
    End Sub

    Public Sub PaintRangeGroupLine(ByVal g As System.Drawing.Graphics, ByVal startPoint As System.Drawing.Point, ByVal endPoint As System.Drawing.Point) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintRangeGroupLine
        er.PaintRangeGroupLine(g, startPoint, endPoint)
    End Sub

    Public Sub PaintRangeGroupPoint(ByVal g As System.Drawing.Graphics, ByVal point As System.Drawing.Point) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintRangeGroupPoint
        er.PaintRangeGroupPoint(g, point)
    End Sub
#End Region

    ''' <summary>
    ''' Full and partial sheet tabs forward all fourteen arguments unchanged to er, including the
    ''' sheet index, the tab text and both fonts.
    ''' </summary>
    Public Sub PaintSheetTab(ByVal g As System.Drawing.Graphics, ByVal sheet As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal mouseOver As Boolean, ByVal focused As Boolean, ByVal placement As FarPoint.Win.Spread.TabStripPlacement, ByVal isLeftToRight As Boolean, ByVal enabled As Boolean, ByVal font As System.Drawing.Font, ByVal activeFont As System.Drawing.Font) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSheetTab
        er.PaintSheetTab(g, sheet, text, x, y, width, height, mouseOver, focused, placement, isLeftToRight, enabled, font, activeFont)
    End Sub

    Public Sub PaintSheetTabPartial(ByVal g As System.Drawing.Graphics, ByVal sheet As Integer, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal mouseOver As Boolean, ByVal focused As Boolean, ByVal placement As FarPoint.Win.Spread.TabStripPlacement, ByVal isLeftToRight As Boolean, ByVal enabled As Boolean, ByVal font As System.Drawing.Font, ByVal activeFont As System.Drawing.Font) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintSheetTabPartial
        er.PaintSheetTabPartial(g, sheet, text, x, y, width, height, mouseOver, focused, placement, isLeftToRight, enabled, font, activeFont)
    End Sub

    ''' <summary>
    ''' Tab strip buttons are drawn entirely by er, with whatever button style and flat style er
    ''' holds.
    ''' </summary>
    Public Sub PaintButton(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal button As FarPoint.Win.Spread.TabStripButton, ByVal mouseOver As Boolean, ByVal pressed As Boolean, ByVal isLeftToRight As Boolean, ByVal enabled As Boolean) Implements FarPoint.Win.Spread.IEnhancedInterfaceRenderer.PaintButton
        er.PaintButton(g, x, y, width, height, button, mouseOver, pressed, isLeftToRight, enabled)
    End Sub

    ''' <summary>
    ''' The colours are set from the theme on every start, so nothing is written or read.
    ''' </summary>
    Public Function Serialize(w As Xml.XmlTextWriter) As Boolean Implements ISerializeSupport.Serialize
        ' Returning False without touching w writes nothing to the XML stream, so no colour of er
        ' is saved.
        Return False
    End Function

    Public Function Deserialize(r As Xml.XmlNodeReader) As Boolean Implements ISerializeSupport.Deserialize
        ' Returns False without reading from r, so the reader stays where the caller left it and
        ' no property of er changes.
        Return False
    End Function

    ''' <summary>
    ''' Delegated so the text matches the wrapped renderer's.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return er.ToString()
    End Function
#End Region

End Class

''' <summary>
''' Corner header renderer. It paints the theme background, a mode icon at the top left and a corner
''' glyph at the bottom right, and follows theme, zoom and workbook mode changes.
''' </summary>
Public Class classWsCornerRenderer
    Inherits FarPoint.Win.Spread.CellType.FlatCornerHeaderRenderer

    ''' <summary>
    ''' Only the constructor assigns this field. Because it is declared WithEvents, the assignment
    ''' attaches workbook_wsModeChanged, and reassigning it would move that handler to the new
    ''' workbook.
    ''' </summary>
    Private WithEvents workbook As classWorkbook
    ''' <summary>
    ''' iMode shows the workbook mode at the top left and iCorner the glyph at the bottom right.
    ''' refreshImages replaces both and disposes the images they held before.
    ''' </summary>
    Private iMode As Image
    Private iCorner As Image
    ''' <summary>
    ''' The MouseOver pair is drawn in place of iMode and iCorner whenever the cell appearance
    ''' reports mouse-over. refreshImages builds each pair from the same resource in a different
    ''' colour.
    ''' </summary>
    Private iModeMouseOver As Image
    Private iCornerMouseOver As Image

    ''' <summary>
    ''' This is the zoom the icons were last rendered for. Only PaintCell changes it, so icons
    ''' rebuilt by the constructor or by a theme or mode change use the most recent zoom seen while
    ''' painting.
    ''' </summary>
    Private currentZoomFactor As Single = 1.0

    Public Sub New(workbook As classWorkbook)
        ' The workbook has to be assigned before refreshTheme runs, because refreshImages reads
        ' workbook.wsMode. Assigning the WithEvents field also attaches workbook_wsModeChanged.
        Me.workbook = workbook

        refreshTheme()
        ' The theme event is shared, so it holds a reference to this renderer for as long as the
        ' handler stays attached.
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf ApplicationThemeChanged

        refreshImages()
    End Sub

    ''' <summary>
    ''' The event argument is not read. Every theme change rereads all colours and rebuilds the
    ''' icons through refreshTheme.
    ''' </summary>
    Private Sub ApplicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub

    ''' <summary>
    ''' Renders the corner pair on every call and the mode pair for the workbook's current mode. It
    ''' is reached from the constructor, from refreshTheme, from PaintCell on a zoom change and from
    ''' the mode-change handler, and each call uses the theme active at that moment.
    ''' </summary>
    Private Sub refreshImages()
        Dim activeTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()

        ' These keys match the ones refreshTheme uses for the fore, mouse-over and grid line
        ' colours, so the icons tint like the header text and lines.
        Dim forecolor As Color = moduleThemes.getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Color.Empty, activeTheme)
        Dim rowheaderforecolor As Color = moduleThemes.getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", Color.Empty, activeTheme)

        ' Color.Empty is the fallback given to each of these lookups, so what a missing key yields
        ' is decided by getThemeColor.
        Dim bordercolor As Color = moduleThemes.getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", Color.Empty, activeTheme)

        ' Icon sizes are held in twips and scaled by the last zoom factor seen in PaintCell. That
        ' factor stays 1.0 until the first paint at another zoom.
        Dim imageSize As Size = zoomSize(defaultTinyImageSizeInTwips, currentZoomFactor)
        ' The mode icons use the small size and the corner glyphs the tiny size. Both sizes are
        ' computed from the same currentZoomFactor, so all four images are rebuilt together
        ' whenever it changes.
        Dim smallImageSize As Size = zoomSize(defaultSmallImageSizeInTwips, currentZoomFactor)

        ' vg is disposed at End Using, but the images it returned are kept in the fields and drawn
        ' later, after vg is gone.
        Using vg As New classVectorGraphics
            ' The corner glyph takes the header border colour at rest and the selected-row-header
            ' fore colour on hover.
            Dim previousImages() As Image = {iMode, iModeMouseOver, iCorner, iCornerMouseOver}
            ' The four old images were captured in previousImages before these assignments, so the
            ' loop at the end can dispose them once the replacements are in place.
            iCorner = vg.getResourceImage(My.Resources.svgWbCorner, imageSize, bordercolor)
            iCornerMouseOver = vg.getResourceImage(My.Resources.svgWbCorner, imageSize, rowheaderforecolor)

            ' Any mode value not listed here leaves iMode and iModeMouseOver as they were. The
            ' fields start as Nothing and PaintCell reads iMode.Size, so every mode PaintCell can
            ' meet needs a case.
            Select Case workbook.wsMode
                ' The none mode still gets an image, from the svgBlank resource, so iMode has a
                ' size for PaintCell's layout in this mode too.
                Case enumWsMode.none
                    iMode = vg.getResourceImage(My.Resources.svgBlank, smallImageSize, forecolor)
                    iModeMouseOver = vg.getResourceImage(My.Resources.svgBlank, smallImageSize, rowheaderforecolor)
                Case enumWsMode.edit
                    iMode = vg.getResourceImage(My.Resources.svgEdit, smallImageSize, forecolor)
                    iModeMouseOver = vg.getResourceImage(My.Resources.svgEdit, smallImageSize, rowheaderforecolor)
                Case enumWsMode.settings
                    iMode = vg.getResourceImage(My.Resources.svgSettings, smallImageSize, forecolor)
                    iModeMouseOver = vg.getResourceImage(My.Resources.svgSettings, smallImageSize, rowheaderforecolor)
                Case enumWsMode.formula
                    iMode = vg.getResourceImage(My.Resources.svgCalculateEdit, smallImageSize, forecolor)
                    iModeMouseOver = vg.getResourceImage(My.Resources.svgCalculateEdit, smallImageSize, rowheaderforecolor)
                Case enumWsMode.error
                    iMode = vg.getResourceImage(My.Resources.svgWarning, smallImageSize, forecolor)
                    iModeMouseOver = vg.getResourceImage(My.Resources.svgWarning, smallImageSize, rowheaderforecolor)
            End Select

            ' An old image is disposed only when none of the four fields still points to it.
            ' Worked case: if wsMode matches no Case, iMode keeps its object, which then sits both
            ' in previousImages and in iMode, so the identity test skips it. The old corner pair
            ' is always replaced, so it is disposed.
            For Each previous As Image In previousImages
                If previous IsNot Nothing AndAlso previous IsNot iMode AndAlso previous IsNot iModeMouseOver AndAlso previous IsNot iCorner AndAlso previous IsNot iCornerMouseOver Then previous.Dispose()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes theme colours into properties inherited from the base corner renderer, which the base
    ''' class paints with, and ends by rebuilding the icons in the new colours.
    ''' </summary>
    Private Sub refreshTheme()
        Dim activeTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()

        Me.ActiveForeColor = moduleThemes.getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Color.Empty, activeTheme)
        Me.ActiveMouseOverForeColor = moduleThemes.getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", Color.Empty, activeTheme)
        Me.GridLineColor = moduleThemes.getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", Color.Empty, activeTheme)

        ' The triangle takes the active fore colour just read, so it follows the theme on the same
        ' refresh.
        Me.NormalTriangleColor = Me.ActiveForeColor
        ' The triangle size is the small-image width converted from twips with no zoom applied.
        ' The mode and corner icons, by contrast, are scaled by currentZoomFactor.
        Me.TriangleSize = twipsToPixels(moduleSysGeneral.defaultSmallImageSizeInTwips.Width)

        ' The icons are tinted with theme colours, so they are rendered again whenever the theme
        ' colours are reread.
        refreshImages()
    End Sub

    ''' <summary>
    ''' Paints in a fixed order: background fill, grid line, an icon rebuild if the zoom changed,
    ''' padding, then the two icons. The background colour and brush are looked up on every paint
    ''' rather than stored.
    ''' </summary>
    Public Overrides Sub PaintCell(ByVal g As System.Drawing.Graphics, ByVal r As System.Drawing.Rectangle, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single)
        ' The theme is fetched on each paint, so the background follows the theme active at that
        ' moment. The icons change only when refreshImages runs.
        Dim activeTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()

        Dim ForeColor As Color
        ' The selected column header background is passed to each of the three brush lookups
        ' below, whichever state is painted.
        Dim BackgroundColor As Color = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedColumnHeader\Background", Color.Empty, activeTheme)
        Dim backgroundBrush As Brush

        ' The branch order sets precedence: mouse-over first, then a selection inside the
        ' appearance, then the plain fixed header style.
        If appearance.MouseOver Then
            backgroundBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background", BackgroundColor, r, activeTheme)
            ForeColor = moduleThemes.getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", Color.Empty, activeTheme)
        ElseIf appearance.ContainsSelection Then
            backgroundBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\SelectedColumnHeader\Background", BackgroundColor, r, activeTheme)
            ForeColor = moduleThemes.getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", Color.Empty, activeTheme)
        Else
            backgroundBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\Fixed\Background", BackgroundColor, r, activeTheme)
            ForeColor = moduleThemes.getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Color.Empty, activeTheme)
        End If

        ' The full unpadded cell rectangle is filled. Padding applies only to the icon layout
        ' further down.
        g.FillRectangle(backgroundBrush, r)

        ' The grid line is painted over the background fill, so this call must stay after
        ' FillRectangle.
        Me.PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)

        ' The brush is disposed on every paint, after both the fill and the grid line have used
        ' it.
        backgroundBrush.Dispose()

        ' Icons are rebuilt from inside the paint call because the zoom factor only reaches this
        ' renderer as a PaintCell argument. The comparison keeps repeated paints at one zoom from
        ' rendering the icons again.
        If Me.currentZoomFactor <> zoomFactor Then
            Me.currentZoomFactor = zoomFactor
            refreshImages()
        End If

        ' Padding is held in twips and converted to pixels, and it is not scaled by zoomFactor.
        r = padCellRectangle(r, twipsToPixels(New FarPoint.Win.Spread.CellPadding(moduleWbGeneral.defaultHeaderCellPaddingInTwips)))

        ' Both icon rectangles are intersected with the padded cell, and
        ' DrawImageUnscaledAndClipped does not scale. An icon larger than the cell is cropped, not
        ' shrunk.
        Dim r1P As Rectangle = New Rectangle(New Point(0, 0), Me.iMode.Size)
        placeRectInRect(r1P, r, enumAlignment.topLeft, True, True)
        r1P.Intersect(r)

        ' The corner glyph is laid out the same way against the bottom-right of the padded cell,
        ' so in a small cell the two icon rectangles can overlap.
        Dim r2P As Rectangle = New Rectangle(New Point(0, 0), Me.iCorner.Size)
        placeRectInRect(r2P, r, enumAlignment.bottomRight, True, True)
        r2P.Intersect(r)

        ' Mouse-over takes precedence over selection, both for the background chosen above and for
        ' the hover variants of both icons here.
        If appearance.MouseOver Then
            g.DrawImageUnscaledAndClipped(Me.iModeMouseOver, r1P)
            g.DrawImageUnscaledAndClipped(Me.iCornerMouseOver, r2P)
        Else
            g.DrawImageUnscaledAndClipped(Me.iMode, r1P)
            g.DrawImageUnscaledAndClipped(Me.iCorner, r2P)
        End If

    End Sub

    ''' <summary>
    ''' A mode change swaps the mode icon, so the images are rebuilt at the current zoom.
    ''' </summary>
    Private Sub workbook_wsModeChanged(sender As Object, e As classWsModeChangedEventArgs) Handles workbook.wsModeChanged
        Me.refreshImages()
    End Sub

End Class


Partial Public Class classMyScrollbarRendererNew
    Implements IScrollBarRenderer
    Implements ISerializeSupport

    ''' <summary>
    ''' In a Boolean function Return Nothing yields False, so both calls report False, just as in
    ''' the interface renderer above, and neither touches its stream.
    ''' </summary>
    Public Function Serialize(w As Xml.XmlTextWriter) As Boolean Implements ISerializeSupport.Serialize
        Return Nothing
    End Function

    Public Function Deserialize(r As Xml.XmlNodeReader) As Boolean Implements ISerializeSupport.Deserialize
        Return Nothing
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Nothing
    End Function

    ''' <summary>
    ''' Every part is drawn by this flat renderer.
    ''' </summary>
    Private renderer As New FlatScrollBarRenderer

    ''' <summary>
    ''' Each Draw method hands its graphics, bounds and element straight to renderer, which is
    ''' created with the field and so exists before the first call. No colour or bounds is changed
    ''' here.
    ''' </summary>
    Public Sub DrawArrowButton(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawArrowButton
        renderer.DrawArrowButton(g, bounds, element)
    End Sub
    Public Sub DrawHorizontalThumb(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawHorizontalThumb
        renderer.DrawHorizontalThumb(g, bounds, element)
    End Sub
    Public Sub DrawHorizontalThumbGrip(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawHorizontalThumbGrip
        renderer.DrawHorizontalThumbGrip(g, bounds, element)
    End Sub
    Public Sub DrawLeftHorizontalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawLeftHorizontalTrack
        renderer.DrawLeftHorizontalTrack(g, bounds, element)
    End Sub
    Public Sub DrawLowerVerticalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawLowerVerticalTrack
        renderer.DrawLowerVerticalTrack(g, bounds, element)
    End Sub
    Public Sub DrawRightHorizontalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawRightHorizontalTrack
        renderer.DrawRightHorizontalTrack(g, bounds, element)
    End Sub
    Public Sub DrawUpperVerticalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawUpperVerticalTrack
        renderer.DrawUpperVerticalTrack(g, bounds, element)
    End Sub
    Public Sub DrawVerticalThumb(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawVerticalThumb
        renderer.DrawVerticalThumb(g, bounds, element)
    End Sub
    Public Sub DrawVerticalThumbGrip(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawVerticalThumbGrip
        renderer.DrawVerticalThumbGrip(g, bounds, element)
    End Sub
    Public Sub DrawCustomButton(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawCustomButton
        renderer.DrawCustomButton(g, bounds, element)
    End Sub
End Class

''' <summary>
''' Scroll bar renderer whose arrow, button and track colours are reread from the application theme
''' on construction and on every theme change.
''' </summary>
Public Class classEnhancedScrollBarRenderer
    Inherits EnhancedScrollBarRenderer

    ''' <summary>
    ''' The handler is attached before the first refresh. Because the theme event is shared, it
    ''' keeps this renderer reachable for as long as the handler stays attached.
    ''' </summary>
    Public Sub New()
        ' The first refreshTheme call here gives the scroll bar theme colours before any theme
        ' change is raised.
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf ApplicationThemeChanged
        refreshTheme()
    End Sub

    ''' <summary>
    ''' The event argument is ignored, and every theme change rereads all eleven colours.
    ''' </summary>
    Private Sub ApplicationThemeChanged(e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub

    ''' <summary>
    ''' Each colour is written to the inherited property through MyBase, with Color.Empty as the
    ''' fallback passed to every theme lookup.
    ''' </summary>
    Private Sub refreshTheme()
        Dim activeTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()

        ' Arrow colours come from the C1ScrollBar keys, while button and track colours come from
        ' the BaseThemeProperties keys.
        MyBase.ArrowColor = moduleThemes.getThemeColor("C1ScrollBar\Buttons\Default\ArrowColor", Color.Empty, activeTheme)
        MyBase.ArrowHoveredColor = moduleThemes.getThemeColor("C1ScrollBar\Buttons\Hover\ArrowColor", Color.Empty, activeTheme)
        MyBase.ArrowSelectedColor = moduleThemes.getThemeColor("C1ScrollBar\Buttons\Hot\ArrowColor", Color.Empty, activeTheme)

        ' Background keys go through getThemeBackgroundColor and border keys through
        ' getThemeColor. The base class's Hovered properties take the Hot keys, and its Selected
        ' properties take the HotPressed keys.
        MyBase.ButtonBackgroundColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\Buttons\Default\Background", Color.Empty, activeTheme)
        MyBase.ButtonBorderColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\Default\BorderColor", Color.Empty, activeTheme)
        MyBase.ButtonHoveredBackgroundColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\Buttons\Hot\Background", Color.Empty, activeTheme)
        MyBase.ButtonHoveredBorderColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\Hot\BorderColor", Color.Empty, activeTheme)
        MyBase.ButtonSelectedBackgroundColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\Buttons\HotPressed\Background", Color.Empty, activeTheme)
        MyBase.ButtonSelectedBorderColor = moduleThemes.getThemeColor("BaseThemeProperties\ScrollBars\Buttons\HotPressed\BorderColor", Color.Empty, activeTheme)

        ' Both track properties read the same TrackBackground key, so a selected track gets the
        ' same colour as an unselected one.
        MyBase.TrackBarBackgroundColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\TrackBackground", Color.Empty, activeTheme)
        MyBase.TrackBarSelectedBackgroundColor = moduleThemes.getThemeBackgroundColor("BaseThemeProperties\ScrollBars\TrackBackground", Color.Empty, activeTheme)
    End Sub

End Class
