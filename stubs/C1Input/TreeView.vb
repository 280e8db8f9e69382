' Stand-in for ComponentOne TreeView (not the vendor's code), written from this project's calls in
' moduleSysControls (node tree walks, values per column, selection, expansion, check states, column widths,
' styles and image lists). The tree keeps its state; it draws nothing.
Imports System.Collections.ObjectModel

Namespace C1.Win.TreeView

    Public Enum CheckBoxStyle
        [Default]
        AdvancedDrawing
    End Enum

    Public Class NodeCellStyle
        Public Property BackColor As Color
        Public Property ForeColor As Color
    End Class

    Public Class TreeViewStyles
        Public ReadOnly Property Hot As New NodeCellStyle
        Public ReadOnly Property HotSelected As New NodeCellStyle
        Public Property LinesColor As Color
        Public Property CheckBoxStyle As CheckBoxStyle
    End Class

    ''' <summary>Custom content of a column; Child is the C1.Framework element tree (another stand-in library).</summary>
    Public Class CustomContentPresenter
        Public Property Child As Object
    End Class

    Public Class C1TreeColumn
        Public Property Width As Integer = 100
        Public Property CustomContentPresenter As CustomContentPresenter
    End Class

    Public Class C1TreeColumnCollection
        Inherits Collection(Of C1TreeColumn)
    End Class

    ''' <summary>The children of a node, or the top-level nodes of a tree (Parent is then Nothing).</summary>
    Public Class C1TreeNodeCollection
        Inherits Collection(Of C1TreeNode)
        Friend ReadOnly tree As C1TreeView
        Private ReadOnly _parent As C1TreeNode

        Friend Sub New(tree As C1TreeView, parent As C1TreeNode)
            Me.tree = tree
            _parent = parent
        End Sub

        Public ReadOnly Property Parent As C1TreeNode
            Get
                Return _parent
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As C1TreeNode)
            If item.ParentCollection IsNot Nothing Then item.ParentCollection.Remove(item)
            MyBase.InsertItem(index, item)
            item.ParentCollection = Me
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).ParentCollection = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each n As C1TreeNode In Me
                n.ParentCollection = Nothing
            Next
            MyBase.ClearItems()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As C1TreeNode)
            Me(index).ParentCollection = Nothing
            MyBase.SetItem(index, item)
            item.ParentCollection = Me
        End Sub
    End Class

    Public Class C1TreeNode
        Private ReadOnly values As New Dictionary(Of Integer, Object)
        Private _checkState As CheckState
        Private _nodes As C1TreeNodeCollection

        Public Property ParentCollection As C1TreeNodeCollection
        Public Property Selected As Boolean
        Public Property Expanded As Boolean

        Public ReadOnly Property Nodes As C1TreeNodeCollection
            Get
                If _nodes Is Nothing Then _nodes = New C1TreeNodeCollection(Nothing, Me)
                Return _nodes
            End Get
        End Property

        Public ReadOnly Property HasChildren As Boolean
            Get
                Return _nodes IsNot Nothing AndAlso _nodes.Count > 0
            End Get
        End Property

        ''' <summary>0 for a top-level node.</summary>
        Public ReadOnly Property Level As Integer
            Get
                If ParentCollection Is Nothing OrElse ParentCollection.Parent Is Nothing Then Return 0
                Return ParentCollection.Parent.Level + 1
            End Get
        End Property

        Public Function GetValue(Optional column As Integer = 0) As Object
            Dim v As Object = Nothing
            values.TryGetValue(column, v)
            Return v
        End Function

        Public Sub SetValue(value As Object, Optional column As Integer = 0)
            values(column) = value
        End Sub

        ''' <summary>Expands the node, and with expandChildren its whole subtree.</summary>
        Public Sub Expand(expandChildren As Boolean)
            Expanded = True
            If expandChildren AndAlso _nodes IsNot Nothing Then
                For Each n As C1TreeNode In _nodes
                    n.Expand(True)
                Next
            End If
        End Sub

        ''' <summary>
        ''' This stub ignores the call and leaves every style as it was, while the ComponentOne node
        ''' resets its own custom styles so that it is drawn with the tree's styles again.
        ''' </summary>
        Public Sub ResetStyles()
        End Sub

        Public Property CheckState As CheckState
            Get
                Return _checkState
            End Get
            Set(value As CheckState)
                _checkState = value
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return _checkState = CheckState.Checked
            End Get
            Set(value As Boolean)
                _checkState = If(value, CheckState.Checked, CheckState.Unchecked)
            End Set
        End Property

    End Class

    Public Class C1TreeView
        Inherits Control

        Private ReadOnly _nodes As C1TreeNodeCollection

        Public Sub New()
            _nodes = New C1TreeNodeCollection(Me, Nothing)
            Columns.Add(New C1TreeColumn)
        End Sub

        Public ReadOnly Property Nodes As C1TreeNodeCollection
            Get
                Return _nodes
            End Get
        End Property
        Public ReadOnly Property Columns As New C1TreeColumnCollection
        Public ReadOnly Property Styles As New TreeViewStyles
        Public Property CheckBoxes As Boolean
        Public ReadOnly Property ImageList As New ImageList
        Public ReadOnly Property ButtonImageList As New ImageList
        Public ReadOnly Property CheckImageList As New ImageList

        ''' <summary>The selected nodes in display order.</summary>
        Public ReadOnly Property SelectedNodes As ReadOnlyCollection(Of C1TreeNode)
            Get
                Dim l As New List(Of C1TreeNode)
                collectSelected(_nodes, l)
                Return l.AsReadOnly
            End Get
        End Property

        Private Shared Sub collectSelected(nodes As C1TreeNodeCollection, l As List(Of C1TreeNode))
            For Each n As C1TreeNode In nodes
                If n.Selected Then l.Add(n)
                If n.HasChildren Then collectSelected(n.Nodes, l)
            Next
        End Sub

        ''' <summary>
        ''' No scrolling takes place here. This stub only marks each ancestor expanded, sets
        ''' Selected when selectNode is True, and invalidates the control, while the ComponentOne
        ''' tree also brings the node into view.
        ''' </summary>
        Public Sub ScrollToNode(node As C1TreeNode, expandParents As Boolean, selectNode As Boolean)
            If node Is Nothing Then Return
            If expandParents Then
                Dim p As C1TreeNode = If(node.ParentCollection Is Nothing, Nothing, node.ParentCollection.Parent)
                Do While p IsNot Nothing
                    p.Expanded = True
                    p = If(p.ParentCollection Is Nothing, Nothing, p.ParentCollection.Parent)
                Loop
            End If
            If selectNode Then node.Selected = True
            Invalidate()
        End Sub
    End Class

End Namespace
