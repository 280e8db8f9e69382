' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: FarPoint.Win.Spread.CellType (renderer and cell type bases with the overridable members the project overrides, and their interfaces).
Imports FarPoint.Win.Spread

Namespace FarPoint.Win.Spread.CellType
    Public Interface IRenderer
        Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size
        Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
        Function CanOverflow() As Boolean
        Function CanBeOverflown() As Boolean
    End Interface

    Public Interface ICellType
        Function Format(obj As Object) As String
    End Interface

    Public Interface IHeaderImages
        Property Images As Image()
    End Interface

    Public Interface IModifiedSupport
        Function IsModified(editor As Control) As Boolean
    End Interface

    Public Interface IPdfSupport
        Sub PaintCell(g As FarPoint.PDF.PdfGraphics, r As RectangleF, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
    End Interface

    Public Interface IRenderCellGridLine
        Sub PaintCellGridLine(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, appearance As Appearance)
    End Interface

    Public Interface IShrinkToFitSupport
        Property ShrinkToFit As Boolean
    End Interface

    Public Interface IWordWrapSupport
        Property WordWrap As Boolean
    End Interface

    Public Interface ISubEditor
        Event ValueChanged As EventHandler
        Event CloseUp As EventHandler
        Sub SetValue(value As Object)
        Function GetValue() As Object
        Function GetSubEditorControl() As Control
        Function GetPreferredSize() As Size
        Function GetLocation(rect As Rectangle) As Point
    End Interface

    Friend Module CellPaint
        ''' <summary>Fills the cell and draws its text with the appearance's colours (lock colours for a locked cell), padding and alignment, font and padding scaled by the zoom.</summary>
        Friend Sub paintText(g As Graphics, r As Rectangle, appearance As Appearance, text As String, isSelected As Boolean, zoomFactor As Single, Optional isLocked As Boolean = False)
            If appearance Is Nothing Then appearance = New Appearance()
            Dim back = If(isSelected, appearance.SelectionBackColor, If(isLocked AndAlso Not appearance.LockBackColor.IsEmpty, appearance.LockBackColor, appearance.BackColor))
            Dim fore = If(isSelected, appearance.SelectionForeColor, If(isLocked AndAlso Not appearance.LockForeColor.IsEmpty, appearance.LockForeColor, appearance.ForeColor))
            Dim font = If(isLocked AndAlso appearance.LockFont IsNot Nothing, appearance.LockFont, If(appearance.Font, Control.DefaultFont))
            If zoomFactor > 0 AndAlso zoomFactor <> 1 Then font = New Font(font.FontFamily, Math.Max(1, font.SizeInPoints * zoomFactor), font.Style, GraphicsUnit.Point)
            If Not back.IsEmpty Then
                Using b As New SolidBrush(back)
                    g.FillRectangle(b, r)
                End Using
            End If
            If String.IsNullOrEmpty(text) Then Return
            Dim p = If(appearance.CellPadding, New CellPadding())
            Dim z = If(zoomFactor > 0, zoomFactor, 1)
            Dim rt As New Rectangle(r.X + CInt(p.Left * z), r.Y + CInt(p.Top * z), Math.Max(0, r.Width - CInt(p.Horizontal * z)), Math.Max(0, r.Height - CInt(p.Vertical * z)))
            Dim flags = TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPadding
            Select Case appearance.HorizontalAlignment
                Case CellHorizontalAlignment.Right : flags = flags Or TextFormatFlags.Right
                Case CellHorizontalAlignment.Center, CellHorizontalAlignment.Distributed : flags = flags Or TextFormatFlags.HorizontalCenter
            End Select
            Select Case appearance.VerticalAlignment
                Case CellVerticalAlignment.Top : flags = flags Or TextFormatFlags.Top
                Case CellVerticalAlignment.Center : flags = flags Or TextFormatFlags.VerticalCenter
                Case Else : flags = flags Or TextFormatFlags.Bottom
            End Select
            TextRenderer.DrawText(g, text, font, rt, If(fore.IsEmpty, SystemColors.WindowText, fore), flags)
        End Sub

        Friend Function measureText(appearance As Appearance, text As String) As Size
            If appearance Is Nothing Then appearance = New Appearance()
            Dim s = TextRenderer.MeasureText(If(text, ""), If(appearance.Font, Control.DefaultFont), New Size(Integer.MaxValue, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.NoPadding)
            Dim p = If(appearance.CellPadding, New CellPadding())
            Return New Size(s.Width + p.Horizontal + 2, s.Height + p.Vertical + 2)
        End Function
    End Module

    ''' <summary>Base of the editable cell types: formats values as text and paints them; no in-place editor.</summary>
    Public MustInherit Class BaseCellType
        Implements ICellType, IRenderer

        Public Overridable Function Format(obj As Object) As String Implements ICellType.Format
            If obj Is Nothing OrElse TypeOf obj Is DBNull Then Return ""
            Return Convert.ToString(obj, Globalization.CultureInfo.CurrentCulture)
        End Function
        Public Overridable Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements IRenderer.PaintCell
            CellPaint.paintText(g, r, appearance, Format(value), isSelected, zoomFactor, isLocked)
        End Sub
        Public Overridable Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size Implements IRenderer.GetPreferredSize
            Return CellPaint.measureText(appearance, Format(value))
        End Function
        Public Overridable Function CanOverflow() As Boolean Implements IRenderer.CanOverflow
            Return False
        End Function
        Public Overridable Function CanBeOverflown() As Boolean Implements IRenderer.CanBeOverflown
            Return True
        End Function
        Public Overridable Function IsReservedLocation(g As Graphics, x As Integer, y As Integer, rc As Rectangle, appearance As Appearance, value As Object, zoomFactor As Single) As Object
            Return Nothing
        End Function
        Public Overridable Function GetReservedCursor(o As Object) As Cursor
            Return Nothing
        End Function
        Public Overridable Sub StartEditing(e As EventArgs, selectAll As Boolean, autoClipboard As Boolean)
        End Sub
        Public Overridable Sub CancelEditing()
        End Sub
        Public Overridable Function StopEditing() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' No cell type in this stub supplies an editor control, and the editing methods do
        ''' nothing, so no cell can be edited in place; in Spread each of these cell types supplies
        ''' its own editor.
        ''' </summary>
        Public Overridable Function GetEditorControl(appearance As Appearance, zoomFactor As Single) As Control
            Return Nothing
        End Function
        Public Overridable Function GetEditorControl(parent As Control, appearance As Appearance, zoomFactor As Single) As Control
            Return GetEditorControl(appearance, zoomFactor)
        End Function
        Public Overridable Sub SetEditorValue(value As Object)
        End Sub
        Public Overridable Function GetEditorValue() As Object
            Return Nothing
        End Function
        ''' <summary>
        ''' These raise no event in this stub, unlike Spread, where they raise EditingCanceled and
        ''' EditingStopped.
        ''' </summary>
        Protected Sub FireEditingCanceled()
        End Sub
        Protected Sub FireEditingStopped()
        End Sub
    End Class

    Public Class TextCellType
        Inherits BaseCellType
        ''' <summary>
        ''' DropDownButton and SubEditor are only stored here, so no button is drawn and no
        ''' sub-editor opens, unlike Spread.
        ''' </summary>
        Public Property DropDownButton As Boolean
        Public Property SubEditor As ISubEditor
    End Class

    Public Class NumberCellTypeBase
        Inherits BaseCellType
        Protected culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Public Property MinimumValue As Double = -99999999999999.0
        Public Property MaximumValue As Double = 99999999999999.0
        Public Property DecimalPlaces As Integer = 2
        Public Property ShowSeparator As Boolean
        Public Property FixedPoint As Boolean = True
        Public Property StringTrim As StringTrimming
        Public Sub SetCurrentCulture(cultureInfo As Globalization.CultureInfo)
            culture = cultureInfo
        End Sub
        Protected Overridable ReadOnly Property formatCode As String
            Get
                Return If(ShowSeparator, "N", "F")
            End Get
        End Property
        Public Overrides Function Format(obj As Object) As String
            If obj Is Nothing OrElse TypeOf obj Is DBNull Then Return ""
            Dim d As Double
            If TypeOf obj Is String AndAlso Not Double.TryParse(CStr(obj), Globalization.NumberStyles.Any, culture, d) Then Return CStr(obj)
            Try
                d = Convert.ToDouble(obj, culture)
            Catch ex As Exception
                Return Convert.ToString(obj, culture)
            End Try
            Return d.ToString(formatCode & Math.Max(0, DecimalPlaces).ToString(), culture)
        End Function
        Public Overrides Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
            CellPaint.paintText(g, r, appearance, Format(value), isSelected, zoomFactor, isLocked)
        End Sub

        ''' <summary>The culture values are formatted and typed in.</summary>
        Friend ReadOnly Property editCulture As Globalization.CultureInfo
            Get
                Return culture
            End Get
        End Property
    End Class

    Public Class CurrencyCellType
        Inherits NumberCellTypeBase
        Public Property ShowCurrencySymbol As Boolean = True
        Protected Overrides ReadOnly Property formatCode As String
            Get
                Return If(ShowCurrencySymbol, "C", MyBase.formatCode)
            End Get
        End Property
    End Class

    Public Class PercentCellType
        Inherits NumberCellTypeBase
        Protected Overrides ReadOnly Property formatCode As String
            Get
                Return "P"
            End Get
        End Property
    End Class

    Public Class ComboBoxCellType
        Inherits BaseCellType
        Public Property Items As String() = New String() {}
        Public Property ItemData As String()
        Public Property Editable As Boolean
        Public Property DropDownOptions As FarPoint.Win.DropDownOptions
        Public Property EditorValue As EditorValue

        ''' <summary>Index of the item a cell value stands for (by item data, index or text, as EditorValue says); -1 if none.</summary>
        Friend Function indexOf(obj As Object) As Integer
            If obj Is Nothing OrElse TypeOf obj Is DBNull OrElse Items Is Nothing Then Return -1
            Select Case EditorValue
                Case EditorValue.ItemData
                    If ItemData Is Nothing Then Return -1
                    Dim key = If(TypeOf obj Is [Enum], Convert.ToInt64(obj).ToString(), obj.ToString())
                    Return Array.IndexOf(ItemData, key)
                Case EditorValue.Index
                    Dim i As Integer
                    If Integer.TryParse(obj.ToString(), i) AndAlso i >= 0 AndAlso i < Items.Length Then Return i
                    Return -1
                Case Else
                    Return Array.IndexOf(Items, obj.ToString())
            End Select
        End Function

        ''' <summary>The value a cell gets for the item at index, as EditorValue says.</summary>
        Friend Function valueOf(index As Integer) As Object
            If index < 0 Then Return Nothing
            Select Case EditorValue
                Case EditorValue.ItemData : Return If(ItemData IsNot Nothing AndAlso index < ItemData.Length, ItemData(index), Items(index))
                Case EditorValue.Index : Return index
                Case Else : Return Items(index)
            End Select
        End Function

        ''' <summary>Shows the item's text for the cell value.</summary>
        Public Overrides Function Format(obj As Object) As String
            Dim i = indexOf(obj)
            Return If(i >= 0 AndAlso i < Items.Length, Items(i), MyBase.Format(obj))
        End Function
    End Class

    Public Class CheckBoxCellType
        Inherits BaseCellType
        Public Property TextAlign As FarPoint.Win.ButtonTextAlign
        ''' <summary>
        ''' A check box is shown here as the text "[x]" or "[ ]", and TextAlign is never read;
        ''' Spread draws a check box glyph.
        ''' </summary>
        Public Overrides Function Format(obj As Object) As String
            Dim b As Boolean
            Try
                b = obj IsNot Nothing AndAlso Not TypeOf obj Is DBNull AndAlso CBool(obj)
            Catch ex As Exception
            End Try
            Return If(b, "[x]", "[ ]")
        End Function
    End Class

    Public Enum DateTimeFormat
        ShortDate
        LongDate
        TimeOnly
        ShortDateWithTime
        UserDefined
    End Enum

    Public Class DateTimeCellType
        Inherits BaseCellType
        Public Property DateTimeFormat As DateTimeFormat = DateTimeFormat.ShortDate
        Public Overrides Function Format(obj As Object) As String
            If TypeOf obj Is Date Then
                Dim d = CDate(obj)
                Select Case DateTimeFormat
                    Case DateTimeFormat.LongDate : Return d.ToLongDateString()
                    Case DateTimeFormat.TimeOnly : Return d.ToShortTimeString()
                    Case DateTimeFormat.ShortDateWithTime : Return d.ToShortDateString() & " " & d.ToShortTimeString()
                    ' UserDefined falls here and shows the short date, because this stub has no
                    ' user-defined format string; Spread formats with UserDefinedFormat.
                    Case Else : Return d.ToShortDateString()
                End Select
            End If
            Return MyBase.Format(obj)
        End Function
    End Class

    ''' <summary>Header renderer: fills the header cell and draws its text and grid line.</summary>
    Public Class ColumnHeaderRenderer
        Implements IRenderer, IPdfSupport, IRenderCellGridLine, IHeaderImages, IWordWrapSupport, IShrinkToFitSupport, IDisposable

        Public Property HorizontalAlignment As FarPoint.Win.HorizontalAlignment = FarPoint.Win.HorizontalAlignment.Center
        Public Property VerticalAlignment As FarPoint.Win.VerticalAlignment = FarPoint.Win.VerticalAlignment.Center
        ''' <summary>
        ''' Images, WordWrap and ShrinkToFit are never read when painting here, so header text stays
        ''' on one line with no images; Spread wraps, shrinks and draws them.
        ''' </summary>
        Public Property Images As Image() Implements IHeaderImages.Images
        Public Property WordWrap As Boolean Implements IWordWrapSupport.WordWrap
        Public Property ShrinkToFit As Boolean Implements IShrinkToFitSupport.ShrinkToFit

        Protected Overridable ReadOnly Property paintLineColor As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property

        Protected Function headerAppearance(appearance As Appearance) As Appearance
            Dim a As New Appearance()
            If appearance IsNot Nothing Then
                a.BackColor = appearance.BackColor : a.ForeColor = appearance.ForeColor : a.Font = appearance.Font
                a.CellPadding = appearance.CellPadding
            Else
                a.BackColor = SystemColors.Control
            End If
            a.HorizontalAlignment = If(HorizontalAlignment = FarPoint.Win.HorizontalAlignment.Left, CellHorizontalAlignment.Left, If(HorizontalAlignment = FarPoint.Win.HorizontalAlignment.Right, CellHorizontalAlignment.Right, CellHorizontalAlignment.Center))
            a.VerticalAlignment = If(VerticalAlignment = FarPoint.Win.VerticalAlignment.Top, CellVerticalAlignment.Top, If(VerticalAlignment = FarPoint.Win.VerticalAlignment.Bottom, CellVerticalAlignment.Bottom, CellVerticalAlignment.Center))
            Return a
        End Function

        Public Overridable Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements IRenderer.PaintCell
            CellPaint.paintText(g, r, headerAppearance(appearance), If(value Is Nothing, "", value.ToString()), False, zoomFactor)
            PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
        End Sub
        ''' <summary>
        ''' The PDF overload draws nothing in this stub, unlike Spread, which paints the header into
        ''' the PDF graphics.
        ''' </summary>
        Public Overridable Sub PaintCell(g As FarPoint.PDF.PdfGraphics, r As RectangleF, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements IPdfSupport.PaintCell
        End Sub
        Public Overridable Sub PaintCellGridLine(g As Graphics, x As Integer, y As Integer, width As Integer, height As Integer, appearance As Appearance) Implements IRenderCellGridLine.PaintCellGridLine
            Using p As New Pen(paintLineColor)
                g.DrawLine(p, x + width - 1, y, x + width - 1, y + height - 1)
                g.DrawLine(p, x, y + height - 1, x + width - 1, y + height - 1)
            End Using
        End Sub
        ''' <summary>
        ''' Only the back colour, fore colour, font, text and text rectangle are used here, with the
        ''' text always centred; Spread also draws from the alignments, pictures, pressed state,
        ''' orientation and visual style.
        ''' </summary>
        Public Overridable Sub PaintHeader(g As Graphics, r As Rectangle, rectTextIn As Rectangle, backColor As Color, foreColor As Color, font As Font, halign As FarPoint.Win.HorizontalAlignment, valign As FarPoint.Win.VerticalAlignment, pressed As Boolean, focus As Boolean, text As String, textDown As String, nAlign As FarPoint.Win.ButtonTextAlign, textOrientation As FarPoint.Win.TextOrientation, wordWrap As Boolean, shadowSize As Integer, darkColor As Color, lightColor As Color, pictUp As Image, pictDown As Image, bLocked As Boolean, prefix As System.Drawing.Text.HotkeyPrefix, style As FarPoint.Win.VisualStyles, mouseOver As Boolean, rightToLeft As Boolean, appearance As Appearance, textRotationAngle As Double, zoomFactor As Single)
            Using b As New SolidBrush(backColor)
                g.FillRectangle(b, r)
            End Using
            TextRenderer.DrawText(g, text, If(font, Control.DefaultFont), rectTextIn, foreColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
        Public Overridable Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size Implements IRenderer.GetPreferredSize
            Return CellPaint.measureText(appearance, If(value Is Nothing, "", value.ToString()))
        End Function
        Public Overridable Function CanOverflow() As Boolean Implements IRenderer.CanOverflow
            Return False
        End Function
        Public Overridable Function CanBeOverflown() As Boolean Implements IRenderer.CanBeOverflown
            Return False
        End Function
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class BaseHeaderFlatStyleRenderer
        Inherits ColumnHeaderRenderer
        Implements FarPoint.Win.ISerializeSupport

        ''' <summary>
        ''' Only NormalBackgroundColor, ContainSelectBackColor and GridLineNormalColor are read
        ''' here; the active colours and ActiveFontStyle have no effect, unlike Spread.
        ''' </summary>
        Public Property NormalBackgroundColor As Color = SystemColors.Control
        Public Property GridLineNormalColor As Color = SystemColors.ControlDark
        Public Property ContainSelectBackColor As Color = SystemColors.ControlLight
        Public Property ActiveForeColor As Color = SystemColors.ControlText
        Public Property ActiveMouseOverBackColor As Color = SystemColors.ControlLight
        Public Property GridLineActiveColor As Color = SystemColors.ControlDark
        Public Property ActiveFontStyle As FontStyle

        Protected Overrides ReadOnly Property paintLineColor As Color
            Get
                Return GridLineNormalColor
            End Get
        End Property

        Public Overrides Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
            Dim a = headerAppearance(appearance)
            Dim back = If(appearance IsNot Nothing AndAlso appearance.ContainsSelection, ContainSelectBackColor, NormalBackgroundColor)
            If Not back.IsEmpty Then a.BackColor = back
            CellPaint.paintText(g, r, a, If(value Is Nothing, "", value.ToString()), False, zoomFactor)
            PaintCellGridLine(g, r.X, r.Y, r.Width, r.Height, appearance)
        End Sub

        ''' <summary>
        ''' Nothing is written or read, and success is reported, so these colours are not saved with
        ''' a sheet's XML, unlike Spread.
        ''' </summary>
        Public Function Serialize(w As System.Xml.XmlTextWriter) As Boolean Implements FarPoint.Win.ISerializeSupport.Serialize
            Return True
        End Function
        Public Function Deserialize(r As System.Xml.XmlNodeReader) As Boolean Implements FarPoint.Win.ISerializeSupport.Deserialize
            Return True
        End Function
    End Class

    Public Class FlatColumnHeaderRenderer
        Inherits BaseHeaderFlatStyleRenderer
    End Class

    Public Class FlatRowHeaderRenderer
        Inherits BaseHeaderFlatStyleRenderer
    End Class

    Public Class FlatColumnFooterRenderer
        Inherits BaseHeaderFlatStyleRenderer
    End Class

    Public Class FlatCornerHeaderRenderer
        Inherits BaseHeaderFlatStyleRenderer
        ''' <summary>
        ''' ActiveMouseOverForeColor, NormalTriangleColor and TriangleSize are only stored; no
        ''' corner triangle is drawn here, unlike Spread.
        ''' </summary>
        Public Property ActiveMouseOverForeColor As Color
        Public Property GridLineColor As Color
            Get
                Return GridLineNormalColor
            End Get
            Set(value As Color)
                GridLineNormalColor = value
            End Set
        End Property
        Public Property NormalTriangleColor As Color
        Public Property TriangleSize As Integer
    End Class
End Namespace
