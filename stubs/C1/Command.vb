' Stand-in for ComponentOne Command (menus and docking tabs) for WinForms, namespace C1.Win.C1Command (not the
' vendor's code), written from this project's calls: command holders with their commands, context menus built
' from command links and attached to controls (shown on right click), command Click with ClickEventArgs, and
' the docking tab with its pages.
Imports System.ComponentModel

Namespace C1.Win.C1Command

    Public Enum VisualStyle
        Custom
        System
        Office2007Blue
        Office2010Blue
    End Enum

    Public Enum TabSizeModeEnum
        [Default]
        Fit
        FitTextDirection
    End Enum

    Public Enum TabStyleEnum
        [Default]
        Bordered
        Rounded
    End Enum

    Public Class ClickEventArgs : Inherits EventArgs
        ''' <summary>The link the command was clicked through (Nothing when run from code).</summary>
        Public ReadOnly Property CallerLink As C1CommandLink
        Public Sub New(callerLink As C1CommandLink)
            Me.CallerLink = callerLink
        End Sub
    End Class

    Public Delegate Sub ClickEventHandler(sender As Object, e As ClickEventArgs)

    Public Class C1Command : Inherits Component
        Public Property Name As String = ""
        Public Property Text As String = ""
        Public Property Image As Image
        Public Property ShortcutText As String = ""
        Public Property ToolTipText As String = ""
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Pressed As Boolean
        Public Property UserData As Object
        Public Event Click As ClickEventHandler

        Protected Friend Overridable Sub OnClick(e As ClickEventArgs)
            RaiseEvent Click(Me, e)
        End Sub
    End Class

    Public Class C1CommandLink : Inherits Component
        Private _text As String
        Public Property Command As C1Command
        Public Property SortOrder As Integer
        ''' <summary>Draws a separator before this link.</summary>
        Public Property Delimiter As Boolean
        Public Sub New()
        End Sub
        Public Sub New(command As C1Command)
            Me.Command = command
        End Sub
        ''' <summary>Own text, else the command's text.</summary>
        Public Property Text As String
            Get
                If Not String.IsNullOrEmpty(_text) Then Return _text
                Return If(Command Is Nothing, "", Command.Text)
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property
    End Class

    Public Class C1CommandLinks : Inherits System.Collections.ObjectModel.Collection(Of C1CommandLink)
        Public Sub AddRange(links As C1CommandLink())
            For Each l As C1CommandLink In links
                Add(l)
            Next
        End Sub
    End Class

    Public Enum ButtonLayoutEnum
        TextAndImage
        TextOnly
        ImageOnly
    End Enum

    Public Class SideCaption
        Public Property Text As String = ""
        Public Property CaptionLayout As ButtonLayoutEnum
        Public Property ForeColor As Color = Color.Black
        Public Property TextAlignment As StringAlignment
    End Class

    ''' <summary>Context menu of command links, shown as a ContextMenuStrip.</summary>
    Public Class C1ContextMenu : Inherits C1Command
        Public ReadOnly Property CommandLinks As New C1CommandLinks
        Public ReadOnly Property SideCaption As New SideCaption
        Public Property Font As Font
        Public Property VisualStyle As VisualStyle = VisualStyle.Custom
        Public Property VisualStyleBase As VisualStyle = VisualStyle.Office2010Blue
        ''' <summary>Raised before the menu is shown.</summary>
        Public Event Popup As EventHandler
        ''' <summary>Raised after the menu has closed.</summary>
        Public Event Closed As EventHandler

        ''' <summary>Raises Popup, then shows the visible links (ordered by SortOrder) at pos in control's coordinates.</summary>
        Public Sub ShowContextMenu(control As Control, pos As Point)
            RaiseEvent Popup(Me, EventArgs.Empty)
            Dim cms As New ContextMenuStrip
            If Font IsNot Nothing Then cms.Font = Font
            For Each l As C1CommandLink In CommandLinks.OrderBy(Function(x) x.SortOrder)
                Dim link As C1CommandLink = l
                If link.Command Is Nothing OrElse Not link.Command.Visible Then Continue For
                If link.Delimiter AndAlso cms.Items.Count > 0 Then cms.Items.Add(New ToolStripSeparator)
                Dim mi As New ToolStripMenuItem(link.Text, link.Command.Image)
                mi.Enabled = link.Command.Enabled
                mi.Checked = link.Command.Pressed
                mi.ShortcutKeyDisplayString = link.Command.ShortcutText
                mi.ToolTipText = link.Command.ToolTipText
                AddHandler mi.Click, Sub() link.Command.OnClick(New ClickEventArgs(link))
                cms.Items.Add(mi)
            Next
            AddHandler cms.Closed, Sub()
                                       RaiseEvent Closed(Me, EventArgs.Empty)
                                       control.BeginInvoke(New MethodInvoker(AddressOf cms.Dispose))
                                   End Sub
            cms.Show(control, pos)
        End Sub
    End Class

    ''' <summary>Owns commands and attaches context menus to controls.</summary>
    Public Class C1CommandHolder : Inherits Component
        Implements System.ComponentModel.ISupportInitialize
        ' The designers bracket their settings with BeginInit/EndInit; nothing is deferred here.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private ReadOnly menus As New Dictionary(Of Control, C1ContextMenu)
        Public ReadOnly Property Commands As New List(Of C1Command)
        Public Property Owner As Form

        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>Attaches menu to control (Nothing detaches); it opens on a right click.</summary>
        Public Sub SetC1ContextMenu(control As Control, menu As C1ContextMenu)
            If control Is Nothing Then Exit Sub
            If menu Is Nothing Then
                If menus.Remove(control) Then RemoveHandler control.MouseUp, AddressOf control_MouseUp
                Exit Sub
            End If
            If Not menus.ContainsKey(control) Then AddHandler control.MouseUp, AddressOf control_MouseUp
            menus(control) = menu
        End Sub

        Private Sub control_MouseUp(sender As Object, e As MouseEventArgs)
            Dim m As C1ContextMenu = Nothing
            If e.Button = MouseButtons.Right AndAlso menus.TryGetValue(DirectCast(sender, Control), m) Then
                m.ShowContextMenu(DirectCast(sender, Control), e.Location)
            End If
        End Sub
    End Class

    ''' <summary>Tab control whose pages are C1DockingTabPages.</summary>
    Public Class C1DockingTab : Inherits TabControl
        Implements System.ComponentModel.ISupportInitialize
        ' The designers bracket their settings with BeginInit/EndInit; nothing is deferred here.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private Shared ReadOnly created As New List(Of WeakReference)

        Public Property BorderStyle As BorderStyle
        Public Property TabSizeMode As TabSizeModeEnum
        Public Property TabsShowFocusCues As Boolean = True
        Public Property TabsSpacing As Integer
        Public Property TabStyle As TabStyleEnum

        Public Sub New()
            SyncLock created
                created.RemoveAll(Function(w) Not w.IsAlive)
                created.Add(New WeakReference(Me))
            End SyncLock
        End Sub

        ''' <summary>All docking tabs created and not yet disposed, in creation order.</summary>
        Public Function GetCreatedDockingTabs() As C1DockingTab()
            SyncLock created
                Return created.Select(Function(w) TryCast(w.Target, C1DockingTab)).
                    Where(Function(t) t IsNot Nothing AndAlso Not t.IsDisposed).ToArray
            End SyncLock
        End Function
    End Class

    Public Class C1DockingTabPage : Inherits TabPage
        Private _image As Image

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                If Parent IsNot Nothing Then Parent.Invalidate()
            End Set
        End Property

        Public ReadOnly Property IsSelected As Boolean
            Get
                Dim tc As TabControl = TryCast(Parent, TabControl)
                Return tc IsNot Nothing AndAlso tc.SelectedTab Is Me
            End Get
        End Property
        ''' <summary>Mouse-over state of the tab; this stand-in does not track it.</summary>
        Public ReadOnly Property IsHot As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>Mouse-down state of the tab; this stand-in does not track it.</summary>
        Public ReadOnly Property IsPressed As Boolean
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
