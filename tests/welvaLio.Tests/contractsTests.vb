Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports FarPoint.Win.Spread
Imports libCommon
Imports libInstance
Imports libInstance.classContracts

' The contract jobs of the main window: the workbook classWbContracts on the demo
' instance, driven as formMain2's ribbon handlers drive it, with formContract, formContracts and
' the completion-method sub-editor answered through their own buttons.
Public Class contractsTests

#Region "support"

    ''' <summary>
    ''' Kept out of line so that its references to moduleWbGeneral and moduleSysGeneral are resolved
    ''' only when this method runs, which newWorkbook does after initializeProgramGlobals.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Sub initializeWorkbookGlobals()
        ' formMain2.initialize creates these before the workbook
        If moduleWbGeneral.wbSettings Is Nothing Then moduleWbGeneral.wbSettings = New classWbSettings
        ' Each guard creates the global once, so later tests in the same process reuse it. The
        ' zoom helper gets a combo box placed in a status bar's right pane, while its track bar
        ' and button are new and attached to nothing.
        If moduleSysGeneral.wbZoomHelper Is Nothing Then
            Dim sb As New C1.Win.Ribbon.C1StatusBar, rcbZoom As New C1.Win.Ribbon.RibbonComboBox
            sb.RightPaneItems.Add(rcbZoom)
            moduleSysGeneral.wbZoomHelper = New classWbZoomHelper(rcbZoom, New C1.Win.Ribbon.RibbonTrackBar, New C1.Win.Ribbon.RibbonButton)
        End If
    End Sub

    ''' <summary>The demo instance with its workbook showing era_2, as formMain2.initialize builds them.</summary>
    Private Shared Function newWorkbook(ByRef instance As classInstance) As classWbContracts
        ' Program globals come first, then the workbook globals, then the instance and its demo
        ' data, and only then the workbook that reads them.
        initializeProgramGlobals()
        initializeWorkbookGlobals()
        ' The caller's instance is set through ByRef so that the test holds the same instance
        ' whose contracts the workbook shows; edits made through wb show up in
        ' instance.contracts.dicContracts.
        instance = New classInstance
        loadDemo(instance)
        ' The workbook is hosted on a new Form that is never shown, and it is built on
        ' instance.contracts rather than on a copy.
        Dim wb As New classWbContracts(New Form, instance.contracts)
        ' Every count in these tests is taken against era_2. In that era the demo has 16 contracts
        ' in progress and 17 completed, as the counts after one addition (17 in progress, 18
        ' completed) and after one move (15 and 18) show.
        wb.era = instance.eras.dicEras("era_2")
        Return wb
    End Function

    ''' <summary>A Friend or Private member (designer controls, the workbook's sheets and handlers).</summary>
    Private Shared Function member(o As Object, name As String) As Object
        ' Public and non-public instance members are both searched, because the designer controls
        ' and sheets are Friend or Private.
        Const flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        Dim p = o.GetType.GetProperty(name, flags)
        ' A property is tried first and a field second. A name that is neither makes GetField
        ' return Nothing, and the test then fails on GetValue.
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType.GetField(name, flags).GetValue(o)
    End Function

    Private Shared Function sheet(wb As classWbContracts, name As String) As SheetView
        ' The name is one of the workbook's sheet members, such as wsInputInProgress or
        ' wsCalculateCompleted.
        Return DirectCast(member(wb, name), SheetView)
    End Function


    ''' <summary>Fills the contract form that opens and presses OK.</summary>
    Private Shared Sub whenContractFormShown(fill As Action(Of classEditContract))
        ' The handler is registered before the call that opens the form, and every test here calls
        ' this just ahead of addContract, editContract or closeContract.
        whenShown(Function(f) TypeOf f Is formContract,
                  Sub(f)
                      ' The form's editContract is filled, then rbOk is clicked, so the edit goes
                      ' through the form's own OK path and its validation.
                      fill(DirectCast(f, formContract).editContract)
                      DirectCast(member(f, "rbOk"), C1.Win.Ribbon.RibbonButton).PerformClick()
                  End Sub)
    End Sub

    ''' <summary>Presses the button of the message box with the given title.</summary>
    Private Shared Sub answer(title As String, button As String)
        ' The button is matched by its caption, and First throws if the box has no button with
        ' that text.
        whenShown(Function(f) f.Text = title, Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick())
    End Sub

    Private Shared Function rowHeaders(ws As SheetView) As List(Of String)
        ' The row header texts are the contract numbers. Tests compare them with a binding list's
        ' order to show that the sheet follows the list.
        Return Enumerable.Range(0, ws.RowCount).Select(Function(r) ws.RowHeader.Cells(r, 0).Text).ToList
    End Function

    Private Shared Function columnOf(ws As SheetView, dataField As String) As Integer
        ' First throws if no column is bound to the data field, so a renamed field fails the test
        ' here.
        Return Enumerable.Range(0, ws.ColumnCount).First(Function(c) ws.Columns(c).DataField = dataField)
    End Function

    ''' <summary>
    ''' The method is generic over classContractBase, so it serves both blContractsInProgress and
    ''' blCompletedContracts.
    ''' </summary>
    Private Shared Function contractNumbers(Of T As classContractBase)(list As IEnumerable(Of T)) As List(Of String)
        Return list.Select(Function(x) x.ContractNumber).ToList
    End Function

    Private Shared Function contractByNumber(instance As classInstance, number As String) As classContract
        ' Single throws if the number is missing or appears twice, so each use also checks that
        ' the demo data has that number once.
        Return instance.contracts.dicContracts.Values.Single(Function(c) c.ContractNumber = number)
    End Function

#End Region

#Region "jobs"

    <Fact>
    Public Sub newContractShowsItsRowInSortedOrderOnTheSheetItsDatesSay()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim wsInProgress = sheet(wb, "wsInputInProgress"), wsCompleted = sheet(wb, "wsInputCompleted")

        ' A start of 2/1/2020 with no end date falls inside era_2, so the new contract is placed
        ' among the contracts in progress.
        whenContractFormShown(Sub(ec)
                                  ec.ContractNumber = "WW-0012"
                                  ec.ContractStartDate = #2/1/2020#
                              End Sub)
        wb.addContract()
        Dim rowIndex = contractNumbers(wb.blContractsInProgress).IndexOf("WW-0012")
        ' The new row must sit right after WW-0011, which shows the list is kept sorted by
        ' contract number and not merely appended to.
        Assert.Equal("WW-0011", wb.blContractsInProgress(rowIndex - 1).ContractNumber)
        ' There were 16 rows and one was added. Both the input and the calculations sheets have 17
        ' rows, so the two panes stay the same length.
        Assert.Equal(17, wsInProgress.RowCount)
        Assert.Equal(17, sheet(wb, "wsCalculateInProgress").RowCount)
        Assert.Equal(contractNumbers(wb.blContractsInProgress), rowHeaders(wsInProgress))
        ' The new contract's row becomes the active row.
        Assert.Equal(rowIndex, wsInProgress.ActiveRowIndex)

        ' ended within the era: the completed sheet, also in order
        whenContractFormShown(Sub(ec)
                                  ' Started 1/1/2019 and ended 5/31/2020, inside era_2 (which ends
                                  ' 12/31/2020), so the contract lands on the completed sheet and
                                  ' it goes from 17 to 18 rows.
                                  ec.ContractNumber = "WW-0001"
                                  ec.ContractStartDate = #1/1/2019#
                                  ec.ContractEndDate = #5/31/2020#
                              End Sub)
        wb.addContract()
        Assert.Equal(18, wsCompleted.RowCount)
        ' The expected order is the completed list sorted by contract number with
        ' CurrentCultureIgnoreCase; a list in any other order fails this.
        Assert.Equal(contractNumbers(wb.blCompletedContracts).OrderBy(Function(n) n, StringComparer.CurrentCultureIgnoreCase), contractNumbers(wb.blCompletedContracts))
        Assert.Equal(contractNumbers(wb.blCompletedContracts), rowHeaders(wsCompleted))
    End Sub

    <Fact>
    Public Sub editedContractMovesToTheCompletedSheetOnce()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim changes As Integer = 0
        ' Counts contractChanged events, so one edit must raise exactly one event.
        AddHandler instance.contracts.contractChanged, Sub(s, e) changes += 1

        ' An end date of 6/30/2020 inside era_2 makes XX-0001 completed. In progress goes from 16
        ' to 15 and completed from 17 to 18.
        whenContractFormShown(Sub(ec) ec.ContractEndDate = #6/30/2020#)
        wb.editContract(contractByNumber(instance, "XX-0001"))

        Assert.Equal(1, changes)
        Assert.DoesNotContain("XX-0001", contractNumbers(wb.blContractsInProgress))
        Assert.Contains("XX-0001", rowHeaders(sheet(wb, "wsInputCompleted")))
        Assert.Equal(15, sheet(wb, "wsCalculateInProgress").RowCount)
        Assert.Equal(18, sheet(wb, "wsCalculateCompleted").RowCount)
    End Sub

    <Fact>
    Public Sub refreshInTheContractFormUndoesTheEdits()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        ' The form is built directly on XX-0002 and never shown; its editContract is the working
        ' copy that Refresh resets.
        Dim f As New formContract(instance.contracts, contractByNumber(instance, "XX-0002"))
        f.editContract.ContractName = "changed"
        ' The Undo confirmation is answered before rbRefresh is clicked, so Yes is already waiting
        ' when the prompt appears.
        answer("Undo", "Yes")
        DirectCast(member(f, "rbRefresh"), C1.Win.Ribbon.RibbonButton).PerformClick()
        ' XX-0002 has an empty name in the demo, so after the undo the name is "" and the record
        ' state is back to noChange.
        Assert.Equal("", f.editContract.ContractName)
        Assert.Equal(enumRecordState.noChange, f.editContract.state)
    End Sub

    <Fact>
    Public Sub deleteContractRemovesTheRowOnlyWhenConfirmed()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim contract = contractByNumber(instance, "XX-0003")

        ' The prompt's title carries the contract number. On Cancel, deleteContract leaves the row
        ' in place.
        answer("Remove Contract:XX-0003", "Cancel")
        wb.deleteContract(contract)
        Assert.Contains("XX-0003", rowHeaders(sheet(wb, "wsInputInProgress")))

        ' On OK the row goes away, the calculations sheet drops from 16 to 15 rows, and the
        ' contract leaves the instance's dictionary.
        answer("Remove Contract:XX-0003", "OK")
        wb.deleteContract(contract)
        Assert.DoesNotContain("XX-0003", rowHeaders(sheet(wb, "wsInputInProgress")))
        Assert.Equal(15, sheet(wb, "wsCalculateInProgress").RowCount)
        Assert.False(instance.contracts.dicContracts.ContainsValue(contract))
    End Sub

    <Fact>
    Public Sub closeAndReopenMoveTheContractBetweenTheSheets()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)

        ' closeContract with an end date of 12/15/2020 inside era_2 moves XX-0004 to the completed
        ' list.
        whenContractFormShown(Sub(ec) ec.ContractEndDate = #12/15/2020#)
        wb.closeContract(contractByNumber(instance, "XX-0004"))
        Assert.Contains("XX-0004", contractNumbers(wb.blCompletedContracts))

        ' The same call with the end date cleared takes the completed WW-0002 back to the sheet of
        ' contracts in progress, so closeContract also reopens.
        whenContractFormShown(Sub(ec) ec.ContractEndDate = Nothing)
        wb.closeContract(contractByNumber(instance, "WW-0002"))
        Assert.Contains("WW-0002", rowHeaders(sheet(wb, "wsInputInProgress")))
        Assert.DoesNotContain("WW-0002", contractNumbers(wb.blCompletedContracts))
    End Sub

    <Fact>
    Public Sub contractFormShowsItsWarningsAndACriticalOneDisablesOk()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim f As New formContract(instance.contracts)
        Dim ok = DirectCast(member(f, "rbOk"), C1.Win.Ribbon.RibbonButton)
        ' Visible is compared against each warning label's Visibility after contractValidate.
        Dim visible = C1.Win.C1InputPanel.Visibility.Visible

        ' a new contract without dates is in no period: a warning only
        f.editContract.ContractNumber = "NEW-1"
        ' contractValidate is called by hand after each change to the edit, rather than waiting
        ' for the form to validate.
        f.contractValidate()
        Assert.Equal(visible, member(f, "lJobNotInAnyPeriod").Visibility)
        Assert.True(ok.Enabled)

        ' XX-0001 is already used, which is critical and disables OK. The start date of 3/1/2020
        ' places the contract in a period, so the no-period warning hides.
        f.editContract.ContractNumber = "XX-0001"
        f.editContract.ContractStartDate = #3/1/2020#
        f.contractValidate()
        Assert.Equal(visible, member(f, "lContractNumberInUse").Visibility)
        Assert.NotEqual(visible, member(f, "lJobNotInAnyPeriod").Visibility)
        Assert.False(ok.Enabled)

        f.editContract.ContractNumber = "NEW-1"
        ' An end of 2/1/2020 comes before the 3/1/2020 start, so idpEndDate gets an error and OK
        ' stays disabled. Moving the end to 5/1/2020 clears it.
        f.editContract.ContractEndDate = #2/1/2020#
        f.contractValidate()
        Assert.NotEqual("", member(f, "idpEndDate").ErrorText)
        Assert.False(ok.Enabled)

        f.editContract.ContractEndDate = #5/1/2020#
        f.contractValidate()
        Assert.True(ok.Enabled)

        ' OK pressed on an award after the start: the error shows and nothing is added
        f.editContract.contractAwardDate = #4/1/2020#
        ok.PerformClick()
        Assert.NotEqual("", member(f, "idpAwardDate").ErrorText)
        Assert.False(ok.Enabled)
        Assert.Equal(34, instance.contracts.dicContracts.Count)
    End Sub

    <Fact>
    Public Sub contractsListAppliesItsEditsOnlyOnOk()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim f As New welvaLio.formContracts
        ' The instance is set after construction, and the list's sheet shows 9 columns.
        f.instance = instance
        Dim ws = DirectCast(member(f, "ws"), SheetView)
        Assert.Equal(9, ws.ColumnCount)
        Dim click = Sub(name As String) DirectCast(member(f, name), C1.Win.Ribbon.RibbonButton).PerformClick()

        ' Remove marks the active row and Undo restores it
        ws.ActiveRowIndex = f.editContracts.FindIndex(Function(ec) ec.ContractNumber = "XX-0006")
        click("rbRemove")
        Assert.Equal(enumRecordState.removed, f.editContracts(ws.ActiveRowIndex).state)
        click("rbUndo")
        Assert.Equal(enumRecordState.noChange, f.editContracts(ws.ActiveRowIndex).state)
        ' XX-0006 is removed again so that it is still marked removed when the edits are applied
        ' at the end.
        click("rbRemove")
        ' with no active row, Undo does nothing
        Dim active = ws.ActiveRowIndex
        ' With ActiveRowIndex at -1, Undo must do nothing and not throw. The previous active row
        ' is then put back.
        ws.ActiveRowIndex = -1
        click("rbUndo")
        ws.ActiveRowIndex = active

        ' New adds a row, filled in as the grid would
        click("rbNew")
        ' The 34 demo contracts plus one new row make 35, so the new row's index is 34.
        Assert.Equal(35, ws.RowCount)
        ws.SetValue(34, columnOf(ws, "ContractNumber"), "AA-0001")
        ws.SetValue(34, columnOf(ws, "ContractStartDate"), #3/1/2020#)

        ' OK not confirmed keeps the form open, and closing it then applies nothing
        answer("Contracts changed", "Cancel")
        click("rbOk")
        Assert.False(Not f.cancelled AndAlso f.updateRecords)

        ' Cancel (confirmed) applies nothing
        answer("Contracts changed", "OK")
        click("rbCancel")
        Assert.True(f.cancelled)

        ' OK (confirmed) and then formMain2.rbContractsList_Click applies and refreshes
        f.cancelled = False
        answer("Contracts changed", "OK")
        click("rbOk")
        Assert.False(f.cancelled)
        Assert.True(f.updateRecords)
        ' The test does the handler's two steps itself: updateContracts with the form's edits,
        ' then refreshData on the workbook.
        instance.contracts.updateContracts(f.editContracts)
        wb.refreshData()
        Dim headers = rowHeaders(sheet(wb, "wsInputInProgress"))
        Assert.Contains("AA-0001", headers)
        Assert.DoesNotContain("XX-0006", headers)
    End Sub

    <Fact>
    Public Sub adjustModeShowsAndUnlocksOnlyTheAdjustmentColumns()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim ws = sheet(wb, "wsInputInProgress")
        ' The adjustment column and the cost column it adjusts are looked up by data field, not by
        ' position.
        Dim adjust = columnOf(ws, "contractCostsIncurredToDateAdjustment"), edit = columnOf(ws, "ContractCostsIncurredToDate")

        ' the program starts in enter mode
        Assert.False(ws.Columns(adjust).Visible)
        Assert.False(ws.Columns(edit).Locked)

        ' Adjust mode shows and unlocks the adjustment column and locks the entered cost, so only
        ' adjustments can be typed.
        wb.mode = classWbContracts.enumMode.adjust
        Assert.True(ws.Columns(adjust).Visible)
        Assert.False(ws.Columns(adjust).Locked)
        Assert.True(ws.Columns(edit).Locked)

        ' Edit mode hides the adjustment column again, on the completed sheet as well.
        wb.mode = classWbContracts.enumMode.edit
        Assert.False(ws.Columns(adjust).Visible)
        Assert.False(sheet(wb, "wsInputCompleted").Columns(adjust).Visible)
    End Sub

    <Fact>
    Public Sub sortMenuReordersBothPanesAndKeepsTheActiveContract()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim ws = sheet(wb, "wsInputInProgress"), wsCalculate = sheet(wb, "wsCalculateInProgress")
        ' Row 3's contract number is kept, to check that the same contract is still active after
        ' sorting.
        ws.ActiveRowIndex = 3
        Dim active = wb.blContractsInProgress(3).ContractNumber
        Dim menu = DirectCast(member(wb, "cmWbContractsSort"), classCmWbContractsSort)
        Dim choose = Sub(name As String)
                         Dim cmnd As C1.Win.C1Command.C1Command = Nothing
                         ' tryGetCommandByName fills cmnd by reference; a name it cannot find
                         ' leaves cmnd as Nothing and the next line throws.
                         classWbContextMenu.tryGetCommandByName(cmnd, menu, name)
                         ' OnClick is non-public, so it is invoked by reflection with an empty
                         ' ClickEventArgs, as a menu click would run it.
                         cmnd.GetType.GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cmnd, {New C1.Win.C1Command.ClickEventArgs(Nothing)})
                     End Sub

        ' the bound sheets learn the new order from the binding list
        Dim resets = 0
        ' Counts Reset notifications. One sort must raise exactly one, which is what makes the
        ' bound sheets reread the whole order.
        AddHandler wb.blContractsInProgress.ListChanged, Sub(s, e) If e.ListChangedType = System.ComponentModel.ListChangedType.Reset Then resets += 1

        ' a column header menu: this column descending
        menu.setCurrentColumnInfo(1, "Original contract amount", "contract", "originalContractAmount", True, "")
        choose("cmndContractSortThisColumnDescending")
        Dim amounts = wb.blContractsInProgress.Select(Function(x) x.originalContractAmount).ToList
        Assert.Equal(amounts.OrderByDescending(Function(a) a), amounts)
        Assert.Equal(contractNumbers(wb.blContractsInProgress), rowHeaders(ws))
        ' Row 0 of the calculations sheet shows the first contract of the sorted list, so both
        ' panes were reordered together.
        Assert.Equal(wb.blContractsInProgress(0).totalContract, wsCalculate.GetValue(0, columnOf(wsCalculate, "totalContract")))
        Assert.Equal(active, ws.RowHeader.Cells(ws.ActiveRowIndex, 0).Text)
        Assert.Equal(1, resets)
        ' with no active row the sort still runs
        ws.ActiveRowIndex = -1
        choose("cmndContractSortThisColumnAscending")
        amounts = wb.blContractsInProgress.Select(Function(x) x.originalContractAmount).ToList
        Assert.Equal(amounts.OrderBy(Function(a) a), amounts)

        ' the corner menu, linked: both sheets by end date
        choose("cmndContractSortLink")
        choose("cmndContractSortEndDateDescending")
        Assert.Equal("ContractEndDate", DirectCast(member(wb, "completedContractComparitor"), classCompletedContractComparitor).sortPropertyName)
        Assert.False(DirectCast(member(wb, "completedContractComparitor"), classCompletedContractComparitor).sortAscending)
        Assert.Equal(contractNumbers(wb.blCompletedContracts), rowHeaders(sheet(wb, "wsInputCompleted")))
    End Sub

    <Fact>
    Public Sub editingAnInputCellRecalculatesTheCalculationsPaneAndItsFooter()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim ws = sheet(wb, "wsInputInProgress"), wsCalculate = sheet(wb, "wsCalculateInProgress")
        Dim row = contractNumbers(wb.blContractsInProgress).IndexOf("XX-0002")
        Dim contract = wb.blContractsInProgress(row)
        Dim revenue = columnOf(wsCalculate, "ContractRevenueEarnedToDate")
        Dim before = CDec(wsCalculate.GetValue(row, revenue))

        ' The value is set through the sheet as a user would type it, and the binding writes it to
        ' the contract.
        ws.SetValue(row, columnOf(ws, "ContractCostsIncurredToDate"), 100000D)

        Assert.Equal(100000D, contract.ContractCostsIncurredToDate)
        Assert.NotEqual(before, CDec(wsCalculate.GetValue(row, revenue)))
        Assert.Equal(contract.ContractRevenueEarnedToDate, CDec(wsCalculate.GetValue(row, revenue)))
        ' The footer is a sheet formula, so it is recalculated before it is compared with the sum
        ' over the list.
        wsCalculate.RecalculateAll()
        Assert.Equal(wb.blContractsInProgress.Sum(Function(x) x.ContractRevenueEarnedToDate), CDec(wsCalculate.ColumnFooter.Cells(0, revenue).Value))
    End Sub

    <Fact>
    Public Sub completionMethodSubEditorChangesTheContractAndEscRestoresIt()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        ' Row 2 is made active so that the sub-editor works on that contract.
        sheet(wb, "wsInputInProgress").ActiveRowIndex = 2
        Dim contract = DirectCast(wb.blContractsInProgress(2), classContractInProgress)
        Dim percentComplete = contract.PercentageComplete
        Dim uc = DirectCast(member(wb, "ucCompletionCalculationMethod"), ucCompletionCalculationMethod)

        uc.SetValue(Nothing)
        DirectCast(member(uc, "rbFixedContractEarnings"), RadioButton).Checked = True
        Dim earnings = DirectCast(member(uc, "neFixedContractEarnings"), C1.Win.C1Input.C1NumericEdit)
        ' Fixed earnings of half of totalContract give a percentage complete of 0.5, checked to 3
        ' decimals.
        earnings.Text = (contract.totalContract / 2).ToString
        earnings.ValidateText()
        Assert.Equal(enumContractCompletionCalculationMethod.fixedContractEarnings, contract.completionCalculationMethod)
        Assert.Equal(0.5F, contract.PercentageComplete, 3)
        Assert.Equal(contract.completionCalculationText, uc.GetValue())

        Dim msg As New Message
        ' Escape is sent through the non-public ProcessCmdKey with an empty Message. It puts back
        ' cost to cost and the old percentage, which is row 2's demo method.
        uc.GetType.GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(uc, {msg, Keys.Escape})
        Assert.Equal(enumContractCompletionCalculationMethod.costToCost, contract.completionCalculationMethod)
        Assert.Equal(percentComplete, contract.PercentageComplete)
    End Sub

    <Fact>
    Public Sub calculationsPaneFollowsTheInputPane()
        Dim instance As classInstance = Nothing
        Dim wb = newWorkbook(instance)
        Dim wbInput = DirectCast(member(wb, "wbInput"), FpSpread), wbCalculate = DirectCast(member(wb, "wbCalculate"), FpSpread)

        ' Each input sheet chosen makes its calculations twin active, both for completed and for
        ' in progress.
        wbInput.ActiveSheet = sheet(wb, "wsInputCompleted")
        Assert.Same(sheet(wb, "wsCalculateCompleted"), wbCalculate.ActiveSheet)
        wbInput.ActiveSheet = sheet(wb, "wsInputInProgress")
        Assert.Same(sheet(wb, "wsCalculateInProgress"), wbCalculate.ActiveSheet)
        ' rows are the same contracts and equally high in both panes
        Dim ws = sheet(wb, "wsInputInProgress"), wsCalculate = sheet(wb, "wsCalculateInProgress")
        ' The row heights are compared row by row, so the two panes line up side by side.
        Assert.Equal(Enumerable.Range(0, ws.RowCount).Select(Function(r) ws.Rows(r).Height), Enumerable.Range(0, ws.RowCount).Select(Function(r) wsCalculate.Rows(r).Height))
    End Sub

#End Region

#Region "rules"

    <Fact>
    Public Sub statusFollowsTheDatesAgainstTheEra()
        Dim instance As classInstance = Nothing
        newWorkbook(instance)
        Dim era = instance.eras.dicEras("era_2")
        ' The contract is built only from the three dates and judged against era_2, which ends
        ' 12/31/2020.
        Dim status = Function(award As Date?, start As Date?, [end] As Date?) classContract.statusToString(classContract.getStatus(New classContract(instance.contracts, Nothing, "x", contractAwardDate:=award, ContractStartDate:=start, ContractEndDate:=[end]), era))

        ' A start with no end date is in progress. An end of 1/1/2021 falls after the era, so that
        ' contract is still in progress.
        Assert.Equal("in progress", status(Nothing, #1/1/2019#, Nothing))
        Assert.Equal("in progress", status(Nothing, #12/31/2020#, #1/1/2021#))
        ' An end on the era's last day is completed, while an end of 12/31/2019, before the era,
        ' is closed.
        Assert.Equal("completed", status(Nothing, #1/1/2019#, #12/31/2020#))
        Assert.Equal("closed", status(Nothing, #1/1/2018#, #12/31/2019#))
        ' Awarded 12/1/2020 inside the era but starting 1/1/2021 is "awarded not started"; with no
        ' dates at all the contract is "not received".
        Assert.Equal("awarded not started", status(#12/1/2020#, #1/1/2021#, Nothing))
        Assert.Equal("not received", status(Nothing, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub contractFiguresAreRecalculatedFromTheInputs()
        Dim instance As classInstance = Nothing
        newWorkbook(instance)
        ' Works on XX-0002's in-progress view in era_2, with status none, and sets its inputs
        ' directly.
        Dim c = instance.contracts.getContractInProgress(contractByNumber(instance, "XX-0002"), instance.eras.dicEras("era_2"), classContract.enumStatus.none)
        c.contractAmount = 100000D
        c.estimatedGrossProfit = 20000D
        c.ContractBillings = 50000D
        c.ContractCostsIncurredToDate = 40000D

        ' cost to cost: 40,000 of 80,000 cost is 50%, earning 40,000 + 10,000
        Assert.Equal(40000D, c.ContractCostsEstimatedCostToCompleteAdjusted)
        Assert.Equal(0.5F, c.PercentageComplete)
        Assert.Equal(50000D, c.ContractRevenueEarnedToDate)
        Assert.Equal(10000D, c.ContractGrossProfitFromInceptionToDate)
        Assert.Equal(0D, c.BillingsInExcessOfCostAndEarnings)

        ' a loss is taken in full
        c.estimatedGrossProfit = -10000D
        ' With a loss of 10,000 taken in full, revenue is the 40,000 cost incurred less 10,000,
        ' which gives 30,000.
        Assert.Equal(30000D, c.ContractRevenueEarnedToDate)
        Assert.Equal(0D, c.accruedLoss)
        Assert.Equal(-20000D, c.BillingsInExcessOfCostAndEarnings)
    End Sub

    <Fact>
    Public Sub anEditIsAppliedUnlessItsValidationIsCritical()
        Dim instance As classInstance = Nothing
        newWorkbook(instance)
        Dim level As enumRecordErrorLevel
        ' A new edit that reuses XX-0001 and starts 3/1/2020; by default the duplicate number is
        ' critical, so tryUpdate refuses it.
        Dim ec As New classEditContract(instance.contracts, Nothing) With {.ContractNumber = "XX-0001", .ContractStartDate = #3/1/2020#}

        Assert.False(instance.contracts.tryUpdate(ec))
        Assert.Equal(34, instance.contracts.dicContracts.Count)

        ' where the entity allows duplicate numbers the same edit only warns, and is applied
        instance.entity.allowDuplicateContractNumbers = True
        Assert.Equal(classContract.enumError.idInUse, classContract.Validate(ec, level))
        Assert.Equal(enumRecordErrorLevel.warning, level)
        Assert.True(instance.contracts.tryUpdate(ec))
        Assert.Equal(35, instance.contracts.dicContracts.Count)
    End Sub

#End Region

End Class
