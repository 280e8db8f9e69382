' Stand-in for ComponentOne InputPanel (not the vendor's code), written from this project's calls: the designer
' forms (form_securityPasswordNew, formPasswordOpenFile, formToolTips, formEdgar, formContract, formContractSchedules,
' ucCompletionCalculationMethodOld) and moduleSysControls' layout helpers. The panel lays its items out in a simple
' flow (left to right, a Break after an item starts a new row or column, group headers span the width) and hosts
' a real WinForms control per item so users can type and click; item properties are kept in step with them.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace C1.Win.C1InputPanel

    ''' <summary>What follows an item: None keeps the next item on the row, Row (and ElementOnly) starts a new
    ''' row, Column starts a new column at the top of the current group.</summary>
    Public Enum BreakType
        None
        Row
        Column
        ElementOnly
    End Enum

    Public Enum Visibility
        Visible
        Hidden
    End Enum

    Public Enum VisualStyle
        Custom
        Office2007
    End Enum

    Public Enum InputContentAlignment
        Near
        Center
        Far
        Middle
        MiddleLeft
        MiddleCenter
        MiddleRight
    End Enum

    Public Enum InputImageScaling
        [Default]
    End Enum

    Public Enum InputComboBoxStyle
        DropDown
        DropDownList
    End Enum

    ''' <summary>Tooltip settings of a panel: Active switches the plain tooltips of the items; Images holds the
    ''' images the super tooltips refer to.</summary>
    Public Class InputToolTipSettings
        Friend owner As C1InputPanel
        Private _active As Boolean = True
        Public ReadOnly Property Images As New List(Of Object)
        Public Property Active As Boolean
            Get
                Return _active
            End Get
            Set(value As Boolean)
                _active = value
                owner.refreshToolTips()
            End Set
        End Property
    End Class

    Public Class InputComponentCollection
        Inherits ObjectModel.Collection(Of InputComponent)
        Private ReadOnly owner As C1InputPanel
        Friend Sub New(owner As C1InputPanel)
            Me.owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As InputComponent)
            MyBase.InsertItem(index, item)
            owner.attach(item)
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As InputComponent)
            owner.detach(Me(index))
            MyBase.SetItem(index, item)
            owner.attach(item)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item As InputComponent = Me(index)
            MyBase.RemoveItem(index)
            owner.detach(item)
        End Sub
        Protected Overrides Sub ClearItems()
            Dim items As InputComponent() = Me.ToArray
            MyBase.ClearItems()
            For Each item As InputComponent In items
                owner.detach(item)
            Next
        End Sub
    End Class

    ''' <summary>A panel of input items laid out in a flow.</summary>
    Public Class C1InputPanel
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly _items As InputComponentCollection
        Private ReadOnly itemBounds As New Dictionary(Of InputComponent, Rectangle)
        Private ReadOnly tip As New ToolTip
        Private errors As ErrorProvider
        Private _childSpacing As New Size(4, 4)
        Private _groupIndent As Integer = 12
        Private _imageList As ImageList
        Private _superTooltip As Object
        Private _borderThickness As Integer
        Friend initializing As Boolean
        Private inLayout As Boolean

        Public Sub New()
            _items = New InputComponentCollection(Me)
            ToolTipSettings = New InputToolTipSettings With {.owner = Me}
            AutoScroll = True
            Padding = New Padding(2)
        End Sub

        Public ReadOnly Property Items As InputComponentCollection
            Get
                Return _items
            End Get
        End Property
        ''' <summary>Typed Object: the values come from C1.Framework.AutoSizeElement (another stand-in library).</summary>
        Public Property AutoSizeElement As Object
        ''' <summary>
        ''' In this stub the style is only stored: the hosted controls keep their standard WinForms
        ''' look whatever value is set. The real panel draws its items in the chosen style, such as
        ''' Office 2007.
        ''' </summary>
        Public Property VisualStyle As VisualStyle
        Public Property DesignScaleFactor As Single = 1.0!
        Public ReadOnly Property ToolTipSettings As InputToolTipSettings

        Public Property ChildSpacing As Size
            Get
                Return _childSpacing
            End Get
            Set(value As Size)
                _childSpacing = value
                PerformLayout()
            End Set
        End Property

        Public Property GroupIndent As Integer
            Get
                Return _groupIndent
            End Get
            Set(value As Integer)
                _groupIndent = value
                PerformLayout()
            End Set
        End Property

        Public Property ImageList As ImageList
            Get
                Return _imageList
            End Get
            Set(value As ImageList)
                _imageList = value
                For Each item As InputComponent In _items
                    item.refreshImage()
                Next
            End Set
        End Property

        ''' <summary>A C1SuperTooltip (another stand-in library) that shows the items' ToolTipText.</summary>
        Public Property SuperTooltip As Object
            Get
                Return _superTooltip
            End Get
            Set(value As Object)
                _superTooltip = value
                refreshToolTips()
            End Set
        End Property

        ''' <summary>
        ''' Here any positive thickness gives the same one-pixel FixedSingle border, and the number
        ''' itself is never used for drawing. The real panel draws a border of the given thickness.
        ''' </summary>
        Public Property BorderThickness As Integer
            Get
                Return _borderThickness
            End Get
            Set(value As Integer)
                _borderThickness = value
                BorderStyle = If(value > 0, BorderStyle.FixedSingle, BorderStyle.None)
            End Set
        End Property

        ''' <summary>The scroll offset as a positive point.</summary>
        Public Property ScrollPosition As Point
            Get
                Return New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y)
            End Get
            Set(value As Point)
                AutoScrollPosition = value
            End Set
        End Property

        ''' <summary>The item's cell in unscrolled client coordinates.</summary>
        Public Function GetItemBounds(item As Object) As Rectangle
            If Not initializing Then doLayout()
            Dim r As Rectangle
            If item IsNot Nothing AndAlso itemBounds.TryGetValue(CType(item, InputComponent), r) Then Return r
            Return Rectangle.Empty
        End Function

        ''' <summary>The item under a point in client coordinates, or Nothing.</summary>
        Public Function GetItemAt(pt As Point) As InputComponent
            Dim p As New Point(pt.X - AutoScrollPosition.X, pt.Y - AutoScrollPosition.Y)
            For Each item As InputComponent In _items
                Dim r As Rectangle
                If itemBounds.TryGetValue(item, r) AndAlso r.Contains(p) Then Return item
            Next
            Return Nothing
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            initializing = False
            PerformLayout()
        End Sub

        Friend Sub attach(item As InputComponent)
            item.owner = Me
            If item.hosted IsNot Nothing Then
                Controls.Add(item.hosted)
                AddHandler item.hosted.MouseMove, AddressOf hostedMouseMove
            End If
            item.refreshImage()
            refreshToolTip(item)
            PerformLayout()
        End Sub

        Friend Sub detach(item As InputComponent)
            If item.owner Is Me Then item.owner = Nothing
            If item.hosted IsNot Nothing Then
                RemoveHandler item.hosted.MouseMove, AddressOf hostedMouseMove
                Controls.Remove(item.hosted)
            End If
            itemBounds.Remove(item)
            PerformLayout()
        End Sub

        ''' <summary>Mouse moves over a hosted control are reported as panel mouse moves, as if the items were
        ''' drawn by the panel itself (formToolTips picks the tooltip from GetItemAt).</summary>
        Private Sub hostedMouseMove(sender As Object, e As MouseEventArgs)
            Dim c As Control = CType(sender, Control)
            OnMouseMove(New MouseEventArgs(e.Button, e.Clicks, e.X + c.Left, e.Y + c.Top, e.Delta))
        End Sub

        Friend Shared Function plainText(html As String) As String
            If String.IsNullOrEmpty(html) Then Return html
            Dim s As String = Regex.Replace(html, "<(br|/tr|/p|/div|hr)[^>]*>", vbCrLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]*>", "")
            Return Net.WebUtility.HtmlDecode(s).Trim
        End Function

        Friend Sub refreshToolTips()
            For Each item As InputComponent In _items
                refreshToolTip(item)
            Next
        End Sub

        Friend Sub refreshToolTip(item As InputComponent)
            If item.hosted Is Nothing Then Return
            If _superTooltip IsNot Nothing Then
                tip.SetToolTip(item.hosted, Nothing)
                _superTooltip.SetToolTip(item.hosted, item.ToolTipText)
            ElseIf ToolTipSettings.Active Then
                tip.SetToolTip(item.hosted, plainText(item.ToolTipText))
            Else
                tip.SetToolTip(item.hosted, Nothing)
            End If
        End Sub

        Friend Sub refreshError(item As InputComponent)
            If item.hosted Is Nothing Then Return
            If errors Is Nothing Then
                If String.IsNullOrEmpty(item.ErrorText) Then Return
                errors = New ErrorProvider With {.BlinkStyle = ErrorBlinkStyle.NeverBlink}
            End If
            errors.SetError(item.hosted, plainText(item.ErrorText))
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If Not initializing Then doLayout()
        End Sub

        ''' <summary>Flow layout: items are placed left to right from the padding corner, ChildSpacing apart.
        ''' A group header takes a whole row and indents the items after it by GroupIndent.</summary>
        Private Sub doLayout()
            If inLayout Then Return
            inLayout = True
            Try
                itemBounds.Clear()
                Dim scroll As Point = AutoScrollPosition
                Dim left As Integer = Padding.Left
                Dim x0 As Integer = left
                Dim x As Integer = x0
                Dim y As Integer = Padding.Top
                Dim rowHeight As Integer = 0
                Dim sectionTop As Integer = y
                Dim sectionRight As Integer = x0
                Dim maxRight As Integer = 0
                Dim maxBottom As Integer = 0
                Dim index As Integer = 0
                For Each item As InputComponent In _items
                    Dim r As Rectangle
                    If TypeOf item Is InputGroupHeader Then
                        If x > x0 OrElse rowHeight > 0 Then y += rowHeight + _childSpacing.Height
                        y = Math.Max(y, maxBottom + If(maxBottom > 0, _childSpacing.Height, 0))
                        Dim w As Integer = If(item.Width > 0, item.Width, Math.Max(ClientSize.Width - Padding.Horizontal, item.autoWidth))
                        r = New Rectangle(left, y, w, item.cellHeight)
                        y = r.Bottom + _childSpacing.Height
                        x0 = left + _groupIndent
                        x = x0
                        rowHeight = 0
                        sectionTop = y
                        sectionRight = x0
                    Else
                        Dim w As Integer = If(item.Width > 0, item.Width, item.autoWidth)
                        r = New Rectangle(x, y, w, item.cellHeight)
                        x = r.Right + _childSpacing.Width
                        rowHeight = Math.Max(rowHeight, r.Height)
                        sectionRight = Math.Max(sectionRight, r.Right)
                        Select Case item.Break
                            Case BreakType.Row, BreakType.ElementOnly
                                y += rowHeight + _childSpacing.Height
                                x = x0
                                rowHeight = 0
                            Case BreakType.Column
                                x0 = sectionRight + _childSpacing.Width
                                x = x0
                                y = sectionTop
                                rowHeight = 0
                        End Select
                    End If
                    itemBounds(item) = r
                    maxRight = Math.Max(maxRight, If(TypeOf item Is InputGroupHeader, 0, r.Right))
                    maxBottom = Math.Max(maxBottom, r.Bottom)
                    If item.hosted IsNot Nothing Then
                        item.hosted.TabIndex = index
                        item.placeHosted(New Rectangle(r.X + scroll.X, r.Y + scroll.Y, r.Width, r.Height))
                    End If
                    index += 1
                Next
                AutoScrollMinSize = New Size(maxRight + Padding.Right, maxBottom + Padding.Bottom)
            Finally
                inLayout = False
            End Try
        End Sub

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            doLayout()
            Return AutoScrollMinSize
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                tip.Dispose()
                If errors IsNot Nothing Then errors.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Base of every panel item: keeps the layout properties, hosts a WinForms control and passes its
    ''' events on with the item as sender. Items are bindable components (DataBindings).</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class InputComponent
        Inherits Component
        Implements IBindableComponent

        Friend owner As C1InputPanel
        Friend ReadOnly hosted As Control
        Private _break As BreakType = BreakType.Row
        Private _width As Integer = -1
        Private _height As Integer = -1
        Private _visibility As Visibility = Visibility.Visible
        Private _toolTipText As String
        Private _errorText As String
        Private _padding As New Padding(2)
        Private _horizontalAlign As InputContentAlignment = InputContentAlignment.Near
        Private _verticalAlign As InputContentAlignment = InputContentAlignment.Center
        Private _bindings As ControlBindingsCollection
        Private ReadOnly followedSources As New List(Of INotifyPropertyChanged)
        Private _bindingContext As BindingContext

        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseUp As MouseEventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event LostFocus As EventHandler
        Public Event Validating As CancelEventHandler
        Public Event TextChanged As EventHandler

        Protected Friend Sub New(hosted As Control)
            Me.hosted = hosted
            If hosted Is Nothing Then Return
            AddHandler hosted.Click, Sub(s, e) OnClick(e)
            AddHandler hosted.DoubleClick, Sub(s, e) RaiseEvent DoubleClick(Me, e)
            AddHandler hosted.MouseDown, Sub(s, e) RaiseEvent MouseDown(Me, e)
            AddHandler hosted.MouseUp, Sub(s, e) RaiseEvent MouseUp(Me, e)
            AddHandler hosted.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler hosted.LostFocus, Sub(s, e) RaiseEvent LostFocus(Me, e)
            AddHandler hosted.Validating, Sub(s, e) OnValidating(e)
            AddHandler hosted.TextChanged, Sub(s, e) OnHostedTextChanged(e)
        End Sub

        Public Property Name As String
        Public Property Tag As Object

        Public Property Break As BreakType
            Get
                Return _break
            End Get
            Set(value As BreakType)
                _break = value
                relayout()
            End Set
        End Property

        ''' <summary>Cell width in pixels; -1 (or 0) sizes the item to its content.</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                relayout()
            End Set
        End Property

        ''' <summary>Cell height in pixels; -1 sizes the item to its content.</summary>
        Public Property Height As Integer
            Get
                Return _height
            End Get
            Set(value As Integer)
                _height = value
                relayout()
            End Set
        End Property

        Public Property Padding As Padding
            Get
                Return _padding
            End Get
            Set(value As Padding)
                _padding = value
                relayout()
            End Set
        End Property

        Public Property HorizontalAlign As InputContentAlignment
            Get
                Return _horizontalAlign
            End Get
            Set(value As InputContentAlignment)
                _horizontalAlign = value
                refreshAlignment()
                relayout()
            End Set
        End Property

        Public Property VerticalAlign As InputContentAlignment
            Get
                Return _verticalAlign
            End Get
            Set(value As InputContentAlignment)
                _verticalAlign = value
                refreshAlignment()
                relayout()
            End Set
        End Property

        Public Property Visibility As Visibility
            Get
                Return _visibility
            End Get
            Set(value As Visibility)
                _visibility = value
                If hosted IsNot Nothing Then hosted.Visible = (value = Visibility.Visible)
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return hosted Is Nothing OrElse hosted.Enabled
            End Get
            Set(value As Boolean)
                If hosted IsNot Nothing Then hosted.Enabled = value
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return If(hosted Is Nothing, "", hosted.Text)
            End Get
            Set(value As String)
                If hosted IsNot Nothing Then hosted.Text = value
                relayout()
            End Set
        End Property

        ''' <summary>Tooltip text (may hold the super tooltip's HTML; the plain tooltip shows it without tags).</summary>
        Public Property ToolTipText As String
            Get
                Return _toolTipText
            End Get
            Set(value As String)
                _toolTipText = value
                If owner IsNot Nothing Then owner.refreshToolTip(Me)
            End Set
        End Property

        ''' <summary>An error shown next to the item (error icon with the text as its tip); empty clears it.</summary>
        Public Property ErrorText As String
            Get
                Return _errorText
            End Get
            Set(value As String)
                _errorText = value
                If owner IsNot Nothing Then owner.refreshError(Me)
            End Set
        End Property

        Public ReadOnly Property Focused As Boolean
            Get
                Return hosted IsNot Nothing AndAlso hosted.ContainsFocus
            End Get
        End Property

        Public Function Focus() As Boolean
            Return hosted IsNot Nothing AndAlso hosted.Focus()
        End Function

        Public ReadOnly Property DataBindings As ControlBindingsCollection Implements IBindableComponent.DataBindings
            Get
                If _bindings Is Nothing Then
                    _bindings = New ControlBindingsCollection(Me)
                    AddHandler _bindings.CollectionChanged, Sub(s, e) followSources(True)
                End If
                Return _bindings
            End Get
        End Property

        ''' <summary>Follows INotifyPropertyChanged of the bindings' data sources (Mono's Binding does not), so a later
        ''' change of a bound property (or of all: an empty name) is shown; follow False stops following.</summary>
        Private Sub followSources(follow As Boolean)
            For Each source As INotifyPropertyChanged In followedSources
                RemoveHandler source.PropertyChanged, AddressOf sourcePropertyChanged
            Next
            followedSources.Clear()
            If Not follow OrElse _bindings Is Nothing Then Return
            For Each b As Binding In _bindings
                Dim source As INotifyPropertyChanged = TryCast(b.DataSource, INotifyPropertyChanged)
                If source IsNot Nothing AndAlso Not followedSources.Contains(source) Then
                    followedSources.Add(source)
                    AddHandler source.PropertyChanged, AddressOf sourcePropertyChanged
                End If
            Next
        End Sub

        Private Sub sourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            For Each b As Binding In _bindings
                If b.DataSource Is sender AndAlso (String.IsNullOrEmpty(e.PropertyName) OrElse
                    String.Equals(e.PropertyName, b.BindingMemberInfo.BindingField, StringComparison.OrdinalIgnoreCase)) Then b.ReadValue()
            Next
        End Sub

        Public Property BindingContext As BindingContext Implements IBindableComponent.BindingContext
            Get
                If _bindingContext Is Nothing Then
                    If owner IsNot Nothing AndAlso owner.BindingContext IsNot Nothing Then Return owner.BindingContext
                    _bindingContext = New BindingContext
                End If
                Return _bindingContext
            End Get
            Set(value As BindingContext)
                _bindingContext = value
            End Set
        End Property

        ''' <summary>Writes the bindings of a given update mode back to their data sources.</summary>
        Protected Sub writeBindings(mode As DataSourceUpdateMode)
            If _bindings Is Nothing Then Return
            For Each b As Binding In _bindings
                If b.DataSourceUpdateMode = mode AndAlso b.IsBinding Then b.WriteValue()
            Next
        End Sub

        Protected Overridable Sub OnClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Protected Overridable Sub OnKeyDown(e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Protected Overridable Sub OnValidating(e As CancelEventArgs)
            RaiseEvent Validating(Me, e)
            If Not e.Cancel Then writeBindings(DataSourceUpdateMode.OnValidation)
        End Sub

        Protected Overridable Sub OnHostedTextChanged(e As EventArgs)
            OnTextChanged(e)
        End Sub

        Protected Sub OnTextChanged(e As EventArgs)
            RaiseEvent TextChanged(Me, e)
        End Sub

        Friend Sub relayout()
            If owner IsNot Nothing Then owner.PerformLayout()
        End Sub

        Friend Overridable Sub refreshImage()
        End Sub

        Friend Overridable Sub refreshAlignment()
        End Sub

        Protected Function font() As Font
            If owner IsNot Nothing Then Return owner.Font
            If hosted IsNot Nothing Then Return hosted.Font
            Return Control.DefaultFont
        End Function

        Protected Function textWidth(s As String) As Integer
            If String.IsNullOrEmpty(s) Then Return 0
            Return TextRenderer.MeasureText(s, font).Width
        End Function

        ''' <summary>Content width when Width is not set.</summary>
        Friend Overridable Function autoWidth() As Integer
            Return 100
        End Function

        ''' <summary>Height of the hosted control; ElementHeight where the item has one.</summary>
        Friend Overridable Function elementHeightOf() As Integer
            Return font.Height + 8
        End Function

        Friend Function cellHeight() As Integer
            If _height > 0 Then Return _height
            Return elementHeightOf() + _padding.Vertical
        End Function

        ''' <summary>Places the hosted control inside its cell, aligned vertically by VerticalAlign.</summary>
        Friend Overridable Sub placeHosted(cell As Rectangle)
            Dim inner As Rectangle = Rectangle.FromLTRB(cell.Left + _padding.Left, cell.Top + _padding.Top,
                                                        cell.Right - _padding.Right, cell.Bottom - _padding.Bottom)
            Dim h As Integer = Math.Min(elementHeightOf(), Math.Max(inner.Height, 1))
            Dim top As Integer = inner.Top
            Select Case verticalOf(_verticalAlign)
                Case 1
                    top = inner.Top + (inner.Height - h) \ 2
                Case 2
                    top = inner.Bottom - h
            End Select
            hosted.SetBounds(inner.Left, top, Math.Max(inner.Width, 1), h)
        End Sub

        ''' <summary>0 = left, 1 = centre, 2 = right.</summary>
        Friend Shared Function horizontalOf(a As InputContentAlignment) As Integer
            Select Case a
                Case InputContentAlignment.Center, InputContentAlignment.Middle, InputContentAlignment.MiddleCenter
                    Return 1
                Case InputContentAlignment.Far, InputContentAlignment.MiddleRight
                    Return 2
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>0 = top, 1 = middle, 2 = bottom.</summary>
        Friend Shared Function verticalOf(a As InputContentAlignment) As Integer
            Select Case a
                Case InputContentAlignment.Near
                    Return 0
                Case InputContentAlignment.Far
                    Return 2
                Case Else
                    Return 1
            End Select
        End Function

        Friend Function textAlignment() As ContentAlignment
            Dim h As Integer = horizontalOf(_horizontalAlign)
            Dim v As Integer = verticalOf(_verticalAlign)
            Return CType(CInt(2 ^ (v * 4 + h)), ContentAlignment)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then followSources(False)
            If disposing AndAlso hosted IsNot Nothing Then hosted.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class InputLabel
        Inherits InputComponent
        Public Sub New()
            MyBase.New(New Label With {.AutoSize = False, .UseMnemonic = False, .TextAlign = ContentAlignment.MiddleLeft})
            Break = BreakType.None
        End Sub
        Friend Overrides Sub refreshAlignment()
            CType(hosted, Label).TextAlign = textAlignment()
        End Sub
        Friend Overrides Function autoWidth() As Integer
            Return textWidth(Text) + 8
        End Function
        Friend Overrides Sub placeHosted(cell As Rectangle)
            ' A label fills its cell; the text is aligned inside it.
            hosted.SetBounds(cell.Left + Padding.Left, cell.Top + Padding.Top,
                             Math.Max(cell.Width - Padding.Horizontal, 1), Math.Max(cell.Height - Padding.Vertical, 1))
        End Sub
    End Class

    ''' <summary>
    ''' This stub adds nothing to InputLabel, so the text goes into a plain Label and any HTML
    ''' markup shows as literal tags. The real HTML label renders the markup as formatted text.
    ''' </summary>
    Public Class InputHtmlLabel
        Inherits InputLabel
    End Class

    ''' <summary>A header line with an image and bold text that starts a group of items.</summary>
    Public Class InputGroupHeader
        Inherits InputComponent
        Private _image As Image
        Public Sub New()
            MyBase.New(New headerControl)
        End Sub
        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                CType(hosted, headerControl).image = value
                hosted.Invalidate()
            End Set
        End Property
        Friend Overrides Function autoWidth() As Integer
            Return textWidth(Text) + If(_image Is Nothing, 0, _image.Width + 4) + 8
        End Function
        Friend Overrides Function elementHeightOf() As Integer
            Return Math.Max(font.Height + 6, If(_image Is Nothing, 0, _image.Height + 2))
        End Function

        Private Class headerControl
            Inherits Control
            Friend image As Image
            Public Sub New()
                SetStyle(ControlStyles.Selectable, False)
                SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
                TabStop = False
            End Sub
            Protected Overrides Sub OnTextChanged(e As EventArgs)
                MyBase.OnTextChanged(e)
                Invalidate()
            End Sub
            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                MyBase.OnPaint(e)
                Dim x As Integer = 0
                If image IsNot Nothing Then
                    e.Graphics.DrawImage(image, 0, (Height - image.Height) \ 2, image.Width, image.Height)
                    x = image.Width + 4
                End If
                Using f As New Font(Font, FontStyle.Bold)
                    TextRenderer.DrawText(e.Graphics, Text, f, New Rectangle(x, 0, Width - x, Height - 1), ForeColor,
                                          TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.NoPrefix)
                End Using
                Using p As New Pen(SystemColors.ControlDark)
                    e.Graphics.DrawLine(p, 0, Height - 1, Width, Height - 1)
                End Using
            End Sub
        End Class
    End Class

    Public Class InputSeparator
        Inherits InputComponent
        Public Sub New()
            MyBase.New(New Label With {.AutoSize = False, .BorderStyle = BorderStyle.Fixed3D, .Height = 2})
        End Sub
        Friend Overrides Function elementHeightOf() As Integer
            Return 2
        End Function
        Friend Overrides Sub placeHosted(cell As Rectangle)
            hosted.SetBounds(cell.Left + Padding.Left, cell.Top + (cell.Height - 2) \ 2, Math.Max(cell.Width - Padding.Horizontal, 1), 2)
        End Sub
    End Class

    Public Class InputImage
        Inherits InputComponent
        Public Sub New()
            MyBase.New(New PictureBox With {.SizeMode = PictureBoxSizeMode.CenterImage})
        End Sub
        Public Property Image As Image
            Get
                Return CType(hosted, PictureBox).Image
            End Get
            Set(value As Image)
                CType(hosted, PictureBox).Image = value
                relayout()
            End Set
        End Property
        Friend Overrides Function autoWidth() As Integer
            Return If(Image Is Nothing, 16, Image.Width)
        End Function
        Friend Overrides Function elementHeightOf() As Integer
            Return If(Image Is Nothing, 16, Image.Height)
        End Function
    End Class

    Public Class InputButton
        Inherits InputComponent
        Private _imageKey As String
        Private _image As Image
        Public Sub New()
            MyBase.New(New Button With {.UseVisualStyleBackColor = True, .TextImageRelation = TextImageRelation.ImageBeforeText})
        End Sub
        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                _imageKey = Nothing
                refreshImage()
            End Set
        End Property
        ''' <summary>Picks the image from the panel's ImageList.</summary>
        Public Property ImageKey As String
            Get
                Return _imageKey
            End Get
            Set(value As String)
                _imageKey = value
                refreshImage()
            End Set
        End Property
        Public Property ImageScaling As InputImageScaling
        Public Property TabStop As Boolean
            Get
                Return hosted.TabStop
            End Get
            Set(value As Boolean)
                hosted.TabStop = value
            End Set
        End Property
        Friend Overrides Sub refreshImage()
            Dim img As Image = _image
            If Not String.IsNullOrEmpty(_imageKey) AndAlso owner IsNot Nothing AndAlso owner.ImageList IsNot Nothing _
                AndAlso owner.ImageList.Images.ContainsKey(_imageKey) Then img = owner.ImageList.Images(_imageKey)
            CType(hosted, Button).Image = img
            relayout()
        End Sub
        Friend Overrides Function autoWidth() As Integer
            Dim img As Image = CType(hosted, Button).Image
            Dim w As Integer = If(img Is Nothing, 0, img.Width + 4) + textWidth(Text)
            Return Math.Max(w + 12 + Padding.Horizontal, font.Height + 8)
        End Function
        Friend Overrides Function elementHeightOf() As Integer
            Dim img As Image = CType(hosted, Button).Image
            Return Math.Max(font.Height + 8, If(img Is Nothing, 0, img.Height + 8))
        End Function
    End Class

    Public Class InputCheckBox
        Inherits InputComponent
        Public Event CheckedChanged As EventHandler
        Public Sub New()
            MyBase.New(New CheckBox With {.AutoSize = False, .UseMnemonic = False})
            ' While the panel initializes (BeginInit/EndInit in a designer) the item raises no change.
            AddHandler box.CheckedChanged, Sub(s, e) If owner Is Nothing OrElse Not owner.initializing Then RaiseEvent CheckedChanged(Me, e)
            AddHandler box.CheckedChanged, Sub(s, e) writeBindings(DataSourceUpdateMode.OnPropertyChanged)
        End Sub
        Private ReadOnly Property box As CheckBox
            Get
                Return CType(hosted, CheckBox)
            End Get
        End Property
        Public Property Checked As Boolean
            Get
                Return box.Checked
            End Get
            Set(value As Boolean)
                box.Checked = value
            End Set
        End Property
        Public Property CheckState As CheckState
            Get
                Return box.CheckState
            End Get
            Set(value As CheckState)
                box.CheckState = value
            End Set
        End Property
        Public Property CheckAlign As HorizontalAlignment
            Get
                Return If(box.CheckAlign = ContentAlignment.MiddleRight, HorizontalAlignment.Right, HorizontalAlignment.Left)
            End Get
            Set(value As HorizontalAlignment)
                box.CheckAlign = If(value = HorizontalAlignment.Right, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft)
            End Set
        End Property
        Friend Overrides Sub refreshAlignment()
            box.TextAlign = textAlignment()
        End Sub
        Friend Overrides Function autoWidth() As Integer
            Return textWidth(Text) + 24
        End Function
    End Class

    Public Class InputRadioButton
        Inherits InputComponent
        Private _groupName As String
        Public Event SelectedIndexChanged As EventHandler
        Public Sub New()
            MyBase.New(New RadioButton With {.AutoSize = False, .AutoCheck = False, .UseMnemonic = False})
        End Sub
        Private ReadOnly Property radio As RadioButton
            Get
                Return CType(hosted, RadioButton)
            End Get
        End Property
        Public Property GroupName As String
            Get
                Return _groupName
            End Get
            Set(value As String)
                _groupName = value
            End Set
        End Property
        ''' <summary>The radio buttons of the panel with the same GroupName, in item order.</summary>
        Private Function group() As List(Of InputRadioButton)
            If owner Is Nothing Then Return New List(Of InputRadioButton) From {Me}
            Return owner.Items.OfType(Of InputRadioButton).Where(Function(r) String.Equals(r._groupName, _groupName)).ToList
        End Function
        Public Property Checked As Boolean
            Get
                Return radio.Checked
            End Get
            Set(value As Boolean)
                Dim g As List(Of InputRadioButton) = group()
                Dim before As Integer = g.FindIndex(Function(r) r.radio.Checked)
                If value Then
                    For Each r As InputRadioButton In g
                        If r IsNot Me Then r.radio.Checked = False
                    Next
                End If
                radio.Checked = value
                If g.FindIndex(Function(r) r.radio.Checked) <> before Then
                    For Each r As InputRadioButton In g
                        r.raiseSelectedIndexChanged()
                    Next
                End If
            End Set
        End Property
        ''' <summary>The index of the checked button within the group (-1 for none).</summary>
        Public Property SelectedIndex As Integer
            Get
                Return group().FindIndex(Function(r) r.radio.Checked)
            End Get
            Set(value As Integer)
                Dim g As List(Of InputRadioButton) = group()
                If value >= 0 AndAlso value < g.Count Then
                    g(value).Checked = True
                Else
                    Dim current As InputRadioButton = g.FirstOrDefault(Function(r) r.radio.Checked)
                    If current IsNot Nothing Then current.Checked = False
                End If
            End Set
        End Property
        Private Sub raiseSelectedIndexChanged()
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub OnClick(e As EventArgs)
            If Enabled Then Checked = True
            MyBase.OnClick(e)
        End Sub
        Friend Overrides Sub refreshAlignment()
            radio.TextAlign = textAlignment()
        End Sub
        Friend Overrides Function autoWidth() As Integer
            Return textWidth(Text) + 24
        End Function
    End Class

    Public Class InputTextBox
        Inherits InputComponent
        Private _elementHeight As Integer = -1
        Private textOnEnter As String
        Public Event ChangeCommitted As EventHandler
        Public Sub New()
            MyBase.New(New TextBox)
            AddHandler box.Enter, Sub(s, e) textOnEnter = box.Text
            AddHandler box.Validated, Sub(s, e) commit()
        End Sub
        Private ReadOnly Property box As TextBox
            Get
                Return CType(hosted, TextBox)
            End Get
        End Property
        Public Overrides Property Text As String
            Get
                Return box.Text
            End Get
            Set(value As String)
                box.Text = value
                If Not box.Focused Then textOnEnter = box.Text
            End Set
        End Property
        Public Property UseSystemPasswordChar As Boolean
            Get
                Return box.UseSystemPasswordChar
            End Get
            Set(value As Boolean)
                box.UseSystemPasswordChar = value
            End Set
        End Property
        Public Property PasswordChar As Char
            Get
                Return box.PasswordChar
            End Get
            Set(value As Char)
                box.PasswordChar = value
            End Set
        End Property
        Public Property MaxLength As Integer
            Get
                Return box.MaxLength
            End Get
            Set(value As Integer)
                box.MaxLength = value
            End Set
        End Property
        Public Property Multiline As Boolean
            Get
                Return box.Multiline
            End Get
            Set(value As Boolean)
                box.Multiline = value
                relayout()
            End Set
        End Property
        ''' <summary>Grey hint text shown while the box is empty.</summary>
        Public Property CueBanner As String
        ''' <summary>
        ''' In this stub the banner is only stored: the empty box shows no hint text. The real text
        ''' box shows the CueBanner text while the box is empty.
        ''' </summary>
        Public Property ElementHeight As Integer
            Get
                Return _elementHeight
            End Get
            Set(value As Integer)
                _elementHeight = value
                relayout()
            End Set
        End Property
        ''' <summary>ChangeCommitted follows an edit when the box is left or Enter is pressed.</summary>
        Private Sub commit()
            If box.Text <> textOnEnter Then
                textOnEnter = box.Text
                RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
            End If
        End Sub
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Enter AndAlso Not box.Multiline Then commit()
        End Sub
        Protected Overrides Sub OnHostedTextChanged(e As EventArgs)
            MyBase.OnHostedTextChanged(e)
            writeBindings(DataSourceUpdateMode.OnPropertyChanged)
        End Sub
        Friend Overrides Function elementHeightOf() As Integer
            If _elementHeight > 0 Then Return _elementHeight
            Return If(box.Multiline, font.Height * 3 + 8, font.Height + 8)
        End Function
    End Class

    ''' <summary>
    ''' This stub adds nothing to InputTextBox: there is no mask, so any text can be typed. The real
    ''' masked box limits what can be typed to the pattern of its mask.
    ''' </summary>
    Public Class InputMaskedTextBox
        Inherits InputTextBox
    End Class

    ''' <summary>A number box: the hosted text box shows Value in Format (c, p, n...) with DecimalPlaces and
    ''' CurrencySymbol; typed text is parsed and limited to Minimum..Maximum when committed.</summary>
    Public Class InputNumericBox
        Inherits InputComponent
        Private _value As Decimal
        Private _minimum As Decimal = 0D
        Private _maximum As Decimal = 100D
        Private _decimalPlaces As Integer = 2
        Private _format As String = "n"
        Private _currencySymbol As String
        Private _elementHeight As Integer = -1
        Private settingText As Boolean
        Private edited As Boolean
        Public Event ChangeCommitted As EventHandler
        Public Event ValueChanged As EventHandler
        Public Sub New()
            MyBase.New(New TextBox With {.TextAlign = HorizontalAlignment.Right})
            refreshText()
        End Sub
        Private ReadOnly Property box As TextBox
            Get
                Return CType(hosted, TextBox)
            End Get
        End Property
        Public Property Value As Decimal
            Get
                Return _value
            End Get
            Set(value As Decimal)
                Dim changed As Boolean = (value <> _value)
                _value = value
                refreshText()
                If changed Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property Minimum As Decimal
            Get
                Return _minimum
            End Get
            Set(value As Decimal)
                _minimum = value
            End Set
        End Property
        Public Property Maximum As Decimal
            Get
                Return _maximum
            End Get
            Set(value As Decimal)
                _maximum = value
            End Set
        End Property
        Public Property DecimalPlaces As Integer
            Get
                Return _decimalPlaces
            End Get
            Set(value As Integer)
                _decimalPlaces = value
                refreshText()
            End Set
        End Property
        Public Property Format As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = value
                refreshText()
            End Set
        End Property
        Public Property CurrencySymbol As String
            Get
                Return _currencySymbol
            End Get
            Set(value As String)
                _currencySymbol = value
                refreshText()
            End Set
        End Property
        ''' <summary>
        ''' This stub draws no spin buttons. Setting this only lets Up and Down change the value by
        ''' one unit of the last decimal place; for example, with DecimalPlaces 2 the step is 0.01,
        ''' or 0.0001 for a p format. The real numeric box shows up and down buttons beside the
        ''' text.
        ''' </summary>
        Public Property ShowSpinButtons As Boolean
        Public Property TextAlign As HorizontalAlignment
            Get
                Return box.TextAlign
            End Get
            Set(value As HorizontalAlignment)
                box.TextAlign = value
            End Set
        End Property
        Public Property ElementHeight As Integer
            Get
                Return _elementHeight
            End Get
            Set(value As Integer)
                _elementHeight = value
                relayout()
            End Set
        End Property
        Private Function numberFormat() As NumberFormatInfo
            Dim nfi As NumberFormatInfo = CType(CultureInfo.CurrentCulture.NumberFormat.Clone, NumberFormatInfo)
            If _currencySymbol IsNot Nothing Then nfi.CurrencySymbol = _currencySymbol
            Return nfi
        End Function
        Private Function formatString() As String
            Dim f As String = If(String.IsNullOrEmpty(_format), "n", _format)
            ' A standard one-letter format gets DecimalPlaces as its precision ("c" -> "c0").
            If f.Length = 1 AndAlso Char.IsLetter(f(0)) Then f &= _decimalPlaces.ToString(CultureInfo.InvariantCulture)
            Return f
        End Function
        Private Sub refreshText()
            settingText = True
            box.Text = _value.ToString(formatString, numberFormat)
            settingText = False
            edited = False
        End Sub
        Protected Overrides Sub OnHostedTextChanged(e As EventArgs)
            If Not settingText Then edited = True
            MyBase.OnHostedTextChanged(e)
        End Sub
        ''' <summary>Typed text is committed before the bindings read Value on validation.</summary>
        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            commit()
            MyBase.OnValidating(e)
        End Sub
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Select Case e.KeyCode
                Case Keys.Enter
                    commit()
                Case Keys.Up, Keys.Down
                    If ShowSpinButtons Then
                        Dim [step] As Decimal = CDec(Math.Pow(10, -_decimalPlaces))
                        If formatString.StartsWith("p", StringComparison.OrdinalIgnoreCase) Then [step] /= 100
                        commitValue(_value + If(e.KeyCode = Keys.Up, [step], -[step]))
                        e.Handled = True
                    End If
            End Select
        End Sub
        ''' <summary>Reads the typed number; percent text ("25%", or any text in a "p" format) is a fraction.</summary>
        Private Function tryParse(s As String, ByRef result As Decimal) As Boolean
            Dim nfi As NumberFormatInfo = numberFormat()
            Dim percent As Boolean = s.Contains(nfi.PercentSymbol) OrElse formatString.StartsWith("p", StringComparison.OrdinalIgnoreCase)
            s = s.Replace(nfi.PercentSymbol, "").Replace(nfi.CurrencySymbol, "").Trim
            If s = "" Then
                result = 0D
                Return True
            End If
            If Not Decimal.TryParse(s, NumberStyles.Any, nfi, result) Then Return False
            If percent Then result /= 100D
            Return True
        End Function
        Private Sub commit()
            If Not edited Then Return
            Dim v As Decimal
            If tryParse(box.Text, v) Then
                commitValue(v)
            Else
                refreshText()
            End If
        End Sub
        Private Sub commitValue(v As Decimal)
            v = Math.Max(_minimum, Math.Min(_maximum, v))
            Dim changed As Boolean = (v <> _value)
            Value = v
            If changed Then
                writeBindings(DataSourceUpdateMode.OnPropertyChanged)
                RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
            End If
        End Sub
        Friend Overrides Function elementHeightOf() As Integer
            Return If(_elementHeight > 0, _elementHeight, font.Height + 8)
        End Function
        Friend Overrides Function autoWidth() As Integer
            Return 100
        End Function
    End Class

    ''' <summary>A date box that may be empty: Value is a Date or Nothing, Text is the short date or "". The hosted
    ''' text box takes a typed date (read when the box is left or Enter is pressed; text that is no date is dropped),
    ''' Delete or Backspace on the shown date clears it, and the arrow at its right drops a calendar.</summary>
    Public Class InputDatePicker
        Inherits InputComponent
        Private _value As Object
        Private settingText As Boolean
        Private edited As Boolean
        Private ReadOnly calendar As New MonthCalendar With {.MaxSelectionCount = 1}
        Private ReadOnly dropDown As New ToolStripDropDown With {.Padding = Padding.Empty}
        Public Event ChangeCommitted As EventHandler
        Public Event ValueChanged As EventHandler
        Public Sub New()
            MyBase.New(New TextBox)
            Dim arrow As New dropArrow With {.Dock = DockStyle.Right, .Width = 17}
            box.Controls.Add(arrow)
            dropDown.Items.Add(New ToolStripControlHost(calendar) With {.Margin = Padding.Empty, .Padding = Padding.Empty})
            AddHandler arrow.Click, Sub(s, e) showCalendar()
            AddHandler calendar.DateSelected, Sub(s, e) calendarDateSelected(e.Start)
        End Sub
        Private ReadOnly Property box As TextBox
            Get
                Return CType(hosted, TextBox)
            End Get
        End Property
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                If value Is Nothing OrElse TypeOf value Is DBNull Then
                    setValue(Nothing)
                Else
                    setValue(CDate(value).Date)
                End If
            End Set
        End Property
        ''' <summary>Sets the value as if it came from the data source (Nothing clears the box).</summary>
        Public Property BoundValue As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                Me.Value = value
            End Set
        End Property
        Public Overrides Property Text As String
            Get
                If _value Is Nothing Then Return ""
                Return CDate(_value).ToShortDateString
            End Get
            Set(value As String)
                Dim d As Date
                If String.IsNullOrWhiteSpace(value) Then
                    setValue(Nothing)
                ElseIf Date.TryParse(value, d) Then
                    setValue(d.Date)
                End If
            End Set
        End Property
        ''' <summary>Kept only: the text stays left of the drop-down arrow.</summary>
        Public Property TextAlign As HorizontalAlignment
        Private Sub setValue(v As Object)
            If Object.Equals(v, _value) Then
                If edited Then refreshText()
                Return
            End If
            _value = v
            refreshText()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
            OnTextChanged(EventArgs.Empty)
        End Sub
        Private Sub refreshText()
            settingText = True
            box.Text = Text
            settingText = False
            edited = False
        End Sub
        ''' <summary>A value the user gave is written to OnPropertyChanged bindings and reported by ChangeCommitted.</summary>
        Private Sub commitValue(v As Object)
            Dim before As Object = _value
            setValue(v)
            If Not Object.Equals(before, _value) Then
                writeBindings(DataSourceUpdateMode.OnPropertyChanged)
                RaiseEvent ChangeCommitted(Me, EventArgs.Empty)
            End If
        End Sub
        ''' <summary>Reads the typed text: empty clears the date, a date sets it, other text shows the value again.</summary>
        Private Sub commit()
            If Not edited Then Return
            Dim d As Date
            If String.IsNullOrWhiteSpace(box.Text) Then
                commitValue(Nothing)
            ElseIf Date.TryParse(box.Text, d) Then
                commitValue(d.Date)
            Else
                refreshText()
            End If
        End Sub
        Private Sub showCalendar()
            calendar.SetDate(If(_value Is Nothing, Date.Today, CDate(_value)))
            dropDown.Show(box, New Point(0, box.Height))
        End Sub
        Private Sub calendarDateSelected(d As Date)
            dropDown.Close()
            commitValue(d.Date)
            ' The box takes the focus, so leaving it validates the date like a typed one.
            box.Focus()
        End Sub
        Protected Overrides Sub OnHostedTextChanged(e As EventArgs)
            ' The box's own text changes are reported through setValue.
            If Not settingText Then edited = True
        End Sub
        ''' <summary>Typed text is committed before the bindings read Text on validation.</summary>
        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            commit()
            MyBase.OnValidating(e)
        End Sub
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Enter Then
                commit()
            ElseIf (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) AndAlso Not edited AndAlso _value IsNot Nothing Then
                commitValue(Nothing)
                e.SuppressKeyPress = True
            End If
        End Sub
        Friend Overrides Function autoWidth() As Integer
            Return textWidth(New Date(2000, 12, 28).ToShortDateString) + 40
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then dropDown.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The drop-down arrow inside the box; it takes no focus.</summary>
        Private Class dropArrow
            Inherits Control
            Public Sub New()
                SetStyle(ControlStyles.Selectable, False)
                SetStyle(ControlStyles.ResizeRedraw, True)
                Cursor = Cursors.Default
            End Sub
            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                ControlPaint.DrawComboButton(e.Graphics, ClientRectangle, If(Enabled, ButtonState.Flat, ButtonState.Inactive Or ButtonState.Flat))
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' This stub adds nothing to the date picker, so Value, Text and typed entries keep only the
    ''' date part, and any time of day is dropped. The real time picker edits the time.
    ''' </summary>
    Public Class InputTimePicker
        Inherits InputDatePicker
    End Class

    ''' <summary>An entry of an InputComboBox list.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class InputOption
        Inherits Component
        Friend owner As InputOptionCollection
        Private _text As String
        Public Property Name As String
        Public Property Tag As Object
        Public Property ToolTipText As String
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                If owner IsNot Nothing Then owner.refresh(Me)
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return If(_text, "")
        End Function
    End Class

    Public Class InputOptionCollection
        Inherits ObjectModel.Collection(Of InputOption)
        Private ReadOnly combo As ComboBox
        Friend Sub New(combo As ComboBox)
            Me.combo = combo
        End Sub
        ''' <summary>Adds an option with the text and returns its index.</summary>
        Public Function AddText(text As String) As Integer
            Add(New InputOption With {.Text = text})
            Return Count - 1
        End Function
        Friend Sub refresh(item As InputOption)
            Dim i As Integer = IndexOf(item)
            If i >= 0 AndAlso combo.DataSource Is Nothing AndAlso i < combo.Items.Count Then combo.Items(i) = item
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As InputOption)
            MyBase.InsertItem(index, item)
            item.owner = Me
            If combo.DataSource Is Nothing Then combo.Items.Insert(index, item)
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As InputOption)
            MyBase.SetItem(index, item)
            item.owner = Me
            If combo.DataSource Is Nothing Then combo.Items(index) = item
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).owner = Nothing
            MyBase.RemoveItem(index)
            If combo.DataSource Is Nothing Then combo.Items.RemoveAt(index)
        End Sub
        Protected Overrides Sub ClearItems()
            For Each item As InputOption In Me
                item.owner = Nothing
            Next
            MyBase.ClearItems()
            If combo.DataSource Is Nothing Then combo.Items.Clear()
        End Sub
    End Class

    ''' <summary>A drop-down list of InputOption items, or of the rows of a DataSource.</summary>
    Public Class InputComboBox
        Inherits InputComponent
        Private ReadOnly _items As InputOptionCollection
        Public Event SelectedIndexChanged As EventHandler
        Public Sub New()
            MyBase.New(New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown})
            _items = New InputOptionCollection(combo)
            AddHandler combo.SelectedIndexChanged, Sub(s, e) RaiseEvent SelectedIndexChanged(Me, e)
        End Sub
        Private ReadOnly Property combo As ComboBox
            Get
                Return CType(hosted, ComboBox)
            End Get
        End Property
        Public ReadOnly Property Items As InputOptionCollection
            Get
                Return _items
            End Get
        End Property
        Public Property DropDownStyle As InputComboBoxStyle
            Get
                Return If(combo.DropDownStyle = ComboBoxStyle.DropDownList, InputComboBoxStyle.DropDownList, InputComboBoxStyle.DropDown)
            End Get
            Set(value As InputComboBoxStyle)
                combo.DropDownStyle = If(value = InputComboBoxStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
        Public Property DataSource As Object
            Get
                Return combo.DataSource
            End Get
            Set(value As Object)
                If value IsNot Nothing AndAlso combo.DataSource Is Nothing Then combo.Items.Clear()
                combo.DataSource = value
                If value Is Nothing Then
                    For Each item As InputOption In _items
                        combo.Items.Add(item)
                    Next
                End If
            End Set
        End Property
        Public Property DisplayMember As String
            Get
                Return combo.DisplayMember
            End Get
            Set(value As String)
                combo.DisplayMember = value
            End Set
        End Property
        Public Property ValueMember As String
            Get
                Return combo.ValueMember
            End Get
            Set(value As String)
                combo.ValueMember = value
            End Set
        End Property
        Public Property SelectedIndex As Integer
            Get
                Return combo.SelectedIndex
            End Get
            Set(value As Integer)
                combo.SelectedIndex = value
            End Set
        End Property
        ''' <summary>The selected InputOption, or the selected data source row when the list is bound.</summary>
        Public ReadOnly Property SelectedItem As Object
            Get
                If combo.DataSource IsNot Nothing Then Return combo.SelectedItem
                If combo.SelectedIndex < 0 OrElse combo.SelectedIndex >= _items.Count Then Return Nothing
                Return _items(combo.SelectedIndex)
            End Get
        End Property
        ''' <summary>Setting Text selects the option with that text; an editable box keeps other text as typed.</summary>
        Public Overrides Property Text As String
            Get
                Return combo.Text
            End Get
            Set(value As String)
                Dim i As Integer = -1
                If combo.DataSource Is Nothing Then
                    For j As Integer = 0 To _items.Count - 1
                        If String.Equals(_items(j).Text, value) Then i = j : Exit For
                    Next
                Else
                    i = combo.FindStringExact(value)
                End If
                If i >= 0 Then
                    combo.SelectedIndex = i
                ElseIf combo.DropDownStyle = ComboBoxStyle.DropDownList Then
                    combo.SelectedIndex = -1
                Else
                    combo.Text = value
                End If
            End Set
        End Property
        Friend Overrides Function autoWidth() As Integer
            Return 120
        End Function
    End Class

    Public Class InputTrackBar
        Inherits InputComponent
        Public Event ValueChanged As EventHandler
        Public Sub New()
            MyBase.New(New TrackBar With {.AutoSize = False, .TickStyle = TickStyle.None})
            AddHandler bar.ValueChanged, Sub(s, e) RaiseEvent ValueChanged(Me, e)
        End Sub
        Private ReadOnly Property bar As TrackBar
            Get
                Return CType(hosted, TrackBar)
            End Get
        End Property
        ''' <summary>Values outside Minimum..Maximum are limited to the range.</summary>
        Public Property Value As Integer
            Get
                Return bar.Value
            End Get
            Set(value As Integer)
                bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value))
            End Set
        End Property
        Public Property Minimum As Integer
            Get
                Return bar.Minimum
            End Get
            Set(value As Integer)
                bar.Minimum = value
            End Set
        End Property
        Public Property Maximum As Integer
            Get
                Return bar.Maximum
            End Get
            Set(value As Integer)
                bar.Maximum = value
            End Set
        End Property
        Public Property TickFrequency As Integer
            Get
                Return bar.TickFrequency
            End Get
            Set(value As Integer)
                bar.TickFrequency = value
            End Set
        End Property
        ''' <summary>The step of the arrow keys and of a click beside the thumb.</summary>
        Public Property StepFrequency As Integer
            Get
                Return bar.SmallChange
            End Get
            Set(value As Integer)
                bar.SmallChange = value
                bar.LargeChange = value
            End Set
        End Property
        Friend Overrides Function elementHeightOf() As Integer
            Return Math.Max(font.Height + 8, 26)
        End Function
    End Class

    Public Class InputProgressBar
        Inherits InputComponent
        Public Sub New()
            MyBase.New(New ProgressBar)
        End Sub
    End Class

    ''' <summary>Hosts any WinForms control as a panel item.</summary>
    Public Class InputControlHost
        Inherits InputComponent
        Public Sub New(control As Control)
            MyBase.New(control)
        End Sub
    End Class

    Public Class InputDropDown
        Inherits InputComponent
        Public Sub New()
            MyBase.New(New ComboBox)
        End Sub
    End Class

    ''' <summary>
    ''' This stub hosts an empty Panel: there are no navigation buttons and no data source. The real
    ''' navigator offers buttons for moving through the records of its source.
    ''' </summary>
    Public Class InputDataNavigator
        Inherits InputComponent
        Public Sub New()
            MyBase.New(New Panel)
        End Sub
    End Class

End Namespace
