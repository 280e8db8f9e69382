' Paints the row headers of a contract-editing sheet with one state icon per row, and hands grid
' lines, PDF painting, serialization, word wrap, shrink-to-fit and overflow queries to a wrapped
' FlatRowHeaderRenderer. The constructor subscribes to the application theme-change event and to
' the spread's zoom event. A theme change rebuilds the wrapped renderer's colors. A zoom change,
' or setting imageSizeInTwips, re-renders the SVG icons at the zoomed size. Dispose removes both
' handlers; because the theme event is shared, the theme controller keeps a reference to an
' instance until its handler is removed.
Imports C1.Win.C1Themes
Imports FarPoint.PDF
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports libCommon
Imports libInstance.classContracts

Public Class classWsEditContractRowHeaderRenderer
    Implements ISerializeSupport, IHeaderImages, IPdfSupport, IRenderCellGridLine, IRenderer, IShrinkToFitSupport, IWordWrapSupport, IDisposable
    Private _imageSizeInTwips As Size = defaultSmallImageSizeInTwips
    Public Property imageSizeInTwips As Size
        Get
            Return _imageSizeInTwips
        End Get
        Set(value As Size)
            ' Any size change re-renders every icon at once, so painting never mixes icon sizes.
            _imageSizeInTwips = value
            refreshImages()
        End Set
    End Property
    ''' <summary>
    ''' refreshTheme swaps in a new instance on each theme change and sets only the listed
    ''' properties with WordWrap off. So Images, WordWrap or ShrinkToFit set earlier through the
    ''' interface properties are not carried over.
    ''' </summary>
    Public rndr As FlatRowHeaderRenderer = New FlatRowHeaderRenderer
    Private mouseOverForecolor As Color
    Private containsSelectionForecolor As Color
    Private lockedForecolor As Color
    Private forecolor As Color
    ''' <summary>
    ''' Icons are stored already rendered at the zoomed size. refreshImages replaces them and
    ''' disposes the previous set.
    ''' </summary>
    Private iNoChange As Image
    Private iNew As Image
    Private iChanged As Image
    Private iRemoved As Image
    Private iEmpty As Image
    Private iError As Image
    Private iUnknown As Image
    Private ws As SheetView
    Private spread As FpSpread

    Public Sub New(ws As SheetView)
        ' Handlers are attached before ws and spread are assigned, but ws must be set before
        ' refreshImages runs, because the zoom factor is read from it.
        AddHandler C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        Me.ws = ws
        spread = ws.FpSpread
        AddHandler spread.UserZooming, AddressOf userZooming
        refreshTheme()
        refreshImages()
    End Sub

    Private Sub refreshImages()
        ' The old icons are captured first and disposed only after all replacements exist. On the
        ' first call every entry is Nothing and is skipped.
        Dim oldImages As Image() = {iNoChange, iNew, iChanged, iRemoved, iEmpty, iError, iUnknown}
        Using vg As New classVectorGraphics
            Dim zoomSize As Size = moduleWbGeneral.zoomSize(imageSizeInTwips, ws.ZoomFactor)
            iNoChange = vg.getResourceImage(My.Resources.Resources.svgBlank, zoomSize)
            iNew = vg.getResourceImage(My.Resources.Resources.svgNew, zoomSize)
            iChanged = vg.getResourceImage(My.Resources.Resources.svgEdit, zoomSize)
            iRemoved = vg.getResourceImage(My.Resources.Resources.svgRemove, zoomSize)
            iEmpty = vg.getResourceImage(My.Resources.Resources.svgBlank, zoomSize)
            iError = vg.getResourceImage(My.Resources.Resources.svgWarning, zoomSize)
            iUnknown = vg.getResourceImage(My.Resources.Resources.svgUnknown, zoomSize)
        End Using
        For Each oldImage As Image In oldImages
            If oldImage IsNot Nothing Then oldImage.Dispose()
        Next
    End Sub

    Private Sub removeHandlers()
        RemoveHandler C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        ' The spread guard allows cleanup even when construction stopped before spread was
        ' assigned.
        If spread IsNot Nothing Then RemoveHandler spread.UserZooming, AddressOf userZooming
    End Sub

    Private Sub applicationThemeChanged(e As ThemeEventArgs)
        refreshTheme()
    End Sub

    Private Sub userZooming(sender As Object, e As ZoomEventArgs)
        refreshImages()
    End Sub

    ''' <summary>
    ''' Each theme lookup passes Nothing as its fallback, so a missing theme entry leaves the
    ''' renderer with whatever getThemeColor returns for that case.
    ''' </summary>
    Public Sub refreshTheme()
        rndr = New FlatRowHeaderRenderer()
        Dim theme As C1Theme = getApplicationTheme()
        With rndr
            CType(rndr, BaseHeaderFlatStyleRenderer).NormalBackgroundColor = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", Nothing, theme)
            CType(rndr, BaseHeaderFlatStyleRenderer).GridLineNormalColor = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", Nothing, theme)

            CType(rndr, BaseHeaderFlatStyleRenderer).ContainSelectBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", Nothing, theme)
            CType(rndr, BaseHeaderFlatStyleRenderer).ActiveForeColor = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", Nothing, theme)
            CType(rndr, BaseHeaderFlatStyleRenderer).ActiveMouseOverBackColor = getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", Nothing, theme)
            CType(rndr, BaseHeaderFlatStyleRenderer).GridLineActiveColor = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\Border\Color", Nothing, theme)

            CType(rndr, BaseHeaderFlatStyleRenderer).ActiveFontStyle = FontStyle.Regular
            CType(rndr, ColumnHeaderRenderer).WordWrap = False
        End With

        mouseOverForecolor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", Nothing, theme)
        containsSelectionForecolor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", Nothing, theme)
        lockedForecolor = getThemeColor("BaseThemeProperties\Styles\Disabled\ForeColor", Nothing, theme)
        forecolor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing, theme)
    End Sub

    ''' <summary>
    ''' Screen painting in PaintCell draws its own state icons and ignores these images. They only
    ''' affect output drawn by the wrapped renderer, such as PDF.
    ''' </summary>
    Private Property HeaderImages() As Image() Implements IHeaderImages.Images
        Get
            Return CType(rndr, ColumnHeaderRenderer).Images
        End Get
        Set(ByVal value As Image())
            CType(rndr, ColumnHeaderRenderer).Images = value
        End Set
    End Property
    Private Property IWordWrapSupport_WordWrap() As Boolean Implements IWordWrapSupport.WordWrap
        Get
            Return CType(rndr, ColumnHeaderRenderer).WordWrap
        End Get
        Set(ByVal value As Boolean)
            CType(rndr, ColumnHeaderRenderer).WordWrap = value
        End Set
    End Property
    Private Property IShrinkToFitSupport_ShrinkToFit() As Boolean Implements IShrinkToFitSupport.ShrinkToFit
        Get
            Return CType(rndr, ColumnHeaderRenderer).ShrinkToFit
        End Get
        Set(ByVal value As Boolean)
            CType(rndr, ColumnHeaderRenderer).ShrinkToFit = value
        End Set
    End Property
    ''' <summary>
    ''' PDF output is delegated entirely to the wrapped renderer, so exported headers carry neither
    ''' the state icons nor the themed backgrounds of on-screen painting.
    ''' </summary>
    Public Sub PaintCell(ByVal g As PdfGraphics, ByVal r As RectangleF, ByVal appearance As Appearance, ByVal value As Object, _
                         ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single)
        CType(rndr, ColumnHeaderRenderer).PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub
    ''' <summary>
    ''' Public Dispose and the IDisposable implementation do the same work.
    ''' </summary>
    Public Sub Dispose()
        removeHandlers()
        CType(rndr, ColumnHeaderRenderer).Dispose()
    End Sub
    ''' <summary>
    ''' The preferred size is the unzoomed icon size in pixels plus cell padding. The offered size,
    ''' the value and zoomFactor play no part, so autofit sizes headers to the icon alone.
    ''' </summary>
    Public Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size Implements IRenderer.GetPreferredSize

        Dim px As Size = twipsToPixels(imageSizeInTwips)
        padCellSize(px, appearance.CellPadding)
        Return px
    End Function

    ''' <summary>
    ''' The theme is read on every paint instead of from the cached fields, so colors follow the
    ''' current theme even between theme-change events.
    ''' </summary>
    Private Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements IRenderer.PaintCell

        Dim img As Image = iUnknown
        Dim theme As C1Theme = getApplicationTheme()
        Dim brushBack As Brush
        Dim c As Color
        ' Mouse-over takes precedence over containing the selection, which takes precedence over
        ' the normal fixed-cell background. Red is the fallback color when a theme brush is
        ' missing.
        If appearance.MouseOver Then
            brushBack = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background", Color.Red, r, theme)
            c = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", Nothing, theme)
        ElseIf appearance.ContainsSelection Then
            brushBack = getThemeBackgroundBrush("C1FlexGrid\Styles\SelectedColumnHeader\Background", Color.Red, r, theme)
            c = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", Nothing, theme)
        Else
            brushBack = getThemeBackgroundBrush("C1FlexGrid\Styles\Fixed\Background", Color.Red, r, theme)
            c = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", Nothing, theme)
        End If

        g.FillRectangle(brushBack, r)
        ' A new brush is made per paint, so it is disposed right after filling.
        brushBack.Dispose()

        ' Any value that is not a classEditContract, including Nothing, gets the unknown icon.
        Dim ItemValue As classEditContract = TryCast(value, classEditContract)
        If Not IsNothing(ItemValue) Then
            ' State is a flag set, and the first matching flag decides the icon: removed, then
            ' error, then added, then changed. For example, state added Or changed shows the new
            ' icon, and removed Or error shows the removed icon.
            If (ItemValue.state And enumWbItemState.removed) <> 0 Then
                img = iRemoved
            ElseIf (ItemValue.state And enumWbItemState.error) <> 0 Then
                img = iError
            ElseIf (ItemValue.state And enumWbItemState.added) <> 0 Then
                img = iNew
            ElseIf (ItemValue.state And enumWbItemState.changed) <> 0 Then
                img = iChanged
            Else
                img = iNoChange
            End If
        Else
            img = iUnknown
        End If

        If Not img Is Nothing Then
            Dim rectSource As New Rectangle(New Point(0, 0), img.Size)
            placeRectInRect(rectSource, r, enumAlignment.bottomCenter, True, True)
            ' The icon is already at the zoomed size, so it is drawn unscaled and clipped to the
            ' placed rectangle instead of stretched to the cell.
            g.DrawImageUnscaledAndClipped(img, rectSource)
        End If
        ' Grid lines are drawn last so the background fill and the icon do not cover them.
        rndr.PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
    End Sub

    Private Function CanOverflow() As Boolean Implements IRenderer.CanOverflow
        Return CType(rndr, ColumnHeaderRenderer).CanOverflow()
    End Function

    Private Function CanBeOverflown() As Boolean Implements IRenderer.CanBeOverflown
        Return CType(rndr, ColumnHeaderRenderer).CanBeOverflown()
    End Function

    ''' <summary>
    ''' Only the wrapped renderer's settings are serialized. Theme colors are re-applied by
    ''' refreshTheme regardless.
    ''' </summary>
    Private Function Serialize(ByVal w As System.Xml.XmlTextWriter) As Boolean Implements ISerializeSupport.Serialize
        Return CType(rndr, BaseHeaderFlatStyleRenderer).Serialize(w)
    End Function
    Private Function Deserialize(ByVal r As System.Xml.XmlNodeReader) As Boolean Implements ISerializeSupport.Deserialize
        Return CType(rndr, BaseHeaderFlatStyleRenderer).Deserialize(r)
    End Function
    Private Sub PaintCell2(ByVal g As FarPoint.PDF.PdfGraphics, ByVal r As System.Drawing.RectangleF, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single) Implements FarPoint.Win.Spread.CellType.IPdfSupport.PaintCell
        CType(rndr, ColumnHeaderRenderer).PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub
    Private Sub Dispose2() Implements System.IDisposable.Dispose
        removeHandlers()
        CType(rndr, ColumnHeaderRenderer).Dispose()
    End Sub

    Public Sub PaintCellGridLine(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal appearance As FarPoint.Win.Spread.Appearance) Implements FarPoint.Win.Spread.CellType.IRenderCellGridLine.PaintCellGridLine
        rndr.PaintCellGridLine(g, x, y, width, height, appearance)
    End Sub
End Class
