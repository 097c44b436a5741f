Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinTree

Namespace controls
''' <summary>
''' The structure tree: the nodes of the open structure in a tree (TreeView), with the tree's
''' commands (new, rename, delete, move, reorder, promote and demote, copy and paste, drag and
''' drop, categories, search, refresh). In the attach box (IsDialog) its nodes carry check boxes
''' whose state goes to an ICheckTreeListener. MainManager uses the tree of the main form as
''' ActiveStructureControl and hands its CurrentNodeChanged on to the CurrentRecordManager.
''' </summary>
Friend Class StructureControl
    Inherits NfControl

    ''' <summary>
    ''' The current node has changed: ParentID is the node selected in the tree (whose list the
    ''' sibling list shows), NodeID the node to select under it (0 for none).
    ''' </summary>
    Public Event CurrentNodeChanged(ByVal sender As Object, ByVal ParentID As Integer, ByVal NodeID As Integer, ByVal forceRefresh As Boolean)
    ''' <summary>
    ''' The pending edits of the current record should be written (before the tree changes it).
    ''' </summary>
    Public Event PleasePersistData(ByVal sender As Object)

    ''' <summary>
    ''' The tree view that shows the nodes (ActiveNode, SelectedNodes, Handle).
    ''' </summary>
    Public ReadOnly TreeView As New UltraTree

    ''' <summary>
    ''' The tree is the attach box's tree: its nodes carry check boxes.
    ''' </summary>
    Public IsDialog As Boolean
    ''' <summary>
    ''' A click on a node switches the main form's list tabs to the sibling list.
    ''' </summary>
    Public ClickWillChangeTab As Boolean = True

#Region " Nested types "
    ''' <summary>
    ''' A node on the path to a checked node.
    ''' </summary>
    Public Class NodeInfo
        Public NodeID As Integer
        Public Title As String
    End Class

    ''' <summary>
    ''' Told when a node is checked or unchecked in a dialog tree (the attach box).
    ''' </summary>
    Public Interface ICheckTreeListener
        Sub CheckedNodeChanged()
    End Interface
#End Region

#Region " Current node "
    ''' <summary>
    ''' The ID of the current (selected) node; forNewNode: of the node a new node would go under.
    ''' 0 when no structure is shown.
    ''' </summary>
    Default Public ReadOnly Property CurNodeID(ByVal forNewNode As Boolean) As Integer
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' Selects the node with the ID nodeID (a string of the integer ID), expanding its parents;
    ''' toggleExpand expands or collapses it, fireEvent raises CurrentNodeChanged; parentKey
    ''' limits the search to the children of that node (Nothing: the whole tree).
    ''' </summary>
    Public Sub SelectNode(ByVal nodeID As String, ByVal toggleExpand As Boolean, ByVal fireEvent As Boolean, ByVal parentKey As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows a node that may not be loaded yet (from a list): loads its parents and selects it
    ''' as SelectNode does.
    ''' </summary>
    Public Sub LocateNode(ByVal nodeID As String, ByVal fireEvent As Boolean, ByVal parentKey As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Takes away the temporary node that LocateNode showed for a list row.
    ''' </summary>
    Public Sub ClearTempNode()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' The IDs of the selected nodes; withChildren adds their sub-nodes, onlyTopLevel drops
    ''' nodes under other selected nodes, withRoot keeps the root.
    ''' </summary>
    Public Function GetSelectedNodes(Optional ByVal withChildren As Boolean = False, Optional ByVal onlyTopLevel As Boolean = False, Optional ByVal withRoot As Boolean = False) As NodeIdList
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The node to select once the selected nodes are gone (next sibling, else previous, else
    ''' parent).
    ''' </summary>
    Public Function GetRemainingNodeId() As Integer
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Tells the lists and the detail view again about the current node.
    ''' </summary>
    Public Sub UpdateDependentControls()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' True while a node's title is being edited in the tree.
    ''' </summary>
    Public ReadOnly Property IsEditing() As Boolean
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' Acts as a double click on the current node (Enter in the tree): opens its document.
    ''' </summary>
    Public Sub EmulateDoubleClick()
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Loading "
    ''' <summary>
    ''' Reads the tree again: nodeIDs (Nothing: all) are the nodes that changed, selectNodeID the
    ''' node to select afterwards (0: keep the selection), parentKey the node under which
    ''' nodeIDs lie ("" for their own parents), sourceParentID the parent they came from (a
    ''' move), keepExpanded and fireEvent as for SelectNode.
    ''' </summary>
    Public Sub DoRefresh(ByVal nodeIDs As NodeIdList, ByVal selectNodeID As Integer, ByVal keepExpanded As Boolean, ByVal parentKey As String, ByVal fireEvent As Boolean, ByVal sourceParentID As Integer)
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Commands "
    ''' <summary>
    ''' Makes a new node: sub (under the current node) or sibling, firstLevel under the root;
    ''' provider gives its data (Nothing: a blank node). False when none was made.
    ''' </summary>
    Public Function DoNew(ByVal subNode As Boolean, ByVal firstLevel As Boolean, ByVal provider As StructureOperation.INewNodeInfoProvider) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Makes new nodes from provider under the current node (tree) or the current list
    ''' (actionName: the undo name); inTree: the nodes go into the tree.
    ''' </summary>
    Public Function PerformNewDelegateOperation(ByVal actionName As String, ByVal provider As StructureOperation.INewNodeInfoProvider, ByVal showInList As Boolean, ByVal selectNew As Boolean, ByVal move As Boolean, ByVal inTree As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Starts editing the current node's title.
    ''' </summary>
    Public Sub DoRename()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Deletes the selected nodes (after asking); False when nothing was deleted.
    ''' </summary>
    Public Function DoDeleteBranches() As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Moves the selected nodes one place up or down among their siblings.
    ''' </summary>
    Public Sub DoMove(ByVal up As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Sorts the children of the current node by title (descending: the other way round).
    ''' </summary>
    Public Sub DoReorder(ByVal descending As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Makes the selected nodes children of their previous sibling.
    ''' </summary>
    Public Sub DoDemote()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Selects all nodes on the current node's level.
    ''' </summary>
    Public Sub DoSelectAll()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Puts the selected nodes on the clipboard (cut: to be moved).
    ''' </summary>
    Public Sub DoCopy(ByVal cut As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Pastes the clipboard's nodes or documents as opType (structure, softlink, hyperlink,
    ''' browse); asSub: under the current node, else as siblings; firstLevel: under the root;
    ''' asList: as list items.
    ''' </summary>
    Public Sub DoPaste(ByVal opType As OperationTypeEnum, ByVal asSub As Boolean, ByVal firstLevel As Boolean, ByVal asList As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Drops the dragged data on the current node (from the sibling list); asSub as for DoPaste.
    ''' </summary>
    Public Sub DoDropOnCurrentNode(ByVal e As DragEventArgs, ByVal asSub As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' The effect a drop of e's data on the current node would have.
    ''' </summary>
    Public Function GetDropEffectForCurrentNode(ByVal e As DragEventArgs) As DragDropEffects
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Where an import goes: for the node siblingOrParent (asChild: under it, else beside it;
    ''' firstLevel: under the root) sets op's target parent and gives the nodes collection and
    ''' the key of the target parent.
    ''' </summary>
    Public Sub GetTargetSpec(ByVal siblingOrParent As UltraTreeNode, ByVal asChild As Boolean, ByVal firstLevel As Boolean, ByVal op As StructureOperation, ByRef targetParent As TreeNodesCollection, ByRef targetParentKey As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Searches the structure's nodes for the text of the main form's find box (next: from the
    ''' current node on; backwards: upwards).
    ''' </summary>
    Public Sub DoSearch(ByVal findNext As Boolean, ByVal backwards As Boolean)
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Categories "
    ''' <summary>
    ''' Gives the selected nodes the category cat.
    ''' </summary>
    Public Sub DoAssignCategory(ByVal cat As CategoriesClass.Category)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the categories menu at the current node.
    ''' </summary>
    Public Sub DoShowCategoriesMenu()
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Checks (attach box) "
    ''' <summary>
    ''' The checked nodes: node ID to the path of NodeInfo from the root to the node.
    ''' </summary>
    Public ReadOnly Property CheckedNodeIDs() As Dictionary(Of Integer, List(Of NodeInfo))
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Sub SetCheckTreeListener(ByVal listener As ICheckTreeListener)
        Throw New NotImplementedException()
    End Sub

    Public Sub DoCheckNode(ByVal nodeID As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Sub DoUncheckNode(ByVal nodeID As Integer)
        Throw New NotImplementedException()
    End Sub

    Public Sub ClearAllChecks()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Drops the checked nodes that no longer exist.
    ''' </summary>
    Public Sub PerformCheckedNodeListCleanup()
        Throw New NotImplementedException()
    End Sub
#End Region

End Class
End Namespace
