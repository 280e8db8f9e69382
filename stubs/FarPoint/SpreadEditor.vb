' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: in-place editing of a cell (text box, list, check box) and the drop-down sub-editor (ISubEditor) of a text cell.
Imports FarPoint.Win.Spread.CellType

Namespace FarPoint.Win.Spread
    ''' <summary>A text box that keeps Tab, Enter, Escape and the up and down arrows for the cell editor.</summary>
    Friend Class EditorTextBox
        Inherits TextBox
        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Tab, Keys.Enter, Keys.Escape, Keys.Up, Keys.Down : Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function
    End Class

    ''' <summary>
    ''' The editor open on one cell of a spread. What is typed is parsed by the cell type and written
    ''' through the sheet (the bound item's DataField property, or the data model's SetValue, which raises
    ''' Changed). Enter, Tab or leaving the editor commits; Escape cancels.
    ''' </summary>
    Friend Class CellEditing
        Private ReadOnly spread As FpSpread
        Private sheet As SheetView
        Private row, column As Integer
        Private editor As Control
        Private popup As Form
        Private subEditor As ISubEditor
        Private subEditorHome As Control
        Private subEditorVisible As Boolean

        Friend Sub New(spread As FpSpread)
            Me.spread = spread
        End Sub

        Friend ReadOnly Property active As Boolean
            Get
                Return editor IsNot Nothing
            End Get
        End Property

        ''' <summary>Opens the editor on an unlocked cell; typed is the key that started it (Nothing keeps the cell's text). A check box toggles instead, a text cell with a sub-editor shows that.</summary>
        Friend Sub start(s As SheetView, r As Integer, c As Integer, typed As String)
            If active OrElse popup IsNot Nothing Then Return
            If r < 0 OrElse c < 0 OrElse r >= s.RowCount OrElse c >= s.ColumnCount OrElse s.dataArea.lockedForEdit(r, c) Then Return
            Dim ct = s.dataArea.cellTypeOf(r, c)
            Dim value = s.getCellValue(r, c)
            Dim text = TryCast(ct, TextCellType)
            If text IsNot Nothing AndAlso text.SubEditor IsNot Nothing Then
                showSubEditor(s, r, c)
                Return
            End If
            If TypeOf ct Is CheckBoxCellType Then
                Dim checked As Boolean
                Try
                    checked = value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso CBool(value)
                Catch ex As InvalidCastException
                End Try
                write(s, r, c, Not checked)
                Return
            End If
            sheet = s : row = r : column = c
            Dim combo = TryCast(ct, ComboBoxCellType)
            If combo IsNot Nothing Then
                Dim list As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                list.Items.AddRange(combo.Items)
                list.SelectedIndex = Math.Min(combo.indexOf(value), list.Items.Count - 1)
                editor = list
            Else
                Dim box As New EditorTextBox With {.BorderStyle = BorderStyle.None, .Text = If(typed, editText(ct, value))}
                box.SelectionStart = box.TextLength
                editor = box
            End If
            Dim a = s.dataArea.appearanceOf(r, c, 1)
            Dim f = If(a.Font, spread.Font)
            editor.Font = If(s.ZoomFactor = 1, f, New Font(f.FontFamily, Math.Max(1, f.SizeInPoints * s.ZoomFactor), f.Style, GraphicsUnit.Point))
            If TypeOf editor Is TextBox Then DirectCast(editor, TextBox).TextAlign = If(a.HorizontalAlignment = CellHorizontalAlignment.Right, HorizontalAlignment.Right, HorizontalAlignment.Left)
            Dim cell = spread.GetCellRectangle(0, 0, r, c)
            editor.Bounds = New Rectangle(cell.X + 1, cell.Y + 1, Math.Max(1, cell.Width - 2), Math.Max(1, cell.Height - 2))
            AddHandler editor.KeyDown, AddressOf editorKeyDown
            AddHandler editor.LostFocus, AddressOf editorLostFocus
            spread.Controls.Add(editor)
            editor.BringToFront()
            editor.Focus()
        End Sub

        ''' <summary>The text the editor starts with: a number plainly (a percentage times 100 with its sign), else the cell's text.</summary>
        Private Shared Function editText(ct As ICellType, value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Dim number = TryCast(ct, NumberCellTypeBase)
            If number IsNot Nothing AndAlso IsNumeric(value) AndAlso Not TypeOf value Is String Then
                Dim d = Convert.ToDouble(value)
                If TypeOf ct Is PercentCellType Then Return (d * 100).ToString("0.##########", number.editCulture) & number.editCulture.NumberFormat.PercentSymbol
                Return d.ToString("0.##########", number.editCulture)
            End If
            If TypeOf ct Is DateTimeCellType Then Return ct.Format(value)
            Return Convert.ToString(value, Globalization.CultureInfo.CurrentCulture)
        End Function

        ''' <summary>The typed text as the cell type reads it: numbers in the cell type's culture (a percentage divided by 100), dates, else the text; empty text clears the cell.</summary>
        Private Shared Function parse(ct As ICellType, text As String, ByRef value As Object) As Boolean
            value = Nothing
            If String.IsNullOrWhiteSpace(text) Then Return True
            Dim number = TryCast(ct, NumberCellTypeBase)
            If number IsNot Nothing Then
                Dim isPercent = TypeOf ct Is PercentCellType
                Dim t = If(isPercent, text.Replace(number.editCulture.NumberFormat.PercentSymbol, ""), text).Trim()
                Dim d As Double
                If Not Double.TryParse(t, Globalization.NumberStyles.Any, number.editCulture, d) Then Return False
                value = Math.Max(number.MinimumValue, Math.Min(number.MaximumValue, If(isPercent, d / 100, d)))
                Return True
            End If
            If TypeOf ct Is DateTimeCellType Then
                Dim d As Date
                If Not Date.TryParse(text, d) Then Return False
                value = d
                Return True
            End If
            value = text
            Return True
        End Function

        ''' <summary>Writes the editor's value to the cell and closes it; a value the cell refuses leaves the cell as it was.</summary>
        Friend Sub commit()
            If Not active Then Return
            Dim ct = sheet.dataArea.cellTypeOf(row, column)
            Dim value As Object = Nothing
            Dim ok As Boolean
            Dim combo = TryCast(ct, ComboBoxCellType)
            If combo IsNot Nothing Then
                Dim i = DirectCast(editor, ComboBox).SelectedIndex
                value = combo.valueOf(i)
                ok = i >= 0
            Else
                ok = parse(ct, editor.Text, value)
            End If
            Dim s = sheet, r = row, c = column
            close()
            If ok Then write(s, r, c, value)
        End Sub

        Friend Sub cancel()
            If active Then close()
        End Sub

        Private Sub write(s As SheetView, r As Integer, c As Integer, value As Object)
            Try
                s.dataArea.setValue(r, c, value)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
            End Try
            spread.Invalidate()
        End Sub

        Private Sub close()
            Dim e = editor
            editor = Nothing
            RemoveHandler e.KeyDown, AddressOf editorKeyDown
            RemoveHandler e.LostFocus, AddressOf editorLostFocus
            If e.Focused Then spread.Focus()
            spread.Controls.Remove(e)
            e.Dispose()
        End Sub

        Private Sub editorKeyDown(sender As Object, e As KeyEventArgs)
            Dim s = sheet
            Select Case e.KeyCode
                Case Keys.Enter : commit() : spread.moveBy(s, If(e.Shift, -1, 1), 0)
                Case Keys.Tab : commit() : spread.moveBy(s, 0, If(e.Shift, -1, 1))
                Case Keys.Escape : cancel()
                Case Keys.Up, Keys.Down
                    If Not TypeOf sender Is TextBox Then Return
                    commit() : spread.moveBy(s, If(e.KeyCode = Keys.Up, -1, 1), 0)
                Case Else : Return
            End Select
            e.Handled = True
            e.SuppressKeyPress = True
        End Sub

        Private Sub editorLostFocus(sender As Object, e As EventArgs)
            commit()
        End Sub

        ''' <summary>Shows the cell type's sub-editor control in a pop-up at GetLocation (below the cell when that gives no point), loaded with SetValue; ValueChanged writes GetValue to the cell, CloseUp or leaving the pop-up closes it.</summary>
        Friend Sub showSubEditor(s As SheetView, r As Integer, c As Integer)
            If popup IsNot Nothing OrElse r < 0 OrElse c < 0 OrElse r >= s.RowCount OrElse c >= s.ColumnCount Then Return
            Dim t = TryCast(s.dataArea.cellTypeOf(r, c), TextCellType)
            If t Is Nothing OrElse t.SubEditor Is Nothing OrElse s.dataArea.lockedForEdit(r, c) Then Return
            commit()
            sheet = s : row = r : column = c
            subEditor = t.SubEditor
            subEditor.SetValue(s.getCellValue(r, c))
            Dim control = subEditor.GetSubEditorControl()
            subEditorHome = control.Parent
            subEditorVisible = control.Visible
            popup = New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual}
            popup.ClientSize = subEditor.GetPreferredSize()
            control.Location = Point.Empty
            popup.Controls.Add(control)
            control.Visible = True
            Dim cell = spread.RectangleToScreen(spread.GetCellRectangle(0, 0, r, c))
            Dim at = subEditor.GetLocation(cell)
            popup.Location = If(at.IsEmpty, New Point(cell.Left, cell.Bottom), at)
            AddHandler subEditor.ValueChanged, AddressOf subEditorValueChanged
            AddHandler subEditor.CloseUp, AddressOf subEditorCloseUp
            AddHandler popup.Deactivate, AddressOf subEditorCloseUp
            popup.Show(spread.FindForm())
            control.Focus()
        End Sub

        Private Sub subEditorValueChanged(sender As Object, e As EventArgs)
            Dim value = subEditor.GetValue()
            If value IsNot Nothing Then write(sheet, row, column, value)
            spread.Invalidate()
        End Sub

        Private Sub subEditorCloseUp(sender As Object, e As EventArgs)
            If popup Is Nothing Then Return
            Dim p = popup
            popup = Nothing
            RemoveHandler subEditor.ValueChanged, AddressOf subEditorValueChanged
            RemoveHandler subEditor.CloseUp, AddressOf subEditorCloseUp
            RemoveHandler p.Deactivate, AddressOf subEditorCloseUp
            Dim control = subEditor.GetSubEditorControl()
            p.Controls.Remove(control)
            If subEditorHome IsNot Nothing Then subEditorHome.Controls.Add(control)
            control.Visible = subEditorVisible
            subEditor = Nothing
            p.Close()
            p.Dispose()
            spread.Focus()
            spread.Invalidate()
        End Sub
    End Class
End Namespace
