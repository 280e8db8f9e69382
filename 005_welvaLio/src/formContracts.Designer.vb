<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class formContracts
    Inherits C1.Win.C1Ribbon.C1RibbonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(formContracts))
        Me.sb = New C1.Win.Ribbon.C1StatusBar()
        Me.rbDebug = New C1.Win.Ribbon.RibbonButton()
        Me.rbUndo = New C1.Win.Ribbon.RibbonButton()
        Me.rbNew = New C1.Win.Ribbon.RibbonButton()
        Me.rbRemove = New C1.Win.Ribbon.RibbonButton()
        Me.rbOk = New C1.Win.Ribbon.RibbonButton()
        Me.rbCancel = New C1.Win.Ribbon.RibbonButton()
        Me.C1ThemeController1 = New C1.Win.C1Themes.C1ThemeController()
        CType(Me.sb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sb
        '
        Me.sb.LeftPaneItems.Add(Me.rbDebug)
        Me.sb.LeftPaneItems.Add(Me.rbUndo)
        Me.sb.LeftPaneItems.Add(Me.rbNew)
        Me.sb.LeftPaneItems.Add(Me.rbRemove)
        Me.sb.Location = New System.Drawing.Point(0, 630)
        Me.sb.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.sb.Name = "sb"
        Me.sb.RightPaneItems.Add(Me.rbOk)
        Me.sb.RightPaneItems.Add(Me.rbCancel)
        Me.sb.Size = New System.Drawing.Size(822, 33)
        Me.C1ThemeController1.SetTheme(Me.sb, "(default)")
        Me.sb.ToolTipSettings.BackgroundGradient = C1.Win.Ribbon.ToolTipGradient.Solid
        Me.sb.ToolTipSettings.Border = True
        Me.sb.ToolTipSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.sb.ToolTipSettings.Shadow = False
        '
        'rbDebug
        '
        Me.rbDebug.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbDebug.Name = "rbDebug"
        Me.rbDebug.Text = "Debug"
        '
        'rbUndo
        '
        Me.rbUndo.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbUndo.Name = "rbUndo"
        Me.rbUndo.Text = "Undo"
        '
        'rbNew
        '
        Me.rbNew.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbNew.Name = "rbNew"
        Me.rbNew.Text = "New"
        '
        'rbRemove
        '
        Me.rbRemove.IconSet.Add(New C1.Framework.C1BitmapIcon("DefaultImage", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "DefaultImage", -1))
        Me.rbRemove.Name = "rbRemove"
        Me.rbRemove.Text = "Delete"
        '
        'rbOk
        '
        Me.rbOk.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbOk.IconSet"), System.Drawing.Image)))
        Me.rbOk.Name = "rbOk"
        Me.rbOk.Text = "OK"
        '
        'rbCancel
        '
        Me.rbCancel.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("rbCancel.IconSet"), System.Drawing.Image)))
        Me.rbCancel.Name = "rbCancel"
        Me.rbCancel.Text = "Cancel"
        '
        'formContracts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 663)
        Me.ControlBox = False
        Me.Controls.Add(Me.sb)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(43, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "formContracts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "formContracts"
        Me.C1ThemeController1.SetTheme(Me, "(default)")
        Me.VisualStyleHolder = C1.Win.C1Ribbon.VisualStyle.Custom
        CType(Me.sb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents sb As C1.Win.Ribbon.C1StatusBar
    Friend WithEvents rbOk As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbCancel As C1.Win.Ribbon.RibbonButton
    Friend WithEvents C1ThemeController1 As C1.Win.C1Themes.C1ThemeController
    Friend WithEvents rbUndo As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbRemove As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbNew As C1.Win.Ribbon.RibbonButton
    Friend WithEvents rbDebug As C1.Win.Ribbon.RibbonButton
End Class
