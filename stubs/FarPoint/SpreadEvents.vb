' Stand-in for FarPoint Spread (not the vendor's code), written from this project's calls: event argument classes, hit-test information, input/action maps, range-group information, SpreadView.
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread
    Public Class ClipboardPastingEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
    End Class

    Public Class ColumnWidthChangeExtents
        Public Sub New(firstColumn As Integer, lastColumn As Integer)
            Me.FirstColumn = firstColumn : Me.LastColumn = lastColumn
        End Sub
        Public ReadOnly Property FirstColumn As Integer
        Public ReadOnly Property LastColumn As Integer
    End Class

    Public Class ColumnWidthChangedEventArgs
        Inherits EventArgs
        Public Sub New(columnList As ColumnWidthChangeExtents(), header As Boolean)
            Me.ColumnList = columnList : Me.Header = header
        End Sub
        Public ReadOnly Property ColumnList As ColumnWidthChangeExtents()
        Public ReadOnly Property Header As Boolean
    End Class

    Public Class RowHeightChangeExtents
        Public Sub New(firstRow As Integer, lastRow As Integer)
            Me.FirstRow = firstRow : Me.LastRow = lastRow
        End Sub
        Public ReadOnly Property FirstRow As Integer
        Public ReadOnly Property LastRow As Integer
    End Class

    Public Class RowHeightChangedEventArgs
        Inherits EventArgs
        Public Sub New(rowList As RowHeightChangeExtents(), header As Boolean, footer As Boolean)
            Me.RowList = rowList : Me.Header = header : Me.Footer = footer
        End Sub
        Public ReadOnly Property RowList As RowHeightChangeExtents()
        Public ReadOnly Property Header As Boolean
        Public ReadOnly Property Footer As Boolean
    End Class

    Public Class RowHeightChangingEventArgs
        Inherits RowHeightChangedEventArgs
        Public Sub New(rowList As RowHeightChangeExtents(), header As Boolean, footer As Boolean, height As Integer)
            MyBase.New(rowList, header, footer)
            Me.Height = height
        End Sub
        Public ReadOnly Property Height As Integer
    End Class

    Public Class DragMoveCompletedEventArgs
        Inherits EventArgs
        Public Sub New(fromIndex As Integer, toIndex As Integer, count As Integer)
            Me.FromIndex = fromIndex : Me.ToIndex = toIndex : Me.Count = count
        End Sub
        Public ReadOnly Property FromIndex As Integer
        Public ReadOnly Property ToIndex As Integer
        Public ReadOnly Property Count As Integer
    End Class

    Public Class EnterCellEventArgs
        Inherits EventArgs
        Public Sub New(view As SpreadView, row As Integer, column As Integer)
            Me.View = view : Me.Row = row : Me.Column = column
        End Sub
        Public ReadOnly Property View As SpreadView
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
    End Class

    Public Class LeaveCellEventArgs
        Inherits EventArgs
        Public Sub New(view As SpreadView, row As Integer, column As Integer, newRow As Integer, newColumn As Integer)
            Me.View = view : Me.Row = row : Me.Column = column : Me.NewRow = newRow : Me.NewColumn = newColumn
        End Sub
        Public ReadOnly Property View As SpreadView
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property NewRow As Integer
        Public ReadOnly Property NewColumn As Integer
        Public Property Cancel As Boolean
    End Class

    Public Class SelectionChangedEventArgs
        Inherits EventArgs
        Public Sub New(view As SpreadView, range As CellRange)
            Me.View = view : Me.Range = range
        End Sub
        Public ReadOnly Property View As SpreadView
        Public ReadOnly Property Range As CellRange
    End Class

    Public Class SheetViewPropertyChangeEventArgs
        Inherits EventArgs
        Public Sub New(propertyName As String)
            Me.PropertyName = propertyName
        End Sub
        Public ReadOnly Property PropertyName As String
    End Class

    Public Class TopChangeEventArgs
        Inherits EventArgs
        Public Sub New(rowViewportIndex As Integer, oldTop As Integer, newTop As Integer)
            Me.RowViewportIndex = rowViewportIndex : Me.OldTop = oldTop : Me.NewTop = newTop
        End Sub
        Public ReadOnly Property RowViewportIndex As Integer
        Public ReadOnly Property OldTop As Integer
        Public ReadOnly Property NewTop As Integer
    End Class

    Public Class ZoomEventArgs
        Inherits EventArgs
        Public Sub New(oldZoomFactor As Single, newZoomFactor As Single)
            Me.OldZoomFactor = oldZoomFactor : Me.NewZoomFactor = newZoomFactor
        End Sub
        Public ReadOnly Property OldZoomFactor As Single
        Public ReadOnly Property NewZoomFactor As Single
    End Class

    Public Class HeaderHitTestInformation
        Public Property Row As Integer = -1
        Public Property Column As Integer = -1
    End Class

    Public Class ViewportHitTestInformation
        Public Property Row As Integer = -1
        Public Property Column As Integer = -1
    End Class

    Public Class TabStripHitTestInformation
        Public Property Sheet As Integer = -1
    End Class

    Public Class HitTestInformation
        Public Property Type As HitTestType = HitTestType.None
        Public Property HeaderInfo As New HeaderHitTestInformation()
        Public Property ViewportInfo As New ViewportHitTestInformation()
        Public Property TabStripInfo As New TabStripHitTestInformation()
        Public Property RowViewport As Integer
    End Class

    Public Class Keystroke
        Public Sub New(keyCode As Keys, modifiers As Keys)
            Me.KeyCode = keyCode : Me.Modifiers = modifiers
        End Sub
        Public ReadOnly Property KeyCode As Keys
        Public ReadOnly Property Modifiers As Keys
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim k = TryCast(obj, Keystroke)
            Return k IsNot Nothing AndAlso k.KeyCode = KeyCode AndAlso k.Modifiers = Modifiers
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return KeyCode Xor (Modifiers << 1)
        End Function
    End Class

    ''' <summary>Maps keystrokes to action names.</summary>
    Public Class InputMap
        Private ReadOnly map As New Dictionary(Of Keystroke, Object)
        Public Sub Put(keystroke As Keystroke, actionName As Object)
            map(keystroke) = actionName
        End Sub
        Public Function [Get](keystroke As Keystroke) As Object
            Dim o As Object = Nothing
            map.TryGetValue(keystroke, o)
            Return o
        End Function
    End Class

    Public MustInherit Class Action
        Public MustOverride Sub PerformAction(sender As Object)
    End Class

    ''' <summary>Maps action names to actions.</summary>
    Public Class ActionMap
        Private ReadOnly map As New Dictionary(Of Object, Action)
        Public Sub Put(actionName As Object, action As Action)
            map(actionName) = action
        End Sub
        Public Function [Get](actionName As Object) As Action
            Dim a As Action = Nothing
            If actionName IsNot Nothing Then map.TryGetValue(actionName, a)
            Return a
        End Function
    End Class

    ''' <summary>One outline group: Start..End (inclusive) at a nesting level, with its nested groups.</summary>
    Public Class RangeGroupInfo
        Friend Sub New(start As Integer, [end] As Integer, level As Integer)
            Me.Start = start : Me.End = [end] : Me.Level = level
        End Sub
        Public ReadOnly Property Start As Integer
        Public ReadOnly Property [End] As Integer
        Public ReadOnly Property Length As Integer
            Get
                Return [End] - Start + 1
            End Get
        End Property
        Public ReadOnly Property Level As Integer
        Public Property State As GroupState
        ''' <summary>Nested groups one level deeper; Nothing for a group without any.</summary>
        Public Property Children As RangeGroupInfo()
    End Class

    ''' <summary>The view of a spread handed to actions as sender.</summary>
    Public Class SpreadView
        Friend Sub New(owner As FpSpread)
            Me.Owner = owner
        End Sub
        Public ReadOnly Property Owner As FpSpread
        Public ReadOnly Property Sheets As SheetViewCollection
            Get
                Return Owner.Sheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheetIndex As Integer
            Get
                Return Owner.ActiveSheetIndex
            End Get
        End Property
        Public Function GetRowHeaderCellRectangle(rowViewportIndex As Integer, row As Integer, column As Integer) As Rectangle
            Return Owner.GetRowHeaderCellRectangle(rowViewportIndex, row, column)
        End Function
    End Class
End Namespace
