Imports libCommon.moduleSysEnums
Imports libInstance
Imports libInstance.classContracts
Imports libInstance.classContracts.classContract

' 004_libInstance: the demo instance, the contracts of a period with their totals, the
' validation rules of the contract form and the file round trip.
Public Class instanceTests


    ''' <summary>
    ''' loadDemoInstance returns the demo instance and hands back its era_2 period through era2,
    ''' which each test here queries; the 12/31/2020 end date asserted below is what the
    ''' awarded-not-started cases turn on.
    ''' </summary>
    <Fact>
    Public Sub demoFillsThePeriodsAndSortsContractsByTheirDates()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        Assert.True({"era_0", "era_1", "era_2"}.All(Function(id) instance.eras.dicEras.ContainsKey(id)))
        Assert.Equal(#12/31/2020#, era2.endDate.Value)
        ' Era_2 has 16 contracts in progress and 17 completed, which accounts for 16 + 17 = 33 of
        ' the 34, so one contract is in neither list; ZZ is not among those in progress.
        Assert.Equal(34, instance.contracts.dicContracts.Count)

        ' False leaves awarded-not-started contracts out, so ZZ, awarded but not started, is
        ' absent from these 16.
        Dim inProgress = instance.contracts.getContractsInProgress(era2, False, Date.MinValue, Date.MinValue)
        Dim completed = instance.contracts.getCompletedContracts(era2)
        Assert.Equal(16, inProgress.Count)
        Assert.Equal(17, completed.Count)
        Assert.Contains(inProgress, Function(c) c.ContractNumber = "WW-0011")
        Assert.Contains(completed, Function(c) c.ContractNumber = "VV-0003")
        Assert.DoesNotContain(inProgress, Function(c) c.ContractNumber = "ZZ")
        ' ZZ is awarded but not started: listed only when asked for
        Dim withAwarded = instance.contracts.getContractsInProgress(era2, True, era2.endDate.Value, Date.Today)
        ' The two dates passed are the period end 12/31/2020 and today, and ZZ's award on 1/1/2021
        ' lies between them.
        Assert.Contains(withAwarded, Function(c) c.ContractNumber = "ZZ")
        ' with fiscal years sorted ascending, two periods (forever among them) compare alike both ways round
        libCommon.moduleSysGeneral.user.settings.setValue("sortFiscalYearsAscending", True)
        Try
            Dim eras = instance.eras.dicEras.Values.ToList
            ' Every ordered pair is checked, each era against itself too, so a.CompareTo(a) must
            ' give 0, the only sign equal to its own negation; if era_0 sorts before era_1 with
            ' -1, era_1 against era_0 must give +1.
            Assert.All(eras, Sub(a) Assert.All(eras, Sub(b) Assert.Equal(-Math.Sign(b.CompareTo(a)), Math.Sign(a.CompareTo(b)))))
        Finally
            ' The setting lives in the shared user settings, so it is put back in Finally, even
            ' when an assert fails, to leave the sort order of later tests unchanged.
            libCommon.moduleSysGeneral.user.settings.setValue("sortFiscalYearsAscending", False)
        End Try
    End Sub

    <Fact>
    Public Sub figuresOfAContractAndTheTotalsOfThePeriodAgree()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        Dim inProgress = instance.contracts.getContractsInProgress(era2, False, Date.MinValue, Date.MinValue)
        Dim ww = inProgress.Single(Function(c) c.ContractNumber = "WW-0011")
        Assert.Equal(2267667D, ww.totalContract)
        Assert.Equal(1640927D, ww.contractCostsIncurredToDateAdjusted)
        ' Earned revenue is rounded before the comparison because it may carry a fraction; the
        ' total and the adjusted cost are compared exactly.
        Assert.Equal(1783116D, Math.Round(ww.ContractRevenueEarnedToDate))

        Dim totals = instance.contracts.getContractInProgressTotals(era2)
        ' The totals must equal the plain Decimal sums over the same 16 contracts, with no
        ' rounding per contract, as the unrounded revenue sum below shows.
        Assert.Equal(inProgress.Sum(Function(c) c.totalContract), totals.totalContract)
        Assert.Equal(inProgress.Sum(Function(c) c.ContractRevenueEarnedToDate), totals.ContractRevenueEarnedToDate)
        Assert.Equal(inProgress.Sum(Function(c) c.BillingsInExcessOfCostAndEarnings), totals.BillingsInExcessOfCostAndEarnings)
        Dim completed = instance.contracts.getCompletedContracts(era2)
        Dim completedTotals = instance.contracts.getCompletedContractTotals(era2)
        ' Completed totals follow the same rule over the 17 completed contracts.
        Assert.Equal(completed.Sum(Function(c) c.finalGrossProfit), completedTotals.finalGrossProfit)
    End Sub

    <Fact>
    Public Sub validateReportsEachErrorOfTheContractForm()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        Dim level As enumRecordErrorLevel
        ' The edit contract is built over the instance's contracts, so a number already held
        ' there, such as WW-0011 below, is reported as idInUse.
        Dim ec As New classEditContract(instance.contracts, Nothing)
        ec.ContractNumber = "NEW-1"
        ec.contractAwardDate = #3/1/2020#
        ec.ContractStartDate = #4/1/2020#
        ec.ContractEndDate = #6/30/2020#
        ' Validate returns the error and sets level through its second argument; award 3/1, start
        ' 4/1 and end 6/30/2020 are in order, giving none and ok.
        Assert.Equal(enumError.none, Validate(ec, level))
        Assert.Equal(enumRecordErrorLevel.ok, level)

        ec.ContractNumber = "WW-0011"
        Assert.Equal(enumError.idInUse, Validate(ec, level))
        Assert.Equal(enumRecordErrorLevel.critical, level)
        ec.ContractNumber = "NEW-1"
        ec.contractAwardDate = #5/1/2020#
        ' The award on 5/1/2020 now falls after the start on 4/1/2020.
        Assert.Equal(enumError.contractAwardDateAfterStartDate, Validate(ec, level))
        ec.contractAwardDate = #3/1/2020#
        ec.ContractEndDate = #3/15/2020#
        ' The award is reset to 3/1 so only the end, 3/15/2020 before the start on 4/1/2020, is
        ' wrong.
        Assert.Equal(enumError.startDateAfterEndDate, Validate(ec, level))
        ' dates outside every period only warn
        ec.contractAwardDate = #1/1/2030#
        ec.ContractStartDate = #2/1/2030#
        ec.ContractEndDate = #3/1/2030#
        ' All three dates lie in 2030, after era_2 ends on 12/31/2020, so no period holds them and
        ' the level is warning, not critical.
        Assert.Equal(enumError.contractIsNotInAnyEra, Validate(ec, level))
        Assert.Equal(enumRecordErrorLevel.warning, level)
    End Sub

    <Fact>
    Public Sub instanceWrittenAndReadBackKeepsItsContractsAndPeriods()
        Dim era2 As classEras.classEra = Nothing
        Dim instance = loadDemoInstance(era2)
        ' The copy is parsed from the XML text, not from the XDocument object, so it shares no
        ' nodes with the first instance and the text alone must carry everything.
        Dim reread As New classInstance(XDocument.Parse(instance.xDocument.ToString))
        ' Comparing the serialized text catches any attribute lost or changed in the round trip.
        Assert.Equal(instance.contracts.xElement.ToString, reread.contracts.xElement.ToString)
        Assert.Equal(instance.eras.rootEras.Select(Function(e) e.id), reread.eras.rootEras.Select(Function(e) e.id))
        Assert.Equal(34, reread.contracts.dicContracts.Count)
        Dim era2Again As classEras.classEra = Nothing
        ' tryGetEra looks the period up by id and fills era2Again; its True result is asserted
        ' before era2Again is used.
        Assert.True(reread.eras.tryGetEra(era2Again, "era_2"))
        Dim ww = reread.contracts.getContractsInProgress(era2Again, False, Date.MinValue, Date.MinValue).Single(Function(c) c.ContractNumber = "WW-0011")
        ' The adjusted cost is computed again from the reread data, so it matches only if every
        ' input behind it survived.
        Assert.Equal(1640927D, ww.contractCostsIncurredToDateAdjusted)
        Assert.Equal("Example Contractor, Inc.", reread.entity.EntityRegistrantName.ToString)
    End Sub

End Class
