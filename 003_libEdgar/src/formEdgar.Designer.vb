<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formEdgar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formEdgar))
        Me.C1InputPanel1 = New C1.Win.C1InputPanel.C1InputPanel()
        Me.InputGroupHeader1 = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.InputLabel2 = New C1.Win.C1InputPanel.InputLabel()
        Me.icbYear = New C1.Win.C1InputPanel.InputComboBox()
        Me.InputLabel1 = New C1.Win.C1InputPanel.InputLabel()
        Me.icbQuarter = New C1.Win.C1InputPanel.InputComboBox()
        Me.ioQuarter1 = New C1.Win.C1InputPanel.InputOption()
        Me.ioQuarter2 = New C1.Win.C1InputPanel.InputOption()
        Me.ioQuarter3 = New C1.Win.C1InputPanel.InputOption()
        Me.ioQuarter4 = New C1.Win.C1InputPanel.InputOption()
        Me.InputGroupHeader2 = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.InputLabel4 = New C1.Win.C1InputPanel.InputLabel()
        Me.itbSearchText = New C1.Win.C1InputPanel.InputTextBox()
        Me.InputLabel3 = New C1.Win.C1InputPanel.InputLabel()
        Me.icbCompanyName = New C1.Win.C1InputPanel.InputComboBox()
        Me.InputOption1 = New C1.Win.C1InputPanel.InputOption()
        Me.InputOption2 = New C1.Win.C1InputPanel.InputOption()
        Me.InputLabel6 = New C1.Win.C1InputPanel.InputLabel()
        Me.icbForm = New C1.Win.C1InputPanel.InputComboBox()
        Me.C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        Me.rpbStatus = New C1.Win.Ribbon.RibbonProgressBar()
        Me.rlStatus = New C1.Win.Ribbon.RibbonLabel()
        Me.rbLoad = New C1.Win.Ribbon.RibbonButton()
        Me.rbCancel = New C1.Win.Ribbon.RibbonButton()
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1InputPanel1
        '
        Me.C1InputPanel1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1InputPanel1.DesignScaleFactor = 1.520057!
        Me.C1InputPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1InputPanel1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.C1InputPanel1.Items.Add(Me.InputGroupHeader1)
        Me.C1InputPanel1.Items.Add(Me.InputLabel2)
        Me.C1InputPanel1.Items.Add(Me.icbYear)
        Me.C1InputPanel1.Items.Add(Me.InputLabel1)
        Me.C1InputPanel1.Items.Add(Me.icbQuarter)
        Me.C1InputPanel1.Items.Add(Me.InputGroupHeader2)
        Me.C1InputPanel1.Items.Add(Me.InputLabel4)
        Me.C1InputPanel1.Items.Add(Me.itbSearchText)
        Me.C1InputPanel1.Items.Add(Me.InputLabel3)
        Me.C1InputPanel1.Items.Add(Me.icbCompanyName)
        Me.C1InputPanel1.Items.Add(Me.InputLabel6)
        Me.C1InputPanel1.Items.Add(Me.icbForm)
        Me.C1InputPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1InputPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.C1InputPanel1.Name = "C1InputPanel1"
        Me.C1InputPanel1.Size = New System.Drawing.Size(582, 371)
        Me.C1InputPanel1.TabIndex = 0
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel1, "(default)")
        Me.C1InputPanel1.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Office2007
        '
        'InputGroupHeader1
        '
        Me.InputGroupHeader1.Name = "InputGroupHeader1"
        Me.InputGroupHeader1.Text = "Period"
        '
        'InputLabel2
        '
        Me.InputLabel2.Name = "InputLabel2"
        Me.InputLabel2.Text = "Year"
        Me.InputLabel2.Width = 80
        '
        'icbYear
        '
        Me.icbYear.DropDownStyle = C1.Win.C1InputPanel.InputComboBoxStyle.DropDownList
        Me.icbYear.Name = "icbYear"
        '
        'InputLabel1
        '
        Me.InputLabel1.Name = "InputLabel1"
        Me.InputLabel1.Text = "Quarter"
        Me.InputLabel1.Width = 80
        '
        'icbQuarter
        '
        Me.icbQuarter.DropDownStyle = C1.Win.C1InputPanel.InputComboBoxStyle.DropDownList
        Me.icbQuarter.Items.Add(Me.ioQuarter1)
        Me.icbQuarter.Items.Add(Me.ioQuarter2)
        Me.icbQuarter.Items.Add(Me.ioQuarter3)
        Me.icbQuarter.Items.Add(Me.ioQuarter4)
        Me.icbQuarter.Name = "icbQuarter"
        '
        'ioQuarter1
        '
        Me.ioQuarter1.Name = "ioQuarter1"
        Me.ioQuarter1.Tag = "QTR1"
        Me.ioQuarter1.Text = "Quarter 1"
        '
        'ioQuarter2
        '
        Me.ioQuarter2.Name = "ioQuarter2"
        Me.ioQuarter2.Tag = "QTR2"
        Me.ioQuarter2.Text = "Quarter 2"
        '
        'ioQuarter3
        '
        Me.ioQuarter3.Name = "ioQuarter3"
        Me.ioQuarter3.Tag = "QTR3"
        Me.ioQuarter3.Text = "Quarter 3"
        '
        'ioQuarter4
        '
        Me.ioQuarter4.Name = "ioQuarter4"
        Me.ioQuarter4.Tag = "QTR4"
        Me.ioQuarter4.Text = "Quarter 4"
        '
        'InputGroupHeader2
        '
        Me.InputGroupHeader2.Name = "InputGroupHeader2"
        Me.InputGroupHeader2.Text = "Entity"
        '
        'InputLabel4
        '
        Me.InputLabel4.Name = "InputLabel4"
        Me.InputLabel4.Text = "Search text"
        Me.InputLabel4.Width = 80
        '
        'itbSearchText
        '
        Me.itbSearchText.Name = "itbSearchText"
        Me.itbSearchText.Width = 132
        '
        'InputLabel3
        '
        Me.InputLabel3.Name = "InputLabel3"
        Me.InputLabel3.Text = "Company"
        Me.InputLabel3.Width = 80
        '
        'icbCompanyName
        '
        Me.icbCompanyName.DropDownStyle = C1.Win.C1InputPanel.InputComboBoxStyle.DropDownList
        Me.icbCompanyName.Enabled = False
        Me.icbCompanyName.Items.Add(Me.InputOption1)
        Me.icbCompanyName.Items.Add(Me.InputOption2)
        Me.icbCompanyName.Name = "icbCompanyName"
        Me.icbCompanyName.Width = 264
        '
        'InputOption1
        '
        Me.InputOption1.Name = "InputOption1"
        Me.InputOption1.Text = "My & Option"
        '
        'InputOption2
        '
        Me.InputOption2.Name = "InputOption2"
        Me.InputOption2.Text = "Option"
        '
        'InputLabel6
        '
        Me.InputLabel6.Name = "InputLabel6"
        Me.InputLabel6.Text = "Report"
        Me.InputLabel6.Width = 80
        '
        'icbForm
        '
        Me.icbForm.DropDownStyle = C1.Win.C1InputPanel.InputComboBoxStyle.DropDownList
        Me.icbForm.Enabled = False
        Me.icbForm.Name = "icbForm"
        Me.icbForm.Width = 132
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rpbStatus)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rlStatus)
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 338)
        Me.C1StatusBar1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.C1StatusBar1.Name = "C1StatusBar1"
        Me.C1StatusBar1.RightPaneItems.Add(Me.rbLoad)
        Me.C1StatusBar1.RightPaneItems.Add(Me.rbCancel)
        Me.C1StatusBar1.Size = New System.Drawing.Size(582, 33)
        Me.C1ThemeController1.SetTheme(Me.C1StatusBar1, "(default)")
        '
        'rpbStatus
        '
        Me.rpbStatus.Name = "rpbStatus"
        Me.rpbStatus.Width = 55
        '
        'rlStatus
        '
        Me.rlStatus.Name = "rlStatus"
        Me.rlStatus.Text = "Status"
        '
        'rbLoad
        '
        Me.rbLoad.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbLoad.IconSet"), System.Drawing.Image)))
        Me.rbLoad.Name = "rbLoad"
        Me.rbLoad.Text = "Load"
        '
        'rbCancel
        '
        Me.rbCancel.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbCancel.IconSet"), System.Drawing.Image)))
        Me.rbCancel.Name = "rbCancel"
        Me.rbCancel.Text = "Cancel"
        '
        'formEdgar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 371)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1StatusBar1)
        Me.Controls.Add(Me.C1InputPanel1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "formEdgar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Get EDGAR form"
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents C1InputPanel1 As C1.Win.C1InputPanel.C1InputPanel
    Friend WithEvents C1StatusBar1 As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents InputLabel2 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbYear As C1.Win.C1InputPanel.InputComboBox
    Friend WithEvents InputLabel1 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbQuarter As C1.Win.C1InputPanel.InputComboBox
    Friend WithEvents ioQuarter1 As C1.Win.C1InputPanel.InputOption
    Friend WithEvents ioQuarter2 As C1.Win.C1InputPanel.InputOption
    Friend WithEvents ioQuarter3 As C1.Win.C1InputPanel.InputOption
    Friend WithEvents ioQuarter4 As C1.Win.C1InputPanel.InputOption
    Friend WithEvents rpbStatus As C1.Win.Ribbon.RibbonProgressBar
    Friend WithEvents rlStatus As C1.Win.Ribbon.RibbonLabel
    Friend WithEvents rbCancel As C1.Win.Ribbon.RibbonButton
    Friend WithEvents InputGroupHeader1 As C1.Win.C1InputPanel.InputGroupHeader
    Friend WithEvents InputGroupHeader2 As C1.Win.C1InputPanel.InputGroupHeader
    Friend WithEvents InputLabel3 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbCompanyName As C1.Win.C1InputPanel.InputComboBox
    Friend WithEvents rbLoad As C1.Win.Ribbon.RibbonButton
    Friend WithEvents InputLabel6 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbForm As C1.Win.C1InputPanel.InputComboBox
    Friend WithEvents InputLabel4 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbSearchText As C1.Win.C1InputPanel.InputTextBox
    Friend WithEvents InputOption1 As C1.Win.C1InputPanel.InputOption
    Friend WithEvents InputOption2 As C1.Win.C1InputPanel.InputOption
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController

End Class
