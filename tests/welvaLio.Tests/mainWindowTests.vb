Imports FarPoint.Win.Spread

' 005_welvaLio: the start, as Sub Main runs it.
Public Class mainWindowTests

    <Fact>
    Public Sub startShowsTheDemoContractsOfThePeriodInTheWorkbook()
        initializeProgramGlobals()
        ' The window stays open (hidden) afterwards: the program's globals keep its tooltips and menus.
        Dim f As New welvaLio.formMain2
        f.Show()
        Application.DoEvents()
        Dim spreads = allControls(f).OfType(Of FpSpread).ToList
        f.Hide()
        Assert.Equal(2, spreads.Count)
        Dim wsInProgress = spreads(0).Sheets(0)
        Assert.Equal(16, wsInProgress.RowCount)
        Dim rowHeaders = Enumerable.Range(0, wsInProgress.RowCount).Select(Function(r) wsInProgress.RowHeader.Cells(r, 0).Text).ToList
        Assert.Contains("WW-0011", rowHeaders)
    End Sub

End Class
