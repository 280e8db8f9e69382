<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class form_securityPasswordNew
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(form_securityPasswordNew))
        Me.C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        Me.rtShowPasswords = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonLabel1 = New C1.Win.Ribbon.RibbonLabel()
        Me.rmGeneratePassword = New C1.Win.Ribbon.RibbonMenu()
        Me.rbGenerateStrangePassword = New C1.Win.Ribbon.RibbonButton()
        Me.rbGenerateMemorablePassword = New C1.Win.Ribbon.RibbonButton()
        Me.Cancel = New C1.Win.Ribbon.RibbonButton()
        Me.Save = New C1.Win.Ribbon.RibbonButton()
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        Me.C1InputPanel1 = New C1.Win.C1InputPanel.C1InputPanel()
        Me.InputLabel2 = New C1.Win.C1InputPanel.InputLabel()
        Me.InputLabel4 = New C1.Win.C1InputPanel.InputLabel()
        Me.useInternalPassword = New C1.Win.C1InputPanel.InputCheckBox()
        Me.InputLabel1 = New C1.Win.C1InputPanel.InputLabel()
        Me.password = New C1.Win.C1InputPanel.InputTextBox()
        Me.showPassword = New C1.Win.C1InputPanel.InputButton()
        Me.InputLabel3 = New C1.Win.C1InputPanel.InputLabel()
        Me.retypePassword = New C1.Win.C1InputPanel.InputTextBox()
        Me.showRetypePassword = New C1.Win.C1InputPanel.InputButton()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rtShowPasswords)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.RibbonLabel1)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rmGeneratePassword)
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 202)
        Me.C1StatusBar1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.C1StatusBar1.Name = "C1StatusBar1"
        Me.C1StatusBar1.RightPaneItems.Add(Me.Cancel)
        Me.C1StatusBar1.RightPaneItems.Add(Me.Save)
        Me.C1StatusBar1.Size = New System.Drawing.Size(594, 33)
        Me.C1StatusBar1.SizingGrip = False
        Me.C1ThemeController1.SetTheme(Me.C1StatusBar1, "(default)")
        '
        'rtShowPasswords
        '
        Me.rtShowPasswords.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtShowPasswords.IconSet"), System.Drawing.Image)))
        Me.rtShowPasswords.Name = "rtShowPasswords"
        Me.rtShowPasswords.Text = "Show password"
        '
        'RibbonLabel1
        '
        Me.RibbonLabel1.Name = "RibbonLabel1"
        Me.RibbonLabel1.Text = "        "
        '
        'rmGeneratePassword
        '
        Me.rmGeneratePassword.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rmGeneratePassword.IconSet"), System.Drawing.Image)))
        Me.rmGeneratePassword.Items.Add(Me.rbGenerateStrangePassword)
        Me.rmGeneratePassword.Items.Add(Me.rbGenerateMemorablePassword)
        Me.rmGeneratePassword.Name = "rmGeneratePassword"
        Me.rmGeneratePassword.Text = "Generate password"
        '
        'rbGenerateStrangePassword
        '
        Me.rbGenerateStrangePassword.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbGenerateStrangePassword.IconSet"), System.Drawing.Image)))
        Me.rbGenerateStrangePassword.Name = "rbGenerateStrangePassword"
        Me.rbGenerateStrangePassword.Text = """Strange"" password (best)"
        '
        'rbGenerateMemorablePassword
        '
        Me.rbGenerateMemorablePassword.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbGenerateMemorablePassword.IconSet"), System.Drawing.Image)))
        Me.rbGenerateMemorablePassword.Name = "rbGenerateMemorablePassword"
        Me.rbGenerateMemorablePassword.Text = """Memorable"" password (not best)"
        '
        'Cancel
        '
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'Save
        '
        Me.Save.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("Save.IconSet"), System.Drawing.Image)))
        Me.Save.Name = "Save"
        Me.Save.Text = "OK"
        '
        'C1ThemeController1
        '
        Me.C1ThemeController1.Theme = "Office2010Blue"
        '
        'C1InputPanel1
        '
        Me.C1InputPanel1.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.C1InputPanel1.DesignScaleFactor = 1.521019!
        Me.C1InputPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1InputPanel1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.C1InputPanel1.Items.Add(Me.InputLabel2)
        Me.C1InputPanel1.Items.Add(Me.InputLabel4)
        Me.C1InputPanel1.Items.Add(Me.useInternalPassword)
        Me.C1InputPanel1.Items.Add(Me.InputLabel1)
        Me.C1InputPanel1.Items.Add(Me.password)
        Me.C1InputPanel1.Items.Add(Me.showPassword)
        Me.C1InputPanel1.Items.Add(Me.InputLabel3)
        Me.C1InputPanel1.Items.Add(Me.retypePassword)
        Me.C1InputPanel1.Items.Add(Me.showRetypePassword)
        Me.C1InputPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1InputPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.C1InputPanel1.Name = "C1InputPanel1"
        Me.C1InputPanel1.Size = New System.Drawing.Size(594, 202)
        Me.C1InputPanel1.TabIndex = 3
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel1, "(default)")
        Me.C1InputPanel1.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Custom
        '
        'InputLabel2
        '
        Me.InputLabel2.Break = C1.Win.C1InputPanel.BreakType.ElementOnly
        Me.InputLabel2.Height = 14
        Me.InputLabel2.Name = "InputLabel2"
        Me.InputLabel2.Width = 66
        '
        'InputLabel4
        '
        Me.InputLabel4.Name = "InputLabel4"
        Me.InputLabel4.Width = 104
        '
        'useInternalPassword
        '
        Me.useInternalPassword.Height = 28
        Me.useInternalPassword.Name = "useInternalPassword"
        Me.useInternalPassword.Text = "Use internal password"
        Me.useInternalPassword.Width = 232
        '
        'InputLabel1
        '
        Me.InputLabel1.Height = 32
        Me.InputLabel1.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.InputLabel1.Name = "InputLabel1"
        Me.InputLabel1.Text = "Password"
        Me.InputLabel1.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        Me.InputLabel1.Width = 104
        '
        'password
        '
        Me.password.Break = C1.Win.C1InputPanel.BreakType.None
        Me.password.ElementHeight = 26
        Me.password.Height = 32
        Me.password.Name = "password"
        Me.password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.password.UseSystemPasswordChar = True
        Me.password.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        Me.password.Width = 207
        '
        'showPassword
        '
        Me.showPassword.Image = CType(resources.GetObject("showPassword.Image"), System.Drawing.Image)
        Me.showPassword.Name = "showPassword"
        Me.showPassword.TabStop = False
        '
        'InputLabel3
        '
        Me.InputLabel3.Height = 32
        Me.InputLabel3.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.InputLabel3.Name = "InputLabel3"
        Me.InputLabel3.Text = "Retype password"
        Me.InputLabel3.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        Me.InputLabel3.Width = 104
        '
        'retypePassword
        '
        Me.retypePassword.Break = C1.Win.C1InputPanel.BreakType.None
        Me.retypePassword.ElementHeight = 26
        Me.retypePassword.Height = 32
        Me.retypePassword.Name = "retypePassword"
        Me.retypePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.retypePassword.UseSystemPasswordChar = True
        Me.retypePassword.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        Me.retypePassword.Width = 207
        '
        'showRetypePassword
        '
        Me.showRetypePassword.Image = CType(resources.GetObject("showRetypePassword.Image"), System.Drawing.Image)
        Me.showRetypePassword.Name = "showRetypePassword"
        Me.showRetypePassword.TabStop = False
        '
        'form_securityPasswordNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 235)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1InputPanel1)
        Me.Controls.Add(Me.C1StatusBar1)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "form_securityPasswordNew"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New password"
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents C1StatusBar1 As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents Cancel As C1.Win.Ribbon.RibbonButton
    Friend WithEvents Save As C1.Win.Ribbon.RibbonButton
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController
    Friend WithEvents C1InputPanel1 As C1.Win.C1InputPanel.C1InputPanel
    Friend WithEvents InputLabel2 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents InputLabel1 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents password As C1.Win.C1InputPanel.InputTextBox
    Friend WithEvents showPassword As C1.Win.C1InputPanel.InputButton
    Friend WithEvents InputLabel3 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents retypePassword As C1.Win.C1InputPanel.InputTextBox
    Friend WithEvents showRetypePassword As C1.Win.C1InputPanel.InputButton
    Friend WithEvents InputLabel4 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents useInternalPassword As C1.Win.C1InputPanel.InputCheckBox
    Friend WithEvents RibbonLabel1 As C1.Win.Ribbon.RibbonLabel
    Friend WithEvents rtShowPasswords As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents rmGeneratePassword As C1.Win.Ribbon.RibbonMenu
    Friend WithEvents rbGenerateStrangePassword As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbGenerateMemorablePassword As C1.Win.Ribbon.RibbonButton
End Class
