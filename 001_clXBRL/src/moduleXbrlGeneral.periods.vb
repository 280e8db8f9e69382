' Helper functions for XBRL processing: loading XML documents from a zip archive or through the
' shared xmlUrlResolver, splitting role titles and hrefs, mapping balance, weight and concept type
' strings to enum values or image keys, and ordering, equating, hashing and titling reporting
' periods. The period helpers build on one another: compareContexts delegates to comparePeriods,
' getContextTitleOneLine and getPeriodTitle call getPeriodPreface for durations, and
' guessPeriodId, guessPeriodIdPrefix and getPeriodPreface classify a duration by its inclusive day
' count using the same ranges. Most functions are stateless; the loaders depend on xmlUrlResolver
' and _messageBox.
Imports System.IO
Imports System.IO.Compression
Imports libCommon
Imports System.Threading
Imports clXBRL.XbrlHasp
Imports clXBRL.XBRLDataTypes
Partial Public Module moduleXbrlGeneral
    '  for debugging only
    Public Function elementToString(xe As XElement) As String
        ' Builds a recursive text dump: name, then each attribute, then the element's Value, then
        ' each child. Value concatenates the text of all descendants, so child text shows up here
        ' and again in the children's own output.
        Dim s As String
        s = "Name:" & xe.Name.ToString & vbNewLine
        For Each xAttr As XAttribute In xe.Attributes
            s &= "attribute name:" & xAttr.Name.ToString & vbNewLine
            s &= "attribute value:" & xAttr.Value.ToString & vbNewLine
        Next
        s &= xe.Value.ToString & vbNewLine
        For Each childElement As XElement In xe.Elements
            s &= elementToString(childElement)
        Next
        Return s
    End Function
    '  for debugging only
    Public Sub listAllAttributes(xe As XElement)
        Dim EBString As String
        For Each xa As XAttribute In xe.Attributes
            EBString = xa.Value
        Next
    End Sub

    ''' <summary>
    ''' Expects "number - type - title". For "1001 - Statement - Balance Sheet" the first " - " is
    ''' at 4, so Number = 1001. The next search starts at 7 and finds " - " at 16, giving l = 9 and
    ''' type "Statement". Title is everything from 19 on. When it returns False after a numeric
    ''' prefix but no second separator, Number has already been assigned while type and title are
    ''' left untouched.
    ''' </summary>
    Public Function xbrlParseRoleTitle(definition As String, ByRef Number As Integer, ByRef type As String, ByRef title As String) As Boolean

        'fix the format for the roletitle – the format should be "number – type - title"
        xbrlParseRoleTitle = False
        'find the first dash
        Dim p As Integer = definition.IndexOf(" - ")
        ' Returns False when there is no " - " or the text before it is not numeric. AndAlso keeps
        ' Substring from running with p = -1.
        If p > -1 AndAlso IsNumeric(definition.Substring(0, p)) Then
            '  get the number
            Number = Val(definition.Substring(0, p))
            p = p + 3
            '  get the type
            Dim l As Integer = definition.IndexOf(" - ", p) - p
            If l < 0 Then Return False
            type = definition.Substring(p, l)
            '  get the title
            p = p + l + 3
            title = definition.Substring(p)
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Matching is case sensitive, so "Credit" or an empty string gives 0 rather than -1.
    ''' </summary>
    Public Function xbrlGetBalanceEnum(balance As String) As Integer
        Select Case balance
            Case "credit"
                Return -1
            Case "debit"
                Return 1
            Case Else
                Return 0
        End Select
    End Function
    Public Function xbrlGetBalanceTitle(balance As enumConceptBalance) As String
        Select Case balance
            Case enumConceptBalance.credit
                Return "credit"
            Case enumConceptBalance.debit
                Return "debit"
            Case Else
                Return "none"
        End Select
    End Function
    ''' <summary>
    ''' A calculation arc's weight: -1 subtracts, 1 adds.
    ''' </summary>
    Public Enum enumWeight
        negativeWeight = -1
        equallyWeighted = 0
        positiveWeight = 1
    End Enum
    ''' <summary>
    ''' The Integer is compared with the enum's underlying values, so any weight other than -1, 0 or
    ''' 1 (for example 2) gives the "warning" image key.
    ''' </summary>
    Public Function getImageKeyFromWeight(weight As Integer) As String
        Select Case weight
            Case enumWeight.negativeWeight
                Return "calculatedMinus"
            Case enumWeight.positiveWeight
                Return "calculatedPlus"
            Case enumWeight.equallyWeighted
                Return "calculatedEquals"
            Case Else
                Return "warning"
        End Select
    End Function
    ''' <summary>
    ''' Returns Nothing for an empty name, a missing entry, or a load failure that is not retried. A
    ''' failed parse never yields a partial document.
    ''' </summary>
    Public Function getXDocument(zipArchive As ZipArchive, archiveFileName As String, stopOnException As Boolean) As XDocument
        Dim XDoc As XDocument = Nothing
        '  protect ourselves from empty file name
        If archiveFileName = "" Then
            Return Nothing
        End If
        ' The loop repeats only after an exception when stopOnException is set and the user picks
        ' Retry. Success, a missing entry, Cancel, or stopOnException being off all leave through
        ' Exit While.
        While True
            Try
                Dim zipEntry As ZipArchiveEntry = zipArchive.GetEntry(archiveFileName)
                If zipEntry IsNot Nothing Then
                    ' The reader is built with the UTF-8 fallback. A byte order mark in the entry
                    ' still decides the encoding, because this StreamReader constructor detects
                    ' it.
                    Using stream As Stream = zipEntry.Open, reader As New StreamReader(stream, System.Text.Encoding.UTF8)
                        XDoc = XDocument.Load(reader)
                    End Using
                End If
                Exit While
            Catch ex As Exception
                If stopOnException Then
                    ' The exception message is both the text and part of the caption. Any answer
                    ' other than Cancel loops back and opens the entry again.
                    If _messageBox.Show(ex.Message, "File error" & vbNewLine & ex.Message, MessageBoxButtons.RetryCancel,
                                       MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                        Exit While
                    End If
                Else
                    Exit While
                End If
            End Try
        End While
        Return XDoc
    End Function
    Public Function getXDocument(ByVal url As String, Optional ByVal ct As CancellationToken = Nothing, Optional saveAfterDownload As Boolean = True) As XDocument
        ' Blocks the calling thread until the download finishes. Exceptions, including a
        ' cancellation from ct, reach the caller wrapped in an AggregateException from Result.
        Return Task.Run(Function() doGetXDocument(url, ct, saveAfterDownload)).Result
    End Function
    ''' <summary>
    ''' Reads the document through the shared resolver (file cache, web, zip or file). When
    ''' saveAfterDownload is set and the file cache is on, the document is kept in the file cache.
    ''' </summary>
    Private Function doGetXDocument(ByVal url As String, ByVal ct As CancellationToken, saveAfterDownload As Boolean) As XDocument
        ' Checks for cancellation before the Uri is parsed and the stream opened. A malformed or
        ' relative url makes New Uri throw.
        ct.ThrowIfCancellationRequested()
        Dim uri As New Uri(url)
        Using stream As Stream = xmlUrlResolver.GetEntity(uri, Nothing, GetType(Stream))
            Dim xDoc As XDocument = XDocument.Load(stream)
            ' The second check comes after parsing and before the cache write, so a request
            ' cancelled mid-load is never written to the file cache.
            ct.ThrowIfCancellationRequested()
            If saveAfterDownload AndAlso xmlUrlResolver.cacheType = enumCacheType.fileCache Then
                xmlUrlResolver.updateFileCache(uri, xDoc)
            End If
            Return xDoc
        End Using
    End Function

    ''' <summary>
    ''' Keeps only the last path segment before the first '#'. For example, "dir/sub/b.xsd#elt"
    ''' becomes "b.xsd#elt", and "b.xsd#elt" is returned unchanged. An href without '#' is returned
    ''' as is, path included.
    ''' </summary>
    Public Function xbrlSimplifyHref(href As String) As String
        '  href's follow a standard convention in this xbrl system,
        '  the local part of the name is removed and the remainder is returned
        Dim filename As String
        Dim elementName As String
        Dim p As Integer = href.IndexOf("#")
        If p > -1 Then
            filename = href.Substring(0, p)
            elementName = href.Substring(p + 1)
            p = filename.LastIndexOf("/")
            If p > -1 Then
                filename = filename.Substring(p + 1)
            End If
            Return filename & "#" & elementName
        Else
            Return href
        End If
    End Function
    ''' <summary>
    ''' Maps prefixed type names, matched exactly and case sensitively, to grid image keys. Any name
    ''' not listed, including a different prefix for the same type, falls to "warning".
    ''' </summary>
    Public Function xbrlGetEltTypeImageName(type As String) As String
        '
        ' xml nodes are almost always defined depending on the node type:
        '     title nodes should be text
        '     posting nodes might be either dollars or percent
        '     stock nodes would be in shares
        ' There are many defined node types. For our purposes we will categorize them
        ' to simplify the grid.
        '
        ' title nodes only
        Select Case type
            Case "xbrli:string"
                Return "title"
            Case "xbrli:monetaryItemType", "xbrli:integerItemType", "xbrli:decimalItemType", "xbrli:positiveIntegerItemType"
                Return "posting"
            Case "xbrli:double", "num:double"
                Return "stock"
            Case "xbrli:date", "xbrli:integer", "xbrli:gYearMonthItemType",
                    "xbrli:gMonthDayItemType"
                Return "date"
            Case "xbrli:anyURIItemType", "xbrli:booleanItemType"
                Return "unknown"
            Case Else
                Return "warning"
        End Select

    End Function
    ''' <summary>
    ''' Members take implicit values 0 to 8, so unknown is 0 and is what an unassigned variable of
    ''' this enum holds.
    ''' </summary>
    Public Enum enumConceptTypeImage
        unknown
        [string]
        monetary
        number
        stock
        [date]
        percent
        domain
        [boolean]
    End Enum
    ''' <summary>
    ''' Like xbrlGetEltTypeImageName, but it returns an enum and recognises item types from several
    ''' prefixes. Unmatched names are written to the debug output and classed as unknown.
    ''' </summary>
    Public Function xbrlGetEnumConceptTypeImage(type As String) As enumConceptTypeImage
        '
        ' xml nodes are almost always defined depending on the node type:
        '     title nodes should be text
        '     posting nodes might be either dollars or percent
        '     stock nodes would be in shares
        ' There are many defined node types. For our purposes we will categorize them
        ' to simplify the grid.
        '
        ' title nodes only
        Select Case type
            Case "xbrli:stringItemType", "nonnum:textBlockItemType",
                 "xbrli:normalizedStringItemType"
                Return enumConceptTypeImage.string
            Case "xbrli:monetaryItemType"
                Return enumConceptTypeImage.monetary
            Case "xbrli:integerItemType", "xbrli:decimalItemType",
                 "xbrli:positiveIntegerItemType", "us-types:threeDigitItemType",
                 "us-types:nineDigitItemType"
                Return enumConceptTypeImage.number
            Case "xbrli:sharesItemType", "num:perShareItemType"
                Return enumConceptTypeImage.stock
            Case "xbrli:dateItemType", "xbrli:gYearItemType", "xbrli:gYearMonthItemType",
                    "xbrli:gMonthDayItemType", "xbrli:durationItemType",
                 "xs:date"
                Return enumConceptTypeImage.date
            Case "xbrli:pureItemType", "num:percentItemType"
                Return enumConceptTypeImage.percent
            Case "nonnum:domainItemType"
                Return enumConceptTypeImage.domain
            Case "xbrli:booleanItemType", "us-types:yesNoItemType"
                Return enumConceptTypeImage.boolean
            Case Else
                Debug.Print("Unknown concept type: " + type)
                Return enumConceptTypeImage.unknown
        End Select

    End Function

    ''' <summary>
    ''' Asks getPeriodTitle for the packed style with notPeriod set and terse text. A duration from
    ''' 2020-01-01 to 2020-12-31 (366 inclusive days) therefore reads "FY Ending" followed by the
    ''' short end date in the current culture.
    ''' </summary>
    Public Function getContextTitleOneLine(context As classXbrlContext) As String
        Return getPeriodTitle(context.period, enumPeriodTitleStyle.packed Or enumPeriodTitleStyle.notPeriod,
                              True)
    End Function
    ''' <summary>
    ''' Two references to the same context, including both Nothing, compare equal without touching
    ''' period. Otherwise the result and its sign rules come from comparePeriods.
    ''' </summary>
    Public Function compareContexts(x As classXbrlContext, y As classXbrlContext,
                                 Optional sortAscending As Boolean = False) As Integer
        If x Is y Then
            Return 0
        End If
        Return comparePeriods(x.period, y.period, sortAscending)

    End Function
    ''' <summary>
    ''' For a June 30 year end and seed 2021-08-15, the same-year date 2021-06-30 is before the
    ''' seed, so 2022-06-30 is returned. A seed on the year-end date itself keeps the same year. A
    ''' Feb 29 year end in a non-leap year makes the Date constructor throw.
    ''' </summary>
    Public Function guessFiscalYearEndDate(CurrentFiscalYearEndDate As xbrliGMonthDayItemType, seedDate As Date) As Date
        Dim dti As Date = New Date(seedDate.Year, CurrentFiscalYearEndDate.month, CurrentFiscalYearEndDate.day)
        If seedDate > dti Then
            dti = New Date(seedDate.Year + 1, CurrentFiscalYearEndDate.month, CurrentFiscalYearEndDate.day)
        End If
        Return dti
    End Function
    '''
    ''' compare periods to create a sorted list such as in the applicable reference
    '''
    Public Function comparePeriods(x As classXbrlContext.classPeriod, y As classXbrlContext.classPeriod, Optional sortAscending As Boolean = False) As Integer
        If x Is y Then
            Return 0
        End If
        Dim ret As Integer
        ' For mixed types, an instant on or after a duration's end sorts before it, and a duration
        ' ending on or before an instant sorts after it. Any pairing with a forever or other
        ' period type gives 1.
        If x.periodType <> y.periodType Then
            '  other var must be durational for less than
            Select Case x.periodType
                Case enumPeriodType.Instant
                    If y.periodType = enumPeriodType.duration Then
                        If x.instant >= y.endDate Then
                            ret = -1
                        Else
                            ret = 1
                        End If
                    Else
                        ret = 1
                    End If
                Case enumPeriodType.duration
                    If y.periodType = enumPeriodType.Instant Then
                        If x.endDate <= y.instant Then
                            ret = 1
                        Else
                            ret = -1
                        End If
                    Else
                        ret = 1
                    End If
                Case Else
                    '  We really don't know
                    ret = 1
            End Select
        Else
            Select Case x.periodType
                Case enumPeriodType.Instant
                    ret = y.instant.compareTo(x.instant)
                Case enumPeriodType.duration
                    ret = y.endDate.compareTo(x.endDate)
                    If ret = 0 Then
                        ret = x.startDate.compareTo(y.startDate)
                    End If
                Case Else
                    ret = 0
            End Select
        End If
        ' Ascending order just flips the sign of whichever result was chosen above.
        If sortAscending Then ret = 0 - ret
        Return ret
    End Function
    ''' <summary>
    ''' Durations must match on both start and end, and instants on their date. Any two forever
    ''' periods are equal. Only an unrecognised type on x throws; an unrecognised type on y with a
    ''' known x gives False.
    ''' </summary>
    Public Function equatePeriods(x As classXbrlContext.classPeriod, y As classXbrlContext.classPeriod) As Boolean
        If x Is y Then Return True
        If x Is Nothing OrElse y Is Nothing Then Return False
        Select Case x.periodType
            Case enumPeriodType.duration
                If y.periodType = enumPeriodType.duration Then
                    Return x.startDate.Value = y.startDate.Value AndAlso x.endDate.Value = y.endDate.Value
                Else
                    Return False
                End If
                '  This means both are instant date
            Case enumPeriodType.Instant
                If y.periodType = enumPeriodType.Instant Then
                    Return x.instant.Value = y.instant.Value
                Else
                    Return False
                End If
            Case enumPeriodType.forever
                Return y.periodType = enumPeriodType.forever
            Case Else
                Throw New unknownPeriodTypeException(x.periodType.ToString)
        End Select
    End Function
    ''' <summary>
    ''' Matching is case sensitive. "Quarter" with 3 gives "Q3", and "Year" ignores number. Any
    ''' unlisted type, such as "quarter", yields "X".
    ''' </summary>
    Public Function getXBRLFiscalPeriodFocus(type As String, number As Integer) As String
        '   The application ID uses one of 4 designators
        '   FY=fiscal year
        '   Q=quarter and integer
        '   M=month and integer
        '   O for other and 4 digit integer
        Select Case type
            Case "Year"
                Return "FY"
            Case "Quarter"
                Return "Q" & number.ToString
            Case "Month"
                Return "M" & number.ToString
            Case "Other"
                Return "O" & number.ToString
        End Select
        Return "X"
    End Function
    ''' <summary>
    ''' Starts from the type's hash and Xors in the dates. Forever and other types hash on their
    ''' type alone, in line with equatePeriods treating all forever periods as equal. Because Xor is
    ''' symmetric, swapping start and end gives the same hash.
    ''' </summary>
    Public Function hashPeriod(period As classXbrlContext.classPeriod) As Integer
        Dim ret As Integer = period.periodType.GetHashCode
        Select Case period.periodType
            Case enumPeriodType.Instant
                ret = ret Xor period.instant.GetHashCode
            Case enumPeriodType.duration
                ret = ret Xor period.startDate.GetHashCode() Xor period.endDate.GetHashCode
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' The style is masked with styles to pick the layout, while the notPeriod flag is tested
    ''' separately as a bit. Packed joins parts with a space or dash. OneLine puts a line break
    ''' between them, so 2021-01-01 to 2021-03-31 becomes the two short dates on separate lines. A
    ''' masked style matching neither case returns an empty string.
    ''' </summary>
    Public Function getPeriodTitle(period As classXbrlContext.classPeriod, Optional style As enumPeriodTitleStyle = enumPeriodTitleStyle.oneLine, Optional ByVal terse As Boolean = True) As String
        Dim ret As String = ""

        Select Case style And enumPeriodTitleStyle.styles
            Case enumPeriodTitleStyle.packed
                Select Case period.periodType
                    Case enumPeriodType.Instant
                        ret = period.instant.Value.ToShortDateString
                    Case enumPeriodType.duration
                        If style And enumPeriodTitleStyle.notPeriod Then
                            ret = getPeriodPreface(period, terse) & " " & period.endDate.Value.ToShortDateString
                        Else
                            ret = period.startDate.Value.ToShortDateString & "-" &
                                period.endDate.Value.ToShortDateString
                        End If
                    Case enumPeriodType.forever
                        ret = "Forever"
                    Case Else
                        ret = period.periodType.ToString()
                End Select
            Case enumPeriodTitleStyle.oneLine
                Select Case period.periodType
                    Case enumPeriodType.Instant
                        ret = period.instant.Value.ToShortDateString()
                    Case enumPeriodType.duration
                        If style And enumPeriodTitleStyle.notPeriod Then
                            ret = getPeriodPreface(period, terse) & vbNewLine &
                                period.endDate.Value.ToShortDateString()
                        Else
                            ret = period.startDate.Value.ToShortDateString() & vbNewLine &
                                period.endDate.Value.ToShortDateString()
                        End If
                    Case enumPeriodType.forever
                        ret = "Forever"
                    Case Else
                        ret = period.periodType.ToString()
                End Select
        End Select
        Return ret
    End Function
    ''' <summary>
    ''' The day count is inclusive: 2021-01-01 to 2021-03-31 gives DateDiff 89 plus 1 = 90, so "Q1"
    ''' joined directly to the end date gives "Q12021-03-31". Select Case takes the first matching
    ''' range, so 65 days counts as M2. Counts in the gaps, such as 120, give "D120" plus the date.
    ''' </summary>
    Public Function guessPeriodId(period As classXbrlContext.classPeriod) As String
        Dim ret As String = ""
        Dim d As Long
        Select Case period.periodType
            Case enumPeriodType.duration
                'get days in period
                d = DateDiff(DateInterval.Day, period.startDate.Value, period.endDate.Value) + 1
                Select Case d
                    Case 21 To 34
                        ret = "M"
                    Case 42 To 65
                        ret = "M2"
                    Case 65 To 115
                        ret = "Q1"
                    Case 155 To 205
                        ret = "Q2"
                    Case 245 To 295
                        ret = "Q3"
                    Case 340 To 390
                        ret = "FY"
                    Case Else
                        ret = "D" & d.ToString
                End Select
                ret &= period.endDate.Value.ToString("yyyy-MM-dd")
            Case enumPeriodType.Instant
                ' Instants use the "FI" prefix with the ISO-style date, e.g. "FI2021-12-31". The
                ' format string is fixed, so the id does not vary with culture.
                ret = "FI" & period.instant.Value.ToString("yyyy-MM-dd")
            Case enumPeriodType.forever
                ret = "Forever"
            Case Else
                ret = period.periodType.ToString
        End Select
        Return ret
    End Function
    ''' <summary>
    ''' Uses the same day ranges as guessPeriodId but omits the date. Forever gives "FV" here rather
    ''' than "Forever", and any other period type gives an empty string.
    ''' </summary>
    Public Function guessPeriodIdPrefix(period As classXbrlContext.classPeriod) As String
        Dim ret As String = ""
        Select Case period.periodType
            Case enumPeriodType.duration
                'get days in period
                Dim d As Long = DateDiff(DateInterval.Day, period.startDate.Value, period.endDate.Value) + 1
                Select Case d
                    Case 21 To 34
                        ret = "M"
                    Case 42 To 65
                        ret = "M2"
                    Case 65 To 115
                        ret = "Q1"
                    Case 155 To 205
                        ret = "Q2"
                    Case 245 To 295
                        ret = "Q3"
                    Case 340 To 390
                        ret = "FY"
                    Case Else
                        ret = "D" & d.ToString
                End Select
            Case enumPeriodType.Instant
                ret = "FI"
            Case enumPeriodType.forever
                ret = "FV"
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Uses the same inclusive day ranges as guessPeriodId, with terse or spelled-out wording. The
    ''' 42 to 65 terse label keeps a trailing space, which getPeriodTitle follows with another
    ''' separator. Every period type reaches a case, so the text depends only on type and length.
    ''' </summary>
    Public Function getPeriodPreface(period As classXbrlContext.classPeriod, Optional terse As Boolean = True) As String
        Dim ret As String = "Unknown"

        Select Case period.periodType
            Case enumPeriodType.duration
                'get days in period
                Dim d As Long = DateDiff(DateInterval.Day, period.startDate.Value, period.endDate.Value) + 1
                If terse Then
                    Select Case d
                        Case 21 To 34
                            ret = "Month"
                        Case 42 To 65
                            ret = "2 Months "
                        Case 65 To 115
                            ret = "Q Ending"
                        Case 155 To 205
                            ret = "Q2 Ending"
                        Case 245 To 295
                            ret = "Q3 Ending"
                        Case 340 To 390
                            ret = "FY Ending"
                        Case Else
                            ret = d.ToString & " D Ending"
                    End Select
                Else
                    Select Case d
                        Case 21 To 34
                            ret = "Month ending"
                        Case 42 To 65
                            ret = "2 months ending"
                        Case 65 To 115
                            ret = "Quarter Ending"
                        Case 155 To 205
                            ret = "2nd Quarter Ending"
                        Case 245 To 295
                            ret = "3rd Quarter Ending"
                        Case 340 To 390
                            ret = "Year Ending"
                        Case Else
                            ret = d.ToString & " Days Ending"
                    End Select
                End If
            Case enumPeriodType.Instant
                If terse Then
                    ret = "Date"
                Else
                    ret = "Moment in Time Ending"
                End If
            Case enumPeriodType.forever
                ret = "Forever"
            Case Else
                ret = period.periodType.ToString
        End Select

        Return ret
    End Function
End Module
