' Collects settings for optimizing a spread sheet and turns index and count pairs into inclusive
' start and end bounds. wsOptimizeEventArgs bundles flags and a cell range, and getActuals works
' on a clone whose range it hands to the module-level normalize together with the sheet.
' structWsRange.get resolves -1 as "whole axis" or "to the end" using the sheet's RowCount and
' ColumnCount. enumWsHideZero holds bit flags that can be combined.
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports System.Windows.Forms.VisualStyles
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Partial Public Module moduleWbGeneral

    Public Class wsOptimizeEventArgs
        Inherits EventArgs


        Public Property rows As Boolean
        Public Property columns As Boolean
        Public Property rowHeaders As Boolean
        Public Property columnHeaders As Boolean
        Public Property allSheets As Boolean
        Public Property force As Boolean
        Public Property cellRange As FarPoint.Win.Spread.Model.CellRange

        Public Sub New(
             Optional ByVal rows As Boolean = True,
             Optional ByVal columns As Boolean = True,
             Optional ByVal rowHeaders As Boolean = True,
             Optional ByVal columnHeaders As Boolean = True,
             Optional ByVal allSheets As Boolean = True,
             Optional ByVal force As Boolean = True,
             Optional ByVal cellRange As CellRange = Nothing)

            Me.rows = rows
            Me.columns = columns
            Me.rowHeaders = rowHeaders
            Me.columnHeaders = columnHeaders
            Me.allSheets = allSheets
            Me.force = force

            ' A missing range becomes the sentinel (-1,-1,-1,-1), so after construction cellRange
            ' is never Nothing and normalize always has a range to read.
            If IsNothing(cellRange) Then
                cellRange = New CellRange(-1, -1, -1, -1)
            End If
            Me.cellRange = cellRange

        End Sub

        Public Function clone() As wsOptimizeEventArgs
            ' Builds the copy through the constructor, so the same defaulting rules apply to it as
            ' to any new instance.
            Return New wsOptimizeEventArgs(Me.rows, columns, rowHeaders, columnHeaders, allSheets, force, cellRange)
        End Function


        Public Shared Function getActuals(ws As FarPoint.Win.Spread.SheetView, e As wsOptimizeEventArgs) As wsOptimizeEventArgs

            ' The result is a different instance from e, so the caller's flags object itself is
            ' not replaced.
            Dim eNew As wsOptimizeEventArgs = e.clone

            normalize(ws, eNew)

            Return eNew

        End Function

        Public Shared Sub normalize(ws As FarPoint.Win.Spread.SheetView, ByRef e As wsOptimizeEventArgs)
            moduleWbGeneral.normalize(ws, e.cellRange)
        End Sub

    End Class

    Public Structure structWsRange
        Public rowStart As Integer
        Public rowEnd As Integer

        Public columnStart As Integer
        Public columnEnd As Integer

        ''' <summary>
        ''' range des sheets auflösen falls negative werte 
        ''' wird die range to end eingesetzt
        ''' </summary>
        ''' <param name="ws">das sheet</param>
        ''' <param name="rowIndex">startposition</param>
        ''' <param name="rowCount">anzahl (-1 steht für bis zum ende)</param>
        ''' <param name="columnIndex">startposition</param>
        ''' <param name="columnCount">anzahl (-1 steht für bis zum ende)</param>
        ''' <returns></returns>
        Public Shared Function [get](ws As SheetView, rowIndex As Integer, rowCount As Integer, columnIndex As Integer, columnCount As Integer) As structWsRange

            [get] = New structWsRange

            'row
            [get].rowStart = rowIndex
            ' An index of -1 selects the whole axis and rowCount is ignored; with RowCount 10 this
            ' gives rows 0 to 9.
            If rowIndex = -1 Then
                [get].rowStart = 0
                [get].rowEnd = ws.RowCount - 1
            Else
                ' A count of -1 runs to the last row; index 5 on a 10-row sheet gives rows 5 to 9.
                If rowCount = -1 Then
                    'bis zum Ende
                    [get].rowStart = rowIndex
                    [get].rowEnd = ws.RowCount - 1
                Else
                    [get].rowStart = rowIndex
                    ' The end is inclusive: index 2 with count 3 gives rows 2 to 4.
                    [get].rowEnd = rowIndex + rowCount - 1
                End If
            End If

            'column
            If columnIndex = -1 Then
                ' Columns follow the same rules as rows, measured against ColumnCount instead of
                ' RowCount.
                [get].columnStart = 0
                [get].columnEnd = ws.ColumnCount - 1
            Else
                If columnCount = -1 Then
                    'bis zum Ende
                    [get].columnStart = columnIndex
                    [get].columnEnd = ws.ColumnCount - 1
                Else
                    [get].columnStart = columnIndex
                    [get].columnEnd = columnIndex + columnCount - 1
                End If
            End If


        End Function

    End Structure

    ''' <summary>
    ''' The values are powers of two so they can be combined with Or; all = 7 is value, sign and
    ''' lines together.
    ''' </summary>
    Public Enum enumWsHideZero
        none = 0
        value = 1
        sign = 2
        lines = 4
        all = 7
    End Enum


    Public Delegate Sub wsRecalculateAllEventHandler()

End Module
