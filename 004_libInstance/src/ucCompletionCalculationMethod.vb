' Drop-down sub-editor for a spreadsheet cell that edits how a contract's completion is
' calculated, along with that method's parameters. SetValue raises requestWsContract so the host
' can hand over the contract, snapshots it into the backup, and loads the radio buttons,
' checkboxes and numeric editors while updates are suspended. After that, each radio or checkbox
' change and each successfully validated number is written straight into the shared contract, and
' setEnabled recomputes which inputs are active. Enter raises ValueChanged and CloseUp so the host
' reads GetValue, and Escape restores the snapshot before closing.
Imports C1.Win.C1Input
Imports C1.Win.C1Themes
Imports FarPoint.Win.Spread.CellType


Public Class ucCompletionCalculationMethod
    Implements ISubEditor
    ''' <summary>
    ''' Starts True so that CheckedChanged events fired during designer initialisation, while
    ''' wsContract is still Nothing, return before touching the contract.
    ''' </summary>
    Private suspendUpdate As Boolean = True
    Public Event ValueChanged As EventHandler Implements ISubEditor.ValueChanged
    Public Event CloseUp As EventHandler Implements ISubEditor.CloseUp
    ''' <summary>
    ''' Shared with the host: every handler below writes into this object directly, so edits reach
    ''' the contract before the editor closes.
    ''' </summary>
    Friend wsContract As classContractBase = Nothing
    ''' <summary>
    ''' Holds the state captured at the start of each SetValue; Escape writes it back through undo.
    ''' </summary>
    Private completionCalculationMethodBackup As New classCompletionCalculationMethodBackup
    ''' <summary>
    ''' Passed ByRef so a handler can assign the contract into wsContract; SetValue dereferences it
    ''' immediately afterwards.
    ''' </summary>
    Public Event requestWsContract(ByRef wsContract As classContractBase)

    Public Sub SetValue(value As Object) Implements ISubEditor.SetValue
        ' Must come first, because the copy and every read below use the contract a handler
        ' supplies here.
        RaiseEvent requestWsContract(wsContract)
        completionCalculationMethodBackup.copy(wsContract)
        ' Suspends updates so that checking buttons and boxes below only displays contract state
        ' and does not write it back.
        suspendUpdate = True
        With wsContract
            ' A cost-plus type other than fee selects the percent button; an unrecognised method
            ' leaves the radio buttons as they already were.
            Select Case wsContract.completionCalculationMethod
                Case enumContractCompletionCalculationMethod.costToCost
                    rbCostToCost.Checked = True
                Case enumContractCompletionCalculationMethod.costPlus
                    Select Case wsContract.costPlusType
                        Case classContracts.classContract.enumCostPlusType.fee
                            rbCostPlusFee.Checked = True
                        Case Else
                            rbCostPlusPercent.Checked = True
                    End Select
                Case enumContractCompletionCalculationMethod.fixedPercentComplete
                    rbFixedPercentComplete.Checked = True
                Case enumContractCompletionCalculationMethod.fixedContractEarnings
                    rbFixedContractEarnings.Checked = True
                Case Else
            End Select
            ' Every numeric field is loaded whatever the method, so switching method later shows
            ' the contract's stored value for that field.
            neCostPlusFee.Value = .costPlusFee
            neCostPlusPercent.Value = .costPlusPercent
            cbGuaranteedMaximum.Checked = .guaranteedMaximum
            neGuaranteedMaximumValue.Value = .guaranteedMaximumValue
            cbSharedSavings.Checked = .sharedSavings
            neSharedSavingsPercent.Value = .sharedSavingsPercent
            neFixedPercentageComplete.Value = .fixedPercentageComplete
            neFixedContractEarnings.Value = .fixedContractEarnings

        End With
        ' Runs once all controls hold their final state; updates resume only after that, so user
        ' changes from here on are written through.
        setEnabled()
        suspendUpdate = False

    End Sub

    ''' <summary>
    ''' Edits were already written into wsContract, so the cell only needs the contract's text for
    ''' the method.
    ''' </summary>
    Public Function GetValue() As Object Implements ISubEditor.GetValue
        ' the cell shows the method's text; the edits are already in wsContract
        Return wsContract.completionCalculationText
    End Function

    Public Function GetSubEditorControl() As Control Implements ISubEditor.GetSubEditorControl
        Return Me
    End Function

    Public Function GetPreferredSize() As Size Implements ISubEditor.GetPreferredSize
        Return Me.Size
    End Function

    ''' <summary>
    ''' Places the editor's top-left corner at the bottom-left of the cell rectangle.
    ''' </summary>
    Public Function GetLocation(rect As Rectangle) As Point Implements ISubEditor.GetLocation
        ' drops down below the cell
        Return New Point(rect.Left, rect.Bottom)
    End Function

    ''' <summary>
    ''' One handler serves all five radio buttons, and the Tag value picks the mapping. For example,
    ''' clicking the cost-plus-percent button fires this for the previously checked button (now
    ''' unchecked, skipped) and then for Tag 2, which sets costPlus with the percent type.
    ''' </summary>
    Private Sub rbCostToCost_CheckedChanged(sender As Object, e As EventArgs) Handles rbCostToCost.CheckedChanged, rbCostPlusFee.CheckedChanged, rbCostPlusPercent.CheckedChanged, rbFixedPercentComplete.CheckedChanged, rbFixedContractEarnings.CheckedChanged
        If suspendUpdate Then Exit Sub
        With DirectCast(sender, RadioButton)
            If .Checked Then
                Select Case .Tag
                    Case 0
                        wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.costToCost
                    Case 1
                        wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.costPlus
                        wsContract.costPlusType = classContracts.classContract.enumCostPlusType.fee
                    Case 2
                        wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.costPlus
                        wsContract.costPlusType = classContracts.classContract.enumCostPlusType.percent
                    Case 3
                        wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.fixedPercentComplete
                    Case 4
                        wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.fixedContractEarnings
                    Case Else
                End Select
            End If
        End With
        setEnabled()
    End Sub

    Private Sub setEnabled()
        ' Enabled state is derived only from the controls. For example, with cost-plus fee
        ' selected, guaranteed maximum checked and shared savings unchecked, the fee editor,
        ' guaranteed-maximum box and value, and the shared-savings box are enabled; the percent,
        ' shared-savings percent and both fixed editors are disabled.
        Dim anyCostPlus As Boolean = rbCostPlusFee.Checked OrElse rbCostPlusPercent.Checked
        neCostPlusFee.Enabled = rbCostPlusFee.Checked
        neCostPlusPercent.Enabled = rbCostPlusPercent.Checked
        cbGuaranteedMaximum.Enabled = anyCostPlus
        neGuaranteedMaximumValue.Enabled = anyCostPlus AndAlso cbGuaranteedMaximum.Checked
        cbSharedSavings.Enabled = anyCostPlus AndAlso cbGuaranteedMaximum.Checked
        neSharedSavingsPercent.Enabled = cbSharedSavings.Enabled AndAlso cbSharedSavings.Checked
        neFixedPercentageComplete.Enabled = rbFixedPercentComplete.Checked
        neFixedContractEarnings.Enabled = rbFixedContractEarnings.Checked
    End Sub

    ''' <summary>
    ''' Only values that pass validation reach the contract; a failed validation leaves the
    ''' contract's field unchanged.
    ''' </summary>
    Private Sub neCostPlusFee_PostValidated(sender As Object, e As PostValidationEventArgs) Handles neCostPlusFee.PostValidated
        If e.Succeeded Then
            wsContract.costPlusFee = e.Value
        End If
    End Sub

    Private Sub neCostPlusPercent_PostValidated(sender As Object, e As PostValidationEventArgs) Handles neCostPlusPercent.PostValidated
        If e.Succeeded Then
            wsContract.costPlusPercent = e.Value
        End If
    End Sub

    ''' <summary>
    ''' Unchecking this disables the shared-savings controls through setEnabled but does not change
    ''' wsContract.sharedSavings.
    ''' </summary>
    Private Sub cbGuaranteedMaximum_CheckedChanged(sender As Object, e As EventArgs) Handles cbGuaranteedMaximum.CheckedChanged
        If suspendUpdate Then Exit Sub
        wsContract.guaranteedMaximum = cbGuaranteedMaximum.Checked
        setEnabled()
    End Sub

    Private Sub neGuaranteedMaximumValue_PostValidated(sender As Object, e As PostValidationEventArgs) Handles neGuaranteedMaximumValue.PostValidated
        If e.Succeeded Then
            wsContract.guaranteedMaximumValue = e.Value
        End If
    End Sub

    Private Sub cbSharedSavings_CheckedChanged(sender As Object, e As EventArgs) Handles cbSharedSavings.CheckedChanged
        If suspendUpdate Then Exit Sub
        wsContract.sharedSavings = cbSharedSavings.Checked
        setEnabled()
    End Sub

    Private Sub neSharedSavingsPercent_PostValidated(sender As Object, e As PostValidationEventArgs) Handles neSharedSavingsPercent.PostValidated
        If e.Succeeded Then
            wsContract.sharedSavingsPercent = e.Value
        End If
    End Sub

    Private Sub neFixedPercentageComplete_PostValidated(sender As Object, e As PostValidationEventArgs) Handles neFixedPercentageComplete.PostValidated
        If e.Succeeded Then
            wsContract.fixedPercentageComplete = e.Value
        End If
    End Sub

    Private Sub neFixedContractEarnings_PostValidated(sender As Object, e As PostValidationEventArgs) Handles neFixedContractEarnings.PostValidated
        If e.Succeeded Then
            wsContract.fixedContractEarnings = e.Value
        End If
    End Sub

    ''' <summary>
    ''' Forces text still being typed to validate when focus leaves, so PostValidated can commit it
    ''' to the contract.
    ''' </summary>
    Private Sub neCostPlusFee_Leave(sender As Object, e As EventArgs) Handles neCostPlusFee.Leave
        If neCostPlusFee.EditMode Then neCostPlusFee.ValidateText()
    End Sub

    Private Sub neCostPlusPercent_Leave(sender As Object, e As EventArgs) Handles neCostPlusPercent.Leave
        If neCostPlusPercent.EditMode Then neCostPlusPercent.ValidateText()
    End Sub

    Private Sub neGuaranteedMaximumValue_Leave(sender As Object, e As EventArgs) Handles neGuaranteedMaximumValue.Leave
        If neGuaranteedMaximumValue.EditMode Then neGuaranteedMaximumValue.ValidateText()
    End Sub

    Private Sub neSharedSavingsPercent_Leave(sender As Object, e As EventArgs) Handles neSharedSavingsPercent.Leave
        If neSharedSavingsPercent.EditMode Then neSharedSavingsPercent.ValidateText()
    End Sub

    Private Sub neFixedPercentageComplete_Leave(sender As Object, e As EventArgs) Handles neFixedPercentageComplete.Leave
        If neFixedPercentageComplete.EditMode Then neFixedPercentageComplete.ValidateText()
    End Sub

    Private Sub neFixedContractEarnings_Leave(sender As Object, e As EventArgs) Handles neFixedContractEarnings.Leave
        If neFixedContractEarnings.EditMode Then neFixedContractEarnings.ValidateText()
    End Sub

    Private Sub ucCompletionCalculationMethod_CloseUp(sender As Object, e As EventArgs) Handles Me.CloseUp

    End Sub

    ''' <summary>
    ''' Enter and Escape end the edit. Enter signals ValueChanged before CloseUp so the host can
    ''' read GetValue, and Escape first restores the snapshot taken in SetValue.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Enter
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
                RaiseEvent CloseUp(Me, EventArgs.Empty)
            Case Keys.Escape
                completionCalculationMethodBackup.undo(wsContract)
                RaiseEvent CloseUp(Me, EventArgs.Empty)
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
        ' After Enter or Escape the key is still passed to the base processing rather than being
        ' reported as handled here.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
