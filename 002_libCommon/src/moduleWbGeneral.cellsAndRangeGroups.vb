' Helper routines for FarPoint Spread workbooks and sheets. They build unique, cleaned sheet
' names, count cells by their lock and value state, and convert between Spread appearance
' alignment, TextFormatFlags and the module's enumAlignment bit values. They also do padding and
' size arithmetic, and create, look up, expand and remove row or column range groups. The
' range-group lookups start from level 0 and recurse through each group's Children. The add and
' remove helpers share one convention: a count of N covers N - 1 indexes starting at start.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Windows.Forms

Partial Public Module moduleWbGeneral

    ''' <summary>
    ''' Returns the first name "Sheet1", "Sheet2", … that no sheet in wb uses, compared
    ''' case-insensitively. Example: with sheets "Sheet1" and "sheet2", the loop rejects 1 and 2 and
    ''' returns "Sheet3". The loop always ends because the sheet collection is finite.
    ''' </summary>
    Public Function getWbSheetName(ByVal wb As FarPoint.Win.Spread.FpSpread) As String

        Dim bFound As Boolean
        Dim iSheetNumber As Integer = 1
        While True
            bFound = False
            Dim sSheetName As String = "Sheet" & iSheetNumber.ToString

            For Each ws As SheetView In wb.Sheets
                If ws.SheetName.ToLower() = sSheetName.ToLower() Then
                    bFound = True
                    Exit For
                End If
            Next ws

            If Not bFound Then
                Return sSheetName      ' ************************************ RETURN
            End If

            iSheetNumber += 1
        End While
    End Function

    ''' <summary>
    ''' The Static counter lives across every call in the process and is not tied to any workbook.
    ''' The first call returns "Sheet_1", the next "Sheet_2", and no existing sheet is checked.
    ''' </summary>
    Public Function getWbSheetName() As String
        Static number As Integer = 0
        number += 1
        Return "Sheet_" & number.ToString
    End Function

    ''' <summary>
    ''' An empty name becomes the number's text, so number 7 gives "7". Square brackets are turned
    ''' into parentheses rather than dropped, which differs from the other overload.
    ''' </summary>
    Public Function fixSheetName(ByVal sheetName As String, ByVal number As Integer, ByVal title As String) As String
        If sheetName = "" Then
            sheetName = number.ToString

        End If

        sheetName = sheetName.Replace("[", "(").Replace("]", ")").Replace("*", "").Replace("?", "").Replace("/", "").Replace("\", "")

        ' The cleaned name is passed to ShortenStringWithEllipsis with 31 as the limit, which is
        ' Excel's maximum sheet name length.
        sheetName = ShortenStringWithEllipsis(sheetName, 31)

        Return sheetName
    End Function

    ''' <summary>
    ''' A Nothing name is treated as "". Brackets, "*", "?", "/", "\" and apostrophes are removed,
    ''' not replaced.
    ''' </summary>
    Public Function fixSheetName(ByVal baseSheetName As String, Optional wb As FpSpread = Nothing) As String
        If IsNothing(baseSheetName) Then
            baseSheetName = ""
        End If
        Dim cleanSheetName As String = baseSheetName.Replace("[", "").Replace("]", "").Replace("*", "").Replace("?", "").Replace("/", "").Replace("\", "").Replace("'", "")
        Dim sheetName As String = ShortenStringWithEllipsis(cleanSheetName, 31)

        ' When a workbook is given, a clash with an existing sheet name is resolved by prefixing a
        ' counter to the cleaned, unshortened name. Example: if "Data" exists, it tries "1. Data",
        ' then "2. Data", and so on. Each candidate is shortened to 31 again.
        If wb IsNot Nothing Then
            Dim iNumber As Integer = 1
            While wb.Sheets.Find(sheetName) IsNot Nothing
                sheetName = iNumber.ToString & ". " & cleanSheetName
                sheetName = ShortenStringWithEllipsis(sheetName, 31)
                iNumber += 1
            End While
        End If
        Return sheetName

    End Function

    ''' <summary>
    ''' Unlocking assigns Nothing, which in VB gives the Color structure its default value,
    ''' Color.Empty.
    ''' </summary>
    Public Sub setWbLockColor(ByVal wb As FarPoint.Win.Spread.FpSpread, ByVal locked As Boolean)
        For Each ws As SheetView In wb.Sheets
            If locked Then
                ws.LockForeColor = Color.LightSlateGray

            Else
                ws.LockForeColor = Nothing

            End If

        Next ws
    End Sub

    ''' <summary>
    ''' Returns number of cells with 1) locked, 2) hasValue true/false/ignore
    ''' </summary>
    ''' <param name="hasValue">Cell .Value must not be nothing</param>
    Public Function getUnLockedCellCount(ByVal ws As SheetView,
                                        ByVal cellRange As Model.CellRange,
                                        Optional ByVal locked As Boolean = False,
                                        Optional ByVal hasValue As Boolean = True) As Int32
        ' A cell counts only when both tests match: Locked equals the locked argument, and having
        ' a non-Nothing Value equals hasValue. The defaults count unlocked cells that hold a
        ' value.
        Dim count As Int32 = 0
        With cellRange
            ' Rows run from Row to Row + RowCount - 1. Example: Row 2 with RowCount 3 visits rows
            ' 2, 3 and 4. A RowCount or ColumnCount of 0 skips the loop and gives 0.
            For i As Int32 = .Row To .Row + .RowCount - 1
                For j As Int32 = .Column To .Column + .ColumnCount - 1
                    Dim oCell As Cell = ws.Cells(i, j)

                    If oCell.Locked = locked AndAlso
                        (oCell.Value IsNot Nothing) = hasValue Then
                        count += 1

                    End If

                Next j

            Next i

        End With

        Return count
    End Function

    ''' <summary>
    ''' Returns number of cells with 1) locked, 2) hasValue true/false/ignore
    ''' </summary>
    Public Function getUnLockedCellCount(ByVal ws As SheetView,
                                         ByVal cellRanges As Model.CellRange(),
                                         Optional ByVal locked As Boolean = False,
                                         Optional ByVal hasValue As Boolean = True) As Int32
        Dim count As Int32 = 0
        ' Sums each range separately, so a cell inside two overlapping ranges is counted twice.
        For Each cr As CellRange In cellRanges
            count += getUnLockedCellCount(ws, cr, locked, hasValue)
        Next cr

        Return count
    End Function

    Public Function getTextFormatFlagsFromAppearance(ByVal appearance As Global.FarPoint.Win.Spread.Appearance) As Global.System.Windows.Forms.TextFormatFlags
        ' The base flags are always set, and exactly one horizontal and one vertical flag is added
        ' to them.
        Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.PreserveGraphicsClipping Or
                       TextFormatFlags.NoPadding

        'Horizontal alignment
        Select Case appearance.HorizontalAlignment
            Case Global.FarPoint.Win.Spread.CellHorizontalAlignment.Left
                flags = flags Or TextFormatFlags.Left

            Case Global.FarPoint.Win.Spread.CellHorizontalAlignment.Right
                flags = flags Or TextFormatFlags.Right

            ' Center, General, Justify, Distributed and any other value all map to
            ' HorizontalCenter.
            Case Else
                flags = flags Or TextFormatFlags.HorizontalCenter

        End Select

        'Vertical alignment
        Select Case appearance.VerticalAlignment
            Case Global.FarPoint.Win.Spread.CellVerticalAlignment.Top
                flags = flags Or TextFormatFlags.Top

            Case Global.FarPoint.Win.Spread.CellVerticalAlignment.Bottom
                flags = flags Or TextFormatFlags.Bottom

            ' Every vertical value except Top and Bottom maps to VerticalCenter.
            Case Else
                flags = flags Or TextFormatFlags.VerticalCenter

        End Select

        Return flags
    End Function

    Public Function appearanceToString(appearance As Global.FarPoint.Win.Spread.Appearance) As String
        Dim sOut As String

        With appearance

            ' The format string is a multi-line literal, so each property lands on its own line.
            ' Its 29 placeholders, 0 to 28, must stay in the same order as the argument list
            ' below.
            sOut = String.Format(
"BackColor:{0}
CellPadding:{1}
ContainsSelection:{2}
DisplayZero:{3}
DrawEditButton:{4}
DrawPrimaryButton:{5}
DrawSecondaryButton:{6}
FilterState:{7}
Font:{8}
ForeColor:{9}
HorizontalAlignment:{10}
IsGrayscale:{11}
LockBackColor:{12}
LockFont:{13}
LockForeColor:{14}
MouseOver:{15}
NullBackColor:{16}
NullFont:{17}
NullForeColor:{18}
RightToLeft:{19}
ScaleDimensionX:{20}
SelectionBackColor:{21}
SelectionFont:{22}
SelectionForeColor:{23}
ShowActive:{24}
SortState:{25}
TextIndent:{26}
TouchDropDownScale:{27}
VerticalAlignment:{28}",
.BackColor,
.CellPadding,
.ContainsSelection,
.DisplayZero,
.DrawEditButton,
.DrawPrimaryButton,
.DrawSecondaryButton,
.FilterState,
.Font,
.ForeColor,
.HorizontalAlignment,
.IsGrayscale,
.LockBackColor,
.LockFont,
.LockForeColor,
.MouseOver,
.NullBackColor,
.NullFont,
.NullForeColor,
.RightToLeft,
.ScaleDimensionX,
.SelectionBackColor,
.SelectionFont,
.SelectionForeColor,
.ShowActive,
.SortState,
.TextIndent,
.TouchDropDownScale,
.VerticalAlignment)

        End With
        Return sOut
    End Function

    ''' <summary>
    ''' Size is ByRef, so the caller's variable is replaced by the grown size.
    ''' </summary>
    Public Sub padCellSize(ByRef size As Size,
                           ByVal padding As Global.FarPoint.Win.Spread.CellPadding)
        size = New Size(size.Width + padding.Horizontal,
                        size.Height + padding.Vertical)
    End Sub

    Public Function zoomCellPadding(ByVal cellPadding As CellPadding, ByVal zoomFactor As Single) As CellPadding

        ' CInt rounds half to even. Example: with zoomFactor 1.5, padding 3 becomes 4 (from 4.5)
        ' and padding 5 becomes 8 (from 7.5).
        Return New CellPadding(CInt((cellPadding.Left * zoomFactor)),
                               CInt((cellPadding.Top * zoomFactor)),
                               CInt((cellPadding.Right * zoomFactor)),
                               CInt((cellPadding.Bottom * zoomFactor))
                               )

    End Function

    Public Function maxCellPadding(ByVal cellPadding0 As CellPadding, ByVal cellPadding1 As CellPadding) As CellPadding

        ' Takes the larger value for each side on its own. Example: lefts of 2 and 5 give 5, while
        ' the tops are compared separately.
        Return New Global.FarPoint.Win.Spread.CellPadding(Math.Max(cellPadding0.Left, cellPadding1.Left),
                                                          Math.Max(cellPadding0.Top, cellPadding1.Top),
                                                          Math.Max(cellPadding0.Right, cellPadding1.Right),
                                                          Math.Max(cellPadding0.Bottom, cellPadding1.Bottom)
                                                          )

    End Function

    Public Function cellPaddingToString(ByVal cellPadding As CellPadding) As String

        Return String.Format("left:{0} top:{1} right:{2} bottom:{3}",
                             cellPadding.Left,
                             cellPadding.Top,
                             cellPadding.Right,
                             cellPadding.Bottom
                             )

    End Function

    Public Function inflateSize(ByVal size As Size, ByVal pt As Point) As Size

        ' A negative X or Y shrinks the size instead of growing it.
        Return New Size((size.Width + pt.X),
                        (size.Height + pt.Y)
                        )

    End Function

    Public Function zoomSize(ByVal size As Size, ByVal zoomFactor As Single) As Size

        ' Uses the same half-to-even rounding as zoomCellPadding. Example: width 101 at factor 0.5
        ' gives 50.
        Return New Size(CInt(size.Width * zoomFactor),
                        CInt(size.Height * zoomFactor)
                        )

    End Function

    Public Function tryGetColumnIndexByDataField(ByRef columnIndex As Int32,
                                                 ByVal ws As SheetView,
                                                 ByVal dataField As String) As Boolean
        ' The match ignores case on both sides. Neither dataField nor a column's DataField may be
        ' Nothing, because ToLower is called on both.
        dataField = dataField.ToLower
        Dim bFound As Boolean = False
        ' The ByRef parameter itself is the loop variable, so on a match it already holds the
        ' column index. After a full loop without a match it would be left at ColumnCount, which
        ' is why it is reset to -1 below.
        For columnIndex = 0 To ws.ColumnCount - 1
            If ws.Columns(columnIndex).DataField.ToLower = dataField Then
                bFound = True
                Exit For
            End If
        Next columnIndex
        If Not bFound Then
            columnIndex = -1

        End If

        Return bFound
    End Function

    ''' <summary>
    ''' Moves the origin right and down by the left and top padding, and shrinks by the Horizontal
    ''' and Vertical totals. Padding larger than the rectangle gives a negative width or height.
    ''' </summary>
    Public Function padCellRectangle(ByVal r As Rectangle, ByVal cellPadding As Global.FarPoint.Win.Spread.CellPadding) As Rectangle
        Dim x As Int32 = r.Left + cellPadding.Left
        Dim y As Int32 = r.Top + cellPadding.Top
        Dim width As Int32 = r.Width - cellPadding.Horizontal
        Dim height As Int32 = r.Height - cellPadding.Vertical
        Return New Rectangle(New Point(x, y), New Size(width, height))
    End Function

    Public Sub expandRangeGroups(ByVal ws As SheetView, Optional ByVal expand As Boolean = True, Optional ByVal level As Int32 = -1, Optional ByVal isRowGroup As Boolean = True)
        Dim iMinLevel As Int32
        Dim iMaxLevel As Int32
        ' A level of -1 means every level, from the deepest (level count - 1) down to 0. Any other
        ' value limits the loop to that one level. IIf evaluates both branches, so
        ' GetRangeGroupLevels is called even when a level is given.
        iMaxLevel = CInt(IIf(level = -1, ws.GetRangeGroupLevels(isRowGroup) - 1, level))
        iMinLevel = CInt(IIf(level = -1, 0, level))

        ' Levels are visited deepest first. Example: with 3 levels and level -1, the loop visits
        ' 2, 1, 0. With no groups the upper bound is -1 and the loop does not run.
        For i As Int32 = iMaxLevel To iMinLevel Step -1
            Dim rangeInfos As Global.FarPoint.Win.Spread.RangeGroupInfo() = ws.GetRangeGroupInfo(i, isRowGroup)

            If rangeInfos IsNot Nothing Then
                For Each rgi As Global.FarPoint.Win.Spread.RangeGroupInfo In rangeInfos
                    ws.ExpandRangeGroup(rgi, isRowGroup, expand)
                Next rgi

            End If

        Next i

    End Sub

    Public Function getRangeGroupLevels(ByVal ws As SheetView, Optional byRow As Boolean = True) As Int32()
        Dim iCount As Int32

        ' The array's upper bound is the row or column count minus 1, so there is one slot per
        ' index. Example: RowCount 10 gives indexes 0 to 9.
        iCount = If(byRow, ws.RowCount, ws.ColumnCount) - 1
        Dim iOut(iCount) As Int32

        ' Later (deeper) levels overwrite earlier ones, so each index ends up holding the deepest
        ' level that covers it, plus one. Indexes outside every group stay 0.
        For iLevel As Int32 = 0 To ws.GetRangeGroupLevels(byRow) - 1
            For Each rgi As Global.FarPoint.Win.Spread.RangeGroupInfo In ws.GetRangeGroupInfo(iLevel, byRow)
                For iIndex As Int32 = rgi.Start To rgi.End
                    iOut(iIndex) = iLevel + 1
                Next iIndex
            Next rgi
        Next iLevel

        Return iOut
    End Function

    Public Sub removeRangeGroups(ByVal ws As SheetView,
                                 Optional ByVal level As Int32 = -1,
                                 Optional ByVal isRowGroup As Boolean = True)
        ' A level of -1 clears every group of that orientation in one call.
        If level = -1 Then
            ws.ClearRangeGroup(isRowGroup)

        Else
            ' For a single level, each group is first expanded and then removed by its Start and
            ' Length. A level with no groups returns Nothing, and nothing changes.
            Dim rgis() As Global.FarPoint.Win.Spread.RangeGroupInfo = ws.GetRangeGroupInfo(level, isRowGroup)
            If rgis IsNot Nothing Then
                For Each rgi As Global.FarPoint.Win.Spread.RangeGroupInfo In rgis
                    ws.ExpandRangeGroup(rgi, isRowGroup, True)
                    ws.RemoveRangeGroup(rgi.Start, rgi.Length, isRowGroup)
                Next rgi
            End If

        End If

    End Sub

    Public Function tryGetRangeGroupInfo(ByRef rgi As Global.FarPoint.Win.Spread.RangeGroupInfo,
                                         ByVal ws As SheetView,
                                         ByVal rangeStart As Int32,
                                         ByVal rangeEnd As Int32,
                                         ByVal isRowGroup As Boolean) As Boolean

        Dim rangeInfos As Global.FarPoint.Win.Spread.RangeGroupInfo()
        ' The search starts from level 0 and reaches deeper groups through Children.
        rangeInfos = ws.GetRangeGroupInfo(0, isRowGroup)

        Return tryGetRangeGroupInfo(rgi, rangeInfos, rangeStart, rangeEnd)

    End Function

    ''' <summary>
    ''' Searches depth-first: each group is tested, then its children, before the next sibling. The
    ''' first group whose Start and End both match wins. On failure rgi is left as the caller passed
    ''' it.
    ''' </summary>
    Private Function tryGetRangeGroupInfo(ByRef rgi As Global.FarPoint.Win.Spread.RangeGroupInfo,
                                         ByVal rangeGroupInfos As Global.FarPoint.Win.Spread.RangeGroupInfo(),
                                         ByVal rangeStart As Int32,
                                         ByVal rangeEnd As Int32) As Boolean

        If IsNothing(rangeGroupInfos) Then
            Return False    '******************************************************************** RETURN

        End If

        For Each rgi_ As Global.FarPoint.Win.Spread.RangeGroupInfo In rangeGroupInfos
            If rgi_.Start = rangeStart AndAlso
                rgi_.End = rangeEnd Then
                rgi = rgi_
                Return True     '************************************************************** RETURN

            End If

            Dim bFound As Boolean = tryGetRangeGroupInfo(rgi, rgi_.Children, rangeStart, rangeEnd)
            If bFound Then
                Return True     '************************************************************** RETURN

            End If

        Next rgi_

        Return False    '************************************************************************ RETURN

    End Function

    Public Function tryGetRangeGroupInfosEnding(ByRef rgis() As Global.FarPoint.Win.Spread.RangeGroupInfo,
                                        ByVal ws As SheetView,
                                        ByVal rangeEnd As Int32,
                                        ByVal isRowGroup As Boolean) As Boolean

        Dim rangeInfos As Global.FarPoint.Win.Spread.RangeGroupInfo()
        rangeInfos = ws.GetRangeGroupInfo(0, isRowGroup)

        Return tryGetRangeGroupInfosEnding(rgis, rangeInfos, rangeEnd)

    End Function

    ''' <summary>
    ''' Unlike the exact-match search, this collects every group at any depth whose End equals
    ''' rangeEnd. Matches are appended to whatever rgis already holds.
    ''' </summary>
    Private Function tryGetRangeGroupInfosEnding(ByRef rgis() As Global.FarPoint.Win.Spread.RangeGroupInfo,
                                                 ByVal rangeGroupInfos As Global.FarPoint.Win.Spread.RangeGroupInfo(),
                                                 ByVal rangeEnd As Int32) As Boolean


        Dim bOut As Boolean = False
        If Not IsNothing(rangeGroupInfos) Then

            For Each rgi As Global.FarPoint.Win.Spread.RangeGroupInfo In rangeGroupInfos
                If rgi.End = rangeEnd Then
                    Dim iCount As Int32 = 0
                    ' rgis can start as Nothing. ReDim Preserve then grows it by one slot per
                    ' match. Example: a group 0..4 with a child 2..4 yields both, parent first.
                    If Not IsNothing(rgis) Then
                        iCount = rgis.Count
                    End If

                    ReDim Preserve rgis(iCount)
                    rgis(iCount) = rgi
                    bOut = True

                End If

                ' The children are searched whether or not the parent matched. A match anywhere in
                ' the subtree makes the result True.
                If tryGetRangeGroupInfosEnding(rgis, rgi.Children, rangeEnd) Then

                    bOut = True

                End If

            Next rgi

        End If

        Return bOut     '******************************************************************** RETURN

    End Function

    ''' <summary>
    ''' Returns whether any group ends at rangeEnd and discards the collected list.
    ''' </summary>
    Private Function hasRangeGroupEnding(ByVal ws As SheetView,
                                           ByVal rangeEnd As Int32,
                                           ByVal isrowGroup As Boolean) As Boolean
        Dim rangeInfos() As Global.FarPoint.Win.Spread.RangeGroupInfo = Nothing
        Return tryGetRangeGroupInfosEnding(rangeInfos, ws, rangeEnd, isrowGroup)
    End Function

    ''' <summary>
    ''' Returns whether a group spans exactly rangeStart..rangeEnd and discards the found group.
    ''' </summary>
    Private Function hasRangeGroup(ByVal ws As SheetView,
                                          ByVal rangeStart As Int32,
                                          ByVal rangeEnd As Int32,
                                          ByVal isRowGroup As Boolean) As Boolean

        Dim rangeInfo As Global.FarPoint.Win.Spread.RangeGroupInfo = Nothing
        Return tryGetRangeGroupInfo(rangeInfo, ws, rangeStart, rangeEnd, isRowGroup)

    End Function

    Public Function tryAddRangeGroup(ByVal ws As SheetView,
                                  ByVal start As Int32,
                                  ByVal count As Int32,
                                  ByVal isRowGroup As Boolean,
                                  Optional ByVal noDuplicates As Boolean = False,
                                  Optional ByVal noDuplicateRangeGroupEnd As Boolean = False) As Boolean
        Dim bOut As Boolean = False

        ' A count of 0 or 1 never adds anything and returns False.
        If count > 1 Then
            Dim doAdd As Boolean = True
            ' The group covers count - 1 indexes, so the last index of the span stays outside it.
            ' Example: start 5 with count 4 gives end_ 7 and AddRangeGroup(5, 3), covering 5 to 7.
            Dim end_ As Int32 = start + count - 2

            ' noDuplicates takes precedence, so noDuplicateRangeGroupEnd is only checked when
            ' noDuplicates is False. The first option rejects an exact start..end match, and the
            ' second rejects any group ending at end_.
            If noDuplicates Then
                doAdd = Not hasRangeGroup(ws, start, end_, isRowGroup)
            ElseIf noDuplicateRangeGroupEnd Then
                doAdd = Not hasRangeGroupEnding(ws, end_, isRowGroup)
            End If

            If doAdd Then
                ws.AddRangeGroup(start, count - 1, isRowGroup)
                bOut = True

            End If

        End If

        Return bOut

    End Function

    Public Function tryRemoveRangeGroup(ByVal ws As SheetView, ByVal start As Int32, ByVal count As Int32, ByVal isRowGroup As Boolean) As Boolean
        ' Uses the same count - 1 convention as tryAddRangeGroup. Example: start 5 with count 4
        ' looks for a group spanning exactly 5 to 7 and removes only that one.
        Dim bOut As Boolean = hasRangeGroup(ws, start, start + count - 2, isRowGroup)
        If bOut Then
            ws.RemoveRangeGroup(start, count - 1, isRowGroup)

        End If

        Return bOut

    End Function

    ''' <summary>
    ''' The default level is 1, not 0. Each group at that level is printed along with all of its
    ''' descendants.
    ''' </summary>
    Public Sub listRangeGroupInfos(ByVal ws As SheetView, Optional isRowGroup As Boolean = True, Optional level As Int32 = 1)
        Dim rgis() As RangeGroupInfo
        rgis = ws.GetRangeGroupInfo(level, isRowGroup)

        If rgis IsNot Nothing Then
            For i As Int32 = 0 To rgis.Length - 1
                listRangeGroupInfos(rgis(i))
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Writes one line per group to the console, the parent before its children, recursing without
    ''' a depth limit.
    ''' </summary>
    Public Sub listRangeGroupInfos(ByVal rgi As RangeGroupInfo)
        Console.WriteLine(rangeGroupInfoToString(rgi))

        If Not IsNothing(rgi.Children) Then
            For Each child As RangeGroupInfo In rgi.Children
                listRangeGroupInfos(child)
            Next child
        End If

    End Sub

    Public Function rangeGroupInfoToString(ByVal rgi As RangeGroupInfo) As String
        Return String.Format("level:{0} state:{1} start:{2} end:{3}",
                             rgi.Level,
                             rgi.State,
                             rgi.Start,
                             rgi.End
                             )
    End Function

    Public Function tryGetSelectedRowIndex(ByRef rowIndex As Int32,
                                        ByVal wb As FarPoint.Win.Spread.FpSpread) As Boolean

        Dim cellRange As CellRange
        ' Uses the most recently added selection, the last index, and reports that range's first
        ' row. rowIndex keeps the caller's value when False is returned.
        If CBool(Not IsNothing(wb.ActiveSheet)) AndAlso wb.ActiveSheet.SelectionCount > 0 Then
            cellRange = wb.ActiveSheet.GetSelection(wb.ActiveSheet.SelectionCount - 1)
            rowIndex = cellRange.Row
            Return True

        Else
            Return False

        End If
    End Function

    Public Function tryGetSelectedRowIndex(ByRef rowIndex As Int32,
                                           ByVal ws As SheetView) As Boolean

        Dim cellRange As CellRange
        ' Same as the workbook overload, but a Nothing sheet returns False instead of being
        ' dereferenced.
        If CBool(Not IsNothing(ws)) AndAlso ws.SelectionCount > 0 Then
            cellRange = ws.GetSelection(ws.SelectionCount - 1)
            rowIndex = cellRange.Row
            Return True

        Else
            Return False

        End If
    End Function

    Public Function CellHorizontalAlignmentFromString(ByVal s As String) As FarPoint.Win.Spread.CellHorizontalAlignment
        ' Compares against the enum member names and is case-sensitive, so "center" does not match
        ' "Center". Distributed is matched here. Any unknown text, including "" or Nothing, gives
        ' Left.
        Select Case s
            Case CellHorizontalAlignment.Center.ToString
                Return CellHorizontalAlignment.Center
            Case CellHorizontalAlignment.Distributed.ToString
                Return CellHorizontalAlignment.Distributed
            Case CellHorizontalAlignment.General.ToString
                Return CellHorizontalAlignment.General
            Case CellHorizontalAlignment.Justify.ToString
                Return CellHorizontalAlignment.Justify
            Case CellHorizontalAlignment.Left.ToString
                Return CellHorizontalAlignment.Left
            Case CellHorizontalAlignment.Right.ToString
                Return CellHorizontalAlignment.Right
            Case Else
                Return CellHorizontalAlignment.Left

        End Select
    End Function

    Public Function wsGetNoteRectangle(ByVal r As Rectangle, ByVal styleInfo As StyleInfo) As Rectangle
        ' Starts with a rectangle of the note indicator's size at the origin, which
        ' placeRectInRect then positions against the cell rectangle r.
        Dim newR As New Rectangle(New Point(0, 0), styleInfo.NoteIndicatorSize)
        Dim pt As Point

        Select Case styleInfo.NoteIndicatorPosition
            Case NoteIndicatorPosition.TopRight
                pt = placeRectInRect(newR, r, enumAlignment.topRight, True, True)
            Case NoteIndicatorPosition.TopLeft
                pt = placeRectInRect(newR, r, enumAlignment.topLeft, True, True)
            Case NoteIndicatorPosition.BottomRight
                pt = placeRectInRect(newR, r, enumAlignment.bottomRight, True, True)
            ' Any position other than the three named ones, including BottomLeft, is placed
            ' bottom-left.
            Case Else
                pt = placeRectInRect(newR, r, enumAlignment.bottomLeft, True, True)

        End Select
        Return New Rectangle(pt, styleInfo.NoteIndicatorSize)
    End Function

    Public Sub paintNoteIndicator(ByVal g As Graphics, ByVal cellRectangle As Rectangle, ByVal styleInfo As StyleInfo)
        ' Placement repeats wsGetNoteRectangle's logic, so a change to one position mapping should
        ' be made in both.
        Dim noteRectangle As New Rectangle(New Point(0, 0), styleInfo.NoteIndicatorSize)
        Dim pt As Point

        Select Case styleInfo.NoteIndicatorPosition
            Case NoteIndicatorPosition.TopRight
                pt = placeRectInRect(noteRectangle, cellRectangle, enumAlignment.topRight, True, True)
            Case NoteIndicatorPosition.TopLeft
                pt = placeRectInRect(noteRectangle, cellRectangle, enumAlignment.topLeft, True, True)
            Case NoteIndicatorPosition.BottomRight
                pt = placeRectInRect(noteRectangle, cellRectangle, enumAlignment.bottomRight, True, True)
            Case Else
                pt = placeRectInRect(noteRectangle, cellRectangle, enumAlignment.bottomLeft, True, True)

        End Select
        noteRectangle = New Rectangle(pt, styleInfo.NoteIndicatorSize)

    End Sub

    Public Function getAlignment(ByVal appearance As Global.FarPoint.Win.Spread.Appearance) As enumAlignment
        Dim iOut As enumAlignment

        '1. HorizontalAlignment
        Select Case appearance.HorizontalAlignment
            Case CellHorizontalAlignment.Right
                iOut = enumAlignment.hAlignRight

            Case CellHorizontalAlignment.Left
                iOut = enumAlignment.hAlignLeft

            Case Else
                iOut = enumAlignment.hAlignCenter

        End Select

        '2. VerticalAlignment
        Select Case appearance.VerticalAlignment
            Case CellVerticalAlignment.Bottom
                iOut = iOut Or enumAlignment.vAlignBottom

            Case CellVerticalAlignment.Top
                iOut = iOut Or enumAlignment.vAlignTop

            Case Else
                iOut = iOut Or enumAlignment.vAlignMiddle

        End Select

        Return iOut
    End Function

    Public Function alignmentToHorizontalAlignment(ByVal alignment As enumAlignment,
                                                     Optional ByVal [default] As enumAlignment = enumAlignment.hAlignLeft
                                                     ) As CellHorizontalAlignment
        ' Only the horizontal bits are compared. hAlignLeftCenter maps back to Justify and
        ' hAlignRightCenter to General.
        Select Case alignment And enumAlignment.hAlign
            Case enumAlignment.hAlignRight
                Return CellHorizontalAlignment.Right

            Case enumAlignment.hAlignLeft
                Return CellHorizontalAlignment.Left

            Case enumAlignment.hAlignCenter
                Return CellHorizontalAlignment.Center

            Case enumAlignment.hAlignLeftCenter
                Return CellHorizontalAlignment.Justify

            Case enumAlignment.hAlignRightCenter
                Return CellHorizontalAlignment.General

            ' Falls back by recursing on [default] with hAlignLeft as the next default. A second
            ' level of fallback therefore ends at Left. Example: hAlignDefault with default
            ' hAlignCenter returns Center.
            Case enumAlignment.hAlignDefault
                Return alignmentToHorizontalAlignment([default], enumAlignment.hAlignLeft)

            Case Else
                Return alignmentToHorizontalAlignment([default], enumAlignment.hAlignLeft)

        End Select

    End Function

    Public Function alignmentToVerticalAlignment(ByVal alignment As enumAlignment,
                                                     Optional ByVal [default] As enumAlignment = enumAlignment.vAlignBottom
                                                     ) As CellVerticalAlignment
        ' Only the vertical bits are compared. vAlignMiddle corresponds to Spread's Center.
        Select Case alignment And enumAlignment.vAlign
            Case enumAlignment.vAlignBottom
                Return CellVerticalAlignment.Bottom

            Case enumAlignment.vAlignTop
                Return CellVerticalAlignment.Top

            Case enumAlignment.vAlignMiddle
                Return CellVerticalAlignment.Center

            ' Recurses on [default] with vAlignBottom as the next default, so repeated fallback
            ' ends at Bottom.
            Case enumAlignment.vAlignDefault
                Return alignmentToVerticalAlignment([default], enumAlignment.vAlignBottom)

            Case Else
                Return alignmentToVerticalAlignment([default], enumAlignment.vAlignBottom)

        End Select
    End Function

    Public Function alignmentFromAppearance(ByVal appearance As Global.FarPoint.Win.Spread.Appearance,
                                            Optional ByVal [default] As enumAlignment = enumAlignment.bottomLeft
                                            ) As enumAlignment
        Dim alignment As enumAlignment

        ' General and any unlisted value, such as Distributed, take the horizontal bits of
        ' [default]. Because of this, General does not round-trip to hAlignRightCenter through
        ' alignmentToHorizontalAlignment.
        Select Case appearance.HorizontalAlignment
            Case CellHorizontalAlignment.Right
                alignment = enumAlignment.hAlignRight
            Case CellHorizontalAlignment.Left
                alignment = enumAlignment.hAlignLeft
            Case CellHorizontalAlignment.Center
                alignment = enumAlignment.hAlignCenter
            Case CellHorizontalAlignment.Justify
                alignment = enumAlignment.hAlignLeftCenter
            Case CellHorizontalAlignment.General
                alignment = [default] And enumAlignment.hAlign
            Case Else
                alignment = [default] And enumAlignment.hAlign
        End Select

        ' A vertical value other than Bottom, Top or Center keeps the vertical bits of [default].
        ' Example: with default bottomLeft, General horizontal and Center vertical give
        ' bottomLeft's horizontal bits Or vAlignMiddle.
        Select Case appearance.VerticalAlignment
            Case CellVerticalAlignment.Bottom
                alignment = alignment Or enumAlignment.vAlignBottom

            Case CellVerticalAlignment.Top
                alignment = alignment Or enumAlignment.vAlignTop

            Case CellVerticalAlignment.Center
                alignment = alignment Or enumAlignment.vAlignMiddle

            Case Else
                alignment = alignment Or ([default] And enumAlignment.vAlign)
        End Select
        Return alignment

    End Function

End Module
