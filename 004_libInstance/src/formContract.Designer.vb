<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formContract
    Inherits C1.Win.Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formContract))
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        Me.ipContract = New C1.Win.C1InputPanel.C1InputPanel()
        Me.ighContractInformation = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.lContractNumber = New C1.Win.C1InputPanel.InputLabel()
        Me.itbContractNumber = New C1.Win.C1InputPanel.InputTextBox()
        Me.imContractNumberInUse = New C1.Win.C1InputPanel.InputImage()
        Me.lContractNumberInUse = New C1.Win.C1InputPanel.InputLabel()
        Me.lContractname = New C1.Win.C1InputPanel.InputLabel()
        Me.itbContractName = New C1.Win.C1InputPanel.InputTextBox()
        Me.lDescription = New C1.Win.C1InputPanel.InputLabel()
        Me.itbDescription = New C1.Win.C1InputPanel.InputTextBox()
        Me.lBonded = New C1.Win.C1InputPanel.InputLabel()
        Me.irbContractBondedFlagTrue = New C1.Win.C1InputPanel.InputRadioButton()
        Me.irbContractBondedFlagFalse = New C1.Win.C1InputPanel.InputRadioButton()
        Me.irbContractBondedFlagUnknown = New C1.Win.C1InputPanel.InputRadioButton()
        Me.lOriginalContractamount = New C1.Win.C1InputPanel.InputLabel()
        Me.inbOriginalContractAmount = New C1.Win.C1InputPanel.InputNumericBox()
        Me.lOriginalEstimatedGrossProfit = New C1.Win.C1InputPanel.InputLabel()
        Me.inbOriginalEstimatedGrossProfit = New C1.Win.C1InputPanel.InputNumericBox()
        Me.icbMiscellaneousContractsFlag = New C1.Win.C1InputPanel.InputCheckBox()
        Me.ighDates = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.lDateAwarded = New C1.Win.C1InputPanel.InputLabel()
        Me.idpAwardDate = New C1.Win.C1InputPanel.InputDatePicker()
        Me.imJobNotInAnyPeriod = New C1.Win.C1InputPanel.InputImage()
        Me.lJobNotInAnyPeriod = New C1.Win.C1InputPanel.InputLabel()
        Me.lStartDate = New C1.Win.C1InputPanel.InputLabel()
        Me.idpStartDate = New C1.Win.C1InputPanel.InputDatePicker()
        Me.lEndDate = New C1.Win.C1InputPanel.InputLabel()
        Me.idpEndDate = New C1.Win.C1InputPanel.InputDatePicker()
        Me.sbContract = New C1.Win.Ribbon.C1StatusBar()
        Me.rbRefresh = New C1.Win.Ribbon.RibbonButton()
        Me.rbCancel = New C1.Win.Ribbon.RibbonButton()
        Me.rbOk = New C1.Win.Ribbon.RibbonButton()
        Me.combineContractsUnder = New C1.Win.C1InputPanel.InputNumericBox()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ipContract, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbContract, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ipContract
        '
        Me.ipContract.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.ipContract.ChildSpacing = New System.Drawing.Size(4, 4)
        Me.ipContract.DesignScaleFactor = 1.519231!
        Me.ipContract.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ipContract.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ipContract.Items.Add(Me.ighContractInformation)
        Me.ipContract.Items.Add(Me.lContractNumber)
        Me.ipContract.Items.Add(Me.itbContractNumber)
        Me.ipContract.Items.Add(Me.imContractNumberInUse)
        Me.ipContract.Items.Add(Me.lContractNumberInUse)
        Me.ipContract.Items.Add(Me.lContractname)
        Me.ipContract.Items.Add(Me.itbContractName)
        Me.ipContract.Items.Add(Me.lDescription)
        Me.ipContract.Items.Add(Me.itbDescription)
        Me.ipContract.Items.Add(Me.lBonded)
        Me.ipContract.Items.Add(Me.irbContractBondedFlagTrue)
        Me.ipContract.Items.Add(Me.irbContractBondedFlagFalse)
        Me.ipContract.Items.Add(Me.irbContractBondedFlagUnknown)
        Me.ipContract.Items.Add(Me.lOriginalContractamount)
        Me.ipContract.Items.Add(Me.inbOriginalContractAmount)
        Me.ipContract.Items.Add(Me.lOriginalEstimatedGrossProfit)
        Me.ipContract.Items.Add(Me.inbOriginalEstimatedGrossProfit)
        Me.ipContract.Items.Add(Me.icbMiscellaneousContractsFlag)
        Me.ipContract.Items.Add(Me.ighDates)
        Me.ipContract.Items.Add(Me.lDateAwarded)
        Me.ipContract.Items.Add(Me.idpAwardDate)
        Me.ipContract.Items.Add(Me.imJobNotInAnyPeriod)
        Me.ipContract.Items.Add(Me.lJobNotInAnyPeriod)
        Me.ipContract.Items.Add(Me.lStartDate)
        Me.ipContract.Items.Add(Me.idpStartDate)
        Me.ipContract.Items.Add(Me.lEndDate)
        Me.ipContract.Items.Add(Me.idpEndDate)
        Me.ipContract.Location = New System.Drawing.Point(0, 0)
        Me.ipContract.Name = "ipContract"
        Me.ipContract.Size = New System.Drawing.Size(681, 586)
        Me.ipContract.TabIndex = 6
        Me.C1ThemeController1.SetTheme(Me.ipContract, "(default)")
        Me.ipContract.ToolTipSettings.Images.Add(New C1.Win.C1SuperTooltip.ImageEntry("Job.png", CType(resources.GetObject("ipContract.ToolTipSettings.Images"), System.Drawing.Image)))
        Me.ipContract.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Custom
        '
        'ighContractInformation
        '
        Me.ighContractInformation.Name = "ighContractInformation"
        Me.ighContractInformation.Text = "Contract Information"
        '
        'lContractNumber
        '
        Me.lContractNumber.Name = "lContractNumber"
        Me.lContractNumber.Text = "Number"
        Me.lContractNumber.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lContractNumber.Width = 120
        '
        'itbContractNumber
        '
        Me.itbContractNumber.Break = C1.Win.C1InputPanel.BreakType.None
        Me.itbContractNumber.MaxLength = 96
        Me.itbContractNumber.Name = "itbContractNumber"
        Me.itbContractNumber.ToolTipText = resources.GetString("itbContractNumber.ToolTipText")
        Me.itbContractNumber.Width = 117
        '
        'imContractNumberInUse
        '
        Me.imContractNumberInUse.Break = C1.Win.C1InputPanel.BreakType.None
        Me.imContractNumberInUse.Image = CType(resources.GetObject("imContractNumberInUse.Image"), System.Drawing.Image)
        Me.imContractNumberInUse.Name = "imContractNumberInUse"
        '
        'lContractNumberInUse
        '
        Me.lContractNumberInUse.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.lContractNumberInUse.Name = "lContractNumberInUse"
        Me.lContractNumberInUse.Text = "ID in use"
        '
        'lContractname
        '
        Me.lContractname.Name = "lContractname"
        Me.lContractname.Text = "Name"
        Me.lContractname.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lContractname.Width = 120
        '
        'itbContractName
        '
        Me.itbContractName.MaxLength = 96
        Me.itbContractName.Name = "itbContractName"
        Me.itbContractName.ToolTipText = resources.GetString("itbContractName.ToolTipText")
        Me.itbContractName.Width = 260
        '
        'lDescription
        '
        Me.lDescription.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Near
        Me.lDescription.Name = "lDescription"
        Me.lDescription.Text = "Description"
        Me.lDescription.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lDescription.Width = 120
        '
        'itbDescription
        '
        Me.itbDescription.ElementHeight = 64
        Me.itbDescription.Height = 64
        Me.itbDescription.MaxLength = 256
        Me.itbDescription.Name = "itbDescription"
        Me.itbDescription.ToolTipText = resources.GetString("itbDescription.ToolTipText")
        Me.itbDescription.Width = 260
        '
        'lBonded
        '
        Me.lBonded.Name = "lBonded"
        Me.lBonded.Text = "Bonded"
        Me.lBonded.Width = 120
        '
        'irbContractBondedFlagTrue
        '
        Me.irbContractBondedFlagTrue.Break = C1.Win.C1InputPanel.BreakType.None
        Me.irbContractBondedFlagTrue.GroupName = "groupBonded"
        Me.irbContractBondedFlagTrue.Name = "irbContractBondedFlagTrue"
        Me.irbContractBondedFlagTrue.Text = "Yes"
        Me.irbContractBondedFlagTrue.ToolTipText = resources.GetString("irbContractBondedFlagTrue.ToolTipText")
        Me.irbContractBondedFlagTrue.Width = 85
        '
        'irbContractBondedFlagFalse
        '
        Me.irbContractBondedFlagFalse.Break = C1.Win.C1InputPanel.BreakType.None
        Me.irbContractBondedFlagFalse.GroupName = "groupBonded"
        Me.irbContractBondedFlagFalse.Name = "irbContractBondedFlagFalse"
        Me.irbContractBondedFlagFalse.Text = "No"
        Me.irbContractBondedFlagFalse.ToolTipText = resources.GetString("irbContractBondedFlagFalse.ToolTipText")
        Me.irbContractBondedFlagFalse.Width = 85
        '
        'irbContractBondedFlagUnknown
        '
        Me.irbContractBondedFlagUnknown.Checked = True
        Me.irbContractBondedFlagUnknown.GroupName = "groupBonded"
        Me.irbContractBondedFlagUnknown.Name = "irbContractBondedFlagUnknown"
        Me.irbContractBondedFlagUnknown.Text = "Unknown"
        Me.irbContractBondedFlagUnknown.ToolTipText = resources.GetString("irbContractBondedFlagUnknown.ToolTipText")
        Me.irbContractBondedFlagUnknown.Width = 85
        '
        'lOriginalContractamount
        '
        Me.lOriginalContractamount.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Near
        Me.lOriginalContractamount.Name = "lOriginalContractamount"
        Me.lOriginalContractamount.Text = "Original contract amount"
        Me.lOriginalContractamount.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lOriginalContractamount.Width = 200
        '
        'inbOriginalContractAmount
        '
        Me.inbOriginalContractAmount.CurrencySymbol = "$"
        Me.inbOriginalContractAmount.DecimalPlaces = 0
        Me.inbOriginalContractAmount.Format = "n"
        Me.inbOriginalContractAmount.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbOriginalContractAmount.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.inbOriginalContractAmount.Name = "inbOriginalContractAmount"
        Me.inbOriginalContractAmount.ShowSpinButtons = False
        Me.inbOriginalContractAmount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbOriginalContractAmount.ToolTipText = resources.GetString("inbOriginalContractAmount.ToolTipText")
        Me.inbOriginalContractAmount.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbOriginalContractAmount.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        '
        'lOriginalEstimatedGrossProfit
        '
        Me.lOriginalEstimatedGrossProfit.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Near
        Me.lOriginalEstimatedGrossProfit.Name = "lOriginalEstimatedGrossProfit"
        Me.lOriginalEstimatedGrossProfit.Text = "Original estimated gross profit"
        Me.lOriginalEstimatedGrossProfit.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lOriginalEstimatedGrossProfit.Width = 200
        '
        'inbOriginalEstimatedGrossProfit
        '
        Me.inbOriginalEstimatedGrossProfit.CurrencySymbol = "$"
        Me.inbOriginalEstimatedGrossProfit.DecimalPlaces = 0
        Me.inbOriginalEstimatedGrossProfit.Format = "n"
        Me.inbOriginalEstimatedGrossProfit.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbOriginalEstimatedGrossProfit.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.inbOriginalEstimatedGrossProfit.Name = "inbOriginalEstimatedGrossProfit"
        Me.inbOriginalEstimatedGrossProfit.ShowSpinButtons = False
        Me.inbOriginalEstimatedGrossProfit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbOriginalEstimatedGrossProfit.ToolTipText = resources.GetString("inbOriginalEstimatedGrossProfit.ToolTipText")
        Me.inbOriginalEstimatedGrossProfit.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbOriginalEstimatedGrossProfit.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        '
        'icbMiscellaneousContractsFlag
        '
        Me.icbMiscellaneousContractsFlag.CheckAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.icbMiscellaneousContractsFlag.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Near
        Me.icbMiscellaneousContractsFlag.Name = "icbMiscellaneousContractsFlag"
        Me.icbMiscellaneousContractsFlag.Text = "Miscellaneous Contracts "
        Me.icbMiscellaneousContractsFlag.ToolTipText = resources.GetString("icbMiscellaneousContractsFlag.ToolTipText")
        Me.icbMiscellaneousContractsFlag.Width = 378
        '
        'ighDates
        '
        Me.ighDates.Name = "ighDates"
        Me.ighDates.Text = "Dates"
        '
        'lDateAwarded
        '
        Me.lDateAwarded.Name = "lDateAwarded"
        Me.lDateAwarded.Text = "Date Awarded"
        Me.lDateAwarded.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lDateAwarded.Width = 120
        '
        'idpAwardDate
        '
        Me.idpAwardDate.Break = C1.Win.C1InputPanel.BreakType.None
        Me.idpAwardDate.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.idpAwardDate.Name = "idpAwardDate"
        Me.idpAwardDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.idpAwardDate.ToolTipText = resources.GetString("idpAwardDate.ToolTipText")
        Me.idpAwardDate.Value = New Date(2016, 12, 31, 0, 0, 0, 0)
        Me.idpAwardDate.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        '
        'imJobNotInAnyPeriod
        '
        Me.imJobNotInAnyPeriod.Break = C1.Win.C1InputPanel.BreakType.None
        Me.imJobNotInAnyPeriod.Image = CType(resources.GetObject("imJobNotInAnyPeriod.Image"), System.Drawing.Image)
        Me.imJobNotInAnyPeriod.Name = "imJobNotInAnyPeriod"
        Me.imJobNotInAnyPeriod.Visibility = C1.Win.C1InputPanel.Visibility.Hidden
        '
        'lJobNotInAnyPeriod
        '
        Me.lJobNotInAnyPeriod.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.lJobNotInAnyPeriod.Name = "lJobNotInAnyPeriod"
        Me.lJobNotInAnyPeriod.Text = "Job not in any period"
        Me.lJobNotInAnyPeriod.Visibility = C1.Win.C1InputPanel.Visibility.Hidden
        Me.lJobNotInAnyPeriod.Width = 114
        '
        'lStartDate
        '
        Me.lStartDate.Name = "lStartDate"
        Me.lStartDate.Text = "Start date"
        Me.lStartDate.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lStartDate.Width = 120
        '
        'idpStartDate
        '
        Me.idpStartDate.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.idpStartDate.Name = "idpStartDate"
        Me.idpStartDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.idpStartDate.ToolTipText = resources.GetString("idpStartDate.ToolTipText")
        Me.idpStartDate.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        '
        'lEndDate
        '
        Me.lEndDate.Name = "lEndDate"
        Me.lEndDate.Text = "Ending date"
        Me.lEndDate.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        Me.lEndDate.Width = 120
        '
        'idpEndDate
        '
        Me.idpEndDate.Break = C1.Win.C1InputPanel.BreakType.Column
        Me.idpEndDate.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.idpEndDate.Name = "idpEndDate"
        Me.idpEndDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.idpEndDate.ToolTipText = resources.GetString("idpEndDate.ToolTipText")
        Me.idpEndDate.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        '
        'sbContract
        '
        Me.sbContract.LeftPaneItems.Add(Me.rbRefresh)
        Me.sbContract.Location = New System.Drawing.Point(0, 586)
        Me.sbContract.Margin = New System.Windows.Forms.Padding(2)
        Me.sbContract.Name = "sbContract"
        Me.sbContract.RightPaneItems.Add(Me.rbCancel)
        Me.sbContract.RightPaneItems.Add(Me.rbOk)
        Me.sbContract.Size = New System.Drawing.Size(681, 33)
        Me.C1ThemeController1.SetTheme(Me.sbContract, "(default)")
        Me.sbContract.ToolTipSettings.BackgroundGradient = C1.Win.Ribbon.ToolTipGradient.None
        Me.sbContract.ToolTipSettings.Border = True
        Me.sbContract.ToolTipSettings.Shadow = False
        '
        'rbRefresh
        '
        Me.rbRefresh.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbRefresh.IconSet"), System.Drawing.Image)))
        Me.rbRefresh.Name = "rbRefresh"
        Me.rbRefresh.ToolTip = resources.GetString("rbRefresh.ToolTip")
        '
        'rbCancel
        '
        Me.rbCancel.Name = "rbCancel"
        Me.rbCancel.Text = "Cancel"
        Me.rbCancel.ToolTip = resources.GetString("rbCancel.ToolTip")
        '
        'rbOk
        '
        Me.rbOk.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbOk.IconSet"), System.Drawing.Image)))
        Me.rbOk.Name = "rbOk"
        Me.rbOk.Text = "OK"
        Me.rbOk.ToolTip = resources.GetString("rbOk.ToolTip")
        '
        'combineContractsUnder
        '
        Me.combineContractsUnder.DecimalPlaces = 0
        Me.combineContractsUnder.ElementHeight = 26
        Me.combineContractsUnder.Format = "n"
        Me.combineContractsUnder.Height = 32
        Me.combineContractsUnder.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.combineContractsUnder.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.combineContractsUnder.Name = "combineContractsUnder"
        Me.combineContractsUnder.ShowSpinButtons = False
        Me.combineContractsUnder.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.combineContractsUnder.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Middle
        '
        'formContract
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(681, 619)
        Me.ControlBox = False
        Me.Controls.Add(Me.ipContract)
        Me.Controls.Add(Me.sbContract)
        Me.Name = "formContract"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Contract detail"
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ipContract, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbContract, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController
    Friend WithEvents combineContractsUnder As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents ipContract As C1.Win.C1InputPanel.C1InputPanel
    Friend WithEvents lContractNumber As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbContractNumber As C1.Win.C1InputPanel.InputTextBox
    Private WithEvents lContractname As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbContractName As C1.Win.C1InputPanel.InputTextBox
    Friend WithEvents lDescription As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbDescription As C1.Win.C1InputPanel.InputTextBox
    Friend WithEvents lDateAwarded As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents idpAwardDate As C1.Win.C1InputPanel.InputDatePicker
    Friend WithEvents lStartDate As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents idpStartDate As C1.Win.C1InputPanel.InputDatePicker
    Friend WithEvents lEndDate As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents idpEndDate As C1.Win.C1InputPanel.InputDatePicker
    Friend WithEvents lOriginalContractamount As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents inbOriginalContractAmount As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents lOriginalEstimatedGrossProfit As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents inbOriginalEstimatedGrossProfit As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents imJobNotInAnyPeriod As C1.Win.C1InputPanel.InputImage
    Friend WithEvents lJobNotInAnyPeriod As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents imContractNumberInUse As C1.Win.C1InputPanel.InputImage
    Friend WithEvents lContractNumberInUse As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents ighContractInformation As C1.Win.C1InputPanel.InputGroupHeader
    Friend WithEvents lBonded As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents ighDates As C1.Win.C1InputPanel.InputGroupHeader
    Friend WithEvents InputLabel4 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents irbContractBondedFlagTrue As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents irbContractBondedFlagFalse As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents irbContractBondedFlagUnknown As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents icbMiscellaneousContractsFlag As C1.Win.C1InputPanel.InputCheckBox
    Friend WithEvents sbContract As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents rbRefresh As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbCancel As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbOk As C1.Win.Ribbon.RibbonButton
End Class
