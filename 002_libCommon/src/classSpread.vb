' Spread cell types for the worksheet grids: a numeric currency cell that draws and sizes itself
' through shared measurement helpers, a combo box cell sized to fit its items, and a text cell
' that holds worksheet cell objects. The text cell unwraps each cell object to its stored value
' for painting, sizing and editing. It also marks a warning-icon area in the top-left corner as a
' hot spot with its own cursor. Editing events are raised on the text cell before Spread itself is
' told.
Imports C1.Win.C1Input
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

''' <summary>
''' This class enhances the behaviour of the standard Spread CurrencyCellType
''' </summary>
Public Class classNumericCellType
	Inherits CurrencyCellType

	Private _useDecimals As superState
	''' <summary>
	''' Culture, value type, format settings and decimals are fixed at construction and passed
	''' unchanged to every paint and size call below.
	''' </summary>
	Dim cultureInfo As Globalization.CultureInfo
	Dim wsValueType As enumWsValueType
	Dim wsFormatSettings As enumWsFormatSettings
	Dim decimals As Double

	Public Sub New(cultureInfo As Globalization.CultureInfo, wsValueType As enumWsValueType, decimals As Double, Optional wsFormatSettings As enumWsFormatSettings = enumWsFormatSettings.none)

		Me.cultureInfo = cultureInfo
		Me.wsValueType = wsValueType
		Me.wsFormatSettings = wsFormatSettings
		Me.decimals = decimals

		' Gives the inherited currency formatting the same culture as the custom painting, because
		' Format is left to the base type.
		SetCurrentCulture(cultureInfo)

	End Sub

	Public Overrides Sub PaintCell(ByVal g As System.Drawing.Graphics, ByVal r As System.Drawing.Rectangle, ByVal appearance As Appearance, ByVal value As Object, ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single)

		' Measurements are rebuilt on every paint from the current graphics, rectangle, value,
		' selection and lock state, so nothing is cached between cells.
		Dim cellMeasurements As New classNumericCellMeasurements(g, r, value, appearance, isSelected, isLocked, zoomFactor, cultureInfo, wsValueType, wsFormatSettings, decimals)

		' The whole rectangle is filled first because the base PaintCell is never called, and
		' nothing else clears the cell before the content is drawn.
		Using backBrush As New SolidBrush(cellMeasurements.backcolor)
			g.FillRectangle(backBrush, r)
		End Using

		classNumericCellMeasurements.paint(g, r, cellMeasurements)

	End Sub

	Public Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, ByVal size As System.Drawing.Size, ByVal appearance As Appearance, ByVal value As Object, ByVal zoomFactor As Single) As System.Drawing.Size
		' Sizing goes through the same settings as painting, so auto-fit widths match the text
		' that is actually drawn.
		GetPreferredSize = moduleWbGeneral.getPreferredSize(g, value, appearance, zoomFactor, cultureInfo, wsValueType, decimals, False, True, wsFormatSettings)
	End Function

	Public Overrides Function Format(obj As Object) As String
		Format = MyBase.Format(obj)
	End Function


End Class

Public Class eRenderer
	Implements IEnhancedRenderer

	Public Sub New()
	End Sub

	Public Sub PaintCell(g As Drawing.Graphics, r As Drawing.Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single, extraRendererSettings As ExtraRendererSettings) Implements IEnhancedRenderer.PaintCell
	End Sub

	Public Sub PaintCell(g As Drawing.Graphics, r As Drawing.Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements IEnhancedRenderer.PaintCell
	End Sub

	Public Function GetPreferredSize(g As Drawing.Graphics, size As Drawing.Size, appearance As Appearance, value As Object, zoomFactor As Single, extraRendererSettings As ExtraRendererSettings) As Drawing.Size Implements IEnhancedRenderer.GetPreferredSize
	End Function

	Public Function GetPreferredSize(g As Drawing.Graphics, size As Drawing.Size, appearance As Appearance, value As Object, zoomFactor As Single) As Drawing.Size Implements IEnhancedRenderer.GetPreferredSize
	End Function

	Public Function CanOverflow() As Boolean Implements IEnhancedRenderer.CanOverflow
	End Function

	Public Function CanBeOverflown() As Boolean Implements IEnhancedRenderer.CanBeOverflown
	End Function

End Class


''' <summary>
''' This class enhances the behaviour of the standard Spread ComboBoxCellType
''' </summary>
Public Class classComboBoxCellType
	Inherits ComboBoxCellType

	Private _tag As Object
	Public Property tag() As Object
		Set(ByVal value As Object)
			_tag = value
		End Set
		Get
			tag = _tag
		End Get
	End Property

	Public Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, ByVal size As System.Drawing.Size, ByVal appearance As Appearance, ByVal value As Object, ByVal zoomFactor As Single) As System.Drawing.Size

		Dim buttonWidth As Integer
		' The drop-down button width is stored in twips and converted to pixels here, so it can be
		' added to the measured text width.
		buttonWidth = moduleSysGraphics.twipsToPixels(defaultDropDownButtonWidth)

		Dim size1 As New Size

		Dim font1 As Font = moduleSysGeneral.getZoomFont(appearance.font, zoomFactor)

		' Text is measured with the zoomed font and combined with sizeMax. With no items, size1
		' stays empty and the result is only button width plus padding.
		For Each s As String In Me.Items
			size1 = sizeMax(size1, measureTextSize(s, g, font1))
		Next

		size1.Width = size1.Width + (buttonWidth + appearance.CellPadding.Horizontal)
		size1.Height = size1.Height + appearance.CellPadding.Vertical

		' The total is scaled by the reciprocal of the zoom, so the returned size is expressed at
		' zoom 1.
		GetPreferredSize = zoomSize(size1, 1 / zoomFactor)
	End Function

End Class

''' <summary>
''' This class enhances the behaviour of the standard Spread TextCellType
''' </summary>
Public Class classWsTextCellType
	Inherits TextCellType
	Implements ICellType
	Implements IModifiedSupport

	''' <summary>
	''' One editor instance is created per cell type. Its Modified flag backs IsModified, and it is
	''' the sender of both editing events.
	''' </summary>
	Dim editControl As classNumericEdit
	''' <summary>
	''' Set by SetEditorValue; it is Nothing when the value being edited is not a worksheet cell.
	''' </summary>
	Public wsCell As classWsCell
	Dim reserved As Boolean

	Public Event EditingStopped(ByVal sender As Object, ByVal e As System.EventArgs)
	Public Event EditingCancelled(ByVal sender As Object, ByVal e As System.EventArgs)

	Public Sub New()
		editControl = New classNumericEdit
		initializeEditor(editControl)
	End Sub

	Public Sub initializeEditor(ByVal ne As classNumericEdit)
		ne.AutoSize = False
		ne.BorderStyle = System.Windows.Forms.BorderStyle.None
		ne.VisibleButtons = DropDownControlButtonFlags.None
		ne.FormatType = FormatTypeEnum.CustomFormat
	End Sub

	''' <summary>
	''' A hit inside the warning icon returns this cell type, so Spread treats the point as reserved
	''' and shows the cursor from GetReservedCursor.
	''' </summary>
	Public Overrides Function IsReservedLocation(g As Drawing.Graphics, x As Integer, y As Integer, rc As Drawing.Rectangle, appearance As Appearance, value As Object, zoomFactor As Single) As Object
		Dim reservedControl As Object

		Dim cell As classWsCell = TryCast(value, classWsCell)
		If Not IsNothing(cell) AndAlso cell.hasWarning Then
			' The icon area starts at the cell's top-left corner and is sized like the worksheet's
			' iAlert. With a 16x16 icon at (100,50), the point (110,60) is reserved but (120,60)
			' is not.
			Dim r As New System.Drawing.Rectangle(rc.Location, cell.wsRow.worksheet.iAlert.Size)
			reserved = r.Contains(New System.Drawing.Point(x, y))
		Else
			reserved = False
		End If

		If reserved Then
			reservedControl = Me
		Else
			reservedControl = Nothing
		End If
		Return reservedControl

	End Function


	Public Overrides Function GetReservedCursor(o As Object) As Windows.Forms.Cursor
		Return moduleSysGeneral.cursorHandWarning
	End Function

	Public Overrides Sub StartEditing(e As EventArgs, selectAll As Boolean, autoClipboard As Boolean)
		MyBase.StartEditing(e, selectAll, autoClipboard)
	End Sub

	Public Overrides Sub CancelEditing()
		' Subscribers to the class event hear of the cancel before Spread's own EditingCanceled
		' notification is fired.
		RaiseEvent EditingCancelled(editControl, EventArgs.Empty)
		FireEditingCanceled()
	End Sub

	Public Overrides Function StopEditing() As Boolean
		RaiseEvent EditingStopped(editControl, EventArgs.Empty)
		FireEditingStopped()
		' Returns True unconditionally, so stopping an edit is not refused here.
		Return True
	End Function

	Public Overrides Sub SetEditorValue(value As Object)
		' If the value is not a worksheet cell, the editor keeps its previous value.
		wsCell = TryCast(value, classWsCell)
		If Not IsNothing(wsCell) Then
			editControl.Value = wsCell.cellValue
		End If
	End Sub

	Public Overrides Sub PaintCell(g As Drawing.Graphics, r As Drawing.Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)

		Dim cell As classWsCell = TryCast(value, classWsCell)
		If Not IsNothing(cell) Then
			' The stored value is painted, not the cell object, so the base text painting sees
			' plain data.
			value = cell.cellValue
		End If

		MyBase.PaintCell(g, r, appearance, value, isSelected, isLocked, zoomFactor)
	End Sub

	''' <summary>
	''' The text comes from the cell's dominant axis. wsCell is dereferenced at once, so it must not
	''' be Nothing.
	''' </summary>
	Public Overloads Function Format(wsCell As classWsCell, Optional bodyOnly As Boolean = False, Optional useDecimals As Boolean = False) As String
		Dim value = wsCell.cellValue
		Dim wsAxis As classWsAxis = wsCell.dominantWsAxis
		Format = wsAxis.format(value, bodyOnly, useDecimals)
	End Function

	Public Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, ByVal size As System.Drawing.Size, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal zoomFactor As Single) As System.Drawing.Size

		If IsNothing(TryCast(value, classWsCell)) Then
			' Values that are not worksheet cells are sized as they are.
			GetPreferredSize = MyBase.GetPreferredSize(g, size, appearance, value, zoomFactor)
		Else
			' Worksheet cells are sized by their stored value, as they are painted.
			GetPreferredSize = MyBase.GetPreferredSize(g, size, appearance, DirectCast(value, classWsCell).cellValue, zoomFactor)
		End If

	End Function

	Public Overrides Function Format(obj As Object) As String
		Format = MyBase.Format(obj)
	End Function

	Public Function IsModified(editor As Control) As Boolean Implements IModifiedSupport.IsModified
		' Reports the shared editor's own Modified flag, whatever editor control Spread passes in.
		IsModified = editControl.Modified
	End Function

End Class
