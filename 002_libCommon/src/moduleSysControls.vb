' Provides shared setup, measuring and navigation helpers for C1 WinForms controls: split
' containers, input panels and combo boxes, ribbon combo boxes, docking tabs, tree views, commands
' and task dialogs. Sizes are kept as twips constants and turned into pixels through
' twipsToPixels, while some widths are scaled back to 96-dpi units with dpi. Colours come from
' theme paths through getThemeColor and related helpers, and images are drawn by
' classVectorGraphics, so most setters follow the current theme and screen dpi. Tree helpers walk
' nodes recursively through Nodes and climb through ParentCollection.Parent, and the width helpers
' add getTvGraphicsWidth to measured text. Enum-backed combo boxes rely on classComboBoxItem,
' whose enumAttributes supply the title, tooltip and sort order.
Imports C1.Win.C1Command
Imports C1.Win.C1InputPanel
Imports C1.Win.TreeView
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Document
Imports C1.Win.Localization
Imports System.Drawing
Imports C1.Win.Ribbon
Imports C1.Framework
Imports C1.Win.C1Win7Pack
Imports C1.Win.C1Input
Imports C1.Win.C1Themes
Imports C1.Win.C1SplitContainer
Imports C1.Win.FlexReport


Public Module moduleSysControls
    Public Sub loadContextMenu(cm As C1ContextMenu, items As RibbonItemCollection)
        For Each ri As Object In items
            If ri.GetType = GetType(RibbonButton) Then
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sets the splitter width and header font, then sizes the header from a measured sample
    ''' string. When setPanels is True, each panel is then passed to setSplitterPanel.
    ''' </summary>
    Public Sub setSplitContainer(sc As C1SplitContainer, Optional setPanels As Boolean = True)
        sc.SplitterWidth = twipsToPixels(defaultSplitterWidthInTwips)
        ' The font is assigned before measuring because the header height below is measured with
        ' sc.Font.
        sc.Font = fonts.fontGroupDisplay.h4
        Using g As Graphics = sc.CreateGraphics
            ' Header height is the text height plus one item spacing above and one below. For
            ' example, a 16-pixel text height with a 3-pixel spacing gives 16 + 3 * 2 = 22.
            sc.HeaderHeight = measureTextSize("testing", g, sc.Font).Height + twipsToPixels(defaultItemSpacingInTwips) * 2
        End Using
        sc.SplitterWidth = twipsToPixels(defaultSplitterWidthInTwips)
        If setPanels Then
            For Each sp As C1SplitterPanel In sc.Panels
                setSplitterPanel(sp)
            Next
        End If
    End Sub
    Public Sub setSplitterPanel(splitterPanel As C1SplitterPanel)
    End Sub
    ''' <summary>
    ''' Masks the alignment with HAlign so that vertical bits are ignored. The LeftCenter and
    ''' RightCenter values fold into plain Left and Right. Any other result, including a value with
    ''' no horizontal bit, returns the caller's default.
    ''' </summary>
    Public Function getTextAlign(alignment As enumAlignment,
                                 Optional [default] As HorizontalAlignment = HorizontalAlignment.Left) As HorizontalAlignment
        Select Case alignment And enumAlignment.HAlign
            Case enumAlignment.HAlignLeft, enumAlignment.HAlignLeftCenter
                Return HorizontalAlignment.Left
            Case enumAlignment.HAlignCenter
                Return HorizontalAlignment.Center
            Case enumAlignment.HAlignRight, enumAlignment.HAlignRightCenter
                Return HorizontalAlignment.Right
            Case Else
                Return [default]
        End Select
    End Function
    ''' <summary>
    ''' Masks with VAlign and maps each of the three vertical flags to its VerticalAlignEnum member.
    ''' Other results return [default], and when the caller omits it that is Nothing, which is the
    ''' enum's zero value.
    ''' </summary>
    Public Function getVerticalAlignmentEnum(alignment As enumAlignment,
                                             Optional [default] As VerticalAlignEnum = Nothing) As VerticalAlignEnum
        Select Case alignment And enumAlignment.VAlign
            Case enumAlignment.VAlignTop
                Return VerticalAlignEnum.Top
            Case enumAlignment.VAlignMiddle
                Return VerticalAlignEnum.Middle
            Case enumAlignment.VAlignBottom
                Return VerticalAlignEnum.Bottom
            Case Else
                Return [default]
        End Select
    End Function
    ''' <summary>
    ''' Turns the drop-down into a non-editable list that shows only the drop-down button, has a
    ''' single border, keeps a fixed size and centres its text vertically.
    ''' </summary>
    Public Sub dropDownInitialize(dd As C1DropDownControl)
        dd.DropDownStyle = DropDownStyle.DropDownList
        dd.VisibleButtons = DropDownControlButtonFlags.DropDown
        dd.BorderStyle = BorderStyle.FixedSingle
        dd.AutoSize = False
        dd.VerticalAlign = VerticalAlignEnum.Middle
    End Sub
    ''' <summary>
    ''' Shows the standard InputBox with defaultResponse pre-filled. The result is tested by
    ''' comparing StrPtr of the response with StrPtr of String.Empty, not by its text. When they
    ''' match, the method returns False and defaultResponse keeps its old value. Otherwise the typed
    ''' text is written back and the method returns True.
    ''' </summary>
    Public Function tryGetInputBox(title As String, prompt As String, ByRef defaultResponse As String) As Boolean
        Dim emptyStringAddress As Long = StrPtr(String.Empty)
        Dim response As String = InputBox(prompt, title, defaultResponse)
        If StrPtr(response) = emptyStringAddress Then Return False
        ' Assigning to the function name sets the return value without leaving the function, so
        ' the next line still runs and copies the response out.
        tryGetInputBox = True
        defaultResponse = response
    End Function
    ''' <summary>
    ''' comboBox is ByRef, so when the caller passes Nothing, the caller's variable receives the
    ''' newly created InputComboBox.
    ''' </summary>
    Public Sub getComboBoxFromEnum(ByRef comboBox As InputComboBox, t As System.Type)
        If IsNothing(comboBox) Then comboBox = New InputComboBox
        ' Existing items are cleared before the box is bound, so it shows only the bound list.
        comboBox.Items.Clear()
        Dim li As List(Of enumAttributes) = getEnumAttributesList(t)
        ' Sort uses the default comparison of enumAttributes, so the displayed order comes from
        ' that type rather than from the declaration order of the enum.
        li.Sort()
        comboBox.DataSource = li
        ' The members are bound by property name, so enumAttributes must expose the properties
        ' title and value.
        comboBox.DisplayMember = "title"
        comboBox.ValueMember = "value"
    End Sub
    ''' <summary>
    ''' Child spacing is half the item spacing in both directions. For example, an item spacing of
    ''' 240 twips gives 120 twips horizontally and 120 twips vertically before conversion to pixels.
    ''' </summary>
    Public Sub setInputPanel(ip As C1InputPanel)
        ip.ChildSpacing = twipsToPixels(New Size(defaultItemSpacingInTwips / 2, defaultItemSpacingInTwips / 2))
        ip.Padding = twipsToPixels(defaultItemPaddinginTwips)
        For Each c As InputComponent In ip.Items
            ' The test is an exact type comparison, so a subclass of InputGroupHeader does not get
            ' the group padding.
            If c.GetType = GetType(InputGroupHeader) Then
                c.Padding = twipsToPixels(defaultInputGroupPaddinginTwips)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Computes the size that shows every item without scrolling. The width is the furthest right
    ''' edge of the non-header items and the height is the lowest bottom edge of all items, each
    ''' plus the panel padding. For example, right edges of 180 and 240, a bottom edge of 300 and
    ''' padding of 8 on each side give 256 by 316.
    ''' </summary>
    Public Function getInputPanelPreferredSize(ip As C1InputPanel) As Size
        ' Scrolling back to the origin makes GetItemBounds report positions in the unscrolled
        ' layout, so the right and bottom edges read below are absolute extents.
        ip.ScrollPosition = New Point(0, 0)
        ' Pending window messages, including other event handlers, run here before the bounds are
        ' read.
        Application.DoEvents()
        Dim w As Integer = 0
        Dim h As Integer = 0
        Dim r As Rectangle
        For Each ic As Object In ip.Items
            Dim rect As Rectangle = ip.GetItemBounds(ic)
            ' Group headers are left out of the width but still count toward the height.
            If Not ic.GetType = GetType(InputGroupHeader) Then
                w = Math.Max(w, rect.Right)
                r = Rectangle.Union(r, rect)
            End If
            h = Math.Max(h, rect.Bottom)
        Next
        ' Padding.Horizontal is the sum of the left and right padding, and Padding.Vertical the
        ' sum of the top and bottom padding.
        w += ip.Padding.Horizontal
        h += ip.Padding.Vertical
        Return New Size(w, h)
    End Function
    ''' <summary>
    ''' Measures each label's text in the panel font, adds the horizontal item padding and keeps the
    ''' largest value.
    ''' </summary>
    Public Function getInputLabelsMaxWidth(ip As C1InputPanel, ByVal ParamArray labels() As InputLabel) As Integer
        Dim maxLabelWidth As Integer = 0
        Dim padding As Padding = twipsToPixels(defaultItemPaddinginTwips)
        Using g As Graphics = ip.CreateGraphics
            For Each l As InputLabel In labels
                Dim size As Size = measureTextSize(l.Text, g, ip.Font)
                Dim labelWidth As Integer = size.Width + padding.Horizontal
                maxLabelWidth = Math.Max(maxLabelWidth, labelWidth)
            Next
        End Using
        ' Converts device pixels to 96-dpi units, so at 144 dpi a width of 150 pixels becomes 100.
        ' The division gives a Double, which is rounded back to Integer on return.
        Return maxLabelWidth * 96 / dpi.X
    End Function
    ''' <summary>
    ''' Sizes the image component to its image plus padding, scaled to 96-dpi units in the same way
    ''' as getInputLabelsMaxWidth. For example, a 48-pixel image with 8 pixels of padding at 192 dpi
    ''' gives (48 + 8) * 96 / 192 = 28. ii.Image must not be Nothing.
    ''' </summary>
    Public Sub refreshInputImageSize(ii As InputImage)
        Dim padding As Padding = twipsToPixels(defaultItemPaddinginTwips)
        ii.Width = (ii.Image.Size.Width + padding.Horizontal) * 96 / dpi.X
        ii.Height = (ii.Image.Size.Height + padding.Vertical) * 96 / dpi.Y
    End Sub
    ''' <summary>
    ''' calculates spacer X position to separate 2 items in inputpanel
    ''' the actual calculation is more something for resizes but will start with this anyway
    ''' it assumes for starters that you want the width of the component to be the width of the control
    ''' </summary>
    ''' <param name="ip"></param>
    ''' <param name="items"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getOptimalInputPanelSpacerWidth(ip As C1InputPanel, ByVal ParamArray items() As InputComponent) As Integer
        ' Starts with the fixed horizontal space: the panel padding plus the group indent.
        Dim x As Integer = ip.Padding.Horizontal + ip.GroupIndent
        For Each item As InputComponent In items
            Dim r As Rectangle = ip.GetItemBounds(item)
            x += r.Width
        Next
        ' Adds one child-spacing gap before, between and after the items, which is items.Count + 1
        ' gaps. For example, a panel 400 wide with padding 10, indent 20, two items of 100 and 120
        ' and spacing 5 leaves 400 - (10 + 20 + 220 + 15) = 135. The result is negative when the
        ' items already overflow the panel.
        x += ip.ChildSpacing.Width * (items.Count + 1)
        x = ip.Width - x
        Return x
    End Function
    ''' <summary>
    ''' Classifies a component by its exact runtime type. Components that take input return action,
    ''' and display-only ones such as labels, images, separators and progress bars return info.
    ''' Nothing returns unknown. A subclass or any unlisted type falls through the Select and
    ''' returns the enum's zero value.
    ''' </summary>
    Public Function getTooltpType(i As InputComponent) As enumTooltipType
        If IsNothing(i) Then Return enumTooltipType.unknown
        Select Case i.GetType
            Case GetType(InputButton)
                Return enumTooltipType.action
            Case GetType(InputCheckBox)
                Return enumTooltipType.action
            Case GetType(InputControlHost)
                Return enumTooltipType.action
            Case GetType(InputDataNavigator)
                Return enumTooltipType.action
            Case GetType(InputDropDown)
                Return enumTooltipType.action
            Case GetType(InputGroupHeader)
                Return enumTooltipType.info
            Case GetType(InputHtmlLabel)
                Return enumTooltipType.info
            Case GetType(InputImage)
                Return enumTooltipType.info
            Case GetType(InputLabel)
                Return enumTooltipType.info
            Case GetType(InputMaskedTextBox)
                Return enumTooltipType.action
            Case GetType(InputNumericBox)
                Return enumTooltipType.action
            Case GetType(InputOption)
                Return enumTooltipType.action
            Case GetType(InputProgressBar)
                Return enumTooltipType.info
            Case GetType(InputRadioButton)
                Return enumTooltipType.action
            Case GetType(InputSeparator)
                Return enumTooltipType.info
            Case GetType(InputTextBox)
                Return enumTooltipType.action
            Case GetType(InputTimePicker)
                Return enumTooltipType.action
            Case GetType(InputTrackBar)
                Return enumTooltipType.action
        End Select
    End Function
    ''' <summary>
    ''' Checking Contains by name first means that a missing name returns Nothing instead of going
    ''' through the indexer.
    ''' </summary>
    Public Function getRibbonItem(rc As RibbonItemCollection, name As String) As RibbonItem
        If rc.Contains(name) Then
            Return rc.Item(name)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Writes each tab, group and item name to the console, depth first, one line per element.
    ''' </summary>
    Public Sub ribbonListItems(r As C1Ribbon)
        For Each t As RibbonTab In r.Tabs
            Console.WriteLine("Tab:{0}", t.Name)
            For Each g As RibbonGroup In t.Groups
                Console.WriteLine("Group:{0}", g.Name)
                For Each i As RibbonItem In g.Items
                    Console.WriteLine("Item:{0}", i.Name)
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Expects the items' Tag values to be numbers in ascending order. The method finds the first
    ''' item whose value is at least the target and returns the previous item instead when that one
    ''' is strictly closer, so a tie goes to the larger value. A target above every value gives the
    ''' last index, and an empty list gives -1.
    ''' </summary>
    Public Function getRcbIndexNearest(rcb As RibbonComboBox, target As Single) As Integer
        Dim returnIndex As Integer = rcb.Items.Count - 1
        For index As Integer = 0 To rcb.Items.Count - 1
            ' Tag is converted implicitly to Single, so a non-numeric Tag throws an
            ' InvalidCastException.
            Dim value As Single = rcb.Items(index).Tag
            If target <= value Then
                If index > 0 Then
                    ' For example, with tags 8, 10 and 12 and a target of 10.9, the first value at
                    ' or above the target is 12. Because 10.9 - 10 = 0.9 is less than 12 - 10.9 =
                    ' 1.1, the method returns index 1. With a target of 11 the two distances are
                    ' equal, so it returns index 2.
                    If target - CSng(rcb.Items(index - 1).Tag) < value - target Then
                        returnIndex = index - 1
                        Exit For
                    Else
                        returnIndex = index
                        Exit For
                    End If
                Else
                    returnIndex = index
                    Exit For
                End If
            End If
        Next
        Return returnIndex
    End Function
    ''' <summary>
    ''' Returns the width of the widest item text in the body font plus the horizontal value-cell
    ''' padding. For example, a widest text of 57 pixels plus 6 pixels of padding gives 63.
    ''' </summary>
    Public Function getOptimizedRcbTextAreaWidth(g As Graphics, rcb As RibbonComboBox) As Integer
        Dim maxWidth As Integer = 0
        For Each li In rcb.Items
            maxWidth = Math.Max(maxWidth, measureTextSize(li.text, g, fonts.fontGroupDisplay.body).Width)
        Next
        maxWidth += twipsToPixels(defaultValueCellPaddingInTwips.Horizontal)
        ' The floor of 1 keeps the result positive when there are no items and no padding.
        maxWidth = Math.Max(maxWidth, 1)
        Return maxWidth
    End Function
    ''' <summary>
    ''' Converts a box filled with items into a data-bound box that maps each item's Tag to its
    ''' text. A BindingSource over a dictionary exposes KeyValuePair entries, which is why the
    ''' members are bound to Key and Value.
    ''' </summary>
    Public Sub initializeInputComboBox(icb As InputComboBox)
        Dim d As New Dictionary(Of Double, String)
        For Each ic As Object In icb.Items
            ' Tag is read late-bound and converted to Double. A Tag that cannot convert throws,
            ' and two items with the same numeric Tag make Dictionary.Add throw an
            ' ArgumentException.
            d.Add(ic.tag, ic.text)
        Next
        ' The items are cleared only after their tags and texts have been copied into the
        ' dictionary, which then becomes the only source of entries.
        icb.Items.Clear()
        icb.DataSource = New BindingSource(d, Nothing)
        icb.ValueMember = "Key"
        icb.DisplayMember = "Value"
    End Sub
    ''' <summary>
    ''' you should set lateral down first
    ''' </summary>
    ''' <param name="icb"></param>
    ''' <param name="enumType"></param>
    ''' <param name="filter"></param>
    ''' <remarks></remarks>
    Public Sub loadComboBoxWithEnum(icb As InputComboBox, enumType As System.Type, Optional filter As Integer = Nothing, Optional sort As Boolean = True)
        ' Creates one classComboBoxItem per enum member, keeps the members that pass the filter,
        ' sorts them by their attribute order when sort is True, and binds the list with the enum
        ' value as the value member.
        icb.Items.Clear() ' gives a warning if already set
        Dim li As New List(Of classComboBoxItem)
        For Each e As [Enum] In [Enum].GetValues(enumType).Cast(Of [Enum])()
            Dim item As New classComboBoxItem(e)
            ' filter defaults to Nothing, which is 0 for an Integer, so by default, and also for a
            ' negative filter, every member is kept.
            If filter > 0 Then
                ' The member name is parsed back to its value and converted to Integer, so this
                ' branch needs an enum whose values fit in an Integer.
                Dim value As Integer = [Enum].Parse(enumType, item.value.ToString)
                ' A member is kept when it shares at least one bit with filter and is smaller than
                ' filter. For example, filter 6 (binary 110) keeps 2 and 4 but drops 1, 8 and 6
                ' itself.
                If (value And filter) <> 0 AndAlso value < filter Then li.Add(item)
            Else
                loadComboBoxWithEnum_add(icb, item)
                li.Add(item)
            End If
        Next
        If sort Then li.Sort()
        icb.DataSource = li
        icb.ValueMember = "value"
        icb.DisplayMember = "attributes" '<-- a little foul work around for the controls.. doesn't answer to "objectname.property"
    End Sub
    Private Sub loadComboBoxWithEnum_add(icb As InputComboBox, comboBoxItem As classComboBoxItem)
        Dim item As InputOption = New InputOption With {
            .Text = comboBoxItem.attributes.title
        }
        item.ToolTipText = comboBoxItem.attributes.tooltip
        item.Tag = comboBoxItem.value
    End Sub
    ''' <summary>
    ''' Returns the index of the first item whose Tag equals obj, or -1 when none does. The shared
    ''' Object.Equals treats two Nothing values as equal, but boxed values of different types do not
    ''' match, so the Integer 1 does not find a Tag that holds the Double 1.0.
    ''' </summary>
    Public Function inputComboBoxIndexFromTag(icb As InputComboBox, obj As Object) As Integer
        Dim returnIndex As Integer = -1
        For index As Integer = 0 To icb.Items.Count - 1
            If Object.Equals(obj, icb.Items(index).Tag) Then
                returnIndex = index
                Exit For
            End If
        Next
        Return returnIndex
    End Function
    ''' <summary>
    ''' acquires a list of the enumerator and its attributes
    ''' 6/13/21 
    ''' this function use should be discontinued and the classComboBoxItem (below) used instead
    ''' </summary>
    ''' <typeparam name="E"></typeparam>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumAttribute(Of E)(ByVal value As E) As enumAttributes
        ' Reads the enumAttributes of one enum member. The member is looked up by the name that
        ' ToString gives.
        Dim type As Type = value.[GetType]()
        ' A value whose runtime type is not an enum throws an ArgumentException here.
        If Not type.IsEnum Then Throw New ArgumentException(String.Format("Type '{0}' is not Enum", type))
        Dim memberInfos As MemberInfo() = type.GetMember(value.ToString())
        ' A combined flags value or an undefined number has no member with its ToString name, so
        ' those values throw here instead of returning Nothing.
        If memberInfos.Length = 0 Then Throw New ArgumentException(String.Format("Member '{0}' not found in type '{1}'", value, type.Name))
        Dim attributes As Object() = memberInfos(0).GetCustomAttributes(GetType(enumAttributes), False)
        ' A member without an enumAttributes attribute returns Nothing.
        If attributes.Length = 0 Then
            Return Nothing
        Else
            Return CType(attributes(0), enumAttributes)
        End If
    End Function
    ''' <summary>
    ''' Pairs an enum value with its enumAttributes. title and CompareTo read through attributes, so
    ''' a member without the attribute makes either of them throw a NullReferenceException.
    ''' </summary>
    Public Class classComboBoxItem
        Implements IComparable(Of classComboBoxItem)
        Public Property value As [Enum]
        Public Property attributes As enumAttributes
        Public ReadOnly Property title As String
            Get
                Return attributes.title
            End Get
        End Property
        Sub New(value As [Enum])
            Me.value = value
            ' The attribute is looked up on the field that has the value's name. A combined or
            ' undefined value has no such field, so GetField returns Nothing and
            ' GetCustomAttribute throws.
            Me.attributes = TryCast(Attribute.GetCustomAttribute(value.GetType.GetField(value.ToString), GetType(enumAttributes)), enumAttributes)
        End Sub

        Public Overloads Shared Narrowing Operator CType(ByVal x As classComboBoxItem) As Integer
            Stop
        End Operator
        ''' <summary>
        ''' Orders items by ascending attributes.order, which is the order List.Sort produces in
        ''' loadComboBoxWithEnum.
        ''' </summary>
        Public Function CompareTo(other As classComboBoxItem) As Integer Implements IComparable(Of classComboBoxItem).CompareTo
            Return Me.attributes.order.CompareTo(other.attributes.order)
        End Function
    End Class
    ''' <summary>
    ''' drop down host control with image
    ''' </summary>
    ''' <remarks></remarks>
    Public Class classDropDownHost
        Inherits InputControlHost
        ''' <summary>
        ''' Each instance creates and hosts its own new C1DropDownControl.
        ''' </summary>
        Sub New()
            MyBase.New(New C1.Win.C1Input.C1DropDownControl)
        End Sub
    End Class
    Public Class classDropDownHostList
        Inherits InputControlHost
        ''' <summary>
        ''' Each instance creates and hosts its own new ListBox.
        ''' </summary>
        Sub New()
            MyBase.New(New ListBox)
        End Sub
    End Class
    ''' <summary>
    ''' Draws the tab image from the vector bytes kept in the page's Tag, tinted with the colour for
    ''' the tab's current state. The image reflects only the state at the time of the call. A Tag
    ''' that is not a Byte array throws an InvalidCastException.
    ''' </summary>
    Public Sub setDtpImage(dtp As C1DockingTabPage)
        Dim vg As New classVectorGraphics
        If Not dtp Is Nothing Then
            Dim forecolor As Color = getTabImageForecolor(dtp)
            dtp.Image = vg.getResourceImage(CType(dtp.Tag, Byte()), defaultSmallImageSizeInTwips, forecolor)
        End If
    End Sub
    ''' <summary>
    ''' Picks a theme colour path from the tab state. Disabled takes precedence; an enabled selected
    ''' tab is checked for pressed, then hot, then plain selected; an unselected tab is checked for
    ''' hot, then default. The path is resolved with Color.Red as the fallback colour.
    ''' </summary>
    Public Function getTabImageForecolor(dtp As C1DockingTabPage) As Color
        Dim path As String = ""
        If Not dtp Is Nothing Then
            If dtp.Enabled Then
                If dtp.IsSelected Then
                    If dtp.IsPressed Then
                        ' enabled pushed (selected and mouse down)
                        path = "C1Command\C1DockingTab\Tabs\Pressed\ForeColor"
                    ElseIf dtp.IsHot Then
                        ' enabled selected and mouse over
                        path = "C1Command\C1DockingTab\Tabs\SelectedHot\ForeColor"
                    Else
                        ' enable selected
                        path = "C1Command\C1DockingTab\Tabs\Selected\ForeColor"
                    End If
                Else
                    If dtp.IsHot Then
                        ' enabled not selected and mouse over
                        path = "C1Command\C1DockingTab\Tabs\Hot\ForeColor"
                    Else
                        ' enabled idle
                        path = "C1Command\C1DockingTab\Tabs\Default\ForeColor"
                    End If
                End If
            Else
                path = "C1Command\C1DockingTab\Tabs\Disabled\ForeColor"
            End If
        End If
        Return getThemeColor(path, Color.Red)
    End Function
    ''' <summary>
    ''' Gathers the tab pages of every docking tab created from dt and adds them to dt's own
    ''' TabPages.
    ''' </summary>
    Public Sub dockingTabDockAllTabPages(dt As C1DockingTab)
        Dim alldt As C1DockingTab() = dt.GetCreatedDockingTabs()
        ' Both loops run from the end, which keeps the remaining indices valid if adding a page
        ' removes it from its source collection. As a result, pages arrive in reverse order.
        For index As Integer = alldt.Count - 1 To 0 Step -1
            Dim dti As C1DockingTab = alldt(index)
            For innerIndex As Integer = dti.TabPages.Count - 1 To 0 Step -1
                dt.TabPages.Add(dti.TabPages(innerIndex))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Colours a drawn tree element from the theme's node palette, using the selected background
    ''' and forecolor for a selected node and the default ones otherwise, with black as the fallback
    ''' forecolor. Only element.Style is changed.
    ''' </summary>
    Public Sub KLUDGE_FixTreeviewStyle(tv As C1TreeView, node As C1TreeNode, ByRef element As C1.Framework.Element)
        Dim theme As C1Theme = getApplicationTheme()
        If node.Selected Then
            element.Style.BackBrush = getThemeBackgroundBrush("C1TreeView\Palette\Backgrounds\SelectedNodeBackground", , , theme)
            element.Style.ForeColor = getThemeColor("C1TreeView\Palette\Colors\SelectedNodeForeColor", Color.Black, theme)
        Else
            element.Style.BackBrush = getThemeBackgroundBrush("C1TreeView\Palette\Backgrounds\DefaultNodeBackground", , , theme)
            element.Style.ForeColor = getThemeColor("C1TreeView\Palette\Colors\DefaultNodeForeColor", Color.Black, theme)
        End If
    End Sub
    Public Function getTreeViewSize(tv As C1TreeView) As Drawing.Size
        'gets greatest number of levels
        ' kind of sloppy, but a overwrite if you could
        Dim maxLevel As Integer = 0
        Dim maxWidth As Integer = 0
        ' Walks the whole tree once through the flattened node list to find the deepest Level.
        For Each n As C1TreeNode In getTreeViewNodes(tv)
            maxLevel = Math.Max(maxLevel, n.Level)
        Next
        ' calculate an estimate - an estimate is just an estimate but better than nothing
        maxWidth = (maxLevel + 2) * twipsToPixels(defaultSmallImageSizeInTwips.Width)
        For Each c As C1TreeColumn In tv.Columns
            maxWidth += c.Width
        Next
        ' The height is always 0. For example, a deepest level of 2, a small image 16 pixels wide
        ' and columns of 100 and 50 give (2 + 2) * 16 + 150 = 214.
        Return New Size(maxWidth, 0)
    End Function
    ''' <summary>
    ''' if the theme changes write over it, to get column 0's width with all the stuff its supposed to accommodate
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <param name="minTextWidth"></param>
    ''' <param name="maxTextWidth"></param>
    ''' <param name="maxTotalWidth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getTreeViewColumn0Width(tv As C1TreeView, minTextWidth As Integer, maxTextWidth As Integer, Optional maxTotalWidth As Integer = Integer.MaxValue) As Integer
        ' Starts the recursion at the root nodes with level 0.
        Return getTreeViewColumn0Width(tv, tv.Nodes, 0, minTextWidth, maxTextWidth, maxTotalWidth)
    End Function
    Private Function getTreeViewColumn0Width(tv As C1TreeView, nodes As C1TreeNodeCollection, level As Integer, minTextWidth As Integer, maxTextWidth As Integer, maxTotalWidth As Integer) As Integer
        ' The graphics width depends only on the level and on whether check boxes are shown, so it
        ' is computed once for all siblings.
        Dim otherWidth As Integer = getTvGraphicsWidth(tv, level) 'allocated graphic area for level, checkbox & icon
        Dim retVal As Integer = 0
        For Each nd As C1TreeNode In nodes
            ' GetValue must not return Nothing, because ToString is called on it.
            Dim textWidth As Integer = TextRenderer.MeasureText(nd.GetValue.ToString, tv.Font).Width
            ' The measured text width is bounded with forceBetween using minTextWidth and
            ' maxTextWidth before the graphics width is added.
            textWidth = forceBetween(minTextWidth, maxTextWidth, textWidth)
            Dim totalWidth As Integer = otherWidth + textWidth
            ' For example, a graphics width of 60, a text of 250 bounded to 200 and a
            ' maxTotalWidth of 240 give min(260, 240) = 240. The result is the largest such value
            ' over every node and its descendants.
            totalWidth = Math.Min(totalWidth, maxTotalWidth)
            retVal = Math.Max(retVal, totalWidth)
            Dim nestedWidth As Integer = getTreeViewColumn0Width(tv, nd.Nodes, level + 1, minTextWidth, maxTextWidth, maxTotalWidth)
            retVal = Math.Max(retVal, nestedWidth)
        Next
        Return retVal
    End Function
    Public Function getTreeViewItemsMaxTextWidth(tv As C1TreeView, maxTextWidth As Integer, optimize As Boolean, controlWidth As Integer) As Integer
        ' Starts at level 1, unlike getTreeViewColumn0Width, which starts at 0, so every level is
        ' charged one more step of graphics width.
        Return getTreeViewItemsMaxTextWidth(tv, tv.Nodes, tv.Font, 1, maxTextWidth, optimize, controlWidth)
    End Function
    Private Function getTreeViewItemsMaxTextWidth(tv As C1TreeView, nodes As C1TreeNodeCollection, font As Font, level As Integer, maxTextWidth As Integer, optimize As Boolean, controlWidth As Integer) As Integer
        Dim outerMaxTextWidth As Integer = 0
        Dim otherWidth As Integer = getTvGraphicsWidth(tv, level)
        ' The space left for text at this level is the control width minus the graphics area and a
        ' vertical scrollbar. For example, 300 - 70 - 17 = 213.
        Dim maxGrabWidth As Integer = controlWidth - otherWidth - SystemInformation.VerticalScrollBarWidth
        For Each n As C1TreeNode In nodes
            Dim szText As System.Drawing.Size = TextRenderer.MeasureText(n.GetValue.ToString, font)
            Dim grabWidth As Integer
            ' When optimize is True, the text is limited by maxTextWidth; otherwise it is limited
            ' by the space left in the control at this level. The result is the largest limited
            ' width over the whole subtree.
            If optimize Then
                grabWidth = Math.Min(szText.Width, maxTextWidth)
            Else
                grabWidth = Math.Min(szText.Width, maxGrabWidth)
            End If
            outerMaxTextWidth = Math.Max(outerMaxTextWidth, grabWidth)
            Dim innerMaxTextWidth = getTreeViewItemsMaxTextWidth(tv, n.Nodes, font, level + 1, maxTextWidth, optimize, controlWidth)
            outerMaxTextWidth = Math.Max(outerMaxTextWidth, innerMaxTextWidth)
        Next
        Return outerMaxTextWidth
    End Function
    Public Function getTreeViewBestWidth(tv As C1TreeView) As Integer
        Dim maxWidth As Integer = 0
        ' maxWidth is passed ByRef and shared by the whole recursion, which raises it to the
        ' widest graphics-plus-text width of any node.
        getTreeViewBestWidth(maxWidth, tv, tv.Nodes, 1, tv.Font)
        ' Adds one item spacing on each side and room for a vertical scrollbar to the widest node.
        Return maxWidth + twipsToPixels(defaultItemSpacingInTwips) * 2 + SystemInformation.VerticalScrollBarWidth
    End Function
    ''' <summary>
    ''' Each node contributes the graphics width for its level plus its measured text width, and its
    ''' children are visited at level + 1.
    ''' </summary>
    Private Sub getTreeViewBestWidth(ByRef maxWidth As Integer, tv As C1TreeView, nodes As C1TreeNodeCollection, level As Integer, font As Font)
        Dim otherWidth As Integer = getTvGraphicsWidth(tv, level)
        For Each n As C1TreeNode In nodes
            Dim szText As System.Drawing.Size = TextRenderer.MeasureText(n.GetValue.ToString, font)
            maxWidth = Math.Max(maxWidth, otherWidth + szText.Width)
            getTreeViewBestWidth(maxWidth, tv, n.Nodes, level + 1, font)
        Next
    End Sub
    ''' <summary>
    ''' This looks awfully ugly, but its just iterating thru a few layers of properties in order to get to 
    ''' the "secret" width property of the specific node & column
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <remarks></remarks>
    Public Sub optimizeTreeViewColumnWidths(tv As C1TreeView)
        ' Sets each column that has a custom content presenter to the summed style widths of that
        ' presenter, and leaves the other columns unchanged.
        For columnIndex As Integer = 0 To tv.Columns.Count - 1
            Dim col As C1TreeColumn = tv.Columns(columnIndex)
            If Not col.CustomContentPresenter Is Nothing Then
                Dim width As Integer = getTreeviewCustomContentPresenterWidth(col.CustomContentPresenter)
                If columnIndex = 0 Then
                    'add space for just the treenodes
                    width += twipsToPixels(defaultSmallImageSizeInTwips.Width * 2)
                End If
                col.Width = width

            End If
        Next
    End Sub
    ''' <summary>
    ''' we need to get the tree nodes to format themselves,
    ''' then we need the columns to format themselves 
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <remarks></remarks>
    Public Function getTreeViewColumnsWidth(tv As C1TreeView) As Integer
        Dim rv As Integer
        For Each col As C1TreeColumn In tv.Columns
            If Not col.CustomContentPresenter Is Nothing Then
                Dim treeCustomContentPresenterWidth As Integer = getTreeviewCustomContentPresenterWidth(col.CustomContentPresenter)

            End If
        Next
        Return rv
    End Function
    ''' <summary>
    ''' must enumerate thru any elementwrapper with a rowpanel
    ''' - its a little ridiculous
    ''' - but there can be more than 1 element in the rowpanel
    ''' - but you don't want to reference the element by name because who knows what their nomenclature is
    ''' - and you don't want to reference by assuming the order of elements because who knows if that can change
    ''' </summary>
    ''' <param name="cp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getTreeviewCustomContentPresenterWidth(cp As C1.Win.TreeView.CustomContentPresenter) As Integer
        ' Counts only the direct children of cp.Child that are exactly RowPanel. The method adds
        ' the Style.Width of each child of those panels that has a style and does not descend
        ' further.
        Dim totalWidth As Integer = 0
        For Each e As C1.Framework.Element In cp.Child.Children
            If e.GetType = GetType(C1.Framework.RowPanel) Then
                Dim rp As C1.Framework.RowPanel = CType(e, C1.Framework.RowPanel)
                For Each e1 As C1.Framework.Element In rp.Children
                    If Not e1.Style Is Nothing Then
                        totalWidth += e1.Style.Width
                    End If
                Next
            End If
        Next
        Return totalWidth
    End Function

    ''' <summary>
    ''' Climbs through ParentCollection.Parent, which is Nothing above a root node, expanding each
    ''' collapsed ancestor, then scrolls to the node. A Nothing node does nothing.
    ''' </summary>
    Public Sub treeViewEnsureVisible(tv As C1TreeView, node As C1TreeNode)
        If Not node Is Nothing Then
            Dim cn As C1TreeNode = node.ParentCollection.Parent
            While Not cn Is Nothing
                If Not cn.Expanded Then
                    cn.Expand(False)
                End If
                cn = cn.ParentCollection.Parent
            End While
            tv.ScrollToNode(node, False, False)
        End If
    End Sub
    ''' <summary>
    ''' Assigns every node its own current value, depth first, through the collection overload.
    ''' </summary>
    Public Sub treeViewRefreshNodeValue(tv As C1TreeView)
        treeViewRefreshNodeValue(tv.Nodes)
    End Sub
    Public Sub treeViewRefreshNodeValue(nodes As C1TreeNodeCollection)
        For Each n As C1TreeNode In nodes
            n.SetValue(n.GetValue)
            treeViewRefreshNodeValue(n.Nodes)
        Next
    End Sub
    ''' <summary>
    ''' set focus on a specific node in the traeview
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Public Sub setTreeViewSelectedNode(tv As C1TreeView, node As C1TreeNode)
        ' Passing Nothing clears the selection. Otherwise the ancestors are expanded before the
        ' node is selected and scrolled into view.
        If node Is Nothing Then
            ' ToArray takes a snapshot, so deselecting, which can remove entries from
            ' SelectedNodes, does not disturb the loop.
            For Each n As C1TreeNode In tv.SelectedNodes.ToArray
                n.Selected = False
            Next
        Else
            treeViewEnsureNodeParentExpanded(node)
            node.Selected = True
            tv.ScrollToNode(node, False, False)
        End If
    End Sub
    ''' <summary>
    ''' Recursive counterpart of the loop in treeViewEnsureVisible: it expands the parent and then
    ''' repeats for the parent's own parent until it reaches a root node. node must not be Nothing.
    ''' </summary>
    Public Sub treeViewEnsureNodeParentExpanded(node As C1TreeNode)
        If Not node.ParentCollection.Parent Is Nothing Then
            If Not node.ParentCollection.Parent.Expanded Then
                node.ParentCollection.Parent.Expand(False)
            End If
            treeViewEnsureNodeParentExpanded(node.ParentCollection.Parent)
        End If
    End Sub
    ''' <summary>
    ''' Return first node with a value
    ''' </summary>
    ''' <param name="nodes"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirstTreeNodeByValue(nodes As C1TreeNodeCollection, ByRef value As Object) As C1TreeNode
        ' Searches depth first in pre-order, so a node is tested before its descendants, and those
        ' descendants before its later siblings. value.Equals is called on the search value, so
        ' value must not be Nothing.
        Dim node As C1TreeNode = Nothing
        For Each n As C1TreeNode In nodes
            If value.Equals(n.GetValue) Then
                node = n
                Exit For
            Else
                node = getFirstTreeNodeByValue(n.Nodes, value)
                If Not node Is Nothing Then Exit For
            End If
        Next
        Return node
    End Function
    ''' <summary>
    ''' Returns every node whose value is in values, in pre-order, with descendants searched whether
    ''' or not their parent matched.
    ''' </summary>
    Public Function getTreeNodesByValues(nodes As C1TreeNodeCollection, ByRef values As IEnumerable(Of Object)) As List(Of C1TreeNode)
        Dim l As New List(Of C1TreeNode)
        getTreeNodesByValues(nodes, values, l)
        Return l
    End Function
    Private Sub getTreeNodesByValues(nodes As C1TreeNodeCollection, ByRef values As IEnumerable(Of Object), ByRef l As List(Of C1TreeNode))
        For Each node As C1TreeNode In nodes
            ' Contains uses default equality. On a plain sequence it scans the values for each
            ' node, so the cost grows with nodes times values.
            If values.Contains(node.GetValue) Then
                l.Add(node)
            End If
            getTreeNodesByValues(node.Nodes, values, l)
        Next
    End Sub
    ''' <summary>
    ''' Descends through the first child each time when first is True, or through the last child
    ''' when it is False, until it reaches a node with no children. A leaf returns itself. The
    ''' last-child path yields the final descendant in display order.
    ''' </summary>
    Public Function getTreeViewFurthestNode(node As C1TreeNode, Optional first As Boolean = True) As C1TreeNode
        If node.HasChildren Then
            If first Then
                Return getTreeViewFurthestNode(node.Nodes.First, True)
            Else
                Return getTreeViewFurthestNode(node.Nodes.Last, first)
            End If
        Else
            Return node
        End If
    End Function
    ''' <summary>
    ''' gets the double-dot scruffiness of "a.b.c.d.Parent" down to something direct
    ''' if node - found
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getTreeviewPreviousNode(node As C1TreeNode) As C1TreeNode
        ' Returns the node just before this one in pre-order, ignoring expansion. The first
        ' sibling's predecessor is its parent, which is Nothing for the first root. Otherwise it
        ' is the deepest last descendant of the previous sibling: with siblings A and B, where A's
        ' last child A2 has a child A2a, the node before B is A2a.
        Dim pn As C1TreeNode = Nothing
        Dim index As Integer = node.ParentCollection.IndexOf(node)
        If index = 0 Then
            pn = node.ParentCollection.Parent
        Else
            pn = getTreeViewFurthestNode(node.ParentCollection(index - 1), False)
        End If
        Return pn
    End Function
    ''' <summary>
    ''' Returns the node after this one in pre-order, ignoring expansion: the first child, otherwise
    ''' the next sibling, otherwise the next sibling of the nearest ancestor that has one. After the
    ''' last node of the tree it returns Nothing.
    ''' </summary>
    Public Function getTreeViewNextNode(node As C1TreeNode) As C1TreeNode
        Dim returnNode As C1TreeNode = Nothing
        If node.HasChildren Then
            ' the next node is the next child
            returnNode = node.Nodes.First
        ElseIf node.ParentCollection.Last.Equals(node) Then
            ' no more children, no more siblings
            returnNode = getTreeViewNextParentNode(node)
        Else
            'just return the next sibling
            Dim index As Integer = node.ParentCollection.IndexOf(node)
            returnNode = node.ParentCollection(index + 1)
        End If
        Return returnNode
    End Function
    Private Function getTreeViewNextParentNode(node As C1TreeNode) As C1TreeNode
        Dim returnNode As C1TreeNode = Nothing
        ' The climb stops, returning Nothing, only for the last node among the roots. For example,
        ' in roots R1 (children C1 and C2) and R2, the next node after C2 climbs to R1, which is
        ' not last, and returns R2.
        If Not node.ParentCollection.Parent Is Nothing OrElse Not node.Equals(node.ParentCollection.Last) Then
            If node.Equals(node.ParentCollection.Last) Then
                'go up
                returnNode = getTreeViewNextParentNode(node.ParentCollection.Parent)
            Else
                'go across
                Dim index As Integer = node.ParentCollection.IndexOf(node)
                returnNode = node.ParentCollection(index + 1)
            End If
        End If
        Return returnNode
    End Function
    Public Function getTreeViewNodes(tv As C1TreeView) As List(Of C1TreeNode)
        Dim l As New List(Of C1TreeNode)
        ' Flattens the whole tree into a pre-order list.
        getTreeViewNodes(tv.Nodes, l)
        Return l
    End Function
    ''' <summary>
    ''' Appends to the caller's list without clearing it, so repeated calls accumulate nodes.
    ''' </summary>
    Public Sub getTreeViewNodes(nodes As C1TreeNodeCollection, ByRef l As List(Of C1TreeNode))
        For Each nd As C1TreeNode In nodes
            l.Add(nd)
            getTreeViewNodes(nd.Nodes, l)
        Next
    End Sub
    Public Function getTreeViewImageIndexByKey(tv As C1TreeView, key As String) As Integer
        ' A missing key maps to index 0, so the first image is shown instead of none. tv.ImageList
        ' must be set.
        Dim retVal As Integer = tv.ImageList.Images.IndexOfKey(key)
        If retVal = -1 Then retVal = 0
        Return retVal
    End Function
    ''' <summary>
    ''' add check/uncheck images to a treeview's image list
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <remarks></remarks>
    Public Sub setTvTheme(tv As C1TreeView, Optional checkboxType As enumCheckBoxType = enumCheckBoxType.checked)
        ' Applies the control theme, reads four node forecolors from the theme and redraws the
        ' expand and collapse buttons and the check-box glyphs as tinted vector images, adding
        ' them under state-named keys. It then sets the hot styles and the margins.
        applyThemeToControl(tv)
        With tv
            Using g As Graphics = tv.CreateGraphics
                Dim defaultColor As Color = getThemeColor("C1TreeView\Palette\Colors\DefaultNodeForeColor")
                Dim hotColor As Color = getThemeColor("C1TreeView\Palette\Colors\HotNodeForeColor")
                Dim selectedColor As Color = getThemeColor("C1TreeView\Palette\Colors\SelectedNodeForeColor")
                Dim disabledColor As Color = getThemeColor("C1TreeView\Palette\Colors\DisabledNodeForeColor")
                Dim vg As New classVectorGraphics
                'use the C1Theme if it is available for these colors
                .Styles.LinesColor = defaultColor
                With tv.ButtonImageList
                    ' +/- boxes for expanding/collapsing nodes
                    .ColorDepth = ColorDepth.Depth32Bit
                    ' Size and depth are set before the images are added because the ImageList
                    ' scales each added image to ImageSize.
                    .ImageSize = twipsToPixels(g, defaultSmallImageSizeInTwips)
                    .Images.Clear()
                    .ColorDepth = ColorDepth.Depth32Bit
                    .Images.Add("CollapsedNormal", vg.getResourceImage(My.Resources.svgTreeviewCollapsed, defaultSmallImageSizeInTwips, defaultColor))
                    .Images.Add("CollapsedHot", vg.getResourceImage(My.Resources.svgTreeviewCollapsed, defaultSmallImageSizeInTwips, hotColor))
                    .Images.Add("CollapsedPressed", vg.getResourceImage(My.Resources.svgTreeviewCollapsed, defaultSmallImageSizeInTwips, selectedColor))
                    .Images.Add("CollapsedDisabled", vg.getResourceImage(My.Resources.svgTreeviewCollapsed, defaultSmallImageSizeInTwips, disabledColor))
                    .Images.Add("ExpandedNormal", vg.getResourceImage(My.Resources.svgTreeviewExpanded, defaultSmallImageSizeInTwips, defaultColor))
                    .Images.Add("ExpandedHot", vg.getResourceImage(My.Resources.svgTreeviewExpanded, defaultSmallImageSizeInTwips, hotColor))
                    .Images.Add("ExpandedPressed", vg.getResourceImage(My.Resources.svgTreeviewExpanded, defaultSmallImageSizeInTwips, selectedColor))
                    .Images.Add("ExpandedDisabled", vg.getResourceImage(My.Resources.svgTreeviewExpanded, defaultSmallImageSizeInTwips, disabledColor))
                End With
                With tv.CheckImageList
                    ' checked/unchecked checkboxes
                    .ColorDepth = ColorDepth.Depth32Bit
                    .ImageSize = twipsToPixels(g, defaultSmallImageSizeInTwips)
                    .Images.Clear()
                    .ColorDepth = ColorDepth.Depth32Bit
                    ' none turns check boxes off and leaves the check list empty. checked, eye and
                    ' radio each use their own glyph set. In every set, the Pressed images use the
                    ' opposite glyph, so UncheckedPressed draws the checked or selected symbol and
                    ' CheckedPressed the unchecked one. The radio set uses a blank glyph for the
                    ' Mixed state.
                    Select Case checkboxType
                        Case enumCheckBoxType.none
                            tv.CheckBoxes = False
                        Case enumCheckBoxType.checked
                            tv.CheckBoxes = True
                            .Images.Add("UncheckedNormal", vg.getResourceImage(My.Resources.svgTreeviewCheckboxUnchecked, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("UncheckedHot", vg.getResourceImage(My.Resources.svgTreeviewCheckboxUnchecked, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("UncheckedPressed", vg.getResourceImage(My.Resources.svgTreeviewCheckboxChecked, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("UncheckedDisabled", vg.getResourceImage(My.Resources.svgTreeviewCheckboxUnchecked, defaultSmallImageSizeInTwips, disabledColor))
                            .Images.Add("CheckedNormal", vg.getResourceImage(My.Resources.svgTreeviewCheckboxChecked, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("CheckedHot", vg.getResourceImage(My.Resources.svgTreeviewCheckboxChecked, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("CheckedPressed", vg.getResourceImage(My.Resources.svgTreeviewCheckboxUnchecked, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("CheckedDisabled", vg.getResourceImage(My.Resources.svgTreeviewCheckboxChecked, defaultSmallImageSizeInTwips, disabledColor))
                            .Images.Add("MixedNormal", vg.getResourceImage(My.Resources.svgTreeviewCheckboxMixed, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("MixedHot", vg.getResourceImage(My.Resources.svgTreeviewCheckboxMixed, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("MixedPressed", vg.getResourceImage(My.Resources.svgTreeviewCheckboxMixed, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("MixedDisabled", vg.getResourceImage(My.Resources.svgTreeviewCheckboxMixed, defaultSmallImageSizeInTwips, disabledColor))
                        Case enumCheckBoxType.eye
                            tv.CheckBoxes = True
                            .Images.Add("UncheckedNormal", vg.getResourceImage(My.Resources.svgInvisibleLight, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("UncheckedHot", vg.getResourceImage(My.Resources.svgInvisibleLight, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("UncheckedPressed", vg.getResourceImage(My.Resources.svgVisible, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("UncheckedDisabled", vg.getResourceImage(My.Resources.svgInvisibleLight, defaultSmallImageSizeInTwips, disabledColor))
                            .Images.Add("CheckedNormal", vg.getResourceImage(My.Resources.svgVisible, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("CheckedHot", vg.getResourceImage(My.Resources.svgVisible, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("CheckedPressed", vg.getResourceImage(My.Resources.svgInvisibleLight, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("CheckedDisabled", vg.getResourceImage(My.Resources.svgVisible, defaultSmallImageSizeInTwips, disabledColor))
                            .Images.Add("MixedNormal", vg.getResourceImage(My.Resources.svgWarning, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("MixedHot", vg.getResourceImage(My.Resources.svgWarning, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("MixedPressed", vg.getResourceImage(My.Resources.svgWarning, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("MixedDisabled", vg.getResourceImage(My.Resources.svgWarning, defaultSmallImageSizeInTwips, disabledColor))
                        Case enumCheckBoxType.radio
                            tv.CheckBoxes = True
                            .Images.Add("UncheckedNormal", vg.getResourceImage(My.Resources.svgRadioUnselected, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("UncheckedHot", vg.getResourceImage(My.Resources.svgRadioUnselected, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("UncheckedPressed", vg.getResourceImage(My.Resources.svgRadioSelected, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("UncheckedDisabled", vg.getResourceImage(My.Resources.svgRadioUnselected, defaultSmallImageSizeInTwips, disabledColor))
                            .Images.Add("CheckedNormal", vg.getResourceImage(My.Resources.svgRadioSelected, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("CheckedHot", vg.getResourceImage(My.Resources.svgRadioSelected, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("CheckedPressed", vg.getResourceImage(My.Resources.svgRadioUnselected, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("CheckedDisabled", vg.getResourceImage(My.Resources.svgRadioSelected, defaultSmallImageSizeInTwips, disabledColor))
                            .Images.Add("MixedNormal", vg.getResourceImage(My.Resources.svgBlank, defaultSmallImageSizeInTwips, defaultColor))
                            .Images.Add("MixedHot", vg.getResourceImage(My.Resources.svgBlank, defaultSmallImageSizeInTwips, hotColor))
                            .Images.Add("MixedPressed", vg.getResourceImage(My.Resources.svgBlank, defaultSmallImageSizeInTwips, selectedColor))
                            .Images.Add("MixedDisabled", vg.getResourceImage(My.Resources.svgBlank, defaultSmallImageSizeInTwips, disabledColor))

                    End Select
                End With
            End Using
        End With
        ' The check-box drawing style and the hot colours are set only after the image lists have
        ' been rebuilt.
        tv.Styles.CheckBoxStyle = CheckBoxStyle.AdvancedDrawing
        tv.Styles.Hot.BackColor = getThemeBackgroundColor("BaseThemeProperties\Styles\Clickable\Hot\Background")
        tv.Styles.Hot.ForeColor = getThemeColor("BaseThemeProperties\Styles\Clickable\Hot\ForeColor")
        tv.Styles.HotSelected.BackColor = getThemeBackgroundColor("BaseThemeProperties\Styles\Clickable\HotPressed\Background")
        tv.Styles.HotSelected.ForeColor = getThemeColor("BaseThemeProperties\Styles\Clickable\HotPressed\ForeColor")
        Dim padding As Padding = twipsToPixels(defaultItemPaddinginTwips)
        ' For example, with 4 pixels of item padding, the top margin becomes 40 and the bottom
        ' margin 8, while the left and right margins stay at 4.
        If tv.AllowDrop Then
            ' if the controls AllowDrop is enabled you're doing it wrong
            'make the max dragable area bigger
            padding.Top = padding.Top * 10
            ' need extra bottom margin to allow for root drops
            ' theres probably a way to have non-root drop logic
            ' but having the logic choose a filer before removing or copying a node
            ' storage works the same way - if the storage has root folders you can copy a file to it
            ' i guess if you can copy to the folder, your in like flynn
            padding.Bottom = padding.Bottom * 2
        End If

        'treeview margins
        'if AllowDrop, move everything down, so the drag target (the position of the blue line) is accurate
        tv.Margin = padding
    End Sub
    ''' <summary>
    ''' representing the pixel width of the left graphic area of the tv
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getTvGraphicsWidth(tv As C1TreeView, Optional level As Integer = -1) As Integer
        ' All widths here are in twips and are converted to pixels only at the end. The padding
        ' and one icon come first, and each level adds a check box, an icon and a gap. Check boxes
        ' count one more step. For example, with a 240-twip icon, level 2 and no check boxes, the
        ' width is 60 + 240 + (90 + 240 + 30) * 2 = 1020 twips, or 68 pixels at 15 twips per
        ' pixel.
        Dim paddingWidth As Integer = 60
        Dim betweenWidth As Integer = 30
        Dim checkboxWidth As Integer = 90
        Dim iconWidth As Integer = defaultSmallImageSizeInTwips.Width
        ' A level of -1 means the deepest level found in the tree.
        If level = -1 Then level = getTvMaxLevels(tv)
        Dim retVal As Integer = paddingWidth + iconWidth
        If tv.CheckBoxes Then
            retVal += (checkboxWidth + iconWidth + betweenWidth) * (level + 1)
        Else
            retVal += (checkboxWidth + iconWidth + betweenWidth) * level
        End If
        retVal = twipsToPixels(retVal)
        Return retVal
    End Function
    ''' <summary>
    ''' enumerates the tree and increments maxlevel if needed
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getTvMaxLevels(tv As C1TreeView) As Integer
        ' Starts at 0, so an empty tree reports 0.
        Dim maxLevels As Integer = 0
        getTvMaxLevels(tv.Nodes, maxLevels)
        Return maxLevels
    End Function
    ''' <summary>
    ''' enumerates the tree and increments maxlevel if needed
    ''' </summary>
    ''' <param name="nodes"></param>
    ''' <param name="maxLevels"></param>
    ''' <remarks></remarks>
    Public Sub getTvMaxLevels(nodes As C1TreeNodeCollection, ByRef maxLevels As Integer)
        If nodes.Count > 0 Then
            ' need to check because the collections cannot tell us the level of the parent
            maxLevels = Math.Max(maxLevels, nodes.First.Level)
            For Each n As C1TreeNode In nodes
                getTvMaxLevels(n.Nodes, maxLevels)
            Next
        End If
    End Sub
    ''' <summary>
    ''' set colors in a customtreeviewcellstyle but adjust so that there is a noticable difference
    ''' </summary>
    Private Sub fixTvNodeColors(ByRef cs As NodeCellStyle,
                                pathTargetBackground As String,
                                pathTargetForeColor As String,
                                pathBackground As String,
                                pathForeColor As String,
                                pathControlBackColor As String)
        getThemeBackgroundBrush(pathTargetBackground)
        Dim foreColor As Color = getThemeColor(pathTargetForeColor)
        getThemeBackgroundBrush(pathBackground)
        getThemeColor(pathForeColor)
        Dim controlBackColor As Color = getThemeColor(pathControlBackColor)
        Dim backColor As Color = getThemeBackgroundColor(pathTargetBackground)
        cs.BackColor = fixTvNodeColor(backColor)
        cs.ForeColor = fixTvNodeColor(foreColor)
    End Sub
    ''' <summary>
    ''' Resets the styles of every node, depth first. A Nothing collection is ignored.
    ''' </summary>
    Private Sub fixTvNodeColorRefresh(nodes As C1TreeNodeCollection)
        If Not nodes Is Nothing Then
            For Each n As C1TreeNode In nodes
                n.ResetStyles()
                fixTvNodeColorRefresh(n.Nodes)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Shifts a colour toward contrast: a transparent colour is first replaced with the control
    ''' background colour, and then bright colours get -0.1 and dark colours +0.1 from lightenColor.
    ''' </summary>
    Public Function fixTvNodeColor(c As Color) As Color
        ' Color equality also compares the known-colour state, so only the named Transparent
        ' colour matches here, not every colour with zero alpha.
        If c = Color.Transparent Then
            c = getThemeBackgroundColor("C1TreeView\Palette\Colors\ControlBackColor")
        End If
        ' Uses the 299/587/114 luma weighting. For example, (200, 200, 200) gives 200, which is
        ' above 125 and so is darkened, while (30, 60, 90) gives (8970 + 35220 + 10260) / 1000 =
        ' 54.45 and is lightened.
        Dim luma As Double = (c.R * 299 + c.G * 587 + c.B * 114) / 1000
        If luma > 125 Then
            c = lightenColor(c, -0.1F)
        Else
            c = lightenColor(c, 0.1F)
        End If
        Return c
    End Function
    ''' <summary>
    ''' clone a treenode
    ''' - ideally this should be a method in treeview
    ''' - but they already have gone overboard with extending treeview
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function cloneTreeNode(node As C1TreeNode) As C1TreeNode
        ' Copies only each node's value and the child structure, recursively. Check state and
        ' styles are not carried over.
        Dim returnNode As New C1TreeNode
        returnNode.SetValue(node.GetValue)
        For Each n As C1TreeNode In node.Nodes
            returnNode.Nodes.Add(cloneTreeNode(n))
        Next
        Return returnNode
    End Function
    ''' <summary>
    ''' Sets Checked on every node of the given collections and all of their descendants.
    ''' </summary>
    Public Sub setTreeviewChecks(nodes As C1TreeNodeCollection, Optional checked As Boolean = False)
        For Each n As C1TreeNode In nodes
            n.Checked = checked
            setTreeviewChecks(n.Nodes, checked)
        Next
    End Sub
    Public Sub setTreeviewCheckState(nodes As C1TreeNodeCollection, Optional checkState As Windows.Forms.CheckState = Windows.Forms.CheckState.Unchecked)
        For Each n As C1TreeNode In nodes
            n.CheckState = checkState
            ' The CheckState is converted to Boolean for the descendants: Unchecked, which is 0,
            ' becomes False, while Checked and Indeterminate both become True. Only the top nodes
            ' receive the exact CheckState.
            setTreeviewChecks(n.Nodes, CType(checkState, Boolean))
        Next
    End Sub
    ''' <summary>
    ''' Draws a large image from UserData when it is exactly a Byte array and returns True.
    ''' Otherwise the image is left as it is and the method returns False.
    ''' </summary>
    Public Function refreshCommandImageFromUserData(cmnd As C1.Win.C1Command.C1Command) As Boolean
        If Not IsNothing(cmnd.UserData) Then
            If cmnd.UserData.GetType.Equals(GetType(Byte())) Then
                Using vg As New classVectorGraphics
                    Dim resourceKeyImageBytes As Byte() = CType(cmnd.UserData, Byte())
                    cmnd.Image = vg.getResourceImage(resourceKeyImageBytes, defaultLargeImageSizeInTwips)
                End Using
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same rule as the single-command overload, applied to each command in the holder, but at the
    ''' small image size and with one classVectorGraphics shared by all the commands.
    ''' </summary>
    Public Sub refreshCommandImageFromUserData(ch As C1CommandHolder)
        Using vg As New classVectorGraphics
            For Each cmnd In ch.Commands
                If Not IsNothing(cmnd.UserData) Then
                    If cmnd.UserData.GetType.Equals(GetType(Byte())) Then
                        Dim resourceKeyImageBytes As Byte() = CType(cmnd.UserData, Byte())
                        cmnd.Image = vg.getResourceImage(resourceKeyImageBytes, defaultSmallImageSizeInTwips)
                    End If
                End If
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Writes each report parameter's name and value to the console.
    ''' </summary>
    Public Sub listParameters(fr As C1FlexReport)
        For Each parameter As C1.Win.C1Document.Parameter In fr.Parameters
            Console.WriteLine("flexReport parameter name:{0} value:{1}", parameter.Name, parameter.Value)
        Next
    End Sub
    ''' <summary>
    ''' Returns a new task dialog that has only its custom main icon set, drawn from the warning
    ''' vector at the large image size. All the text is left for the caller to fill in.
    ''' </summary>
    Public Function getExceptionTaskDialog(ex As Exception) As C1TaskDialog
        Dim td As New C1TaskDialog
        Using v As New classVectorGraphics
            td.MainCustomIcon = v.getIcon(My.Resources.svgWarning, defaultLargeImageSizeInTwips)
        End Using
        Return td
    End Function
    ''' <summary>
    ''' Stores task-dialog fields in data under fixed keys. The first four are always added, and the
    ''' optional ones only when they are not Nothing or empty.
    ''' </summary>
    Public Sub loadExceptionData(ByRef data As System.Collections.IDictionary, exceptionIcon As enumExceptionIcon, WindowTitle As String, MainInstruction As String, Content As String, Optional ExpandedInformation As String = Nothing, Optional CheckBoxText As String = Nothing, Optional FooterText As String = Nothing)
        ' IDictionary.Add throws when a key is already present in the standard dictionaries, so
        ' filling the same dictionary twice fails at the first repeated key.
        data.Add("exceptionIcon", exceptionIcon)
        data.Add("WindowTitle", WindowTitle)
        data.Add("MainInstruction", MainInstruction)
        data.Add("Content", Content)
        If Not String.IsNullOrEmpty(ExpandedInformation) Then
            data.Add("ExpandedInformation", ExpandedInformation)
        End If
        If Not String.IsNullOrEmpty(CheckBoxText) Then
            data.Add("CheckBoxText", CheckBoxText)
        End If
        If Not String.IsNullOrEmpty(FooterText) Then
            data.Add("FooterText", FooterText)
        End If
    End Sub

End Module
