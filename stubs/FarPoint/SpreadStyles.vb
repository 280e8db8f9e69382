' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: appearance and style value objects, grid lines, alternating rows, tab strip, title, skins.
Imports FarPoint.Win.Spread.CellType

Namespace FarPoint.Win.Spread
    Public Class CellPadding
        Public Sub New()
        End Sub
        Public Sub New(all As Integer)
            Me.New(all, all, all, all)
        End Sub
        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
        Public Sub New(source As CellPadding)
            If source IsNot Nothing Then Me.Left = source.Left : Me.Top = source.Top : Me.Right = source.Right : Me.Bottom = source.Bottom
        End Sub
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer
        Public ReadOnly Property Horizontal As Integer
            Get
                Return Left + Right
            End Get
        End Property
        Public ReadOnly Property Vertical As Integer
            Get
                Return Top + Bottom
            End Get
        End Property
    End Class

    ''' <summary>The look of one cell as handed to a renderer.</summary>
    Public Class Appearance
        Public Property BackColor As Color = SystemColors.Window
        Public Property ForeColor As Color = SystemColors.WindowText
        Public Property Font As Font = Control.DefaultFont
        Public Property CellPadding As CellPadding = New CellPadding()
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment
        Public Property MouseOver As Boolean
        Public Property ContainsSelection As Boolean
        Public Property SelectionBackColor As Color = SystemColors.Highlight
        Public Property SelectionForeColor As Color = SystemColors.HighlightText
        Public Property SelectionFont As Font
        Public Property LockBackColor As Color
        Public Property LockForeColor As Color
        Public Property LockFont As Font
        Public Property NullBackColor As Color
        Public Property NullForeColor As Color
        Public Property NullFont As Font
        Public Property DisplayZero As Boolean = True
        Public Property DrawEditButton As Boolean
        Public Property DrawPrimaryButton As Boolean
        Public Property DrawSecondaryButton As Boolean
        Public Property FilterState As Integer
        Public Property SortState As Integer
        Public Property IsGrayscale As Boolean
        Public Property RightToLeft As Boolean
        Public Property ScaleDimensionX As Single = 1
        Public Property ShowActive As Boolean
        Public Property TextIndent As Integer
        Public Property TouchDropDownScale As Single = 1
    End Class

    Public Class StyleInfo
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment
        Public Property Locked As Boolean
        Public Property CanFocus As Boolean = True
        Public Property TabStop As Boolean = True
        Public Property NoteStyle As NoteStyle = NoteStyle.PopupNote
        Public Property NoteIndicatorPosition As NoteIndicatorPosition = NoteIndicatorPosition.TopRight
        Public Property NoteIndicatorSize As Size = New Size(5, 5)
        Public Property NoteIndicatorColor As Color = Color.Red
        Public Property VisualStyles As FarPoint.Win.VisualStyles
        Public Property Border As Object
        Public Property Renderer As IRenderer
        Public Sub ResetForeColor()
            ForeColor = Color.Empty
        End Sub
        Public Sub ResetBackColor()
            BackColor = Color.Empty
        End Sub
    End Class

    Public Class NamedStyle
        Inherits StyleInfo
        Public Sub New(name As String, parent As String, style As StyleInfo)
            Me.Name = name : Me.Parent = parent
            If style IsNot Nothing Then
                BackColor = style.BackColor : ForeColor = style.ForeColor : Font = style.Font
                HorizontalAlignment = style.HorizontalAlignment : VerticalAlignment = style.VerticalAlignment
                Locked = style.Locked : Renderer = style.Renderer : Border = style.Border
                NoteStyle = style.NoteStyle : NoteIndicatorPosition = style.NoteIndicatorPosition
                NoteIndicatorSize = style.NoteIndicatorSize : NoteIndicatorColor = style.NoteIndicatorColor
            End If
        End Sub
        Public Property Name As String
        Public Property Parent As String
    End Class

    Public Class GridLine
        Public Sub New(type As GridLineType, color As Color, highlightColor As Color, shadowColor As Color, width As Integer)
            Me.Type = type : Me.Color = color : Me.HighlightColor = highlightColor : Me.ShadowColor = shadowColor : Me.Width = width
        End Sub
        Public ReadOnly Property Type As GridLineType
        Public ReadOnly Property Color As Color
        Public ReadOnly Property HighlightColor As Color
        Public ReadOnly Property ShadowColor As Color
        Public ReadOnly Property Width As Integer
    End Class

    Public Class AlternatingRow
        Public Property ForeColor As Color
        Public Property BackColor As Color
        Public Property LockForeColor As Color
        Public Property LockBackColor As Color
        Public Sub ResetForeColor()
            ForeColor = Color.Empty
        End Sub
        Public Sub ResetBackColor()
            BackColor = Color.Empty
        End Sub
        Public Sub ResetLockForeColor()
            LockForeColor = Color.Empty
        End Sub
        Public Sub ResetLockBackColor()
            LockBackColor = Color.Empty
        End Sub
    End Class

    Public Class AlternatingRows
        Private ReadOnly items As New List(Of AlternatingRow) From {New AlternatingRow()}
        Public Property Count As Integer
            Get
                Return items.Count
            End Get
            Set(value As Integer)
                While items.Count < value
                    items.Add(New AlternatingRow())
                End While
                While items.Count > value AndAlso items.Count > 0
                    items.RemoveAt(items.Count - 1)
                End While
            End Set
        End Property
        Default Public ReadOnly Property Item(index As Integer) As AlternatingRow
            Get
                Return items(index)
            End Get
        End Property
    End Class

    Public Class TitleInfo
        Public Property Text As String = ""
    End Class

    Public Class SheetTab
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
    End Class

    Public Class TabStrip
        Public ReadOnly Property DefaultSheetTab As New SheetTab()
        Public ReadOnly Property ActiveSheetTab As New SheetTab()
        Public Property ButtonPolicy As TabStripButtonPolicy
        Public Property BackColor As Color
        Public Property Editable As Boolean
    End Class

    Public Class ExtraRendererSettings
    End Class

    Public Class FpScrollBarButton
    End Class

    Public Interface ICustomizeColor
    End Interface

    Public Interface IFocusIndicatorRenderer
        Sub Paint(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, left As Boolean, top As Boolean, right As Boolean, bottom As Boolean)
    End Interface

    Public Interface ISelectionRenderer
    End Interface

    Public Interface INoteIndicatorRenderer
    End Interface

    Public Interface IScrollBarRenderer
        Inherits ICloneable
        Sub DrawArrowButton(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawHorizontalThumb(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawHorizontalThumbGrip(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawLeftHorizontalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawLowerVerticalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawRightHorizontalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawUpperVerticalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawVerticalThumb(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawVerticalThumbGrip(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
        Sub DrawCustomButton(g As Graphics, bounds As Rectangle, element As FpScrollBarButton)
    End Interface

    Public Interface IEnhancedRenderer
        Inherits IRenderer
        Overloads Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single, extraRendererSettings As ExtraRendererSettings)
        Overloads Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single, extraRendererSettings As ExtraRendererSettings) As Size
    End Interface

    Public Interface IEnhancedInterfaceRenderer
        Property ScrollBoxBackgroundColor As Color
        Property TabStripBackgroundColor As Color
        Property SheetTabUpperNormalColor As Color
        Property SheetTabLowerNormalColor As Color
        Property SheetTabUpperActiveColor As Color
        Property SheetTabLowerActiveColor As Color
        Property SheetTabBorderColor As Color
        Property TabStripButtonUpperNormalColor As Color
        Property TabStripButtonLowerNormalColor As Color
        Property TabStripButtonUpperActiveColor As Color
        Property TabStripButtonLowerActiveColor As Color
        Property TabStripButtonUpperPressedColor As Color
        Property TabStripButtonLowerPressedColor As Color
        Property SplitBoxBackgroundColor As Color
        Property SplitBoxBorderColor As Color
        Property SplitBarBackgroundColor As Color
        Property SplitBarDarkColor As Color
        Property SplitBarLightColor As Color
        Property ForeColor As Color
        Property GrayAreaColor As Color
        Property RangeGroupBackgroundColor As Color
        Property RangeGroupLineColor As Color
        Property RangeGroupButtonBorderColor As Color
        Property ArrowColorEnabled As Color
        Property ArrowColorDisabled As Color
        Property TabStripButtonBorderColor As Color
        Sub PaintSpecialSheetTab(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font, newSheetImage As Image)
        Sub PaintSpecialSheetTab(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font)
        Sub PaintGrayArea(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
        Sub PaintSplitBox(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
        Sub PaintSplitBar(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
        Sub PaintSplitBarCrossover(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
        Sub PaintScrollBox(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
        Sub PaintTabStripBackground(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, placement As TabStripPlacement)
        Sub PaintRangeGroupArea(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
        Sub PaintRangeGroupLevelBox(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, groupLevel As Integer, rowGroup As Boolean, isLeftToRight As Boolean)
        Sub PaintRangeGroupButton(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, groupState As GroupState, rowGroup As Boolean, isLeftToRight As Boolean)
        Sub PaintRangeGroupLine(g As Graphics, startPoint As Point, endPoint As Point)
        Sub PaintRangeGroupPoint(g As Graphics, point As Point)
        Sub PaintSheetTab(g As Graphics, sheet As Integer, text As String, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, focused As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font)
        Sub PaintSheetTabPartial(g As Graphics, sheet As Integer, text As String, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, focused As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font)
        Sub PaintButton(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, button As TabStripButton, mouseOver As Boolean, pressed As Boolean, isLeftToRight As Boolean, enabled As Boolean)
    End Interface

    ''' <summary>Tab strip, split box and range-group painter; keeps its colours and paints plain shapes.</summary>
    Public Class EnhancedInterfaceRenderer
        Implements IEnhancedInterfaceRenderer

        Public Enum SheetTabShape
            [Default]
            Rectangle
            Trapezoid
        End Enum

        Public Enum ButtonStyles
            [Default]
            [Single]
        End Enum

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The tabShape, tabStripButtonFlatStyle and tabStripButtonStyle arguments are dropped,
        ''' because this stub has no properties to hold them. The vendor renderer keeps them and
        ''' shapes its sheet tabs and tab strip buttons by them.
        ''' </summary>
        Public Sub New(arrowColorEnabled As Color, arrowColorDisabled As Color, foreColor As Color, grayAreaColor As Color, rangeGroupBackgroundColor As Color, rangeGroupButtonBorderColor As Color, rangeGroupLineColor As Color, scrollBoxBackgroundColor As Color, sheetTabBorderColor As Color, sheetTabLowerActiveColor As Color, sheetTabLowerNormalColor As Color, sheetTabUpperActiveColor As Color, sheetTabUpperNormalColor As Color, splitBarBackgroundColor As Color, splitBarDarkColor As Color, splitBarLightColor As Color, splitBoxBackgroundColor As Color, splitBoxBorderColor As Color, tabShape As SheetTabShape, tabStripBackgroundColor As Color, tabStripButtonFlatStyle As FlatStyle, tabStripButtonLowerActiveColor As Color, tabStripButtonLowerNormalColor As Color, tabStripButtonLowerPressedColor As Color, tabStripButtonStyle As ButtonStyles, tabStripButtonUpperActiveColor As Color, tabStripButtonUpperNormalColor As Color, tabStripButtonUpperPressedColor As Color, tabStripButtonBorderColor As Color)
            Me.ArrowColorEnabled = arrowColorEnabled : Me.ArrowColorDisabled = arrowColorDisabled : Me.ForeColor = foreColor
            Me.GrayAreaColor = grayAreaColor : Me.RangeGroupBackgroundColor = rangeGroupBackgroundColor
            Me.RangeGroupButtonBorderColor = rangeGroupButtonBorderColor : Me.RangeGroupLineColor = rangeGroupLineColor
            Me.ScrollBoxBackgroundColor = scrollBoxBackgroundColor : Me.SheetTabBorderColor = sheetTabBorderColor
            Me.SheetTabLowerActiveColor = sheetTabLowerActiveColor : Me.SheetTabLowerNormalColor = sheetTabLowerNormalColor
            Me.SheetTabUpperActiveColor = sheetTabUpperActiveColor : Me.SheetTabUpperNormalColor = sheetTabUpperNormalColor
            Me.SplitBarBackgroundColor = splitBarBackgroundColor : Me.SplitBarDarkColor = splitBarDarkColor
            Me.SplitBarLightColor = splitBarLightColor : Me.SplitBoxBackgroundColor = splitBoxBackgroundColor
            Me.SplitBoxBorderColor = splitBoxBorderColor : Me.TabStripBackgroundColor = tabStripBackgroundColor
            Me.TabStripButtonLowerActiveColor = tabStripButtonLowerActiveColor : Me.TabStripButtonLowerNormalColor = tabStripButtonLowerNormalColor
            Me.TabStripButtonLowerPressedColor = tabStripButtonLowerPressedColor : Me.TabStripButtonUpperActiveColor = tabStripButtonUpperActiveColor
            Me.TabStripButtonUpperNormalColor = tabStripButtonUpperNormalColor : Me.TabStripButtonUpperPressedColor = tabStripButtonUpperPressedColor
            Me.TabStripButtonBorderColor = tabStripButtonBorderColor
        End Sub

        Public Property ScrollBoxBackgroundColor As Color Implements IEnhancedInterfaceRenderer.ScrollBoxBackgroundColor
        Public Property TabStripBackgroundColor As Color Implements IEnhancedInterfaceRenderer.TabStripBackgroundColor
        Public Property SheetTabUpperNormalColor As Color Implements IEnhancedInterfaceRenderer.SheetTabUpperNormalColor
        Public Property SheetTabLowerNormalColor As Color Implements IEnhancedInterfaceRenderer.SheetTabLowerNormalColor
        Public Property SheetTabUpperActiveColor As Color Implements IEnhancedInterfaceRenderer.SheetTabUpperActiveColor
        Public Property SheetTabLowerActiveColor As Color Implements IEnhancedInterfaceRenderer.SheetTabLowerActiveColor
        Public Property SheetTabBorderColor As Color Implements IEnhancedInterfaceRenderer.SheetTabBorderColor
        Public Property TabStripButtonUpperNormalColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonUpperNormalColor
        Public Property TabStripButtonLowerNormalColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonLowerNormalColor
        Public Property TabStripButtonUpperActiveColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonUpperActiveColor
        Public Property TabStripButtonLowerActiveColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonLowerActiveColor
        Public Property TabStripButtonUpperPressedColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonUpperPressedColor
        Public Property TabStripButtonLowerPressedColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonLowerPressedColor
        Public Property SplitBoxBackgroundColor As Color Implements IEnhancedInterfaceRenderer.SplitBoxBackgroundColor
        Public Property SplitBoxBorderColor As Color Implements IEnhancedInterfaceRenderer.SplitBoxBorderColor
        Public Property SplitBarBackgroundColor As Color Implements IEnhancedInterfaceRenderer.SplitBarBackgroundColor
        Public Property SplitBarDarkColor As Color Implements IEnhancedInterfaceRenderer.SplitBarDarkColor
        Public Property SplitBarLightColor As Color Implements IEnhancedInterfaceRenderer.SplitBarLightColor
        Public Property ForeColor As Color = SystemColors.ControlText Implements IEnhancedInterfaceRenderer.ForeColor
        Public Property GrayAreaColor As Color = SystemColors.AppWorkspace Implements IEnhancedInterfaceRenderer.GrayAreaColor
        Public Property RangeGroupBackgroundColor As Color = SystemColors.Control Implements IEnhancedInterfaceRenderer.RangeGroupBackgroundColor
        Public Property RangeGroupLineColor As Color = SystemColors.ControlDark Implements IEnhancedInterfaceRenderer.RangeGroupLineColor
        Public Property RangeGroupButtonBorderColor As Color = SystemColors.ControlDark Implements IEnhancedInterfaceRenderer.RangeGroupButtonBorderColor
        Public Property ArrowColorEnabled As Color = SystemColors.ControlText Implements IEnhancedInterfaceRenderer.ArrowColorEnabled
        Public Property ArrowColorDisabled As Color = SystemColors.GrayText Implements IEnhancedInterfaceRenderer.ArrowColorDisabled
        Public Property TabStripButtonBorderColor As Color Implements IEnhancedInterfaceRenderer.TabStripButtonBorderColor

        Private Shared Sub fill(g As Graphics, c As Color, x As Integer, y As Integer, width As Integer, height As Integer)
            If width <= 0 OrElse height <= 0 OrElse c.IsEmpty Then Return
            Using b As New SolidBrush(c)
                g.FillRectangle(b, x, y, width, height)
            End Using
        End Sub

        ''' <summary>
        ''' Tabs are painted as a flat rectangle in the upper colour only, with centred text. Every
        ''' lower colour, and the mouseOver, placement, isLeftToRight and enabled arguments of the
        ''' callers, are ignored here. The vendor renderer uses these to shade and place its tabs.
        ''' </summary>
        Private Sub paintTab(g As Graphics, text As String, x As Integer, y As Integer, width As Integer, height As Integer, focused As Boolean, font As Font, activeFont As Font)
            fill(g, If(focused, SheetTabUpperActiveColor, SheetTabUpperNormalColor), x, y, width, height)
            Using p As New Pen(If(SheetTabBorderColor.IsEmpty, SystemColors.ControlDark, SheetTabBorderColor))
                g.DrawRectangle(p, x, y, Math.Max(0, width - 1), Math.Max(0, height - 1))
            End Using
            Dim f = If(focused AndAlso activeFont IsNot Nothing, activeFont, If(font, Control.DefaultFont))
            TextRenderer.DrawText(g, text, f, New Rectangle(x, y, width, height), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub

        Public Sub PaintSpecialSheetTab(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font, newSheetImage As Image) Implements IEnhancedInterfaceRenderer.PaintSpecialSheetTab
            paintTab(g, "", x, y, width, height, False, font, activeFont)
            If newSheetImage IsNot Nothing Then g.DrawImage(newSheetImage, x + (width - newSheetImage.Width) \ 2, y + (height - newSheetImage.Height) \ 2)
        End Sub
        Public Sub PaintSpecialSheetTab(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font) Implements IEnhancedInterfaceRenderer.PaintSpecialSheetTab
            paintTab(g, "+", x, y, width, height, False, font, activeFont)
        End Sub
        Public Sub PaintGrayArea(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer) Implements IEnhancedInterfaceRenderer.PaintGrayArea
            fill(g, GrayAreaColor, x, y, width, height)
        End Sub
        Public Sub PaintSplitBox(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer) Implements IEnhancedInterfaceRenderer.PaintSplitBox
            fill(g, SplitBoxBackgroundColor, x, y, width, height)
        End Sub
        Public Sub PaintSplitBar(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer) Implements IEnhancedInterfaceRenderer.PaintSplitBar
            fill(g, SplitBarBackgroundColor, x, y, width, height)
        End Sub
        Public Sub PaintSplitBarCrossover(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer) Implements IEnhancedInterfaceRenderer.PaintSplitBarCrossover
            fill(g, SplitBarDarkColor, x, y, width, height)
        End Sub
        Public Sub PaintScrollBox(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer) Implements IEnhancedInterfaceRenderer.PaintScrollBox
            fill(g, ScrollBoxBackgroundColor, x, y, width, height)
        End Sub
        Public Sub PaintTabStripBackground(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, placement As TabStripPlacement) Implements IEnhancedInterfaceRenderer.PaintTabStripBackground
            fill(g, TabStripBackgroundColor, x, y, width, height)
        End Sub
        Public Sub PaintRangeGroupArea(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer) Implements IEnhancedInterfaceRenderer.PaintRangeGroupArea
            fill(g, RangeGroupBackgroundColor, x, y, width, height)
        End Sub
        Public Sub PaintRangeGroupLevelBox(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, groupLevel As Integer, rowGroup As Boolean, isLeftToRight As Boolean) Implements IEnhancedInterfaceRenderer.PaintRangeGroupLevelBox
            Using p As New Pen(RangeGroupButtonBorderColor)
                g.DrawRectangle(p, x, y, Math.Max(0, width - 1), Math.Max(0, height - 1))
            End Using
            TextRenderer.DrawText(g, CStr(groupLevel), Control.DefaultFont, New Rectangle(x, y, width, height), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
        Public Sub PaintRangeGroupButton(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, groupState As GroupState, rowGroup As Boolean, isLeftToRight As Boolean) Implements IEnhancedInterfaceRenderer.PaintRangeGroupButton
            Using p As New Pen(RangeGroupButtonBorderColor)
                g.DrawRectangle(p, x, y, Math.Max(0, width - 1), Math.Max(0, height - 1))
            End Using
            TextRenderer.DrawText(g, If(groupState = GroupState.Collapsed, "+", "-"), Control.DefaultFont, New Rectangle(x, y, width, height), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
        Public Sub PaintRangeGroupLine(g As Graphics, startPoint As Point, endPoint As Point) Implements IEnhancedInterfaceRenderer.PaintRangeGroupLine
            Using p As New Pen(RangeGroupLineColor)
                g.DrawLine(p, startPoint, endPoint)
            End Using
        End Sub
        Public Sub PaintRangeGroupPoint(g As Graphics, point As Point) Implements IEnhancedInterfaceRenderer.PaintRangeGroupPoint
            fill(g, RangeGroupLineColor, point.X, point.Y, 1, 1)
        End Sub
        Public Sub PaintSheetTab(g As Graphics, sheet As Integer, text As String, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, focused As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font) Implements IEnhancedInterfaceRenderer.PaintSheetTab
            paintTab(g, text, x, y, width, height, focused, font, activeFont)
        End Sub
        Public Sub PaintSheetTabPartial(g As Graphics, sheet As Integer, text As String, x As Integer, y As Integer, width As Integer, height As Integer, mouseOver As Boolean, focused As Boolean, placement As TabStripPlacement, isLeftToRight As Boolean, enabled As Boolean, font As Font, activeFont As Font) Implements IEnhancedInterfaceRenderer.PaintSheetTabPartial
            paintTab(g, text, x, y, width, height, focused, font, activeFont)
        End Sub
        ''' <summary>
        ''' Only a background fill is painted, in the upper pressed or upper normal colour. The
        ''' button kind, mouseOver, isLeftToRight and enabled are ignored, and no arrow is drawn, so
        ''' ArrowColorEnabled and ArrowColorDisabled have no effect in this stub.
        ''' </summary>
        Public Sub PaintButton(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, button As TabStripButton, mouseOver As Boolean, pressed As Boolean, isLeftToRight As Boolean, enabled As Boolean) Implements IEnhancedInterfaceRenderer.PaintButton
            fill(g, If(pressed, TabStripButtonUpperPressedColor, TabStripButtonUpperNormalColor), x, y, width, height)
        End Sub
    End Class

    Public Class FlatInterfaceRenderer
        Public Property ActiveFontStyle As FontStyle
        Public Property ActiveForeColor As Color
        Public Property ArrowColorDisabled As Color
        Public Property ArrowColorEnabled As Color
        Public Property BackColor As Color
        Public Property BorderColor As Color
        Public Property ButtonActiveColor As Color
        Public Property ButtonNormalColor As Color
        Public Property ForeColor As Color
        Public Property GrayAreaColor As Color
        Public Property SplitBarBackgroundColor As Color
        Public Property SplitBoxBackgroundColor As Color
        Public Property SplitBoxBorderColor As Color
    End Class

    ''' <summary>Scroll bar painter drawing flat rectangles in its colours.</summary>
    Public Class FlatScrollBarRenderer
        Implements IScrollBarRenderer

        Public Property ArrowColor As Color = SystemColors.ControlText
        Public Property BackColor As Color = SystemColors.Control
        Public Property BorderActiveColor As Color = SystemColors.ControlDark
        Public Property BorderColor As Color = SystemColors.ControlDark
        Public Property TrackBarBackColor As Color = SystemColors.ControlLight

        Protected Sub fillBox(g As Graphics, bounds As Rectangle, back As Color, border As Color)
            If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return
            Using b As New SolidBrush(back)
                g.FillRectangle(b, bounds)
            End Using
            Using p As New Pen(border)
                g.DrawRectangle(p, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1)
            End Using
        End Sub

        Public Overridable Sub DrawArrowButton(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawArrowButton
            fillBox(g, bounds, BackColor, BorderColor)
        End Sub
        Public Overridable Sub DrawHorizontalThumb(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawHorizontalThumb
            fillBox(g, bounds, BackColor, BorderActiveColor)
        End Sub
        Public Overridable Sub DrawHorizontalThumbGrip(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawHorizontalThumbGrip
        End Sub
        Public Overridable Sub DrawLeftHorizontalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawLeftHorizontalTrack
            fillBox(g, bounds, TrackBarBackColor, TrackBarBackColor)
        End Sub
        Public Overridable Sub DrawLowerVerticalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawLowerVerticalTrack
            fillBox(g, bounds, TrackBarBackColor, TrackBarBackColor)
        End Sub
        Public Overridable Sub DrawRightHorizontalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawRightHorizontalTrack
            fillBox(g, bounds, TrackBarBackColor, TrackBarBackColor)
        End Sub
        Public Overridable Sub DrawUpperVerticalTrack(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawUpperVerticalTrack
            fillBox(g, bounds, TrackBarBackColor, TrackBarBackColor)
        End Sub
        Public Overridable Sub DrawVerticalThumb(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawVerticalThumb
            fillBox(g, bounds, BackColor, BorderActiveColor)
        End Sub
        Public Overridable Sub DrawVerticalThumbGrip(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawVerticalThumbGrip
        End Sub
        Public Overridable Sub DrawCustomButton(g As Graphics, bounds As Rectangle, element As FpScrollBarButton) Implements IScrollBarRenderer.DrawCustomButton
            fillBox(g, bounds, BackColor, BorderColor)
        End Sub
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Public Class EnhancedScrollBarRenderer
        Inherits FlatScrollBarRenderer
        Public Property ArrowHoveredColor As Color
        Public Property ArrowSelectedColor As Color
        Public Property ButtonBackgroundColor As Color
        Public Property ButtonBorderColor As Color
        Public Property ButtonHoveredBackgroundColor As Color
        Public Property ButtonHoveredBorderColor As Color
        Public Property ButtonSelectedBackgroundColor As Color
        Public Property ButtonSelectedBorderColor As Color
        Public Property TrackBarBackgroundColor As Color
        Public Property TrackBarSelectedBackgroundColor As Color
    End Class

    Public Class FlatFocusIndicatorRenderer
        Implements IFocusIndicatorRenderer
        Public Property BackColor As Color
        Public Property Color As Color = Color.Black
        Public Sub Paint(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, left As Boolean, top As Boolean, right As Boolean, bottom As Boolean) Implements IFocusIndicatorRenderer.Paint
            Using p As New Pen(If(Color.IsEmpty, SystemColors.WindowText, Color), 2)
                g.DrawRectangle(p, x + 1, y + 1, Math.Max(0, width - 3), Math.Max(0, height - 3))
            End Using
        End Sub
    End Class

    Public Class FlatSelectionRenderer
        Implements ISelectionRenderer
    End Class

    Public Class DefaultSelectionRenderer
        Implements ISelectionRenderer
    End Class

    Public Class TriangleNoteIndicatorRenderer
        Implements INoteIndicatorRenderer
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
    End Class

    ''' <summary>Bundles renderers and styles; Apply assigns them to a spread and its sheets.</summary>
    Public Class SpreadSkin
        Public Sub New(name As String, interfaceRenderer As Object, scrollBarRenderer As IScrollBarRenderer, focusRenderer As IFocusIndicatorRenderer, selectionRenderer As ISelectionRenderer, defaultStyle As NamedStyle, columnHeaderDefaultStyle As NamedStyle, rowHeaderDefaultStyle As NamedStyle, cornerDefaultStyle As NamedStyle)
            Me.Name = name : Me.InterfaceRenderer = interfaceRenderer : Me.ScrollBarRenderer = scrollBarRenderer
            Me.FocusRenderer = focusRenderer : Me.SelectionRenderer = selectionRenderer : Me.DefaultStyle = defaultStyle
            Me.ColumnHeaderDefaultStyle = columnHeaderDefaultStyle : Me.RowHeaderDefaultStyle = rowHeaderDefaultStyle
            Me.CornerDefaultStyle = cornerDefaultStyle
        End Sub
        Public Property Name As String
        Public Property InterfaceRenderer As Object
        Public Property ScrollBarRenderer As IScrollBarRenderer
        Public Property FocusRenderer As IFocusIndicatorRenderer
        Public Property SelectionRenderer As ISelectionRenderer
        Public Property DefaultStyle As NamedStyle
        Public Property ColumnHeaderDefaultStyle As NamedStyle
        Public Property RowHeaderDefaultStyle As NamedStyle
        Public Property CornerDefaultStyle As NamedStyle
        Public Property ColumnFooterDefaultStyle As NamedStyle
        Public Property FilterBarDefaultStyle As NamedStyle
        Public Property FilterBarHeaderDefaultStyle As NamedStyle

        Public Sub Apply(spread As FpSpread)
            spread.InterfaceRenderer = InterfaceRenderer
            spread.ScrollBarRenderer = ScrollBarRenderer
            spread.FocusRenderer = FocusRenderer
            For Each sheet As SheetView In spread.Sheets
                Apply(sheet)
            Next
        End Sub

        ''' <summary>
        ''' Only the selection renderer and the sheet, column header, row header and column footer
        ''' default styles reach the sheet. CornerDefaultStyle, FilterBarDefaultStyle and
        ''' FilterBarHeaderDefaultStyle are held but never applied here, whereas the vendor skin
        ''' also applies its corner style.
        ''' </summary>
        Public Sub Apply(sheet As SheetView)
            sheet.SelectionRenderer = SelectionRenderer
            If DefaultStyle IsNot Nothing Then sheet.DefaultStyle = DefaultStyle
            If ColumnHeaderDefaultStyle IsNot Nothing Then sheet.ColumnHeader.DefaultStyle = ColumnHeaderDefaultStyle
            If RowHeaderDefaultStyle IsNot Nothing Then sheet.RowHeader.DefaultStyle = RowHeaderDefaultStyle
            If ColumnFooterDefaultStyle IsNot Nothing Then sheet.ColumnFooter.DefaultStyle = ColumnFooterDefaultStyle
        End Sub
    End Class
End Namespace

Namespace FarPoint.Win.Spread.DrawingSpace
    Public Class StickyNoteStyleInfo
        Public Property CanSize As Sizing
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property MarginLeft As Integer
        Public Property MarginTop As Integer
        Public Property MarginRight As Integer
        Public Property MarginBottom As Integer
        Public Property ShadowOffsetX As Integer
        Public Property ShadowOffsetY As Integer
    End Class
End Namespace
