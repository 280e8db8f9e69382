<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formPasswordOpenFile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formPasswordOpenFile))
        Me.C1InputPanel1 = New C1.Win.C1InputPanel.C1InputPanel()
        Me.InputLabel2 = New C1.Win.C1InputPanel.InputLabel()
        Me.InputLabel1 = New C1.Win.C1InputPanel.InputLabel()
        Me.password = New C1.Win.C1InputPanel.InputTextBox()
        Me.showPassword = New C1.Win.C1InputPanel.InputButton()
        Me.C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        Me.rtShowPasswords = New C1.Win.Ribbon.RibbonToggleButton()
        Me.Cancel = New C1.Win.Ribbon.RibbonButton()
        Me.Save = New C1.Win.Ribbon.RibbonButton()
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1InputPanel1
        '
        Me.C1InputPanel1.AutoSizeElement = CType((C1.Framework.AutoSizeElement.Width Or C1.Framework.AutoSizeElement.Height), C1.Framework.AutoSizeElement)
        Me.C1InputPanel1.DesignScaleFactor = 1.522982!
        Me.C1InputPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1InputPanel1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.C1InputPanel1.Items.Add(Me.InputLabel2)
        Me.C1InputPanel1.Items.Add(Me.InputLabel1)
        Me.C1InputPanel1.Items.Add(Me.password)
        Me.C1InputPanel1.Items.Add(Me.showPassword)
        Me.C1InputPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1InputPanel1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.C1InputPanel1.Name = "C1InputPanel1"
        Me.C1InputPanel1.Size = New System.Drawing.Size(556, 201)
        Me.C1InputPanel1.TabIndex = 0
        Me.C1ThemeController1.SetTheme(Me.C1InputPanel1, "(default)")
        Me.C1InputPanel1.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Custom
        '
        'InputLabel2
        '
        Me.InputLabel2.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.InputLabel2.Height = 38
        Me.InputLabel2.Name = "InputLabel2"
        Me.InputLabel2.Width = 66
        '
        'InputLabel1
        '
        Me.InputLabel1.Height = 32
        Me.InputLabel1.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.Far
        Me.InputLabel1.Name = "InputLabel1"
        Me.InputLabel1.Text = "Password"
        Me.InputLabel1.VerticalAlign = C1.Win.C1InputPanel.InputContentAlignment.Center
        Me.InputLabel1.Width = 80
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
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rtShowPasswords)
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 168)
        Me.C1StatusBar1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.C1StatusBar1.Name = "C1StatusBar1"
        Me.C1StatusBar1.RightPaneItems.Add(Me.Cancel)
        Me.C1StatusBar1.RightPaneItems.Add(Me.Save)
        Me.C1StatusBar1.Size = New System.Drawing.Size(556, 33)
        Me.C1StatusBar1.SizingGrip = False
        Me.C1ThemeController1.SetTheme(Me.C1StatusBar1, "(default)")
        '
        'rtShowPasswords
        '
        Me.rtShowPasswords.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rtShowPasswords.IconSet"), System.Drawing.Image)))
        Me.rtShowPasswords.Name = "rtShowPasswords"
        Me.rtShowPasswords.Text = "Show password"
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
        'formPasswordOpenFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(556, 201)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1StatusBar1)
        Me.Controls.Add(Me.C1InputPanel1)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.Name = "formPasswordOpenFile"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Password"
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        CType(Me.C1InputPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents C1InputPanel1 As C1.Win.C1InputPanel.C1InputPanel
    Friend WithEvents password As C1.Win.C1InputPanel.InputTextBox
    Friend WithEvents showPassword As C1.Win.C1InputPanel.InputButton
    Friend WithEvents InputLabel2 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents InputLabel1 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents C1StatusBar1 As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController
    Friend WithEvents rtShowPasswords As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents Cancel As C1.Win.Ribbon.RibbonButton
    Friend WithEvents Save As C1.Win.Ribbon.RibbonButton
End Class
