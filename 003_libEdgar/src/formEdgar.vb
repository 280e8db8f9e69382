' Lets the user pick a year and quarter, downloads that quarter's EDGAR XBRL full index, and lists
' its 8- and 10-series filings by company for selection. Work runs through events: a year or
' quarter change calls lookupEntities, which asks edgar.getFile for the index, and rbLoad asks it
' for the chosen submission. edgar raises startWebFile and completeWebFile, and completeWebFile
' dispatches on the web file's type string. A completed submission fills filing, zips it into
' memoryStream, sets cancelled to False and closes the form, so callers read those members after
' the form closes.
Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1InputPanel
Imports C1.Win.C1Ribbon
Imports System.Array
Imports C1.Report
Imports libCommon
Imports libCommon.moduleDatagrid
Imports libCommon.moduleMessages
Imports libCommon.moduleParameters
Imports libCommon.moduleThemes
Imports libXBRL
Public Class formEdgar
    ''' <summary>
    ''' Raised while the year list is filled on load, so that filling it does not start index
    ''' downloads.
    ''' </summary>
    Private suspendLookup As Boolean = False
    Private WithEvents timer As Timer = New Timer
    ''' <summary>
    ''' Fetches web files and reports progress through the startWebFileLoad and completeWebFile
    ''' events, which the Load handler wires up.
    ''' </summary>
    Private edgar As classLibraryEdgar = New classLibraryEdgar

    ''' <summary>
    ''' Rows of the loaded quarter's index, keeping only 8- and 10-series form types; each index
    ''' load clears and rebuilds it.
    ''' </summary>
    Private entries As List(Of classEdgarIndexEntry) = New List(Of classEdgarIndexEntry)

    Property archiveFileName As String
    ''' <summary>
    ''' Assigned through its backing field _memoryStream when a submission has been zipped; it is
    ''' only meaningful when cancelled is False.
    ''' </summary>
    ReadOnly Property memoryStream As MemoryStream
    ''' <summary>
    ''' Starts as True, so closing the form by any route other than a completed submission reports a
    ''' cancel.
    ''' </summary>
    Public cancelled As Boolean = True

    Public state As Integer = 0

    Private Enum enumState
        normal = 0
        companiesLoaded = 1
        reportSelected = 2
        fileGetStarted = 4
        fileGetCancelled = 8
        fileGetCompleted = 16
    End Enum

    Public filing As classEdgarFiling
    Public selectedIndexEntry As classEdgarIndexEntry

    Private Sub form_Edgar_Load(sender As Object, e As EventArgs) Handles Me.Load
        suspendLookup = True
        ' Lists years from the current one back to 1994, newest first, and shows the current year
        ' as the choice.
        For i = Year(Now) To 1994 Step -1
            icbYear.Items.AddText(i.ToString)
            icbYear.Text = Year(Now).ToString
        Next
        suspendLookup = False
        Dim vectorGraphics = New classVectorGraphics

        ' An ImageRecolor colour with zero alpha gives black icons; otherwise the icons take the
        ' status bar's arrow colour.
        Dim tc As Color = getThemeColor("C1Ribbon\StatusBar\Default\ImageRecolor")
        If tc.A = 0 Then
            tc = Color.Black
        Else
            tc = getThemeColor("C1Ribbon\StatusBar\Default\ArrowColor")
        End If

        rbLoad.SmallImage = vectorGraphics.getResourceImage(libCommon.My.Resources.Resources.svgWeb, defaultSmallImageSizeInTwips, tc)
        rbCancel.SmallImage = vectorGraphics.getResourceImage(libCommon.My.Resources.Resources.svgCancel, defaultSmallImageSizeInTwips, tc)


        AddHandler edgar.startWebFileLoad, AddressOf startWebFile
        AddHandler edgar.completeWebFile, AddressOf completeWebFile

        ' Used as a one-shot delay: two seconds after an index loads, timer_Tick hides the
        ' progress bar and status label.
        timer.Enabled = False
        timer.Interval = 2000
        rpbStatus.Visible = False
        rlStatus.Visible = False
    End Sub

    Private Sub startWebFile(sender As Object, e As webFileArgs)
        ' Stops a pending hide from a previous load, which would otherwise blank the status of
        ' this new download.
        timer.Enabled = False
        rlStatus.Text = "Web download started"
        rpbStatus.Minimum = 0
        rpbStatus.Maximum = 100
        rpbStatus.Value = 0
        rpbStatus.Visible = True
        rlStatus.Visible = True
        rbLoad.Enabled = False
    End Sub


    Private Sub completeWebFile(sender As Object, e As webFileArgs)
        rpbStatus.Visible = False
        rbLoad.Enabled = True
        If e.cancelled Then
            rlStatus.Text = "Web file read cancelled"
        Else
            rlStatus.Text = "Web file read complete"
            Dim wf = e.webFile
            Select Case wf.type
                Case "loadXbrlIndex"
                    entries.Clear()
                    ' Index lines have five pipe-separated fields; header lines fail the count or
                    ' numeric-CIK test and are skipped.
                    Using streamReader = New StreamReader(e.stream)
                        Dim line = streamReader.ReadLine()
                        While Not line Is Nothing
                            Dim m = line.Split("|"c)
                            If m.Count = 5 AndAlso IsNumeric(m(0)) Then
                                Dim en = New classEdgarIndexEntry
                                With en
                                    .cik = m(0)
                                    .companyName = m(1)
                                    .formType = m(2)
                                    If IsDate(m(3)) Then
                                        .dateFiled = m(3)
                                    End If
                                    .fileName = m(4)
                                End With
                                ' Only the part before the first dash is tested: "10-K", "10-Q/A"
                                ' and "8-K" give "10", "10" and "8" and are kept, while "S-1"
                                ' gives "S" and is dropped.
                                Dim ty = en.formType.Split("-"c)
                                If ty.Count > 0 Then
                                    If ty(0) = "8" Or ty(0) = "10" Then
                                        entries.Add(en)
                                    End If
                                End If
                            End If
                            line = streamReader.ReadLine()
                        End While
                    End Using
                    ' Disposing the StreamReader already closes the stream it reads, so this
                    ' second close has no further effect.
                    e.stream.Close()
                    rpbStatus.Value = 0
                    ' Rebuilds the company list with the current search text, so a search typed
                    ' before the load still applies.
                    filterCIKs()
                    icbCompanyName.Enabled = True
                    icbForm.Enabled = True
                    timer.Enabled = True
                Case "submission"
                    ' The index entry that rbLoad_Click stored in the web file's tag, used below
                    ' to recognise the inline XBRL main document.
                    selectedIndexEntry = wf.tag
                    Using streamReader = New StreamReader(e.stream)
                        Dim s = streamReader.ReadToEnd
                        Dim lst = edgar.getListOfEdgarSubmissionDocuments(s)
                        filing = New classEdgarFiling
                        For Each r In lst
                            Console.WriteLine("document TYPE:{0} FILENAME:{1} DESCRIPTION:{2}", r.type, r.fileName, r.description)

                            Select Case r.type
                                Case "EX-101.SCH"
                                    filing.fileNameSchema = r.fileName
                                    filing.xDocSchema = r.xDocument

                                ' A document whose type equals the filing's own form type, for
                                ' example "10-K", counts as the fact instance only when it parsed
                                ' to XML, which marks inline XBRL. Later matches overwrite earlier
                                ' ones, so with both this and an EX-101.INS, whichever is listed
                                ' last sets the facts.
                                Case selectedIndexEntry.formType
                                    If Not IsNothing(r.xDocument) Then
                                        filing.fileNameFacts = r.fileName
                                        filing.xDocIns = r.xDocument
                                        filing.isInlineXBRL = True
                                    End If

                                Case "EX-101.INS"
                                    filing.fileNameFacts = r.fileName
                                    filing.xDocIns = r.xDocument
                                    filing.isInlineXBRL = False

                                Case "EX-101.CAL"
                                    filing.fileNameCal = r.fileName
                                    filing.xDocCal = r.xDocument

                                Case "EX-101.LAB"
                                    filing.fileNameLab = r.fileName
                                    filing.xDocLab = r.xDocument

                                Case "EX-101.DEF"
                                    filing.fileNameDef = r.fileName
                                    filing.xDocDef = r.xDocument

                                Case "EX-101.PRE"
                                    filing.fileNamePre = r.fileName
                                    filing.xDocPre = r.xDocument
                            End Select
                        Next
                    End Using
                    ' The zip is built only after every document is assigned; cancelled is cleared
                    ' before Close so the caller treats memoryStream as valid.
                    _memoryStream = filing.toZip
                    cancelled = False
                    Me.Close()
            End Select
        End If
    End Sub

    Private Sub demoMSToFile(msArchive As MemoryStream)
        Using fileStream = New FileStream("C:\Temp\test4.zip", FileMode.Create)
            msArchive.Seek(0, SeekOrigin.Begin)
            msArchive.CopyTo(fileStream)
        End Using
    End Sub


    Private Sub filterCIKs()
        Application.UseWaitCursor = True

        ' Distinct with the CIK comparer keeps one entry per company, and its name is the one
        ' shown. The filter is case-insensitive, and an empty search text matches every name
        ' because Contains("") is True.
        Dim companies As List(Of classEdgarIndexEntry) = entries.Distinct(New edgarIndexEqualityComparerByCIK).Where(
            Function(x) x.companyName.ToUpper.Contains(itbSearchText.Text.ToUpper)
            ).OrderBy(Function(x) x.companyName).ToList

        icbCompanyName.Items.Clear()
        For Each company In companies
            Dim indx = icbCompanyName.Items.AddText(company.companyName)
            icbCompanyName.Items(indx).Tag = company
        Next

        ' Selecting the first company fills icbForm with its filings through the selection-changed
        ' handler; with no match, both the list and the text are cleared and the box is disabled.
        If icbCompanyName.Items.Count > 0 Then
            icbCompanyName.SelectedIndex = 0
            icbCompanyName.Enabled = True
        Else
            icbCompanyName.SelectedIndex = -1
            icbCompanyName.Text = ""
            icbCompanyName.Enabled = False
        End If
        Application.UseWaitCursor = False
    End Sub

    Private Sub icbCompanyName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles icbCompanyName.SelectedIndexChanged
        If icbCompanyName.SelectedIndex > -1 AndAlso Not icbCompanyName.SelectedItem Is Nothing Then
            Dim selectedEntry = CType(icbCompanyName.SelectedItem.tag, classEdgarIndexEntry)
            ' Lists every indexed filing for the chosen company's CIK, ordered by form type and
            ' shown with its filing date, for example "10-K   (date)".
            Dim lst = entries.Where(Function(x) x.cik = selectedEntry.cik).OrderBy(Function(x) x.formType).ToList
            icbForm.Items.Clear()
            For Each entry In lst
                Dim indx = icbForm.Items.AddText(entry.formType + "   (" + entry.dateFiled.ToShortDateString + ")")
                icbForm.Items(indx).Tag = entry
            Next
            ' No filing starts selected, so rbLoad_Click does nothing until the user picks one.
            icbForm.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Both year and quarter changes request a new index, but lookupEntities acts only once a
    ''' quarter is selected.
    ''' </summary>
    Private Sub Period_SelectedIndexChanged(sender As Object, e As EventArgs) Handles icbYear.SelectedIndexChanged, icbQuarter.SelectedIndexChanged
        If Not suspendLookup Then
            lookupEntities()
        End If
    End Sub

    Private Sub lookupEntities()
        If Not suspendLookup Then
            If Not icbQuarter.SelectedItem Is Nothing Then
                Dim wf = New classWebFile
                With wf
                    ' Builds the path from the year text and the quarter's tag, for example
                    ' ".../full-index/<year>/QTR1/xbrl.idx", under the EDGAR Archives address the
                    ' EDGAR_ADDRESS environment variable gives (EDGAR's own by default).
                    .uri = New Uri(If(Environment.GetEnvironmentVariable("EDGAR_ADDRESS"), "https://www.sec.gov/Archives/") + "edgar/full-index/" + icbYear.Text + "/" & icbQuarter.SelectedItem.tag & "/" & "xbrl.idx")
                    .type = "loadXbrlIndex"
                    .tag = Nothing
                End With
                ' Asynchronous: the result arrives later in completeWebFile with type
                ' "loadXbrlIndex".
                edgar.getFile(wf, Me, rpbStatus, rlStatus)
            End If
        End If
    End Sub

    Private Sub rbLoad_Click(sender As Object, e As EventArgs) Handles rbLoad.Click
        If icbForm.SelectedIndex >= 0 Then
            Dim entry = CType(icbForm.SelectedItem.tag, classEdgarIndexEntry)
            Dim wf = New classWebFile
            With wf
                ' The index's file name is a path relative to the Archives root, so it is appended
                ' directly.
                .uri = New Uri(If(Environment.GetEnvironmentVariable("EDGAR_ADDRESS"), "https://www.sec.gov/Archives/") + entry.fileName)
                .type = "submission"
                .tag = entry
            End With
            ' Its completion runs the "submission" branch of completeWebFile, which closes the
            ' form.
            edgar.getFile(wf, Me, rpbStatus, rlStatus)
        End If
    End Sub

    Private Sub rbCancel_Click(sender As Object, e As EventArgs) Handles rbCancel.Click
        ' Stops any download in progress before closing, so completeWebFile does not later
        ' overwrite the cancelled result.
        edgar.cancelWebFileLoad()
        cancelled = True
        Me.Close()
    End Sub

    Private Sub itbSearchText_TextChanged(sender As Object, e As EventArgs) Handles itbSearchText.TextChanged
        ' Refilters the companies on each keystroke, which also resets the company selection to
        ' the first match.
        filterCIKs()
    End Sub

    Private Sub setControls()
        icbYear.Enabled = True
        icbQuarter.Enabled = True
        itbSearchText.Enabled = False
        icbCompanyName.Enabled = False
        icbForm.Enabled = False
        rbLoad.Enabled = False

        If (state And (enumState.companiesLoaded Or enumState.reportSelected)) <> 0 Then
            itbSearchText.Enabled = True
            icbCompanyName.Enabled = True
            rbLoad.Enabled = False
        End If
        If (state And (enumState.fileGetStarted)) <> 0 Then
            icbYear.Enabled = False
            icbQuarter.Enabled = False
            itbSearchText.Enabled = False
            icbCompanyName.Enabled = False
            icbForm.Enabled = False
            rbLoad.Enabled = False
        End If

    End Sub

    Private Sub printEntryFormTypes()
        Dim formTypes = entries.Select(Function(entry) entry.formType).Distinct
        For Each rr In formTypes

        Next
    End Sub

    ''' <summary>
    ''' Disables itself first, so the hide runs once per enable.
    ''' </summary>
    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        timer.Enabled = False
        rpbStatus.Visible = False
        rlStatus.Visible = False
    End Sub

    Private Sub form_Edgar_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Detaches the theme controller's theme as the form closes.
        C1ThemeController1.Theme = Nothing

     End Sub
End Class
