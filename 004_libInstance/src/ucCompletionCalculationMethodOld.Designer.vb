<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCompletionCalculationMethodOld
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCompletionCalculationMethodOld))
        Me.ipCompletionCalculationMethod = New C1.Win.C1InputPanel.C1InputPanel()
        Me.irbCostToCost = New C1.Win.C1InputPanel.InputRadioButton()
        Me.is0 = New C1.Win.C1InputPanel.InputSeparator()
        Me.irbCostPlusFee = New C1.Win.C1InputPanel.InputRadioButton()
        Me.inbCostPlusFee = New C1.Win.C1InputPanel.InputNumericBox()
        Me.irbCostPlusPercent = New C1.Win.C1InputPanel.InputRadioButton()
        Me.inbCostPlusPercent = New C1.Win.C1InputPanel.InputNumericBox()
        Me.icbGuaranteedMaximum = New C1.Win.C1InputPanel.InputCheckBox()
        Me.inbGuaranteedMaximumValue = New C1.Win.C1InputPanel.InputNumericBox()
        Me.ilSpacer = New C1.Win.C1InputPanel.InputLabel()
        Me.icbSharedSavings = New C1.Win.C1InputPanel.InputCheckBox()
        Me.inbSharedSavingsPercent = New C1.Win.C1InputPanel.InputNumericBox()
        Me.is1 = New C1.Win.C1InputPanel.InputSeparator()
        Me.irbFixedPercentComplete = New C1.Win.C1InputPanel.InputRadioButton()
        Me.inbFixedPercentageComplete = New C1.Win.C1InputPanel.InputNumericBox()
        Me.is2 = New C1.Win.C1InputPanel.InputSeparator()
        Me.irbFixedContractEarnings = New C1.Win.C1InputPanel.InputRadioButton()
        Me.inbFixedContractEarnings = New C1.Win.C1InputPanel.InputNumericBox()
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        CType(Me.ipCompletionCalculationMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ipCompletionCalculationMethod
        '
        Me.ipCompletionCalculationMethod.AutoSize = True
        Me.ipCompletionCalculationMethod.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.ipCompletionCalculationMethod.BorderThickness = 1
        Me.ipCompletionCalculationMethod.ChildSpacing = New System.Drawing.Size(4, 4)
        Me.ipCompletionCalculationMethod.DesignScaleFactor = 1.012821!
        Me.ipCompletionCalculationMethod.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ipCompletionCalculationMethod.Items.Add(Me.irbCostToCost)
        Me.ipCompletionCalculationMethod.Items.Add(Me.is0)
        Me.ipCompletionCalculationMethod.Items.Add(Me.irbCostPlusFee)
        Me.ipCompletionCalculationMethod.Items.Add(Me.inbCostPlusFee)
        Me.ipCompletionCalculationMethod.Items.Add(Me.irbCostPlusPercent)
        Me.ipCompletionCalculationMethod.Items.Add(Me.inbCostPlusPercent)
        Me.ipCompletionCalculationMethod.Items.Add(Me.icbGuaranteedMaximum)
        Me.ipCompletionCalculationMethod.Items.Add(Me.inbGuaranteedMaximumValue)
        Me.ipCompletionCalculationMethod.Items.Add(Me.ilSpacer)
        Me.ipCompletionCalculationMethod.Items.Add(Me.icbSharedSavings)
        Me.ipCompletionCalculationMethod.Items.Add(Me.inbSharedSavingsPercent)
        Me.ipCompletionCalculationMethod.Items.Add(Me.is1)
        Me.ipCompletionCalculationMethod.Items.Add(Me.irbFixedPercentComplete)
        Me.ipCompletionCalculationMethod.Items.Add(Me.inbFixedPercentageComplete)
        Me.ipCompletionCalculationMethod.Items.Add(Me.is2)
        Me.ipCompletionCalculationMethod.Items.Add(Me.irbFixedContractEarnings)
        Me.ipCompletionCalculationMethod.Items.Add(Me.inbFixedContractEarnings)
        Me.ipCompletionCalculationMethod.Location = New System.Drawing.Point(0, 0)
        Me.ipCompletionCalculationMethod.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ipCompletionCalculationMethod.Name = "ipCompletionCalculationMethod"
        Me.ipCompletionCalculationMethod.Padding = New System.Windows.Forms.Padding(4, 8, 4, 4)
        Me.ipCompletionCalculationMethod.Size = New System.Drawing.Size(297, 239)
        Me.ipCompletionCalculationMethod.TabIndex = 19
        Me.ipCompletionCalculationMethod.TabStop = False
        Me.C1ThemeController1.SetTheme(Me.ipCompletionCalculationMethod, "(default)")
        Me.ipCompletionCalculationMethod.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Custom
        '
        'irbCostToCost
        '
        Me.irbCostToCost.GroupName = "gCompletionCalculationMethod"
        Me.irbCostToCost.Name = "irbCostToCost"
        Me.irbCostToCost.Text = "Cost to Cost"
        Me.irbCostToCost.Width = 156
        '
        'is0
        '
        Me.is0.Name = "is0"
        Me.is0.Width = 268
        '
        'irbCostPlusFee
        '
        Me.irbCostPlusFee.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.irbCostPlusFee.GroupName = "gCompletionCalculationMethod"
        Me.irbCostPlusFee.Name = "irbCostPlusFee"
        Me.irbCostPlusFee.Text = "Cost plus fee"
        Me.irbCostPlusFee.Width = 156
        '
        'inbCostPlusFee
        '
        Me.inbCostPlusFee.CurrencySymbol = "$"
        Me.inbCostPlusFee.DecimalPlaces = 0
        Me.inbCostPlusFee.Format = "c"
        Me.inbCostPlusFee.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbCostPlusFee.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.inbCostPlusFee.Name = "inbCostPlusFee"
        Me.inbCostPlusFee.ShowSpinButtons = False
        Me.inbCostPlusFee.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbCostPlusFee.ToolTipText = resources.GetString("inbCostPlusFee.ToolTipText")
        Me.inbCostPlusFee.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbCostPlusFee.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        '
        'irbCostPlusPercent
        '
        Me.irbCostPlusPercent.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.irbCostPlusPercent.GroupName = "gCompletionCalculationMethod"
        Me.irbCostPlusPercent.Name = "irbCostPlusPercent"
        Me.irbCostPlusPercent.Text = "Cost plus percent"
        Me.irbCostPlusPercent.Width = 156
        '
        'inbCostPlusPercent
        '
        Me.inbCostPlusPercent.DecimalPlaces = 2
        Me.inbCostPlusPercent.Format = "p"
        Me.inbCostPlusPercent.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbCostPlusPercent.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.inbCostPlusPercent.Name = "inbCostPlusPercent"
        Me.inbCostPlusPercent.ShowSpinButtons = False
        Me.inbCostPlusPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbCostPlusPercent.ToolTipText = resources.GetString("inbCostPlusPercent.ToolTipText")
        Me.inbCostPlusPercent.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbCostPlusPercent.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        '
        'icbGuaranteedMaximum
        '
        Me.icbGuaranteedMaximum.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.icbGuaranteedMaximum.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Near
        Me.icbGuaranteedMaximum.Name = "icbGuaranteedMaximum"
        Me.icbGuaranteedMaximum.Text = "Guaranteed maximum"
        Me.icbGuaranteedMaximum.ToolTipText = resources.GetString("icbGuaranteedMaximum.ToolTipText")
        Me.icbGuaranteedMaximum.Width = 156
        '
        'inbGuaranteedMaximumValue
        '
        Me.inbGuaranteedMaximumValue.CurrencySymbol = "$"
        Me.inbGuaranteedMaximumValue.DecimalPlaces = 0
        Me.inbGuaranteedMaximumValue.Format = "c"
        Me.inbGuaranteedMaximumValue.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbGuaranteedMaximumValue.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.inbGuaranteedMaximumValue.Name = "inbGuaranteedMaximumValue"
        Me.inbGuaranteedMaximumValue.ShowSpinButtons = False
        Me.inbGuaranteedMaximumValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbGuaranteedMaximumValue.ToolTipText = resources.GetString("inbGuaranteedMaximumValue.ToolTipText")
        Me.inbGuaranteedMaximumValue.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbGuaranteedMaximumValue.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        '
        'ilSpacer
        '
        Me.ilSpacer.Name = "ilSpacer"
        Me.ilSpacer.Width = 32
        '
        'icbSharedSavings
        '
        Me.icbSharedSavings.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.icbSharedSavings.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Near
        Me.icbSharedSavings.Name = "icbSharedSavings"
        Me.icbSharedSavings.Text = "Shared savings"
        Me.icbSharedSavings.ToolTipText = resources.GetString("icbSharedSavings.ToolTipText")
        Me.icbSharedSavings.Width = 120
        '
        'inbSharedSavingsPercent
        '
        Me.inbSharedSavingsPercent.DecimalPlaces = 2
        Me.inbSharedSavingsPercent.Format = "p"
        Me.inbSharedSavingsPercent.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbSharedSavingsPercent.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.inbSharedSavingsPercent.Name = "inbSharedSavingsPercent"
        Me.inbSharedSavingsPercent.ShowSpinButtons = False
        Me.inbSharedSavingsPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbSharedSavingsPercent.ToolTipText = resources.GetString("inbSharedSavingsPercent.ToolTipText")
        Me.inbSharedSavingsPercent.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbSharedSavingsPercent.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        Me.inbSharedSavingsPercent.Width = -1
        '
        'is1
        '
        Me.is1.Name = "is1"
        Me.is1.Width = 268
        '
        'irbFixedPercentComplete
        '
        Me.irbFixedPercentComplete.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.irbFixedPercentComplete.GroupName = "gCompletionCalculationMethod"
        Me.irbFixedPercentComplete.Name = "irbFixedPercentComplete"
        Me.irbFixedPercentComplete.Text = "Fixed percent complete"
        Me.irbFixedPercentComplete.Width = 156
        '
        'inbFixedPercentageComplete
        '
        Me.inbFixedPercentageComplete.DecimalPlaces = 2
        Me.inbFixedPercentageComplete.Format = "p"
        Me.inbFixedPercentageComplete.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbFixedPercentageComplete.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.inbFixedPercentageComplete.Name = "inbFixedPercentageComplete"
        Me.inbFixedPercentageComplete.ShowSpinButtons = False
        Me.inbFixedPercentageComplete.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbFixedPercentageComplete.ToolTipText = resources.GetString("inbFixedPercentageComplete.ToolTipText")
        Me.inbFixedPercentageComplete.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbFixedPercentageComplete.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        '
        'is2
        '
        Me.is2.Name = "is2"
        Me.is2.Width = 268
        '
        'irbFixedContractEarnings
        '
        Me.irbFixedContractEarnings.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.irbFixedContractEarnings.GroupName = "gCompletionCalculationMethod"
        Me.irbFixedContractEarnings.Name = "irbFixedContractEarnings"
        Me.irbFixedContractEarnings.Text = "Fixed contract earnings"
        Me.irbFixedContractEarnings.Width = 156
        '
        'inbFixedContractEarnings
        '
        Me.inbFixedContractEarnings.CurrencySymbol = "$"
        Me.inbFixedContractEarnings.DecimalPlaces = 0
        Me.inbFixedContractEarnings.Format = "c"
        Me.inbFixedContractEarnings.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.inbFixedContractEarnings.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.inbFixedContractEarnings.Name = "inbFixedContractEarnings"
        Me.inbFixedContractEarnings.ShowSpinButtons = False
        Me.inbFixedContractEarnings.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.inbFixedContractEarnings.ToolTipText = resources.GetString("inbFixedContractEarnings.ToolTipText")
        Me.inbFixedContractEarnings.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.inbFixedContractEarnings.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        '
        'ucCompletionCalculationMethodOld
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.Controls.Add(Me.ipCompletionCalculationMethod)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ucCompletionCalculationMethodOld"
        Me.Size = New System.Drawing.Size(299, 241)
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.ipCompletionCalculationMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ipCompletionCalculationMethod As C1.Win.C1InputPanel.C1InputPanel
    Friend WithEvents irbCostToCost As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents is0 As C1.Win.C1InputPanel.InputSeparator
    Friend WithEvents irbCostPlusFee As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents inbCostPlusFee As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents irbCostPlusPercent As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents inbCostPlusPercent As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents icbGuaranteedMaximum As C1.Win.C1InputPanel.InputCheckBox
    Friend WithEvents inbGuaranteedMaximumValue As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents ilSpacer As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbSharedSavings As C1.Win.C1InputPanel.InputCheckBox
    Friend WithEvents inbSharedSavingsPercent As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents is1 As C1.Win.C1InputPanel.InputSeparator
    Friend WithEvents irbFixedPercentComplete As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents inbFixedPercentageComplete As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents is2 As C1.Win.C1InputPanel.InputSeparator
    Friend WithEvents irbFixedContractEarnings As C1.Win.C1InputPanel.InputRadioButton
    Friend WithEvents inbFixedContractEarnings As C1.Win.C1InputPanel.InputNumericBox
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController
End Class
