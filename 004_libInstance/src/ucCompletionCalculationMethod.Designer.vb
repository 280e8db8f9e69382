<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCompletionCalculationMethod
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.rbCostToCost = New System.Windows.Forms.RadioButton()
        Me.rbCostPlusFee = New System.Windows.Forms.RadioButton()
        Me.rbCostPlusPercent = New System.Windows.Forms.RadioButton()
        Me.cbGuaranteedMaximum = New System.Windows.Forms.CheckBox()
        Me.cbSharedSavings = New System.Windows.Forms.CheckBox()
        Me.rbFixedPercentComplete = New System.Windows.Forms.RadioButton()
        Me.rbFixedContractEarnings = New System.Windows.Forms.RadioButton()
        Me.neCostPlusFee = New C1.Win.C1Input.C1NumericEdit()
        Me.neCostPlusPercent = New C1.Win.C1Input.C1NumericEdit()
        Me.neGuaranteedMaximumValue = New C1.Win.C1Input.C1NumericEdit()
        Me.neSharedSavingsPercent = New C1.Win.C1Input.C1NumericEdit()
        Me.neFixedPercentageComplete = New C1.Win.C1Input.C1NumericEdit()
        Me.neFixedContractEarnings = New C1.Win.C1Input.C1NumericEdit()
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        CType(Me.neCostPlusFee, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.neCostPlusPercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.neGuaranteedMaximumValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.neSharedSavingsPercent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.neFixedPercentageComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.neFixedContractEarnings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rbCostToCost
        '
        Me.rbCostToCost.BackColor = System.Drawing.Color.Transparent
        Me.rbCostToCost.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.rbCostToCost.Location = New System.Drawing.Point(5, 5)
        Me.rbCostToCost.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.rbCostToCost.Name = "rbCostToCost"
        Me.rbCostToCost.Size = New System.Drawing.Size(187, 24)
        Me.rbCostToCost.TabIndex = 0
        Me.rbCostToCost.TabStop = True
        Me.rbCostToCost.Tag = "0"
        Me.rbCostToCost.Text = "Cost to cost"
        Me.C1ThemeController1.SetTheme(Me.rbCostToCost, "(default)")
        Me.rbCostToCost.UseVisualStyleBackColor = False
        '
        'rbCostPlusFee
        '
        Me.rbCostPlusFee.BackColor = System.Drawing.Color.Transparent
        Me.rbCostPlusFee.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.rbCostPlusFee.Location = New System.Drawing.Point(5, 33)
        Me.rbCostPlusFee.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.rbCostPlusFee.Name = "rbCostPlusFee"
        Me.rbCostPlusFee.Size = New System.Drawing.Size(187, 24)
        Me.rbCostPlusFee.TabIndex = 1
        Me.rbCostPlusFee.TabStop = True
        Me.rbCostPlusFee.Tag = "1"
        Me.rbCostPlusFee.Text = "Cost plus fee"
        Me.C1ThemeController1.SetTheme(Me.rbCostPlusFee, "(default)")
        Me.rbCostPlusFee.UseVisualStyleBackColor = False
        '
        'rbCostPlusPercent
        '
        Me.rbCostPlusPercent.BackColor = System.Drawing.Color.Transparent
        Me.rbCostPlusPercent.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.rbCostPlusPercent.Location = New System.Drawing.Point(5, 61)
        Me.rbCostPlusPercent.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.rbCostPlusPercent.Name = "rbCostPlusPercent"
        Me.rbCostPlusPercent.Size = New System.Drawing.Size(187, 24)
        Me.rbCostPlusPercent.TabIndex = 3
        Me.rbCostPlusPercent.TabStop = True
        Me.rbCostPlusPercent.Tag = "2"
        Me.rbCostPlusPercent.Text = "Cost plus percent"
        Me.C1ThemeController1.SetTheme(Me.rbCostPlusPercent, "(default)")
        Me.rbCostPlusPercent.UseVisualStyleBackColor = False
        '
        'cbGuaranteedMaximum
        '
        Me.cbGuaranteedMaximum.BackColor = System.Drawing.Color.Transparent
        Me.cbGuaranteedMaximum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.cbGuaranteedMaximum.Location = New System.Drawing.Point(5, 89)
        Me.cbGuaranteedMaximum.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cbGuaranteedMaximum.Name = "cbGuaranteedMaximum"
        Me.cbGuaranteedMaximum.Size = New System.Drawing.Size(187, 24)
        Me.cbGuaranteedMaximum.TabIndex = 5
        Me.cbGuaranteedMaximum.Text = "Guaranteed maximum"
        Me.C1ThemeController1.SetTheme(Me.cbGuaranteedMaximum, "(default)")
        Me.cbGuaranteedMaximum.UseVisualStyleBackColor = False
        '
        'cbSharedSavings
        '
        Me.cbSharedSavings.BackColor = System.Drawing.Color.Transparent
        Me.cbSharedSavings.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.cbSharedSavings.Location = New System.Drawing.Point(25, 117)
        Me.cbSharedSavings.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cbSharedSavings.Name = "cbSharedSavings"
        Me.cbSharedSavings.Size = New System.Drawing.Size(166, 24)
        Me.cbSharedSavings.TabIndex = 7
        Me.cbSharedSavings.Text = "Shared savings"
        Me.C1ThemeController1.SetTheme(Me.cbSharedSavings, "(default)")
        Me.cbSharedSavings.UseVisualStyleBackColor = False
        '
        'rbFixedPercentComplete
        '
        Me.rbFixedPercentComplete.BackColor = System.Drawing.Color.Transparent
        Me.rbFixedPercentComplete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.rbFixedPercentComplete.Location = New System.Drawing.Point(5, 145)
        Me.rbFixedPercentComplete.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.rbFixedPercentComplete.Name = "rbFixedPercentComplete"
        Me.rbFixedPercentComplete.Size = New System.Drawing.Size(187, 24)
        Me.rbFixedPercentComplete.TabIndex = 9
        Me.rbFixedPercentComplete.TabStop = True
        Me.rbFixedPercentComplete.Tag = "3"
        Me.rbFixedPercentComplete.Text = "Fixed percent complete"
        Me.C1ThemeController1.SetTheme(Me.rbFixedPercentComplete, "(default)")
        Me.rbFixedPercentComplete.UseVisualStyleBackColor = False
        '
        'rbFixedContractEarnings
        '
        Me.rbFixedContractEarnings.BackColor = System.Drawing.Color.Transparent
        Me.rbFixedContractEarnings.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.rbFixedContractEarnings.Location = New System.Drawing.Point(5, 173)
        Me.rbFixedContractEarnings.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.rbFixedContractEarnings.Name = "rbFixedContractEarnings"
        Me.rbFixedContractEarnings.Size = New System.Drawing.Size(187, 24)
        Me.rbFixedContractEarnings.TabIndex = 11
        Me.rbFixedContractEarnings.TabStop = True
        Me.rbFixedContractEarnings.Tag = "4"
        Me.rbFixedContractEarnings.Text = "Fixed contract earnings"
        Me.C1ThemeController1.SetTheme(Me.rbFixedContractEarnings, "(default)")
        Me.rbFixedContractEarnings.UseVisualStyleBackColor = False
        '
        'neCostPlusFee
        '
        Me.neCostPlusFee.AutoSize = False
        Me.neCostPlusFee.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.neCostPlusFee.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.neCostPlusFee.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.neCostPlusFee.CustomFormat = "C0"
        Me.neCostPlusFee.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.neCostPlusFee.EditFormat.CustomFormat = "C0"
        Me.neCostPlusFee.EditFormat.Inherit = CType(474, C1.Win.C1Input.FormatInfoInheritFlags)
        Me.neCostPlusFee.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.neCostPlusFee.GapHeight = 0
        Me.neCostPlusFee.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.neCostPlusFee.Location = New System.Drawing.Point(195, 33)
        Me.neCostPlusFee.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.neCostPlusFee.Name = "neCostPlusFee"
        Me.neCostPlusFee.Size = New System.Drawing.Size(115, 24)
        Me.neCostPlusFee.TabIndex = 2
        Me.neCostPlusFee.Tag = Nothing
        Me.neCostPlusFee.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.C1ThemeController1.SetTheme(Me.neCostPlusFee, "(default)")
        Me.neCostPlusFee.Value = New Decimal(New Integer() {1234567890, 0, 0, 0})
        Me.neCostPlusFee.VerticalAlign = C1.Win.C1Input.VerticalAlignEnum.Center
        Me.neCostPlusFee.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
        Me.neCostPlusFee.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'neCostPlusPercent
        '
        Me.neCostPlusPercent.AutoSize = False
        Me.neCostPlusPercent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.neCostPlusPercent.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.neCostPlusPercent.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.neCostPlusPercent.CustomFormat = "P2"
        Me.neCostPlusPercent.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.neCostPlusPercent.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.neCostPlusPercent.GapHeight = 0
        Me.neCostPlusPercent.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.neCostPlusPercent.Location = New System.Drawing.Point(227, 61)
        Me.neCostPlusPercent.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.neCostPlusPercent.Name = "neCostPlusPercent"
        Me.neCostPlusPercent.Size = New System.Drawing.Size(83, 24)
        Me.neCostPlusPercent.TabIndex = 4
        Me.neCostPlusPercent.Tag = Nothing
        Me.neCostPlusPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.C1ThemeController1.SetTheme(Me.neCostPlusPercent, "(default)")
        Me.neCostPlusPercent.Value = New Decimal(New Integer() {99999, 0, 0, 262144})
        Me.neCostPlusPercent.VerticalAlign = C1.Win.C1Input.VerticalAlignEnum.Center
        Me.neCostPlusPercent.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
        Me.neCostPlusPercent.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'neGuaranteedMaximumValue
        '
        Me.neGuaranteedMaximumValue.AutoSize = False
        Me.neGuaranteedMaximumValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.neGuaranteedMaximumValue.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.neGuaranteedMaximumValue.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.neGuaranteedMaximumValue.CustomFormat = "C0"
        Me.neGuaranteedMaximumValue.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.neGuaranteedMaximumValue.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.neGuaranteedMaximumValue.GapHeight = 0
        Me.neGuaranteedMaximumValue.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.neGuaranteedMaximumValue.Location = New System.Drawing.Point(195, 89)
        Me.neGuaranteedMaximumValue.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.neGuaranteedMaximumValue.Name = "neGuaranteedMaximumValue"
        Me.neGuaranteedMaximumValue.Size = New System.Drawing.Size(115, 24)
        Me.neGuaranteedMaximumValue.TabIndex = 6
        Me.neGuaranteedMaximumValue.Tag = Nothing
        Me.neGuaranteedMaximumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.C1ThemeController1.SetTheme(Me.neGuaranteedMaximumValue, "(default)")
        Me.neGuaranteedMaximumValue.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.neGuaranteedMaximumValue.VerticalAlign = C1.Win.C1Input.VerticalAlignEnum.Center
        Me.neGuaranteedMaximumValue.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
        Me.neGuaranteedMaximumValue.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'neSharedSavingsPercent
        '
        Me.neSharedSavingsPercent.AutoSize = False
        Me.neSharedSavingsPercent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.neSharedSavingsPercent.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.neSharedSavingsPercent.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.neSharedSavingsPercent.CustomFormat = "P2"
        Me.neSharedSavingsPercent.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.neSharedSavingsPercent.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.neSharedSavingsPercent.GapHeight = 0
        Me.neSharedSavingsPercent.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.neSharedSavingsPercent.Location = New System.Drawing.Point(227, 117)
        Me.neSharedSavingsPercent.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.neSharedSavingsPercent.Name = "neSharedSavingsPercent"
        Me.neSharedSavingsPercent.Size = New System.Drawing.Size(83, 24)
        Me.neSharedSavingsPercent.TabIndex = 8
        Me.neSharedSavingsPercent.Tag = Nothing
        Me.neSharedSavingsPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.C1ThemeController1.SetTheme(Me.neSharedSavingsPercent, "(default)")
        Me.neSharedSavingsPercent.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.neSharedSavingsPercent.VerticalAlign = C1.Win.C1Input.VerticalAlignEnum.Center
        Me.neSharedSavingsPercent.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
        Me.neSharedSavingsPercent.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'neFixedPercentageComplete
        '
        Me.neFixedPercentageComplete.AutoSize = False
        Me.neFixedPercentageComplete.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.neFixedPercentageComplete.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.neFixedPercentageComplete.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.neFixedPercentageComplete.CustomFormat = "P2"
        Me.neFixedPercentageComplete.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.neFixedPercentageComplete.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.neFixedPercentageComplete.GapHeight = 0
        Me.neFixedPercentageComplete.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.neFixedPercentageComplete.Location = New System.Drawing.Point(227, 145)
        Me.neFixedPercentageComplete.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.neFixedPercentageComplete.Name = "neFixedPercentageComplete"
        Me.neFixedPercentageComplete.Size = New System.Drawing.Size(83, 24)
        Me.neFixedPercentageComplete.TabIndex = 10
        Me.neFixedPercentageComplete.Tag = Nothing
        Me.neFixedPercentageComplete.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.C1ThemeController1.SetTheme(Me.neFixedPercentageComplete, "(default)")
        Me.neFixedPercentageComplete.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.neFixedPercentageComplete.VerticalAlign = C1.Win.C1Input.VerticalAlignEnum.Center
        Me.neFixedPercentageComplete.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
        Me.neFixedPercentageComplete.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'neFixedContractEarnings
        '
        Me.neFixedContractEarnings.AutoSize = False
        Me.neFixedContractEarnings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.neFixedContractEarnings.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.neFixedContractEarnings.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        Me.neFixedContractEarnings.CustomFormat = "C0"
        Me.neFixedContractEarnings.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.neFixedContractEarnings.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.neFixedContractEarnings.GapHeight = 0
        Me.neFixedContractEarnings.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.neFixedContractEarnings.Location = New System.Drawing.Point(195, 173)
        Me.neFixedContractEarnings.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.neFixedContractEarnings.Name = "neFixedContractEarnings"
        Me.neFixedContractEarnings.Size = New System.Drawing.Size(115, 24)
        Me.neFixedContractEarnings.TabIndex = 12
        Me.neFixedContractEarnings.Tag = Nothing
        Me.neFixedContractEarnings.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.C1ThemeController1.SetTheme(Me.neFixedContractEarnings, "(default)")
        Me.neFixedContractEarnings.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.neFixedContractEarnings.VerticalAlign = C1.Win.C1Input.VerticalAlignEnum.Center
        Me.neFixedContractEarnings.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.None
        Me.neFixedContractEarnings.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2010Blue
        '
        'ucCompletionCalculationMethod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.neFixedContractEarnings)
        Me.Controls.Add(Me.neFixedPercentageComplete)
        Me.Controls.Add(Me.neSharedSavingsPercent)
        Me.Controls.Add(Me.neGuaranteedMaximumValue)
        Me.Controls.Add(Me.neCostPlusPercent)
        Me.Controls.Add(Me.neCostPlusFee)
        Me.Controls.Add(Me.rbFixedContractEarnings)
        Me.Controls.Add(Me.rbFixedPercentComplete)
        Me.Controls.Add(Me.cbSharedSavings)
        Me.Controls.Add(Me.cbGuaranteedMaximum)
        Me.Controls.Add(Me.rbCostPlusPercent)
        Me.Controls.Add(Me.rbCostPlusFee)
        Me.Controls.Add(Me.rbCostToCost)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ucCompletionCalculationMethod"
        Me.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.Size = New System.Drawing.Size(315, 202)
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.neCostPlusFee, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.neCostPlusPercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.neGuaranteedMaximumValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.neSharedSavingsPercent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.neFixedPercentageComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.neFixedContractEarnings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rbCostToCost As RadioButton
    Friend WithEvents rbCostPlusFee As RadioButton
    Friend WithEvents rbCostPlusPercent As RadioButton
    Friend WithEvents cbGuaranteedMaximum As CheckBox
    Friend WithEvents cbSharedSavings As CheckBox
    Friend WithEvents rbFixedPercentComplete As RadioButton
    Friend WithEvents rbFixedContractEarnings As RadioButton
    Friend WithEvents neCostPlusFee As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents neCostPlusPercent As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents neGuaranteedMaximumValue As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents neSharedSavingsPercent As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents neFixedPercentageComplete As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents neFixedContractEarnings As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController
End Class
