''' <summary>
''' Popup editor for a FarPoint Spread cell that edits a contract's completion calculation method
''' and its cost-plus, guaranteed maximum, shared savings and fixed-value settings. When the cell
''' type calls SetValue, the control raises requestWsContract to obtain the contract, snapshots it
''' into a backup and fills the controls from it. Each control handler then writes straight into
''' wsContract, and setEnabled leaves editable only the inputs that belong to the chosen options.
''' Enter raises ValueChanged then CloseUp, while Escape restores the snapshot before CloseUp;
''' GetValue returns Nothing, so the edits are carried by the contract object rather than a returned
''' value.
''' </summary>
Public Class ucCompletionCalculationMethodOld
    Implements FarPoint.Win.Spread.CellType.ISubEditor


#Region "Fields"
    ''' <summary>
    ''' Backing field for mySize, which holds the size captured in Load and reported by
    ''' GetPreferredSize.
    ''' </summary>
    Dim _mySize As Size
    Private Property mySize As Size
        Get
            Return _mySize
        End Get
        Set(value As Size)
            _mySize = value
            ' Logs every assignment to the console so size changes can be traced.
            Console.WriteLine("Set mySize:{0}", mySize)
        End Set
    End Property
    ''' <summary>
    ''' Becomes True at the end of Load, after mySize has been captured.
    ''' </summary>
    Public initialized As Boolean
    ''' <summary>
    ''' True while loadControls copies contract values into the controls, so handlers that check it
    ''' neither write those values back nor recompute enabling halfway through a load.
    ''' </summary>
    Dim loading As Boolean

#End Region

#Region "ISubEditor Interface"

    Event ValueChanged As EventHandler Implements FarPoint.Win.Spread.CellType.ISubEditor.ValueChanged
    Event CloseUp As EventHandler Implements FarPoint.Win.Spread.CellType.ISubEditor.CloseUp


    ''' <summary>
    ''' Contract under edit, filled by the requestWsContract handler on each SetValue; every handler
    ''' below dereferences it, so SetValue must run before any user input.
    ''' </summary>
    Friend wsContract As classContractBase = Nothing
    ''' <summary>
    ''' Snapshot taken in SetValue and restored by undo when Escape is pressed.
    ''' </summary>
    Private completionCalculationMethodBackup As classCompletionCalculationMethodBackup = New classCompletionCalculationMethodBackup
    ''' <summary>
    ''' ByRef so that the handler can assign the contract instance into the field passed in.
    ''' </summary>
    Public Event requestWsContract(ByRef wsContract As classContractBase)
    Private Sub ucCompletionCalculationMethodOld_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        mySize = getSize()
        initialized = True
    End Sub

    Private Sub _Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Console.WriteLine("Form1_Resize")
    End Sub

    Private Function getSize() As Size
        ' The helper's preferred size is immediately replaced by the control's own Size, so the
        ' result is whatever size the control has when Load runs.
        Dim wsSize As Size = libCommon.moduleSysControls.getInputPanelPreferredSize(ipCompletionCalculationMethod)
        wsSize = Size
        Console.WriteLine("getSize:{0} me size:{1}", wsSize, Size)
        Return wsSize
    End Function
    Sub SetValue(value As Object) Implements FarPoint.Win.Spread.CellType.ISubEditor.SetValue
        ' The order matters: obtain the contract, back it up, then load controls, so the snapshot
        ' reflects the contract before any edit reaches it.
        RaiseEvent requestWsContract(wsContract)
        completionCalculationMethodBackup.copy(wsContract)
        loadControls()

    End Sub


    Private Sub loadControls()
        loading = True
        ' Select Case True runs only the first case whose condition holds; a method matching none
        ' leaves the radio group as it was.
        Select Case True
            Case wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.costToCost
                irbCostToCost.Checked = True
            Case wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.costPlus
                irbCostToCost.SelectedIndex = 1
                ' For cost-plus the index is refined by type: fee gives 1, and any other type,
                ' e.g. percent, gives 2.
                Select Case wsContract.costPlusType
                    Case classContracts.classContract.enumCostPlusType.fee
                        irbCostToCost.SelectedIndex = 1
                    Case Else
                        irbCostToCost.SelectedIndex = 2
                End Select
            Case wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.fixedPercentComplete
                irbCostToCost.SelectedIndex = 3
            Case wsContract.completionCalculationMethod = enumContractCompletionCalculationMethod.fixedContractEarnings
                irbCostToCost.SelectedIndex = 4
        End Select

        ' Every value is loaded whatever the method; setEnabled then disables the inputs that do
        ' not apply.
        inbCostPlusFee.Value = wsContract.costPlusFee
        inbCostPlusPercent.Value = wsContract.costPlusPercent
        icbGuaranteedMaximum.Checked = wsContract.guaranteedMaximum
        inbGuaranteedMaximumValue.Value = wsContract.guaranteedMaximumValue
        icbSharedSavings.Checked = wsContract.sharedSavings
        inbSharedSavingsPercent.Value = wsContract.sharedSavingsPercent
        inbFixedPercentageComplete.Value = wsContract.fixedPercentageComplete
        inbFixedContractEarnings.Value = wsContract.fixedContractEarnings
        ' Loading is cleared before setEnabled because that method reads the checked states just
        ' set.
        loading = False
        setEnabled()
    End Sub

    Private Sub irbCostToCost_SelectedIndexChanged(sender As Object, e As EventArgs) Handles irbCostToCost.SelectedIndexChanged
        If Not loading Then
            ' Index mapping mirrors loadControls: 0 cost to cost, 1 cost-plus fee, 2 cost-plus
            ' percent, 3 fixed percent complete, 4 fixed contract earnings.
            Select Case irbCostToCost.SelectedIndex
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
            End Select
            setEnabled()
        End If
    End Sub


    Private Sub inbCostPlusFee_ChangeCommitted(sender As Object, e As EventArgs) Handles inbCostPlusFee.ChangeCommitted
        ' Numeric ChangeCommitted handlers write the committed value directly to the contract and
        ' do not consult the loading flag.
        wsContract.costPlusFee = inbCostPlusFee.Value
    End Sub

    Private Sub inbCostPlusPercent_ChangeCommitted(sender As Object, e As EventArgs) Handles inbCostPlusPercent.ChangeCommitted
        wsContract.costPlusPercent = inbCostPlusPercent.Value
    End Sub

    Private Sub icbGuaranteedMaximum_CheckedChanged(sender As Object, e As EventArgs) Handles icbGuaranteedMaximum.CheckedChanged
        If Not loading Then
            wsContract.guaranteedMaximum = icbGuaranteedMaximum.Checked
            ' This applies the guaranteed maximum and shared savings rules in setEnabled.
            setEnabled()
        End If
    End Sub

    Private Sub inbGuaranteedMaximumValue_ChangeCommitted(sender As Object, e As EventArgs) Handles inbGuaranteedMaximumValue.ChangeCommitted
        wsContract.guaranteedMaximumValue = inbGuaranteedMaximumValue.Value
    End Sub

    Private Sub icbSharedSavings_CheckedChanged(sender As Object, e As EventArgs) Handles icbSharedSavings.CheckedChanged
        If Not loading Then
            wsContract.sharedSavings = icbSharedSavings.Checked
            ' Applies the same rule as setEnabled's last shared savings line, alone, since only
            ' this checkbox changed.
            inbSharedSavingsPercent.Enabled = icbSharedSavings.Enabled AndAlso icbSharedSavings.Checked
        End If
    End Sub

    Private Sub inbSharedSavingsPercent_ChangeCommitted(sender As Object, e As EventArgs) Handles inbSharedSavingsPercent.ChangeCommitted
        wsContract.sharedSavingsPercent = inbSharedSavingsPercent.Value
    End Sub

    Private Sub inbFixedPercentageComplete_ChangeCommitted(sender As Object, e As EventArgs) Handles inbFixedPercentageComplete.ChangeCommitted
        wsContract.fixedPercentageComplete = inbFixedPercentageComplete.Value
    End Sub

    Private Sub inbFixedContractEarnings_ChangeCommitted(sender As Object, e As EventArgs) Handles inbFixedContractEarnings.ChangeCommitted
        wsContract.fixedContractEarnings = inbFixedContractEarnings.Value
    End Sub

    Private Sub setEnabled()
        ' Enabling cascades: with the percent option checked and guaranteed maximum unchecked, the
        ' maximum value, shared savings box and shared savings percent are all disabled even if
        ' the contract's sharedSavings is True.
        inbCostPlusFee.Enabled = irbCostPlusFee.Checked
        inbCostPlusPercent.Enabled = irbCostPlusPercent.Checked
        icbGuaranteedMaximum.Enabled = irbCostPlusPercent.Checked
        inbGuaranteedMaximumValue.Enabled = irbCostPlusPercent.Checked AndAlso icbGuaranteedMaximum.Checked
        icbSharedSavings.Enabled = irbCostPlusPercent.Checked AndAlso icbGuaranteedMaximum.Checked
        inbSharedSavingsPercent.Enabled = icbSharedSavings.Enabled AndAlso icbSharedSavings.Checked
        inbFixedPercentageComplete.Enabled = irbFixedPercentComplete.Checked
        inbFixedContractEarnings.Enabled = irbFixedContractEarnings.Checked
    End Sub

    Private Sub calc()

    End Sub

    ''' <summary>
    ''' The GetValue method returns the current value when editing is complete. 
    ''' </summary>
    Function GetValue() As Object Implements FarPoint.Win.Spread.CellType.ISubEditor.GetValue

        ' The edited values live in wsContract, so nothing is returned to the cell.
        Return Nothing

    End Function

    ''' <summary>
    ''' The GetSubEditorControl from the ISubEditor interface should return the Control.
    ''' </summary>
    Function GetSubEditorControl() As Control Implements FarPoint.Win.Spread.CellType.ISubEditor.GetSubEditorControl
        ' The control itself is the popup panel shown by the cell type.
        Return Me
    End Function


    ''' <summary>
    ''' The GetPreferredSize method is used by the cell type to control the size of the SubEditor window.
    ''' </summary>
    Function GetPreferredSize() As Size Implements FarPoint.Win.Spread.CellType.ISubEditor.GetPreferredSize
        Console.WriteLine("_GetPreferredSize:{0}", mySize)
        ' Returns the size captured in Load; before Load runs this is the default empty Size.
        Return mySize
    End Function

    ''' <summary>
    ''' The location of the popup editor panel can also be set by the CellType. The location of the SubEditor is in global coordinates, just like spread bounds.
    ''' </summary>
    ''' <param name="rect"></param>
    Function GetLocation(rect As Rectangle) As Point Implements FarPoint.Win.Spread.CellType.ISubEditor.GetLocation
        Console.WriteLine("GetLocation:{0}", rect)
        ' Nothing for the Point structure yields its default value of (0,0).
        Return Nothing
    End Function


    ''' <param name="msg"></param>
    ''' <param name="keyData">('Escape' key pressed -  'Enter' key pressed - 113 (0x71) is F2 - 114 (0x72) is F3 - 115 (0x73) is F4 - 116 (0x74) is F5 - 117 (0x75) is F6 - 118 (0x76) is F7 - 119 (0x77) is F8 - 120 (0x78) is F9 - 121 (0x79) is F10 - 122 (0x7A) is F11 - 123 (0x7B) is F12)</param>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        ' Enter and Escape do not return early, so after their events the key still reaches the
        ' base ProcessCmdKey at the end and its result is returned.
        Select Case keyData
            Case Keys.Enter
                ' ValueChanged is raised before CloseUp, so listeners see the change notice before
                ' the close notice.
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
                RaiseEvent CloseUp(Me, EventArgs.Empty)
            Case Keys.Escape
                ' Restores the snapshot from SetValue, discarding edits that the handlers already
                ' wrote into the contract.
                completionCalculationMethodBackup.undo(wsContract)
                RaiseEvent CloseUp(Me, EventArgs.Empty)
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)


        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


#End Region

End Class
