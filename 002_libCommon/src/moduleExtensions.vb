' Shared application state and period-date helpers. Module fields hold XML namespaces, drawing
' sizes in twips and three display settings whose setters raise a module event only on a real
' change. getPeriodDates places the index-th period of a span inside a fiscal year, asks
' getEndDate for its inclusive end and pulls both dates back to the fiscal year end.
' getPeriodCount gives the number of periods per span, and compareTo orders nullable dates.
Imports System.Xml.Linq

Public Module moduleExtensions

  ''' <summary>
  ''' These four have no initializer, so they hold Nothing until something assigns them.
  ''' </summary>
  Public applicationNamespace As XNamespace
  Public applicationUri As Uri
  Public applicationNamespacePrefix As String
  Public applicationConceptsUri As Uri

  ''' <summary>
  ''' Each namespace comes from a plain string through XNamespace's implicit conversion, so its name
  ''' is exactly that text, not a URI.
  ''' </summary>
  Public nsGaap As XNamespace = "us-gaap"
  Public nsContractsInProgress As XNamespace = "contractsInProgress"
  Public nsCompletedContracts As XNamespace = "completedContracts"

  'Misc
  Public Const NIL_STRING As String = "nil"

  Public ReadOnly MAXIMUM_CURRENCY_VALUE As Decimal = 999999999D
  Public ReadOnly MINIMUM_CURRENCY_VALUE As Decimal = -999999999D

  ''' <summary>
  ''' Sizes are in twips, 1440 to the inch. Each Double product is rounded to Integer, ties to even:
  ''' 0.6 * 150 gives 90, 0.278 * 1440 = 400.32 gives 400, and 0.111 * 1440 = 159.84 gives 160.
  ''' </summary>
  Public analysisTabWidthInTwips As Integer = (0.6 * 150)
  Public analysisMaxWidthInTwips As Integer = (5 * 1440)
  Public analysisMarginInTwips As Padding = New Padding(60)
  Public analysisGraphicPaddingInTwips As Padding = New Padding(30)
  Public analysisGraphicHeightInTwips As Integer = 2400
  Public analysisColumnWidthInTwips As Integer = 0.278 * 1440
  Public analysisCircleRadiusInTwips As Integer = (0.111 * 1440)
  Public analysisCircleMaxRadiusInTwips As Integer = (0.222 * 1440)
  Public analysisCirclePenWidthInTwips As Integer = 15
  Public analysisBorderWidthInTwips As Integer = 75
  Public analysisCornerWidthInTwips As Integer = (0.167 * 1440)
  Public analysisMinimumSizeInTwips As Size = New Size(1.5 * 1440, 1.5 * 1440)

  Public graphMinimumLinePenWidthInTwips As Integer = 15
  Public graphMinimumCirclePenWidthInTwips As Integer = 15
  Public graphMarginInTwips As Padding = New Padding(60)
  Public graphPaddingInTwips As Padding = New Padding(30)

  Private _decimalsFormatting As enumDecimalsFormatting
  Public Property decimalsFormatting() As enumDecimalsFormatting
    Get
      Return _decimalsFormatting
    End Get
    Set(value As enumDecimalsFormatting)
      ' Raising only on a real change keeps handlers quiet when the same value is set again. A
      ' module has no instance, so the sender is Nothing and the new value travels as the event
      ' argument.
      If _decimalsFormatting <> value Then
        _decimalsFormatting = value
        RaiseEvent decimalsFormattingChanged(Nothing, _decimalsFormatting)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Cycles actual, rounded, shortened, then back to actual. Each step assigns through the
  ''' property, so every toggle raises decimalsFormattingChanged; a value outside the three leaves
  ''' the setting unchanged.
  ''' </summary>
  Public Sub toggleDecimalsFormatting()
    Select Case decimalsFormatting
      Case enumDecimalsFormatting.actual
        decimalsFormatting = enumDecimalsFormatting.rounded
      Case enumDecimalsFormatting.rounded
        decimalsFormatting = enumDecimalsFormatting.shortened
      Case enumDecimalsFormatting.shortened
        decimalsFormatting = enumDecimalsFormatting.actual
    End Select
  End Sub

  Public Const MAXIMUM_PERCENT_VALUE As Single = 999999.0
  Public Const MINIMUM_PERCENT_VALUE As Single = -999999.0

  Private _defaultMonetaryDecimals As Integer
  Public Property defaultMonetaryDecimals() As Integer
    Get
      Return _defaultMonetaryDecimals
    End Get
    Set(value As Integer)
      If _defaultMonetaryDecimals <> value Then
        _defaultMonetaryDecimals = value
        RaiseEvent defaultMonetaryDecimalsChanged(Nothing, _defaultMonetaryDecimals)
      End If
    End Set
  End Property

  Private _defaultPercentDecimals As Integer
  Public Property defaultPercentDecimals() As Integer
    Get
      Return _defaultPercentDecimals
    End Get
    Set(value As Integer)
      If _defaultPercentDecimals <> value Then
        _defaultPercentDecimals = value
        RaiseEvent defaultPercentDecimalsChanged(Nothing, _defaultPercentDecimals)
      End If
    End Set
  End Property

  Public Event financialsEditModeChanged As EventHandler(Of enumWsMode)
  Public Event decimalsFormattingChanged As EventHandler(Of enumDecimalsFormatting)
  Public Event defaultMonetaryDecimalsChanged As EventHandler(Of Integer)
  Public Event defaultPercentDecimalsChanged As EventHandler(Of Integer)

  ''' <summary>
  ''' Returns the inclusive last day of a period of the given span that starts at startDate, by
  ''' adding one span and stepping back a day. unknown, forever and day give startDate itself; a
  ''' span not listed falls out of the Select and returns Date's default value.
  ''' </summary>
  Public Function getEndDate(startDate As Date, periodSpan As enumPeriodSpan) As Date
    Select Case periodSpan
      Case Is = enumPeriodSpan.unknown
        Return startDate

      Case Is = enumPeriodSpan.forever
        Return startDate

      Case Is = enumPeriodSpan.year
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, startDate))

      Case Is = enumPeriodSpan.half
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 6, startDate))
      Case Is = enumPeriodSpan.tertile
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 4, startDate))

      Case Is = enumPeriodSpan.quarter
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Quarter, 1, startDate))

      Case Is = enumPeriodSpan.month
        ' DateAdd clamps to the target month's last day: a start on the 31st before a 30-day month
        ' lands on the 30th, so the period ends on the 29th.
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, startDate))

      Case Is = enumPeriodSpan.week
        ' WeekOfYear adds seven days, so a week ends six days after its start.
        Return DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.WeekOfYear, 1, startDate))

      Case Is = enumPeriodSpan.day
        Return startDate
    End Select

  End Function

  ''' <summary>
  ''' index is 1-based and goes through forceBetween with the span's range before use. Example:
  ''' quarter 3 starts two quarters (six months) after fiscalYearStartDate and ends one quarter
  ''' later less a day, counted from the fiscal year rather than the calendar year.
  ''' </summary>
  Public Function getPeriodDates(fiscalYearStartDate As Date, fiscalYearEndDate As Date, periodSpan As enumPeriodSpan, index As Integer) As classDatePair
    Dim startDate As Date? = Nothing
    Dim endDate As Date? = Nothing

    Select Case periodSpan
      ' unknown yields a zero-length period on the fiscal start; forever and any unlisted span
      ' match no case and leave both dates Nothing.
      Case Is = enumPeriodSpan.unknown
        startDate = fiscalYearStartDate
        endDate = fiscalYearStartDate

      Case Is = enumPeriodSpan.year

        startDate = fiscalYearStartDate
        endDate = fiscalYearEndDate

      Case Is = enumPeriodSpan.half
        index = forceBetween(1, 2, index)
        startDate = DateAdd(DateInterval.Month, (index - 1) * 6, fiscalYearStartDate)
        endDate = getEndDate(startDate.Value, periodSpan)

      Case Is = enumPeriodSpan.tertile
        index = forceBetween(1, 3, index)
        startDate = DateAdd(DateInterval.Month, (index - 1) * 4, fiscalYearStartDate)
        endDate = getEndDate(startDate.Value, periodSpan)

      Case Is = enumPeriodSpan.quarter
        index = forceBetween(1, 4, index)
        startDate = DateAdd(DateInterval.Quarter, index - 1, fiscalYearStartDate)
        endDate = getEndDate(startDate.Value, periodSpan)

      Case Is = enumPeriodSpan.month
        index = forceBetween(1, 12, index)
        startDate = DateAdd(DateInterval.Month, index - 1, fiscalYearStartDate)
        endDate = getEndDate(startDate.Value, periodSpan)

      Case Is = enumPeriodSpan.week
        ' Week 53 and day 366 are accepted here although getPeriodCount reports 52 and 365; the
        ' pull back to the fiscal year end below keeps such a trailing period inside the year.
        index = forceBetween(1, 53, index)
        startDate = DateAdd(DateInterval.WeekOfYear, index - 1, fiscalYearStartDate)
        endDate = getEndDate(startDate.Value, periodSpan)

      Case Is = enumPeriodSpan.day
        index = forceBetween(1, 366, index)
        ' Day n is the fiscal start plus n - 1 days, a single-day period.
        startDate = DateAdd(DateInterval.DayOfYear, index - 1, fiscalYearStartDate)
        endDate = startDate

    End Select

    'force dates not after fiscal year end
    If startDate > fiscalYearEndDate Then startDate = fiscalYearEndDate
    ' A Nothing date makes the comparison Nothing, which If treats as False, so Nothing dates pass
    ' through unchanged; no date is ever moved up to the fiscal start.
    If endDate > fiscalYearEndDate Then endDate = fiscalYearEndDate

    'return period dates
    Return New classDatePair(startDate, endDate, False)

  End Function

  ''' <summary>
  ''' Fixed count per year, independent of the actual fiscal year's length; an unlisted span falls
  ''' out of the Select and returns 0.
  ''' </summary>
  Public Function getPeriodCount(periodSpan As enumPeriodSpan) As Integer
    Select Case periodSpan
      Case Is = enumPeriodSpan.unknown
        Return 1
      Case Is = enumPeriodSpan.forever
        Return 1
      Case Is = enumPeriodSpan.year
        Return 1
      Case Is = enumPeriodSpan.half
        Return 2
      Case Is = enumPeriodSpan.tertile
        Return 3
      Case Is = enumPeriodSpan.quarter
        Return 4
      Case Is = enumPeriodSpan.month
        Return 12
      Case Is = enumPeriodSpan.week
        Return 52
      Case Is = enumPeriodSpan.day
        Return 365

    End Select

  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function compareTo(x As Date?, y As Date?) As Integer
    If IsNothing(x) Then
      If IsNothing(y) Then
        'Both null are equal
        Return 0
      Else
        'x is null, y is not null, so x is greater than y
        Return 1
      End If
    Else
      'x is not null
      If IsNothing(y) Then
        'x is less than y
        Return -1
      Else
        'both x and y are not null
        If x = y Then
          'equal
          Return 0
        ElseIf x > y Then
          'x greater than y
          Return 1
        Else
          'x less than y
          Return -1
        End If
      End If
    End If
  End Function

End Module
