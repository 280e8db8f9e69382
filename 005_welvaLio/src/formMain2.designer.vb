Partial Class formMain2
    Inherits C1.Win.Ribbon.C1RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formMain2))
        Me.rbDebugListImports = New C1.Win.C1Ribbon.RibbonButton()
        Me.rbOmni = New C1.Win.C1Ribbon.RibbonButton()
        Me.rbListFacts = New C1.Win.C1Ribbon.RibbonButton()
        Me.rbRecalc = New C1.Win.C1Ribbon.RibbonButton()
        Me.sttInfo = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.sttAction = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.chEras = New C1.Win.C1Command.C1CommandHolder()
        Me.cmEras = New C1.Win.C1Command.C1ContextMenu()
        Me.clErasNewEraIn = New C1.Win.C1Command.C1CommandLink()
        Me.cErasNewEraIn = New C1.Win.C1Command.C1Command()
        Me.clErasNewRootEraUp = New C1.Win.C1Command.C1CommandLink()
        Me.cErasNewRootEraUp = New C1.Win.C1Command.C1Command()
        Me.clErasNewRootEraDown = New C1.Win.C1Command.C1CommandLink()
        Me.cErasNewRootEraDown = New C1.Win.C1Command.C1Command()
        Me.clEraEdit = New C1.Win.C1Command.C1CommandLink()
        Me.cEraEdit = New C1.Win.C1Command.C1Command()
        Me.clEraDelete = New C1.Win.C1Command.C1CommandLink()
        Me.cEraDelete = New C1.Win.C1Command.C1Command()
        Me.clErasTitlesTerse = New C1.Win.C1Command.C1CommandLink()
        Me.cErasTitlesTerse = New C1.Win.C1Command.C1Command()
        Me.clErasOptimizeWidth = New C1.Win.C1Command.C1CommandLink()
        Me.cErasOptimizeWidth = New C1.Win.C1Command.C1Command()
        Me.clErasShow = New C1.Win.C1Command.C1CommandLink()
        Me.cErasShow = New C1.Win.C1Command.C1Command()
        Me.clErasHide = New C1.Win.C1Command.C1CommandLink()
        Me.cErasHide = New C1.Win.C1Command.C1Command()
        Me.tc = New C1.Win.C1Themes.C1ThemeController()
        Me.C1DockingTab1 = New C1.Win.C1Command.C1DockingTab()
        Me.C1DockingTabPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        Me.rmDebug = New C1.Win.Ribbon.RibbonMenu()
        Me.rbDebugListImports1 = New C1.Win.Ribbon.RibbonButton()
        Me.rbOmni1 = New C1.Win.Ribbon.RibbonButton()
        Me.rbListFacts1 = New C1.Win.Ribbon.RibbonButton()
        Me.rbRecalc1 = New C1.Win.Ribbon.RibbonButton()
        Me.rbDebugPrint = New C1.Win.Ribbon.RibbonButton()
        Me.rmTaxonomy = New C1.Win.Ribbon.RibbonMenu()
        Me.rpbStatus = New C1.Win.Ribbon.RibbonProgressBar()
        Me.rbStatusCancel = New C1.Win.Ribbon.RibbonButton()
        Me.rcbZoom = New C1.Win.Ribbon.RibbonComboBox()
        Me.rtbZoom = New C1.Win.Ribbon.RibbonTrackBar()
        Me.rbZoom = New C1.Win.Ribbon.RibbonButton()
        Me.rbMain = New C1.Win.Ribbon.C1Ribbon()
        Me.RAM = New C1.Win.Ribbon.RibbonApplicationMenu()
        Me.BAMProgramSettings = New C1.Win.Ribbon.RibbonButton()
        Me.BAMUserSettings = New C1.Win.Ribbon.RibbonButton()
        Me.BAMJalnoVexHome = New C1.Win.Ribbon.RibbonButton()
        Me.RAMFileOpen = New C1.Win.Ribbon.RibbonButton()
        Me.RAMFileSave = New C1.Win.Ribbon.RibbonButton()
        Me.RAMFileSaveAs = New C1.Win.Ribbon.RibbonButton()
        Me.RAMFileClose = New C1.Win.Ribbon.RibbonButton()
        Me.RAMFileNew = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator5 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RAMPrint = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator6 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RAMImport = New C1.Win.Ribbon.RibbonMenu()
        Me.RAMImportFinancials = New C1.Win.Ribbon.RibbonButton()
        Me.RAMImportContracts = New C1.Win.Ribbon.RibbonButton()
        Me.RAMImportSeperator = New C1.Win.Ribbon.RibbonSeparator()
        Me.RAMImportFile = New C1.Win.Ribbon.RibbonButton()
        Me.RAMImportWeb = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonBottomToolBar1 = New C1.Win.Ribbon.RibbonBottomToolBar()
        Me.RibbonConfigToolBar1 = New C1.Win.Ribbon.RibbonConfigToolBar()
        Me.rmDecimalsFormatting = New C1.Win.Ribbon.RibbonMenu()
        Me.rtbDecimalsFormattingActual = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbDecimalsFormattingRound = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbDecimalsFormattingShortened = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rmSettings = New C1.Win.Ribbon.RibbonMenu()
        Me.RibbonLabel1 = New C1.Win.Ribbon.RibbonLabel()
        Me.rbTooltips = New C1.Win.Ribbon.RibbonButton()
        Me.rmTheme = New C1.Win.Ribbon.RibbonMenu()
        Me.rmSheetStyle = New C1.Win.Ribbon.RibbonMenu()
        Me.rtbWsShowGridLinesBoth = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbWsShowGridLinesHorizontal = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbWsShowGridLinesVertical = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbWsShowGridLinesNone = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonSeparator14 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbWsAlternatingRows = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonSeparator4 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rbWsOptimize = New C1.Win.Ribbon.RibbonButton()
        Me.rbWsRecalculateAll = New C1.Win.Ribbon.RibbonButton()
        Me.rbHelp = New C1.Win.Ribbon.RibbonButton()
        Me.qatMain = New C1.Win.Ribbon.RibbonQat()
        Me.rtFinancials = New C1.Win.Ribbon.RibbonTab()
        Me.rgEntity = New C1.Win.Ribbon.RibbonGroup()
        Me.rbEntity = New C1.Win.Ribbon.RibbonButton()
        Me.rbContacts = New C1.Win.Ribbon.RibbonButton()
        Me.sbSend = New C1.Win.Ribbon.RibbonSplitButton()
        Me.rbSend = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator2 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rbSendLog = New C1.Win.Ribbon.RibbonButton()
        Me.rbSendSettings = New C1.Win.Ribbon.RibbonButton()
        Me.rsbEras = New C1.Win.Ribbon.RibbonSplitButton()
        Me.rbErasNewEraIn = New C1.Win.Ribbon.RibbonButton()
        Me.rbErasNewRootEraUp = New C1.Win.Ribbon.RibbonButton()
        Me.rbErasNewRootEraDown = New C1.Win.Ribbon.RibbonButton()
        Me.rbEraEdit = New C1.Win.Ribbon.RibbonButton()
        Me.rbEraDelete = New C1.Win.Ribbon.RibbonButton()
        Me.rsPeriod0 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbErasTitlesTerse = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rbErasOptimizeWidth = New C1.Win.Ribbon.RibbonButton()
        Me.rbErasShow = New C1.Win.Ribbon.RibbonButton()
        Me.rbErasHide = New C1.Win.Ribbon.RibbonButton()
        Me.rsbNotes = New C1.Win.Ribbon.RibbonSplitButton()
        Me.rbNewNote = New C1.Win.Ribbon.RibbonButton()
        Me.rbRemoveNote = New C1.Win.Ribbon.RibbonButton()
        Me.rsNotes0 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbNoteIndicatorVisible = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rbShowAllNotes = New C1.Win.Ribbon.RibbonButton()
        Me.rbHideAllNotes = New C1.Win.Ribbon.RibbonButton()
        Me.rgFinancials = New C1.Win.Ribbon.RibbonGroup()
        Me.rmStatements = New C1.Win.Ribbon.RibbonMenu()
        Me.rsStatements = New C1.Win.Ribbon.RibbonSeparator()
        Me.rmStatementsNew = New C1.Win.Ribbon.RibbonMenu()
        Me.rbStatementsRemove = New C1.Win.Ribbon.RibbonButton()
        Me.rsbFinancialsEditMode = New C1.Win.Ribbon.RibbonSplitButton()
        Me.rbLineItemNew = New C1.Win.Ribbon.RibbonButton()
        Me.rbLineItemEdit = New C1.Win.Ribbon.RibbonButton()
        Me.rsLineItem0 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rbLineItemRemove = New C1.Win.Ribbon.RibbonButton()
        Me.rgLineItems = New C1.Win.Ribbon.RibbonGroup()
        Me.rtbTop = New C1.Win.Ribbon.RibbonToolBar()
        Me.rfcbFontName = New C1.Win.Ribbon.RibbonFontComboBox()
        Me.rbDefaultFontName = New C1.Win.Ribbon.RibbonButton()
        Me.rcbFontSize = New C1.Win.Ribbon.RibbonComboBox()
        Me.rbDefaultFontSize = New C1.Win.Ribbon.RibbonButton()
        Me.rtbFontBold = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbFontUnderline = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbFontItalic = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbFontStrikeout = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbBottom = New C1.Win.Ribbon.RibbonToolBar()
        Me.rbRangeGroup = New C1.Win.Ribbon.RibbonButton()
        Me.rsConcepts04 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbAlignHLeft = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbAlignHCenter = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbAlignHRight = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rsConcepts05 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbAlignVTop = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbAlignVMiddle = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbAlignVBottom = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rsConcepts06 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbShowCurrencySign = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rmLines = New C1.Win.Ribbon.RibbonMenu()
        Me.rtbLines00 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines01 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines02 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines10 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines20 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines11 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines12 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines21 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtbLines22 = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rsConcepts07 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rtbInvisible = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rsConcepts08 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rcpBackcolor = New C1.Win.Ribbon.RibbonColorPicker()
        Me.rcpForecolor = New C1.Win.Ribbon.RibbonColorPicker()
        Me.rtContracts = New C1.Win.Ribbon.RibbonTab()
        Me.rgContracts = New C1.Win.Ribbon.RibbonGroup()
        Me.rmContracts = New C1.Win.Ribbon.RibbonMenu()
        Me.rbContractNew = New C1.Win.Ribbon.RibbonButton()
        Me.rbContractEdit = New C1.Win.Ribbon.RibbonButton()
        Me.rbContractDelete = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparatorJobs0 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rbContractClose = New C1.Win.Ribbon.RibbonButton()
        Me.rbContractReopen = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator131 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rbContractsImport = New C1.Win.Ribbon.RibbonButton()
        Me.rbContractsList = New C1.Win.Ribbon.RibbonButton()
        Me.rtbContractsEnterAdjust = New C1.Win.Ribbon.RibbonToggleButton()
        Me.rtDisclosures = New C1.Win.Ribbon.RibbonTab()
        Me.rgDisclosures = New C1.Win.Ribbon.RibbonGroup()
        Me.rmDisclosures = New C1.Win.Ribbon.RibbonMenu()
        Me.rbDisclosureNew = New C1.Win.Ribbon.RibbonButton()
        Me.rbDisclosureEdit = New C1.Win.Ribbon.RibbonButton()
        Me.rbDisclosureRemove = New C1.Win.Ribbon.RibbonButton()
        Me.rtReports = New C1.Win.Ribbon.RibbonTab()
        Me.rgReports = New C1.Win.Ribbon.RibbonGroup()
        Me.rmReports = New C1.Win.Ribbon.RibbonMenu()
        Me.rmReportNew = New C1.Win.Ribbon.RibbonMenu()
        Me.rbReportEdit = New C1.Win.Ribbon.RibbonButton()
        Me.rbReportRemove = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator3 = New C1.Win.Ribbon.RibbonSeparator()
        Me.rbReportSnapshot = New C1.Win.Ribbon.RibbonButton()
        Me.rmReportExport = New C1.Win.Ribbon.RibbonMenu()
        Me.rglReports = New C1.Win.Ribbon.RibbonGallery()
        Me.RibbonTopToolBar1 = New C1.Win.Ribbon.RibbonTopToolBar()
        Me.rbRibbonMinimize = New C1.Win.Ribbon.RibbonButton()
        CType(Me.chEras, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1DockingTab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTab1.SuspendLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rbDebugListImports
        '
        Me.rbDebugListImports.Name = "rbDebugListImports"
        Me.rbDebugListImports.SmallImage = CType(resources.GetObject("rbDebugListImports.SmallImage"), System.Drawing.Image)
        Me.rbDebugListImports.Text = "List Imports"
        '
        'rbOmni
        '
        Me.rbOmni.Name = "rbOmni"
        Me.rbOmni.SmallImage = CType(resources.GetObject("rbOmni.SmallImage"), System.Drawing.Image)
        Me.rbOmni.Text = "Omni"
        '
        'rbListFacts
        '
        Me.rbListFacts.Name = "rbListFacts"
        Me.rbListFacts.SmallImage = CType(resources.GetObject("rbListFacts.SmallImage"), System.Drawing.Image)
        Me.rbListFacts.Text = "List facts"
        '
        'rbRecalc
        '
        Me.rbRecalc.Name = "rbRecalc"
        Me.rbRecalc.SmallImage = CType(resources.GetObject("rbRecalc.SmallImage"), System.Drawing.Image)
        Me.rbRecalc.Text = "Recalc"
        '
        'sttInfo
        '
        Me.sttInfo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.sttInfo.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.tc.SetTheme(Me.sttInfo, "(default)")
        '
        'sttAction
        '
        Me.sttAction.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.sttAction.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.tc.SetTheme(Me.sttAction, "(default)")
        '
        'chEras
        '
        Me.chEras.Commands.Add(Me.cmEras)
        Me.chEras.Commands.Add(Me.cErasNewEraIn)
        Me.chEras.Commands.Add(Me.cErasNewRootEraUp)
        Me.chEras.Commands.Add(Me.cErasNewRootEraDown)
        Me.chEras.Commands.Add(Me.cEraEdit)
        Me.chEras.Commands.Add(Me.cEraDelete)
        Me.chEras.Commands.Add(Me.cErasTitlesTerse)
        Me.chEras.Commands.Add(Me.cErasOptimizeWidth)
        Me.chEras.Commands.Add(Me.cErasShow)
        Me.chEras.Commands.Add(Me.cErasHide)
        Me.chEras.Owner = Me
        '
        'cmEras
        '
        Me.cmEras.CommandLinks.AddRange(New C1.Win.C1Command.C1CommandLink() {Me.clErasNewEraIn, Me.clErasNewRootEraUp, Me.clErasNewRootEraDown, Me.clEraEdit, Me.clEraDelete, Me.clErasTitlesTerse, Me.clErasOptimizeWidth, Me.clErasShow, Me.clErasHide})
        Me.cmEras.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmEras.Name = "cmEras"
        Me.cmEras.ShortcutText = ""
        Me.cmEras.SideCaption.ForeColor = System.Drawing.Color.Black
        Me.cmEras.SideCaption.Text = "Periods"
        Me.cmEras.SideCaption.TextAlignment = System.Drawing.StringAlignment.Center
        Me.tc.SetTheme(Me.cmEras, "(default)")
        Me.cmEras.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.cmEras.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'clErasNewEraIn
        '
        Me.clErasNewEraIn.Command = Me.cErasNewEraIn
        '
        'cErasNewEraIn
        '
        Me.cErasNewEraIn.Name = "cErasNewEraIn"
        Me.cErasNewEraIn.ShortcutText = ""
        '
        'clErasNewRootEraUp
        '
        Me.clErasNewRootEraUp.Command = Me.cErasNewRootEraUp
        Me.clErasNewRootEraUp.SortOrder = 1
        '
        'cErasNewRootEraUp
        '
        Me.cErasNewRootEraUp.Name = "cErasNewRootEraUp"
        Me.cErasNewRootEraUp.ShortcutText = ""
        '
        'clErasNewRootEraDown
        '
        Me.clErasNewRootEraDown.Command = Me.cErasNewRootEraDown
        Me.clErasNewRootEraDown.SortOrder = 2
        '
        'cErasNewRootEraDown
        '
        Me.cErasNewRootEraDown.Name = "cErasNewRootEraDown"
        Me.cErasNewRootEraDown.ShortcutText = ""
        '
        'clEraEdit
        '
        Me.clEraEdit.Command = Me.cEraEdit
        Me.clEraEdit.SortOrder = 3
        '
        'cEraEdit
        '
        Me.cEraEdit.Name = "cEraEdit"
        Me.cEraEdit.ShortcutText = ""
        '
        'clEraDelete
        '
        Me.clEraDelete.Command = Me.cEraDelete
        Me.clEraDelete.SortOrder = 4
        '
        'cEraDelete
        '
        Me.cEraDelete.Name = "cEraDelete"
        Me.cEraDelete.ShortcutText = ""
        '
        'clErasTitlesTerse
        '
        Me.clErasTitlesTerse.Command = Me.cErasTitlesTerse
        Me.clErasTitlesTerse.Delimiter = True
        Me.clErasTitlesTerse.SortOrder = 5
        Me.clErasTitlesTerse.Text = "Short titles"
        '
        'cErasTitlesTerse
        '
        Me.cErasTitlesTerse.Name = "cErasTitlesTerse"
        Me.cErasTitlesTerse.ShortcutText = ""
        '
        'clErasOptimizeWidth
        '
        Me.clErasOptimizeWidth.Command = Me.cErasOptimizeWidth
        Me.clErasOptimizeWidth.SortOrder = 6
        '
        'cErasOptimizeWidth
        '
        Me.cErasOptimizeWidth.Name = "cErasOptimizeWidth"
        Me.cErasOptimizeWidth.ShortcutText = ""
        Me.cErasOptimizeWidth.Text = "Optimize width"
        '
        'clErasShow
        '
        Me.clErasShow.Command = Me.cErasShow
        Me.clErasShow.SortOrder = 7
        '
        'cErasShow
        '
        Me.cErasShow.Name = "cErasShow"
        Me.cErasShow.ShortcutText = ""
        Me.cErasShow.Text = "Show"
        '
        'clErasHide
        '
        Me.clErasHide.Command = Me.cErasHide
        Me.clErasHide.SortOrder = 8
        '
        'cErasHide
        '
        Me.cErasHide.Name = "cErasHide"
        Me.cErasHide.ShortcutText = ""
        Me.cErasHide.Text = "Hide"
        '
        'C1DockingTab1
        '
        Me.C1DockingTab1.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.C1DockingTab1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.C1DockingTab1.Controls.Add(Me.C1DockingTabPage1)
        Me.C1DockingTab1.HotTrack = True
        Me.C1DockingTab1.Location = New System.Drawing.Point(187, 224)
        Me.C1DockingTab1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.C1DockingTab1.Name = "C1DockingTab1"
        Me.C1DockingTab1.Size = New System.Drawing.Size(247, 155)
        Me.C1DockingTab1.TabIndex = 2
        Me.C1DockingTab1.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FitTextDirection
        Me.C1DockingTab1.TabsShowFocusCues = False
        Me.C1DockingTab1.TabsSpacing = 2
        Me.C1DockingTab1.TabStyle = C1.Win.C1Command.TabStyleEnum.Bordered
        Me.tc.SetTheme(Me.C1DockingTab1, "(default)")
        Me.C1DockingTab1.Visible = False
        '
        'C1DockingTabPage1
        '
        Me.C1DockingTabPage1.Location = New System.Drawing.Point(1, 24)
        Me.C1DockingTabPage1.Name = "C1DockingTabPage1"
        Me.C1DockingTabPage1.Size = New System.Drawing.Size(245, 130)
        Me.C1DockingTabPage1.TabIndex = 0
        Me.C1DockingTabPage1.Text = "Page1"
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rmDebug)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rmTaxonomy)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rpbStatus)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rbStatusCancel)
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 665)
        Me.C1StatusBar1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.C1StatusBar1.Name = "C1StatusBar1"
        Me.C1StatusBar1.RightPaneItems.Add(Me.rcbZoom)
        Me.C1StatusBar1.RightPaneItems.Add(Me.rtbZoom)
        Me.C1StatusBar1.RightPaneItems.Add(Me.rbZoom)
        Me.C1StatusBar1.Size = New System.Drawing.Size(987, 22)
        Me.tc.SetTheme(Me.C1StatusBar1, "(default)")
        Me.C1StatusBar1.ToolTipSettings.BackgroundGradient = C1.Win.Ribbon.ToolTipGradient.None
        Me.C1StatusBar1.ToolTipSettings.Border = True
        Me.C1StatusBar1.ToolTipSettings.Shadow = False
        '
        'rmDebug
        '
        Me.rmDebug.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmDebug.IconSet"), System.Drawing.Image)))
        Me.rmDebug.Items.Add(Me.rbDebugListImports1)
        Me.rmDebug.Items.Add(Me.rbOmni1)
        Me.rmDebug.Items.Add(Me.rbListFacts1)
        Me.rmDebug.Items.Add(Me.rbRecalc1)
        Me.rmDebug.Items.Add(Me.rbDebugPrint)
        Me.rmDebug.Name = "rmDebug"
        Me.rmDebug.Text = "Debug"
        '
        'rbDebugListImports1
        '
        Me.rbDebugListImports1.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDebugListImports1.IconSet"), System.Drawing.Image)))
        Me.rbDebugListImports1.Name = "rbDebugListImports1"
        Me.rbDebugListImports1.Text = "List Imports"
        '
        'rbOmni1
        '
        Me.rbOmni1.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbOmni1.IconSet"), System.Drawing.Image)))
        Me.rbOmni1.Name = "rbOmni1"
        Me.rbOmni1.Text = "Omni"
        '
        'rbListFacts1
        '
        Me.rbListFacts1.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbListFacts1.IconSet"), System.Drawing.Image)))
        Me.rbListFacts1.Name = "rbListFacts1"
        Me.rbListFacts1.Text = "List facts"
        '
        'rbRecalc1
        '
        Me.rbRecalc1.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbRecalc1.IconSet"), System.Drawing.Image)))
        Me.rbRecalc1.Name = "rbRecalc1"
        Me.rbRecalc1.Text = "Recalc"
        '
        'rbDebugPrint
        '
        Me.rbDebugPrint.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDebugPrint.IconSet"), System.Drawing.Image)))
        Me.rbDebugPrint.Name = "rbDebugPrint"
        Me.rbDebugPrint.Text = "Print"
        '
        'rmTaxonomy
        '
        Me.rmTaxonomy.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmTaxonomy.IconSet"), System.Drawing.Image)))
        Me.rmTaxonomy.Name = "rmTaxonomy"
        '
        'rpbStatus
        '
        Me.rpbStatus.Name = "rpbStatus"
        Me.rpbStatus.Value = 50
        '
        'rbStatusCancel
        '
        Me.rbStatusCancel.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbStatusCancel.IconSet"), System.Drawing.Image)))
        Me.rbStatusCancel.Name = "rbStatusCancel"
        Me.rbStatusCancel.Text = "Cancel"
        '
        'rcbZoom
        '
        Me.rcbZoom.Name = "rcbZoom"
        Me.rcbZoom.TextAreaWidth = 40
        '
        'rtbZoom
        '
        Me.rtbZoom.Name = "rtbZoom"
        '
        'rbZoom
        '
        Me.rbZoom.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbZoom.IconSet"), System.Drawing.Image)))
        Me.rbZoom.Name = "rbZoom"
        '
        'rbMain
        '
        Me.rbMain.ApplicationMenuHolder = Me.RAM
        Me.rbMain.BottomToolBarHolder = Me.RibbonBottomToolBar1
        Me.rbMain.CaptionAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.rbMain.ConfigToolBarHolder = Me.RibbonConfigToolBar1
        Me.rbMain.Location = New System.Drawing.Point(0, 0)
        Me.rbMain.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.rbMain.Name = "rbMain"
        Me.rbMain.QatHolder = Me.qatMain
        Me.rbMain.Size = New System.Drawing.Size(987, 161)
        Me.rbMain.Tabs.Add(Me.rtFinancials)
        Me.rbMain.Tabs.Add(Me.rtContracts)
        Me.rbMain.Tabs.Add(Me.rtDisclosures)
        Me.rbMain.Tabs.Add(Me.rtReports)
        Me.tc.SetTheme(Me.rbMain, "(default)")
        Me.rbMain.ToolTipSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.rbMain.ToolTipSettings.BackgroundGradient = C1.Win.Ribbon.ToolTipGradient.None
        Me.rbMain.ToolTipSettings.Border = True
        Me.rbMain.ToolTipSettings.RoundedCorners = False
        Me.rbMain.ToolTipSettings.Shadow = True
        Me.rbMain.ToolTipSettings.UseFading = True
        Me.rbMain.TopToolBarHolder = Me.RibbonTopToolBar1
        '
        'RAM
        '
        Me.RAM.BottomPaneItems.Add(Me.BAMProgramSettings)
        Me.RAM.BottomPaneItems.Add(Me.BAMUserSettings)
        Me.RAM.BottomPaneItems.Add(Me.BAMJalnoVexHome)
        Me.RAM.IconSet.Add(New C1.Framework.C1BitmapIcon("All", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAM.IconSet.Add(New C1.Framework.C1BitmapIcon("All", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAM.LeftPaneItems.Add(Me.RAMFileOpen)
        Me.RAM.LeftPaneItems.Add(Me.RAMFileSave)
        Me.RAM.LeftPaneItems.Add(Me.RAMFileSaveAs)
        Me.RAM.LeftPaneItems.Add(Me.RAMFileClose)
        Me.RAM.LeftPaneItems.Add(Me.RAMFileNew)
        Me.RAM.LeftPaneItems.Add(Me.RibbonSeparator5)
        Me.RAM.LeftPaneItems.Add(Me.RAMPrint)
        Me.RAM.LeftPaneItems.Add(Me.RibbonSeparator6)
        Me.RAM.LeftPaneItems.Add(Me.RAMImport)
        Me.RAM.Name = "RAM"
        Me.RAM.ToolTip = "File and print submenu"
        '
        'BAMProgramSettings
        '
        Me.BAMProgramSettings.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.BAMProgramSettings.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.BAMProgramSettings.Name = "BAMProgramSettings"
        Me.BAMProgramSettings.ToolTip = "Program settings"
        '
        'BAMUserSettings
        '
        Me.BAMUserSettings.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.BAMUserSettings.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.BAMUserSettings.Name = "BAMUserSettings"
        Me.BAMUserSettings.ToolTip = "User settings"
        '
        'BAMJalnoVexHome
        '
        Me.BAMJalnoVexHome.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.BAMJalnoVexHome.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.BAMJalnoVexHome.Name = "BAMJalnoVexHome"
        Me.BAMJalnoVexHome.ToolTip = "JalnoVex home"
        '
        'RAMFileOpen
        '
        Me.RAMFileOpen.IconSet.Add(New C1.Framework.C1BitmapIcon("FileOpen", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMFileOpen.IconSet.Add(New C1.Framework.C1BitmapIcon("FileOpen", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMFileOpen.Name = "RAMFileOpen"
        Me.RAMFileOpen.Text = "Open"
        '
        'RAMFileSave
        '
        Me.RAMFileSave.IconSet.Add(New C1.Framework.C1BitmapIcon("FileSave", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMFileSave.IconSet.Add(New C1.Framework.C1BitmapIcon("FileSave", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMFileSave.IconSet"), System.Drawing.Image)))
        Me.RAMFileSave.Name = "RAMFileSave"
        Me.RAMFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.RAMFileSave.Text = "Save"
        '
        'RAMFileSaveAs
        '
        Me.RAMFileSaveAs.IconSet.Add(New C1.Framework.C1BitmapIcon("FileSaveAs", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMFileSaveAs.IconSet.Add(New C1.Framework.C1BitmapIcon("FileSaveAs", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMFileSaveAs.Name = "RAMFileSaveAs"
        Me.RAMFileSaveAs.Text = "Save as"
        '
        'RAMFileClose
        '
        Me.RAMFileClose.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMFileClose.IconSet"), System.Drawing.Image)))
        Me.RAMFileClose.Name = "RAMFileClose"
        Me.RAMFileClose.Text = "Close"
        '
        'RAMFileNew
        '
        Me.RAMFileNew.IconSet.Add(New C1.Framework.C1BitmapIcon("FileNew", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMFileNew.IconSet.Add(New C1.Framework.C1BitmapIcon("FileNew", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMFileNew.IconSet"), System.Drawing.Image)))
        Me.RAMFileNew.Name = "RAMFileNew"
        Me.RAMFileNew.Text = "New"
        '
        'RibbonSeparator5
        '
        Me.RibbonSeparator5.Name = "RibbonSeparator5"
        '
        'RAMPrint
        '
        Me.RAMPrint.IconSet.Add(New C1.Framework.C1BitmapIcon("Print", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMPrint.IconSet.Add(New C1.Framework.C1BitmapIcon("Print", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMPrint.Name = "RAMPrint"
        Me.RAMPrint.Text = "Print"
        '
        'RibbonSeparator6
        '
        Me.RibbonSeparator6.Name = "RibbonSeparator6"
        '
        'RAMImport
        '
        Me.RAMImport.IconSet.Add(New C1.Framework.C1BitmapIcon("import", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMImport.IconSet.Add(New C1.Framework.C1BitmapIcon("import", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMImport.IconSet"), System.Drawing.Image)))
        Me.RAMImport.Items.Add(Me.RAMImportFinancials)
        Me.RAMImport.Items.Add(Me.RAMImportContracts)
        Me.RAMImport.Items.Add(Me.RAMImportSeperator)
        Me.RAMImport.Items.Add(Me.RAMImportFile)
        Me.RAMImport.Items.Add(Me.RAMImportWeb)
        Me.RAMImport.Name = "RAMImport"
        Me.RAMImport.Text = "Import"
        '
        'RAMImportFinancials
        '
        Me.RAMImportFinancials.IconSet.Add(New C1.Framework.C1BitmapIcon("AccountImport", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMImportFinancials.IconSet.Add(New C1.Framework.C1BitmapIcon("AccountImport", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMImportFinancials.IconSet"), System.Drawing.Image)))
        Me.RAMImportFinancials.Name = "RAMImportFinancials"
        Me.RAMImportFinancials.Text = "Import financials"
        '
        'RAMImportContracts
        '
        Me.RAMImportContracts.IconSet.Add(New C1.Framework.C1BitmapIcon("JobsImport", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, Nothing, -1))
        Me.RAMImportContracts.IconSet.Add(New C1.Framework.C1BitmapIcon("JobsImport", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMImportContracts.IconSet"), System.Drawing.Image)))
        Me.RAMImportContracts.Name = "RAMImportContracts"
        Me.RAMImportContracts.Text = "Import contracts"
        '
        'RAMImportSeperator
        '
        Me.RAMImportSeperator.Name = "RAMImportSeperator"
        '
        'RAMImportFile
        '
        Me.RAMImportFile.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMImportFile.IconSet"), System.Drawing.Image)))
        Me.RAMImportFile.Name = "RAMImportFile"
        Me.RAMImportFile.Text = "File"
        '
        'RAMImportWeb
        '
        Me.RAMImportWeb.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("RAMImportWeb.IconSet"), System.Drawing.Image)))
        Me.RAMImportWeb.Name = "RAMImportWeb"
        Me.RAMImportWeb.Text = "Web"
        '
        'RibbonBottomToolBar1
        '
        Me.RibbonBottomToolBar1.Name = "RibbonBottomToolBar1"
        '
        'RibbonConfigToolBar1
        '
        Me.RibbonConfigToolBar1.Items.Add(Me.rmDecimalsFormatting)
        Me.RibbonConfigToolBar1.Items.Add(Me.rmSettings)
        Me.RibbonConfigToolBar1.Items.Add(Me.rbHelp)
        Me.RibbonConfigToolBar1.Name = "RibbonConfigToolBar1"
        '
        'rmDecimalsFormatting
        '
        Me.rmDecimalsFormatting.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmDecimalsFormatting.IconSet"), System.Drawing.Image)))
        Me.rmDecimalsFormatting.Items.Add(Me.rtbDecimalsFormattingActual)
        Me.rmDecimalsFormatting.Items.Add(Me.rtbDecimalsFormattingRound)
        Me.rmDecimalsFormatting.Items.Add(Me.rtbDecimalsFormattingShortened)
        Me.rmDecimalsFormatting.Name = "rmDecimalsFormatting"
        Me.rmDecimalsFormatting.Text = "decimals display menu"
        '
        'rtbDecimalsFormattingActual
        '
        Me.rtbDecimalsFormattingActual.CanBeAddedToQat = False
        Me.rtbDecimalsFormattingActual.CanDepress = False
        Me.rtbDecimalsFormattingActual.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbDecimalsFormattingActual.IconSet"), System.Drawing.Image)))
        Me.rtbDecimalsFormattingActual.Name = "rtbDecimalsFormattingActual"
        Me.rtbDecimalsFormattingActual.Text = "Actual"
        Me.rtbDecimalsFormattingActual.ToggleGroupName = "tgDecimalsFormatting"
        '
        'rtbDecimalsFormattingRound
        '
        Me.rtbDecimalsFormattingRound.CanBeAddedToQat = False
        Me.rtbDecimalsFormattingRound.CanDepress = False
        Me.rtbDecimalsFormattingRound.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbDecimalsFormattingRound.IconSet"), System.Drawing.Image)))
        Me.rtbDecimalsFormattingRound.Name = "rtbDecimalsFormattingRound"
        Me.rtbDecimalsFormattingRound.Text = "Rounded"
        Me.rtbDecimalsFormattingRound.ToggleGroupName = "tgDecimalsFormatting"
        '
        'rtbDecimalsFormattingShortened
        '
        Me.rtbDecimalsFormattingShortened.CanBeAddedToQat = False
        Me.rtbDecimalsFormattingShortened.CanDepress = False
        Me.rtbDecimalsFormattingShortened.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbDecimalsFormattingShortened.IconSet"), System.Drawing.Image)))
        Me.rtbDecimalsFormattingShortened.Name = "rtbDecimalsFormattingShortened"
        Me.rtbDecimalsFormattingShortened.Text = "Shortened"
        Me.rtbDecimalsFormattingShortened.ToggleGroupName = "tgDecimalsFormatting"
        '
        'rmSettings
        '
        Me.rmSettings.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmSettings.IconSet"), System.Drawing.Image)))
        Me.rmSettings.Items.Add(Me.RibbonLabel1)
        Me.rmSettings.Items.Add(Me.rbTooltips)
        Me.rmSettings.Items.Add(Me.rmTheme)
        Me.rmSettings.Items.Add(Me.rmSheetStyle)
        Me.rmSettings.Name = "rmSettings"
        Me.rmSettings.ToolTip = "Settings"
        '
        'RibbonLabel1
        '
        Me.RibbonLabel1.Name = "RibbonLabel1"
        Me.RibbonLabel1.Text = "Settings"
        '
        'rbTooltips
        '
        Me.rbTooltips.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbTooltips.IconSet"), System.Drawing.Image)))
        Me.rbTooltips.Name = "rbTooltips"
        Me.rbTooltips.Text = "Tooltips"
        '
        'rmTheme
        '
        Me.rmTheme.GripHandleVisible = True
        Me.rmTheme.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmTheme.IconSet"), System.Drawing.Image)))
        Me.rmTheme.MaxDropDownItems = 12
        Me.rmTheme.Name = "rmTheme"
        Me.rmTheme.Text = "Theme"
        Me.rmTheme.ToolTip = "Change the color theme of the program to suit your tastes."
        '
        'rmSheetStyle
        '
        Me.rmSheetStyle.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmSheetStyle.IconSet"), System.Drawing.Image)))
        Me.rmSheetStyle.Items.Add(Me.rtbWsShowGridLinesBoth)
        Me.rmSheetStyle.Items.Add(Me.rtbWsShowGridLinesHorizontal)
        Me.rmSheetStyle.Items.Add(Me.rtbWsShowGridLinesVertical)
        Me.rmSheetStyle.Items.Add(Me.rtbWsShowGridLinesNone)
        Me.rmSheetStyle.Items.Add(Me.RibbonSeparator14)
        Me.rmSheetStyle.Items.Add(Me.rtbWsAlternatingRows)
        Me.rmSheetStyle.Items.Add(Me.RibbonSeparator4)
        Me.rmSheetStyle.Items.Add(Me.rbWsOptimize)
        Me.rmSheetStyle.Items.Add(Me.rbWsRecalculateAll)
        Me.rmSheetStyle.Name = "rmSheetStyle"
        Me.rmSheetStyle.Text = "Worksheet"
        '
        'rtbWsShowGridLinesBoth
        '
        Me.rtbWsShowGridLinesBoth.CanDepress = False
        Me.rtbWsShowGridLinesBoth.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbWsShowGridLinesBoth.IconSet"), System.Drawing.Image)))
        Me.rtbWsShowGridLinesBoth.Name = "rtbWsShowGridLinesBoth"
        Me.rtbWsShowGridLinesBoth.Tag = "both"
        Me.rtbWsShowGridLinesBoth.Text = "Both horizontal and vertical gridlines"
        Me.rtbWsShowGridLinesBoth.ToggleGroupName = "wsGrid"
        '
        'rtbWsShowGridLinesHorizontal
        '
        Me.rtbWsShowGridLinesHorizontal.CanDepress = False
        Me.rtbWsShowGridLinesHorizontal.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbWsShowGridLinesHorizontal.IconSet"), System.Drawing.Image)))
        Me.rtbWsShowGridLinesHorizontal.Name = "rtbWsShowGridLinesHorizontal"
        Me.rtbWsShowGridLinesHorizontal.Tag = "horizontal"
        Me.rtbWsShowGridLinesHorizontal.Text = "Horizontal grid lines only"
        Me.rtbWsShowGridLinesHorizontal.ToggleGroupName = "wsGrid"
        '
        'rtbWsShowGridLinesVertical
        '
        Me.rtbWsShowGridLinesVertical.CanDepress = False
        Me.rtbWsShowGridLinesVertical.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbWsShowGridLinesVertical.IconSet"), System.Drawing.Image)))
        Me.rtbWsShowGridLinesVertical.Name = "rtbWsShowGridLinesVertical"
        Me.rtbWsShowGridLinesVertical.Tag = "vertical"
        Me.rtbWsShowGridLinesVertical.Text = "Vertical grid lines only"
        Me.rtbWsShowGridLinesVertical.ToggleGroupName = "wsGrid"
        '
        'rtbWsShowGridLinesNone
        '
        Me.rtbWsShowGridLinesNone.CanDepress = False
        Me.rtbWsShowGridLinesNone.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbWsShowGridLinesNone.IconSet"), System.Drawing.Image)))
        Me.rtbWsShowGridLinesNone.Name = "rtbWsShowGridLinesNone"
        Me.rtbWsShowGridLinesNone.Tag = "none"
        Me.rtbWsShowGridLinesNone.Text = "No grid lines"
        Me.rtbWsShowGridLinesNone.ToggleGroupName = "wsGrid"
        '
        'RibbonSeparator14
        '
        Me.RibbonSeparator14.Name = "RibbonSeparator14"
        '
        'rtbWsAlternatingRows
        '
        Me.rtbWsAlternatingRows.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbWsAlternatingRows.IconSet"), System.Drawing.Image)))
        Me.rtbWsAlternatingRows.Name = "rtbWsAlternatingRows"
        Me.rtbWsAlternatingRows.Text = "Alternating row colors"
        '
        'RibbonSeparator4
        '
        Me.RibbonSeparator4.Name = "RibbonSeparator4"
        '
        'rbWsOptimize
        '
        Me.rbWsOptimize.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbWsOptimize.IconSet"), System.Drawing.Image)))
        Me.rbWsOptimize.Name = "rbWsOptimize"
        Me.rbWsOptimize.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.rbWsOptimize.Text = "Optimize row heights and column widths"
        '
        'rbWsRecalculateAll
        '
        Me.rbWsRecalculateAll.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbWsRecalculateAll.IconSet"), System.Drawing.Image)))
        Me.rbWsRecalculateAll.Name = "rbWsRecalculateAll"
        Me.rbWsRecalculateAll.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.rbWsRecalculateAll.Text = "Recalc"
        '
        'rbHelp
        '
        Me.rbHelp.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbHelp.IconSet"), System.Drawing.Image)))
        Me.rbHelp.Name = "rbHelp"
        Me.rbHelp.ToolTip = "Show program information."
        '
        'qatMain
        '
        Me.qatMain.ItemLinks.Add(Me.RAMPrint)
        Me.qatMain.Name = "qatMain"
        '
        'rtFinancials
        '
        Me.rtFinancials.Groups.Add(Me.rgEntity)
        Me.rtFinancials.Groups.Add(Me.rgFinancials)
        Me.rtFinancials.Groups.Add(Me.rgLineItems)
        Me.rtFinancials.Name = "rtFinancials"
        Me.rtFinancials.Tag = "financials"
        Me.rtFinancials.Text = "Financials"
        '
        'rgEntity
        '
        Me.rgEntity.Items.Add(Me.rbEntity)
        Me.rgEntity.Items.Add(Me.rbContacts)
        Me.rgEntity.Items.Add(Me.sbSend)
        Me.rgEntity.Items.Add(Me.rsbEras)
        Me.rgEntity.Items.Add(Me.rsbNotes)
        Me.rgEntity.Name = "rgEntity"
        Me.rgEntity.Text = "Company"
        '
        'rbEntity
        '
        Me.rbEntity.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbEntity.IconSet"), System.Drawing.Image)))
        Me.rbEntity.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.rbEntity.Name = "rbEntity"
        Me.rbEntity.Tag = "entity"
        Me.rbEntity.Text = "Entity"
        '
        'rbContacts
        '
        Me.rbContacts.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbContacts.IconSet"), System.Drawing.Image)))
        Me.rbContacts.IconSet.Add(New C1.Framework.C1BitmapIcon("(none)", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.rbContacts.Name = "rbContacts"
        Me.rbContacts.Tag = "contacts"
        Me.rbContacts.Text = "Contacts"
        '
        'sbSend
        '
        Me.sbSend.IconSet.Add(New C1.Framework.C1BitmapIcon("Send", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("sbSend.IconSet"), System.Drawing.Image)))
        Me.sbSend.IconSet.Add(New C1.Framework.C1BitmapIcon("Send", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.sbSend.Items.Add(Me.rbSend)
        Me.sbSend.Items.Add(Me.RibbonSeparator2)
        Me.sbSend.Items.Add(Me.rbSendLog)
        Me.sbSend.Items.Add(Me.rbSendSettings)
        Me.sbSend.Name = "sbSend"
        Me.sbSend.Tag = "send"
        Me.sbSend.Text = "Send"
        '
        'rbSend
        '
        Me.rbSend.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbSend.IconSet"), System.Drawing.Image)))
        Me.rbSend.Name = "rbSend"
        Me.rbSend.Tag = "send"
        Me.rbSend.Text = "Prepare"
        '
        'RibbonSeparator2
        '
        Me.RibbonSeparator2.Name = "RibbonSeparator2"
        '
        'rbSendLog
        '
        Me.rbSendLog.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbSendLog.IconSet"), System.Drawing.Image)))
        Me.rbSendLog.Name = "rbSendLog"
        Me.rbSendLog.Tag = "list"
        Me.rbSendLog.Text = "Log"
        '
        'rbSendSettings
        '
        Me.rbSendSettings.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbSendSettings.IconSet"), System.Drawing.Image)))
        Me.rbSendSettings.Name = "rbSendSettings"
        Me.rbSendSettings.Tag = "security"
        Me.rbSendSettings.Text = "Settings"
        '
        'rsbEras
        '
        Me.rsbEras.IconSet.Add(New C1.Framework.C1BitmapIcon("Periods", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rsbEras.IconSet"), System.Drawing.Image)))
        Me.rsbEras.IconSet.Add(New C1.Framework.C1BitmapIcon("Periods", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.rsbEras.Items.Add(Me.rbErasNewEraIn)
        Me.rsbEras.Items.Add(Me.rbErasNewRootEraUp)
        Me.rsbEras.Items.Add(Me.rbErasNewRootEraDown)
        Me.rsbEras.Items.Add(Me.rbEraEdit)
        Me.rsbEras.Items.Add(Me.rbEraDelete)
        Me.rsbEras.Items.Add(Me.rsPeriod0)
        Me.rsbEras.Items.Add(Me.rtbErasTitlesTerse)
        Me.rsbEras.Items.Add(Me.rbErasOptimizeWidth)
        Me.rsbEras.Items.Add(Me.rbErasShow)
        Me.rsbEras.Items.Add(Me.rbErasHide)
        Me.rsbEras.Name = "rsbEras"
        Me.rsbEras.Tag = "periods"
        Me.rsbEras.Text = "Periods"
        '
        'rbErasNewEraIn
        '
        Me.rbErasNewEraIn.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbErasNewEraIn.IconSet"), System.Drawing.Image)))
        Me.rbErasNewEraIn.Name = "rbErasNewEraIn"
        Me.rbErasNewEraIn.Tag = "newEraIn"
        Me.rbErasNewEraIn.Text = "New period in"
        '
        'rbErasNewRootEraUp
        '
        Me.rbErasNewRootEraUp.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbErasNewRootEraUp.IconSet"), System.Drawing.Image)))
        Me.rbErasNewRootEraUp.Name = "rbErasNewRootEraUp"
        Me.rbErasNewRootEraUp.Tag = "newRootEraUp"
        '
        'rbErasNewRootEraDown
        '
        Me.rbErasNewRootEraDown.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbErasNewRootEraDown.IconSet"), System.Drawing.Image)))
        Me.rbErasNewRootEraDown.Name = "rbErasNewRootEraDown"
        '
        'rbEraEdit
        '
        Me.rbEraEdit.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbEraEdit.IconSet"), System.Drawing.Image)))
        Me.rbEraEdit.Name = "rbEraEdit"
        Me.rbEraEdit.Text = "Edit period"
        '
        'rbEraDelete
        '
        Me.rbEraDelete.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbEraDelete.IconSet"), System.Drawing.Image)))
        Me.rbEraDelete.Name = "rbEraDelete"
        Me.rbEraDelete.Text = "Delete period"
        '
        'rsPeriod0
        '
        Me.rsPeriod0.Name = "rsPeriod0"
        '
        'rtbErasTitlesTerse
        '
        Me.rtbErasTitlesTerse.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbErasTitlesTerse.IconSet"), System.Drawing.Image)))
        Me.rtbErasTitlesTerse.Name = "rtbErasTitlesTerse"
        Me.rtbErasTitlesTerse.Text = "Short titles"
        '
        'rbErasOptimizeWidth
        '
        Me.rbErasOptimizeWidth.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbErasOptimizeWidth.IconSet"), System.Drawing.Image)))
        Me.rbErasOptimizeWidth.Name = "rbErasOptimizeWidth"
        Me.rbErasOptimizeWidth.Text = "Optimize width"
        '
        'rbErasShow
        '
        Me.rbErasShow.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbErasShow.IconSet"), System.Drawing.Image)))
        Me.rbErasShow.Name = "rbErasShow"
        Me.rbErasShow.Text = "Show periods"
        '
        'rbErasHide
        '
        Me.rbErasHide.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbErasHide.IconSet"), System.Drawing.Image)))
        Me.rbErasHide.Name = "rbErasHide"
        Me.rbErasHide.Text = "Hide periods"
        '
        'rsbNotes
        '
        Me.rsbNotes.IconSet.Add(New C1.Framework.C1BitmapIcon("CellNoteIndicatorVisible", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rsbNotes.IconSet"), System.Drawing.Image)))
        Me.rsbNotes.IconSet.Add(New C1.Framework.C1BitmapIcon("CellNoteIndicatorVisible", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.rsbNotes.Items.Add(Me.rbNewNote)
        Me.rsbNotes.Items.Add(Me.rbRemoveNote)
        Me.rsbNotes.Items.Add(Me.rsNotes0)
        Me.rsbNotes.Items.Add(Me.rtbNoteIndicatorVisible)
        Me.rsbNotes.Items.Add(Me.rbShowAllNotes)
        Me.rsbNotes.Items.Add(Me.rbHideAllNotes)
        Me.rsbNotes.Name = "rsbNotes"
        Me.rsbNotes.Tag = "notes"
        Me.rsbNotes.Text = "Notes"
        '
        'rbNewNote
        '
        Me.rbNewNote.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbNewNote.IconSet"), System.Drawing.Image)))
        Me.rbNewNote.Name = "rbNewNote"
        Me.rbNewNote.Tag = "newItem"
        Me.rbNewNote.Text = "New"
        '
        'rbRemoveNote
        '
        Me.rbRemoveNote.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbRemoveNote.IconSet"), System.Drawing.Image)))
        Me.rbRemoveNote.Name = "rbRemoveNote"
        Me.rbRemoveNote.Tag = "remove"
        Me.rbRemoveNote.Text = "Delete"
        '
        'rsNotes0
        '
        Me.rsNotes0.Name = "rsNotes0"
        '
        'rtbNoteIndicatorVisible
        '
        Me.rtbNoteIndicatorVisible.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbNoteIndicatorVisible.IconSet"), System.Drawing.Image)))
        Me.rtbNoteIndicatorVisible.Name = "rtbNoteIndicatorVisible"
        Me.rtbNoteIndicatorVisible.Text = "Show note indicator"
        '
        'rbShowAllNotes
        '
        Me.rbShowAllNotes.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbShowAllNotes.IconSet"), System.Drawing.Image)))
        Me.rbShowAllNotes.Name = "rbShowAllNotes"
        Me.rbShowAllNotes.Tag = "visible"
        Me.rbShowAllNotes.Text = "Show all notes"
        '
        'rbHideAllNotes
        '
        Me.rbHideAllNotes.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbHideAllNotes.IconSet"), System.Drawing.Image)))
        Me.rbHideAllNotes.Name = "rbHideAllNotes"
        Me.rbHideAllNotes.Tag = "invisible"
        Me.rbHideAllNotes.Text = "Hide all notes"
        '
        'rgFinancials
        '
        Me.rgFinancials.CanBeAddedToQat = False
        Me.rgFinancials.Items.Add(Me.rmStatements)
        Me.rgFinancials.Items.Add(Me.rsbFinancialsEditMode)
        Me.rgFinancials.Name = "rgFinancials"
        Me.rgFinancials.Text = "Statements"
        '
        'rmStatements
        '
        Me.rmStatements.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmStatements.IconSet"), System.Drawing.Image)))
        Me.rmStatements.Items.Add(Me.rsStatements)
        Me.rmStatements.Items.Add(Me.rmStatementsNew)
        Me.rmStatements.Items.Add(Me.rbStatementsRemove)
        Me.rmStatements.Name = "rmStatements"
        Me.rmStatements.Text = "Statement"
        '
        'rsStatements
        '
        Me.rsStatements.Name = "rsStatements"
        '
        'rmStatementsNew
        '
        Me.rmStatementsNew.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmStatementsNew.IconSet"), System.Drawing.Image)))
        Me.rmStatementsNew.Name = "rmStatementsNew"
        Me.rmStatementsNew.Text = "New"
        '
        'rbStatementsRemove
        '
        Me.rbStatementsRemove.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbStatementsRemove.IconSet"), System.Drawing.Image)))
        Me.rbStatementsRemove.Name = "rbStatementsRemove"
        Me.rbStatementsRemove.Text = "Delete"
        '
        'rsbFinancialsEditMode
        '
        Me.rsbFinancialsEditMode.CanBeAddedToQat = False
        Me.rsbFinancialsEditMode.IconSet.Add(New C1.Framework.C1BitmapIcon("edit", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rsbFinancialsEditMode.IconSet"), System.Drawing.Image)))
        Me.rsbFinancialsEditMode.IconSet.Add(New C1.Framework.C1BitmapIcon("edit", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, Nothing, -1))
        Me.rsbFinancialsEditMode.Items.Add(Me.rbLineItemNew)
        Me.rsbFinancialsEditMode.Items.Add(Me.rbLineItemEdit)
        Me.rsbFinancialsEditMode.Items.Add(Me.rsLineItem0)
        Me.rsbFinancialsEditMode.Items.Add(Me.rbLineItemRemove)
        Me.rsbFinancialsEditMode.Name = "rsbFinancialsEditMode"
        Me.rsbFinancialsEditMode.Tag = "edit"
        Me.rsbFinancialsEditMode.Text = "Line Items"
        Me.rsbFinancialsEditMode.ToggleOnClick = True
        Me.rsbFinancialsEditMode.ToolTip = resources.GetString("rsbFinancialsEditMode.ToolTip")
        '
        'rbLineItemNew
        '
        Me.rbLineItemNew.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbLineItemNew.IconSet"), System.Drawing.Image)))
        Me.rbLineItemNew.Name = "rbLineItemNew"
        Me.rbLineItemNew.Tag = "newItem"
        Me.rbLineItemNew.Text = "New line item"
        Me.rbLineItemNew.ToolTip = resources.GetString("rbLineItemNew.ToolTip")
        '
        'rbLineItemEdit
        '
        Me.rbLineItemEdit.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbLineItemEdit.IconSet"), System.Drawing.Image)))
        Me.rbLineItemEdit.Name = "rbLineItemEdit"
        Me.rbLineItemEdit.Tag = "edit"
        Me.rbLineItemEdit.Text = "Edit line item"
        Me.rbLineItemEdit.ToolTip = resources.GetString("rbLineItemEdit.ToolTip")
        '
        'rsLineItem0
        '
        Me.rsLineItem0.Name = "rsLineItem0"
        '
        'rbLineItemRemove
        '
        Me.rbLineItemRemove.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbLineItemRemove.IconSet"), System.Drawing.Image)))
        Me.rbLineItemRemove.Name = "rbLineItemRemove"
        Me.rbLineItemRemove.Tag = "remove"
        Me.rbLineItemRemove.Text = "Delete line item"
        Me.rbLineItemRemove.ToolTip = resources.GetString("rbLineItemRemove.ToolTip")
        '
        'rgLineItems
        '
        Me.rgLineItems.Items.Add(Me.rtbTop)
        Me.rgLineItems.Items.Add(Me.rtbBottom)
        Me.rgLineItems.Name = "rgLineItems"
        Me.rgLineItems.Text = "Line Item"
        '
        'rtbTop
        '
        Me.rtbTop.Items.Add(Me.rfcbFontName)
        Me.rtbTop.Items.Add(Me.rcbFontSize)
        Me.rtbTop.Items.Add(Me.rtbFontBold)
        Me.rtbTop.Items.Add(Me.rtbFontUnderline)
        Me.rtbTop.Items.Add(Me.rtbFontItalic)
        Me.rtbTop.Items.Add(Me.rtbFontStrikeout)
        Me.rtbTop.Name = "rtbTop"
        '
        'rfcbFontName
        '
        Me.rfcbFontName.CanBeAddedToQat = False
        Me.rfcbFontName.CueBanner = "{default font}"
        Me.rfcbFontName.MenuItems.Add(Me.rbDefaultFontName)
        Me.rfcbFontName.Name = "rfcbFontName"
        Me.rfcbFontName.TextAreaWidth = 183
        Me.rfcbFontName.ToolTip = "Font name"
        '
        'rbDefaultFontName
        '
        Me.rbDefaultFontName.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDefaultFontName.IconSet"), System.Drawing.Image)))
        Me.rbDefaultFontName.Name = "rbDefaultFontName"
        Me.rbDefaultFontName.Text = "{default font}"
        '
        'rcbFontSize
        '
        Me.rcbFontSize.CanBeAddedToQat = False
        Me.rcbFontSize.CueBanner = "{10}"
        Me.rcbFontSize.MaxLength = 4
        Me.rcbFontSize.MenuItems.Add(Me.rbDefaultFontSize)
        Me.rcbFontSize.Name = "rcbFontSize"
        Me.rcbFontSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.rcbFontSize.TextAreaWidth = 38
        Me.rcbFontSize.ToolTip = "Font size"
        '
        'rbDefaultFontSize
        '
        Me.rbDefaultFontSize.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDefaultFontSize.IconSet"), System.Drawing.Image)))
        Me.rbDefaultFontSize.Name = "rbDefaultFontSize"
        Me.rbDefaultFontSize.Text = "{10}"
        '
        'rtbFontBold
        '
        Me.rtbFontBold.CanBeAddedToQat = False
        Me.rtbFontBold.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbFontBold.IconSet"), System.Drawing.Image)))
        Me.rtbFontBold.Name = "rtbFontBold"
        Me.rtbFontBold.Tag = "fontBold"
        Me.rtbFontBold.ToolTip = "Bold"
        '
        'rtbFontUnderline
        '
        Me.rtbFontUnderline.CanBeAddedToQat = False
        Me.rtbFontUnderline.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbFontUnderline.IconSet"), System.Drawing.Image)))
        Me.rtbFontUnderline.Name = "rtbFontUnderline"
        Me.rtbFontUnderline.Tag = "fontUnderline"
        Me.rtbFontUnderline.ToolTip = "Underline"
        '
        'rtbFontItalic
        '
        Me.rtbFontItalic.CanBeAddedToQat = False
        Me.rtbFontItalic.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbFontItalic.IconSet"), System.Drawing.Image)))
        Me.rtbFontItalic.Name = "rtbFontItalic"
        Me.rtbFontItalic.Tag = "fontItalic"
        Me.rtbFontItalic.ToolTip = "Italic"
        '
        'rtbFontStrikeout
        '
        Me.rtbFontStrikeout.CanBeAddedToQat = False
        Me.rtbFontStrikeout.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbFontStrikeout.IconSet"), System.Drawing.Image)))
        Me.rtbFontStrikeout.Name = "rtbFontStrikeout"
        Me.rtbFontStrikeout.Tag = "fontStrikeout"
        Me.rtbFontStrikeout.ToolTip = "Strike out"
        '
        'rtbBottom
        '
        Me.rtbBottom.Items.Add(Me.rbRangeGroup)
        Me.rtbBottom.Items.Add(Me.rsConcepts04)
        Me.rtbBottom.Items.Add(Me.rtbAlignHLeft)
        Me.rtbBottom.Items.Add(Me.rtbAlignHCenter)
        Me.rtbBottom.Items.Add(Me.rtbAlignHRight)
        Me.rtbBottom.Items.Add(Me.rsConcepts05)
        Me.rtbBottom.Items.Add(Me.rtbAlignVTop)
        Me.rtbBottom.Items.Add(Me.rtbAlignVMiddle)
        Me.rtbBottom.Items.Add(Me.rtbAlignVBottom)
        Me.rtbBottom.Items.Add(Me.rsConcepts06)
        Me.rtbBottom.Items.Add(Me.rtbShowCurrencySign)
        Me.rtbBottom.Items.Add(Me.rmLines)
        Me.rtbBottom.Items.Add(Me.rsConcepts07)
        Me.rtbBottom.Items.Add(Me.rtbInvisible)
        Me.rtbBottom.Items.Add(Me.rsConcepts08)
        Me.rtbBottom.Items.Add(Me.rcpBackcolor)
        Me.rtbBottom.Items.Add(Me.rcpForecolor)
        Me.rtbBottom.Name = "rtbBottom"
        '
        'rbRangeGroup
        '
        Me.rbRangeGroup.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbRangeGroup.IconSet"), System.Drawing.Image)))
        Me.rbRangeGroup.Name = "rbRangeGroup"
        '
        'rsConcepts04
        '
        Me.rsConcepts04.Name = "rsConcepts04"
        '
        'rtbAlignHLeft
        '
        Me.rtbAlignHLeft.CanBeAddedToQat = False
        Me.rtbAlignHLeft.CanDepress = False
        Me.rtbAlignHLeft.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbAlignHLeft.IconSet"), System.Drawing.Image)))
        Me.rtbAlignHLeft.Name = "rtbAlignHLeft"
        Me.rtbAlignHLeft.Tag = "alignHorizontalLeft"
        Me.rtbAlignHLeft.ToggleGroupName = "alignH"
        Me.rtbAlignHLeft.ToolTip = "Horizontal align left"
        '
        'rtbAlignHCenter
        '
        Me.rtbAlignHCenter.CanBeAddedToQat = False
        Me.rtbAlignHCenter.CanDepress = False
        Me.rtbAlignHCenter.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbAlignHCenter.IconSet"), System.Drawing.Image)))
        Me.rtbAlignHCenter.Name = "rtbAlignHCenter"
        Me.rtbAlignHCenter.Tag = "alignHorizontalCenter"
        Me.rtbAlignHCenter.ToggleGroupName = "alignH"
        Me.rtbAlignHCenter.ToolTip = "Horizontal align center"
        '
        'rtbAlignHRight
        '
        Me.rtbAlignHRight.CanBeAddedToQat = False
        Me.rtbAlignHRight.CanDepress = False
        Me.rtbAlignHRight.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbAlignHRight.IconSet"), System.Drawing.Image)))
        Me.rtbAlignHRight.Name = "rtbAlignHRight"
        Me.rtbAlignHRight.Pressed = True
        Me.rtbAlignHRight.Tag = "alignHorizontalRight"
        Me.rtbAlignHRight.ToggleGroupName = "alignH"
        Me.rtbAlignHRight.ToolTip = "Horizontal align right"
        '
        'rsConcepts05
        '
        Me.rsConcepts05.Name = "rsConcepts05"
        '
        'rtbAlignVTop
        '
        Me.rtbAlignVTop.CanBeAddedToQat = False
        Me.rtbAlignVTop.CanDepress = False
        Me.rtbAlignVTop.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbAlignVTop.IconSet"), System.Drawing.Image)))
        Me.rtbAlignVTop.Name = "rtbAlignVTop"
        Me.rtbAlignVTop.Tag = "alignVerticalTop"
        Me.rtbAlignVTop.ToggleGroupName = "alignV"
        Me.rtbAlignVTop.ToolTip = "Vertical align top"
        '
        'rtbAlignVMiddle
        '
        Me.rtbAlignVMiddle.CanBeAddedToQat = False
        Me.rtbAlignVMiddle.CanDepress = False
        Me.rtbAlignVMiddle.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbAlignVMiddle.IconSet"), System.Drawing.Image)))
        Me.rtbAlignVMiddle.Name = "rtbAlignVMiddle"
        Me.rtbAlignVMiddle.Tag = "alignVerticalCenter"
        Me.rtbAlignVMiddle.ToggleGroupName = "alignV"
        Me.rtbAlignVMiddle.ToolTip = "Vertical align middle"
        '
        'rtbAlignVBottom
        '
        Me.rtbAlignVBottom.CanBeAddedToQat = False
        Me.rtbAlignVBottom.CanDepress = False
        Me.rtbAlignVBottom.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbAlignVBottom.IconSet"), System.Drawing.Image)))
        Me.rtbAlignVBottom.Name = "rtbAlignVBottom"
        Me.rtbAlignVBottom.Pressed = True
        Me.rtbAlignVBottom.Tag = "alignVerticalBottom"
        Me.rtbAlignVBottom.ToggleGroupName = "alignV"
        Me.rtbAlignVBottom.ToolTip = "Vertical align bottom"
        '
        'rsConcepts06
        '
        Me.rsConcepts06.Name = "rsConcepts06"
        '
        'rtbShowCurrencySign
        '
        Me.rtbShowCurrencySign.CanBeAddedToQat = False
        Me.rtbShowCurrencySign.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbShowCurrencySign.IconSet"), System.Drawing.Image)))
        Me.rtbShowCurrencySign.Name = "rtbShowCurrencySign"
        Me.rtbShowCurrencySign.Tag = "currencySign"
        Me.rtbShowCurrencySign.ToolTip = "Currency sign"
        '
        'rmLines
        '
        Me.rmLines.CanBeAddedToQat = False
        Me.rmLines.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmLines.IconSet"), System.Drawing.Image)))
        Me.rmLines.Items.Add(Me.rtbLines00)
        Me.rmLines.Items.Add(Me.rtbLines01)
        Me.rmLines.Items.Add(Me.rtbLines02)
        Me.rmLines.Items.Add(Me.rtbLines10)
        Me.rmLines.Items.Add(Me.rtbLines20)
        Me.rmLines.Items.Add(Me.rtbLines11)
        Me.rmLines.Items.Add(Me.rtbLines12)
        Me.rmLines.Items.Add(Me.rtbLines21)
        Me.rmLines.Items.Add(Me.rtbLines22)
        Me.rmLines.Name = "rmLines"
        '
        'rtbLines00
        '
        Me.rtbLines00.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines00.IconSet"), System.Drawing.Image)))
        Me.rtbLines00.Name = "rtbLines00"
        Me.rtbLines00.Text = "No lines"
        Me.rtbLines00.ToggleGroupName = "tgLines"
        '
        'rtbLines01
        '
        Me.rtbLines01.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines01.IconSet"), System.Drawing.Image)))
        Me.rtbLines01.Name = "rtbLines01"
        Me.rtbLines01.Text = "1 underline"
        Me.rtbLines01.ToggleGroupName = "tgLines"
        '
        'rtbLines02
        '
        Me.rtbLines02.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines02.IconSet"), System.Drawing.Image)))
        Me.rtbLines02.Name = "rtbLines02"
        Me.rtbLines02.Text = "2 underlines"
        Me.rtbLines02.ToggleGroupName = "tgLines"
        '
        'rtbLines10
        '
        Me.rtbLines10.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines10.IconSet"), System.Drawing.Image)))
        Me.rtbLines10.Name = "rtbLines10"
        Me.rtbLines10.Text = "1 overline"
        Me.rtbLines10.ToggleGroupName = "tgLines"
        '
        'rtbLines20
        '
        Me.rtbLines20.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines20.IconSet"), System.Drawing.Image)))
        Me.rtbLines20.Name = "rtbLines20"
        Me.rtbLines20.Text = "2 overlines"
        Me.rtbLines20.ToggleGroupName = "tgLines"
        '
        'rtbLines11
        '
        Me.rtbLines11.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines11.IconSet"), System.Drawing.Image)))
        Me.rtbLines11.Name = "rtbLines11"
        Me.rtbLines11.Text = "1 overline, 1 underline"
        Me.rtbLines11.ToggleGroupName = "tgLines"
        '
        'rtbLines12
        '
        Me.rtbLines12.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines12.IconSet"), System.Drawing.Image)))
        Me.rtbLines12.Name = "rtbLines12"
        Me.rtbLines12.Text = "1 overline, 2 underlines"
        Me.rtbLines12.ToggleGroupName = "tgLines"
        '
        'rtbLines21
        '
        Me.rtbLines21.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines21.IconSet"), System.Drawing.Image)))
        Me.rtbLines21.Name = "rtbLines21"
        Me.rtbLines21.Text = "2 overlines, 1 underline"
        Me.rtbLines21.ToggleGroupName = "tgLines"
        '
        'rtbLines22
        '
        Me.rtbLines22.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbLines22.IconSet"), System.Drawing.Image)))
        Me.rtbLines22.Name = "rtbLines22"
        Me.rtbLines22.Text = "2 overlines, 2 underlines"
        Me.rtbLines22.ToggleGroupName = "tgLines"
        '
        'rsConcepts07
        '
        Me.rsConcepts07.Name = "rsConcepts07"
        '
        'rtbInvisible
        '
        Me.rtbInvisible.CanBeAddedToQat = False
        Me.rtbInvisible.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtbInvisible.IconSet"), System.Drawing.Image)))
        Me.rtbInvisible.Name = "rtbInvisible"
        Me.rtbInvisible.Tag = "visible"
        Me.rtbInvisible.ToolTip = "Visible"
        '
        'rsConcepts08
        '
        Me.rsConcepts08.Name = "rsConcepts08"
        '
        'rcpBackcolor
        '
        Me.rcpBackcolor.CanBeAddedToQat = False
        Me.rcpBackcolor.Name = "rcpBackcolor"
        '
        'rcpForecolor
        '
        Me.rcpForecolor.AutomaticColor = System.Drawing.Color.Transparent
        Me.rcpForecolor.CanBeAddedToQat = False
        Me.rcpForecolor.Color = System.Drawing.Color.Teal
        Me.rcpForecolor.DefaultColor = System.Drawing.Color.Black
        Me.rcpForecolor.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rcpForecolor.IconSet"), System.Drawing.Image)))
        Me.rcpForecolor.Name = "rcpForecolor"
        Me.rcpForecolor.ToolTip = "Text color"
        '
        'rtContracts
        '
        Me.rtContracts.Groups.Add(Me.rgContracts)
        Me.rtContracts.Name = "rtContracts"
        Me.rtContracts.Tag = "contracts"
        Me.rtContracts.Text = "Contracts"
        '
        'rgContracts
        '
        Me.rgContracts.Items.Add(Me.rmContracts)
        Me.rgContracts.Items.Add(Me.rtbContractsEnterAdjust)
        Me.rgContracts.Name = "rgContracts"
        Me.rgContracts.Text = "Contracts"
        '
        'rmContracts
        '
        Me.rmContracts.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rmContracts.Items.Add(Me.rbContractNew)
        Me.rmContracts.Items.Add(Me.rbContractEdit)
        Me.rmContracts.Items.Add(Me.rbContractDelete)
        Me.rmContracts.Items.Add(Me.RibbonSeparatorJobs0)
        Me.rmContracts.Items.Add(Me.rbContractClose)
        Me.rmContracts.Items.Add(Me.rbContractReopen)
        Me.rmContracts.Items.Add(Me.RibbonSeparator131)
        Me.rmContracts.Items.Add(Me.rbContractsImport)
        Me.rmContracts.Items.Add(Me.rbContractsList)
        Me.rmContracts.Name = "rmContracts"
        Me.rmContracts.Text = "Contracts"
        '
        'rbContractNew
        '
        Me.rbContractNew.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbContractNew.Name = "rbContractNew"
        Me.rbContractNew.Text = "New"
        '
        'rbContractEdit
        '
        Me.rbContractEdit.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbContractEdit.Name = "rbContractEdit"
        Me.rbContractEdit.Text = "Edit"
        '
        'rbContractDelete
        '
        Me.rbContractDelete.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbContractDelete.Name = "rbContractDelete"
        Me.rbContractDelete.Text = "Delete"
        '
        'RibbonSeparatorJobs0
        '
        Me.RibbonSeparatorJobs0.Name = "RibbonSeparatorJobs0"
        '
        'rbContractClose
        '
        Me.rbContractClose.Name = "rbContractClose"
        Me.rbContractClose.Text = "Close"
        '
        'rbContractReopen
        '
        Me.rbContractReopen.Name = "rbContractReopen"
        Me.rbContractReopen.Text = "Reopen"
        '
        'RibbonSeparator131
        '
        Me.RibbonSeparator131.Name = "RibbonSeparator131"
        '
        'rbContractsImport
        '
        Me.rbContractsImport.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbContractsImport.IconSet"), System.Drawing.Image)))
        Me.rbContractsImport.Name = "rbContractsImport"
        Me.rbContractsImport.Text = "Import contracts"
        '
        'rbContractsList
        '
        Me.rbContractsList.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbContractsList.IconSet"), System.Drawing.Image)))
        Me.rbContractsList.Name = "rbContractsList"
        Me.rbContractsList.Text = "Contract list"
        '
        'rtbContractsEnterAdjust
        '
        Me.rtbContractsEnterAdjust.Name = "rtbContractsEnterAdjust"
        Me.rtbContractsEnterAdjust.Text = "Enter"
        '
        'rtDisclosures
        '
        Me.rtDisclosures.Groups.Add(Me.rgDisclosures)
        Me.rtDisclosures.Name = "rtDisclosures"
        Me.rtDisclosures.Tag = "disclosures"
        Me.rtDisclosures.Text = "Disclosures"
        '
        'rgDisclosures
        '
        Me.rgDisclosures.Items.Add(Me.rmDisclosures)
        Me.rgDisclosures.Name = "rgDisclosures"
        Me.rgDisclosures.Text = "Disclosures"
        '
        'rmDisclosures
        '
        Me.rmDisclosures.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmDisclosures.IconSet"), System.Drawing.Image)))
        Me.rmDisclosures.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("rmDisclosures.IconSet1"), System.Drawing.Image)))
        Me.rmDisclosures.Items.Add(Me.rbDisclosureNew)
        Me.rmDisclosures.Items.Add(Me.rbDisclosureEdit)
        Me.rmDisclosures.Items.Add(Me.rbDisclosureRemove)
        Me.rmDisclosures.Name = "rmDisclosures"
        Me.rmDisclosures.Text = "Disclosure"
        '
        'rbDisclosureNew
        '
        Me.rbDisclosureNew.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDisclosureNew.IconSet"), System.Drawing.Image)))
        Me.rbDisclosureNew.Name = "rbDisclosureNew"
        Me.rbDisclosureNew.Text = "New"
        '
        'rbDisclosureEdit
        '
        Me.rbDisclosureEdit.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDisclosureEdit.IconSet"), System.Drawing.Image)))
        Me.rbDisclosureEdit.Name = "rbDisclosureEdit"
        Me.rbDisclosureEdit.Text = "Edit"
        '
        'rbDisclosureRemove
        '
        Me.rbDisclosureRemove.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbDisclosureRemove.IconSet"), System.Drawing.Image)))
        Me.rbDisclosureRemove.Name = "rbDisclosureRemove"
        Me.rbDisclosureRemove.Text = "Delete"
        '
        'rtReports
        '
        Me.rtReports.Groups.Add(Me.rgReports)
        Me.rtReports.Name = "rtReports"
        Me.rtReports.Tag = "reports"
        Me.rtReports.Text = "Reports"
        '
        'rgReports
        '
        Me.rgReports.Items.Add(Me.rmReports)
        Me.rgReports.Items.Add(Me.rglReports)
        Me.rgReports.Name = "rgReports"
        Me.rgReports.Text = "Reports"
        '
        'rmReports
        '
        Me.rmReports.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmReports.IconSet"), System.Drawing.Image)))
        Me.rmReports.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("rmReports.IconSet1"), System.Drawing.Image)))
        Me.rmReports.Items.Add(Me.rmReportNew)
        Me.rmReports.Items.Add(Me.rbReportEdit)
        Me.rmReports.Items.Add(Me.rbReportRemove)
        Me.rmReports.Items.Add(Me.RibbonSeparator3)
        Me.rmReports.Items.Add(Me.rbReportSnapshot)
        Me.rmReports.Items.Add(Me.rmReportExport)
        Me.rmReports.Name = "rmReports"
        Me.rmReports.Text = "Report"
        '
        'rmReportNew
        '
        Me.rmReportNew.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmReportNew.IconSet"), System.Drawing.Image)))
        Me.rmReportNew.Name = "rmReportNew"
        Me.rmReportNew.Text = "New"
        '
        'rbReportEdit
        '
        Me.rbReportEdit.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbReportEdit.IconSet"), System.Drawing.Image)))
        Me.rbReportEdit.Name = "rbReportEdit"
        Me.rbReportEdit.Text = "Edit"
        '
        'rbReportRemove
        '
        Me.rbReportRemove.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbReportRemove.IconSet"), System.Drawing.Image)))
        Me.rbReportRemove.Name = "rbReportRemove"
        Me.rbReportRemove.Text = "Delete"
        '
        'RibbonSeparator3
        '
        Me.RibbonSeparator3.Name = "RibbonSeparator3"
        '
        'rbReportSnapshot
        '
        Me.rbReportSnapshot.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbReportSnapshot.IconSet"), System.Drawing.Image)))
        Me.rbReportSnapshot.Name = "rbReportSnapshot"
        Me.rbReportSnapshot.Text = "Take snapshot"
        '
        'rmReportExport
        '
        Me.rmReportExport.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmReportExport.IconSet"), System.Drawing.Image)))
        Me.rmReportExport.Name = "rmReportExport"
        Me.rmReportExport.Text = "Export"
        '
        'rglReports
        '
        Me.rglReports.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rglReports.IconSet"), System.Drawing.Image)))
        Me.rglReports.ItemSize = New System.Drawing.Size(72, 60)
        Me.rglReports.Name = "rglReports"
        Me.rglReports.Text = "Snapshot"
        Me.rglReports.VisibleItems = 4
        '
        'RibbonTopToolBar1
        '
        Me.RibbonTopToolBar1.Items.Add(Me.rbRibbonMinimize)
        Me.RibbonTopToolBar1.Name = "RibbonTopToolBar1"
        '
        'rbRibbonMinimize
        '
        Me.rbRibbonMinimize.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbRibbonMinimize.IconSet"), System.Drawing.Image)))
        Me.rbRibbonMinimize.Name = "rbRibbonMinimize"
        '
        'formMain2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(987, 687)
        Me.Controls.Add(Me.rbMain)
        Me.Controls.Add(Me.C1StatusBar1)
        Me.Controls.Add(Me.C1DockingTab1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "formMain2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Jalnovex Contracts"
        Me.tc.SetTheme(Me, "(default)")
        CType(Me.chEras, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1DockingTab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTab1.ResumeLayout(False)
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
