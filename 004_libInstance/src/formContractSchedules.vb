' Shows two contract schedules, contracts in progress and completed contracts, as FlexReports in
' the viewer `fv`, and the user picks between them with a pair of ribbon toggle buttons. Every
' report option lives in a classSettings store. Changes from the settings panel, the grey-bar
' controls or `getDeafultSettings` go through `setValue`, and any `settingChanged` event that
' reaches `settings_settingChanged` calls `refreshReport`. `refreshReport` either calls `render`
' at once or, while `generateCompleted` is False, restarts a one-second timer that tries again.
' `render` rebuilds the chosen report's data source, copies the settings into report parameters
' and generates the report. The `era` property must be assigned after construction, because its
' setter writes defaults that read `instance`, `settings` and the era itself.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports C1.Framework
Imports C1.Win.Ribbon
Imports libCommon
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleSysGraphics
Imports libCommon.moduleSysControls
Imports libEdgar.moduleRoles
Imports libEdgar.moduleLibrary
Imports libEdgar.moduleCOA
Imports C1.Win.FlexReport
Imports libEdgar

Public Class formContractSchedules
    Inherits C1.Win.Ribbon.C1RibbonForm

    ''' <summary>
    ''' One-second retry timer: `refreshReport` restarts it whenever a render is requested while
    ''' `generateCompleted` is False, and its Tick calls `refreshReport` again until the request can
    ''' run.
    ''' </summary>
    Private WithEvents tiRender As Windows.Forms.Timer

    Const TFlags As Integer = CInt(TextFormatFlags.NoPadding)

    ''' <summary>
    ''' Signature that `setPanelItems` wraps itself in when it must re-invoke itself through
    ''' `Invoke` on the thread that owns `fv`.
    ''' </summary>
    Public Delegate Sub setPanelItemsVisible(ByVal visible As Boolean)

    Dim rgContracts As New RibbonGroup
    ''' <summary>
    ''' The two status buttons share a ToggleGroupName; `render` shows the in-progress schedule only
    ''' while this button is pressed and shows the completed schedule otherwise.
    ''' </summary>
    Public WithEvents rtbCompletedContracts As New RibbonToggleButton
    Public WithEvents rtbContractsInProgress As New RibbonToggleButton
    Private WithEvents rbSettings As New RibbonButton
    Private WithEvents rsbShowGreyBar As New RibbonSplitButton
    Private WithEvents rtbShowGreyBar As New RibbonToggleButton
    Private WithEvents rbGreyBarColor As New RibbonButton
    Private WithEvents rbClose As New RibbonButton
    Private WithEvents rbRender As New RibbonButton
    Dim statusToggleGroup As New RibbonToggleGroup
    ''' <summary>
    ''' Guard read by `refreshReport`: `render` clears it on entry, and it is set True again at the
    ''' end of `render` and in `fr_GenerateCompleted`.
    ''' </summary>
    Dim generateCompleted As Boolean = True
    Public WithEvents settings As classSettings
    Public Property suspendRender As Boolean

    Private _era As classEras.classEra
    Dim instance As classInstance


    ''' <summary>
    ''' Assigning an era overwrites every stored setting with defaults derived from that era, so any
    ''' edits the user made for the previous era are lost.
    ''' </summary>
    Public Property era As classEras.classEra
        Set(value As classEras.classEra)
            _era = value
            getDeafultSettings()
        End Set
        Get
            Return _era
        End Get
    End Property

    Private Property greyBarColor() As Color ' used to set and retreive values from usersettings
        Set(value As Color)
            settings.setValue("greyBarColor", value)
        End Set
        Get
            Return settings.getColor("greyBarColor", Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The comparers are public so their settings survive between renders;
    ''' `refreshContractsInProgressData` reconfigures the in-progress one before every sort.
    ''' </summary>
    Public Property contractInProgressComparitor As classContracts.classContractInProgressComparitor = New classContracts.classContractInProgressComparitor
    Public Property completedContractComparitor As classContracts.classCompletedContractComparitor = New classContracts.classCompletedContractComparitor

    ''' <summary>
    ''' `InitializeComponent` must run first because `initialize` uses the designer controls `fv`,
    ''' the two reports and `ipSettings`.
    ''' </summary>
    Public Sub New(instance As classInstance)
        InitializeComponent()
        Me.instance = instance

        initialize()
    End Sub

    ''' <summary>
    ''' Builds the ribbon and status bar and creates the settings store; nothing here reads a
    ''' setting, so the store can be empty until `era` is set.
    ''' </summary>
    Public Sub initialize()

        hideRibbonItems()
        refreshImages()

        ' Created before any handler can call `refreshReport`, which always stops or starts this
        ' timer.
        tiRender = New Windows.Forms.Timer With {.Interval = 1000}

        ' add ribbon items specific to this form
        rgContracts.Text = "Contracts"
        rbSettings.Text = "Settings"
        ' Inserting at fixed indexes puts the In Progress button, the Completed button and a
        ' separator at the very start of the new Contracts group, in that order.
        rgContracts.Items.Insert(0, rtbContractsInProgress)
        rgContracts.Items.Insert(1, rtbCompletedContracts)
        rgContracts.Items.Insert(2, New RibbonSeparator)
        ' Group index 0 on the first tab makes Contracts the leftmost group of the viewer's
        ' built-in ribbon.
        fv.Ribbon.Tabs(0).Groups.Insert(0, rgContracts)

        rsbShowGreyBar.Text = "Grey Bar"
        rtbShowGreyBar.Text = "Show grey bar"
        rbGreyBarColor.Text = "Grey bar color"

        ' `ToggleOnClick` lets the split button's main part act as the grey-bar on/off switch,
        ' while its drop-down holds the same toggle and the colour picker.
        rsbShowGreyBar.ToggleOnClick = True
        rsbShowGreyBar.Items.Add(rtbShowGreyBar)
        rsbShowGreyBar.Items.Add(rbGreyBarColor)

        ' Index 1 on the first tab is whichever built-in group sits second; the grey-bar split
        ' button and Settings are placed ahead of its existing items.
        fv.Ribbon.Tabs(0).Groups(1).Items.Insert(0, rsbShowGreyBar)
        fv.Ribbon.Tabs(0).Groups(1).Items.Insert(1, rbSettings)

        statusToggleGroup.AllowAllButtonsUp = False
        statusToggleGroup.Name = "contractStateToggleGroup"
        rtbCompletedContracts.Text = "Completed"
        ' The Tag values only label the buttons; the branch taken in `render` depends on
        ' `Pressed`, not on these tags.
        rtbCompletedContracts.Tag = "Closed"
        rtbCompletedContracts.ToggleGroupName = "statusToggleGroup"
        rtbContractsInProgress.Text = "In Progress"
        rtbContractsInProgress.Tag = "In Progress"
        rtbContractsInProgress.ToggleGroupName = "statusToggleGroup"
        rbClose.Text = "Close"

        ' add ribbon items specific to this form
        fv.StatusBar.RightPaneItems.Add(New RibbonSeparator)
        fv.StatusBar.RightPaneItems.Add(rbClose)
        ' These hidden built-in elements cannot be restored by the user from this form.
        fv.RibbonElements.Refresh.Visible = False
        fv.RibbonElements.StopLoading.Visible = False
        fv.RibbonElements.Parameters.Visible = False
        fv.RibbonElements.Outlines.Visible = False
        fv.RibbonElements.Thumbnails.Visible = False
        fv.RibbonElements.ZoomLevel.Visible = False
        fv.RibbonElements.FindTextTool.Visible = False

        rbRender.Text = "Refresh"
        fv.StatusBar.LeftPaneItems.Insert(0, rbRender)

        ' The store's name is the application namespace plus "contractSchedules", so these
        ' settings are kept apart from those of other forms that use classSettings.
        settings = New classSettings(applicationNamespace + "contractSchedules")

        ' set custom hand cursors
        Dim p As C1.Win.FlexViewer.C1FlexViewerPane = DirectCast(fv.Controls("_fvp"), C1.Win.FlexViewer.C1FlexViewerPane)
        p.CustomCursors.HandHover = cursorGrabOpen
        p.CustomCursors.HandGrab = cursorGrabClosed

        ' set default font
        setFonts(frCompletedContracts)
        setFonts(frContractsInProgress)

        ' Hidden ribbon items are hidden again each time the ribbon goes back from minimized to
        ' expanded.
        AddHandler fv.Ribbon.MinimizedChanged, AddressOf minimizedChanged
        ' Page navigation starts hidden and is shown only after a generated report has more than
        ' one page.
        setPanelItems(False)
    End Sub

    ''' <summary>
    ''' Swaps only the font family of tagged text fields and keeps each field's own size and style,
    ''' e.g. a 9 pt bold field stays 9 pt bold in the group's family.
    ''' </summary>
    Private Sub setFonts(ByVal fr As C1FlexReport, Optional usePrinterFontGroup As Boolean = True)
        Dim fg As classFonts.classFontGroup
        If usePrinterFontGroup Then
            fg = fonts.fontGroupPrint
        Else
            fg = fonts.fontGroupDisplay
        End If
        For Each f As FieldBase In fr.Fields
            ' The exact type test skips subclasses of TextField, and fields whose Tag is Nothing
            ' keep their designed font.
            If f.GetType Is GetType(TextField) AndAlso Not IsNothing(f.Tag) Then
                With DirectCast(f, TextField)
                    .Font = New Font(fg.fontFamily, .Font.Size, .Font.Font.Style)
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the selected report's data and parameters and generates it; the in-progress report
    ''' generates synchronously and the completed report asynchronously.
    ''' </summary>
    Sub render()
        Dim fr As C1FlexReport
        generateCompleted = False
        Dim tb As TextField
        ' This Graphics is used only to measure ")" for the right-parenthesis parameter and is
        ' disposed at the end of the method.
        Dim g As Graphics = CreateGraphics
        ' Lets pending messages, such as the repaint after the settings panel closes, run before
        ' the generation work starts.
        Application.DoEvents()
        Dim rightParenWidth As Integer

        If rtbContractsInProgress.Pressed = True Then
            refreshContractsInProgressData()
            fr = frContractsInProgress
            ' In-progress parameters use `getNonEmptyString` with a single-space fallback, so an
            ' empty setting prints a blank instead of nothing.
            fr.Parameters("entityName").Value = settings.getNonEmptyString("entityName", Nothing, " ")
            fr.Parameters("periodTitle").Value = settings.getNonEmptyString("periodTitle", Nothing, " ")
            fr.Parameters("showNoteLabels").Value = settings.getBoolean("showNoteLabels", False)
            fr.Parameters("contractsInProgressNoteLabel").Value = settings.getNonEmptyString("contractsInProgressNoteLabel", Nothing, " ")
            fr.Parameters("contractsInProgressScheduleLabel").Value = settings.getNonEmptyString("contractsInProgressScheduleLabel", Nothing, " ")
            fr.Parameters("includeContractsAwardedNotStarted").Value = settings.getNonEmptyString("includeContractsAwardedNotStarted", Nothing, " ")
            Dim awardedTitle = getAwardedTitle()
            ' The stored title defaults to "", so the computed "Work contracted for after … but
            ' before …" text from `getAwardedTitle` is used unless the user typed a title.
            fr.Parameters("awardedNotStartedTitle").Value = settings.getNonEmptyString("awardedNotStartedTitle", awardedTitle, awardedTitle)
            fr.Parameters("currencyFormat").Value = "C0"
            fr.Parameters("percentFormat").Value = "P"
            fr.Parameters("showGreyBar").Value = settings.getBoolean("showGreybar", False)
            fr.Parameters("greyBarColor").Value = settings.getColor("greyBarColor", Nothing)

            tb = DirectCast(fr.Fields("fTotalContract"), TextField)
            ' The width of ")" in the total column's font, converted to twips, lets the report
            ' line up negative amounts shown in parentheses with positive ones.
            rightParenWidth = pixelsToTwips(measureTextSize(")", g, tb.Font)).Width
            fr.Parameters("rightParenWidth").Value = rightParenWidth

            ' Generate blocks until the document is complete, so `PageCount` is already final when
            ' the navigation items are set on the next line.
            fr.Generate()
            setPanelItems(fr.PageCount > 1)
            fv.DocumentSource = fr
        Else
            refreshCompletedContractsData()
            fr = frCompletedContracts
            fr.Parameters("entityName").Value = settings.getNonEmptyString("entityName", Nothing, " ")
            ' The completed branch reads titles and labels with `getString` and no blank fallback,
            ' unlike the in-progress branch.
            fr.Parameters("periodTitle").Value = settings.getString("periodTitle", Nothing)
            fr.Parameters("showNoteLabels").Value = settings.getBoolean("showNoteLabels", False)
            fr.Parameters("priorToPeriodTitle").Value = settings.getString("priorToPeriodTitle", Nothing)
            fr.Parameters("completedContractsNoteLabel").Value = settings.getString("completedContractsNoteLabel", Nothing)
            fr.Parameters("completedContractsScheduleLabel").Value = settings.getString("completedContractsScheduleLabel", Nothing)
            fr.Parameters("currencyFormat").Value = "C0"
            fr.Parameters("percentFormat").Value = "P"
            fr.Parameters("showGreyBar").Value = settings.getBoolean("showGreybar", False)
            fr.Parameters("greyBarColor").Value = settings.getColor("greyBarColor", Nothing)

            tb = DirectCast(fr.Fields("fFinalContract"), TextField)
            rightParenWidth = pixelsToTwips(measureTextSize(")", g, tb.Font)).Width
            fr.Parameters("rightParenWidth").Value = rightParenWidth

            ' GenerateAsync returns before generation ends. fr_GenerateCompleted sets
            ' generateCompleted again and shows or hides page navigation when the document is
            ' finished.
            fr.GenerateAsync()
            fv.DocumentSource = fr
        End If

        ' cleanup any graphics code allocated to render report
        g.Dispose()

        generateCompleted = True
    End Sub

    ''' <summary>
    ''' Resets every report setting from the instance's entity and the current era; updates are
    ''' suspended so the whole batch is written as one change.
    ''' </summary>
    Sub getDeafultSettings()

        settings.suspendUpdate()

        settings.setValue("entityName", instance.entity.EntityRegistrantName.ToString)
        settings.setValue("periodTitle", era.getLongTitle)
        ' Formatted with the completed report's culture, while `getAwardedTitle` formats its dates
        ' with the entity's culture.
        settings.setValue("priorToPeriodTitle", "Prior to " & getVerboseDate(era.fiscalYear.startDate, frCompletedContracts.ActualCulture))
        settings.setValue("showNoteLabels", False)
        settings.setValue("completedContractsNoteLabel", "Note D")
        settings.setValue("completedContractsScheduleLabel", "Schedule 1")
        settings.setValue("contractsInProgressNoteLabel", "Note D")
        settings.setValue("contractsInProgressScheduleLabel", "Schedule 1")
        settings.setValue("includeContractsAwardedNotStarted", True)
        ' Dates are stored as strings through CStr and read back through CType or
        ' `getNullableDate`. Under the defaults, awarded-not-started contracts fall after the
        ' era's end date and before today.
        settings.setValue("contractsAwardedNotStartedAfter", CStr(era.endDate.Value))
        settings.setValue("contractsAwardedNotStartedBefore", CStr(Now.Date))
        ' An empty title means "use the computed title": `render` falls back to `getAwardedTitle`
        ' and the panel shows that text as a cue banner.
        settings.setValue("awardedNotStartedTitle", "")
        settings.setValue("showGreybar", True)
        ' Both grey-bar controls are pressed directly so they match the stored True value without
        ' going through `setShowGreyBar`.
        rsbShowGreyBar.Pressed = True
        rtbShowGreyBar.Pressed = True
        ' The default grey is ARGB 255, 217, 217, 217, stored as a hex string and read back with
        ' `getColor`.
        settings.setValue("greyBarColor", xmlColorToHexString(Color.FromArgb(CInt(255), CInt(217), CInt(217), CInt(217))))

        settings.resumeUpdate()
    End Sub

    ''' <summary>
    ''' Copies the stored settings into the panel controls; the string-to-Boolean and string-to-Date
    ''' conversions throw if a stored value does not parse.
    ''' </summary>
    Private Sub setSettings()
        ' set screen values from user settings
        itbEntityName.Text = settings.getString("entityName", Nothing)
        itbPeriodTitle.Text = settings.getString("periodTitle", Nothing)
        itbPriorToPeriodTitle.Text = settings.getString("priorToPeriodTitle", Nothing)
        icbShowNoteLabels.Checked = settings.getBoolean("showNoteLabels", False)
        itbCompletedContractsNoteLabel.Text = settings.getString("completedContractsNoteLabel", Nothing)
        itbCompletedContractsScheduleLabel.Text = settings.getString("completedContractsScheduleLabel", Nothing)
        itbContractsInProgressNoteLabel.Text = settings.getString("contractsInProgressNoteLabel", Nothing)
        itbContractsInProgressScheduleLabel.Text = settings.getString("contractsInProgressScheduleLabel", Nothing)
        icbIncludeAwardedNotStarted.Checked = CType(settings.getString("includeContractsAwardedNotStarted", Nothing), Boolean)
        idpAwardedNotStartedAfter.Value = CType(settings.getString("contractsAwardedNotStartedAfter", Nothing), Date)
        idpAwardedNotStartedBefore.Value = CType(settings.getString("contractsAwardedNotStartedBefore", Nothing), Date)
        itbAwardedNotStartedTitle.Text = settings.getString("awardedNotStartedTitle", Nothing)
        ' The cue banner previews the title that will be used when the field is left empty; F2 in
        ' that field copies it in.
        itbAwardedNotStartedTitle.CueBanner = getAwardedTitle()
    End Sub

    ''' <summary>
    ''' Writes all panel values back in one suspended batch when OK is pressed, including fields
    ''' whose own ChangeCommitted handlers already stored them.
    ''' </summary>
    Private Sub updateSettings()

        settings.suspendUpdate()

        settings.setValue("entityName", itbEntityName.Text)
        settings.setValue("periodTitle", itbPeriodTitle.Text)
        settings.setValue("priorToPeriodTitle", itbPriorToPeriodTitle.Text)
        settings.setValue("showNoteLabels", icbShowNoteLabels.Checked)
        settings.setValue("completedContractsNoteLabel", itbCompletedContractsNoteLabel.Text)
        settings.setValue("completedContractsScheduleLabel", itbCompletedContractsScheduleLabel.Text)
        settings.setValue("contractsInProgressNoteLabel", itbContractsInProgressNoteLabel.Text)
        settings.setValue("contractsInProgressScheduleLabel", itbContractsInProgressScheduleLabel.Text)
        settings.setValue("includeContractsAwardedNotStarted", icbIncludeAwardedNotStarted.Checked)
        settings.setValue("contractsAwardedNotStartedAfter", CStr(idpAwardedNotStartedAfter.Value))
        settings.setValue("contractsAwardedNotStartedBefore", CStr(idpAwardedNotStartedBefore.Value))
        settings.setValue("awardedNotStartedTitle", itbAwardedNotStartedTitle.Text)

        settings.resumeUpdate()

    End Sub

    ''' <summary>
    ''' Replaces the in-progress report's data with a fresh, sorted list each render, so the report
    ''' always reflects the current contracts and filter.
    ''' </summary>
    Private Sub refreshContractsInProgressData()

        ' At most one data source is kept: the old one is removed before the new one is added, so
        ' repeated renders never pile up sources.
        If frContractsInProgress.DataSources.Count = 1 Then frContractsInProgress.DataSources.RemoveAt(0)

        ' create a new data source
        Dim dataSource As New DataSource

        ' set DataSource name
        dataSource.Name = "contractsInProgress"

        ' add to report
        frContractsInProgress.DataSources.Add(dataSource)

        ' set report data source
        frContractsInProgress.DataSource = dataSource

        Dim includeAwardedNotStarted As Boolean = settings.getBoolean("includeContractsAwardedNotStarted", False)
        Dim awardedNotStartedAfter As Date = settings.getNullableDate("contractsAwardedNotStartedAfter", Nothing)
        Dim awardedNotStartedBefore As Date = settings.getNullableDate("contractsAwardedNotStartedBefore", Nothing)
        ' The contracts are filtered by era and by the awarded-not-started window; the same three
        ' values are copied to the comparer so the sort groups rows the same way.
        Dim contractsInProgress As List(Of classContractInProgress) = instance.contracts.getContractsInProgress(era, includeAwardedNotStarted, awardedNotStartedAfter, awardedNotStartedBefore)

        contractInProgressComparitor.includeAwardedNotStarted = includeAwardedNotStarted
        contractInProgressComparitor.awardedNotStartedAfter = New DateTime?(awardedNotStartedAfter)
        contractInProgressComparitor.awardedNotStartedBefore = New DateTime?(awardedNotStartedBefore)
        contractsInProgress.Sort(contractInProgressComparitor)

        ' The sorted list is wrapped in a recordset class and bound to the report's data source.
        Dim rc As New classFRRContractsInProgress(contractsInProgress)

        ' assign the recordset of the FRR recordset class 
        frContractsInProgress.DataSource.Recordset = rc
    End Sub

    ''' <summary>
    ''' Same remove, add and bind steps as the in-progress data, but the completed list depends only
    ''' on the era and is sorted by the completed-contract comparer.
    ''' </summary>
    Private Sub refreshCompletedContractsData()

        If frCompletedContracts.DataSources.Count = 1 Then frCompletedContracts.DataSources.RemoveAt(0)

        ' create a new data source
        Dim dataSource As New DataSource

        ' set DataSource name
        dataSource.Name = "completedContracts"

        ' add to report
        frCompletedContracts.DataSources.Add(dataSource)

        ' set report data source
        frCompletedContracts.DataSource = dataSource

        ' create a new FRR ClassRecordset object from which to create data
        Dim completedContracts As List(Of classCompletedContract) = instance.contracts.getCompletedContracts(era)
        completedContracts.Sort(completedContractComparitor)
        Dim rc As New classFRRCompletedContracts(completedContracts)

        ' assign the recordset of the FRR recordset class 
        frCompletedContracts.DataSource.Recordset = rc
    End Sub

    ''' <summary>
    ''' Appends to the button's icon set a path icon built from the given SVG path data at the given
    ''' size, with a transparent colour and the name "test".
    ''' </summary>
    Private Sub setRibbonItemIconSet(ByVal rtb As RibbonToggleButton, ByVal data As String, ByVal size As Size)
        Dim imgIcon As New C1PathIcon() With {.Data = data}
        imgIcon.Size = size
        rtb.IconSet.Add(New C1PathIcon("test", size, Color.Transparent, data))
    End Sub

    ''' <summary>
    ''' Loads vector images for the form's own buttons and for built-in viewer buttons; built-in
    ''' items are found by their internal names and cast, so a renamed or retyped item throws here.
    ''' </summary>
    Private Sub refreshImages()

        Dim ci As New C1CompositeIcon

        ' The Using block disposes the vector-graphics helper once all images are set.
        Using vg As New classVectorGraphics

            ' ribbon
            vg.setRibbonItemImage(rgContracts, My.Resources.svgContracts)

            vg.setRibbonItemImage(rsbShowGreyBar, My.Resources.svgWorkbookAlternatingRows)
            vg.setRibbonToggleButtonImage(rtbShowGreyBar, My.Resources.svgWorkbookAlternatingRows)
            vg.setRibbonButtonImage(rbGreyBarColor, My.Resources.svgCursorPaint)

            vg.setRibbonButtonImage(DirectCast(fv.Ribbon.TopToolBar.Items("_tbMinimizeRibbonButton"), RibbonButton), My.Resources.svgRibbonMinimize)
            vg.setRibbonButtonImage(DirectCast(fv.Ribbon.TopToolBar.Items("_tbExpandRibbonButton"), RibbonButton), My.Resources.svgRibbonMaximize)

            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.View.RibbonGroup.Items("_paginatedButton"), RibbonButton), My.Resources.svgPaginated)

            vg.setRibbonToggleButtonImage(DirectCast(fv.RibbonGroups.Pages.RibbonGroup.Items("_portraitButton"), RibbonToggleButton), My.Resources.svgOrientationPortrait)
            vg.setRibbonToggleButtonImage(DirectCast(fv.RibbonGroups.Pages.RibbonGroup.Items("_landscapeButton"), RibbonToggleButton), My.Resources.svgOrientationLandscape)
            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.Pages.RibbonGroup.Items("_pageSetupButton"), RibbonButton), My.Resources.svgPageSetup)

            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.Tools.RibbonGroup.Items("_printButton"), RibbonButton), My.Resources.svgPrint)
            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.Tools.RibbonGroup.Items("_exportButton"), RibbonButton), My.Resources.svgExport)
            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.Zoom.RibbonGroup.Items("_zoom100Button"), RibbonButton), My.Resources.svgZoom, False)

            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.Tools.RibbonGroup.Items("_handToolButton"), RibbonButton), My.Resources.svgCursorGrabOpen, False)
            vg.setRibbonButtonImage(DirectCast(fv.RibbonGroups.Tools.RibbonGroup.Items("_selectToolButton"), RibbonButton), My.Resources.svgCursorTextSelect, False)

            vg.setRibbonToggleButtonImage(rtbContractsInProgress, My.Resources.svgBookOpen)
            vg.setRibbonToggleButtonImage(rtbCompletedContracts, My.Resources.svgClose)
            vg.setRibbonItemImage(rbSettings, My.Resources.svgSettings)

            ' buttons
            ibRefresh.Image = vg.getResourceImage(My.Resources.svgRefresh, defaultSmallImageSizeInTwips)
            ibOK.Image = vg.getResourceImage(My.Resources.svgOk, defaultSmallImageSizeInTwips)
            vg.setStatusBarItemImage(rbRender, My.Resources.svgRefresh, False)
            vg.setStatusBarItemImage(rbClose, My.Resources.svgCancel, False)

        End Using

    End Sub

    ''' <summary>
    ''' Hides built-in viewer tools this form does not offer; each name must exist in its group or
    ''' the lookup fails.
    ''' </summary>
    Private Sub hideRibbonItems()
        With fv.Ribbon.Tabs(0)
            .Groups("_viewGroup").Items("_outlineButton").Visible = False
            .Groups("_viewGroup").Items("_thumbnailsButton").Visible = False
            .Groups("_viewGroup").Items("_parametersButton").Visible = False
            .Groups("_zoomGroup").Items("_zoomLevelButton").Visible = False
            .Groups("_zoomGroup").Items("_zoomGroupSeparator1").Visible = False
            .Groups("_toolsGroup").Items("_findTextButton").Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Re-applies `hideRibbonItems` whenever the ribbon is expanded.
    ''' </summary>
    Private Sub minimizedChanged(sender As Object, e As EventArgs)
        If Not fv.Ribbon.Minimized Then hideRibbonItems()
    End Sub

    ''' <summary>
    ''' Switching between the two schedules re-renders through the busy check in `refreshReport`.
    ''' </summary>
    Private Sub rtbContractsInProgress_PressedButtonChanged(sender As Object, e As EventArgs) Handles rtbContractsInProgress.PressedButtonChanged
        refreshReport()
    End Sub

    Private Sub rbRender_Click(sender As Object, e As EventArgs) Handles rbRender.Click
        refreshReport()
    End Sub

    Private Sub tiRender_Tick(sender As Object, e As EventArgs) Handles tiRender.Tick
        refreshReport()
    End Sub

    ''' <summary>
    ''' Renders at once when idle; otherwise restarts the one-second timer, so rapid requests while
    ''' a report is generating become one retry a second later.
    ''' </summary>
    Private Sub refreshReport()
        If generateCompleted Then
            tiRender.Stop()
            render()
        Else
            tiRender.Stop()
            tiRender.Start()
        End If
    End Sub

    ''' <summary>
    ''' Shows the navigation group and the page-layout buttons only for multi-page documents; when
    ''' called from a thread other than the one that owns `fv`, it re-invokes itself there through
    ''' the delegate.
    ''' </summary>
    Private Sub setPanelItems(navGroupVisible As Boolean)
        If fv.InvokeRequired Then
            Dim d As New setPanelItemsVisible(AddressOf setPanelItems)
            Invoke(d, navGroupVisible)
        Else
            fv.Ribbon.Tabs(0).Groups("_navigationGroup").Visible = navGroupVisible
            fv.StatusBar.RightPaneItems("_singlePageButton").Visible = navGroupVisible
            fv.StatusBar.RightPaneItems("_continuousViewButton").Visible = navGroupVisible
            fv.StatusBar.RightPaneItems("_twoPagesButton").Visible = navGroupVisible
            fv.StatusBar.RightPaneItems("_twoPagesContinuousButton").Visible = navGroupVisible
            fv.StatusBar.RightPaneItems("_sbZoomSeparator").Visible = navGroupVisible
        End If
    End Sub

    ''' <summary>
    ''' Measures once with default padding, then measures again with NoPadding inside that first
    ''' size, giving the tighter text size.
    ''' </summary>
    Private Function stringSize(ByVal g As Graphics, ByVal MyFont As Font, ByVal ns As String) As Size

        Dim sz1 As New Size

        sz1 = TextRenderer.MeasureText(g, ns, MyFont)
        sz1 = TextRenderer.MeasureText(g, ns, MyFont, sz1, TextFormatFlags.NoPadding)

        stringSize = sz1

    End Function

    ''' <summary>
    ''' Returns True as soon as any panel item reports focus; each item is cast to InputComponent,
    ''' so an item of another type would throw.
    ''' </summary>
    Private Function settingsHasFocus() As Boolean

        Dim en As IEnumerator
        settingsHasFocus = False
        en = ipSettings.Items.GetEnumerator
        Do While en.MoveNext
            If CType(en.Current, C1.Win.C1InputPanel.InputComponent).Focused Then
                settingsHasFocus = True
                Exit Do
            End If
        Loop

    End Function

    ''' <summary>
    ''' Toggles the settings panel; on opening it resizes the panel, loads the current settings and
    ''' focuses OK so that the LostFocus handlers can later close it.
    ''' </summary>
    Private Sub rbSettings_Click() Handles rbSettings.Click

        ipSettings.Visible = Not ipSettings.Visible

        If ipSettings.Visible Then
            ipSettings.Size = getInputPanelPreferredSize(ipSettings)
            setSettings()
            ibOK.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Each listed control leaving focus re-checks the whole panel, so the panel stays open while
    ''' focus moves among its items and closes once no item has focus.
    ''' </summary>
    Private Sub settingsItem_LostFocus(sender As Object, e As EventArgs) _
     Handles _
      ibOK.LostFocus, _
      itbEntityName.LostFocus, _
      itbPeriodTitle.LostFocus, _
      itbPriorToPeriodTitle.LostFocus, _
      ibRefresh.LostFocus, _
      icbIncludeAwardedNotStarted.LostFocus, _
      idpAwardedNotStartedBefore.LostFocus, _
      itbAwardedNotStartedTitle.LostFocus, _
      idpAwardedNotStartedAfter.LostFocus

        ipSettings.Visible = settingsHasFocus()

    End Sub

    ''' <summary>
    ''' Restores the defaults, shows them in the panel and calls `render` directly, without the busy
    ''' check in `refreshReport`.
    ''' </summary>
    Private Sub ibRefresh_Click(sender As Object, e As EventArgs) Handles ibRefresh.Click
        getDeafultSettings()
        setSettings()
        render()
    End Sub

    Private Sub ibCancel_Click(sender As Object, e As EventArgs)
        ipSettings.Visible = False
    End Sub

    ''' <summary>
    ''' The panel is hidden and messages are pumped before settings are saved, so it disappears
    ''' before the settings are written and a refresh is requested.
    ''' </summary>
    Private Sub ibOK_Click(sender As Object, e As EventArgs) Handles ibOK.Click
        ipSettings.Visible = False
        Application.DoEvents()
        updateSettings() ' update settings from screen values
        refreshReport()
    End Sub

    ''' <summary>
    ''' Builds "Work contracted for after X but before Y" from the stored window dates in the
    ''' entity's culture; with the defaults, X is the era end date and Y is today.
    ''' </summary>
    Private Function getAwardedTitle() As String
        Return "Work contracted for after " & getVerboseDate(settings.getNullableDate("contractsAwardedNotStartedAfter", Nothing), era.eras.instance.entity.cultureInfo) & " but before " & getVerboseDate(settings.getNullableDate("contractsAwardedNotStartedBefore", Nothing), era.eras.instance.entity.cultureInfo)
    End Function

    Private Sub closeButton_Click() Handles rbClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The dialog opens on the current grey-bar colour, and only OK stores the new colour through
    ''' the `greyBarColor` property.
    ''' </summary>
    Private Sub rbGreyBarColor_Click(sender As Object, e As EventArgs) Handles rbGreyBarColor.Click

        Dim oldValue As Color = greyBarColor

        Dim cDialog As New System.Windows.Forms.ColorDialog()
        cDialog.AnyColor = True
        cDialog.Color = greyBarColor
        If cDialog.ShowDialog() = DialogResult.OK Then
            ' value changed so set greyBarColor property
            greyBarColor = cDialog.Color
        End If

    End Sub

    ''' <summary>
    ''' Both reports are cleared when the form closes, whichever one was last shown.
    ''' </summary>
    Private Sub formContractSchedules_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        frContractsInProgress.Clear()
        frCompletedContracts.Clear()
    End Sub

    ''' <summary>
    ''' Shared by both reports; the sender is the report that finished, so its page count decides
    ''' whether navigation is shown.
    ''' </summary>
    Private Sub fr_GenerateCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles frContractsInProgress.GenerateCompleted, frCompletedContracts.GenerateCompleted
        setPanelItems(DirectCast(sender, C1FlexReport).PageCount > 1)
        generateCompleted = True
    End Sub

    Private Sub rsbShowGreyBar_PressedChanged(sender As Object, e As EventArgs) Handles rsbShowGreyBar.PressedChanged
        setShowGreyBar(rsbShowGreyBar.Pressed)
    End Sub

    Private Sub rtbShowGreyBar_PressedChanged(sender As Object, e As EventArgs) Handles rtbShowGreyBar.PressedChanged
        setShowGreyBar(rtbShowGreyBar.Pressed)
    End Sub

    ''' <summary>
    ''' Both grey-bar controls route here, so pressing either one stores the setting and brings the
    ''' other control into the same state.
    ''' </summary>
    Private Sub setShowGreyBar(pressed As Boolean)
        settings.setValue("showGreybar", pressed)
        rsbShowGreyBar.Pressed = pressed
        rtbShowGreyBar.Pressed = pressed
    End Sub

    ''' <summary>
    ''' The spacer is first set to 10 so the preferred size is measured without extra width, then it
    ''' is widened to the optimal width scaled to 96 DPI, e.g. 150 at `dpi.X` = 144 gives 150 × 96 /
    ''' 144 = 100.
    ''' </summary>
    Private Sub setIpSettingsSize()
        setInputPanel(ipSettings)

        lSpacer.Width = 10
        Dim preferredSize = getInputPanelPreferredSize(ipSettings)
        ipSettings.Size = preferredSize

        lSpacer.Width = CInt(getOptimalInputPanelSpacerWidth(ipSettings, {ibRefresh, ibOK}) * 96 / dpi.X)

    End Sub
    ''' <summary>
    ''' Forces a width of 685, then logs the panel size before and after recalculating it.
    ''' </summary>
    Private Sub ibDebug_Click(sender As Object, e As EventArgs)
        ipSettings.Width = 685
        Console.WriteLine("ipSettings size:{0}", ipSettings.Size)
        setIpSettingsSize()
        Console.WriteLine("ipSettings size:{0}", ipSettings.Size)
    End Sub

    ''' <summary>
    ''' Every stored setting change requests a refresh, which is delayed by the timer while a report
    ''' is still generating.
    ''' </summary>
    Private Sub settings_settingChanged(sender As Object, e As userSettingEventArgs) Handles settings.settingChanged
        refreshReport()
    End Sub


    ''' <summary>
    ''' The handlers below store each field as soon as its edit is committed, so the report
    ''' refreshes without waiting for OK.
    ''' </summary>
    Private Sub itbEntityName_ChangeCommitted(sender As Object, e As EventArgs) Handles itbEntityName.ChangeCommitted
        settings.setValue("entityName", itbEntityName.Text)
    End Sub

    Private Sub itbPriorToPeriodTitle_ChangeCommitted(sender As Object, e As EventArgs) Handles itbPriorToPeriodTitle.ChangeCommitted
        settings.setValue("priorToPeriodTitle", itbPriorToPeriodTitle.Text)
    End Sub

    Private Sub icbShowNoteLabels_CheckedChanged(sender As Object, e As EventArgs) Handles icbShowNoteLabels.CheckedChanged
        settings.setValue("showNoteLabels", icbShowNoteLabels.Checked)
    End Sub

    Private Sub itbCompletedContractsNoteLabel_ChangeCommitted(sender As Object, e As EventArgs) Handles itbCompletedContractsNoteLabel.ChangeCommitted
        settings.setValue("completedContractsNoteLabel", itbCompletedContractsNoteLabel.Text)
    End Sub

    Private Sub itbCompletedContractsScheduleLabel_ChangeCommitted(sender As Object, e As EventArgs) Handles itbCompletedContractsScheduleLabel.ChangeCommitted
        settings.setValue("completedContractsScheduleLabel", itbCompletedContractsScheduleLabel.Text)
    End Sub

    Private Sub itbContractsInProgressNoteLabel_ChangeCommitted(sender As Object, e As EventArgs) Handles itbContractsInProgressNoteLabel.ChangeCommitted
        settings.setValue("contractsInProgressNoteLabel", itbContractsInProgressNoteLabel.Text)
    End Sub

    Private Sub itbContractsInProgressScheduleLabel_ChangeCommitted(sender As Object, e As EventArgs) Handles itbContractsInProgressScheduleLabel.ChangeCommitted
        settings.setValue("contractsInProgressScheduleLabel", itbContractsInProgressScheduleLabel.Text)
    End Sub

    ''' <summary>
    ''' The date window and title apply only to awarded-not-started contracts, so their controls are
    ''' enabled only while that option is checked.
    ''' </summary>
    Private Sub icbIncludeAwardedNotStarted_CheckedChanged(sender As Object, e As EventArgs) Handles icbIncludeAwardedNotStarted.CheckedChanged
        idpAwardedNotStartedAfter.Enabled = icbIncludeAwardedNotStarted.Checked
        idpAwardedNotStartedBefore.Enabled = icbIncludeAwardedNotStarted.Checked
        itbAwardedNotStartedTitle.Enabled = icbIncludeAwardedNotStarted.Checked
        settings.setValue("includeContractsAwardedNotStarted", icbIncludeAwardedNotStarted.Checked)
    End Sub

    Private Sub idpAwardedNotStartedAfter_ChangeCommitted(sender As Object, e As EventArgs) Handles idpAwardedNotStartedAfter.ChangeCommitted
        settings.setValue("contractsAwardedNotStartedAfter", CStr(idpAwardedNotStartedAfter.Value))
    End Sub

    Private Sub idpAwardedNotStartedBefore_ChangeCommitted(sender As Object, e As EventArgs) Handles idpAwardedNotStartedBefore.ChangeCommitted
        settings.setValue("contractsAwardedNotStartedBefore", CStr(idpAwardedNotStartedBefore.Value))
        ' The cue banner is rebuilt after the new date is stored, because `getAwardedTitle` reads
        ' the dates from settings rather than from the picker.
        itbAwardedNotStartedTitle.CueBanner = getAwardedTitle()
    End Sub


    Private Sub itbAwardedNotStartedTitle_ChangeCommitted(sender As Object, e As EventArgs) Handles itbAwardedNotStartedTitle.ChangeCommitted
        settings.setValue("awardedNotStartedTitle", itbAwardedNotStartedTitle.Text)
        itbAwardedNotStartedTitle.CueBanner = getAwardedTitle()
    End Sub


    ''' <summary>
    ''' With no modifier keys and an empty title, F2 copies the suggested cue-banner title into the
    ''' field so the user can edit it.
    ''' </summary>
    Private Sub awardedTitle_KeyDown(sender As Object, e As KeyEventArgs) Handles itbAwardedNotStartedTitle.KeyDown
        If e.Modifiers = Nothing Then
            If e.KeyCode = Keys.F2 Then
                If String.IsNullOrEmpty(itbAwardedNotStartedTitle.Text) Then

                    itbAwardedNotStartedTitle.Text = itbAwardedNotStartedTitle.CueBanner

                End If

            End If
        End If
    End Sub

End Class
