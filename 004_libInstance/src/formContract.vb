' A dialog for creating or editing one contract through a classEditContract wrapper, which the
' constructor builds and binds the input fields to. Each field's Validating handler commits that
' field's binding and then calls contractValidate. contractValidate reads the error flags for the
' whole contract, updates the field error tips and warning markers, and enables OK only when no
' critical error is present. OK validates again and closes only if contracts.tryUpdate accepts the
' edit, while Cancel closes with cancelled set. Setting era fills in suggested dates, and the
' bonded radio group is synchronised by hand rather than through a binding.
Imports libCommon
Imports libEdgar
Imports clXBRL

Public Class formContract
    ''' <summary>
    ''' Backing field for era; suggestDates does nothing while it is Nothing.
    ''' </summary>
    Private _era As classEras.classEra = Nothing
    Public Property editContract As classContracts.classEditContract
    Public Property era As classEras.classEra
        Get
            Return _era
        End Get
        Set(value As classEras.classEra)
            _era = value
            ' Every assignment, even of the same era, reruns suggestDates and overwrites the dates
            ' already shown in the date fields.
            suggestDates()
        End Set
    End Property
    ''' <summary>
    ''' suggestDates puts this back into the end date field of a miscellaneous contract unless it
    ''' equals nullDate, in which case the field is cleared.
    ''' </summary>
    Private lastEndDateEntered As Date? = Nothing
    ''' <summary>
    ''' Assigned only in CancelOk_Click: True when the form was closed with Cancel.
    ''' </summary>
    Public cancelled As Boolean
    ''' <summary>
    ''' iWarning and iCritical are loaded once by refreshImages, and contractValidate chooses
    ''' between them for the contract number marker.
    ''' </summary>
    Dim iWarning As Image
    Dim iCritical As Image
    Dim test As classTest
    Public Sub New(contracts As classContracts, Optional contract As classContracts.classContract = Nothing)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.editContract = New classContracts.classEditContract(contracts, contract)

        ' Undo is offered only when editing an existing contract.
        Me.rbRefresh.Visible = Not editContract.isNew

        ' Images must be loaded before contractValidate, which assigns iWarning or iCritical to
        ' imContractNumberInUse.
        refreshImages()
        refreshBindings()

        ' Shows the errors already present in the loaded values and sets whether OK starts out
        ' enabled.
        contractValidate()
    End Sub
    ''' <summary>
    ''' Adds bindings without removing any, so this must run once per form, because a second call
    ''' would bind the same control property twice and WinForms rejects that.
    ''' </summary>
    Sub refreshBindings()

        itbContractNumber.DataBindings.Add("Text", editContract, "ContractNumber")
        itbContractName.DataBindings.Add("Text", editContract, "ContractName")
        itbDescription.DataBindings.Add("Text", editContract, "description")

        inbOriginalContractAmount.DataBindings.Add("value", editContract, "originalContractAmount")
        inbOriginalEstimatedGrossProfit.DataBindings.Add("value", editContract, "originalEstimatedGrossProfit")

        ' The bonded radio group is not data-bound. Its index is copied in here and copied back by
        ' irbContractBondedFlagTrue_SelectedIndexChanged.
        irbContractBondedFlagTrue.SelectedIndex = editContract.contractBondedIndex
        icbMiscellaneousContractsFlag.DataBindings.Add("Checked", editContract, "MiscellaneousContractsFlag")

        ' The date bindings write back on validation and show empty text when the stored date is
        ' null; commitBinding forces that write earlier.
        idpAwardDate.DataBindings.Add("Text", editContract, "contractAwardDate", True, DataSourceUpdateMode.OnValidation, "")
        idpStartDate.DataBindings.Add("Text", editContract, "ContractStartDate", True, DataSourceUpdateMode.OnValidation, "")
        idpEndDate.DataBindings.Add("Text", editContract, "ContractEndDate", True, DataSourceUpdateMode.OnValidation, "")
    End Sub
    ''' <summary>
    ''' The Using block disposes the graphics helper once the images have been produced.
    ''' </summary>
    Sub refreshImages()
        Using vg As New classVectorGraphics
            iWarning = vg.getResourceImage(My.Resources.svgWarning, libCommon.defaultSmallImageSizeInTwips)
            iCritical = vg.getResourceImage(My.Resources.svgWarning, libCommon.defaultSmallImageSizeInTwips)
            imContractNumberInUse.Image = vg.getResourceImage(My.Resources.svgWarning, defaultSmallImageSizeInTwips)

            imJobNotInAnyPeriod.Image = iWarning

            vg.setStatusBarItemImage(Me.rbRefresh, My.Resources.svgRefresh, False)
            vg.setStatusBarItemImage(Me.rbCancel, My.Resources.svgCancel, False)
            vg.setStatusBarItemImage(Me.rbOk, My.Resources.svgOk, False)
        End Using
    End Sub

    ''' <summary>
    ''' Builds tooltip markup: a help icon beside a bold header, a rule, the body in an indented
    ''' div, another rule, and an info icon beside a bold footer.
    ''' </summary>
    Private Function getToolTip(s As String) As String
        Dim text As String

        Dim header As String = ""
        Dim body As String = ""
        Dim footer As String = ""

        text = "<table><tr>
<td><parm><img src='res://Help.png'></parm></td>
<td><b><parm>" & header & "</parm></b></td>
</tr></table>
<parm><hr noshade size=1 style='margin:2' color=darker></parm>
<div style='margin:1 12'><parm>" & body & "</parm></div>
<parm><hr noshade size=1 style='margin:2' color=darker></parm>
<table><tr>
<td><parm><img src='res://info21.png'></parm></td>
<td><b><parm>" & footer & "
</parm></b></td>
</tr></table>"

        getToolTip = text
    End Function


    Private Sub rbRefresh_Click(sender As Object, e As EventArgs) Handles rbRefresh.Click
        ' Button2 (No) is the default button, so pressing Enter keeps the current changes.
        If _messageBox.Show("Undo all changes?", "Undo", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            editContract.reload()
            ' The bonded radio is not bound, so it takes the reloaded flag here.
            irbContractBondedFlagTrue.SelectedIndex = editContract.contractBondedIndex
        End If
    End Sub

    Private Sub CancelOk_Click(sender As Object, e As EventArgs) Handles rbCancel.Click, rbOk.Click
        ' Both buttons close the form, OK once the edit is applied. Callers read cancelled.
        cancelled = sender.Equals(rbCancel)
        If Not cancelled Then
            ' Revalidates so the error markers and OK state match the final values before the
            ' update is attempted.
            contractValidate()
            ' an edit with a critical error is not applied and the form stays open (OK disabled)
            If Not editContract.contracts.tryUpdate(editContract) Then Return
        End If
        Me.Close()
    End Sub

    Private Sub ContractNumber_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles itbContractNumber.Validating
        commitBinding(sender)
        ' A number that is already in use blocks leaving the field only when the entity disallows
        ' duplicate contract numbers; otherwise contractValidate shows a warning marker and focus
        ' moves on.
        If (contractValidate() And (classContracts.classContract.enumError.idInUse)) <> 0 Then
            e.Cancel = Not editContract.contracts.instance.entity.allowDuplicateContractNumbers
        End If
    End Sub
    Private Sub awardDate_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles idpAwardDate.Validating
        commitBinding(sender)
        e.Cancel = (contractValidate() And (classContracts.classContract.enumError.contractAwardDateAfterStartDate)) <> 0
    End Sub
    Private Sub startDate_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles idpStartDate.Validating
        commitBinding(sender)
        ' The start and end handlers test the same bit, so if the start date is later than the end
        ' date, whichever of the two fields is active keeps focus until the pair is consistent.
        e.Cancel = (contractValidate() And (classContracts.classContract.enumError.startDateAfterEndDate)) <> 0
    End Sub
    Private Sub endDate_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles idpEndDate.Validating
        commitBinding(sender)
        e.Cancel = (contractValidate() And (classContracts.classContract.enumError.startDateAfterEndDate)) <> 0
    End Sub
    ''' <summary>
    ''' The field's binding writes its value only after Validating, so the field being validated is
    ''' committed to editContract here, before contractValidate checks it.
    ''' </summary>
    Private Sub commitBinding(sender As Object)
        ' Uses the first binding only; each handler that calls this is attached to a control with
        ' the single value binding added in refreshBindings.
        DirectCast(sender, IBindableComponent).DataBindings(0).WriteValue()
    End Sub

    ''' <summary>
    ''' Returns the contract's error bit flags, so callers test one error with And against that
    ''' flag, as the Validating handlers do.
    ''' </summary>
    Function contractValidate() As classContracts.classContract.enumError
        Dim errorLevel As enumRecordErrorLevel
        ' Lets the active control finish validating, so a binding set to OnValidation pushes its
        ' value into editContract before the check.
        Me.Validate()
        contractValidate = classContracts.classContract.Validate(editContract, errorLevel)

        If (contractValidate And (classContracts.classContract.enumError.idInUse)) <> 0 Then
            itbContractNumber.ErrorText = libCommon.BuildErrorTip(idpAwardDate, "ErrorContractNumberInUse")
            ' Whether duplicates are allowed decides if the in-use marker shows iWarning or
            ' iCritical.
            If editContract.contracts.instance.entity.allowDuplicateContractNumbers Then
                imContractNumberInUse.Image = iWarning
            Else
                imContractNumberInUse.Image = iCritical
            End If
            imContractNumberInUse.Visibility = C1.Win.C1InputPanel.Visibility.Visible
            lContractNumberInUse.Visibility = C1.Win.C1InputPanel.Visibility.Visible
        Else
            itbContractNumber.ErrorText = String.Empty
            imContractNumberInUse.Visibility = C1.Win.C1InputPanel.Visibility.Hidden
            lContractNumberInUse.Visibility = C1.Win.C1InputPanel.Visibility.Hidden
        End If

        If (contractValidate And (classContracts.classContract.enumError.contractAwardDateAfterStartDate)) <> 0 Then
            idpAwardDate.ErrorText = BuildErrorTip(idpAwardDate, "ErrorContractAwardedDateAfterStartDate")
        Else
            idpAwardDate.ErrorText = String.Empty
        End If

        If (contractValidate And classContracts.classContract.enumError.startDateAfterEndDate) <> 0 Then
            idpStartDate.ErrorText = BuildErrorTip(idpEndDate, "ErrorContractStartDateAfterEndDate")
            ' Both dates get a tip because either one can be the wrong one.
            idpEndDate.ErrorText = BuildErrorTip(idpEndDate, ".ErrorContractEndDateBeforeStartDate")
        Else
            idpStartDate.ErrorText = String.Empty
            idpEndDate.ErrorText = String.Empty
        End If

        ' Falling outside every era only shows a notice here and sets no field error.
        If (contractValidate And classContracts.classContract.enumError.contractIsNotInAnyEra) <> 0 Then
            imJobNotInAnyPeriod.Visibility = C1.Win.C1InputPanel.Visibility.Visible
            lJobNotInAnyPeriod.Visibility = C1.Win.C1InputPanel.Visibility.Visible
        Else
            imJobNotInAnyPeriod.Visibility = C1.Win.C1InputPanel.Visibility.Hidden
            lJobNotInAnyPeriod.Visibility = C1.Win.C1InputPanel.Visibility.Hidden
        End If

        ' Only the critical level disables OK, so warnings alone still let the edit be applied.
        If ((errorLevel And enumRecordErrorLevel.critical) <> 0) Then
            rbOk.Enabled = False
        Else
            rbOk.Enabled = True
        End If
    End Function

    Private Sub formContract_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub
    ''' <summary>
    ''' A miscellaneous contract takes its award and start dates from the era's start; any other
    ''' contract takes them from the start of the era's fiscal year and has its end date cleared.
    ''' </summary>
    Private Sub suggestDates()
        If era IsNot Nothing Then
            If icbMiscellaneousContractsFlag.Checked Then
                idpAwardDate.Value = era.startDate
                idpStartDate.BoundValue = era.startDate
                If lastEndDateEntered = nullDate Then
                    idpEndDate.Text = ""
                Else
                    idpEndDate.BoundValue = lastEndDateEntered
                End If
            Else
                idpAwardDate.BoundValue = era.fiscalYear.startDate
                idpStartDate.BoundValue = era.fiscalYear.startDate
                idpEndDate.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the selection back by hand because this radio group has no data binding.
    ''' </summary>
    Private Sub irbContractBondedFlagTrue_SelectedIndexChanged(sender As Object, e As EventArgs) Handles irbContractBondedFlagTrue.SelectedIndexChanged
        editContract.contractBondedIndex = irbContractBondedFlagTrue.SelectedIndex
    End Sub
End Class
