' Shared helpers for the library: text for load events, flag names of enums, date formatting and
' parsing, inclusive range tests for numbers and dates, clamping values, rounding dates to the
' nearest period start, and deciding whether a record state needs saving. The nullable-date range
' tests route through isAfterOrEqual and isBeforeOrEqual, where each flag says whether a missing
' date stands for the beginning or the end of time. The by-reference forceBetween relies on the
' Integer between.
Imports System.Text.RegularExpressions
Imports System.Globalization
Public Module moduleLibrary
  Public Function getLibraryEventText(flag As enumLibraryEvent) As String
    Select Case flag
      Case enumLibraryEvent.startLoad
        Return "Library load starting"
      Case enumLibraryEvent.dictionaryLoadingFromFile
        Return "Dictionary loading from file"
      Case enumLibraryEvent.dictionaryLoadedFromFile
        Return "Dictionary loading from file complete"
      Case enumLibraryEvent.dictionaryReadCompleted
        Return "Dictionaries read from local file"
      Case enumLibraryEvent.dictionaryListCreated
        Return "Dictionary list created"
      Case enumLibraryEvent.dictionaryAddedToList
        Return "Dictionary item added to list"
      Case enumLibraryEvent.dictionaryLoading
        Return "Dictionary loading"
      Case enumLibraryEvent.webReadStarted
        Return "Starting web read"
      Case enumLibraryEvent.webReadCompleted
        Return "Web read completed"
      Case enumLibraryEvent.dictionaryLoadingComplete
        Return "Dictionary load complete"
      Case enumLibraryEvent.entityImportsLoaded
        Return "Entity imports loaded"
      Case enumLibraryEvent.dictionaryReadCancelled
        Return "Dictionary read cancelled"
      ' Any enum value not listed here, including combined flags, yields "Unknown".
      Case Else
        Return "Unknown"
    End Select
  End Function

  Public Function enumToString(type As System.Type, Optional seperator As String = " ") As String
    Dim result As String = ""

    For Each v In System.Enum.GetValues(type)
      result = stringAdd(result, System.Enum.GetName(type, v), seperator)
    Next

    Return result
  End Function

  Public Function enumToString(state As Integer, type As System.Type, Optional seperator As String = " ") As String
    Dim result As String = ""

    For Each basicType As Object In System.Enum.GetValues(type)
      ' Bitwise test, so a member whose value is zero never matches, and a combined member matches
      ' when any of its bits is set. For example, state 5 with members 1, 2 and 4 yields the names
      ' for 1 and 4.
      If state And basicType Then
        result = stringAdd(result, System.Enum.GetName(type, basicType), seperator)
      End If
    Next

    Return result
  End Function

  Public Function getVerboseDate(Optional d As DateTime? = Nothing, Optional ci As CultureInfo = Nothing) As String
    ' Stays "unknown" when no date is passed.
    getVerboseDate = "unknown"

    If Not IsNothing(d) Then
      If IsNothing(ci) Then ci = CultureInfo.InvariantCulture
      ' The pattern removes a four-letter "dddd" weekday token with a neighbouring comma or period
      ' and one whitespace. The invariant long pattern "dddd, dd MMMM yyyy" becomes "dd MMMM
      ' yyyy".
      Dim dateFormat As String = Regex.Replace(ci.DateTimeFormat.LongDatePattern, "[,.]?\s?d{4}[,.]?\s?", "")
      getVerboseDate = d.Value.ToString(dateFormat)
    End If

  End Function

  Public Function dateToString(d As DateTime?, Optional cultureInfo As CultureInfo = Nothing) As String
    If IsNothing(d) Then
      dateToString = moduleSysGeneral.NULL_DATE_STRING
    Else
      If IsNothing(cultureInfo) Then cultureInfo = cultureInfo.InvariantCulture
      ' "d" is the culture's short date pattern; under the invariant culture this gives
      ' MM/dd/yyyy.
      dateToString = d.Value.ToString("d", cultureInfo)
    End If
  End Function

  ''' <summary>
  ''' With no return type the result is an Object. On equal dates the second argument is returned,
  ''' as it is in maxDate.
  ''' </summary>
  Public Function minDate(date1 As DateTime, date2 As DateTime)
    If date1 < date2 Then
      minDate = date1
    Else
      minDate = date2
    End If
  End Function

  Public Function maxDate(date1 As DateTime, date2 As DateTime)
    If date1 > date2 Then
      maxDate = date1
    Else
      maxDate = date2
    End If
  End Function

  ''' <summary>
  ''' Bounds may come in either order and both ends are inclusive, so between(5, 10, 1) is True.
  ''' </summary>
  Public Function between(target As Integer, value1 As Integer, value2 As Integer) As Boolean
    If value1 < value2 Then
      between = target >= value1 AndAlso target <= value2
    Else
      between = target >= value2 AndAlso target <= value1
    End If
  End Function

  Public Function between(target As Date, value1 As Date, value2 As Date) As Boolean
    If value1 < value2 Then
      between = target >= value1 AndAlso target <= value2
    Else
      between = target >= value2 AndAlso target <= value1
    End If
  End Function

  ''' <summary>
  ''' True only when the whole target span lies inside the bounds, taken in either order.
  ''' </summary>
  Public Function between(targetStart As Date, targetEnd As Date, value1 As Date, value2 As Date) As Boolean
    If value1 < value2 Then
      between = targetStart >= value1 AndAlso targetEnd <= value2
    Else
      between = targetStart >= value2 AndAlso targetEnd <= value1
    End If
  End Function

  Public Function between(target As DateTime?, value1 As DateTime?, value2 As DateTime?,
                          Optional ByVal targetNulIsBeginningOfTime As Boolean = True, Optional ByVal value1NulIsBeginningOfTime As Boolean = True, Optional ByVal value2NulIsBeginningOfTime As Boolean = False) As Boolean
    ' With the defaults, a missing value1 is an open lower bound and a missing value2 an open
    ' upper bound. A missing target counts as the beginning of time, so it passes only when value1
    ' is also missing.
    Return isAfterOrEqual(target, value1, targetNulIsBeginningOfTime, value1NulIsBeginningOfTime) AndAlso isBeforeOrEqual(target, value2, targetNulIsBeginningOfTime, value2NulIsBeginningOfTime)
  End Function

  Public Function isActiveIn(dateFrom As DateTime?, dateTo As DateTime?, periodFrom As DateTime?, periodTo As DateTime?) As Boolean
    ' A record with neither date is active only in a fully open period.
    If IsNothing(dateFrom) AndAlso IsNothing(dateTo) Then
      Return IsNothing(periodFrom) AndAlso IsNothing(periodTo)
    Else
      ' Inclusive overlap test: a missing dateFrom reaches back to the beginning of time and a
      ' missing dateTo or periodTo to the end. When dateTo is set, a missing periodFrom makes
      ' isAfterOrEqual return False.
      Return isBeforeOrEqual(dateFrom, periodTo, True, False) AndAlso isAfterOrEqual(dateTo, periodFrom, False, False)
    End If
  End Function

  Public Function isAfterOrEqual(target As DateTime?, value As DateTime?,
                          Optional ByVal targetNulIsBeginningOfTime As Boolean = True, Optional ByVal valueNulIsBeginningOfTime As Boolean = False) As Boolean
    ' A missing target that is not the beginning of time is the end of time, so it is after any
    ' value. At the beginning of time it only equals a missing value that also means the
    ' beginning.
    If IsNothing(target) Then
      If targetNulIsBeginningOfTime Then
        Return If(IsNothing(value), valueNulIsBeginningOfTime, False)
      Else
        Return True
      End If
    Else 'target value exist
      If IsNothing(value) Then
        Return valueNulIsBeginningOfTime ' empty value in limit
      Else
        Return CBool(target >= value)
      End If
    End If
  End Function

  Public Function isBeforeOrEqual(target As DateTime?, value As DateTime?,
                          Optional ByVal targetNulIsBeginningOfTime As Boolean = True, Optional ByVal valueNulIsBeginningOfTime As Boolean = False) As Boolean
    ' Mirrors isAfterOrEqual: a missing target at the beginning of time precedes anything. At the
    ' end of time it is true only against a missing value that also means the end.
    If IsNothing(target) Then
      If targetNulIsBeginningOfTime Then
        Return True
      Else
        Return If(IsNothing(value), Not valueNulIsBeginningOfTime, False)
      End If
    Else 'target value exist
      If IsNothing(value) Then
        Return Not valueNulIsBeginningOfTime
      Else
        Return CBool(target <= value)
      End If
    End If
  End Function

  Public Function getIntervalDate(targetDate As DateTime, dateInterval As DateInterval, Optional isAWeek As Boolean = False) As DateTime
    Select Case dateInterval
      Case DateInterval.Month
        Dim result As New DateTime(targetDate.Year, targetDate.Month, 1)
        ' Rounds to the nearest month start. In a 31-day month the 17th is 16 days past the first,
        ' more than 15.5, so it moves to the next month; the 16th stays.
        If DateAndTime.DateDiff(DateInterval.Day, result, targetDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > (DateTime.DaysInMonth(targetDate.Year, targetDate.Month) / 2) Then result = DateAdd(DateInterval.Month, 1, result)
        Return result
      Case DateInterval.Day
        Dim result As DateTime = targetDate
        If isAWeek Then
          ' DayOfWeek counts from Sunday as 0, so Wednesday gives -3 and moves back to Sunday.
          ' Thursday gives -4, which becomes +3 and moves forward to the next Sunday. The time of
          ' day is kept here, while the month and year branches drop it.
          Dim days As Integer = 0 - targetDate.DayOfWeek
          If days <= -4 Then days = 7 + days
          result = DateAndTime.DateAdd(DateInterval.Day, days, targetDate)
        End If
        Return result

      ' Every interval other than Month and Day is rounded as a year: more than 182.5 days past
      ' January 1 moves to the next year.
      Case Else ' Year
        Dim result As New DateTime(targetDate.Year, 1, 1)
        If DateAndTime.DateDiff(DateInterval.Day, result, targetDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) > (365 / 2) Then result = DateAndTime.DateAdd(DateInterval.Year, 1, result)
        Return result

    End Select
  End Function

  Public Function stringToDate(s As String) As DateTime?
    stringToDate = Nothing

    Dim d As Date = New Date
    ' TryParse uses the current culture; any text it cannot parse gives Nothing.
    If Date.TryParse(s, d) Then
      stringToDate = d
    End If
  End Function

  Public Function between(target As Double, value1 As Double, value2 As Double) As Boolean
    If value1 < value2 Then
      between = target >= value1 AndAlso target <= value2
    Else
      between = target >= value2 AndAlso target <= value1
    End If
  End Function

  ''' <summary>
  ''' Bounds given in either order are swapped first. The return value tells whether clamping was
  ''' needed.
  ''' </summary>
  Public Function forceBetween(ByRef value As Integer, change As Integer, minimum As Integer, maximum As Integer) As Boolean
    If minimum > maximum Then
      Dim temp As Integer = maximum
      maximum = minimum
      minimum = temp
    End If
    Dim v As Integer = value + change
    If between(v, minimum, maximum) Then
      value = v
      Return False
    Else
      ' An out-of-range result snaps to the nearer bound, and a tie goes to the maximum. Value 8
      ' with change 5 in 0..10 gives 13, which is 3 from 10 and 13 from 0, so value becomes 10 and
      ' the result is True.
      If Math.Abs(minimum - v) < Math.Abs(maximum - v) Then
        value = minimum
      Else
        value = maximum
      End If
      Return True
    End If
  End Function
  Public Function forceBetween(lowValue As Double, highValue As Double, value As Double) As Double
    ' If lowValue exceeds highValue, the result is always highValue, since Min is applied last.
    value = Math.Max(lowValue, value)
    value = Math.Min(highValue, value)
    Return value
  End Function

  Public Function forceBetween(lowValue As Single, highValue As Single, value As Single) As Single
    value = Math.Max(lowValue, value)
    value = Math.Min(highValue, value)
    Return value
  End Function

  Public Function forceBetween(lowValue As Integer, highValue As Integer, value As Integer) As Integer
    value = Math.Max(lowValue, value)
    value = Math.Min(highValue, value)
    Return value
  End Function

  Public Function recordStateUpdate(recordState As enumRecordState) As Boolean
    ' An error never needs an update. A removed record needs one only when it was not also new.
    If recordState And enumRecordState.error Then
      Return False
    ElseIf recordState And enumRecordState.removed Then
      If recordState And enumRecordState.new Then
        Return False
      Else
        Return True
      End If
    End If
    ' Otherwise the changed bit decides; a nonzero And result converts to True.
    Return recordState And enumRecordState.changed
  End Function

End Module
