<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formToolTips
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formToolTips))
        Me.sttAction = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.ip = New C1.Win.C1InputPanel.C1InputPanel()
        Me.ighInfo = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.icbInfoActive = New C1.Win.C1InputPanel.InputCheckBox()
        Me.ilInfoAutomaticDelay = New C1.Win.C1InputPanel.InputLabel()
        Me.ilInfoAutomaticDelayShort = New C1.Win.C1InputPanel.InputLabel()
        Me.itbInfoAutomaticDelay = New C1.Win.C1InputPanel.InputTrackBar()
        Me.ilInfoAutomaticDelayLong = New C1.Win.C1InputPanel.InputLabel()
        Me.InputLabel5 = New C1.Win.C1InputPanel.InputLabel()
        Me.ilInfoAutoPopDelayShort = New C1.Win.C1InputPanel.InputLabel()
        Me.itbInfoAutoPopDelay = New C1.Win.C1InputPanel.InputTrackBar()
        Me.ilInfoAutoPopDelayLong = New C1.Win.C1InputPanel.InputLabel()
        Me.ighAction = New C1.Win.C1InputPanel.InputGroupHeader()
        Me.icbActionActive = New C1.Win.C1InputPanel.InputCheckBox()
        Me.InputLabel1 = New C1.Win.C1InputPanel.InputLabel()
        Me.ilActionAutomaticDelayShort = New C1.Win.C1InputPanel.InputLabel()
        Me.itbActionAutomaticDelay = New C1.Win.C1InputPanel.InputTrackBar()
        Me.ilActionAutomaticDelayLong = New C1.Win.C1InputPanel.InputLabel()
        Me.InputLabel10 = New C1.Win.C1InputPanel.InputLabel()
        Me.ilActionAutoPopDelayShort = New C1.Win.C1InputPanel.InputLabel()
        Me.itbActionAutoPopDelay = New C1.Win.C1InputPanel.InputTrackBar()
        Me.ilActionAutoPopDelayLong = New C1.Win.C1InputPanel.InputLabel()
        Me.tc = New C1.Win.C1Themes.C1ThemeController()
        Me.sttInfo = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        Me.rbUndo = New C1.Win.Ribbon.RibbonButton()
        Me.rbOk = New C1.Win.Ribbon.RibbonButton()
        Me.rbCancel = New C1.Win.Ribbon.RibbonButton()
        CType(Me.ip, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sttAction
        '
        Me.sttAction.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.sttAction.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.tc.SetTheme(Me.sttAction, "(default)")
        '
        'ip
        '
        Me.ip.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.ip.DesignScaleFactor = 1.519231!
        Me.ip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ip.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ip.Items.Add(Me.ighInfo)
        Me.ip.Items.Add(Me.icbInfoActive)
        Me.ip.Items.Add(Me.ilInfoAutomaticDelay)
        Me.ip.Items.Add(Me.ilInfoAutomaticDelayShort)
        Me.ip.Items.Add(Me.itbInfoAutomaticDelay)
        Me.ip.Items.Add(Me.ilInfoAutomaticDelayLong)
        Me.ip.Items.Add(Me.InputLabel5)
        Me.ip.Items.Add(Me.ilInfoAutoPopDelayShort)
        Me.ip.Items.Add(Me.itbInfoAutoPopDelay)
        Me.ip.Items.Add(Me.ilInfoAutoPopDelayLong)
        Me.ip.Items.Add(Me.ighAction)
        Me.ip.Items.Add(Me.icbActionActive)
        Me.ip.Items.Add(Me.InputLabel1)
        Me.ip.Items.Add(Me.ilActionAutomaticDelayShort)
        Me.ip.Items.Add(Me.itbActionAutomaticDelay)
        Me.ip.Items.Add(Me.ilActionAutomaticDelayLong)
        Me.ip.Items.Add(Me.InputLabel10)
        Me.ip.Items.Add(Me.ilActionAutoPopDelayShort)
        Me.ip.Items.Add(Me.itbActionAutoPopDelay)
        Me.ip.Items.Add(Me.ilActionAutoPopDelayLong)
        Me.ip.Location = New System.Drawing.Point(0, 0)
        Me.ip.Name = "ip"
        Me.ip.Size = New System.Drawing.Size(789, 389)
        Me.ip.TabIndex = 1
        Me.tc.SetTheme(Me.ip, "(default)")
        Me.ip.ToolTipSettings.Active = False
        Me.ip.VisualStyle = C1.Win.C1InputPanel.VisualStyle.Custom
        '
        'ighInfo
        '
        Me.ighInfo.Name = "ighInfo"
        Me.ighInfo.Text = "Info"
        '
        'icbInfoActive
        '
        Me.icbInfoActive.CheckAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.icbInfoActive.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleRight
        Me.icbInfoActive.Name = "icbInfoActive"
        Me.icbInfoActive.Text = "Active"
        Me.icbInfoActive.ToolTipText = resources.GetString("icbInfoActive.ToolTipText")
        Me.icbInfoActive.Width = 100
        '
        'ilInfoAutomaticDelay
        '
        Me.ilInfoAutomaticDelay.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleLeft
        Me.ilInfoAutomaticDelay.Name = "ilInfoAutomaticDelay"
        Me.ilInfoAutomaticDelay.Text = "Popup delay"
        Me.ilInfoAutomaticDelay.ToolTipText = resources.GetString("ilInfoAutomaticDelay.ToolTipText")
        Me.ilInfoAutomaticDelay.Width = 100
        '
        'ilInfoAutomaticDelayShort
        '
        Me.ilInfoAutomaticDelayShort.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleCenter
        Me.ilInfoAutomaticDelayShort.Name = "ilInfoAutomaticDelayShort"
        Me.ilInfoAutomaticDelayShort.Text = "Short"
        Me.ilInfoAutomaticDelayShort.Width = 64
        '
        'itbInfoAutomaticDelay
        '
        Me.itbInfoAutomaticDelay.Break = C1.Win.C1InputPanel.BreakType.None
        Me.itbInfoAutomaticDelay.Maximum = 10000
        Me.itbInfoAutomaticDelay.Name = "itbInfoAutomaticDelay"
        Me.itbInfoAutomaticDelay.TickFrequency = 1000
        Me.itbInfoAutomaticDelay.ToolTipText = "itbInfoAutomaticDelay"
        Me.itbInfoAutomaticDelay.Width = 254
        '
        'ilInfoAutomaticDelayLong
        '
        Me.ilInfoAutomaticDelayLong.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.ilInfoAutomaticDelayLong.Name = "ilInfoAutomaticDelayLong"
        Me.ilInfoAutomaticDelayLong.Text = "Long"
        '
        'InputLabel5
        '
        Me.InputLabel5.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleLeft
        Me.InputLabel5.Name = "InputLabel5"
        Me.InputLabel5.Text = "Display time"
        Me.InputLabel5.Width = 100
        '
        'ilInfoAutoPopDelayShort
        '
        Me.ilInfoAutoPopDelayShort.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleCenter
        Me.ilInfoAutoPopDelayShort.Name = "ilInfoAutoPopDelayShort"
        Me.ilInfoAutoPopDelayShort.Text = "Short"
        Me.ilInfoAutoPopDelayShort.Width = 64
        '
        'itbInfoAutoPopDelay
        '
        Me.itbInfoAutoPopDelay.Break = C1.Win.C1InputPanel.BreakType.None
        Me.itbInfoAutoPopDelay.Maximum = 10000
        Me.itbInfoAutoPopDelay.Name = "itbInfoAutoPopDelay"
        Me.itbInfoAutoPopDelay.TickFrequency = 1000
        Me.itbInfoAutoPopDelay.ToolTipText = "itbInfoAutoPopDelay"
        Me.itbInfoAutoPopDelay.Width = 254
        '
        'ilInfoAutoPopDelayLong
        '
        Me.ilInfoAutoPopDelayLong.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.ilInfoAutoPopDelayLong.Name = "ilInfoAutoPopDelayLong"
        Me.ilInfoAutoPopDelayLong.Text = "Long"
        '
        'ighAction
        '
        Me.ighAction.Name = "ighAction"
        Me.ighAction.Text = "Action"
        '
        'icbActionActive
        '
        Me.icbActionActive.CheckAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.icbActionActive.Name = "icbActionActive"
        Me.icbActionActive.Text = "Active"
        '
        'InputLabel1
        '
        Me.InputLabel1.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleLeft
        Me.InputLabel1.Name = "InputLabel1"
        Me.InputLabel1.Text = "Popup delay"
        Me.InputLabel1.Width = 100
        '
        'ilActionAutomaticDelayShort
        '
        Me.ilActionAutomaticDelayShort.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleCenter
        Me.ilActionAutomaticDelayShort.Name = "ilActionAutomaticDelayShort"
        Me.ilActionAutomaticDelayShort.Text = "Short"
        Me.ilActionAutomaticDelayShort.Width = 64
        '
        'itbActionAutomaticDelay
        '
        Me.itbActionAutomaticDelay.Break = C1.Win.C1InputPanel.BreakType.None
        Me.itbActionAutomaticDelay.Maximum = 10000
        Me.itbActionAutomaticDelay.Name = "itbActionAutomaticDelay"
        Me.itbActionAutomaticDelay.TickFrequency = 1000
        Me.itbActionAutomaticDelay.ToolTipText = "itbInfoAutomaticDelay"
        Me.itbActionAutomaticDelay.Width = 254
        '
        'ilActionAutomaticDelayLong
        '
        Me.ilActionAutomaticDelayLong.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.ilActionAutomaticDelayLong.Name = "ilActionAutomaticDelayLong"
        Me.ilActionAutomaticDelayLong.Text = "Long"
        '
        'InputLabel10
        '
        Me.InputLabel10.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleLeft
        Me.InputLabel10.Name = "InputLabel10"
        Me.InputLabel10.Text = "Display time"
        Me.InputLabel10.Width = 100
        '
        'ilActionAutoPopDelayShort
        '
        Me.ilActionAutoPopDelayShort.HorizontalAlign = C1.Win.C1InputPanel.InputContentAlignment.MiddleCenter
        Me.ilActionAutoPopDelayShort.Name = "ilActionAutoPopDelayShort"
        Me.ilActionAutoPopDelayShort.Text = "Short"
        Me.ilActionAutoPopDelayShort.Width = 64
        '
        'itbActionAutoPopDelay
        '
        Me.itbActionAutoPopDelay.Break = C1.Win.C1InputPanel.BreakType.None
        Me.itbActionAutoPopDelay.Maximum = 10000
        Me.itbActionAutoPopDelay.Name = "itbActionAutoPopDelay"
        Me.itbActionAutoPopDelay.TickFrequency = 1000
        Me.itbActionAutoPopDelay.ToolTipText = "itbInfoAutoPopDelay"
        Me.itbActionAutoPopDelay.Width = 254
        '
        'ilActionAutoPopDelayLong
        '
        Me.ilActionAutoPopDelayLong.Break = C1.Win.C1InputPanel.BreakType.Row
        Me.ilActionAutoPopDelayLong.Name = "ilActionAutoPopDelayLong"
        Me.ilActionAutoPopDelayLong.Text = "Long"
        '
        'sttInfo
        '
        Me.sttInfo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.sttInfo.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        Me.tc.SetTheme(Me.sttInfo, "(default)")
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.LeftPaneItems.Add(Me.rbUndo)
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 356)
        Me.C1StatusBar1.Name = "C1StatusBar1"
        Me.C1StatusBar1.RightPaneItems.Add(Me.rbOk)
        Me.C1StatusBar1.RightPaneItems.Add(Me.rbCancel)
        Me.C1StatusBar1.Size = New System.Drawing.Size(789, 33)
        Me.tc.SetTheme(Me.C1StatusBar1, "(default)")
        Me.C1StatusBar1.ToolTipSettings.BackgroundGradient = C1.Win.Ribbon.ToolTipGradient.None
        Me.C1StatusBar1.ToolTipSettings.Border = True
        Me.C1StatusBar1.ToolTipSettings.Shadow = False
        '
        'rbUndo
        '
        Me.rbUndo.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbUndo.IconSet"), System.Drawing.Image)))
        Me.rbUndo.Name = "rbUndo"
        Me.rbUndo.Text = "Undo"
        Me.rbUndo.ToolTip = "Undo"
        '
        'rbOk
        '
        Me.rbOk.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbOk.IconSet"), System.Drawing.Image)))
        Me.rbOk.Name = "rbOk"
        Me.rbOk.Text = "OK"
        Me.rbOk.ToolTip = "OK"
        '
        'rbCancel
        '
        Me.rbCancel.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbCancel.IconSet"), System.Drawing.Image)))
        Me.rbCancel.Name = "rbCancel"
        Me.rbCancel.Text = "Cancel"
        Me.rbCancel.ToolTip = "Cancel"
        '
        'formToolTips
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(789, 389)
        Me.ControlBox = False
        Me.Controls.Add(Me.C1StatusBar1)
        Me.Controls.Add(Me.ip)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.Name = "formToolTips"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tooltip Options"
        Me.tc.SetTheme(Me, "(default)")
        CType(Me.ip, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tc As C1.Win.C1Themes.C1ThemeController
    Friend WithEvents ip As C1.Win.C1InputPanel.C1InputPanel
    Friend WithEvents ighInfo As C1.Win.C1InputPanel.InputGroupHeader
    Friend WithEvents ilInfoAutomaticDelay As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents ilInfoAutomaticDelayShort As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbInfoAutomaticDelay As C1.Win.C1InputPanel.InputTrackBar
    Friend WithEvents ilInfoAutomaticDelayLong As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents InputLabel5 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents ilInfoAutoPopDelayShort As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbInfoAutoPopDelay As C1.Win.C1InputPanel.InputTrackBar
    Friend WithEvents ilInfoAutoPopDelayLong As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents icbInfoActive As C1.Win.C1InputPanel.InputCheckBox
    Friend WithEvents ighAction As C1.Win.C1InputPanel.InputGroupHeader
    Friend WithEvents icbActionActive As C1.Win.C1InputPanel.InputCheckBox
    Friend WithEvents InputLabel1 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents ilActionAutomaticDelayShort As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbActionAutomaticDelay As C1.Win.C1InputPanel.InputTrackBar
    Friend WithEvents ilActionAutomaticDelayLong As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents InputLabel10 As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents ilActionAutoPopDelayShort As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents itbActionAutoPopDelay As C1.Win.C1InputPanel.InputTrackBar
    Friend WithEvents ilActionAutoPopDelayLong As C1.Win.C1InputPanel.InputLabel
    Friend WithEvents sttInfo As C1.Win.C1SuperTooltip.C1SuperTooltip
    Friend WithEvents sttAction As C1.Win.C1SuperTooltip.C1SuperTooltip
    Friend WithEvents C1StatusBar1 As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents rbUndo As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbOk As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbCancel As C1.Win.Ribbon.RibbonButton
End Class
