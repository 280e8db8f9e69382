<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formContractSchedules
    Inherits C1.Win.Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formContractSchedules))
        Me.fv = New C1.Win.FlexViewer.C1FlexViewer()
        Me.tc = New C1.Win.C1Themes.C1ThemeController()
        Me.ipSettings = New C1.Win.C1InputPanel.C1InputPanel()
        Me.InputGroupHeader1 = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.ilName = New C1.Win.C1InputPanel.InputLabel()
        Me.itbEntityName = New C1.Win.C1InputPanel.InputTextBox()
        Me.lPeriodTitle = New C1.Win.C1InputPanel.InputLabel()
        Me.itbPeriodTitle = New C1.Win.C1InputPanel.InputTextBox()
        Me.icbShowNoteLabels = New C1.Win.C1InputPanel.InputCheckBox()
        Me.ighInProcess = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.icbIncludeAwardedNotStarted = New C1.Win.C1InputPanel.InputCheckBox()
        Me.lAwardedNotStartedAfter = New C1.Win.C1InputPanel.InputLabel()
        Me.idpAwardedNotStartedAfter = New C1.Win.C1InputPanel.InputDatePicker()
        Me.lAwardedNotStartedThrough = New C1.Win.C1InputPanel.InputLabel()
        Me.idpAwardedNotStartedBefore = New C1.Win.C1InputPanel.InputDatePicker()
        Me.lAwardedNotStartedTitle = New C1.Win.C1InputPanel.InputLabel()
        Me.itbAwardedNotStartedTitle = New C1.Win.C1InputPanel.InputTextBox()
        Me.lContractsInProgressNoteLabel = New C1.Win.C1InputPanel.InputLabel()
        Me.itbContractsInProgressNoteLabel = New C1.Win.C1InputPanel.InputTextBox()
        Me.ighCompleted = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.lPriorPeriodTitle = New C1.Win.C1InputPanel.InputLabel()
        Me.itbPriorToPeriodTitle = New C1.Win.C1InputPanel.InputTextBox()
        Me.lNotelabel = New C1.Win.C1InputPanel.InputLabel()
        Me.itbCompletedContractsNoteLabel = New C1.Win.C1InputPanel.InputTextBox()
        Me.lScheduleLabel = New C1.Win.C1InputPanel.InputLabel()
        Me.itbCompletedContractsScheduleLabel = New C1.Win.C1InputPanel.InputTextBox()
        Me.lContractsInProgressScheduleLabel = New C1.Win.C1InputPanel.InputLabel()
        Me.itbContractsInProgressScheduleLabel = New C1.Win.C1InputPanel.InputTextBox()
        Me.ibRefresh = New C1.Win.C1InputPanel.InputButton()
        Me.lSpacer = New C1.Win.C1InputPanel.InputLabel()
        Me.ibOK = New C1.Win.C1InputPanel.InputButton()
        Me.frContractsInProgress = New C1.Win.FlexReport.C1FlexReport()
        Me.frCompletedContracts = New C1.Win.FlexReport.C1FlexReport()
        CType(Me.fv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ipSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fv
        '
        Me.fv.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.fv.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.fv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fv.Location = New System.Drawing.Point(0, 0)
        Me.fv.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.fv.Name = "fv"
        Me.fv.OutlineAreaBackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.OutlineBackColorHot = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.fv.OutlineBackColorHotSelected = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(101, Byte), Integer))
        Me.fv.OutlineBackColorNormal = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.OutlineBackColorSelected = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(101, Byte), Integer))
        Me.fv.OutlineButtonBackColorHot = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.fv.OutlineButtonBackColorNormal = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.OutlineButtonBackColorPressed = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(101, Byte), Integer))
        Me.fv.OutlineButtonBorderColorHot = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.OutlineButtonBorderColorNormal = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.OutlineButtonBorderColorPressed = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.OutlineButtonForeColorHot = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineButtonForeColorNormal = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineButtonForeColorPressed = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineForeColorHot = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineForeColorHotSelected = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineForeColorNormal = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineForeColorSelected = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.OutlineLineColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(191, Byte), Integer))
        Me.fv.ParamHeaderBackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.fv.ParamHeaderForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.fv.Size = New System.Drawing.Size(1002, 692)
        Me.fv.SplitterColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(191, Byte), Integer))
        Me.fv.TabIndex = 1
        Me.tc.SetTheme(Me.fv, "(default)")
        Me.fv.ThumbBackColorHot = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.fv.ThumbBackColorPressed = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(101, Byte), Integer))
        Me.fv.ThumbBackColorSelected = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(101, Byte), Integer))
        '
        'ipSettings
        '
        Me.ipSettings.AccessibleRole = System.Windows.Forms.AccessibleRole.ScrollBar
        Me.ipSettings.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.ipSettings.BorderThickness = 1
        Me.ipSettings.ChildSpacing = New System.Drawing.Size(4, 4)
        Me.ipSettings.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ipSettings.Items.Add(Me.InputGroupHeader1)
        Me.ipSettings.Items.Add(Me.ilName)
        Me.ipSettings.Items.Add(Me.itbEntityName)
        Me.ipSettings.Items.Add(Me.lPeriodTitle)
        Me.ipSettings.Items.Add(Me.itbPeriodTitle)
        Me.ipSettings.Items.Add(Me.icbShowNoteLabels)
        Me.ipSettings.Items.Add(Me.ighInProcess)
        Me.ipSettings.Items.Add(Me.icbIncludeAwardedNotStarted)
        Me.ipSettings.Items.Add(Me.lAwardedNotStartedAfter)
        Me.ipSettings.Items.Add(Me.idpAwardedNotStartedAfter)
        Me.ipSettings.Items.Add(Me.lAwardedNotStartedThrough)
        Me.ipSettings.Items.Add(Me.idpAwardedNotStartedBefore)
        Me.ipSettings.Items.Add(Me.lAwardedNotStartedTitle)
        Me.ipSettings.Items.Add(Me.itbAwardedNotStartedTitle)
        Me.ipSettings.Items.Add(Me.lContractsInProgressNoteLabel)
        Me.ipSettings.Items.Add(Me.itbContractsInProgressNoteLabel)
        Me.ipSettings.Items.Add(Me.ighCompleted)
        Me.ipSettings.Items.Add(Me.lPriorPeriodTitle)
        Me.ipSettings.Items.Add(Me.itbPriorToPeriodTitle)
        Me.ipSettings.Items.Add(Me.lNotelabel)
        Me.ipSettings.Items.Add(Me.itbCompletedContractsNoteLabel)
        Me.ipSettings.Items.Add(Me.lScheduleLabel)
        Me.ipSettings.Items.Add(Me.itbCompletedContractsScheduleLabel)
        Me.ipSettings.Items.Add(Me.lContractsInProgressScheduleLabel)
        Me.ipSettings.Items.Add(Me.itbContractsInProgressScheduleLabel)
        Me.ipSettings.Items.Add(Me.ibRefresh)
        Me.ipSettings.Items.Add(Me.lSpacer)
        Me.ipSettings.Items.Add(Me.ibOK)
        Me.ipSettings.Location = New System.Drawing.Point(134, 154)
        Me.ipSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.ipSettings.Name = "ipSettings"
        Me.ipSettings.Padding = New System.Windows.Forms.Padding(4)
        Me.ipSettings.Size = New System.Drawing.Size(484, 426)
        Me.ipSettings.TabIndex = 2
        Me.tc.SetTheme(Me.ipSettings, "(default)")
        Me.ipSettings.Visible = False
        Me.ipSettings.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Custom
        '
        'InputGroupHeader1
        '
        Me.InputGroupHeader1.Name = "InputGroupHeader1"
        Me.InputGroupHeader1.Text = "Settings"
        '
        'ilName
        '
        Me.ilName.Name = "ilName"
        Me.ilName.Text = "Name"
        Me.ilName.Width = 128
        '
        'itbEntityName
        '
        Me.itbEntityName.MaxLength = 80
        Me.itbEntityName.Name = "itbEntityName"
        Me.itbEntityName.Width = 320
        '
        'lPeriodTitle
        '
        Me.lPeriodTitle.Name = "lPeriodTitle"
        Me.lPeriodTitle.Text = "Period title"
        Me.lPeriodTitle.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lPeriodTitle.Width = 128
        '
        'itbPeriodTitle
        '
        Me.itbPeriodTitle.Name = "itbPeriodTitle"
        Me.itbPeriodTitle.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.itbPeriodTitle.Width = 320
        '
        'icbShowNoteLabels
        '
        Me.icbShowNoteLabels.Name = "icbShowNoteLabels"
        Me.icbShowNoteLabels.Text = "Show note and schedule cross reference labels"
        '
        'ighInProcess
        '
        Me.ighInProcess.Name = "ighInProcess"
        Me.ighInProcess.Text = "Contracts in process"
        '
        'icbIncludeAwardedNotStarted
        '
        Me.icbIncludeAwardedNotStarted.CheckState = System.Windows.Forms.CheckState.Checked
        Me.icbIncludeAwardedNotStarted.Name = "icbIncludeAwardedNotStarted"
        Me.icbIncludeAwardedNotStarted.Text = "Include contracts awarded not started section with open jobs"
        '
        'lAwardedNotStartedAfter
        '
        Me.lAwardedNotStartedAfter.Name = "lAwardedNotStartedAfter"
        Me.lAwardedNotStartedAfter.Text = "Work contracted after  "
        Me.lAwardedNotStartedAfter.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lAwardedNotStartedAfter.Width = 128
        '
        'idpAwardedNotStartedAfter
        '
        Me.idpAwardedNotStartedAfter.Break = C1.Win.C1InputPanel.BreakType.None
        Me.idpAwardedNotStartedAfter.Name = "idpAwardedNotStartedAfter"
        '
        'lAwardedNotStartedThrough
        '
        Me.lAwardedNotStartedThrough.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lAwardedNotStartedThrough.Name = "lAwardedNotStartedThrough"
        Me.lAwardedNotStartedThrough.Text = "but before"
        Me.lAwardedNotStartedThrough.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lAwardedNotStartedThrough.Width = 72
        '
        'idpAwardedNotStartedBefore
        '
        Me.idpAwardedNotStartedBefore.Name = "idpAwardedNotStartedBefore"
        '
        'lAwardedNotStartedTitle
        '
        Me.lAwardedNotStartedTitle.Name = "lAwardedNotStartedTitle"
        Me.lAwardedNotStartedTitle.Text = "Title"
        Me.lAwardedNotStartedTitle.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lAwardedNotStartedTitle.Width = 128
        '
        'itbAwardedNotStartedTitle
        '
        Me.itbAwardedNotStartedTitle.CueBanner = "Cue Banner"
        Me.itbAwardedNotStartedTitle.Multiline = True
        Me.itbAwardedNotStartedTitle.Name = "itbAwardedNotStartedTitle"
        Me.itbAwardedNotStartedTitle.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.itbAwardedNotStartedTitle.Width = 320
        '
        'lContractsInProgressNoteLabel
        '
        Me.lContractsInProgressNoteLabel.Name = "lContractsInProgressNoteLabel"
        Me.lContractsInProgressNoteLabel.Text = "Note label"
        Me.lContractsInProgressNoteLabel.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lContractsInProgressNoteLabel.Width = 128
        '
        'itbContractsInProgressNoteLabel
        '
        Me.itbContractsInProgressNoteLabel.CueBanner = "Note D"
        Me.itbContractsInProgressNoteLabel.MaxLength = 80
        Me.itbContractsInProgressNoteLabel.Name = "itbContractsInProgressNoteLabel"
        Me.itbContractsInProgressNoteLabel.Width = 320
        '
        'ighCompleted
        '
        Me.ighCompleted.Name = "ighCompleted"
        Me.ighCompleted.Text = "Completed contracts"
        '
        'lPriorPeriodTitle
        '
        Me.lPriorPeriodTitle.Name = "lPriorPeriodTitle"
        Me.lPriorPeriodTitle.Text = """Prior to period"" title"
        Me.lPriorPeriodTitle.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lPriorPeriodTitle.Width = 128
        '
        'itbPriorToPeriodTitle
        '
        Me.itbPriorToPeriodTitle.Name = "itbPriorToPeriodTitle"
        Me.itbPriorToPeriodTitle.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.itbPriorToPeriodTitle.Width = 320
        '
        'lNotelabel
        '
        Me.lNotelabel.Name = "lNotelabel"
        Me.lNotelabel.Text = "Note label"
        Me.lNotelabel.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.lNotelabel.Width = 128
        '
        'itbCompletedContractsNoteLabel
        '
        Me.itbCompletedContractsNoteLabel.CueBanner = "Note D"
        Me.itbCompletedContractsNoteLabel.MaxLength = 80
        Me.itbCompletedContractsNoteLabel.Name = "itbCompletedContractsNoteLabel"
        Me.itbCompletedContractsNoteLabel.Width = 320
        '
        'lScheduleLabel
        '
        Me.lScheduleLabel.Name = "lScheduleLabel"
        Me.lScheduleLabel.Text = "Schedule label"
        Me.lScheduleLabel.Width = 128
        '
        'itbCompletedContractsScheduleLabel
        '
        Me.itbCompletedContractsScheduleLabel.CueBanner = "Schedule 1"
        Me.itbCompletedContractsScheduleLabel.MaxLength = 80
        Me.itbCompletedContractsScheduleLabel.Name = "itbCompletedContractsScheduleLabel"
        Me.itbCompletedContractsScheduleLabel.Width = 320
        '
        'lContractsInProgressScheduleLabel
        '
        Me.lContractsInProgressScheduleLabel.Name = "lContractsInProgressScheduleLabel"
        Me.lContractsInProgressScheduleLabel.Text = "Schedule label"
        Me.lContractsInProgressScheduleLabel.Width = 128
        '
        'itbContractsInProgressScheduleLabel
        '
        Me.itbContractsInProgressScheduleLabel.CueBanner = "Schedule 1"
        Me.itbContractsInProgressScheduleLabel.MaxLength = 80
        Me.itbContractsInProgressScheduleLabel.Name = "itbContractsInProgressScheduleLabel"
        Me.itbContractsInProgressScheduleLabel.Width = 320
        '
        'ibRefresh
        '
        Me.ibRefresh.Break = C1.Win.C1InputPanel.BreakType.None
        Me.ibRefresh.Image = CType(resources.GetObject("ibRefresh.Image"), System.Drawing.Image)
        Me.ibRefresh.ImageScaling = C1.Win.C1InputPanel.InputImageScaling.[Default]
        Me.ibRefresh.Name = "ibRefresh"
        Me.ibRefresh.Text = "Reset"
        Me.ibRefresh.ToolTipText = "Reset options to defaults"
        '
        'lSpacer
        '
        Me.lSpacer.Name = "lSpacer"
        Me.lSpacer.Width = 341
        '
        'ibOK
        '
        Me.ibOK.Image = CType(resources.GetObject("ibOK.Image"), System.Drawing.Image)
        Me.ibOK.ImageScaling = C1.Win.C1InputPanel.InputImageScaling.[Default]
        Me.ibOK.Name = "ibOK"
        Me.ibOK.Text = "OK"
        Me.ibOK.ToolTipText = "OK"
        '
        'frContractsInProgress
        '
        Me.frContractsInProgress.ReportDefinition = resources.GetString("frContractsInProgress.ReportDefinition")
        Me.frContractsInProgress.ReportName = "contractsInProgress"
        '
        'frCompletedContracts
        '
        Me.frCompletedContracts.ReportDefinition = resources.GetString("frCompletedContracts.ReportDefinition")
        Me.frCompletedContracts.ReportName = "completedContracts"
        '
        'formContractSchedules
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1002, 692)
        Me.Controls.Add(Me.ipSettings)
        Me.Controls.Add(Me.fv)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "formContractSchedules"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print report"
        Me.tc.SetTheme(Me, "(default)")
        CType(Me.fv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ipSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents fv As C1.Win.FlexViewer.C1FlexViewer
    Friend WithEvents ipSettings As C1.Win.C1InputPanel.C1InputPanel
    Private WithEvents tc As C1.Win.C1Themes.C1ThemeController
    Private WithEvents ilName As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbEntityName As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents lPeriodTitle As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbPeriodTitle As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents lPriorPeriodTitle As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbPriorToPeriodTitle As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents ibRefresh As C1.Win.C1InputPanel.InputButton
    Private WithEvents ibOK As C1.Win.C1InputPanel.InputButton
    Private WithEvents icbIncludeAwardedNotStarted As C1.Win.C1InputPanel.InputCheckBox
    Private WithEvents lAwardedNotStartedAfter As C1.Win.C1InputPanel.InputLabel
    Private WithEvents idpAwardedNotStartedBefore As C1.Win.C1InputPanel.InputDatePicker
    Private WithEvents lAwardedNotStartedTitle As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbAwardedNotStartedTitle As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents idpAwardedNotStartedAfter As C1.Win.C1InputPanel.InputDatePicker
    Private WithEvents lAwardedNotStartedThrough As C1.Win.C1InputPanel.InputLabel
    Private WithEvents InputGroupHeader1 As C1.Win.C1InputPanel.InputGroupHeader
    Private WithEvents ighCompleted As C1.Win.C1InputPanel.InputGroupHeader
    Private WithEvents ighInProcess As C1.Win.C1InputPanel.InputGroupHeader
    Private WithEvents frContractsInProgress As C1.Win.FlexReport.C1FlexReport
    Private WithEvents frCompletedContracts As C1.Win.FlexReport.C1FlexReport
    Private WithEvents itbCompletedContractsNoteLabel As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents lScheduleLabel As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbCompletedContractsScheduleLabel As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents lSpacer As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbShowNoteLabels As C1.Win.C1InputPanel.InputCheckBox
    Private WithEvents lNotelabel As C1.Win.C1InputPanel.InputLabel
    Private WithEvents lContractsInProgressNoteLabel As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbContractsInProgressNoteLabel As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents lContractsInProgressScheduleLabel As C1.Win.C1InputPanel.InputLabel
    Private WithEvents itbContractsInProgressScheduleLabel As C1.Win.C1InputPanel.InputTextBox
End Class
