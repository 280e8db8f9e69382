Imports System.Globalization
Imports C1.Win.Ribbon
Imports FarPoint.Win.Spread
Imports libCommon

' 005_welvaLio main window settings: grid lines, banded rows, optimize, recalculate, decimals, zoom,
' theme, ribbon minimize, tooltips, and the user settings that keep them for the next start.
Public Class settingsTests

#Region "helpers"

    ''' <summary>
    ''' This walk is depth-first and pre-order: each item is yielded before its children. Nothing
    ''' entries are skipped. Tabs lead to their groups, while menus, groups and toolbars lead to
    ''' their items. Any other item is a leaf.
    ''' </summary>
    Private Shared Iterator Function ribbonItems(list As IEnumerable(Of RibbonItem)) As IEnumerable(Of RibbonItem)
        For Each i In list.Where(Function(x) x IsNot Nothing)
            Yield i
            Dim children As IEnumerable(Of RibbonItem) = Nothing
            If TypeOf i Is RibbonMenu Then children = DirectCast(i, RibbonMenu).Items
            If TypeOf i Is RibbonGroup Then children = DirectCast(i, RibbonGroup).Items
            If TypeOf i Is RibbonTab Then children = DirectCast(i, RibbonTab).Groups.Cast(Of RibbonItem)
            If TypeOf i Is RibbonToolBar Then children = DirectCast(i, RibbonToolBar).Items
            If children IsNot Nothing Then
                For Each c In ribbonItems(children)
                    Yield c
                Next
            End If
        Next
    End Function

    ''' <summary>The ribbon or status bar item of that name on the form.</summary>
    Private Shared Function item(Of T As RibbonItem)(f As Form, name As String) As T
        ' The search starts from every ribbon's tabs, its configuration and top toolbar holders,
        ' and both panes of every status bar, so items outside the tabs are found too.
        Dim roots As New List(Of RibbonItem)
        For Each r In allControls(f).OfType(Of C1Ribbon)
            roots.AddRange(r.Tabs)
            roots.AddRange({r.ConfigToolBarHolder, r.TopToolBarHolder})
        Next
        For Each s In allControls(f).OfType(Of C1StatusBar)
            roots.AddRange(s.LeftPaneItems)
            roots.AddRange(s.RightPaneItems)
        Next
        ' The type filter runs before the name test, so an item with the right name but another
        ' type is not found. First throws when nothing matches, so the test fails at the lookup.
        Return ribbonItems(roots).OfType(Of T).First(Function(i) i.Name = name)
    End Function

    ''' <summary>The four sheets: input in progress and completed, then the calculation ones.</summary>
    Private Shared Function sheets(f As Form) As List(Of SheetView)
        ' The sheets of every spread are flattened in the order allControls visits the spreads.
        Return allControls(f).OfType(Of FpSpread).SelectMany(Function(wb) wb.Sheets.Cast(Of SheetView)).ToList
    End Function

    ''' <summary>Starts the main window as Sub Main does, from empty user settings.</summary>
    Private Shared Function start(Optional keepSettings As Boolean = False) As welvaLio.formMain2
        ' The globals must be set before startWindow is compiled and run.
        initializeProgramGlobals()
        Return startWindow(keepSettings)
    End Function

    ''' <summary>Touches the user settings only once the globals they are named with are set.</summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function startWindow(keepSettings As Boolean) As welvaLio.formMain2
        ' An empty settings string makes the window start from defaults instead of whatever an
        ' earlier run left.
        If Not keepSettings Then moduleSysGeneral.user.settings.settings = ""
        Dim f As New welvaLio.formMain2
        f.Show()
        ' DoEvents lets the Load and Shown handlers run before the test looks at the window.
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Closes the window (which writes the user settings), reads the settings back from disk as the
    ''' next run does, and starts again.</summary>
    Private Shared Function restart(f As welvaLio.formMain2) As welvaLio.formMain2
        f.Close()
        f.Dispose()
        ' libCommon's MySettings is not public, so its Default instance is fetched by reflection.
        ' Reload then drops the cached values and reads back what Close saved.
        Dim mySettings = CType(GetType(classUser).Assembly.GetType("libCommon.My.MySettings").GetProperty("Default").GetValue(Nothing),
                               Configuration.ApplicationSettingsBase)
        mySettings.Reload()
        ' A new classUser and cleared tooltip settings make the next start read both from the
        ' reloaded store, the way a new process would.
        moduleSysGeneral.user = New classUser
        moduleSysGeneral.tooltips.settings = Nothing
        forgetClosedWindows()
        Return start(True)
    End Function

    ''' <summary>Windows closed earlier in the test run stay subscribed to the shared theme event (the program
    ''' closes its one window only at exit), so they are dropped before a start that may change the theme.</summary>
    Private Shared Sub forgetClosedWindows()
        ' Setting the static delegate field to Nothing removes every subscriber at once, so a
        ' theme change reaches no window that is already closed.
        GetType(C1.Win.C1Themes.C1ThemeController).GetField("ApplicationThemeChangedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    ''' <summary>Closes the window and leaves empty user settings on disk for the next test.</summary>
    Private Shared Sub finish(f As welvaLio.formMain2)
        ' The settings are emptied before the window closes, so the next test does not start from
        ' this test's choices.
        moduleSysGeneral.user.settings.settings = ""
        f.Close()
        f.Dispose()
        moduleSysGeneral.tooltips.settings = Nothing
    End Sub

    ''' <summary>The program's tooltips (read once the globals are set, so a test may name them).</summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function appTooltips() As classToolTips
        Return moduleSysGeneral.tooltips
    End Function

    ''' <summary>
    ''' Messages are pumped until the condition holds or about three seconds pass. A timeout returns
    ''' quietly, and the caller's assertions then report the failure.
    ''' </summary>
    Private Shared Sub pumpUntil(condition As Func(Of Boolean))
        Dim sw = Stopwatch.StartNew
        Do Until condition() OrElse sw.ElapsedMilliseconds > 3000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

#End Region

    <Fact>
    Public Sub gridLinesChosenInTheMenuChangeAllSheetsAndAreKeptForTheNextStart()
        Dim f = start()
        ' Turning on horizontal lines alone must give flat horizontal lines and no vertical lines
        ' on every sheet.
        item(Of RibbonToggleButton)(f, "rtbWsShowGridLinesHorizontal").PerformClick()
        Assert.All(sheets(f), Sub(ws)
                                  Assert.Equal(GridLineType.Flat, ws.HorizontalGridLine.Type)
                                  Assert.Equal(GridLineType.None, ws.VerticalGridLine.Type)
                              End Sub)
        ' After the restart, the toggle's pressed state and the sheets must both come back from
        ' the saved settings.
        f = restart(f)
        Assert.True(item(Of RibbonToggleButton)(f, "rtbWsShowGridLinesHorizontal").Pressed)
        Assert.All(sheets(f), Sub(ws) Assert.Equal(GridLineType.None, ws.VerticalGridLine.Type))
        finish(f)
    End Sub

    <Fact>
    Public Sub alternatingRowsSwitchedOffLeaveAllSheetsPlainAlsoAtTheNextStart()
        Dim f = start()
        ' At the start, rows are banded: the two alternating row styles have different back
        ' colours.
        Assert.All(sheets(f), Sub(ws) Assert.NotEqual(ws.AlternatingRows(0).BackColor, ws.AlternatingRows(1).BackColor))
        item(Of RibbonToggleButton)(f, "rtbWsAlternatingRows").PerformClick()
        Assert.All(sheets(f), Sub(ws) Assert.Equal(Color.Empty, ws.AlternatingRows(1).BackColor))
        f = restart(f)
        Assert.False(item(Of RibbonToggleButton)(f, "rtbWsAlternatingRows").Pressed)
        Assert.All(sheets(f), Sub(ws) Assert.Equal(Color.Empty, ws.AlternatingRows(1).BackColor))
        finish(f)
    End Sub

    <Fact>
    Public Sub optimizeFitsTheColumnsAndGivesBothPanesTheSameRowHeights()
        Dim f = start()
        Dim all = sheets(f)
        ' The first sheet's column and the third sheet's row are disturbed first, so the optimize
        ' has something to undo.
        all(0).Columns(2).Width = 400
        all(2).Rows(1).Height = 60
        item(Of RibbonButton)(f, "rbWsOptimize").PerformClick()
        Assert.Equal(all(0).Columns(2).GetPreferredWidth(), all(0).Columns(2).Width)
        For r = 0 To all(0).RowCount - 1
            ' Each row of the first sheet must match the height of the same row in the third
            ' sheet, the calculation sheet beside it.
            Assert.Equal(all(0).Rows(r).Height, all(2).Rows(r).Height)
        Next
        finish(f)
    End Sub

    <Fact>
    Public Sub recalculateAllRecalculatesEverySheet()
        Dim f = start()
        Dim recalculated As New HashSet(Of SheetView)
        For Each ws In sheets(f)
            Dim sheet = ws
            ' Each sheet gets a formula, so a recalculation changes its data and raises Changed.
            ws.Cells(0, 0).Formula = "1+1"
            AddHandler ws.Models.Data.Changed, Sub(s, e) recalculated.Add(sheet)
        Next
        item(Of RibbonButton)(f, "rbWsRecalculateAll").PerformClick()
        ' The HashSet counts each sheet once even if Changed fires several times, so 4 means every
        ' sheet was recalculated.
        Assert.Equal(4, recalculated.Count)
        finish(f)
    End Sub

    <Fact>
    Public Sub decimalsButtonsAndModeAgreeAndTheCellsFormatInTheMode()
        Dim f = start()
        Try
            Assert.True(item(Of RibbonToggleButton)(f, "rtbDecimalsFormattingActual").Pressed)
            item(Of RibbonToggleButton)(f, "rtbDecimalsFormattingShortened").PerformClick()
            Assert.Equal(enumDecimalsFormatting.shortened, moduleExtensions.decimalsFormatting)
            ' In shortened mode with decimals of -3, 1234567 is shown in thousands, rounded:
            ' "$1,235".
            Assert.Equal("$1,235", formatWsValue(1234567D, enumWsValueType.currency, New CultureInfo("en-US"), -3))
            ' Setting the mode in code must also move the ribbon toggles, so the buttons follow
            ' the mode both ways.
            moduleExtensions.decimalsFormatting = enumDecimalsFormatting.rounded
            Assert.True(item(Of RibbonToggleButton)(f, "rtbDecimalsFormattingRound").Pressed)
        Finally
            ' The shared mode is put back to actual even on failure, because the other tests
            ' format with it.
            moduleExtensions.decimalsFormatting = enumDecimalsFormatting.actual
            finish(f)
        End Try
    End Sub

    <Theory>
    <InlineData(enumDecimalsFormatting.actual, -3, "$1,234,567")>
    <InlineData(enumDecimalsFormatting.rounded, -3, "$1,235,000")>
    <InlineData(enumDecimalsFormatting.shortened, -3, "$1,235")>
    <InlineData(enumDecimalsFormatting.shortened, 2, "$1,234,567.25")>
    Public Sub eachDecimalsModeFormatsAValueAsItSays(mode As enumDecimalsFormatting, decimals As Double, expected As String)
        ' No window is started here, so the globals are set directly before the shared mode is
        ' changed.
        initializeProgramGlobals()
        moduleExtensions.decimalsFormatting = mode
        Try
            ' With 1234567.25 and -3: actual drops the cents and gives $1,234,567; rounded rounds
            ' to thousands and gives $1,235,000; shortened divides by a thousand and gives $1,235.
            ' With 2 decimals, shortened keeps $1,234,567.25.
            Assert.Equal(expected, formatWsValue(1234567.25D, enumWsValueType.currency, New CultureInfo("en-US"), decimals))
        Finally
            moduleExtensions.decimalsFormatting = enumDecimalsFormatting.actual
        End Try
    End Sub

    <Fact>
    Public Sub zoomFromTheStatusBarZoomsBothPanesWithOneListOfPresets()
        Dim f = start()
        Dim spreads = allControls(f).OfType(Of FpSpread).ToList
        ' One pane is focused first, so the zoom is chosen with a pane active, as a user would
        ' choose it.
        spreads(0).Focus()
        Application.DoEvents()
        Dim rcbZoom = item(Of RibbonComboBox)(f, "rcbZoom")
        ' The combo box offers 21 presets, and the status bar track bar below must use the same
        ' list.
        Assert.Equal(21, rcbZoom.Items.Count)
        ' Each preset's Tag holds its factor, so 1.5 selects 150%.
        rcbZoom.SelectedIndex = rcbZoom.Items.IndexOf(rcbZoom.Items.First(Function(i) CSng(i.Tag) = 1.5F))
        ' The second pane may take its zoom through later messages, so the test pumps until that
        ' pane has it.
        pumpUntil(Function() spreads(1).ActiveSheet.ZoomFactor = 1.5F)
        Assert.Equal(1.5F, spreads(0).ActiveSheet.ZoomFactor)
        Assert.Equal(1.5F, spreads(1).ActiveSheet.ZoomFactor)
        ' The track bar's Value is an index into the same preset list, so it must equal the combo
        ' box's selected index.
        Assert.Equal(rcbZoom.SelectedIndex, item(Of RibbonTrackBar)(f, "rtbZoom").Value)
        finish(f)
    End Sub

    <Fact>
    Public Sub aChosenThemeRecoloursTabImagesAndSheetsAndIsKept()
        ' Handlers from closed windows would also receive this theme change, so they are dropped
        ' first.
        forgetClosedWindows()
        Dim f = start()
        Try
            Dim rmTheme = item(Of RibbonMenu)(f, "rmTheme")
            ' The menu's protected OnDropDown is invoked as an opening would invoke it, and the
            ' theme items are then looked up in its Items.
            GetType(RibbonMenu).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(rmTheme, Nothing)
            rmTheme.Items.First(Function(i) i.Text = "VS2013Dark").PerformClick()
            Dim dark = moduleThemes.getThemeByName("VS2013Dark")
            ' The tab icon is recoloured with the theme's tab text colour, which is read back from
            ' the same theme for the comparison.
            Assert.Equal(getThemeColor("C1Ribbon\Tabs\Default\TextColor", Nothing, dark), item(Of RibbonTab)(f, "rtContracts").IconSet(0).Color)
            Assert.All(sheets(f), Sub(ws) Assert.Equal(getThemeBackgroundColor("C1FlexGrid\Styles\EmptyArea\Background", Nothing, dark), ws.GrayAreaBackColor))
            ' The application theme is reset before the restart, so only the saved setting can
            ' bring the dark theme back.
            C1.Win.C1Themes.C1ThemeController.ApplicationTheme = "Office2010Blue"
            f = restart(f)
            Assert.Equal("VS2013Dark", C1.Win.C1Themes.C1ThemeController.ApplicationTheme)
        Finally
            ' The default theme is restored even on failure, because ApplicationTheme is shared by
            ' every later window.
            C1.Win.C1Themes.C1ThemeController.ApplicationTheme = "Office2010Blue"
            finish(f)
        End Try
    End Sub

    <Fact>
    Public Sub ribbonMinimizeCollapsesAndExpandsAndRenewsItsImage()
        Dim f = start()
        ' Single throws if the window has more than one ribbon.
        Dim ribbon = allControls(f).OfType(Of C1Ribbon).Single
        Dim rbRibbonMinimize = item(Of RibbonButton)(f, "rbRibbonMinimize")
        ' The old icon is kept, so NotSame below can prove the click put a new image in its place,
        ' not the same object.
        Dim icon = rbRibbonMinimize.IconSet(0)
        Dim expandedHeight = ribbon.Height
        rbRibbonMinimize.PerformClick()
        Assert.True(ribbon.Minimized)
        Assert.True(ribbon.Height < expandedHeight)
        Assert.NotSame(icon, rbRibbonMinimize.IconSet(0))
        rbRibbonMinimize.PerformClick()
        Assert.False(ribbon.Minimized)
        finish(f)
    End Sub

    <Fact>
    Public Sub tooltipSettingsChangedInTheDialogApplyOnOkAndAreKept()
        Dim f = start()
        Using dialog As New formToolTips
            dialog.Show()
            Application.DoEvents()
            Dim ip = allControls(dialog).OfType(Of C1.Win.C1InputPanel.C1InputPanel).Single
            ' The info check box starts checked because the window started from empty settings.
            Dim infoActive = ip.Items.OfType(Of C1.Win.C1InputPanel.InputCheckBox).First(Function(c) c.Name = "icbInfoActive")
            Assert.True(infoActive.Checked)
            infoActive.Checked = False
            ' rbOk applies the dialog's choices before the Using block disposes it.
            item(Of RibbonButton)(dialog, "rbOk").PerformClick()
        End Using
        ' The main info tooltip must be inactive at once, before any restart.
        Assert.False(appTooltips().mainSttInfo.Active)
        f = restart(f)
        ' After the restart, both the saved setting and the live tooltip must be off.
        Assert.False(appTooltips().settings.infoActive)
        Assert.False(appTooltips().mainSttInfo.Active)
        finish(f)
    End Sub

    <Fact>
    Public Sub hoveringARowHeaderGivesTheContractAsInfoTooltip()
        Dim f = start()
        Dim wbInput = allControls(f).OfType(Of FpSpread).First
        ' Each y from the top is tried at x = 5 until the hit test finds the row header of row 1.
        ' First throws if no such point is visible.
        Dim y = Enumerable.Range(0, wbInput.Height).First(Function(p)
                                                               Dim ci = getCellInfoFromPoint(wbInput, 5, p)
                                                               Return ci.HitTestType = HitTestType.RowHeader AndAlso ci.rowIndex = 1
                                                           End Function)
        ' The protected OnMouseMove is invoked directly with the found point, in place of real
        ' mouse input.
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(wbInput, {New MouseEventArgs(MouseButtons.None, 0, 5, y, 0)})
        ' The row header's text must appear inside the tooltip shown for the input spread.
        Assert.Contains(wbInput.Sheets(0).RowHeader.Cells(1, 0).Text, appTooltips().mainSttInfo.GetToolTip(wbInput))
        finish(f)
    End Sub

End Class
