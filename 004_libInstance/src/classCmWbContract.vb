''' <summary>
''' Provides the right-click menu for a single contract row, with commands to edit, add, delete,
''' reopen or close a contract. The caller fills rowIndex and contract to say which row the menu
''' acts on, and setSideCaption replaces the default "Contract" side caption with text only. Only
''' the edit command is kept in a field; the others exist solely as menu entries.
''' </summary>
Public Class classCmWbContract
    Inherits libCommon.classWbContextMenu

    Private cmndEditContract As C1.Win.C1Command.C1Command

    Public Property rowIndex As Integer
    Public Property contract As libInstance.classContracts.classContract

    Public Sub new()
        MyBase.New("cmWbContract", Nothing)

        cm.SideCaption.Text = "Contract"
        cmndEditContract = Me.Add("cmndEditContract", "", "Edit Contract", "Edit this contract", False, My.Resources.Resources.svgEdit)
        Me.Add("cmndAddContract", "", "Add a new contract", "Add a new contract", False, My.Resources.Resources.svgNew)
        Me.Add("cmndDeleteContract", "", "Delete Contract", "Delete this contract", False, My.Resources.Resources.svgRemove)
        Me.Add("cmndReopenContract", "", "Reopen Contract", "Reopen this contract", False, My.Resources.Resources.svgBookOpen)
        Me.Add("cmndCloseContract", "", "Close Contract", "Close this contract", False, My.Resources.Resources.svgClose)
    End Sub

    Friend Sub setSideCaption(text As String)
        cm.SideCaption.Text = text
        cm.SideCaption.CaptionLayout = C1.Win.C1Command.ButtonLayoutEnum.TextOnly
    End Sub

End Class
