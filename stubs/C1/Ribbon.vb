' Stand-in for ComponentOne Ribbon for WinForms, namespace C1.Win.Ribbon (not the vendor's code), written from this
' project's calls: the ribbon, status bar and ribbon form, the ribbon items built in the designers (buttons, toggle
' and split buttons with toggle groups, menus, combo boxes, track bars, galleries, tool bars...), their item
' collections (Add/Insert/Contains/Item(name)) and the events the project handles.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace C1.Win.Ribbon

    Public Enum ToolTipGradient
        None
        Solid
        Linear
    End Enum

    Public Enum ViewMode
        RibbonView
        Simplified
    End Enum

    ''' <summary>
    ''' These settings are only stored here: the ribbon and status bar show their tooltips with a
    ''' plain WinForms ToolTip that never reads them, unlike ComponentOne, where they style the
    ''' ribbon's tooltips.
    ''' </summary>
    Public Class ToolTipSettings
        Public Property BackColor As Color = SystemColors.Info
        Public Property BackgroundGradient As ToolTipGradient = ToolTipGradient.Solid
        Public Property Border As Boolean = True
        Public Property RoundedCorners As Boolean
        Public Property Shadow As Boolean = True
        Public Property UseFading As Boolean
        Public Property Font As Font
    End Class

    ''' <summary>Containers whose items belong to the ribbon tree (used for toggle groups and repaints).</summary>
    Friend Interface IRibbonItemContainer
        Function ChildItems() As IEnumerable(Of RibbonItem)
    End Interface

    ''' <summary>Base of every ribbon element: keeps its properties and knows the collection owner it was added to.</summary>
    <ToolboxItem(False)>
    Public Class RibbonItem : Inherits Component : Implements IRibbonItemContainer
        Private _text As String = ""
        Private _visible As Boolean = True
        Private _enabled As Boolean = True
        Private _smallImage As Image
        Private _largeImage As Image
        Friend _parent As Object

        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property ToolTip As String = ""
        Public Property CanBeAddedToQat As Boolean = True
        Public ReadOnly Property IconSet As New C1.Framework.IconSet

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                Changed()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                Changed()
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                Changed()
            End Set
        End Property
        Public Property SmallImage As Image
            Get
                Return _smallImage
            End Get
            Set(value As Image)
                _smallImage = value
                Changed()
            End Set
        End Property
        Public Property LargeImage As Image
            Get
                Return _largeImage
            End Get
            Set(value As Image)
                _largeImage = value
                Changed()
            End Set
        End Property

        ''' <summary>The item, ribbon or status bar whose collection holds this item.</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>The status bar this item sits in (directly or nested), or Nothing.</summary>
        Public ReadOnly Property StatusBar As C1StatusBar
            Get
                Return TryCast(Root(), C1StatusBar)
            End Get
        End Property

        Public Event Click As EventHandler

        ''' <summary>Items compare by reference (formMain2 uses Select Case on a PressedButton).</summary>
        Public Shared Operator =(a As RibbonItem, b As RibbonItem) As Boolean
            Return a Is b
        End Operator
        Public Shared Operator <>(a As RibbonItem, b As RibbonItem) As Boolean
            Return a IsNot b
        End Operator

        Public Sub PerformClick()
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub
        Protected Overridable Sub OnClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        ''' <summary>Top of the ownership chain: a C1Ribbon/C1StatusBar, or the outermost item.</summary>
        Friend Function Root() As Object
            Dim o As Object = Me
            Do While TypeOf o Is RibbonItem AndAlso DirectCast(o, RibbonItem)._parent IsNot Nothing
                o = DirectCast(o, RibbonItem)._parent
            Loop
            Return o
        End Function

        ''' <summary>Small image shown for the item: SmallImage, else the icon set's small icon.</summary>
        Friend Function DisplayImage(large As Boolean) As Image
            If large AndAlso _largeImage IsNot Nothing Then Return _largeImage
            If _smallImage IsNot Nothing Then Return _smallImage
            Return IconSet.GetImage(If(large, 32, 16))
        End Function

        Friend Overridable Function ChildItems() As IEnumerable(Of RibbonItem) Implements IRibbonItemContainer.ChildItems
            Return New RibbonItem() {}
        End Function

        ''' <summary>Repaints the control that shows this item.</summary>
        Protected Sub Changed()
            Dim c As Control = TryCast(Root(), Control)
            If c IsNot Nothing AndAlso Not c.IsDisposed Then c.Invalidate()
        End Sub
    End Class

    ''' <summary>Item collection; Owner becomes the Parent of added items (Nothing: links only, as in the QAT).</summary>
    Public Class RibbonCollectionBase(Of T As RibbonItem) : Inherits Collection(Of T)
        Friend ReadOnly Owner As Object

        Friend Sub New(owner As Object)
            Me.Owner = owner
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each i As T In Me
                    If i IsNot Nothing AndAlso i.Name = name Then Return i
                Next
                Return Nothing
            End Get
        End Property

        Public Overloads Function Contains(name As String) As Boolean
            Return Item(name) IsNot Nothing
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            If Owner IsNot Nothing AndAlso item IsNot Nothing Then item._parent = Owner
            Changed()
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            If Owner IsNot Nothing AndAlso item IsNot Nothing Then item._parent = Owner
            Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim i As T = Me(index)
            MyBase.RemoveItem(index)
            If Owner IsNot Nothing AndAlso i IsNot Nothing AndAlso i._parent Is Owner Then i._parent = Nothing
            Changed()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each i As T In Me
                If Owner IsNot Nothing AndAlso i IsNot Nothing AndAlso i._parent Is Owner Then i._parent = Nothing
            Next
            MyBase.ClearItems()
            Changed()
        End Sub

        Private Sub Changed()
            Dim root As Object = Owner
            If TypeOf root Is RibbonItem Then root = DirectCast(root, RibbonItem).Root()
            Dim c As Control = TryCast(root, Control)
            If c IsNot Nothing AndAlso Not c.IsDisposed Then
                c.PerformLayout()
                c.Invalidate()
            End If
        End Sub
    End Class

    Public Class RibbonItemCollection : Inherits RibbonCollectionBase(Of RibbonItem)
        Friend Sub New(owner As Object)
            MyBase.New(owner)
        End Sub
        ''' <summary>Adds a new RibbonButton with the given text and returns it.</summary>
        Public Overloads Function Add(text As String) As RibbonButton
            Dim b As New RibbonButton With {.Text = text}
            Add(b)
            Return b
        End Function
    End Class

    Public Class RibbonTabCollection : Inherits RibbonCollectionBase(Of RibbonTab)
        Friend Sub New(owner As Object)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class RibbonGroupCollection : Inherits RibbonCollectionBase(Of RibbonGroup)
        Friend Sub New(owner As Object)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class RibbonButton : Inherits RibbonItem
        Public Property ShortcutKeys As Keys
    End Class

    Public Class RibbonLabel : Inherits RibbonItem
    End Class

    Public Class RibbonSeparator : Inherits RibbonItem
    End Class

    ''' <summary>Toggle button. With a ToggleGroupName, the buttons of that name under the same ribbon or status
    ''' bar are exclusive; each of them raises PressedButtonChanged when the group's pressed button changes.</summary>
    Public Class RibbonToggleButton : Inherits RibbonButton
        Private _pressed As Boolean
        Public Property CanDepress As Boolean = True
        Public Property ToggleGroupName As String = ""
        Public ReadOnly Property PressedIconSet As New C1.Framework.IconSet

        Public Event PressedChanged As EventHandler
        Public Event PressedButtonChanged As EventHandler

        Public Property Pressed As Boolean
            Get
                Return _pressed
            End Get
            Set(value As Boolean)
                If value = _pressed Then Exit Property
                Dim group As List(Of RibbonToggleButton) = GroupMembers()
                _pressed = value
                If value Then
                    For Each b As RibbonToggleButton In group
                        If b IsNot Me AndAlso b._pressed Then
                            b._pressed = False
                            b.Changed()
                            b.OnPressedChanged(EventArgs.Empty)
                        End If
                    Next
                End If
                Changed()
                OnPressedChanged(EventArgs.Empty)
                If Not String.IsNullOrEmpty(ToggleGroupName) Then
                    For Each b As RibbonToggleButton In group
                        b.OnPressedButtonChanged(EventArgs.Empty)
                    Next
                End If
            End Set
        End Property

        ''' <summary>The pressed button of this button's toggle group (Nothing when none is pressed).</summary>
        Public Property PressedButton As RibbonToggleButton
            Get
                For Each b As RibbonToggleButton In GroupMembers()
                    If b._pressed Then Return b
                Next
                Return Nothing
            End Get
            Set(value As RibbonToggleButton)
                If value IsNot Nothing Then
                    value.Pressed = True
                Else
                    For Each b As RibbonToggleButton In GroupMembers()
                        b.Pressed = False
                    Next
                End If
            End Set
        End Property

        Protected Overridable Sub OnPressedChanged(e As EventArgs)
            RaiseEvent PressedChanged(Me, e)
        End Sub
        Protected Overridable Sub OnPressedButtonChanged(e As EventArgs)
            RaiseEvent PressedButtonChanged(Me, e)
        End Sub

        ''' <summary>A click toggles the button; a pressed grouped button that cannot depress stays pressed.</summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            If Not _pressed Then
                Pressed = True
            ElseIf CanDepress Then
                Pressed = False
            End If
            MyBase.OnClick(e)
        End Sub

        Friend Function GroupMembers() As List(Of RibbonToggleButton)
            Dim l As New List(Of RibbonToggleButton)
            If String.IsNullOrEmpty(ToggleGroupName) Then
                l.Add(Me)
                Return l
            End If
            CollectToggles(TryCast(Root(), IRibbonItemContainer), l, New HashSet(Of Object))
            If Not l.Contains(Me) Then l.Add(Me)
            Return l
        End Function

        Private Sub CollectToggles(c As IRibbonItemContainer, l As List(Of RibbonToggleButton), seen As HashSet(Of Object))
            If c Is Nothing OrElse Not seen.Add(c) Then Exit Sub
            Dim tb As RibbonToggleButton = TryCast(c, RibbonToggleButton)
            If tb IsNot Nothing AndAlso tb.ToggleGroupName = ToggleGroupName AndAlso Not l.Contains(tb) Then l.Add(tb)
            For Each i As RibbonItem In c.ChildItems
                CollectToggles(i, l, seen)
            Next
        End Sub
    End Class

    Public Class RibbonToggleGroup : Inherits RibbonItem
        ''' <summary>
        ''' Nothing reads AllowAllButtonsUp in this stub; whether a pressed grouped toggle button
        ''' can be clicked up depends only on its own CanDepress. In ComponentOne, this setting
        ''' decides whether a toggle group may have no button pressed.
        ''' </summary>
        Public Property AllowAllButtonsUp As Boolean = True
    End Class

    ''' <summary>Split button: a button part (toggling when ToggleOnClick) and a drop-down of Items.</summary>
    Public Class RibbonSplitButton : Inherits RibbonItem
        Private _pressed As Boolean
        Public Property ToggleOnClick As Boolean
        Public ReadOnly Property PressedIconSet As New C1.Framework.IconSet
        Public ReadOnly Property Items As New RibbonItemCollection(Me)
        Public Event PressedChanged As EventHandler

        Public Property Pressed As Boolean
            Get
                Return _pressed
            End Get
            Set(value As Boolean)
                If value = _pressed Then Exit Property
                _pressed = value
                Changed()
                RaiseEvent PressedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnClick(e As EventArgs)
            If ToggleOnClick Then Pressed = Not Pressed
            MyBase.OnClick(e)
        End Sub
        Friend Overrides Function ChildItems() As IEnumerable(Of RibbonItem)
            Return Items
        End Function
    End Class

    Public Class RibbonMenu : Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonItemCollection(Me)
        Public Property GripHandleVisible As Boolean
        Public Property MaxDropDownItems As Integer
        ''' <summary>Raised just before the menu's items are shown.</summary>
        Public Event DropDown As EventHandler

        Friend Sub OnDropDown()
            RaiseEvent DropDown(Me, EventArgs.Empty)
        End Sub
        Friend Overrides Function ChildItems() As IEnumerable(Of RibbonItem)
            Return Items
        End Function
    End Class

    Public Class RibbonGroup : Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonItemCollection(Me)
        Friend Overrides Function ChildItems() As IEnumerable(Of RibbonItem)
            Return Items
        End Function
    End Class

    Public Class RibbonTab : Inherits RibbonItem
        Public ReadOnly Property Groups As New RibbonGroupCollection(Me)
        Friend Overrides Function ChildItems() As IEnumerable(Of RibbonItem)
            Return Groups.Cast(Of RibbonItem)
        End Function
    End Class

    Public Class RibbonToolBar : Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonItemCollection(Me)
        Friend Overrides Function ChildItems() As IEnumerable(Of RibbonItem)
            Return Items
        End Function
    End Class

    Public Class RibbonTopToolBar : Inherits RibbonToolBar
    End Class
    Public Class RibbonConfigToolBar : Inherits RibbonToolBar
    End Class
    Public Class RibbonBottomToolBar : Inherits RibbonToolBar
    End Class

    ''' <summary>Quick access toolbar: ItemLinks only link items, they keep their own parent.</summary>
    Public Class RibbonQat : Inherits RibbonItem
        Public ReadOnly Property ItemLinks As New RibbonItemCollection(Nothing)
    End Class

    Public Class RibbonApplicationMenu : Inherits RibbonItem
        Public ReadOnly Property LeftPaneItems As New RibbonItemCollection(Me)
        Public ReadOnly Property BottomPaneItems As New RibbonItemCollection(Me)
        Friend Overrides Function ChildItems() As IEnumerable(Of RibbonItem)
            Return LeftPaneItems.Concat(BottomPaneItems)
        End Function
    End Class

    Public Class RibbonGallery : Inherits RibbonItem
        ''' <summary>
        ''' ItemSize and VisibleItems are only stored. In this stub the gallery has no items and is
        ''' drawn and clicked as a plain button, unlike the ComponentOne gallery, which shows a grid
        ''' of items.
        ''' </summary>
        Public Property ItemSize As Size
        Public Property VisibleItems As Integer
    End Class

    Public Class RibbonColorPicker : Inherits RibbonSplitButton
        Public Property Color As Color
        Public Property AutomaticColor As Color
        Public Property DefaultColor As Color
    End Class

    Public Class RibbonProgressBar : Inherits RibbonItem
        Private _value As Integer
        Public Property Minimum As Integer = 0
        Public Property Maximum As Integer = 100
        Public Property Width As Integer = 100
        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(value As Integer)
                _value = value
                Changed()
            End Set
        End Property
    End Class

    Public Class RibbonTrackBar : Inherits RibbonItem
        Private _value As Integer
        Public Property Minimum As Integer = 0
        Public Property Maximum As Integer = 10
        Public Property StepFrequency As Integer = 1
        Public Event ValueChanged As EventHandler

        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(value As Integer)
                If value = _value Then Exit Property
                _value = value
                Changed()
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>Combo box: Items are RibbonButtons; selecting one sets Text and raises SelectedIndexChanged.</summary>
    Public Class RibbonComboBox : Inherits RibbonItem
        Private _selectedIndex As Integer = -1
        Public ReadOnly Property Items As New RibbonItemCollection(Me)
        Public ReadOnly Property MenuItems As New RibbonItemCollection(Me)
        Public Property TextAreaWidth As Integer = 80
        Public Property CueBanner As String = ""
        Public Property MaxLength As Integer
        Public Property TextAlign As HorizontalAlignment
        Public Event SelectedIndexChanged As EventHandler
        Public Event ChangeCommitted As EventHandler

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Items.Count OrElse value = _selectedIndex Then Exit Property
                _selectedIndex = value
                If value >= 0 Then Text = Items(value).Text
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RibbonItem
            Get
                If _selectedIndex < 0 OrElse _selectedIndex >= Items.Count Then Return Nothing
                Return Items(_selectedIndex)
            End Get
        End Property

        ''' <summary>A user choice: selects the item and commits it.</summary>
        Friend Sub Commit(index As Integer)
            SelectedIndex = index
            RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonFontComboBox : Inherits RibbonComboBox
    End Class

    ''' <summary>Ribbon control docked at the top of its form: tabs of groups of items.</summary>
    <ToolboxItem(False)>
    Partial Public Class C1Ribbon : Inherits Control : Implements IRibbonItemContainer
        Implements System.ComponentModel.ISupportInitialize
        ' The designers bracket their settings with BeginInit/EndInit; nothing is deferred here.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private _selectedTab As RibbonTab
        Private _minimized As Boolean
        Public ReadOnly Property Tabs As New RibbonTabCollection(Me)
        Public ReadOnly Property ToolTipSettings As New ToolTipSettings
        Public Property ApplicationMenuHolder As RibbonApplicationMenu
        Public Property BottomToolBarHolder As RibbonBottomToolBar
        Public Property ConfigToolBarHolder As RibbonConfigToolBar
        Public Property QatHolder As RibbonQat
        Public Property TopToolBarHolder As RibbonTopToolBar
        Public Property CaptionAlignment As HorizontalAlignment
        Public Property ViewMode As ViewMode = ViewMode.RibbonView
        Public Event SelectedTabChanged As EventHandler
        Public Event MinimizedChanged As EventHandler

        Public Sub New()
            InitView()
            Dock = DockStyle.Top
        End Sub

        Public ReadOnly Property TopToolBar As RibbonTopToolBar
            Get
                Return TopToolBarHolder
            End Get
        End Property

        Public Property SelectedTab As RibbonTab
            Get
                If _selectedTab Is Nothing OrElse Not Tabs.Contains(_selectedTab) Then
                    _selectedTab = Tabs.FirstOrDefault(Function(t) t.Visible)
                End If
                Return _selectedTab
            End Get
            Set(value As RibbonTab)
                If value Is _selectedTab Then Exit Property
                _selectedTab = value
                Invalidate()
                RaiseEvent SelectedTabChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Minimized As Boolean
            Get
                Return _minimized
            End Get
            Set(value As Boolean)
                If value = _minimized Then Exit Property
                _minimized = value
                Height = DesiredHeight()
                Invalidate()
                RaiseEvent MinimizedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Function ChildItems() As IEnumerable(Of RibbonItem) Implements IRibbonItemContainer.ChildItems
            Dim l As New List(Of RibbonItem)(Tabs)
            For Each h As RibbonItem In {ApplicationMenuHolder, BottomToolBarHolder, ConfigToolBarHolder, QatHolder, TopToolBarHolder}
                If h IsNot Nothing Then l.Add(h)
            Next
            Return l
        End Function
    End Class

    ''' <summary>Status bar docked at the bottom: a left and a right pane of ribbon items.</summary>
    <ToolboxItem(False)>
    Partial Public Class C1StatusBar : Inherits Control : Implements IRibbonItemContainer
        Implements System.ComponentModel.ISupportInitialize
        ' The designers bracket their settings with BeginInit/EndInit; nothing is deferred here.
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public ReadOnly Property LeftPaneItems As New RibbonItemCollection(Me)
        Public ReadOnly Property RightPaneItems As New RibbonItemCollection(Me)
        Public ReadOnly Property ToolTipSettings As New ToolTipSettings
        Public Property SizingGrip As Boolean = True
        Public Property SmallImageList As ImageList

        Public Sub New()
            InitView()
            Dock = DockStyle.Bottom
            Height = 24
        End Sub

        Friend Function ChildItems() As IEnumerable(Of RibbonItem) Implements IRibbonItemContainer.ChildItems
            Return LeftPaneItems.Concat(RightPaneItems)
        End Function
    End Class

    Partial Public Class C1RibbonForm : Inherits Form
    End Class
End Namespace
