Imports C1.Win.C1Command

''' <summary>
''' A workbook context menu: a C1ContextMenu whose commands are registered with a command holder.
''' Every command click is passed on as itemSelected, and popup tells that the menu opens.
''' </summary>
Public Class classWbContextMenu

    Public WithEvents cm As C1ContextMenu
    ''' <summary>
    ''' Without a holder of its own the menu uses the application's holder (moduleSysGeneral.ch).
    ''' </summary>
    Public ch As C1CommandHolder

    ''' <summary>
    ''' True from the moment the menu pops up until it is closed.
    ''' </summary>
    Public ReadOnly Property poppedUp As Boolean
        Get
            Return _poppedUp
        End Get
    End Property
    Private _poppedUp As Boolean

    Public Event popup(ByVal sender As Object, ByVal e As EventArgs)
    Public Event itemSelected(ByVal sender As Object, ByVal e As C1Command)

    Public Sub New(ByVal name As String, ByVal ch As C1CommandHolder)
        If IsNothing(ch) Then ch = moduleSysGeneral.ch
        Me.ch = ch
        cm = New C1ContextMenu
        cm.Name = name
        ch.Commands.Add(cm)
    End Sub

    ''' <summary>
    ''' Adds a command at the end of the menu. delimiter draws a separator before it. The svg is
    ''' kept in UserData, so refreshCommandImageFromUserData can redraw it after a theme change.
    ''' </summary>
    Public Function Add(ByVal name As String, ByVal shortcutText As String, ByVal text As String, ByVal toolTipText As String, ByVal delimiter As Boolean, ByVal svg As Byte()) As C1Command
        Dim cmnd As New C1Command
        With cmnd
            .Name = name
            .ShortcutText = shortcutText
            .Text = text
            .ToolTipText = toolTipText
            .UserData = svg
        End With
        Using vg As New classVectorGraphics
            cmnd.Image = vg.getResourceImage(svg, defaultSmallImageSizeInTwips)
        End Using
        ch.Commands.Add(cmnd)

        Dim link As New C1CommandLink(cmnd)
        link.Delimiter = delimiter
        link.SortOrder = cm.CommandLinks.Count
        cm.CommandLinks.Add(link)

        AddHandler cmnd.Click, AddressOf cmnd_Click
        Return cmnd
    End Function

    ''' <summary>
    ''' Finds a command of the menu by its name. cmnd is left unchanged when none matches.
    ''' </summary>
    Public Shared Function tryGetCommandByName(ByRef cmnd As C1Command, ByVal menu As classWbContextMenu, ByVal name As String) As Boolean
        For Each link As C1CommandLink In menu.cm.CommandLinks
            If Not IsNothing(link.Command) AndAlso link.Command.Name = name Then
                cmnd = link.Command
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub setSideCaption(ByVal text As String)
        cm.SideCaption.Text = text
    End Sub

    Private Sub cmnd_Click(ByVal sender As Object, ByVal e As ClickEventArgs)
        RaiseEvent itemSelected(Me, CType(sender, C1Command))
    End Sub

    Private Sub cm_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles cm.Popup
        _poppedUp = True
        RaiseEvent popup(Me, e)
    End Sub

    Private Sub cm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles cm.Closed
        _poppedUp = False
    End Sub

End Class
