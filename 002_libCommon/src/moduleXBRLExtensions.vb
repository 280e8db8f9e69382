' Extension helpers that turn XBRL-related XML attributes and enum values into typed values and
' display text. The three attribute readers share one rule: a missing attribute, or text that
' names no member, gives back the caller's default, and names match regardless of case.
' getEraTitle builds column titles from a period's type, span and dates and takes its wording from
' getPeriodSpanPreface. The flag-combining title functions join member names through stringAdd.
Imports System.Xml.Linq

Public Module moduleXBRLExtensions

  <System.Runtime.CompilerServices.Extension()>
  Public Function xmlGetAttributePeriodType(xa As XAttribute,
                                           Optional defaultValue As enumPeriodType = enumPeriodType.unknown
                                           ) As enumPeriodType

    If xa Is Nothing Then
      Return defaultValue
    Else
      Dim val As enumPeriodType
      ' Enum.TryParse also accepts numeric text, so a number string succeeds and yields that value
      ' even when no member has it.
      If Not [Enum].TryParse(xa.Value, True, val) Then
        Return defaultValue
      End If
      Return val
    End If

  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function xmlGetAttributePeriodSpan(xa As XAttribute,
                                           Optional defaultValue As enumPeriodSpan = enumPeriodSpan.unknown
                                           ) As enumPeriodSpan

    If xa Is Nothing Then
      Return defaultValue
    Else
      Dim val As enumPeriodSpan
      ' Same rule as the period type reader: unparsable text falls back to defaultValue.
      If Not [Enum].TryParse(xa.Value, True, val) Then
        Return defaultValue
      End If
      Return val
    End If

  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function xmlGetAttributeBalance(xa As XAttribute,
                                           Optional defaultValue As enumConceptBalance = enumConceptBalance.none
                                           ) As enumConceptBalance

    If xa Is Nothing Then
      Return defaultValue
    Else
      Dim val As enumConceptBalance
      If Not [Enum].TryParse(xa.Value, True, val) Then
        Return defaultValue
      End If
      Return val
    End If

  End Function

  Public Function getPresentationType(presentationType As String) As enumPresentationType
    ' Unlike the readers above, Enum.Parse here is case-sensitive and does not fall back: it
    ' throws ArgumentException on an unknown name and ArgumentNullException on Nothing.
    Dim retValue As enumPresentationType = [Enum].Parse(GetType(enumPresentationType), presentationType)

    Return retValue
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function getEntityOtherIdentificationType(identifierSchemeIndex As enumIdentifierSchemeType, otherIdentificationValue As String) As String
    ' Two schemes map to fixed names, other passes the caller's text through, and any other value
    ' gives "{unknown}".
    Select Case identifierSchemeIndex
      Case enumIdentifierSchemeType.socialSecurityNumber : Return "socialSecurityNumber"
      Case enumIdentifierSchemeType.stateEIN : Return "stateEIN"
      Case enumIdentifierSchemeType.other : Return otherIdentificationValue
      Case Else : Return "{unknown}"
    End Select
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function enumPeriodTypesToString(type As enumPeriodType) As String
    If type = enumPeriodType.unknown Then
      Return "{unknown}"
    Else
      ' Each flag set in type adds its name through stringAdd with " and ", in the order duration,
      ' instant, forever; each And result is a number that If reads as True when nonzero.
      enumPeriodTypesToString = ""
      If (type And enumPeriodType.duration) Then enumPeriodTypesToString = "duration"
      If (type And enumPeriodType.instant) Then enumPeriodTypesToString = stringAdd(enumPeriodTypesToString, "instant", " and ")
      If (type And enumPeriodType.forever) Then enumPeriodTypesToString = stringAdd(enumPeriodTypesToString, "forever", " and ")
    End If
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function getEraTitle(periodType As enumPeriodType,
                           periodSpan As enumPeriodSpan,
                           fromDate As Date,
                           toDate As Date,
                           Optional style As enumPeriodTitleStyle = enumPeriodTitleStyle.oneLine,
                           Optional terse As Boolean = True) As String

    ' Counts both ends: equal dates give 1, and a period from the 1st to the 7th gives 7.
    Dim days As Integer = (toDate - fromDate).Days + 1

    getEraTitle = Nothing

    ' Masking with styles ignores any other bits in style when picking the layout; a style
    ' matching neither case leaves the result Nothing.
    Select Case style And enumPeriodTitleStyle.styles
      Case enumPeriodTitleStyle.oneLine

        ' Only periods with the duration flag get a span preface; instant and forever periods show
        ' just the end date in the current culture's short format.
        If periodType And enumPeriodType.duration Then
          getEraTitle =
            getPeriodSpanPreface(periodSpan, days, terse) & " " &
            toDate.ToShortDateString
        Else
          getEraTitle = toDate.ToShortDateString
        End If

      Case enumPeriodTitleStyle.multiLine

        If periodType And enumPeriodType.duration Then
          ' Every space in the preface becomes a line break, so terse "Y Ending" shows as Y,
          ' Ending and the date on three lines.
          getEraTitle =
            getPeriodSpanPreface(periodSpan, days, terse).Replace(" ", ControlChars.CrLf) & ControlChars.CrLf &
            toDate.ToShortDateString
        Else
          getEraTitle = toDate.ToShortDateString
        End If

    End Select

  End Function
  ''' <summary>
  ''' days matters only for the day span: terse with 90 gives "90 D Ending", terse with 1 gives "D
  ''' Ending", and full with 1 gives "1 Day Ending". half, tertile and forever have no wording and
  ''' fall to "Unknown".
  ''' </summary>
  Public Function getPeriodSpanPreface(periodSpan As enumPeriodSpan, Optional days As Integer = 1, Optional terse As Boolean = True) As String
    If terse Then
      Select Case periodSpan
        Case Is = enumPeriodSpan.year : Return "Y Ending"
        Case Is = enumPeriodSpan.quarter : Return "Q Ending"
        Case Is = enumPeriodSpan.month : Return "Month"
        Case Is = enumPeriodSpan.week : Return "Week"
        Case Is = enumPeriodSpan.day : If days > 1 Then Return days.ToString & " D Ending" Else Return "D Ending"
        Case Is = enumPeriodSpan.unknown : Return "Unknown"
        Case Else : Return "Unknown"
      End Select
    Else
      Select Case periodSpan
        Case Is = enumPeriodSpan.year : Return "Year Ending"
        Case Is = enumPeriodSpan.quarter : Return "Quarter Ending"
        Case Is = enumPeriodSpan.month : Return "Month"
        Case Is = enumPeriodSpan.week : Return "Week"
        Case Is = enumPeriodSpan.day : If days > 1 Then Return days.ToString & " Days Ending" Else Return days.ToString & " Day Ending"
        Case Is = enumPeriodSpan.unknown : Return "Unknown"
        Case Else : Return "Unknown"
      End Select
    End If
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function comparePeriodType(x As enumPeriodType, y As enumPeriodType) As Integer
    If (x = y) Then
      Return 0
    Else
      Select Case x
        Case Is = enumPeriodType.duration
          Select Case y
            Case Is = enumPeriodType.instant : Return -1
            Case Is = enumPeriodType.forever : Return 1
            Case Else : Return 0
          End Select
        Case Is = enumPeriodType.instant : Return 1
        Case Is = enumPeriodType.forever : Return -1
        Case Else : Return 0
      End Select
    End If
  End Function

  <System.Runtime.CompilerServices.Extension()>
  Public Function getPeriodTypeTitle(periodType As enumPeriodType) As String
    ' Joins the names of the set flags with "/" in the order forever, duration, instant; with no
    ' flag set the result stays empty.
    getPeriodTypeTitle = ""
    If CBool(periodType And enumPeriodType.forever) Then getPeriodTypeTitle = stringAdd(getPeriodTypeTitle, enumPeriodType.forever.ToString, "/")
    If CBool(periodType And enumPeriodType.duration) Then getPeriodTypeTitle = stringAdd(getPeriodTypeTitle, enumPeriodType.duration.ToString, "/")
    If CBool(periodType And enumPeriodType.instant) Then getPeriodTypeTitle = stringAdd(getPeriodTypeTitle, enumPeriodType.instant.ToString, "/")

  End Function

End Module
