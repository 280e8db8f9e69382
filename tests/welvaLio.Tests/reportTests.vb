Imports System.Reflection
Imports C1.Win.FlexReport
Imports libCommon
Imports libInstance

' The contract schedules report: Print opens formContractSchedules, whose two reports are
' fed by classFRRContractsInProgress / classFRRCompletedContracts (classFRRecordset); the form is
' driven through its own buttons and handlers, and the recordsets are read as the report reads them.
Public Class reportTests

#Region "support"

    ''' <summary>
    ''' Looks for an instance property first, then a field, public or not; with neither, GetField
    ''' gives Nothing and the GetValue call throws a NullReferenceException, so a renamed member
    ''' fails here.
    ''' </summary>
    Private Shared Function member(o As Object, name As String) As Object
        Const flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        ' Reflection with NonPublic finds private members declared on the form's own class only,
        ' not private members of base classes.
        Dim p = o.GetType.GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType.GetField(name, flags).GetValue(o)
    End Function

    Private Shared Sub invoke(o As Object, name As String, ParamArray args As Object())
        ' Only non-public instance methods are found; an exception thrown inside the handler
        ' arrives wrapped in a TargetInvocationException.
        o.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Sub


    ''' <summary>The form as classWbContracts.showReport sets it up, shown without a modal loop.</summary>
    Private Shared Function newSchedules(instance As classInstance, era As classEras.classEra) As formContractSchedules
        Dim f As New formContractSchedules(instance)
        ' The period is assigned after construction and before Show.
        f.era = era
        f.Show()
        Return f
    End Function

    Private Shared Function report(f As formContractSchedules, name As String) As C1FlexReport
        ' DirectCast throws an InvalidCastException if the member is not a C1FlexReport.
        Return DirectCast(member(f, name), C1FlexReport)
    End Function

    ''' <summary>The values of one field over the records of the report's recordset, read as the report reads them.</summary>
    Private Shared Function values(fr As C1FlexReport, fieldName As String) As List(Of Object)
        Dim rs = DirectCast(fr.DataSource.Recordset, classFRRecordset)
        ' A field name missing from GetFieldNames gives an index of -1.
        Dim index = Array.IndexOf(rs.GetFieldNames, fieldName)
        Dim list As New List(Of Object)
        ' The cursor is shared with the report, so it is rewound first; each call reads every
        ' record from the start and leaves the cursor at EOF.
        rs.MoveFirst()
        Do While Not rs.EOF
            list.Add(rs.GetFieldValue(index))
            rs.MoveNext()
        Loop
        Return list
    End Function

    Private Shared Function sum(fr As C1FlexReport, fieldName As String, Optional count As Integer = Integer.MaxValue) As Decimal
        ' Take(count) limits the sum to the first count records; with 16 this leaves out the
        ' trailing ZZ row, since the in-progress totals cover only the 16 contracts in progress.
        Return values(fr, fieldName).Take(count).Sum(Function(v) CDec(v))
    End Function

#End Region

    <Fact>
    Public Sub printShowsTheContractsInProgressAndTheCompletedContractsOfThePeriodWithTotals()
        ' Program globals are set up before formMain2 is created, as Sub Main does.
        initializeProgramGlobals()
        Using main As New welvaLio.formMain2
            main.Show()
            Application.DoEvents()
            Dim instance = DirectCast(member(main, "instance"), classInstance)
            Dim era2 = instance.eras.dicEras("era_2")
            Dim seen As Boolean, failure As Exception = Nothing
            ' The tick runs while RAMPrint_Click is still inside its call; seen is checked right
            ' after that call returns, so the test depends on the call not returning until the
            ' schedules form is closed.
            Dim timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Every 50 ms the open forms are searched for a visible schedules form; until
                    ' one is shown the tick does nothing.
                    Dim f = Application.OpenForms.OfType(Of formContractSchedules).FirstOrDefault(Function(x) x.Visible)
                    If f Is Nothing Then Return
                    ' The timer stops before the asserts so that a later tick cannot run this
                    ' block a second time.
                    timer.Stop()
                    ' An exception thrown inside a Tick handler would not reach the test, so it is
                    ' kept in failure and thrown again once RAMPrint_Click returns.
                    Try
                        ' the in-progress sheet is active, so the in-progress schedule is shown first
                        Assert.True(f.rtbContractsInProgress.Pressed)
                        Dim fr = report(f, "frContractsInProgress")
                        Dim numbers = values(fr, "ContractNumber")
                        Dim inProgress = instance.contracts.getContractsInProgress(era2, False, Date.MinValue, Date.MinValue)
                        ' the contracts in progress by number, then ZZ, awarded but not started (included by default)
                        Assert.Equal(inProgress.Select(Function(c) c.ContractNumber).OrderBy(Function(n) n).ToList, numbers.Take(16).Cast(Of String).ToList)
                        Assert.Equal("ZZ", numbers.Last)
                        ' Both value lists come from the same records in the same order, so the
                        ' index of WW-0011 among the numbers also selects its totalContract.
                        Assert.Equal(2267667D, values(fr, "totalContract")(numbers.IndexOf("WW-0011")))
                        Dim totals = instance.contracts.getContractInProgressTotals(era2)
                        Assert.Equal(totals.totalContract, sum(fr, "totalContract", 16))
                        Assert.Equal(totals.ContractRevenueEarnedToDate, sum(fr, "ContractRevenueEarnedToDate", 16))
                        Assert.Equal(totals.CostsAndEarningsInExcessOfBillings, sum(fr, "CostsAndEarningsInExcessOfBillings", 16))
                        Assert.Equal(totals.BillingsInExcessOfCostAndEarnings, sum(fr, "BillingsInExcessOfCostAndEarnings", 16))
                        Assert.Equal("Example Contractor, Inc.", fr.Parameters("entityName").Value)
                        Assert.Equal(era2.getLongTitle, fr.Parameters("periodTitle").Value)

                        ' Pressing the completed toggle switches the form to the completed report,
                        ' which is read in turn.
                        f.rtbCompletedContracts.Pressed = True
                        fr = report(f, "frCompletedContracts")
                        numbers = values(fr, "ContractNumber")
                        Assert.Equal(17, numbers.Count)
                        Assert.Contains("VV-0003", numbers)
                        Dim completedTotals = instance.contracts.getCompletedContractTotals(era2)
                        ' No count is passed, so all 17 completed rows are summed.
                        Assert.Equal(completedTotals.finalGrossProfit, sum(fr, "finalGrossProfit"))
                        Assert.Equal(completedTotals.currentYearsRevenue, sum(fr, "currentYearsRevenue"))
                        Assert.Equal(completedTotals.priorYearsCost, sum(fr, "priorYearsCost"))
                        seen = True
                    Catch ex As Exception
                        failure = ex
                    End Try
                    ' Close is invoked whether or not the asserts passed, so the print call can
                    ' return and the test does not hang.
                    invoke(f, "closeButton_Click")
                End Sub
            timer.Start()
            ' The main form and EventArgs.Empty are passed as the handler's sender and event
            ' arguments.
            invoke(main, "RAMPrint_Click", main, EventArgs.Empty)
            timer.Dispose()
            ' The captured exception is kept as the inner exception, so the failing assert's
            ' message survives.
            If failure IsNot Nothing Then Throw New Exception("schedules", failure)
            Assert.True(seen)
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub settingsPanelOkReachesTheRenderedScheduleAndResetRestoresTheDefaults()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        Using f = newSchedules(instance, era2)
            f.rtbContractsInProgress.Pressed = True
            ' Opening the settings panel makes its inputs visible, as asserted next.
            invoke(f, "rbSettings_Click")
            Assert.True(DirectCast(member(f, "ipSettings"), Control).Visible)
            DirectCast(member(f, "itbEntityName"), C1.Win.C1InputPanel.InputTextBox).Text = "Jalnovex Builders"
            DirectCast(member(f, "itbPeriodTitle"), C1.Win.C1InputPanel.InputTextBox).Text = "Year 2020"
            DirectCast(member(f, "itbContractsInProgressScheduleLabel"), C1.Win.C1InputPanel.InputTextBox).Text = "Schedule 2"
            DirectCast(member(f, "icbShowNoteLabels"), C1.Win.C1InputPanel.InputCheckBox).Checked = True
            ' OK closes the panel and applies the four inputs to the report parameters checked
            ' below.
            invoke(f, "ibOK_Click", Nothing, EventArgs.Empty)

            Assert.False(DirectCast(member(f, "ipSettings"), Control).Visible)
            Dim fr = report(f, "frContractsInProgress")
            Assert.Equal("Jalnovex Builders", fr.Parameters("entityName").Value)
            Assert.Equal("Year 2020", fr.Parameters("periodTitle").Value)
            Assert.Equal("Schedule 2", fr.Parameters("contractsInProgressScheduleLabel").Value)
            Assert.Equal(True, fr.Parameters("showNoteLabels").Value)

            ' Refresh puts back the defaults: the entity name from the instance, the period's long
            ' title and note labels off.
            invoke(f, "ibRefresh_Click", Nothing, EventArgs.Empty)
            Assert.Equal("Example Contractor, Inc.", fr.Parameters("entityName").Value)
            Assert.Equal(era2.getLongTitle, fr.Parameters("periodTitle").Value)
            Assert.Equal(False, fr.Parameters("showNoteLabels").Value)
        End Using
    End Sub

    <Fact>
    Public Sub greyBarButtonAndColourReachTheRenderedSchedule()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        Using f = newSchedules(instance, era2)
            f.rtbCompletedContracts.Pressed = True
            Dim fr = report(f, "frCompletedContracts")
            Assert.Equal(True, fr.Parameters("showGreyBar").Value)
            ' Colours are compared by ToArgb because Color equality also compares how a colour was
            ' made, so a named colour and FromArgb with the same channels differ.
            Assert.Equal(Color.FromArgb(217, 217, 217).ToArgb, CType(fr.Parameters("greyBarColor").Value, Color).ToArgb)

            DirectCast(member(f, "rtbShowGreyBar"), C1.Win.Ribbon.RibbonToggleButton).Pressed = False
            ' The toggle changes the parameter at once, with no OK.
            Assert.Equal(False, fr.Parameters("showGreyBar").Value)
            ' what the grey bar colour button stores once the colour dialog is answered with OK
            f.GetType.GetProperty("greyBarColor", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, Color.LightCyan)
            ' The stored colour reaches the parameter straight away.
            Assert.Equal(Color.LightCyan.ToArgb, CType(fr.Parameters("greyBarColor").Value, Color).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub contractsAwardedNotStartedAppearOnlyWhenIncludedAndWithinTheirDates()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        Using f = newSchedules(instance, era2)
            f.rtbContractsInProgress.Pressed = True
            Dim fr = report(f, "frContractsInProgress")
            ' ZZ is awarded 1/1/2021: after the period, before today
            Assert.Contains("ZZ", values(fr, "ContractNumber"))

            Dim include = DirectCast(member(f, "icbIncludeAwardedNotStarted"), C1.Win.C1InputPanel.InputCheckBox)
            ' Unchecking takes effect without OK being clicked.
            include.Checked = False
            Assert.DoesNotContain("ZZ", values(fr, "ContractNumber"))
            ' Without ZZ exactly the 16 contracts in progress remain.
            Assert.Equal(16, values(fr, "ContractNumber").Count)

            ' included again, but the window ends with the period
            invoke(f, "rbSettings_Click")
            include.Checked = True
            ' The window now ends with the period on 12/31/2020, before ZZ's award on 1/1/2021, so
            ' ZZ falls outside it although it is included.
            DirectCast(member(f, "idpAwardedNotStartedBefore"), C1.Win.C1InputPanel.InputDatePicker).Value = era2.endDate.Value
            invoke(f, "ibOK_Click", Nothing, EventArgs.Empty)
            Assert.DoesNotContain("ZZ", values(fr, "ContractNumber"))
        End Using
    End Sub

End Class
