''' <summary>
''' A period given by a start and an end date. No dates at all is forever, an end date alone is an
''' instant, and both dates make a duration. Two pairs are equal when both dates are equal, so a pair
''' can be a dictionary key or go through Distinct.
''' </summary>
Public Class classDatePair
    Implements IComparable(Of classDatePair)

    Public Property startDate As Date?
    Public Property endDate As Date?

    ''' <summary>
    ''' True when the pair was made as an instant even though it may carry a start date.
    ''' </summary>
    Public Property isInstant As Boolean

    Public Sub New(startDate As Date?, endDate As Date?, Optional isInstantK As Boolean = False)
        Me.startDate = startDate
        Me.endDate = endDate
        Me.isInstant = isInstantK
    End Sub

    Public ReadOnly Property periodType As enumPeriodType
        Get
            If IsNothing(startDate) AndAlso IsNothing(endDate) Then
                Return enumPeriodType.forever
            ElseIf isInstant OrElse IsNothing(startDate) Then
                Return enumPeriodType.instant
            Else
                Return enumPeriodType.duration
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when other lies within this period, ends included. Forever contains every pair; an
    ''' instant is taken as starting on its end date.
    ''' </summary>
    Public Function contains(other As classDatePair) As Boolean
        If other Is Nothing Then Return False
        If periodType = enumPeriodType.forever Then Return True
        If other.periodType = enumPeriodType.forever Then Return False
        Dim myStart As Date = If(startDate, endDate).Value
        Dim otherStart As Date = If(other.startDate, other.endDate).Value
        Return myStart <= otherStart AndAlso other.endDate.Value <= endDate.Value
    End Function

    ''' <summary>
    ''' Orders by end date and then by start date, with missing dates last (as moduleExtensions.compareTo).
    ''' </summary>
    Public Function CompareTo(other As classDatePair) As Integer Implements IComparable(Of classDatePair).CompareTo
        If other Is Nothing Then Return -1
        Dim result As Integer = moduleExtensions.compareTo(endDate, other.endDate)
        If result = 0 Then result = moduleExtensions.compareTo(startDate, other.startDate)
        Return result
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As classDatePair = TryCast(obj, classDatePair)
        If other Is Nothing Then Return False
        Return Nullable.Equals(startDate, other.startDate) AndAlso Nullable.Equals(endDate, other.endDate)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return startDate.GetHashCode Xor (endDate.GetHashCode << 1)
    End Function

    Public Overrides Function ToString() As String
        Return If(startDate.HasValue, startDate.Value.ToShortDateString, "") & " - " & If(endDate.HasValue, endDate.Value.ToShortDateString, "")
    End Function

End Class
