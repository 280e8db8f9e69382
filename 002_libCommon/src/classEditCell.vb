' Draws and edits numeric worksheet cells in a FarPoint Spread grid through a ComponentOne numeric
' editor, and defines two editor controls that flag text changed since focus entry.
' IsReservedLocation hit-tests the warning icon and stores the result in a flag that
' GetEditorControl reads on the next edit. SetEditorValue stores the classWsCell in a field and
' configures the single shared editor, so it must run before setEditorProperties or
' GetEditorValue, which use that field. GetEditorValue turns typed values on calculated axes into
' forced formulas or clears them, and PaintCell lays out each part of the value leftward from the
' cell's right edge.
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports C1.Win.C1Input
Public Class classWsDecimalCellType
    Inherits CurrencyCellType
    Implements IModifiedSupport
    ' Nested Types
    Public Delegate Sub EditingCancelledEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub EditingStoppedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    ' Events
    Public Event EditingCancelled As EditingCancelledEventHandler
    Public Event EditingStopped As EditingStoppedEventHandler
    ' Fields
    Private editControl As New classNumericEdit
    ''' <summary>
    ''' Set only by SetEditorValue; setEditorProperties and GetEditorValue use it without a null
    ''' check, so they need a prior SetEditorValue with a classWsCell.
    ''' </summary>
    Public wsCell As classWsCell

    ''' <summary>
    ''' Holds the result of the latest IsReservedLocation call until the next one.
    ''' </summary>
    Private reserved As Boolean
    ' Methods
    Public Sub New()
        initializeEditor(editControl)
    End Sub

    Public Sub initializeEditor(ne As classNumericEdit)

        ' These are defaults; setEditorProperties later replaces FormatType per axis value type.
        ne.AutoSize = False
        ne.BorderStyle = System.Windows.Forms.BorderStyle.None
        ne.VisibleButtons = DropDownControlButtonFlags.None
        ne.FormatType = FormatTypeEnum.GeneralNumber

    End Sub

    ''' <summary>
    ''' Stores whether the point lies on the warning icon box where PaintCell draws it.
    ''' GetEditorControl reads that flag, so a click on the icon gets the reserved cursor and opens
    ''' no editor.
    ''' </summary>
    Public Overrides Function IsReservedLocation(ByVal g As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal rc As System.Drawing.Rectangle, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal zoomFactor As Single) As Object

        ' This local shadows the wsCell field, so hit-testing never changes the cell being edited.
        Dim wsCell As classWsCell = TryCast(value, classWsCell)

        If Not IsNothing(wsCell) AndAlso wsCell.hasWarning Then
            Dim tabs As classWsAxis.classTabs = classWsAxis.classSizes.getTabs(wsCell)
            ' Same box PaintCell draws the icon in: left edge at rc.Right - alertTab, top at
            ' rc.Top + valueTab, icon size, clipped to the cell; with rc.Right 200 and alertTab 20
            ' it starts at x 180.
            Dim rectAlert As Rectangle = Rectangle.Intersect(rc,
                                                             New Rectangle(New Point(rc.Right - tabs.alertTab, rc.Top + tabs.valueTab),
                                                                           wsCell.wsRow.worksheet.iAlert.Size))
            reserved = rectAlert.Contains(New Point(x, y))
        Else
            reserved = False
        End If


        ' Any point off the icon, or a cell without a warning, gives Nothing.
        If reserved Then
            Return Me
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The argument is ignored; every reserved point gets the same cursor.
    ''' </summary>
    Public Overrides Function GetReservedCursor(ByVal o As Object) As Cursor
        Return cursorHandWarning
    End Function
    Public Overrides Sub StartEditing(ByVal e As EventArgs, ByVal selectAll As Boolean, ByVal autoClipboard As Boolean)
        MyBase.StartEditing(e, selectAll, autoClipboard)
    End Sub

    ''' <summary>
    ''' Listeners of EditingCancelled are told first, with the shared editor as sender, before the
    ''' base notification.
    ''' </summary>
    Public Overrides Sub CancelEditing()
        RaiseEvent EditingCancelled(editControl, EventArgs.Empty)
        MyBase.FireEditingCanceled()
    End Sub

    ''' <summary>
    ''' Always reports success; there is no validation step that can refuse to stop.
    ''' </summary>
    Public Overrides Function StopEditing() As Boolean
        RaiseEvent EditingStopped(editControl, EventArgs.Empty)
        MyBase.FireEditingStopped()
        Return True
    End Function

    Public Overrides Function GetEditorControl(ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal zoomFactor As Single) As Control

        If reserved Then
            Return Nothing
        Else

            editControl.BackColor = appearance.BackColor
            editControl.ForeColor = appearance.ForeColor
            Return editControl
        End If

    End Function

    ''' <summary>
    ''' The parent control is ignored; the editor is the same shared instance either way.
    ''' </summary>
    Public Overrides Function GetEditorControl(ByVal parent As Control, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal zoomFactor As Single) As Control
        Return GetEditorControl(appearance, zoomFactor)
    End Function

    Public Overrides Sub SetEditorValue(ByVal value As Object)
        ' A value that is not a classWsCell sets the field to Nothing and leaves the editor with
        ' the previous cell's value and settings.
        wsCell = TryCast(value, classWsCell)

        If Not IsNothing(wsCell) Then

            editControl.Value = wsCell.cellValue
            ' The font combines the axis font with the worksheet font and zoom, so the editor text
            ' matches the painted size.
            editControl.Font = wsCell.dominantWsAxis.wsFont.getFont(wsCell.dominantWsAxis.worksheet.font, wsCell.dominantWsAxis.worksheet.zoomFactor)
            Me.setEditorProperties()

        End If
    End Sub

    Public Sub setEditorProperties()

        editControl.SetCultureInfo(wsCell.dominantWsAxis.cultureInfo)

        ' Value types other than these three keep whatever FormatType the shared editor last had.
        Select Case wsCell.dominantWsAxis.wsValueType
            Case enumWsValueType.number
                editControl.FormatType = FormatTypeEnum.GeneralNumber
            Case enumWsValueType.currency
                editControl.FormatType = FormatTypeEnum.Currency
            Case enumWsValueType.percent
                editControl.FormatType = FormatTypeEnum.Percent
        End Select

        ' Left and Top are the fallbacks passed when the axis alignment gives no usable direction.
        editControl.TextAlign = getTextAlign(wsCell.dominantWsAxis.valueAlignment, HorizontalAlignment.Left)

        editControl.VerticalAlign = getVerticalAlignmentEnum(wsCell.dominantWsAxis.valueAlignment, VerticalAlignEnum.Top)

        ' With this set, clearing the editor yields DBNull, which GetEditorValue treats as a
        ' request to restore the axis formula.
        editControl.EmptyAsNull = True
    End Sub

    Public Overrides Function GetEditorValue() As Object
        Dim outVal As Object = editControl.Value

        ' Only cells on calculated axes get override handling; other values are returned
        ' unchanged.
        If wsCell.dominantWsAxis.isCalculated Then

            If IsDBNull(outVal) Then
                ' Empty input on a cell that is not forced changes nothing; on a forced cell it
                ' drops the forced value so the axis formula applies again.
                If wsCell.isForced Then
                    ' restore axis Formula on the cell
                    wsCell.isForced = False
                    wsCell.cell.Formula = Nothing
                    wsCell.wsRow.worksheet.addOrUpdate(wsCell)
                End If
            Else

                ' use enter value instead of cell formula
                wsCell.isForced = True
                ' The typed value becomes the cell value and, as text, its formula, and the
                ' worksheet is updated so the override is kept.
                wsCell.cellValue = outVal
                wsCell.cell.Formula = CStr(outVal)
                wsCell.wsRow.worksheet.addOrUpdate(wsCell)
            End If

        End If

        Return outVal
    End Function

    Public Overrides Sub PaintCell(ByVal g As System.Drawing.Graphics, ByVal r As System.Drawing.Rectangle, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal isSelected As Boolean, ByVal isLocked As Boolean, ByVal zoomFactor As Single)

        Dim wsCell As classWsCell = TryCast(value, classWsCell)

        ' Without a worksheet cell the base painter draws an empty cell.
        If IsNothing(wsCell) Then
            MyBase.PaintCell(g, r, appearance, Nothing, isSelected, isLocked, zoomFactor)
        Else

            Dim sizes As classWsAxis.classSizes = wsCell.getSizes
            ' Sizes are refreshed for the current value and zoom before any of the layout below
            ' uses them.
            classWsAxis.classSizes.setValues(sizes, wsCell.dominantWsAxis, wsCell.cellValue, zoomFactor)

            Dim tabs As classWsAxis.classTabs = classWsAxis.classSizes.getTabs(wsCell)
            Dim textFormatFlags As TextFormatFlags = getTextFormatFlagsFromAlignment(wsCell.dominantWsAxis.valueAlignment)

            Dim foreColor As Color
            Dim backColor As Color


            ' Selection colours win; otherwise axis colours are used only when set, falling back
            ' to the appearance.
            If isSelected Then
                foreColor = appearance.SelectionForeColor
                backColor = appearance.SelectionBackColor
            Else
                If wsCell.dominantWsAxis.forecolor.IsEmpty Then
                    foreColor = appearance.ForeColor
                Else
                    foreColor = wsCell.dominantWsAxis.forecolor
                End If

                If wsCell.dominantWsAxis.backcolor.IsEmpty Then
                    backColor = appearance.BackColor
                Else
                    backColor = wsCell.dominantWsAxis.backcolor
                End If
            End If

            ' Calculated values not overridden by the user get the locked fore colour, even when
            ' selected; forced values keep the normal colour.
            If wsCell.dominantWsAxis.isCalculated AndAlso Not wsCell.isForced Then
                foreColor = appearance.LockForeColor
            End If

            ' The background is filled first so icon, sign, lines and text are drawn over it.
            Using backBrush As New SolidBrush(backColor)
                g.FillRectangle(backBrush, r)
            End Using

            ' Every part shares this top edge; horizontal positions are tab distances measured
            ' back from r.Right.
            Dim top As Integer = r.Top + tabs.valueTab


            ' This must match the box tested in IsReservedLocation, or clicks would miss the drawn
            ' icon.
            If wsCell.hasWarning Then
                Dim rectAlert As Rectangle = Rectangle.Intersect(r,
                                                                 New Rectangle(New Point(r.Right - tabs.alertTab, top),
                                                                                       wsCell.wsRow.worksheet.iAlert.Size))

                g.DrawImageUnscaledAndClipped(wsCell.wsRow.worksheet.iAlert, rectAlert)
            End If


            If sizes.isSignVisible Then

                Dim signText As String
                Dim signRect As Rectangle

                ' The HAlignLeft bit of the culture's sign alignment picks the left sign and its
                ' tab; otherwise the right sign is drawn.
                If (getSignAlignment(wsCell.dominantWsAxis.cultureInfo, wsCell.dominantWsAxis.wsValueType, False) And enumAlignment.HAlignLeft) <> 0 Then
                    signText = sizes.leftSign
                    signRect = Rectangle.Intersect(r, New Rectangle(New Point(r.Right - tabs.leftSignTab, top),
                                                                               sizes.leftSignSize))
                Else
                    signText = sizes.rightSign
                    signRect = Rectangle.Intersect(r, New Rectangle(New Point(r.Right - tabs.rightSignTab, top),
                                                                                sizes.rightSignSize))
                End If

                TextRenderer.DrawText(g, signText, sizes.font, signRect, foreColor, textFormatFlags)



            End If

            If sizes.areLinesVisible Then

                Dim lineWidth As Integer = wsCell.dominantWsAxis.worksheet.zoomLinePenWidth

                Using pLines As New Pen(foreColor, lineWidth)

                    If wsCell.wsRow.lines.overlineCount > 0 Then

                        ' The line spans the body text width, clamped to the cell so it never
                        ' extends past either edge.
                        Dim x1 As Integer = Math.Max(r.Left, r.Right - tabs.bodyTab)
                        Dim x2 As Integer = Math.Min(r.Right, x1 + sizes.bodySize.Width)
                        ' Offset centres the pen on the tab: width 3 gives 1.5 rounded to 2, minus
                        ' 3 Mod 2, so 1; width 2 gives 1; width 1 gives 0.
                        Dim extraTabs As Integer = CInt(lineWidth / 2)
                        If lineWidth > 1 Then extraTabs -= (lineWidth Mod 2)
                        Dim yOverLine As Integer = r.Top + tabs.overLinesTab + extraTabs

                        ' Each further line is 2 * lineWidth lower, so width 2 draws at y, y+4,
                        ' y+8; lines outside the cell are skipped but still advance y.
                        For i As Integer = 1 To wsCell.wsRow.lines.overlineCount
                            If yOverLine >= r.Top AndAlso yOverLine <= r.Bottom Then
                                g.DrawLine(pLines, x1, yOverLine, x2, yOverLine)
                            End If
                            yOverLine += lineWidth * 2

                        Next

                    End If

                    ' Underlines follow the same spacing and clipping as overlines, starting from
                    ' underlinesTab.
                    If wsCell.wsRow.lines.underlineCount > 0 Then

                        Dim x1 As Integer = Math.Max(r.Left, r.Right - tabs.bodyTab)
                        Dim x2 As Integer = Math.Min(r.Right, x1 + sizes.bodySize.Width)
                        Dim extraTabs As Integer = CInt(lineWidth / 2)
                        If lineWidth > 1 Then extraTabs -= (lineWidth Mod 2)
                        Dim yUnderLine As Integer = r.Top + tabs.underlinesTab + extraTabs

                        For i As Integer = 1 To wsCell.wsRow.lines.underlineCount
                            If yUnderLine >= r.Top AndAlso yUnderLine <= r.Bottom Then
                                g.DrawLine(pLines, x1, yUnderLine, x2, yUnderLine)
                            End If
                            yUnderLine += lineWidth * 2

                        Next

                    End If

                End Using

            End If

            Dim bodyRect As Rectangle

            ' The body box is anchored bodyTab from the right edge and clipped to the cell.
            bodyRect = New Rectangle(New Point(r.Right - tabs.bodyTab, top), sizes.bodySize)

            bodyRect = Rectangle.Intersect(r, bodyRect)

            TextRenderer.DrawText(g, sizes.body, sizes.font, bodyRect, foreColor, textFormatFlags)

            If sizes.isNegative Then

                ' The location is tested bit by bit, so a culture can place a negative sign on the
                ' left, the right, or both.
                Dim negativeSignLocation As enumNegativeSignLocation = getNegativeSignLocation(wsCell.dominantWsAxis.cultureInfo, wsCell.dominantWsAxis.wsValueType)

                If (negativeSignLocation And enumNegativeSignLocation.left) <> 0 Then
                    Dim negativeRect As Rectangle = Rectangle.Intersect(r, New Rectangle(New Point(r.Right - tabs.leftNegativeSignTab, top),
                                                                                         sizes.leftNegativeSignSize))
                    TextRenderer.DrawText(g, sizes.leftNegativeSign, sizes.font, negativeRect, foreColor,
                                          textFormatFlags)
                End If

                If (negativeSignLocation And enumNegativeSignLocation.right) <> 0 Then
                    Dim negativeRect As Rectangle = Rectangle.Intersect(r, New Rectangle(New Point(r.Right - tabs.rightNegativeSignTab, top),
                                                                                         sizes.rightNegativeSignSize))

                    TextRenderer.DrawText(g, sizes.rightNegativeSign, sizes.font, negativeRect, foreColor, textFormatFlags)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Formats through the dominant axis; bodyOnly and useDecimals are passed on unchanged.
    ''' </summary>
    Public Overloads Function Format(wsCell As classWsCell, Optional bodyOnly As Boolean = False, Optional useDecimals As Boolean = False) As String
        Return wsCell.dominantWsAxis.format(wsCell.cellValue, bodyOnly, useDecimals)
    End Function

    Public Overrides Function GetPreferredSize(ByVal g As System.Drawing.Graphics, ByVal size As System.Drawing.Size, ByVal appearance As FarPoint.Win.Spread.Appearance, ByVal value As Object, ByVal zoomFactor As Single) As System.Drawing.Size

        Dim wsCell As classWsCell = TryCast(value, classWsCell)

        If IsNothing(wsCell) Then
            Return MyBase.GetPreferredSize(g, size, appearance, value, zoomFactor)
        Else

            ' Measures the full formatted text, signs included, rather than the body alone.
            Dim txt As String = wsCell.dominantWsAxis.format(wsCell.cellValue, False, False)
            Dim font As Font = wsCell.dominantWsAxis.wsFont.getFont(appearance.Font, wsCell.dominantWsAxis.worksheet.ws.ZoomFactor)
            ' The font and padding use the worksheet's own zoom factor, not the zoomFactor
            ' argument.
            Dim cellPadding As CellPadding = zoomCellPadding(appearance.CellPadding, wsCell.dominantWsAxis.worksheet.ws.ZoomFactor)

            Dim preferredSize As Size = measureTextSize(txt, g, font)

            preferredSize.Width += cellPadding.Horizontal
            preferredSize.Height += cellPadding.Vertical

            ' Scaling by 1 / zoom turns the zoomed measure back to unzoomed units; at zoom 2, a
            ' measured 120x30 becomes 60x15.
            Return zoomSize(preferredSize, 1 / wsCell.dominantWsAxis.worksheet.ws.ZoomFactor)

        End If

    End Function

    ''' <summary>
    ''' Used for values that are not worksheet cells; the overload above handles those.
    ''' </summary>
    Public Overrides Function Format(obj As Object) As String
        Return MyBase.Format(obj)
    End Function

    ''' <summary>
    ''' The editor argument is ignored; the answer always comes from the shared editor's Modified
    ''' flag.
    ''' </summary>
    Public Function IsModified(editor As Control) As Boolean Implements IModifiedSupport.IsModified

        Return editControl.Modified

    End Function


End Class
''' <summary>
''' Numeric editor whose Modified flag means the text differs from what it was when focus entered.
''' </summary>
Public Class classNumericEdit
    Inherits C1NumericEdit

    Private originalText As String
    Public Sub New()
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        MyBase.OnEnter(e)

        ' The snapshot is taken on each focus entry, so earlier edits never count as changes.
        originalText = Text
        Me.Modified = False

    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        ' Typing back to the original text clears Modified again.
        Me.Modified = (originalText <> Text)
    End Sub
    Protected Overrides Sub OnModifiedChanged(e As EventArgs)

        Dim myForm As Form = Me.FindForm

        ' When the form's active control has type FpSpread or a base type of it, the base handling
        ' is skipped and Modified is recomputed from the snapshot instead.
        If (IsNothing(myForm) OrElse IsNothing(myForm.ActiveControl) _
                  OrElse Not myForm.ActiveControl.GetType.IsAssignableFrom(GetType(FpSpread))) Then
            MyBase.OnModifiedChanged(e)
            Return
        End If

        Me.Modified = (originalText <> Text)

    End Sub

End Class

''' <summary>
''' Text editor with the same snapshot-based Modified tracking as classNumericEdit.
''' </summary>
Public Class classTextEdit
    Inherits C1TextBox

    Private originalText As String
    Public Sub New()
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        MyBase.OnEnter(e)

        ' Resets the change baseline each time the box gains focus.
        originalText = Text
        Me.Modified = False

    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        ' Modified reflects only a difference from the snapshot, not whether any key was pressed.
        Me.Modified = (originalText <> Text)
    End Sub
    Protected Overrides Sub OnModifiedChanged(e As EventArgs)

        Dim myForm As Form = Me.FindForm

        ' Same active-control test as in classNumericEdit; the base handler runs only outside that
        ' case.
        If (IsNothing(myForm) OrElse IsNothing(myForm.ActiveControl) _
                OrElse Not myForm.ActiveControl.GetType.IsAssignableFrom(GetType(FpSpread))) Then
            MyBase.OnModifiedChanged(e)
            Return
        End If

        Me.Modified = (originalText <> Text)

    End Sub

End Class
