''' <summary>
''' Lets the user edit two groups of tooltip settings, info and action, each with an active checkbox
''' and two delay trackbars. On load it sets the trackbar ranges and images, builds the form's own
''' tooltip texts, fetches a settings object, copies its values into the controls, and applies it to
''' the two preview tooltips. Each control change writes straight back into settings, and a
''' PropertyChanged from settings reapplies it to the previews. OK copies settings into the shared
''' tooltips object and saves them, while Cancel only closes. Trackbar ranges must be set before
''' values are loaded into the controls, and settings must exist before any control handler runs.
''' </summary>
Public Class formToolTips
    ''' <summary>
    ''' Declared WithEvents so that assigning a new instance, in Load or Undo, moves the
    ''' PropertyChanged handler onto that instance.
    ''' </summary>
    Private WithEvents settings As classToolTips.classSettings

    ''' <summary>
    ''' Runs before refreshControlValues in Load, so each trackbar already has its full range when
    ''' its value is assigned.
    ''' </summary>
    Private Sub initialize()
        setInputPanel(ip)

        Call refreshImages()

        Call initialize(itbInfoAutomaticDelay, CInt(infoAutomaticDelayMaximum))
        Call initialize(itbInfoAutoPopDelay, CInt(infoAutoPopDelayMaximum))

        Call initialize(itbActionAutomaticDelay, CInt(actionAutomaticDelayMaximum))
        Call initialize(itbActionAutoPopDelay, CInt(actionAutoPopDelayMaximum))
    End Sub

    ''' <summary>
    ''' The step is a tenth of the range, so a maximum of 5000 gives a step of 500. CInt rounds half
    ''' to even, so a maximum of 25 gives 2.
    ''' </summary>
    Private Sub initialize(itb As C1.Win.C1InputPanel.InputTrackBar, maximum As Integer)
        itb.Minimum = 0
        itb.Maximum = maximum
        itb.StepFrequency = CInt(maximum / 10)
    End Sub

    ''' <summary>
    ''' Assigning a control that changes its value can fire that control's changed handler, which
    ''' writes the same value back into settings. This is why settings must be assigned before this
    ''' runs.
    ''' </summary>
    Private Sub refreshControlValues()
        icbInfoActive.Checked = settings.infoActive

        itbInfoAutomaticDelay.Value = settings.infoAutomaticDelay
        itbInfoAutoPopDelay.Value = settings.infoAutoPopDelay

        icbActionActive.Checked = settings.actionActive

        itbActionAutomaticDelay.Value = settings.actionAutomaticDelay
        itbActionAutoPopDelay.Value = settings.actionAutoPopDelay
    End Sub

    Private Sub refreshImages()
        Using svg As New classVectorGraphics
            ighInfo.Image = svg.getResourceImage(My.Resources.svgInfo, defaultSmallImageSizeInTwips)
            ighAction.Image = svg.getResourceImage(My.Resources.svgAction, defaultSmallImageSizeInTwips)

            svg.setStatusBarItemImage(rbUndo, My.Resources.svgRefresh, False)
            svg.setStatusBarItemImage(rbOk, My.Resources.svgOk, False)
            svg.setStatusBarItemImage(rbCancel, My.Resources.svgCancel, False)
        End Using

        tooltips.refreshToolTip(sttInfo, Nothing, enumTooltipType.unknown)
        tooltips.refreshToolTipImages(sttAction)
    End Sub

    Private Sub refreshTooltips()
        Dim title As String
        Dim text As String

        '----------
        '---Info---
        '----------

        'info group
        title = "Info tooltips"
        text = "Info tooltips display information about what something on the screen <b>means</b>."

        ighInfo.ToolTipText = tooltips.getToolTipText(title, text, Nothing, Nothing, "info", Nothing)

        'info popup delay
        title = "Info popup delay"
        text = "How long it takes for an <b>info</b> tooltip to popup after the cursor hovers over it."

        ilInfoAutomaticDelay.ToolTipText = tooltips.getToolTipText(title, text, Nothing, Nothing, "info", Nothing)

        'info popup delay
        title = "Info popup delay"
        text = "Slide the thumb to "

        itbInfoAutomaticDelay.ToolTipText = tooltips.getToolTipText(title, text, Nothing, Nothing, "action", Nothing)

        '------------
        '---Action---
        '------------

        'action group
        title = "Action tooltips"
        text = "Action tooltips display information about what something on the screen <b>does</b>."

        ighAction.ToolTipText = tooltips.getToolTipText(title, text, Nothing, Nothing, "info", Nothing)

        'info active
        title = "Info Active"
        text = "Info Active Body"

        icbInfoActive.ToolTipText = tooltips.getToolTipText(title, text, Nothing, Nothing, "action", Nothing)
    End Sub

    Private Sub refreshSettings()
        ' Applies the current settings to the two preview tooltips on this form. The shared
        ' tooltips object is only updated on OK.
        settings.update(sttInfo, sttAction)
    End Sub

    Private Sub formToolTips_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call initialize()

        Call refreshTooltips()

        ' Load passes False for the second argument, while Undo passes the Ctrl key state.
        settings = classToolTips.classSettings.[get](tooltips, False)

        ' Controls are filled only after settings is assigned, because their changed handlers
        ' dereference settings.
        Call refreshControlValues()
        ' The previews are applied explicitly here, because loading the control values may not
        ' raise PropertyChanged.
        Call refreshSettings()
    End Sub

    Private Sub settings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles settings.PropertyChanged
        refreshSettings()
    End Sub

    ''' <summary>
    ''' Does nothing while Shift is held. Otherwise it fetches a fresh settings object, passing True
    ''' when Ctrl is held, and reloads the controls from it.
    ''' </summary>
    Private Sub rbUndo_Click(sender As Object, e As EventArgs) Handles rbUndo.Click
        If Not My.Computer.Keyboard.ShiftKeyDown Then
            settings = classToolTips.classSettings.[get](tooltips, My.Computer.Keyboard.CtrlKeyDown)

            refreshControlValues()
        End If
    End Sub

    Private Sub icbInfoActive_CheckedChanged(sender As Object, e As EventArgs) Handles icbInfoActive.CheckedChanged
        settings.infoActive = icbInfoActive.Checked
    End Sub

    Private Sub itbInfoAutomaticDelay_ValueChanged(sender As Object, e As EventArgs) Handles itbInfoAutomaticDelay.ValueChanged
        settings.infoAutomaticDelay = itbInfoAutomaticDelay.Value
    End Sub

    Private Sub itbInfoAutoPopDelay_ValueChanged(sender As Object, e As EventArgs) Handles itbInfoAutoPopDelay.ValueChanged
        settings.infoAutoPopDelay = itbInfoAutoPopDelay.Value
    End Sub

    Private Sub icbActionActive_CheckedChanged(sender As Object, e As EventArgs) Handles icbActionActive.CheckedChanged
        settings.actionActive = icbActionActive.Checked
    End Sub

    Private Sub itbActionAutomaticDelay_ValueChanged(sender As Object, e As EventArgs) Handles itbActionAutomaticDelay.ValueChanged
        settings.actionAutomaticDelay = itbActionAutomaticDelay.Value
    End Sub

    Private Sub itbActionAutoPopDelay_ValueChanged(sender As Object, e As EventArgs) Handles itbActionAutoPopDelay.ValueChanged
        settings.actionAutoPopDelay = itbActionAutoPopDelay.Value

        sttInfo.InitialDelay = 1000
        sttInfo.AutomaticDelay = 1000

        Call refreshSettings()
    End Sub

    ''' <summary>
    ''' Picks the preview tooltip by the kind of item under the cursor. Item types other than info
    ''' and action leave the current SuperTooltip unchanged.
    ''' </summary>
    Private Sub ipInfo_MouseMove(sender As Object, e As MouseEventArgs) Handles ip.MouseMove
        Dim tooltipType As enumTooltipType = getTooltpType(ip.GetItemAt(e.Location))

        Select Case tooltipType
            Case enumTooltipType.info
                ip.SuperTooltip = sttInfo
            Case enumTooltipType.action
                ip.SuperTooltip = sttAction
        End Select
    End Sub

    ''' <summary>
    ''' Double-clicking an end label moves the slider to its minimum or maximum. The resulting
    ''' ValueChanged stores that value in settings, as dragging the slider would.
    ''' </summary>
    Private Sub ilInfoAutomaticDelayShort_DoubleClick(sender As Object, e As EventArgs) Handles ilInfoAutomaticDelayShort.DoubleClick
        itbInfoAutomaticDelay.Value = itbInfoAutomaticDelay.Minimum
    End Sub

    Private Sub ilInfoAutomaticDelayLong_DoubleClick(sender As Object, e As EventArgs) Handles ilInfoAutomaticDelayLong.DoubleClick
        itbInfoAutomaticDelay.Value = itbInfoAutomaticDelay.Maximum
    End Sub

    Private Sub ilInfoAutoPopDelayShort_DoubleClick(sender As Object, e As EventArgs) Handles ilInfoAutoPopDelayShort.DoubleClick
        itbInfoAutoPopDelay.Value = itbInfoAutoPopDelay.Minimum
    End Sub

    Private Sub ilInfoAutoPopDelayLong_DoubleClick(sender As Object, e As EventArgs) Handles ilInfoAutoPopDelayLong.DoubleClick
        itbInfoAutoPopDelay.Value = itbInfoAutoPopDelay.Maximum
    End Sub

    Private Sub ilActionAutomaticDelayShort_DoubleClick(sender As Object, e As EventArgs) Handles ilActionAutomaticDelayShort.DoubleClick
        itbActionAutomaticDelay.Value = itbActionAutomaticDelay.Minimum
    End Sub

    Private Sub ilActionAutomaticDelayLong_DoubleClick(sender As Object, e As EventArgs) Handles ilActionAutomaticDelayLong.DoubleClick
        itbActionAutomaticDelay.Value = itbActionAutomaticDelay.Maximum
    End Sub

    Private Sub ilActionAutoPopDelayShort_DoubleClick(sender As Object, e As EventArgs) Handles ilActionAutoPopDelayShort.DoubleClick
        itbActionAutoPopDelay.Value = itbActionAutoPopDelay.Minimum
    End Sub

    Private Sub ilActionAutoPopDelayLong_DoubleClick(sender As Object, e As EventArgs) Handles ilActionAutoPopDelayLong.DoubleClick
        itbActionAutoPopDelay.Value = itbActionAutoPopDelay.Maximum
    End Sub

    ''' <summary>
    ''' Shared by OK and Cancel. Only OK copies the edited settings into tooltips and saves them as
    ''' user settings. Cancel closes without applying the edits to tooltips.
    ''' </summary>
    Private Sub rbOk_Click(sender As Object, e As EventArgs) Handles rbOk.Click, rbCancel.Click
        If Equals(sender, rbOk) Then
            settings.update(tooltips)

            classToolTips.classSettings.saveUserSettings(settings)
        End If

        Me.Close()
    End Sub
End Class
