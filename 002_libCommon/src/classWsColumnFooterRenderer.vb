' Draws the footer cells of a spreadsheet column by wrapping a themed FlatColumnFooterRenderer and
' passing most renderer interfaces to it: images, word wrap, shrink-to-fit, PDF painting,
' overflow, serialization and grid lines. The wrapper listens to the application-wide theme event
' and rebuilds the inner renderer with theme colors on each change, so it must be disposed to
' detach that handler. For screen painting it fills the themed background itself. It then lays the
' column's value out as separate sign, body and negative-sign pieces, placed back from the right
' edge using the owning column's sizes and tab offsets, and lets the inner renderer add the grid
' line.
Imports FarPoint.Win.Spread.CellType

Public Class classWsColumnFooterRenderer
    Implements IHeaderImages
    Implements IWordWrapSupport
    Implements IShrinkToFitSupport
    Implements IPdfSupport
    Implements IDisposable
    Implements IRenderer
    Implements IRenderCellGridLine
    Implements FarPoint.Win.ISerializeSupport

    ''' <summary>
    ''' Inner renderer that most interface members forward to; refreshTheme disposes and replaces
    ''' it, so a reference to it taken before a theme change points at a disposed object afterwards.
    ''' </summary>
    Public rndr As New FlatColumnFooterRenderer
    ''' <summary>
    ''' Column this footer belongs to; PaintCell reads its sizes, alignments, culture and worksheet
    ''' zoom from here rather than from the painted value.
    ''' </summary>
    Dim wsColumn As classWsColumn

    Sub New(ByVal wsColumn As classWsColumn)
        ' The event is reached through the type, so the shared event holds a delegate to this
        ' instance until Dispose removes it; without that the renderer stays reachable and keeps
        ' rebuilding on every theme change.
        AddHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        ' Runs before wsColumn is assigned, which works because refreshTheme reads only theme
        ' values.
        refreshTheme()

        Me.wsColumn = wsColumn
    End Sub

    Private Sub applicationThemeChanged(ByVal e As C1.Win.C1Themes.ThemeEventArgs)
        refreshTheme()
    End Sub

    ''' <summary>
    ''' Rebuilds the inner renderer from scratch with colors from the current application theme,
    ''' disposing the previous one first. Values set earlier through Images, WordWrap or ShrinkToFit
    ''' belonged to the discarded renderer, and WordWrap is reset to False here.
    ''' </summary>
    Sub refreshTheme()
        If rndr IsNot Nothing Then rndr.Dispose()
        rndr = New FlatColumnFooterRenderer
        Dim applicationTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()

        With rndr
            .NormalBackgroundColor = getThemeBackgroundColor("C1FlexGrid\Styles\Fixed\Background", , applicationTheme)
            .GridLineNormalColor = getThemeColor("BaseThemeProperties\Styles\Header\BorderColor", , applicationTheme)

            ' The selected and mouse-over backgrounds are both taken from the selected row header
            ' background of the theme.
            .ContainSelectBackColor =
                getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", , applicationTheme)

            .ActiveForeColor = getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\ForeColor", , applicationTheme)

            .ActiveMouseOverBackColor =
                getThemeBackgroundColor("C1FlexGrid\Styles\SelectedRowHeader\Background", , applicationTheme)

            .GridLineActiveColor =
                getThemeColor("C1FlexGrid\Styles\SelectedRowHeader\Border\Color", , applicationTheme)

            .ActiveFontStyle = FontStyle.Regular
            .WordWrap = False
        End With
    End Sub

    ''' <summary>
    ''' Images, WordWrap and ShrinkToFit hold no state of their own; each reads and writes the
    ''' current inner renderer.
    ''' </summary>
    Private Property Images As Image() Implements IHeaderImages.Images
        Get
            Return rndr.Images
        End Get
        Set(value As Image())
            rndr.Images = value
        End Set
    End Property


    Private Property WordWrap As Boolean Implements IWordWrapSupport.WordWrap
        Get
            Return rndr.WordWrap
        End Get
        Set(value As Boolean)
            rndr.WordWrap = value
        End Set
    End Property

    Private Property ShrinkToFit As Boolean Implements IShrinkToFitSupport.ShrinkToFit
        Get
            Return rndr.ShrinkToFit
        End Get
        Set(value As Boolean)
            rndr.ShrinkToFit = value
        End Set
    End Property


    ''' <summary>
    ''' PDF painting goes straight to the inner renderer, so PDF output does not use the split sign
    ''' and body layout of the screen PaintCell; IPdfSupport_PaintCell does the same.
    ''' </summary>
    Overloads Sub PaintCell(g As FarPoint.PDF.PdfGraphics,
                            r As RectangleF,
                            appearance As FarPoint.Win.Spread.Appearance,
                            value As Object,
                            isSelected As Boolean,
                            isLocked As Boolean,
                            zoomFactor As Single)
        Me.rndr.PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub

    Overloads Sub Dispose()
        RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        Me.rndr.Dispose()
    End Sub

    ''' <summary>
    ''' For a classWsColumn value the size comes from the column's own header measurement, not from
    ''' the inner renderer. That size is passed to zoomSize with 1 / zoomFactor, so at zoom 2 it is
    ''' scaled by 0.5. The padding of that column's header cell in row 0 is then added. Any other
    ''' value is measured by the inner renderer.
    ''' </summary>
    Overloads Function GetPreferredSize(g As Graphics,
                                        size As Size,
                                        appearance As FarPoint.Win.Spread.Appearance,
                                        value As Object,
                                        zoomFactor As Single) As Size Implements IRenderer.GetPreferredSize
        Dim result As Size

        ' This local shadows the wsColumn field, so the column measured here is the one passed as
        ' value, not the one given to the constructor.
        Dim wsColumn = TryCast(value, classWsColumn)

        If Not wsColumn Is Nothing Then
            result = wsColumn.getHeaderPreferredSize(g, Nothing, -1)
            result = moduleWbGeneral.zoomSize(result, 1 / wsColumn.worksheet.zoomFactor)
            moduleWbGeneral.padCellSize(result,
                                        wsColumn.worksheet.ws.ColumnHeader.Cells(0, wsColumn.columnIndex).CellPadding)
            Console.WriteLine("columnFooter:{0} preferredSize:{1}", wsColumn.columnIndex, result)
        Else
            result = Me.rndr.GetPreferredSize(g, size, appearance, value, zoomFactor)
        End If

        Return result
    End Function

    Private Overloads Sub PaintCell(g As Graphics,
                                    r As Rectangle,
                                    appearance As FarPoint.Win.Spread.Appearance,
                                    value As Object,
                                    isSelected As Boolean,
                                    isLocked As Boolean,
                                    zoomFactor As Single) Implements IRenderer.PaintCell
        ' State priority is mouse-over, then containing a selection, then normal; the brush is
        ' built for this call and disposed right after the fill.
        Dim applicationTheme As C1.Win.C1Themes.C1Theme = moduleThemes.getApplicationTheme()
        Dim foreColor As Color
        Dim backBrush As Brush

        If appearance.MouseOver Then
            backBrush = getThemeBackgroundBrush("BaseThemeProperties\Styles\Clickable\Hot\Background", Color.Red, r,
                                                applicationTheme)

            foreColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor", , applicationTheme)
        ElseIf appearance.ContainsSelection Then
            backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\SelectedColumnHeader\Background", Color.Red, r,
                                                applicationTheme)

            foreColor = getThemeColor("C1FlexGrid\Styles\SelectedColumnHeader\ForeColor", , applicationTheme)
        Else
            backBrush = getThemeBackgroundBrush("C1FlexGrid\Styles\Fixed\Background", Color.Red, r, applicationTheme)
            foreColor = getThemeColor("C1FlexGrid\Styles\Fixed\ForeColor", , applicationTheme)
        End If

        g.FillRectangle(backBrush, r)
        backBrush.Dispose()

        ' With a Nothing value only the background and the grid line are drawn.
        If Not IsNothing(value) Then
            ' getSizes returns a new sizes object seeded with the column's measured part sizes,
            ' and setValues receives that object rather than wsColumn.sizes before the parts are
            ' drawn.
            Dim sizes As classWsAxis.classSizes = getSizes()

            classWsAxis.classSizes.setValues(sizes,
                                             wsColumn,
                                             value,
                                             -1)

            ' getTabs turns the cell size, part sizes, zoomed padding and line width into offsets
            ' counted back from the cell's right edge. Each part starts at r.Right minus its tab,
            ' so with r.Right = 200 and bodyTab = 80 the body starts at x = 120.
            Dim tabs = classWsAxis.classTabs.getTabs(r.Size,
                                                     sizes,
                                                     wsColumn.getZoomCellPadding(False, enumAlignment.DontAlign, Nothing, -1),
                                                     Nothing,
                                                     wsColumn.worksheet.zoomLinePenWidth,
                                                     wsColumn.valueAlignment)

            Dim flags As TextFormatFlags = moduleSysGeneral.getTextFormatFlagsFromAlignment(wsColumn.valueAlignment)
            ' valueTab is the shared vertical offset, so every part is drawn on the same top line.
            Dim cellTop As Integer = r.Top + tabs.valueTab

            If sizes.isSignVisible Then
                Dim sign As String
                Dim signSize As Rectangle

                ' Only one of the two signs is drawn: the left one when the sign alignment for
                ' this culture and value type has the HAlignLeft bit set, otherwise the right one.
                If (getSignAlignment(wsColumn.cultureInfo, wsColumn.wsValueType, False) And enumAlignment.HAlignLeft) <> 0 Then
                    sign = sizes.leftSign
                    ' Each part rectangle is intersected with r, so text that does not fit is
                    ' clipped to the cell instead of drawn over neighbours.
                    signSize = Rectangle.Intersect(r, New Rectangle(New Point(r.Right - tabs.leftSignTab, cellTop), sizes.leftSignSize))
                Else
                    sign = sizes.rightSign
                    signSize = Rectangle.Intersect(r, New Rectangle(New Point(r.Right - tabs.rightSignTab, cellTop), sizes.rightSignSize))
                End If

                TextRenderer.DrawText(g, sign, sizes.font, signSize, foreColor, flags)
            End If

            Dim bodySize As Rectangle = New Rectangle(New Point(r.Right - tabs.bodyTab, cellTop), sizes.bodySize)
            bodySize = Rectangle.Intersect(r, bodySize)
            TextRenderer.DrawText(g, sizes.body, sizes.font, bodySize, foreColor, flags)

            ' The negative-sign location is a bit set, so the left and right pieces are tested
            ' separately and both are drawn when both bits are present.
            If sizes.isNegative Then
                Dim negativeSignLocation = moduleSysGeneral.getNegativeSignLocation(wsColumn.cultureInfo,
                                                                                    wsColumn.wsValueType)

                If (negativeSignLocation And enumNegativeSignLocation.left) <> 0 Then
                    Dim sb As Rectangle = Rectangle.Intersect(r,
                                                              New Rectangle(New Point(r.Right - tabs.leftNegativeSignTab, cellTop),
                                                                            sizes.leftNegativeSignSize))

                    TextRenderer.DrawText(g, sizes.leftNegativeSign, sizes.font, sb, foreColor, flags)
                End If

                If (negativeSignLocation And enumNegativeSignLocation.right) <> 0 Then
                    Dim sb As Rectangle = Rectangle.Intersect(r,
                                                              New Rectangle(New Point(r.Right - tabs.rightNegativeSignTab, cellTop),
                                                                            sizes.rightNegativeSignSize))

                    TextRenderer.DrawText(g, sizes.rightNegativeSign, sizes.font, sb, foreColor, flags)
                End If
            End If
        End If

        ' The grid line is drawn last, over background and text, by the inner renderer using the
        ' colors refreshTheme gave it.
        Me.rndr.PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
    End Sub

    ''' <summary>
    ''' Copies only the size fields of wsColumn.sizes into a new object, giving PaintCell an
    ''' instance of its own for setValues to work on.
    ''' </summary>
    Overloads Function getSizes() As classWsAxis.classSizes
        Return New classWsAxis.classSizes With {
            .valueCellPadding = wsColumn.sizes.valueCellPadding,
            .leftSignSize = wsColumn.sizes.leftSignSize,
            .leftNegativeSignSize = wsColumn.sizes.leftNegativeSignSize,
            .bodySize = wsColumn.sizes.bodySize,
            .rightNegativeSignSize = wsColumn.sizes.rightNegativeSignSize,
            .rightSignSize = wsColumn.sizes.rightSignSize
        }
    End Function


    ''' <summary>
    ''' Places an image of imageSize inside r near the right edge, inset by the zoomed left padding,
    ''' with the vertical position taken from the column's header alignment. For the middle case,
    ''' r.Top = 10, r.Height = 30 and an image height of 16 give top = 10 + CInt(15 - 8) = 17. The
    ''' result is clipped to r, so it can come back smaller than imageSize, or empty.
    ''' </summary>
    Overloads Function getImageRectangle(ByVal wsColumn As classWsColumn,
                                         ByVal imageSize As Size,
                                         ByVal r As Rectangle) As Rectangle
        Dim top As Integer
        Dim padding As FarPoint.Win.Spread.CellPadding = zoomCellPadding(wsColumn.cellPadding, wsColumn.worksheet.zoomFactor)
        Dim result As Rectangle

        Select Case wsColumn.headerAlignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop
                top = r.Top + padding.Top
            Case enumAlignment.VAlignBottom
                top = r.Bottom - padding.Bottom - imageSize.Height
            Case Else
                top = r.Top + CInt(r.Height / 2 - imageSize.Height / 2)
        End Select

        result = New Rectangle(r.Right - padding.Left - imageSize.Width, top, imageSize.Width, imageSize.Height)
        result.Intersect(r)

        Return result
    End Function

    ''' <summary>
    ''' Overflow behaviour is entirely that of the inner renderer.
    ''' </summary>
    Private Function CanOverflow() As Boolean Implements IRenderer.CanOverflow
        Return Me.rndr.CanOverflow
    End Function

    Private Function CanBeOverflown() As Boolean Implements IRenderer.CanBeOverflown
        Return Me.rndr.CanBeOverflown
    End Function

    ''' <summary>
    ''' The CType needs the inner renderer to derive from BaseHeaderFlatStyleRenderer, otherwise it
    ''' throws InvalidCastException; only the inner renderer's state is written or read, not
    ''' wsColumn.
    ''' </summary>
    Private Function Serialize(w As Xml.XmlTextWriter) As Boolean Implements FarPoint.Win.ISerializeSupport.Serialize
        Return CType(Me.rndr, BaseHeaderFlatStyleRenderer).Serialize(w)
    End Function

    Private Function Deserialize(r As Xml.XmlNodeReader) As Boolean Implements FarPoint.Win.ISerializeSupport.Deserialize
        Return CType(Me.rndr, BaseHeaderFlatStyleRenderer).Deserialize(r)
    End Function

    Private Sub IPdfSupport_PaintCell(g As FarPoint.PDF.PdfGraphics,
                                      r As RectangleF,
                                      appearance As FarPoint.Win.Spread.Appearance,
                                      value As Object,
                                      isSelected As Boolean,
                                      isLocked As Boolean,
                                      zoomFactor As Single) Implements IPdfSupport.PaintCell
        Me.rndr.PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
    End Sub

    ''' <summary>
    ''' Both Dispose members release the current inner renderer and stop listening for theme changes.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        RemoveHandler C1.Win.C1Themes.C1ThemeController.ApplicationThemeChanged, AddressOf applicationThemeChanged
        Me.rndr.Dispose()
    End Sub

    Sub PaintCellGridLine(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, appearance As FarPoint.Win.Spread.Appearance) Implements IRenderCellGridLine.PaintCellGridLine
        Me.rndr.PaintCellGridLine(g, x, y, width, height, appearance)
    End Sub
End Class
