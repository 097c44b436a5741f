' Stand-in for Infragistics.Win.UltraWinTree: the tree on a standard TreeView. Each node wraps a
' TreeNode; nodes are found by key, a hidden node is taken out of the TreeView and put back in
' its place when shown, a disabled node is greyed and cannot be selected. The active node is the
' TreeView's selected node; a Ctrl+click (or Selected = True) adds nodes to the selection, which
' are shown highlighted. BeforeSelect and AfterSelect report the node as the new selections;
' BeforeExpand, AfterCheck, ValidateLabelEdit and AfterLabelEdit report the TreeView's events by
' node. A node's first left image is its image key in the TreeView's ImageList.
' A left press selects the node at once, as the TreeView does only on the release.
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

        Friend Sub New(ByVal selected As List(Of UltraTreeNode))
            nodes.AddRange(selected)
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

    Public Class NodeEventArgs
        Inherits EventArgs

        Public Sub New(ByVal node As UltraTreeNode)
            TreeNode = node
        End Sub

        Public ReadOnly Property TreeNode() As UltraTreeNode
    End Class

    Public Class CancelableNodeEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal node As UltraTreeNode)
            TreeNode = node
        End Sub

        Public ReadOnly Property TreeNode() As UltraTreeNode
    End Class

    ''' <summary>The text typed for a node; Cancel keeps the node's old text.</summary>
    Public Class ValidateLabelEditEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal node As UltraTreeNode, ByVal labelEditText As String)
            Me.Node = node
            Me.LabelEditText = labelEditText
        End Sub

        Public ReadOnly Property Node() As UltraTreeNode
        Public ReadOnly Property LabelEditText() As String
    End Class

    ''' <summary>The images left of a node's text: keys of the TreeView's ImageList.</summary>
    Public Class ImagesCollection
        Private ReadOnly owner As TreeNode

        Friend Sub New(ByVal owner As TreeNode)
            Me.owner = owner
        End Sub

        Public Sub Add(ByVal key As String)
            If owner.ImageKey = "" Then
                owner.ImageKey = key
                owner.SelectedImageKey = key
            End If
        End Sub

        Public Sub Clear()
            owner.ImageKey = Nothing
            owner.SelectedImageKey = Nothing
        End Sub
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
        ''' <summary>The node whose children these are (Nothing: the tree's top nodes).</summary>
        Friend ParentNode As UltraTreeNode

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

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTreeNode
            Get
                Return nodes(index)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return nodes.Count
            End Get
        End Property

        Public Function Add(ByVal key As String, ByVal text As String) As UltraTreeNode
            Dim node As New UltraTreeNode(key, text)
            Insert(nodes.Count, node)
            Return node
        End Function

        ''' <summary>Puts the node at the index (it must belong to no collection).</summary>
        Public Sub Insert(ByVal index As Integer, ByVal node As UltraTreeNode)
            node.Owner = Me
            nodes.Insert(index, node)
            If node.Visible Then native.Insert(nodes.Take(index).Count(Function(n) n.Visible), node.Node)
        End Sub

        Public Sub Remove(ByVal node As UltraTreeNode)
            Dim tree As UltraTree = TryCast(node.Node.TreeView, UltraTree)
            If tree IsNot Nothing Then tree.ForgetSelection(node)
            nodes.Remove(node)
            native.Remove(node.Node)
            node.Owner = Nothing
        End Sub

        Public Sub Clear()
            For Each node As UltraTreeNode In nodes.ToArray()
                Remove(node)
            Next
        End Sub

        Friend Function IndexOfNode(ByVal node As UltraTreeNode) As Integer
            Return nodes.IndexOf(node)
        End Function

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

        Private ReadOnly mLeftImages As ImagesCollection

        Public Sub New()
            Node.Tag = Me
            mNodes = New TreeNodesCollection(Node.Nodes)
            mNodes.ParentNode = Me
            mLeftImages = New ImagesCollection(Node)
        End Sub

        Public Sub New(ByVal key As String, ByVal text As String)
            Me.New()
            Me.Key = key
            Me.Text = text
        End Sub

        Public Property Tag() As Object

        ''' <summary>The node above this one (Nothing for a top node or a node in no tree).</summary>
        Public ReadOnly Property Parent() As UltraTreeNode
            Get
                If Owner Is Nothing Then Return Nothing
                Return Owner.ParentNode
            End Get
        End Property

        ''' <summary>The position among its siblings (-1 in no collection).</summary>
        Public ReadOnly Property Index() As Integer
            Get
                If Owner Is Nothing Then Return -1
                Return Owner.IndexOfNode(Me)
            End Get
        End Property

        Public Property Expanded() As Boolean
            Get
                Return Node.IsExpanded
            End Get
            Set(ByVal value As Boolean)
                If value Then Node.Expand() Else Node.Collapse()
            End Set
        End Property

        Public Property CheckedState() As CheckState
            Get
                Return If(Node.Checked, CheckState.Checked, CheckState.Unchecked)
            End Get
            Set(ByVal value As CheckState)
                Node.Checked = (value <> CheckState.Unchecked)
            End Set
        End Property

        Public ReadOnly Property LeftImages() As ImagesCollection
            Get
                Return mLeftImages
            End Get
        End Property

        ''' <summary>Takes the node (and its children) out of the tree.</summary>
        Public Sub Remove()
            If Owner IsNot Nothing Then Owner.Remove(Me)
        End Sub

        ''' <summary>Scrolls the tree (and expands the parents) so the node shows.</summary>
        Public Sub BringIntoView()
            Node.EnsureVisible()
        End Sub

        ''' <summary>Starts editing the node's text in place.</summary>
        Public Sub BeginEdit()
            Dim tree As UltraTree = TryCast(Node.TreeView, UltraTree)
            If tree Is Nothing Then Return
            tree.LabelEdit = True
            tree.myIsInEditMode = True
            Node.BeginEdit()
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

        ''' <summary>Whether the node is selected; setting it adds the node to the tree's selection
        ''' (it becomes the active node when there is none) or takes it out.</summary>
        Public Property Selected() As Boolean
            Get
                Dim tree As UltraTree = TryCast(Node.TreeView, UltraTree)
                Return tree IsNot Nothing AndAlso tree.IsNodeSelected(Me)
            End Get
            Set(ByVal value As Boolean)
                Dim tree As UltraTree = TryCast(Node.TreeView, UltraTree)
                If tree IsNot Nothing Then tree.SetNodeSelected(Me, value)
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

        ''' <summary>Shows the node highlighted as selected (besides the active node) or not.</summary>
        Friend Sub PaintSelected(ByVal highlight As Boolean)
            Node.BackColor = If(highlight, SystemColors.Highlight, Color.Empty)
            Node.ForeColor = If(highlight, SystemColors.HighlightText, If(mEnabled, Color.Empty, SystemColors.GrayText))
        End Sub
    End Class

    Public Class UltraTree
        Inherits TreeView
        Implements ISupportInitialize

        Private ReadOnly mNodes As TreeNodesCollection
        ''' <summary>The selected nodes when more than the active node is selected (else empty).</summary>
        Private ReadOnly mSelected As New List(Of UltraTreeNode)
        Private mLastActive As UltraTreeNode
        Friend myIsInEditMode As Boolean
        Public Shadows Event BeforeSelect(ByVal sender As Object, ByVal e As BeforeSelectEventArgs)
        Public Shadows Event AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs)
        Public Shadows Event BeforeExpand(ByVal sender As Object, ByVal e As CancelableNodeEventArgs)
        Public Shadows Event AfterCheck(ByVal sender As Object, ByVal e As NodeEventArgs)
        Public Event ValidateLabelEdit(ByVal sender As Object, ByVal e As ValidateLabelEditEventArgs)
        Public Shadows Event AfterLabelEdit(ByVal sender As Object, ByVal e As NodeEventArgs)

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
                If mSelected.Count = 0 Then Return New SelectedNodesCollection(ActiveNode)
                Return New SelectedNodesCollection(mSelected)
            End Get
        End Property

        ''' <summary>True while a node's text is edited in place.</summary>
        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Return myIsInEditMode
            End Get
        End Property

        ''' <summary>The node at a point of the tree's client area (Nothing for none).</summary>
        Public Function GetNodeFromPoint(ByVal point As Point) As UltraTreeNode
            Dim node As TreeNode = GetNodeAt(point)
            If node Is Nothing Then Return Nothing
            Return TryCast(node.Tag, UltraTreeNode)
        End Function

        Friend Function IsNodeSelected(ByVal node As UltraTreeNode) As Boolean
            If mSelected.Count = 0 Then Return ActiveNode Is node
            Return mSelected.Contains(node)
        End Function

        Friend Sub SetNodeSelected(ByVal node As UltraTreeNode, ByVal value As Boolean)
            If value Then
                If ActiveNode Is Nothing Then
                    ActiveNode = node
                ElseIf Not IsNodeSelected(node) Then
                    If mSelected.Count = 0 Then mSelected.Add(ActiveNode)
                    mSelected.Add(node)
                    node.PaintSelected(node IsNot ActiveNode)
                End If
            ElseIf mSelected.Remove(node) Then
                node.PaintSelected(False)
                If mSelected.Count = 1 AndAlso mSelected(0) Is ActiveNode Then mSelected.Clear()
            ElseIf ActiveNode Is node Then
                SelectedNode = Nothing
            End If
        End Sub

        ''' <summary>Takes a node and the nodes under it out of the selection (it leaves the tree).</summary>
        Friend Sub ForgetSelection(ByVal node As UltraTreeNode)
            mSelected.RemoveAll(Function(n)
                                    Dim p As UltraTreeNode = n
                                    While p IsNot Nothing
                                        If p Is node Then Return True
                                        p = p.Parent
                                    End While
                                    Return False
                                End Function)
            If mLastActive Is node Then mLastActive = Nothing
        End Sub

        Private Sub ClearSelection()
            For Each n As UltraTreeNode In mSelected
                n.PaintSelected(False)
            Next
            mSelected.Clear()
        End Sub

        Public Shadows Sub ExpandAll(ByVal type As ExpandAllType)
            MyBase.ExpandAll()
        End Sub

        ''' <summary>
        ''' A left press (without Ctrl) on a node that is not selected selects it at once, so a drag
        ''' that follows takes it; the TreeView itself selects on the release.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Dim node As UltraTreeNode = GetNodeFromPoint(e.Location)
            If e.Button = MouseButtons.Left AndAlso (ModifierKeys And Keys.Control) = 0 AndAlso node IsNot Nothing AndAlso Not node.Selected Then ActiveNode = node
            MyBase.OnMouseDown(e)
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
            Dim node As UltraTreeNode = TryCast(e.Node.Tag, UltraTreeNode)
            If e.Action = TreeViewAction.ByMouse AndAlso (ModifierKeys And Keys.Control) <> 0 AndAlso mLastActive IsNot Nothing Then
                If mSelected.Count = 0 Then mSelected.Add(mLastActive)
                If Not mSelected.Contains(node) Then mSelected.Add(node)
            Else
                ClearSelection()
            End If
            For Each n As UltraTreeNode In mSelected
                n.PaintSelected(n IsNot node)
            Next
            mLastActive = node
            RaiseEvent AfterSelect(Me, New SelectEventArgs(New SelectedNodesCollection(node)))
        End Sub

        Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
            MyBase.OnBeforeExpand(e)
            Dim args As New CancelableNodeEventArgs(TryCast(e.Node.Tag, UltraTreeNode))
            RaiseEvent BeforeExpand(Me, args)
            e.Cancel = args.Cancel
        End Sub

        Protected Overrides Sub OnAfterCheck(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterCheck(e)
            RaiseEvent AfterCheck(Me, New NodeEventArgs(TryCast(e.Node.Tag, UltraTreeNode)))
        End Sub

        Protected Overrides Sub OnAfterLabelEdit(ByVal e As NodeLabelEditEventArgs)
            MyBase.OnAfterLabelEdit(e)
            Dim node As UltraTreeNode = TryCast(e.Node.Tag, UltraTreeNode)
            If e.Label IsNot Nothing Then
                Dim args As New ValidateLabelEditEventArgs(node, e.Label)
                RaiseEvent ValidateLabelEdit(Me, args)
                e.CancelEdit = args.Cancel
            End If
            myIsInEditMode = False
            LabelEdit = False
            RaiseEvent AfterLabelEdit(Me, New NodeEventArgs(node))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
