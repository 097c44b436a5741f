' Stand-in for Infragistics.Win.UltraWinTree: the tree on a standard TreeView. Each node wraps a
' TreeNode; nodes are found by key, a hidden node is taken out of the TreeView and put back in
' its place when shown, a disabled node is greyed and cannot be selected. Selection is the
' TreeView's single selection; BeforeSelect and AfterSelect report it as the new selections.
Namespace Infragistics.Win.UltraWinTree

    Public Enum ExpandAllType
        Always
        OnlyNodesWithChildren
    End Enum

    Public Enum NodeDoubleClickAction
        [Default]
        None
        ToggleExpansion
    End Enum

    ''' <summary>Node settings; a double click toggles expansion, as the TreeView does anyway.</summary>
    Public Class Override
        Public Property NodeDoubleClickAction() As NodeDoubleClickAction
    End Class

    Public Class SelectedNodesCollection
        Implements IEnumerable

        Private ReadOnly nodes As New List(Of UltraTreeNode)

        Friend Sub New(ByVal node As UltraTreeNode)
            If node IsNot Nothing Then nodes.Add(node)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return nodes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTreeNode
            Get
                Return nodes(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return nodes.GetEnumerator()
        End Function
    End Class

    Public Class SelectEventArgs
        Inherits EventArgs

        Public Sub New(ByVal newSelections As SelectedNodesCollection)
            Me.NewSelections = newSelections
        End Sub

        Public ReadOnly Property NewSelections() As SelectedNodesCollection
    End Class

    Public Class BeforeSelectEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal newSelections As SelectedNodesCollection)
            Me.NewSelections = newSelections
        End Sub

        Public ReadOnly Property NewSelections() As SelectedNodesCollection
    End Class

    ''' <summary>The child nodes of a tree or node, by key; the visible ones are in the TreeView.</summary>
    Public Class TreeNodesCollection
        Implements IEnumerable

        Private ReadOnly native As TreeNodeCollection
        Private ReadOnly nodes As New List(Of UltraTreeNode)

        Friend Sub New(ByVal native As TreeNodeCollection)
            Me.native = native
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As UltraTreeNode
            Get
                Dim index As Integer = IndexOf(key)
                If index < 0 Then Throw New KeyNotFoundException("No node with key " & key)
                Return nodes(index)
            End Get
        End Property

        ''' <summary>The index of the node with this key, or -1.</summary>
        Public Function IndexOf(ByVal key As String) As Integer
            Return nodes.FindIndex(Function(n) n.Key = key)
        End Function

        Public Sub AddRange(ByVal newNodes() As UltraTreeNode)
            For Each node As UltraTreeNode In newNodes
                node.Owner = Me
                nodes.Add(node)
                If node.Visible Then native.Add(node.Node)
            Next
        End Sub

        ''' <summary>Takes a node out of the TreeView, or puts it back after the visible nodes before it.</summary>
        Friend Sub ShowNode(ByVal node As UltraTreeNode, ByVal visible As Boolean)
            If Not visible Then
                native.Remove(node.Node)
            ElseIf Not native.Contains(node.Node) Then
                native.Insert(nodes.Take(nodes.IndexOf(node)).Count(Function(n) n.Visible), node.Node)
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return nodes.GetEnumerator()
        End Function
    End Class

    Public Class UltraTreeNode
        Friend ReadOnly Node As New TreeNode
        Friend Owner As TreeNodesCollection
        Private ReadOnly mNodes As TreeNodesCollection
        Private mVisible As Boolean = True
        Private mEnabled As Boolean = True

        Public Sub New()
            Node.Tag = Me
            mNodes = New TreeNodesCollection(Node.Nodes)
        End Sub

        Public Property Key() As String
            Get
                Return Node.Name
            End Get
            Set(ByVal value As String)
                Node.Name = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return Node.Text
            End Get
            Set(ByVal value As String)
                Node.Text = value
            End Set
        End Property

        Public ReadOnly Property Nodes() As TreeNodesCollection
            Get
                Return mNodes
            End Get
        End Property

        Public Property Override() As Override

        ''' <summary>Whether this is the tree's selected node; setting it selects the node.</summary>
        Public Property Selected() As Boolean
            Get
                Return Node.TreeView IsNot Nothing AndAlso Node.TreeView.SelectedNode Is Node
            End Get
            Set(ByVal value As Boolean)
                If Node.TreeView Is Nothing Then Return
                If value Then
                    Node.TreeView.SelectedNode = Node
                ElseIf Selected Then
                    Node.TreeView.SelectedNode = Nothing
                End If
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                If mVisible = value Then Return
                mVisible = value
                If Owner IsNot Nothing Then Owner.ShowNode(Me, value)
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
                Node.ForeColor = If(value, Color.Empty, SystemColors.GrayText)
            End Set
        End Property
    End Class

    Public Class UltraTree
        Inherits TreeView
        Implements ISupportInitialize

        Private ReadOnly mNodes As TreeNodesCollection
        Public Shadows Event BeforeSelect(ByVal sender As Object, ByVal e As BeforeSelectEventArgs)
        Public Shadows Event AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs)

        Public Sub New()
            mNodes = New TreeNodesCollection(MyBase.Nodes)
        End Sub

        Public Property ImageTransparentColor() As Color
        Public Property NodeConnectorColor() As Color
        Public Property SettingsKey() As String

        Public Shadows ReadOnly Property Nodes() As TreeNodesCollection
            Get
                Return mNodes
            End Get
        End Property

        ''' <summary>The selected node; setting it selects the node.</summary>
        Public Property ActiveNode() As UltraTreeNode
            Get
                If SelectedNode Is Nothing Then Return Nothing
                Return TryCast(SelectedNode.Tag, UltraTreeNode)
            End Get
            Set(ByVal value As UltraTreeNode)
                SelectedNode = If(value Is Nothing, Nothing, value.Node)
            End Set
        End Property

        Public ReadOnly Property SelectedNodes() As SelectedNodesCollection
            Get
                Return New SelectedNodesCollection(ActiveNode)
            End Get
        End Property

        Public Shadows Sub ExpandAll(ByVal type As ExpandAllType)
            MyBase.ExpandAll()
        End Sub

        Protected Overrides Sub OnBeforeSelect(ByVal e As TreeViewCancelEventArgs)
            MyBase.OnBeforeSelect(e)
            Dim node As UltraTreeNode = TryCast(e.Node.Tag, UltraTreeNode)
            If node Is Nothing Then Return
            If Not node.Enabled Then
                e.Cancel = True
                Return
            End If
            Dim args As New BeforeSelectEventArgs(New SelectedNodesCollection(node))
            RaiseEvent BeforeSelect(Me, args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent AfterSelect(Me, New SelectEventArgs(New SelectedNodesCollection(TryCast(e.Node.Tag, UltraTreeNode))))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
