' Helpers for FarPoint Spread sheets: applying an alignment to cells and rows, turning a mouse
' point into a sheet, row and column, switching how cell notes are shown, reading an R/C reference
' text into indexes, recognising calculation error values, formatting values as currency, percent
' or number text, measuring preferred cell sizes and assigning cursor images. formatWsValue is the
' central path: it sorts a value into error, Nothing or numeric handling, scales and rounds it by
' decimals under the module-level decimalsFormatting setting, and hands unlimited decimals to
' formatWsValueINF, which trims trailing zeros around the culture's sign pattern. getPreferredSize
' runs that same formatter and adds zoomed cell padding to the measured text. wsParseHeader and
' the header overload of getPreferredSize both lay out text through classParagraphLines.parse. The
' zoom-aware routines scale the font and padding by the zoom factor before drawing or measuring.
#Region "Imports"

Imports System.Text.RegularExpressions

Imports FarPoint.Win.Spread

#End Region

Partial Public Module moduleWbGeneral

#Region "Constants"

#Region "Spread"

    'Standard CellPadding

#End Region

#End Region

#Region "Subs and Functions"

#Region "General"

#Region "Appearance"

    ''' <summary>
    ''' Zet de appearance van een cell op basis van een alignment-waarde
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <param name="alignment"></param>
    Sub setCellAlignment(ByVal cell As Cell, ByVal alignment As enumAlignment)

        ' One combined enumAlignment value is split into its horizontal and vertical parts by two
        ' helpers, which are given HAlignLeft and VAlignBottom as their second arguments.
        cell.HorizontalAlignment = alignmentToHorizontalAlignment(alignment, enumAlignment.HAlignLeft)
        cell.VerticalAlignment = alignmentToVerticalAlignment(alignment, enumAlignment.VAlignBottom)

    End Sub

    ''' <summary>
    ''' Zet de appearance van een rij op basis van de alignment
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="alignment"></param>
    Sub setCellAlignment(ByVal row As Row, ByVal alignment As enumAlignment)

        ' Same split as the Cell overload with the same two second arguments, so a row and a cell
        ' given one alignment value get the same result.
        row.HorizontalAlignment = alignmentToHorizontalAlignment(alignment, enumAlignment.HAlignLeft)
        row.VerticalAlignment = alignmentToVerticalAlignment(alignment, enumAlignment.VAlignBottom)

    End Sub

#End Region

    ''' <summary>
    ''' Haalt van een x,y point op een wb scherm een celinfo op
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    Public Function getCellInfoFromPoint(ByVal wb As FpSpread, ByVal x As Integer, ByVal y As Integer) As classCellInfo

        ' The result object is created before the hit test, so the caller always gets an instance
        ' whose ws is the active sheet, even when the point hits nothing.
        getCellInfoFromPoint = New classCellInfo

        getCellInfoFromPoint.ws = wb.ActiveSheet

        Dim hti As New HitTestInformation()
        hti = wb.HitTest(x, y)

        'Bij een Nothing object, gebeurt er niets.
        If hti IsNot Nothing Then
            'set type
            getCellInfoFromPoint.HitTestType = hti.Type
            ' The hit type is recorded for every non-Nothing hit, but row and column are filled
            ' only for header and viewport hits; any other hit type leaves them at classCellInfo's
            ' own initial values.
            Select Case hti.Type
                Case HitTestType.ColumnHeader, HitTestType.RowHeader
                    'Header  Info
                    getCellInfoFromPoint.rowIndex = hti.HeaderInfo.Row
                    getCellInfoFromPoint.columnIndex = hti.HeaderInfo.Column
                Case HitTestType.Viewport
                    ' ViewportInfo
                    getCellInfoFromPoint.rowIndex = hti.ViewportInfo.Row
                    getCellInfoFromPoint.columnIndex = hti.ViewportInfo.Column
                Case HitTestType.TabStrip
                    'TabStripinfo
                    If hti.TabStripInfo.Sheet > -1 Then
                        ' A tab strip hit changes only the sheet, not the indexes; a negative tab
                        ' index is skipped, so ws stays the active sheet.
                        getCellInfoFromPoint.ws = wb.Sheets(hti.TabStripInfo.Sheet)
                    End If
            End Select
        End If

    End Function

    ''' <summary>
    ''' Triggered op een wb.MouseDown event, toggled een note style
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub wbToggleNoteStyle(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Used as a MouseDown handler, so sender is the spread control that raised the event and e
        ' holds the click point in its client coordinates.
        Dim wb As FpSpread = sender
        Dim hti As HitTestInformation = wb.HitTest(e.X, e.Y)
        ' Clicks on headers or outside any cell fail this test, so only cells inside the viewport
        ' with a row and column of 0 or more go on.
        If (hti.Type = HitTestType.Viewport) AndAlso (hti.ViewportInfo.Row > -1) AndAlso (hti.ViewportInfo.Column > -1) Then
            If wb.ActiveSheet.GetNote(hti.ViewportInfo.Row, hti.ViewportInfo.Column) IsNot Nothing Then
                ' The rectangle is asked for in the active row and column viewport, so it uses the
                ' same coordinates as e.X and e.Y for the part of the sheet under the click.
                Dim r As Rectangle = wb.GetCellRectangle(wb.GetActiveRowViewportIndex(), wb.GetActiveColumnViewportIndex(), hti.ViewportInfo.Row, hti.ViewportInfo.Column)
                ' The click zone is the 10×10 square in the cell's top-right corner; for a cell
                ' spanning x 100 to 180, Contains accepts x from 170 through 179 and y from Top
                ' through Top + 9.
                Dim noteClickRectangle As Rectangle = New Rectangle(r.Right - 10, r.Top, 10, 10)
                If noteClickRectangle.Contains(e.X, e.Y) Then
                    Dim Cell As Cell = wb.ActiveSheet.Cells(hti.ViewportInfo.Row, hti.ViewportInfo.Column)
                    ' PopupNote becomes StickyNote and every other style, Hidden included, becomes
                    ' PopupNote, so repeated clicks cycle between the two.
                    If Cell.NoteStyle = FarPoint.Win.Spread.NoteStyle.PopupNote Then
                        Cell.NoteStyle = FarPoint.Win.Spread.NoteStyle.StickyNote
                    Else
                        Cell.NoteStyle = FarPoint.Win.Spread.NoteStyle.PopupNote
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zet de noteStyle van alle cells met een note op StickyNote of op Hidden
    ''' </summary>
    ''' <param name="ws"></param>
    ''' <param name="show"></param>
    ''' <remarks></remarks>
    Public Sub wsShowNotes(ByVal ws As SheetView, ByVal show As Boolean)

        ' Every cell that holds a note gets StickyNote when show is True and Hidden when False;
        ' any earlier PopupNote setting is replaced either way.
        For Each cell As Cell In getCellsWithNotes(ws)
            If show Then
                cell.NoteStyle = NoteStyle.StickyNote
            Else
                cell.NoteStyle = NoteStyle.Hidden
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returneert een lijst van cells met een note
    ''' </summary>
    ''' <param name="ws"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCellsWithNotes(ByVal ws As SheetView) As List(Of Cell)
        ' Scans all RowCount × ColumnCount positions, so the cost grows with the sheet size; a
        ' sheet with no notes gives an empty list rather than Nothing.
        getCellsWithNotes = New List(Of Cell)
        For i As Integer = 0 To ws.RowCount - 1
            For k As Integer = 0 To ws.ColumnCount - 1
                If ws.GetNote(i, k) IsNot Nothing Then
                    getCellsWithNotes.Add(ws.Cells(i, k))
                End If
            Next
        Next

    End Function

#End Region

#Region "Worksheet"

    ''' <summary>
    ''' Reads a reference such as "R5C3" into rowIndex 5 and columnindex 3, with -1 standing for a
    ''' missing row or column number; both ByRef outputs may already be written when the result is
    ''' False, so they only mean something when it is True.
    ''' </summary>
    Public Function tryGetWsRowColumnIndex(ByRef rowIndex As Integer, ByRef columnindex As Integer, ByVal reference As String) As Boolean
        'R is row
        'C is kolom
        tryGetWsRowColumnIndex = True
        ' The trimmed, upper-cased text is cut into alternating runs of digits and non-digits,
        ' e.g. "r5c3" gives "R", "5", "C", "3"; a single run such as "R" alone fails at once.
        Dim matchCol As MatchCollection = Regex.Matches(reference.Trim.ToUpper, "\d+|\D+")
        If (matchCol.Count > 1) Then
            'Eerste match bevat R: Row index
            If (matchCol.Item(0).Value = "R") Then
                Dim j As Integer
                ' An R followed directly by C means the reference names no row, so rowIndex is -1
                ' and j points at the C token, the same position it gets after a parsed row
                ' number.
                If (matchCol.Item(1).Value = "C") Then
                    ' R[1]C vb R[1]C2 row heeft geen index: -1
                    j = 1
                    rowIndex = -1
                Else
                    ' A row number that parses leaves j at 2, the position of the token expected
                    ' to be C; a failed parse also writes 0 into rowIndex.
                    If Int32.TryParse(matchCol.Item(1).Value, rowIndex) Then
                        j = 2
                    Else
                        tryGetWsRowColumnIndex = False
                    End If
                End If

                If tryGetWsRowColumnIndex Then
                    ' With no token at position j the reference stops after the row number, e.g.
                    ' "R5" gives only two tokens and fails here.
                    If j > (matchCol.Count - 1) Then
                        tryGetWsRowColumnIndex = False
                    Else
                        ' When nothing follows the C token the column is -1, e.g. "R5C" yields row
                        ' 5 and column -1; the token at j itself is not compared with "C".
                        If (j + 1 > (matchCol.Count - 1)) Then
                            'Kolom index: -1
                            columnindex = -1
                        Else
                            ' Bvb Rrowidx[C[kolidx]]
                            If Not Int32.TryParse(matchCol.Item(j + 1).Value, columnindex) Then
                                tryGetWsRowColumnIndex = False
                            End If
                        End If
                    End If
                    ' The C is searched in the trimmed, upper-cased text that was split above.
                    Dim cIndex As Integer = reference.Trim.ToUpper.IndexOf("C")
                    ' A C that is the last character also means no column number: for "R5C" the C
                    ' sits at index 2 of a 3-character text, so columnindex is set to -1 again.
                    If cIndex > -1 Then
                        If cIndex < (reference.Trim.Length - 1) Then
                            ' When the C has text after it, the second token is parsed once more
                            ' as the row number and its result decides success.
                            If Not Int32.TryParse(matchCol.Item(1).Value, rowIndex) Then
                                tryGetWsRowColumnIndex = False
                            End If
                        Else
                            ' Bvb Rrowindex
                            columnindex = -1
                        End If
                    Else
                        ' Text that contains no C at all fails here, even if the earlier token
                        ' checks passed.
                        tryGetWsRowColumnIndex = False
                    End If
                End If
            Else
                tryGetWsRowColumnIndex = False
            End If
        Else
            tryGetWsRowColumnIndex = False
        End If

    End Function

#Region "Advanced values"

    ''' <summary>
    ''' Compares the exact runtime type with CalcError, so only CalcError instances count as errors;
    ''' Nothing is handled first because GetType cannot be called on it.
    ''' </summary>
    Public Function wsValueIsError(ByVal value As Object) As Boolean

        If IsNothing(value) Then
            wsValueIsError = False
        Else
            wsValueIsError = Object.Equals(value.GetType, GetType(FarPoint.CalcEngine.CalcError))
        End If

    End Function

    Public Function wsValueIsNil(ByVal value As Object) As Boolean

        ' The shared Object.Equals accepts Nothing without throwing; only a value equal to
        ' CalcError.NotAvailable is shown as "nil" by formatWsValue and drawn by paintNil.
        wsValueIsNil = Object.Equals(value, FarPoint.CalcEngine.CalcError.NotAvailable)

    End Function

    ''' <summary>
    ''' Draws the literal text "nil" in the given rectangle with the appearance's font, colors and
    ''' text flags, scaled to the zoom factor.
    ''' </summary>
    Public Sub paintNil(ByVal g As Graphics, ByVal r As Rectangle, ByVal appearance As Appearance, ByVal zoomFactor As Single)

        ' At zoom 1 the font is kept; otherwise a new font is built at Size × zoomFactor, e.g. 10
        ' at zoom 1.5 becomes 15, and assigned to appearance.Font.
        If zoomFactor <> 1.0F Then
            appearance.Font = New Font(appearance.Font.FontFamily, appearance.Font.Size * zoomFactor, appearance.Font.Style)
        End If

        'Draw text
        Dim textFormFlags As TextFormatFlags = getTextFormatFlagsFromAppearance(appearance)
        ' The default value padding, given in twips, is converted to pixels and scaled by the zoom
        ' before the rectangle is shrunk, so the text keeps the same inset at every zoom level.
        r = padCellRectangle(r, zoomCellPadding(twipsToPixels(defaultValueCellPaddingInTwips), zoomFactor))
        TextRenderer.DrawText(g, "nil", appearance.Font, r, appearance.ForeColor, appearance.BackColor, textFormFlags)

    End Sub

#End Region

#End Region

#Region "Enums"

    ''' <summary>
    ''' Maakt van een enum met attributes een classcombobox type
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns></returns>
    Public Function getComboCellTypeFromEnum(ByVal t As Type) As classComboBoxCellType
        ' Enum entries are sorted by enumAttributes' own ordering; titles become the visible items
        ' and values, as strings, the item data at the same index, and EditorValue ItemData makes
        ' the cell take the item data rather than the title. An enum with no entries gives
        ' zero-length arrays.
        getComboCellTypeFromEnum = New classComboBoxCellType
        Dim list As List(Of enumAttributes) = getEnumAttributesList(t)
        list.Sort()
        Dim array(list.Count - 1) As String
        Dim arrayItemData(list.Count - 1) As String
        For i As Integer = 0 To list.Count - 1
            array(i) = list(i).title
            arrayItemData(i) = list(i).value.ToString
        Next
        getComboCellTypeFromEnum.Items = array
        getComboCellTypeFromEnum.ItemData = arrayItemData
        getComboCellTypeFromEnum.EditorValue = CellType.EditorValue.ItemData
    End Function

#End Region

#Region "Graphics"

    Public Function wsParseHeader(ByRef g As Graphics, ByRef paragraphLines As classParagraphLines,
                                   ByVal text As String, ByVal rCell As Rectangle, ByVal appearance As Appearance,
                                   ByVal zoomfactor As Single) As Rectangle

        'Appearance en padding staat voor binnen de cell
        Dim cellPadding As CellPadding = zoomCellPadding(appearance.CellPadding, zoomfactor)

        'Font
        If zoomfactor <> 1.0F Then
            ' The zoomed font uses SizeInPoints × zoomfactor and replaces appearance.Font, so the
            ' parse below measures with the zoomed font.
            appearance.Font = New Font(appearance.Font.FontFamily, appearance.Font.SizeInPoints * zoomfactor, appearance.Font.Style)
        End If

        'Alignment
        Dim al As enumAlignment = alignmentFromAppearance(appearance, enumAlignment.bottomLeft)

        'Bepaal rText
        Dim rText As New Rectangle(rCell.Left + cellPadding.Left, rCell.Top + cellPadding.Top, rCell.Width - cellPadding.Horizontal, rCell.Height - cellPadding.Vertical)

        'parse de text
        paragraphLines.parse(g, appearance.Font, text, 0, rText.Width)
        ' The text rectangle is the cell minus zoomed padding, e.g. cell (0, 0, 100, 40) with left
        ' and right 2 and top and bottom 1 gives (2, 1, 96, 38); lines are wrapped to its width,
        ' and a rectangle of the parsed size at the origin is then passed to placeRectInRect with
        ' the alignment.
        Dim rHeader As Rectangle = New Rectangle(New Point(0, 0), paragraphLines.size)
        placeRectInRect(rHeader, rText, al, True, True)

        ' The returned rectangle is what the caller uses to place the header text; paragraphLines
        ' keeps the parsed lines for drawing.
        Return rHeader

    End Function


#End Region

#Region "Value"

    ''' <summary>
    ''' Formats a worksheet value.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="wsValueType"> </param>
    ''' <param name="cultureInfo"></param>
    ''' <param name="decimals"></param>
    ''' <param name="absoluteValue"></param>
    ''' <param name="forceNegative"></param>
    ''' <param name="wsFormatSettings"></param>
    ''' <param name="forceCurrencySign">Eventueel het teken toch forceren bij percent- of nummerwaarde</param>
    Public Function formatWsValue(ByVal value As Object, ByVal wsValueType As enumWsValueType, ByVal cultureInfo As Globalization.CultureInfo,
                                 Optional ByVal decimals As Double = 0.0, Optional ByVal absoluteValue As Boolean = False, Optional ByVal forceNegative As Boolean = False,
                                 Optional ByVal wsFormatSettings As enumWsFormatSettings = enumWsFormatSettings.none, Optional ByVal forceCurrencySign As Boolean = False) As String

        ' Branches that assign nothing, such as a hidden error value or a hidden zero with a
        ' hidden sign, return Nothing.
        formatWsValue = Nothing

        ' Three cases in order: calculation errors, Nothing, and everything else, which is then
        ' handled by value type.
        If wsValueIsError(value) Then
            'Foutwaarde

            If wsValueIsNil(value) Then
                ' The nil check runs before the hideErrorValue test, so NotAvailable is shown as
                ' "nil" even when error values are hidden.
                formatWsValue = "nil"
            Else
                If (wsFormatSettings And enumWsFormatSettings.hideErrorValue) = 0 Then
                    formatWsValue = value.ToString
                End If
            End If

            ' Unless hideNullSign or hideSign is set, the type's sign is put on the side that
            ' getSignAlignment names; when the error text was hidden the & operator treats Nothing
            ' as empty, so only the sign remains.
            If (wsFormatSettings And (enumWsFormatSettings.hideNullSign Or enumWsFormatSettings.hideSign)) = 0 Then
                If (getSignAlignment(cultureInfo, wsValueType, False) = enumAlignment.HAlignLeft) Then
                    formatWsValue = getSign(cultureInfo, wsValueType, False) & formatWsValue
                Else
                    formatWsValue = formatWsValue & getSign(cultureInfo, wsValueType, False)
                End If
            End If

        ElseIf IsNothing(value) Then
            'Nullwaarde

            If (wsFormatSettings And enumWsFormatSettings.hideNullSign) = 0 Then
                ' With no value to place it beside, either alignment gives the sign alone.
                If (getSignAlignment(cultureInfo, wsValueType, False) = enumAlignment.HAlignLeft) Then
                    formatWsValue = getSign(cultureInfo, wsValueType, False)
                Else
                    formatWsValue = getSign(cultureInfo, wsValueType, False)
                End If
            Else
                formatWsValue = Nothing
            End If

        Else
            'Numerieke waarde

            Select Case wsValueType

                ' Decimal.TryParse works on the value's text; a value that does not parse leaves
                ' currency at 0, so it then takes the zero path below.
                Case enumWsValueType.currency
                    Dim currency As Decimal
                    Decimal.TryParse(value, currency)

                    ' absoluteValue turns negatives positive and forceNegative turns non-negatives
                    ' negative, e.g. -5 with absoluteValue gives 5 and 5 with forceNegative gives
                    ' -5; zero stays zero.
                    If currency < 0 Then
                        If absoluteValue Then currency = -currency
                    ElseIf forceNegative Then
                        currency = -currency
                    End If

                    ' A zero under hideZeroValue is replaced by the sign alone, or by nothing when
                    ' hideZeroSign or hideSign is also set; the flag tests count any non-zero bit
                    ' result as True.
                    If currency = 0 AndAlso (wsFormatSettings And enumWsFormatSettings.hideZeroValue) Then
                        If (wsFormatSettings And (enumWsFormatSettings.hideZeroSign Or enumWsFormatSettings.hideSign)) Then
                            'nothing
                        Else
                            formatWsValue = getSign(cultureInfo, wsValueType, False)
                        End If
                    Else
                        ' Positive infinity as decimals means keep every significant fraction
                        ' digit, which formatWsValueINF produces by trimming trailing zeros.
                        If decimals = Double.PositiveInfinity Then

                            'Unlimited decimals
                            formatWsValue = formatWsValueINF(currency, cultureInfo, wsValueType)

                        Else

                            'Limited decimals
                            Select Case decimalsFormatting
                                ' rounded scales by 10^decimals, rounds half to even and scales
                                ' back, e.g. 0.25 with 1 decimal gives 2.5, then 2, then 0.2; with
                                ' -2 decimals 1250 gives 12.5, then 12, then 1200.
                                Case enumDecimalsFormatting.rounded
                                    currency = CType(CType(currency, Double) * 10 ^ decimals, Decimal)
                                    currency = Math.Round(currency, 0, MidpointRounding.ToEven)
                                    currency = CType(CType(currency, Double) * 10 ^ (-decimals), Decimal)
                                ' shortened changes the value only for negative decimals and does
                                ' not scale back, e.g. 1250 with -2 decimals becomes 12, shown as
                                ' a count of hundreds; with 0 or more decimals the format string
                                ' alone limits the digits.
                                Case enumDecimalsFormatting.shortened
                                    If decimals < 0 Then
                                        currency = CType(CType(currency, Double) * 10 ^ decimals, Decimal)
                                        currency = Math.Round(currency, 0, MidpointRounding.ToEven)
                                    End If
                            End Select
                            If decimals >= 0 Then
                                ' decimals is turned into the format's precision, e.g. 2 gives
                                ' "{0:C2}"; negative decimals use C0 because the value was already
                                ' scaled above.
                                formatWsValue = String.Format(cultureInfo, "{0:C" & decimals.ToString & "}", currency)
                            Else
                                formatWsValue = String.Format(cultureInfo, "{0:C0}", currency)
                            End If

                        End If

                        If (wsFormatSettings And enumWsFormatSettings.hideSign) Then
                            ' hideSign removes the culture's currency symbol from the finished
                            ' text.
                            formatWsValue = formatWsValue.Replace(cultureInfo.NumberFormat.CurrencySymbol, "")
                        End If
                    End If

                Case enumWsValueType.percent
                    Dim percentage As Single
                    ' The value is parsed as a fraction, since the P format multiplies by 100:
                    ' 0.125 with 2 decimals is shown as 12.50 with the culture's percent symbol;
                    ' unparsable text gives 0.
                    Single.TryParse(value.ToString, percentage)

                    If percentage < 0 Then
                        If absoluteValue Then percentage = -percentage
                    ElseIf forceNegative Then
                        percentage = -percentage
                    End If

                    If percentage = 0 AndAlso (wsFormatSettings And enumWsFormatSettings.hideZeroValue) Then
                        ' Unlike the currency and number cases, only hideZeroSign suppresses the
                        ' sign for a hidden zero here.
                        If (wsFormatSettings And enumWsFormatSettings.hideZeroSign) Then
                            'nothing
                        Else
                            formatWsValue = getSign(cultureInfo, wsValueType, False)
                        End If
                    Else
                        If decimals = Double.PositiveInfinity Then

                            'Unlimited decimals
                            formatWsValue = formatWsValueINF(percentage, cultureInfo, wsValueType)

                        Else
                            'Limited decimals
                            Select Case decimalsFormatting
                                Case enumDecimalsFormatting.rounded
                                    ' Same scaling and half-to-even rounding as the currency case,
                                    ' but in Single, so the scaled value carries Single precision.
                                    percentage = CType(percentage * 10 ^ decimals, Single)
                                    percentage = CType(Math.Round(percentage, 0, MidpointRounding.ToEven), Single)
                                    percentage = CType(percentage * 10 ^ (-decimals), Single)
                                Case enumDecimalsFormatting.shortened
                                    If decimals < 0 Then
                                        percentage = CType(percentage * 10 ^ decimals, Single)
                                        percentage = CType(Math.Round(percentage, 0, MidpointRounding.ToEven), Single)
                                    End If
                            End Select
                            If decimals >= 0 Then
                                formatWsValue = String.Format(cultureInfo, "{0:P" & decimals.ToString & "}", percentage)
                            Else
                                formatWsValue = String.Format(cultureInfo, "{0:P0}", percentage)
                            End If

                        End If

                        ' The percent symbol is stripped only when hideSign is set and
                        ' forceCurrencySign is False; getPreferredSize passes True, so measured
                        ' text keeps the symbol.
                        If (wsFormatSettings And enumWsFormatSettings.hideSign) And Not forceCurrencySign Then
                            formatWsValue = formatWsValue.Replace(cultureInfo.NumberFormat.PercentSymbol, "")
                        End If
                    End If

                Case enumWsValueType.number
                    Dim decimalValue As Decimal
                    ' Same parse, sign and zero handling as the currency case, formatted with the
                    ' N format, which adds the culture's group separators.
                    Decimal.TryParse(value, decimalValue)

                    If decimalValue < 0 Then
                        If absoluteValue Then decimalValue = -decimalValue
                    ElseIf forceNegative Then
                        decimalValue = -decimalValue
                    End If

                    If decimalValue = 0 AndAlso (wsFormatSettings And enumWsFormatSettings.hideZeroValue) Then
                        If (wsFormatSettings And (enumWsFormatSettings.hideZeroSign Or enumWsFormatSettings.hideSign)) Then
                            'nothing
                        Else
                            formatWsValue = getSign(cultureInfo, wsValueType, False)
                        End If
                    Else
                        If decimals = Double.PositiveInfinity Then
                            formatWsValue = formatWsValueINF(decimalValue, cultureInfo, wsValueType)
                        Else
                            Select Case decimalsFormatting
                                Case enumDecimalsFormatting.rounded
                                    ' Decimal times Double yields Double, so each scaling step
                                    ' converts back to Decimal before rounding half to even.
                                    decimalValue = CType(decimalValue * 10 ^ decimals, Decimal)
                                    decimalValue = Math.Round(decimalValue, 0, MidpointRounding.ToEven)
                                    decimalValue = CType(decimalValue * 10 ^ (-decimals), Decimal)
                                Case enumDecimalsFormatting.shortened
                                    If decimals < 0 Then
                                        decimalValue = CType(decimalValue * 10 ^ decimals, Decimal)
                                        decimalValue = Math.Round(decimalValue, 0, MidpointRounding.ToEven)
                                    End If
                            End Select
                            If decimals >= 0 Then
                                formatWsValue = String.Format(cultureInfo, "{0:N" & decimals.ToString & "}", decimalValue)
                            Else
                                formatWsValue = String.Format(cultureInfo, "{0:N0}", decimalValue)
                            End If
                        End If

                        If (wsFormatSettings And enumWsFormatSettings.hideSign) Then
                            formatWsValue = formatWsValue.Replace(cultureInfo.NumberFormat.CurrencySymbol, "")
                        End If
                    End If

                Case enumWsValueType.text
                    ' Text and any other value type are returned as their string conversion,
                    ' without decimals, sign or hide settings.
                    formatWsValue = CStr(value)

                Case Else
                    formatWsValue = CStr(value)

            End Select

        End If


    End Function

    ''' <summary>
    ''' Formateert een single met decimals=Double.PositiveInfinity
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="cultureInfo"></param>
    ''' <param name="wsValueType"></param>
    ''' <returns></returns>
    Public Function formatWsValueINF(ByVal value As Single, ByVal cultureInfo As Globalization.CultureInfo, Optional ByVal wsValueType As enumWsValueType = enumWsValueType.currency) As String
        ' Formats with 29 fraction digits and then trims trailing zeros, so the text keeps exactly
        ' the fraction digits the value has; only the percent type is handled in this overload.
        Dim formattedValue As String = ""
        Dim suffixLength As Integer = 0
        Dim index As Integer
        Dim trimChar As Char()
        Select Case wsValueType
            Case enumWsValueType.percent
                ' The culture's separator string becomes a character array so TrimEnd can strip a
                ' separator left at the end of the slice.
                trimChar = cultureInfo.NumberFormat.PercentDecimalSeparator
                formattedValue = String.Format(cultureInfo, "{0:P29}", value)
                index = formattedValue.IndexOf(cultureInfo.NumberFormat.PercentDecimalSeparator)
                ' suffixLength counts the characters that follow the last digit in the culture's
                ' pattern, so the fraction slice below excludes them; patterns that put the symbol
                ' before the number need 0.
                If value >= 0 Then
                    Select Case cultureInfo.NumberFormat.PercentPositivePattern
                        Case 0
                            'n %
                            suffixLength = 1 + cultureInfo.NumberFormat.PercentSymbol.Length
                        Case 1
                            'n%
                            suffixLength = cultureInfo.NumberFormat.PercentSymbol.Length
                        Case 2
                            '%n
                            suffixLength = 0
                        Case 3
                            '% n
                            suffixLength = 0
                    End Select
                Else
                    Select Case cultureInfo.NumberFormat.PercentNegativePattern
                        Case 0
                            '-n %
                            suffixLength = 1 + cultureInfo.NumberFormat.PercentSymbol.Length
                        Case 1
                            '-n%
                            suffixLength = cultureInfo.NumberFormat.PercentSymbol.Length
                        Case 2
                            '-%n
                            suffixLength = 0
                        Case 3
                            '%-n
                            suffixLength = 0
                        Case 4
                            '%n-
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length
                        Case 5
                            'n-%
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length + cultureInfo.NumberFormat.PercentSymbol.Length
                        Case 6
                            'n%-
                            suffixLength = cultureInfo.NumberFormat.PercentSymbol.Length + cultureInfo.NumberFormat.NegativeSign.Length
                        Case 7
                            '-% n
                            suffixLength = 0
                        Case 8
                            'n %-
                            suffixLength = 1 + cultureInfo.NumberFormat.PercentSymbol.Length + cultureInfo.NumberFormat.NegativeSign.Length
                        Case 9
                            '% n-
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length
                        Case 10
                            '% -n
                            suffixLength = 0
                        Case 11
                            'n- %
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length + 1 + cultureInfo.NumberFormat.PercentSymbol.Length
                    End Select
                End If
        End Select
        ' Worked example for the percent overload with a pattern that ends in the symbol, so
        ' suffixLength is the symbol length: "12.500…0%" keeps the fraction digits between the
        ' separator and the suffix. Those digits "500…0" trim to "5", the "%" is added back, and
        ' the result is "12.5%".
        Dim ending As String = formattedValue.Substring(index + 1, formattedValue.Length - index - 1 - suffixLength).TrimEnd(CChar("0")).TrimEnd(trimChar)
        ' No fraction digits left means the separator is dropped too, e.g. a percent text of 50
        ' followed by 29 zeros and the symbol keeps only 50 and the symbol.
        If String.IsNullOrEmpty(ending) Then
            formattedValue = formattedValue.Substring(0, index) + formattedValue.Substring(formattedValue.Length - suffixLength)
        Else
            formattedValue = formattedValue.Substring(0, index + 1) + ending + formattedValue.Substring(formattedValue.Length - suffixLength)
        End If
        Return formattedValue
    End Function

    ''' <summary>
    ''' Decimal overload for the currency and number types, using C29 or N29 and the same trimming
    ''' of trailing zeros as the Single overload.
    ''' </summary>
    Public Function formatWsValueINF(ByVal value As Decimal, ByVal cultureInfo As Globalization.CultureInfo, Optional ByVal wsValueType As enumWsValueType = enumWsValueType.currency) As String
        Dim formattedValue As String = ""
        Dim suffixLength As Integer = 0
        Dim index As Integer
        Dim trimChar As Char()
        Select Case wsValueType
            Case enumWsValueType.currency
                trimChar = cultureInfo.NumberFormat.CurrencyDecimalSeparator
                formattedValue = String.Format(cultureInfo, "{0:C29}", value)
                index = formattedValue.IndexOf(cultureInfo.NumberFormat.CurrencyDecimalSeparator)
                ' Positive currency values only have a suffix when the symbol follows the number;
                ' negative patterns add closing brackets and trailing negative signs to the count.
                If value >= 0 Then
                    Select Case cultureInfo.NumberFormat.CurrencyPositivePattern
                        Case 0, 2
                            '$n, $ n
                            suffixLength = 0
                        Case 1
                            'n$
                            suffixLength = cultureInfo.NumberFormat.CurrencySymbol.Length
                        Case 3
                            'n $
                            suffixLength = 1 + cultureInfo.NumberFormat.CurrencySymbol.Length
                    End Select
                Else
                    Select Case cultureInfo.NumberFormat.CurrencyNegativePattern
                        Case 0
                            '($n)
                            suffixLength = 1
                        Case 1
                            '-$n
                            suffixLength = 0
                        Case 2
                            '$-n
                            suffixLength = 0
                        Case 3
                            '$n-
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length
                        Case 4
                            '(n$)
                            suffixLength = cultureInfo.NumberFormat.CurrencySymbol.Length + 1
                        Case 5
                            '-n$
                            suffixLength = cultureInfo.NumberFormat.CurrencySymbol.Length
                        Case 6
                            'n-$
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length + cultureInfo.NumberFormat.CurrencySymbol.Length
                        Case 7
                            'n$-
                            suffixLength = cultureInfo.NumberFormat.CurrencySymbol.Length + cultureInfo.NumberFormat.NegativeSign.Length
                        Case 8
                            '-n $
                            suffixLength = 1 + cultureInfo.NumberFormat.CurrencySymbol.Length
                        Case 9
                            '-$ n
                            suffixLength = 0
                        Case 10
                            'n $-
                            suffixLength = 1 + cultureInfo.NumberFormat.CurrencySymbol.Length + cultureInfo.NumberFormat.NegativeSign.Length
                        Case 11
                            '$ n-
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length
                        Case 12
                            '$ -n
                            suffixLength = 0
                        Case 13
                            'n- $
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length + 1 + cultureInfo.NumberFormat.CurrencySymbol.Length
                        Case 14
                            '($ n)
                            suffixLength = 1
                        Case 15
                            '(n $)
                            suffixLength = 1 + cultureInfo.NumberFormat.CurrencySymbol.Length + 1
                    End Select
                End If
            Case enumWsValueType.number
                trimChar = cultureInfo.NumberFormat.NumberDecimalSeparator
                formattedValue = String.Format(cultureInfo, "{0:N29}", value)
                index = formattedValue.IndexOf(cultureInfo.NumberFormat.NumberDecimalSeparator)
                ' Positive numbers keep suffixLength 0 because the N format puts nothing after the
                ' digits; only negative patterns can end in a bracket or sign.
                If value < 0 Then
                    Select Case cultureInfo.NumberFormat.NumberNegativePattern
                        Case 0
                            '(n)
                            suffixLength = 1
                        Case 1
                            '-n
                            suffixLength = 0
                        Case 2
                            '- n
                            suffixLength = 0
                        Case 3
                            'n-
                            suffixLength = cultureInfo.NumberFormat.NegativeSign.Length
                        Case 4
                            'n -
                            suffixLength = 1 + cultureInfo.NumberFormat.NegativeSign.Length
                    End Select
                End If
        End Select
        ' The slice runs from just after the decimal separator up to the suffix that suffixLength
        ' measured, and trailing zeros are trimmed from it. Example with "($5.2500)" and
        ' suffixLength 1: "2500" becomes "25", ")" is added back, giving "($5.25)". For "$5.000…0"
        ' with no suffix the ending is empty, so only "$5" is kept.
        Dim ending As String = formattedValue.Substring(index + 1, formattedValue.Length - index - 1 - suffixLength).TrimEnd(CChar("0")).TrimEnd(trimChar)
        If String.IsNullOrEmpty(ending) Then
            formattedValue = formattedValue.Substring(0, index) + formattedValue.Substring(formattedValue.Length - suffixLength)
        Else
            formattedValue = formattedValue.Substring(0, index + 1) + ending + formattedValue.Substring(formattedValue.Length - suffixLength)
        End If
        Return formattedValue
    End Function

#End Region

#Region "Preferred size"

    ''' <summary>
    ''' Formats the value exactly as formatWsValue would, with forceCurrencySign True, measures it
    ''' with the zoomed font and adds zoomed padding to give the full cell size.
    ''' </summary>
    Public Function getPreferredSize(ByVal g As Graphics, ByVal value As Object, ByRef appearance As Appearance, ByVal zoomfactor As Single,
                                    ByVal cultureInfo As Globalization.CultureInfo, ByVal wsValueType As enumWsValueType, ByVal decimals As Double,
                                    ByVal absoluteValue As Boolean, ByVal forceNegative As Boolean, ByVal wsFormatSettings As enumWsFormatSettings) As Size

        'getZoomFont
        Dim f As Font = getZoomFont(appearance.Font, zoomfactor)

        'Appearance en padding staat voor binnen de cell
        Dim cellPadding As CellPadding = zoomCellPadding(appearance.CellPadding, zoomfactor)

        'Waarde
        Dim formattedValue As String = formatWsValue(value, wsValueType, cultureInfo, decimals, absoluteValue, forceNegative, wsFormatSettings, True)

        'Size waarde
        getPreferredSize = measureTextSize(formattedValue, g, f)

        'Add padding to get full cell size
        getPreferredSize.Width += cellPadding.Horizontal
        ' Padding is added on both axes, e.g. text measured at 40×14 with horizontal padding 4 and
        ' vertical padding 2 gives 44×16.
        getPreferredSize.Height += cellPadding.Vertical

    End Function

    Public Function getPreferredSize(ByVal g As Graphics, ByVal paragraphLines As classParagraphLines, ByVal value As String,
                                    ByRef appearance As Appearance, ByVal zoomfactor As Single) As Size


        Dim f As Font = getZoomFont(appearance.Font, zoomfactor)

        Dim cellPadding As CellPadding = zoomCellPadding(appearance.CellPadding, zoomfactor)

        ' Header text is wrapped at the maximum column header width, converted from twips to
        ' pixels, and parse returns the size of the wrapped lines, so long headers grow in height
        ' rather than width.
        getPreferredSize = paragraphLines.parse(g, f, value, 0, twipsToPixels(WS_MAXIMUM_COLUMN_HEADER_WIDTH_IN_TWIPS))
        getPreferredSize.Width += cellPadding.Horizontal
        ' As in the value overload, zoomed padding is added to the text size to give the full
        ' header cell size.
        getPreferredSize.Height += cellPadding.Vertical

    End Function

#End Region


    Public Function getDependency(ByVal ws As SheetView) As Model.FormulaDependentInfos

    End Function

#Region "DragAndDrop"


    ''' <summary>
    ''' Assigns cursor images rendered from SVG resources to a list of cursor types, sharing one
    ''' classVectorGraphics instance that is disposed when the Using block ends.
    ''' </summary>
    Public Sub setWbCursors(ByVal wb As FpSpread)
        Using vectorGraphics As New classVectorGraphics()
            ' Each call pairs an SVG with a 64×64 size and a point inside it; the resize images
            ' use the centre (32, 32) and the pointer and drag-fill images use (18, 2).
            setWbCursors(wb, vectorGraphics, CType(16, CursorType), My.Resources.svgCursorColumnResize, New Size(64, 64), New Point(32, 32))
            setWbCursors(wb, vectorGraphics, CType(18, CursorType), My.Resources.svgCursorColumnResize, New Size(64, 64), New Point(32, 32))
            setWbCursors(wb, vectorGraphics, CType(10, CursorType), My.Resources.svgWbCursorDragFill, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(13, CursorType), My.Resources.svgWbCursorDragFill, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(25, CursorType), My.Resources.svgWbCursorDragFill, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(5, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))

            setWbCursors(wb, vectorGraphics, CType(6, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(8, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(22, CursorType), My.Resources.svgCursorPointerWarning, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(3, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(0, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(20, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))

            setWbCursors(wb, vectorGraphics, CType(14, CursorType), My.Resources.svgCursorRowResize, New Size(64, 64), New Point(32, 32))
            setWbCursors(wb, vectorGraphics, CType(15, CursorType), My.Resources.svgCursorRowResize, New Size(64, 64), New Point(32, 32))
            setWbCursors(wb, vectorGraphics, CType(17, CursorType), My.Resources.svgCursorRowResize, New Size(64, 64), New Point(32, 32))
            setWbCursors(wb, vectorGraphics, CType(12, CursorType), My.Resources.svgCursorPointerAction, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(19, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))
            setWbCursors(wb, vectorGraphics, CType(21, CursorType), My.Resources.svgCursorPointer, New Size(64, 64), New Point(18, 2))
        End Using
        ' This call comes after every overload call, so it is the last cursor assigned to type 22
        ' on this control.
        wb.SetCursor(CType(22, CursorType), Cursors.Arrow)
    End Sub

#End Region

#End Region

End Module
