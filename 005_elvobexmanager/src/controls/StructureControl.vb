Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars

Namespace controls
''' <summary>
''' The structure tree: the nodes of the open structure in a tree (TreeView), with the tree's
''' commands (new, rename, delete, move, reorder, demote, copy and paste, drag and drop,
''' categories, search, refresh). In the attach box (IsDialog) its nodes carry check boxes whose
''' state goes to an ICheckTreeListener. MainManager uses the tree of the main form as
''' ActiveStructureControl and hands its CurrentNodeChanged on to the CurrentRecordManager.
''' </summary>
''' <remarks>
''' Each tree node is keyed by its node ID and carries a NodeData in its Tag. Only the structure
''' elements of the structure show; the children of a node are read when it is first expanded
''' (until then a node with children holds one empty placeholder node).
''' </remarks>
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
    Public WithEvents TreeView As New UltraTree

    ''' <summary>
    ''' The tree is the attach box's tree: its nodes carry check boxes.
    ''' </summary>
    Public IsDialog As Boolean
    ''' <summary>
    ''' A click on a node switches the main form's list tabs to the sibling list.
    ''' </summary>
    Public ClickWillChangeTab As Boolean = True

    ''' <summary>
    ''' Set on StartDB, cleared on FinishDB.
    ''' </summary>
    Protected WithEvents DB As elvobex.manager.db.DbMain

    ''' <summary>
    ''' The loaded tree nodes by node ID (placeholders are not in it).
    ''' </summary>
    Protected ReadOnly NodesByID As New Dictionary(Of Integer, UltraTreeNode)
    ''' <summary>
    ''' While active, a change of the tree's selection is the control's own doing and raises no
    ''' CurrentNodeChanged.
    ''' </summary>
    Protected ReadOnly InternalSelect As New CountingSwitch
    ''' <summary>
    ''' While active, a change of a check box is the control's own doing.
    ''' </summary>
    Protected ReadOnly ChangingChecks As New CountingSwitch
    ''' <summary>
    ''' The node images (keys "i0", "i1", ...), one per distinct bitmap.
    ''' </summary>
    Protected ReadOnly NodeImages As New ImageList
    Protected ReadOnly NodeImageKeys As New Dictionary(Of Image, String)
    ''' <summary>
    ''' The nodes LocateNode expanded to show a node (ClearTempNode collapses them again).
    ''' </summary>
    Protected ReadOnly TempExpanded As New List(Of UltraTreeNode)
    ''' <summary>
    ''' The active node when a drag entered the tree; the drag selects the node under the
    ''' pointer and gives the selection back when it leaves.
    ''' </summary>
    Protected NodeBeforeDrag As UltraTreeNode
    Protected SearchTabCount As Integer

    Protected myCheckTreeListener As ICheckTreeListener
    Protected ReadOnly myCheckedNodeIDs As New Dictionary(Of Integer, List(Of NodeInfo))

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

    ''' <summary>
    ''' What a tree node shows: its node, its item, whether its children have been read and,
    ''' for a softlink, the node it points to.
    ''' </summary>
    Protected Class NodeData
        Public NodeID As Integer
        Public ItemGUID As GuidString
        Public ChildrenLoaded As Boolean
        Public HasChildren As Boolean
        Public SoftlinkTarget As Integer
    End Class
#End Region

    Public Sub New()
        MyBase.New()
        NodeImages.ColorDepth = ColorDepth.Depth32Bit
        NodeImages.ImageSize = New Size(16, 16)
        TreeView.ImageList = NodeImages
        TreeView.HideSelection = False
        TreeView.AllowDrop = True
        TreeView.Dock = DockStyle.Fill
        Controls.Add(TreeView)
    End Sub

#Region " Events "
    ''' <summary>
    ''' StartApp: the base takes the MainManager; StartDB: shows the root of the structure and
    ''' its first level; FinishDB: empties the tree.
    ''' </summary>
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                TreeView.CheckBoxes = IsDialog
            Case NfEvent.EventTypeEnum.StartDB
                DB = mm.db
                myCheckedNodeIDs.Clear()
                LoadTree()
            Case NfEvent.EventTypeEnum.FinishDB
                ClearTree()
                DB = Nothing
        End Select
    End Sub

    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles TreeView.AfterSelect
        If InternalSelect.Active OrElse mm Is Nothing Then Return
        Try
            FireCurrentNodeChanged(False)
            If Not IsDialog Then
                mm.Form.RecordUIState(UIContextEnum.StructureTree)
                mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    Private Sub TreeView_BeforeExpand(ByVal sender As Object, ByVal e As CancelableNodeEventArgs) Handles TreeView.BeforeExpand
        Try
            EnsureChildrenLoaded(e.TreeNode)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    Private Sub TreeView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView.MouseDown
        Dim node As UltraTreeNode = TreeView.GetNodeFromPoint(e.Location)
        If e.Button = MouseButtons.Left AndAlso node IsNot Nothing Then
            ' The drag starts once the pointer leaves a box of DragSize around this point.
            DragBoxFromMouseDown = New Rectangle(e.X - DragSize.Width \ 2, e.Y - DragSize.Height \ 2, DragSize.Width, DragSize.Height)
        ElseIf e.Button = MouseButtons.Right AndAlso node IsNot Nothing AndAlso Not node.Selected Then
            TreeView.ActiveNode = node
        End If
    End Sub

    Private Sub TreeView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView.MouseMove
        If (e.Button And MouseButtons.Left) = 0 OrElse Not CanStartDragNow(e.X, e.Y) Then Return
        ClearDragBox()
        Try
            DoStartDrag()
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' A left click on a node switches the list tabs to the sibling list when the active list
    ''' asks for it; a right click shows the tree's context menu.
    ''' </summary>
    Private Sub TreeView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeView.MouseUp
        ClearDragBox()
        If IsDialog OrElse mm Is Nothing OrElse TreeView.GetNodeFromPoint(e.Location) Is Nothing Then Return
        Try
            If e.Button = MouseButtons.Left Then
                Dim list As ListControl = mm.Form.ActiveListControl
                If ClickWillChangeTab AndAlso list IsNot Nothing AndAlso list.TreeClickWillChangeTab Then
                    mm.Form.ListTabControl.ActivateStructureTab(False)
                End If
            ElseIf e.Button = MouseButtons.Right Then
                CType(mm.Form.ToolBars.Tools("ID_PopMenuTree"), PopupMenuTool).ShowPopup()
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' A double click opens the node's document or jumps to a softlink's target (the TreeView
    ''' itself expands or collapses the node).
    ''' </summary>
    Private Sub TreeView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TreeView.DoubleClick
        If IsDialog OrElse TreeView.ActiveNode Is Nothing Then Return
        Try
            OpenNodeTarget(TreeView.ActiveNode)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    Private Sub TreeView_ValidateLabelEdit(ByVal sender As Object, ByVal e As ValidateLabelEditEventArgs) Handles TreeView.ValidateLabelEdit
        Try
            Dim title As String = e.LabelEditText.Trim
            If title = "" OrElse e.Node Is Nothing OrElse e.Node.Tag Is Nothing Then
                e.Cancel = True
            ElseIf title <> e.Node.Text Then
                e.Cancel = Not RenameNode(DataOf(e.Node).NodeID, title)
            End If
        Catch ex As Exception
            e.Cancel = True
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    Private Sub TreeView_AfterCheck(ByVal sender As Object, ByVal e As NodeEventArgs) Handles TreeView.AfterCheck
        If ChangingChecks.Active OrElse e.TreeNode Is Nothing OrElse e.TreeNode.Tag Is Nothing Then Return
        Dim nodeID As Integer = DataOf(e.TreeNode).NodeID
        If e.TreeNode.CheckedState = CheckState.Checked Then
            myCheckedNodeIDs(nodeID) = GetPathInfo(e.TreeNode)
        Else
            myCheckedNodeIDs.Remove(nodeID)
        End If
        FireCheckedNodeChanged()
    End Sub

    ''' <summary>
    ''' A record changed elsewhere (list, details): the nodes of its item show its new title.
    ''' </summary>
    Private Sub DB_RecordUpdated(ByVal rec As StructureRecord) Handles DB.RecordUpdated
        Try
            If Not rec.GetHasItems Then Return
            Dim guid As GuidString = rec.GUID
            Dim title As String = rec.Title
            For Each node As UltraTreeNode In NodesByID.Values
                Dim data As NodeData = DataOf(node)
                If data.SoftlinkTarget = 0 AndAlso data.ItemGUID IsNot Nothing AndAlso data.ItemGUID.Equals(guid) AndAlso title <> "" Then
                    node.Text = title
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mm_UpdateCutNodes() Handles mm.UpdateCutNodes
        RefreshNodeDisplay(mm.StructureOperations.CutNodeIDs)
    End Sub

    Private Sub mm_ResetCutNodes(ByVal cutNodeIDs As NodeIdList) Handles mm.ResetCutNodes
        RefreshNodeDisplay(cutNodeIDs)
    End Sub
#End Region

#Region " Current node "
    ''' <summary>
    ''' The ID of the current (selected) node; forNewNode: of the node a new sibling of it would go
    ''' under (its parent; the root for the root). 0 when no structure is shown.
    ''' </summary>
    Default Public ReadOnly Property CurNodeID(ByVal forNewNode As Boolean) As Integer
        Get
            Dim node As UltraTreeNode = TreeView.ActiveNode
            If node Is Nothing OrElse node.Tag Is Nothing Then Return 0
            If forNewNode AndAlso node.Parent IsNot Nothing Then node = node.Parent
            Return DataOf(node).NodeID
        End Get
    End Property

    ''' <summary>
    ''' Selects the node with the ID nodeID (a string of the integer ID), reading and expanding
    ''' its parents when they are not shown yet; toggleExpand expands or collapses it, fireEvent
    ''' raises CurrentNodeChanged; parentKey limits the search to the children of that node
    ''' (Nothing: the whole tree).
    ''' </summary>
    Public Sub SelectNode(ByVal nodeID As String, ByVal toggleExpand As Boolean, ByVal fireEvent As Boolean, ByVal parentKey As String)
        Dim node As UltraTreeNode = FindNode(nodeID, parentKey)
        If node Is Nothing Then Return
        InternalSelect.Activate()
        Try
            TreeView.ActiveNode = node
            If toggleExpand Then
                EnsureChildrenLoaded(node)
                node.Expanded = Not node.Expanded
            End If
            node.BringIntoView()
        Finally
            InternalSelect.Deactivate()
        End Try
        If fireEvent Then FireCurrentNodeChanged(False)
    End Sub

    ''' <summary>
    ''' Shows a node that may not be loaded yet (from a list): loads its parents and selects it
    ''' as SelectNode does. The branches it opens for that stay open only until the next
    ''' LocateNode or ClearTempNode.
    ''' </summary>
    Public Sub LocateNode(ByVal nodeID As String, ByVal fireEvent As Boolean, ByVal parentKey As String)
        Dim id As Integer
        If Not Integer.TryParse(nodeID, id) OrElse id = 0 OrElse DB Is Nothing Then Return
        ClearTempNode(id)
        ' The ancestors that are open now stay open; those opened for this node are temporary.
        Dim wasOpen As New List(Of UltraTreeNode)
        For Each ancestorID As Integer In GetAncestorIDs(id)
            Dim ancestor As UltraTreeNode = Nothing
            If NodesByID.TryGetValue(ancestorID, ancestor) AndAlso ancestor.Expanded Then wasOpen.Add(ancestor)
        Next
        SelectNode(nodeID, False, fireEvent, parentKey)
        Dim node As UltraTreeNode = Nothing
        If Not NodesByID.TryGetValue(id, node) Then Return
        node = node.Parent
        While node IsNot Nothing AndAlso node.Parent IsNot Nothing
            If Not wasOpen.Contains(node) Then TempExpanded.Add(node)
            node = node.Parent
        End While
    End Sub

    ''' <summary>
    ''' Takes away the temporary node that LocateNode showed for a list row: collapses the
    ''' branches it opened, except those holding the active node.
    ''' </summary>
    Public Sub ClearTempNode()
        ClearTempNode(CurNodeID(False))
    End Sub

    Protected Sub ClearTempNode(ByVal keepNodeID As Integer)
        Dim keep As New List(Of UltraTreeNode)
        Dim node As UltraTreeNode = Nothing
        If NodesByID.TryGetValue(keepNodeID, node) Then node = node.Parent
        While node IsNot Nothing
            keep.Add(node)
            node = node.Parent
        End While
        InternalSelect.Activate()
        Try
            For Each opened As UltraTreeNode In TempExpanded
                If Not keep.Contains(opened) AndAlso opened.Parent IsNot Nothing Then opened.Expanded = False
            Next
        Finally
            InternalSelect.Deactivate()
        End Try
        TempExpanded.Clear()
    End Sub

    ''' <summary>
    ''' The IDs of the selected nodes, in tree order; withChildren adds their sub-nodes,
    ''' onlyTopLevel drops nodes under other selected nodes, withRoot keeps the root.
    ''' </summary>
    Public Function GetSelectedNodes(Optional ByVal withChildren As Boolean = False, Optional ByVal onlyTopLevel As Boolean = False, Optional ByVal withRoot As Boolean = False) As NodeIdList
        Dim result As New NodeIdList
        Dim selected As New List(Of UltraTreeNode)
        For Each node As UltraTreeNode In TreeView.SelectedNodes
            If node.Tag IsNot Nothing Then selected.Add(node)
        Next
        selected.Sort(Function(a, b) ComparePaths(GetIndexPath(a), GetIndexPath(b)))
        For Each node As UltraTreeNode In selected
            If Not withRoot AndAlso node.Parent Is Nothing Then Continue For
            If onlyTopLevel AndAlso HasSelectedAncestor(node, selected) Then Continue For
            Dim nodeID As Integer = DataOf(node).NodeID
            If result.Contains(nodeID) Then Continue For
            result.Add(nodeID)
            If withChildren Then
                Dim branch As New NodeIdList
                DB.TreeModel.GetNodeIDsInBranch(nodeID, branch)
                For Each childID As Integer In branch
                    If Not result.Contains(childID) Then result.Add(childID)
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The node to select once the selected nodes are gone (the next sibling, else the previous
    ''' one, else the parent).
    ''' </summary>
    Public Function GetRemainingNodeId() As Integer
        Dim ids As NodeIdList = GetSelectedNodes(False, True, False)
        If ids.Count = 0 Then Return CurNodeID(False)
        Dim first As UltraTreeNode = NodesByID(ids(0))
        Dim last As UltraTreeNode = NodesByID(ids(ids.Count - 1))
        Dim siblings As TreeNodesCollection = If(last.Parent Is Nothing, TreeView.Nodes, last.Parent.Nodes)
        For i As Integer = last.Index + 1 To siblings.Count - 1
            If siblings(i).Tag IsNot Nothing AndAlso Not ids.Contains(DataOf(siblings(i)).NodeID) Then Return DataOf(siblings(i)).NodeID
        Next
        siblings = If(first.Parent Is Nothing, TreeView.Nodes, first.Parent.Nodes)
        For i As Integer = first.Index - 1 To 0 Step -1
            If siblings(i).Tag IsNot Nothing AndAlso Not ids.Contains(DataOf(siblings(i)).NodeID) Then Return DataOf(siblings(i)).NodeID
        Next
        If first.Parent IsNot Nothing Then Return DataOf(first.Parent).NodeID
        Return 0
    End Function

    ''' <summary>
    ''' Tells the lists and the detail view again about the current node (they read it anew).
    ''' </summary>
    Public Sub UpdateDependentControls()
        RaiseEvent PleasePersistData(Me)
        FireCurrentNodeChanged(True)
    End Sub

    ''' <summary>
    ''' True while a node's title is being edited in the tree.
    ''' </summary>
    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return TreeView.IsInEditMode
        End Get
    End Property

    ''' <summary>
    ''' Acts as a double click on the current node (Enter in the tree): opens its document or
    ''' goes to a softlink's target; a node without either is expanded or collapsed.
    ''' </summary>
    Public Sub EmulateDoubleClick()
        Dim node As UltraTreeNode = TreeView.ActiveNode
        If node Is Nothing OrElse node.Tag Is Nothing Then Return
        If OpenNodeTarget(node) Then Return
        EnsureChildrenLoaded(node)
        node.Expanded = Not node.Expanded
    End Sub

    Protected Sub FireCurrentNodeChanged(ByVal forceRefresh As Boolean)
        RaiseEvent CurrentNodeChanged(Me, CurNodeID(False), 0, forceRefresh)
    End Sub

    ''' <summary>
    ''' A softlink selects its target; a node with a document opens it. False when the node has
    ''' neither.
    ''' </summary>
    Protected Function OpenNodeTarget(ByVal node As UltraTreeNode) As Boolean
        Dim data As NodeData = DataOf(node)
        If data.SoftlinkTarget <> 0 Then
            SelectNode(CStr(data.SoftlinkTarget), False, True, Nothing)
            mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            Return True
        End If
        Dim di As DocInfoManager = ReadDocInfo(data.NodeID)
        If di Is Nothing OrElse di.ProviderID = ProviderEnum.None Then Return False
        mm.DocOperations.OpenDoc(di, False)
        Return True
    End Function
#End Region

#Region " Loading "
    ''' <summary>
    ''' Reads the tree again: nodeIDs (Nothing: all) are the nodes that changed (the children of
    ''' their old and new parents are read again, and they are shown), selectNodeID the node to
    ''' select afterwards (0: the first of nodeIDs, else the selection stays, or goes to the
    ''' nearest remaining ancestor), parentKey the node under which nodeIDs lie ("" for their
    ''' own parents), sourceParentID the parent they came from (a move); keepExpanded expands
    ''' the selected node, fireEvent tells the lists to read the current node again.
    ''' </summary>
    Public Sub DoRefresh(ByVal nodeIDs As NodeIdList, ByVal selectNodeID As Integer, ByVal keepExpanded As Boolean, ByVal parentKey As String, ByVal fireEvent As Boolean, ByVal sourceParentID As Integer)
        If DB Is Nothing OrElse Not DB.ConnectionOpen Then Return
        Dim before As UltraTreeNode = TreeView.ActiveNode
        ' The selected node, else its nearest ancestor that remains, keeps the selection.
        Dim fallback As New List(Of Integer)
        Dim node As UltraTreeNode = before
        While node IsNot Nothing AndAlso node.Tag IsNot Nothing
            fallback.Add(DataOf(node).NodeID)
            node = node.Parent
        End While
        Dim target As UltraTreeNode = Nothing

        InternalSelect.Activate()
        TreeView.BeginUpdate()
        Try
            If TreeView.Nodes.Count = 0 Then
                LoadTree()
            Else
                Dim root As UltraTreeNode = TreeView.Nodes(0)
                UpdateNode(root)
                Dim branches As List(Of Integer) = GetBranchesToRefresh(nodeIDs, parentKey, sourceParentID, selectNodeID)
                If branches Is Nothing Then
                    RefreshBranch(root, True)
                Else
                    For Each branchID As Integer In branches
                        If NodesByID.TryGetValue(branchID, node) Then RefreshBranch(node, False)
                    Next
                End If
            End If

            ' The nodes that changed are shown.
            If nodeIDs IsNot Nothing Then
                For Each nodeID As Integer In nodeIDs
                    If nodeID <> 0 AndAlso LoadPath(nodeID) IsNot Nothing AndAlso target Is Nothing AndAlso selectNodeID = 0 Then target = NodesByID(nodeID)
                Next
            End If
            If selectNodeID <> 0 Then target = LoadPath(selectNodeID)
            If target Is Nothing Then
                For Each nodeID As Integer In fallback
                    If NodesByID.TryGetValue(nodeID, target) Then Exit For
                Next
            End If
            If target Is Nothing AndAlso TreeView.Nodes.Count > 0 Then target = TreeView.Nodes(0)
            If target IsNot Nothing Then
                If TreeView.ActiveNode IsNot target Then TreeView.ActiveNode = target
                If keepExpanded Then
                    EnsureChildrenLoaded(target)
                    target.Expanded = True
                End If
                target.BringIntoView()
            End If
        Finally
            TreeView.EndUpdate()
            InternalSelect.Deactivate()
        End Try

        If fireEvent OrElse target IsNot before Then FireCurrentNodeChanged(fireEvent)
    End Sub

    ''' <summary>
    ''' Shows the root of the structure with its first level, and selects the root.
    ''' </summary>
    Protected Sub LoadTree()
        ClearTree()
        If DB Is Nothing OrElse Not DB.ConnectionOpen Then Return
        Dim rec As StructureRecord = DB.TreeModel.FetchNodeWithItem(DB.TreeModel.RootID, DataFeaturesEnum.None, CursorType.ReadOnly)
        Dim root As UltraTreeNode
        Try
            rec.TryLock(ReadWriteEnum.Read, True)
            root = CreateNode(rec)
            rec.ReadOnlyUnlock()
        Finally
            rec.Cursor.Close()
        End Try
        InternalSelect.Activate()
        Try
            TreeView.Nodes.Insert(0, root)
            EnsureChildrenLoaded(root)
            root.Expanded = True
            TreeView.ActiveNode = root
        Finally
            InternalSelect.Deactivate()
        End Try
    End Sub

    Protected Sub ClearTree()
        InternalSelect.Activate()
        Try
            TreeView.Nodes.Clear()
        Finally
            InternalSelect.Deactivate()
        End Try
        NodesByID.Clear()
        TempExpanded.Clear()
    End Sub

    ''' <summary>
    ''' Reads the children of a node the first time it is expanded.
    ''' </summary>
    Protected Sub EnsureChildrenLoaded(ByVal node As UltraTreeNode)
        If node Is Nothing OrElse node.Tag Is Nothing OrElse DataOf(node).ChildrenLoaded Then Return
        RefreshChildren(node)
    End Sub

    ''' <summary>
    ''' Reads the children of the node again (when they have been read) and, with deep, those of
    ''' every loaded node below it.
    ''' </summary>
    Protected Sub RefreshBranch(ByVal node As UltraTreeNode, ByVal deep As Boolean)
        If Not DataOf(node).ChildrenLoaded Then
            UpdateNode(node)
            Return
        End If
        RefreshChildren(node)
        If Not deep Then Return
        For i As Integer = 0 To node.Nodes.Count - 1
            If node.Nodes(i).Tag IsNot Nothing Then RefreshBranch(node.Nodes(i), True)
        Next
    End Sub

    ''' <summary>
    ''' Makes the children of a node match the structure elements under it in the database:
    ''' known nodes (also from another place in the tree) are kept with their own children and
    ''' brought into order, new ones are added, the others are taken out.
    ''' </summary>
    Protected Sub RefreshChildren(ByVal parent As UltraTreeNode)
        Dim parentData As NodeData = DataOf(parent)
        Dim index As Integer
        Dim c As elvobex.manager.db.Cursor = DB.TreeModel.FetchChildren(parentData.NodeID, DataFeaturesEnum.None, CursorType.ReadOnly, True, 0.0#, True)
        Try
            If Not c.IsEmpty Then
                c.MoveFirst()
                While c.HasRecord
                    Dim rec As StructureRecord = c.StructureRec
                    rec.TryLock(ReadWriteEnum.Read, True)
                    Dim node As UltraTreeNode = Nothing
                    If NodesByID.TryGetValue(rec.NodeID, node) Then
                        SetNodeDisplay(node, rec)
                        If node.Parent IsNot parent OrElse node.Index <> index Then
                            Dim expanded As Boolean = node.Expanded
                            node.Remove()
                            parent.Nodes.Insert(index, node)
                            If expanded Then node.Expanded = True
                        End If
                    Else
                        parent.Nodes.Insert(index, CreateNode(rec))
                    End If
                    rec.ReadOnlyUnlock()
                    index += 1
                    c.MoveNext()
                End While
            End If
        Finally
            c.Close()
        End Try
        ' What is left behind the read children is gone (or the placeholder).
        While parent.Nodes.Count > index
            RemoveNode(parent.Nodes(index))
        End While
        parentData.ChildrenLoaded = True
        parentData.HasChildren = index > 0
    End Sub

    ''' <summary>
    ''' A new tree node for the record (locked for reading) of a node with its item.
    ''' </summary>
    Protected Function CreateNode(ByVal rec As StructureRecord) As UltraTreeNode
        Dim node As New UltraTreeNode(CStr(rec.NodeID), "")
        Dim data As New NodeData
        data.NodeID = rec.NodeID
        node.Tag = data
        SetNodeDisplay(node, rec)
        NodesByID(data.NodeID) = node
        Return node
    End Function

    ''' <summary>
    ''' Takes a node out of the tree, with the nodes under it.
    ''' </summary>
    Protected Sub RemoveNode(ByVal node As UltraTreeNode)
        ForgetNode(node)
        node.Remove()
    End Sub

    Private Sub ForgetNode(ByVal node As UltraTreeNode)
        If node.Tag Is Nothing Then Return
        Dim nodeID As Integer = DataOf(node).NodeID
        Dim known As UltraTreeNode = Nothing
        If NodesByID.TryGetValue(nodeID, known) AndAlso known Is node Then NodesByID.Remove(nodeID)
        TempExpanded.Remove(node)
        For i As Integer = 0 To node.Nodes.Count - 1
            ForgetNode(node.Nodes(i))
        Next
    End Sub

    ''' <summary>
    ''' Reads the node's record again and shows it.
    ''' </summary>
    Protected Sub UpdateNode(ByVal node As UltraTreeNode)
        Dim rec As StructureRecord = DB.TreeModel.FetchNodeWithItem(DataOf(node).NodeID, DataFeaturesEnum.None, CursorType.ReadOnly)
        Try
            If Not rec.HasRecord Then Return
            rec.TryLock(ReadWriteEnum.Read, True)
            SetNodeDisplay(node, rec)
            rec.ReadOnlyUnlock()
        Finally
            rec.Cursor.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the nodes of the IDs anew (their cut state changed), where they are loaded.
    ''' </summary>
    Protected Sub RefreshNodeDisplay(ByVal nodeIDs As NodeIdList)
        If nodeIDs Is Nothing OrElse DB Is Nothing OrElse Not DB.ConnectionOpen Then Return
        Try
            For Each nodeID As Integer In nodeIDs
                Dim node As UltraTreeNode = Nothing
                If NodesByID.TryGetValue(nodeID, node) Then UpdateNode(node)
            Next
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Shows what the record (locked for reading) holds: the title (a softlink shows its
    ''' target's), the icon of its document or category with the marks for a softlink, a shared
    ''' item and a cut node, the placeholder for unread children, and the check box state.
    ''' </summary>
    Protected Sub SetNodeDisplay(ByVal node As UltraTreeNode, ByVal rec As StructureRecord)
        Dim data As NodeData = DataOf(node)
        data.ItemGUID = rec.GUID
        data.SoftlinkTarget = 0
        If rec.TargetType = TargetTypeEnum.Softlink Then data.SoftlinkTarget = HyperlinkInfo.FromString(rec.Target).NodeID

        Dim di As New DocInfoManager(mm)
        di.ReadFromDb(rec)
        Dim shown As DocInfoManagerBase = di.GetResolvedDi()
        Dim title As String = shown.DisplayName
        If title = "" AndAlso node.Parent Is Nothing AndAlso rec.NodeID = DB.TreeModel.RootID Then title = DB.GetTitle
        node.Text = title

        Dim isCut As Boolean = mm.StructureOperations.CutNodeIDs IsNot Nothing AndAlso mm.StructureOperations.CutNodeIDs.Contains(data.NodeID)
        Dim picture As Bitmap = mm.StructureOperations.GetPictureFromDi(shown, isCut, rec.ParentCount > 1, data.SoftlinkTarget <> 0, False, shown.SpecialIcon)
        node.LeftImages.Clear()
        If picture IsNot Nothing Then node.LeftImages.Add(GetImageKey(picture))

        If Not data.ChildrenLoaded Then
            data.HasChildren = rec.StructChildren > 0
            Dim hasPlaceholder As Boolean = node.Nodes.Count > 0
            If data.HasChildren AndAlso Not hasPlaceholder Then
                node.Nodes.Add(Nothing, "")
            ElseIf Not data.HasChildren AndAlso hasPlaceholder Then
                node.Nodes.Clear()
            End If
        End If

        If IsDialog Then
            ChangingChecks.Activate()
            Try
                node.CheckedState = If(myCheckedNodeIDs.ContainsKey(data.NodeID), CheckState.Checked, CheckState.Unchecked)
            Finally
                ChangingChecks.Deactivate()
            End Try
        End If
    End Sub

    Protected Function GetImageKey(ByVal picture As Image) As String
        Dim key As String = Nothing
        If Not NodeImageKeys.TryGetValue(picture, key) Then
            key = "i" & NodeImageKeys.Count
            NodeImages.Images.Add(key, picture)
            NodeImageKeys(picture) = key
        End If
        Return key
    End Function

    ''' <summary>
    ''' The tree node of the ID (a string), read with its parents when needed; parentKey: only
    ''' among the children of that node. Nothing when there is none.
    ''' </summary>
    Protected Function FindNode(ByVal nodeID As String, ByVal parentKey As String) As UltraTreeNode
        Dim id As Integer
        If Not Integer.TryParse(nodeID, id) OrElse DB Is Nothing Then Return Nothing
        Dim node As UltraTreeNode = LoadPath(id)
        If node Is Nothing OrElse String.IsNullOrEmpty(parentKey) Then Return node
        If node.Parent Is Nothing OrElse node.Parent.Key <> parentKey Then Return Nothing
        Return node
    End Function

    ''' <summary>
    ''' The tree node of the ID; when it is not loaded, the children of its ancestors are read
    ''' from the root down. Its ancestors are expanded. Nothing for a node that the tree does not
    ''' show (gone, or a list element).
    ''' </summary>
    Protected Function LoadPath(ByVal nodeID As Integer) As UltraTreeNode
        Dim node As UltraTreeNode = Nothing
        If Not NodesByID.TryGetValue(nodeID, node) Then
            Dim ancestors As List(Of Integer) = GetAncestorIDs(nodeID)
            ancestors.Reverse()
            For Each ancestorID As Integer In ancestors
                Dim ancestor As UltraTreeNode = Nothing
                If Not NodesByID.TryGetValue(ancestorID, ancestor) Then Return Nothing
                EnsureChildrenLoaded(ancestor)
            Next
            If Not NodesByID.TryGetValue(nodeID, node) Then Return Nothing
        End If
        Dim parent As UltraTreeNode = node.Parent
        While parent IsNot Nothing
            If Not parent.Expanded Then
                EnsureChildrenLoaded(parent)
                parent.Expanded = True
            End If
            parent = parent.Parent
        End While
        Return node
    End Function

    ''' <summary>
    ''' The IDs of the node's ancestors in the database, its parent first and the root last.
    ''' </summary>
    Protected Function GetAncestorIDs(ByVal nodeID As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim rootID As Integer = DB.TreeModel.RootID
        Dim current As Integer = nodeID
        ' A broken chain (a loop) ends after as many steps as the structure can be deep.
        While current <> rootID AndAlso current <> 0 AndAlso result.Count < 1000
            current = DB.TreeModel.GetParentID(current)
            If current = 0 OrElse result.Contains(current) Then Exit While
            result.Add(current)
        End While
        Return result
    End Function

    ''' <summary>
    ''' The nodes whose children must be read again when nodeIDs changed (Nothing: all): the
    ''' nodes themselves, their parents in the tree and in the database, parentKey, the source
    ''' parent and the node to select.
    ''' </summary>
    Protected Function GetBranchesToRefresh(ByVal nodeIDs As NodeIdList, ByVal parentKey As String, ByVal sourceParentID As Integer, ByVal selectNodeID As Integer) As List(Of Integer)
        If nodeIDs Is Nothing OrElse Not nodeIDs.Exists(Function(id) id <> 0) Then Return Nothing
        Dim result As New List(Of Integer)
        Dim add As Action(Of Integer) = Sub(id)
                                            If id <> 0 AndAlso Not result.Contains(id) Then result.Add(id)
                                        End Sub
        For Each nodeID As Integer In nodeIDs
            If nodeID = 0 Then Continue For
            add(nodeID)
            Dim node As UltraTreeNode = Nothing
            If NodesByID.TryGetValue(nodeID, node) AndAlso node.Parent IsNot Nothing Then add(DataOf(node.Parent).NodeID)
            add(DB.TreeModel.GetParentID(nodeID))
        Next
        Dim parentID As Integer
        If Integer.TryParse(parentKey, parentID) Then add(parentID)
        add(sourceParentID)
        add(selectNodeID)
        Return result
    End Function
#End Region

#Region " Commands "
    ''' <summary>
    ''' Makes a new node: sub (under the current node) or sibling (after it), firstLevel under the
    ''' root; provider gives its data (Nothing: a blank node). The new node is selected and its
    ''' title edited. False when none was made.
    ''' </summary>
    Public Function DoNew(ByVal subNode As Boolean, ByVal firstLevel As Boolean, ByVal provider As StructureOperation.INewNodeInfoProvider) As Boolean
        If Not CanEditStructure() Then Return False
        Try
            RaiseEvent PleasePersistData(Me)
            Dim op As StructureOperation = mm.StructureOperations.CreateOp(OperationTypeEnum.AddNewNode)
            Dim targetParent As TreeNodesCollection = Nothing
            Dim targetParentKey As String = Nothing
            GetTargetSpec(TreeView.ActiveNode, subNode, firstLevel, op, targetParent, targetParentKey)
            op.Internal = True
            op.ElemCount = 1
            op.CreateStructElem = True
            op.CreateListElem = False
            op.Origin = Me
            op.OpNewNodeDelegate = If(provider, New StructureOperation.BlankNodeProvider(False, True, Nothing))
            If Not op.PerformOperation Then Return False

            DoRefresh(op.NewNodeIDs, op.NewNodeIDs(0), False, targetParentKey, True, 0)
            mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            If provider Is Nothing Then DoRename()
            Return True
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes new nodes from provider under the current node (actionName: the undo name);
    ''' inTree: they are structure elements (tree nodes), showInList: list elements; selectNew
    ''' selects them in the sibling list; move moves their files into the document folder.
    ''' </summary>
    Public Function PerformNewDelegateOperation(ByVal actionName As String, ByVal provider As StructureOperation.INewNodeInfoProvider, ByVal showInList As Boolean, ByVal selectNew As Boolean, ByVal move As Boolean, ByVal inTree As Boolean) As Boolean
        Try
            RaiseEvent PleasePersistData(Me)
            Dim op As StructureOperation = mm.StructureOperations.CreateOp(OperationTypeEnum.CreateDocRefs)
            op.OpUndoName = actionName
            op.OpWaitName = actionName
            op.OpNewNodeDelegate = provider
            op.TransportMove = move
            op.EnableNfConnectedFolders = move
            op.CreateStructElem = inTree
            op.CreateListElem = showInList
            op.TargetParentID = CurNodeID(False)
            op.ElemCount = provider.GetCount()
            op.Origin = Me
            If Not op.PerformOperation Then Return False

            If selectNew AndAlso showInList Then mm.Form.ListTabControl.SiblingListControl.QueueSelection(0, op.NewNodeIDs)
            If inTree Then
                DoRefresh(op.NewNodeIDs, If(selectNew, op.NewNodeIDs(0), CurNodeID(False)), False, "", True, 0)
                mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            Else
                UpdateDependentControls()
                mm.FireUiCommandCompleted(UIContextEnum.List)
            End If
            Return True
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts editing the current node's title (ValidateLabelEdit stores it).
    ''' </summary>
    Public Sub DoRename()
        Dim node As UltraTreeNode = TreeView.ActiveNode
        If node Is Nothing OrElse node.Tag Is Nothing OrElse Not CanEditStructure() Then Return
        ' A softlink shows its target's title; it is renamed at its target.
        If DataOf(node).SoftlinkTarget <> 0 Then Return
        node.BringIntoView()
        node.BeginEdit()
    End Sub

    ''' <summary>
    ''' Stores the node's item title as one undoable action. False when it could not be stored.
    ''' </summary>
    Protected Function RenameNode(ByVal nodeID As Integer, ByVal title As String) As Boolean
        RaiseEvent PleasePersistData(Me)
        Dim trans As Transaction = DB.PrepareTransaction(New UIActionInfo(languages.Languages.GetString(169).Replace("&", ""), Me))
        trans.Begin()
        Try
            Dim rec As StructureRecord = DB.TreeModel.FetchItemForNode(nodeID, DataFeaturesEnum.createUndoEntries Or DataFeaturesEnum.UpdateEvents, CursorType.Dynamic, True)
            If rec Is Nothing Then
                trans.Rollback()
                StructureOperations.HandleDBException(New elvobex.lib.ex.ReadOnlyException, mm)
                Return False
            End If
            rec.TryLock(ReadWriteEnum.WriteImmediate, False)
            rec.Title = title
            rec.Update(False, False)
            rec.Cursor.Close()
            trans.Commit()
        Catch ex As Exception
            If trans.Running Then trans.Rollback()
            StructureOperations.HandleDBException(ex, mm)
            Return False
        End Try
        mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
        Return True
    End Function

    ''' <summary>
    ''' Deletes the selected nodes with their branches (asking first when they have sub-nodes);
    ''' False when nothing was deleted.
    ''' </summary>
    Public Function DoDeleteBranches() As Boolean
        If Not CanEditStructure() Then Return False
        Try
            Dim ids As NodeIdList = GetSelectedNodes(False, True, False)
            If ids.Count = 0 Then Return False
            Dim remaining As Integer = GetRemainingNodeId()
            If Not mm.StructureOperations.DeleteBranches(ids, False, True) Then Return False
            DoRefresh(New NodeIdList(New Integer() {remaining}), remaining, False, "", True, 0)
            mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            Return True
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves the selected nodes (siblings of the current node) one place up or down among their
    ''' siblings.
    ''' </summary>
    Public Sub DoMove(ByVal up As Boolean)
        If Not CanEditStructure() OrElse TreeView.ActiveNode Is Nothing OrElse TreeView.ActiveNode.Parent Is Nothing Then Return
        Try
            Dim parentID As Integer = DataOf(TreeView.ActiveNode.Parent).NodeID
            Dim oldOrder As NodeIdList = DB.TreeModel.GetChildNodeIDs(parentID)
            Dim selected As NodeIdList = GetSelectedNodes(False, True, False)
            selected.RemoveAll(Function(id) Not oldOrder.Contains(id))
            ' A selected node at the first (last) place cannot move, nor can the others pass it.
            If selected.Count = 0 OrElse selected.Contains(oldOrder(If(up, 0, oldOrder.Count - 1))) Then Return

            ' Each selected node changes place with the neighbour it moves over.
            Dim newOrder As New NodeIdList(oldOrder)
            Dim last As Integer = newOrder.Count - 1
            For k As Integer = 1 To last
                Dim i As Integer = If(up, k, last - k)
                Dim j As Integer = If(up, i - 1, i + 1)
                If selected.Contains(newOrder(i)) AndAlso Not selected.Contains(newOrder(j)) Then
                    Dim id As Integer = newOrder(i)
                    newOrder(i) = newOrder(j)
                    newOrder(j) = id
                End If
            Next

            RaiseEvent PleasePersistData(Me)
            Dim name As String = languages.Languages.GetString(If(up, 167, 168)).Replace("&", "")
            Dim trans As Transaction = DB.PrepareTransaction(New UIActionInfo(name, Me))
            trans.Begin()
            Try
                DB.TreeModel.ChangeNodeOrder(trans, oldOrder, newOrder, parentID)
                trans.Commit()
            Catch
                If trans.Running Then trans.Rollback()
                Throw
            End Try
            DoRefresh(New NodeIdList(New Integer() {parentID}), CurNodeID(False), False, "", False, 0)
            For Each id As Integer In selected
                NodesByID(id).Selected = True
            Next
            mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the children of the current node by title (descending: the other way round).
    ''' </summary>
    Public Sub DoReorder(ByVal descending As Boolean)
        Dim nodeID As Integer = CurNodeID(False)
        If nodeID = 0 OrElse Not CanEditStructure() Then Return
        Try
            If mm.StructureOperations.ReorderNodes(nodeID, False, descending) Then
                DoRefresh(New NodeIdList(New Integer() {nodeID}), nodeID, True, "", True, 0)
                mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the selected nodes list items of their parent (they leave the tree and show in the
    ''' parent's list).
    ''' </summary>
    Public Sub DoDemote()
        If Not CanEditStructure() OrElse TreeView.ActiveNode Is Nothing OrElse TreeView.ActiveNode.Parent Is Nothing Then Return
        Try
            Dim ids As NodeIdList = GetSelectedNodes(False, True, False)
            If ids.Count = 0 Then Return
            Dim parentID As Integer = DataOf(NodesByID(ids(0)).Parent).NodeID
            Dim op As StructureOperation = mm.StructureOperations.CreateOp(OperationTypeEnum.Demote)
            op.SourceNodeIDs = ids
            op.TargetParentID = parentID
            op.Internal = True
            op.ElemCount = ids.Count
            op.Origin = Me
            If Not op.PerformOperation Then Return
            DoRefresh(ids, parentID, False, "", True, 0)
            mm.Form.ListTabControl.SiblingListControl.SelectById(ids(0), ids)
            mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Selects all nodes on the current node's level.
    ''' </summary>
    Public Sub DoSelectAll()
        Dim active As UltraTreeNode = TreeView.ActiveNode
        If active Is Nothing Then Return
        Dim siblings As TreeNodesCollection = If(active.Parent Is Nothing, TreeView.Nodes, active.Parent.Nodes)
        For i As Integer = 0 To siblings.Count - 1
            If siblings(i).Tag IsNot Nothing Then siblings(i).Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Puts the selected nodes on the clipboard (cut: to be moved; they show faded until then).
    ''' </summary>
    Public Sub DoCopy(ByVal cut As Boolean)
        Try
            Dim ids As NodeIdList = GetSelectedNodes(False, True, False)
            If ids.Count = 0 Then Return
            RaiseEvent PleasePersistData(Me)
            If cut Then
                If Not CanEditStructure() Then Return
                mm.StructureOperations.SetCutData(ids, False, mm.DocOperations.DocFolder, UIContextEnum.Structure)
            Else
                mm.StructureOperations.SetCopyData(ids, GetDocInfos(ids), UIContextEnum.Structure)
            End If
            mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Pastes the clipboard's nodes or documents as opType: structure (moved when cut, else
    ''' copied), Browse (synchronised copy), Softlink or HyperLink; asSub: under the current
    ''' node, else as siblings after it; firstLevel: under the root; asList: as list items of the
    ''' current node. A paste while the sibling list has the focus goes into its node.
    ''' </summary>
    Public Sub DoPaste(ByVal opType As OperationTypeEnum, ByVal asSub As Boolean, ByVal firstLevel As Boolean, ByVal asList As Boolean)
        If Not CanEditStructure() OrElse TreeView.ActiveNode Is Nothing Then Return
        Dim data As IDataObject
        Try
            data = Clipboard.GetDataObject()
        Catch ex As Runtime.InteropServices.ExternalException
            AppServices.MsgBox2(mm.Form, languages.Languages.GetString("ErrClipboard"), MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgClipboardTitle"))
            Return
        End Try
        If data Is Nothing Then Return
        Try
            RaiseEvent PleasePersistData(Me)
            Dim inList As Boolean = asList OrElse (mm.IsFocusOnList() AndAlso TypeOf mm.Form.ActiveListControl Is SiblingListControl)
            Dim op As StructureOperation = mm.StructureOperations.CreateOp(opType)
            Dim targetParent As TreeNodesCollection = Nothing
            Dim targetParentKey As String = Nothing
            GetTargetSpec(TreeView.ActiveNode, asSub OrElse inList, firstLevel AndAlso Not inList, op, targetParent, targetParentKey)
            op.Data = data
            op.Origin = Me
            If Not PrepareTransfer(op, data, opType, DragDropEffects.None, inList) Then Return
            If Not op.PerformOperation Then Return

            If inList Then
                DoRefresh(New NodeIdList(New Integer() {CurNodeID(False)}), CurNodeID(False), False, "", True, 0)
            Else
                DoRefresh(op.NewNodeIDs, 0, False, targetParentKey, True, 0)
            End If
            mm.FireUiCommandCompleted(If(inList, UIContextEnum.List, UIContextEnum.StructureTree))
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the transfer of data (the clipboard's or a drop's) in op: its type by opType
    ''' (Paste: Move for cut or moved data, else Duplicate) or by the drop effect, the source
    ''' nodes of this structure, the hyperlinks of softlinks and hyperlinks, and the element type
    ''' of nodes made (list items with inList). False when the data holds nothing to transfer.
    ''' </summary>
    Protected Function PrepareTransfer(ByVal op As StructureOperation, ByVal data As IDataObject, ByVal opType As OperationTypeEnum, ByVal effect As DragDropEffects, ByVal inList As Boolean) As Boolean
        op.Internal = mm.Clipboard.IsInternalData(data)
        If op.Internal Then op.SourceNodeIDs = CType(data.GetData(mm.Clipboard.InternalNodesFormat), NodeIdList)
        op.CreateStructElem = Not inList
        op.CreateListElem = inList

        If opType = OperationTypeEnum.Softlink OrElse opType = OperationTypeEnum.Hyperlink Then
            If Not data.GetDataPresent(ClipboardClass.NodesHyperlinkFormat) Then Return False
            op.HyperlinkList = HyperlinkList.FromString(CStr(data.GetData(ClipboardClass.NodesHyperlinkFormat)))
            op.OpType = opType
            op.Internal = True
            op.ElemCount = op.HyperlinkList.Count
            Return op.ElemCount > 0
        End If

        If effect <> DragDropEffects.None Then
            If (effect And DragDropEffects.Link) <> 0 Then
                op.OpType = OperationTypeEnum.Link
            ElseIf (effect And DragDropEffects.Move) <> 0 Then
                op.OpType = OperationTypeEnum.Move
            Else
                op.OpType = OperationTypeEnum.Duplicate
            End If
        ElseIf opType = OperationTypeEnum.Link Then
            op.OpType = OperationTypeEnum.Link
        ElseIf ClipboardClass.IsCutData(data) OrElse (Not data.GetDataPresent(ClipboardClass.NodesFormat) AndAlso (ClipboardClass.GetPreferredDropEffect(data) And DragDropEffects.Move) <> 0) Then
            op.OpType = OperationTypeEnum.Move
        Else
            op.OpType = OperationTypeEnum.Duplicate
        End If
        ' Nodes of another structure can be moved or copied, not linked.
        If op.OpType = OperationTypeEnum.Link AndAlso Not op.Internal Then op.OpType = OperationTypeEnum.Duplicate

        If op.SourceNodeIDs IsNot Nothing Then
            op.ElemCount = op.SourceNodeIDs.Count
        ElseIf data.GetDataPresent(ClipboardClass.NodesCountFormat) Then
            op.ElemCount = CInt(data.GetData(ClipboardClass.NodesCountFormat))
        Else
            op.ElemCount = 1
        End If
        Return True
    End Function

    ''' <summary>
    ''' Drops the dragged data on the current node (from the sibling list); inList: as its list
    ''' items, else as its sub-nodes.
    ''' </summary>
    Public Sub DoDropOnCurrentNode(ByVal e As DragEventArgs, ByVal inList As Boolean)
        DoDrop(e, TreeView.ActiveNode, True, inList)
    End Sub

    ''' <summary>
    ''' The effect a drop of e's data on the current node would have.
    ''' </summary>
    Public Function GetDropEffectForCurrentNode(ByVal e As DragEventArgs) As DragDropEffects
        Return GetDropEffect(e, TreeView.ActiveNode)
    End Function

    ''' <summary>
    ''' The effect of dropping e's data on the node: None without the right to edit, on a node
    ''' being dragged or under it, or within the grace period of the tree's own drag; Ctrl
    ''' copies, Ctrl+Shift or Alt links (synchronised copy), else nodes move and other data is
    ''' copied (or moved when its source asks for that). Only effects the source allows.
    ''' </summary>
    Protected Function GetDropEffect(ByVal e As DragEventArgs, ByVal target As UltraTreeNode) As DragDropEffects
        If mm Is Nothing OrElse DB Is Nothing OrElse target Is Nothing OrElse target.Tag Is Nothing OrElse Not CanEditStructure() Then Return DragDropEffects.None
        If IsGracePeriodActive() Then Return DragDropEffects.None

        Dim isNodes As Boolean = e.Data.GetDataPresent(ClipboardClass.NodesFormat)
        If isActiveDragSource AndAlso mm.StructureOperations.DraggedNodeIDs IsNot Nothing Then
            ' A node cannot go into itself or its own branch.
            Dim node As UltraTreeNode = target
            While node IsNot Nothing
                If node.Tag IsNot Nothing AndAlso mm.StructureOperations.DraggedNodeIDs.Contains(DataOf(node).NodeID) Then Return DragDropEffects.None
                node = node.Parent
            End While
        End If

        Const ShiftKey As Integer = 4, CtrlKey As Integer = 8, AltKey As Integer = 32
        Dim effect As DragDropEffects
        If (e.KeyState And CtrlKey) <> 0 AndAlso (e.KeyState And ShiftKey) <> 0 OrElse (e.KeyState And AltKey) <> 0 Then
            effect = DragDropEffects.Link
        ElseIf (e.KeyState And CtrlKey) <> 0 Then
            effect = DragDropEffects.Copy
        ElseIf isNodes Then
            effect = DragDropEffects.Move
        ElseIf (e.AllowedEffect And DragDropEffects.Copy) <> 0 Then
            effect = DragDropEffects.Copy
        Else
            effect = DragDropEffects.Move
        End If
        If (effect And e.AllowedEffect) = 0 Then
            ' The source does not allow that: the first effect it allows.
            For Each allowed As DragDropEffects In New DragDropEffects() {DragDropEffects.Move, DragDropEffects.Copy, DragDropEffects.Link}
                If (e.AllowedEffect And allowed) <> 0 Then Return allowed
            Next
            Return DragDropEffects.None
        End If
        Return effect
    End Function

    ''' <summary>
    ''' Transfers the dropped data to the node (asSub: under it, else after it; inList: as its
    ''' list items) and selects it.
    ''' </summary>
    Protected Sub DoDrop(ByVal e As DragEventArgs, ByVal target As UltraTreeNode, ByVal asSub As Boolean, Optional ByVal inList As Boolean = False)
        Dim effect As DragDropEffects = GetDropEffect(e, target)
        e.Effect = effect
        If effect = DragDropEffects.None Then Return
        RaiseEvent PleasePersistData(Me)
        Dim op As StructureOperation = mm.StructureOperations.CreateOp(OperationTypeEnum.Paste)
        Dim targetParent As TreeNodesCollection = Nothing
        Dim targetParentKey As String = Nothing
        GetTargetSpec(target, asSub, False, op, targetParent, targetParentKey)
        op.Data = e.Data
        op.IsDragDrop = True
        op.Origin = Me
        If Not PrepareTransfer(op, e.Data, OperationTypeEnum.Paste, effect, inList) Then Return
        ' A drop within this window is finished here, not by the drag source.
        If AppMain.Hub.ActiveDragSource Is mm Then mm.StructureOperations.IsExternalDragOperation = False
        If Not op.PerformOperation Then
            e.Effect = DragDropEffects.None
            Return
        End If
        Dim sourceParentID As Integer
        If op.Internal AndAlso op.SourceNodeIDs IsNot Nothing AndAlso op.SourceNodeIDs.Count > 0 AndAlso NodesByID.ContainsKey(op.SourceNodeIDs(0)) AndAlso NodesByID(op.SourceNodeIDs(0)).Parent IsNot Nothing Then
            sourceParentID = DataOf(NodesByID(op.SourceNodeIDs(0)).Parent).NodeID
        End If
        DoRefresh(op.NewNodeIDs, CInt(op.TargetParentID), False, targetParentKey, True, sourceParentID)
        mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
    End Sub

    ''' <summary>
    ''' Drags the selected nodes (cut data for dragging); a move into another window takes them
    ''' away here afterwards (FinalizeExternalDrag).
    ''' </summary>
    Protected Sub DoStartDrag()
        If DB Is Nothing Then Return
        Dim ids As NodeIdList = GetSelectedNodes(False, True, False)
        If ids.Count = 0 Then Return
        RaiseEvent PleasePersistData(Me)
        Dim remaining As Integer = GetRemainingNodeId()
        Dim data As IDataObject = mm.StructureOperations.SetCutData(ids, True, mm.DocOperations.DocFolder, UIContextEnum.Structure, GetDocInfos(ids))
        If data Is Nothing Then Return

        mm.StructureOperations.IsExternalDragOperation = True
        isActiveDragSource = True
        DragTime = Util.GetTickCount()
        AppMain.Hub.SetActiveDragSource(mm)
        Dim result As DragDropEffects
        Try
            result = TreeView.DoDragDrop(data, DragDropEffects.Move Or DragDropEffects.Copy Or DragDropEffects.Link)
        Finally
            isActiveDragSource = False
            DragTime = Long.MaxValue
            AppMain.Hub.SetActiveDragSource(Nothing)
        End Try
        If mm.StructureOperations.IsExternalDragOperation Then
            mm.StructureOperations.IsExternalDragOperation = False
            mm.StructureOperations.FinalizeExternalDrag(result, remaining)
        End If
    End Sub

    Private Sub TreeView_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView.DragEnter
        NodeBeforeDrag = TreeView.ActiveNode
        TreeView_DragOver(sender, e)
    End Sub

    ''' <summary>
    ''' The node under the pointer is shown selected (without telling the lists) while data is
    ''' dragged over it.
    ''' </summary>
    Private Sub TreeView_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView.DragOver
        Try
            Dim node As UltraTreeNode = TreeView.GetNodeFromPoint(TreeView.PointToClient(New Point(e.X, e.Y)))
            e.Effect = GetDropEffect(e, node)
            If node IsNot Nothing AndAlso node IsNot TreeView.ActiveNode Then
                InternalSelect.Activate()
                Try
                    TreeView.ActiveNode = node
                Finally
                    InternalSelect.Deactivate()
                End Try
            End If
        Catch ex As Exception
            e.Effect = DragDropEffects.None
        End Try
    End Sub

    Private Sub TreeView_DragLeave(ByVal sender As Object, ByVal e As EventArgs) Handles TreeView.DragLeave
        If NodeBeforeDrag Is Nothing OrElse NodeBeforeDrag.Tag Is Nothing OrElse Not NodesByID.ContainsValue(NodeBeforeDrag) Then Return
        InternalSelect.Activate()
        Try
            TreeView.ActiveNode = NodeBeforeDrag
        Finally
            InternalSelect.Deactivate()
        End Try
        NodeBeforeDrag = Nothing
    End Sub

    Private Sub TreeView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView.DragDrop
        Dim before As UltraTreeNode = NodeBeforeDrag
        NodeBeforeDrag = Nothing
        Try
            Dim node As UltraTreeNode = TreeView.GetNodeFromPoint(TreeView.PointToClient(New Point(e.X, e.Y)))
            DoDrop(e, node, True)
            ' When nothing was dropped, the selection goes back to where it was.
            If e.Effect = DragDropEffects.None AndAlso before IsNot Nothing AndAlso NodesByID.ContainsValue(before) Then
                InternalSelect.Activate()
                Try
                    TreeView.ActiveNode = before
                Finally
                    InternalSelect.Deactivate()
                End Try
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Where new nodes go: for the node siblingOrParent (asChild: under it, else after it;
    ''' firstLevel or the root: under the root) sets op's target parent and sibling and gives the
    ''' nodes collection and the key of the target parent.
    ''' </summary>
    Public Sub GetTargetSpec(ByVal siblingOrParent As UltraTreeNode, ByVal asChild As Boolean, ByVal firstLevel As Boolean, ByVal op As StructureOperation, ByRef targetParent As TreeNodesCollection, ByRef targetParentKey As String)
        Dim parent As UltraTreeNode
        op.TargetSiblingID = Nothing
        op.InsertAbove = False
        If firstLevel OrElse siblingOrParent Is Nothing OrElse siblingOrParent.Tag Is Nothing Then
            parent = If(TreeView.Nodes.Count > 0, TreeView.Nodes(0), Nothing)
        ElseIf asChild OrElse siblingOrParent.Parent Is Nothing Then
            parent = siblingOrParent
        Else
            parent = siblingOrParent.Parent
            op.TargetSiblingID = DataOf(siblingOrParent).NodeID
        End If
        If parent Is Nothing Then
            op.TargetParentID = DB.TreeModel.RootID
            targetParent = TreeView.Nodes
            targetParentKey = CStr(DB.TreeModel.RootID)
        Else
            op.TargetParentID = DataOf(parent).NodeID
            targetParent = parent.Nodes
            targetParentKey = parent.Key
        End If
    End Sub

    ''' <summary>
    ''' Opens a search tab (SearchControl over a SearchListControl) in the list tabs, or uses the
    ''' active one while it has not searched yet: quick searches at once for the text of the main
    ''' form's find box, inBranch searches only the current node's branch.
    ''' </summary>
    Public Sub DoSearch(ByVal quick As Boolean, ByVal inBranch As Boolean)
        Try
            mm.EnsureListVisible1()
            Dim list As SearchListControl = TryCast(mm.Form.ActiveListControl, SearchListControl)
            If list Is Nothing OrElse list.SearchControl.SearchPerformed Then list = AddSearchTab()
            With list.SearchControl
                .SetSearchStartNode(If(inBranch, CurNodeID(False), 0))
                If quick AndAlso Not Util.IsBlank(mm.Menus.FindWhatStr) Then
                    .FindWhatEdit.Text = mm.Menus.FindWhatStr
                    .StartSearch()
                Else
                    .SetFocusOnSearchField()
                End If
            End With
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    Protected Function AddSearchTab() As SearchListControl
        SearchTabCount += 1
        Dim search As New SearchControl
        Dim list As New SearchListControl
        search.Dock = DockStyle.Top
        list.SetSearchControl(search)
        search.SetListControl(list)

        ' The list fills what the search panel above it leaves.
        Dim tab As UltraTab = mm.Form.ListTabControl.MakeTab("Search" & SearchTabCount, list)
        tab.TabPage.Controls.Add(search)
        tab.Text = languages.Languages.GetString(711).Replace("&", "").Replace("...", "")
        list.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.StartApp, mm))
        list.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.StartDB, mm))
        mm.Form.ListTabControl.ListTab.SelectedTab = tab
        Return list
    End Function
#End Region

#Region " Categories "
    ''' <summary>
    ''' Gives the selected nodes the category cat (the selected rows when the sibling list or
    ''' another database list has the focus).
    ''' </summary>
    Public Sub DoAssignCategory(ByVal cat As CategoriesClass.Category)
        Dim list As DbListControl = TryCast(mm.Form.ActiveListControl, DbListControl)
        If list IsNot Nothing AndAlso mm.IsFocusOnList() Then
            list.DoAssignCategory(cat)
            Return
        End If
        If Not CanEditStructure() Then Return
        Try
            Dim ids As NodeIdList = GetSelectedNodes(False, False, True)
            If ids.Count = 0 Then Return
            RaiseEvent PleasePersistData(Me)
            If mm.StructureOperations.SetCategory(ids, cat) Then
                RefreshNodeDisplay(ids)
                UpdateDependentControls()
                mm.FireUiCommandCompleted(UIContextEnum.StructureTree)
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the categories menu at the current node (at the pointer while a list has the
    ''' focus).
    ''' </summary>
    Public Sub DoShowCategoriesMenu()
        Dim menu As PopupMenuTool = CType(mm.Form.ToolBars.Tools("ID_MenuCategories"), PopupMenuTool)
        If mm.IsFocusOnList() OrElse TreeView.SelectedNode Is Nothing Then
            menu.ShowPopup()
        Else
            Dim bounds As Rectangle = TreeView.SelectedNode.Bounds
            menu.ShowPopup(TreeView.PointToScreen(New Point(bounds.Left, bounds.Bottom)))
        End If
    End Sub
#End Region

#Region " Checks (attach box) "
    ''' <summary>
    ''' The checked nodes: node ID to the path of NodeInfo from the root to the node.
    ''' </summary>
    Public ReadOnly Property CheckedNodeIDs() As Dictionary(Of Integer, List(Of NodeInfo))
        Get
            Return myCheckedNodeIDs
        End Get
    End Property

    Public Sub SetCheckTreeListener(ByVal listener As ICheckTreeListener)
        myCheckTreeListener = listener
    End Sub

    ''' <summary>
    ''' Checks the node (reading and expanding its parents); a node the tree does not show is
    ''' left out.
    ''' </summary>
    Public Sub DoCheckNode(ByVal nodeID As Integer)
        Dim node As UltraTreeNode = LoadPath(nodeID)
        If node Is Nothing Then Return
        myCheckedNodeIDs(nodeID) = GetPathInfo(node)
        ShowCheck(node, True)
        FireCheckedNodeChanged()
    End Sub

    Public Sub DoUncheckNode(ByVal nodeID As Integer)
        myCheckedNodeIDs.Remove(nodeID)
        Dim node As UltraTreeNode = Nothing
        If NodesByID.TryGetValue(nodeID, node) Then ShowCheck(node, False)
        FireCheckedNodeChanged()
    End Sub

    Public Sub ClearAllChecks()
        For Each nodeID As Integer In myCheckedNodeIDs.Keys
            Dim node As UltraTreeNode = Nothing
            If NodesByID.TryGetValue(nodeID, node) Then ShowCheck(node, False)
        Next
        myCheckedNodeIDs.Clear()
        FireCheckedNodeChanged()
    End Sub

    ''' <summary>
    ''' Drops the checked nodes that no longer exist; the paths of the others show their titles
    ''' as the tree has them now.
    ''' </summary>
    Public Sub PerformCheckedNodeListCleanup()
        If DB Is Nothing OrElse Not DB.ConnectionOpen Then Return
        For Each nodeID As Integer In New List(Of Integer)(myCheckedNodeIDs.Keys)
            Dim node As UltraTreeNode = Nothing
            If Not CBool(DB.TreeModel.CheckNodeExists(nodeID)) Then
                myCheckedNodeIDs.Remove(nodeID)
                If NodesByID.TryGetValue(nodeID, node) Then ShowCheck(node, False)
            ElseIf NodesByID.TryGetValue(nodeID, node) Then
                myCheckedNodeIDs(nodeID) = GetPathInfo(node)
            End If
        Next
    End Sub

    Protected Sub ShowCheck(ByVal node As UltraTreeNode, ByVal checked As Boolean)
        ChangingChecks.Activate()
        Try
            node.CheckedState = If(checked, CheckState.Checked, CheckState.Unchecked)
        Finally
            ChangingChecks.Deactivate()
        End Try
    End Sub

    Protected Sub FireCheckedNodeChanged()
        If myCheckTreeListener IsNot Nothing Then myCheckTreeListener.CheckedNodeChanged()
    End Sub

    ''' <summary>
    ''' The path from the root to the node, as the tree shows it.
    ''' </summary>
    Protected Function GetPathInfo(ByVal node As UltraTreeNode) As List(Of NodeInfo)
        Dim path As New List(Of NodeInfo)
        While node IsNot Nothing
            Dim info As New NodeInfo
            info.NodeID = DataOf(node).NodeID
            info.Title = node.Text
            path.Insert(0, info)
            node = node.Parent
        End While
        Return path
    End Function
#End Region

#Region " Helpers "
    Protected Shared Function DataOf(ByVal node As UltraTreeNode) As NodeData
        Return CType(node.Tag, NodeData)
    End Function

    ''' <summary>
    ''' The user may change the structure (and one is open).
    ''' </summary>
    Protected Function CanEditStructure() As Boolean
        Return mm IsNot Nothing AndAlso DB IsNot Nothing AndAlso DB.ConnectionOpen AndAlso mm.UserAccess.EditStructure
    End Function

    ''' <summary>
    ''' The document entry of the node's item (Nothing when the node is gone).
    ''' </summary>
    Protected Function ReadDocInfo(ByVal nodeID As Integer) As DocInfoManager
        Dim rec As StructureRecord = DB.TreeModel.FetchNodeWithItem(nodeID, DataFeaturesEnum.None, CursorType.ReadOnly)
        Try
            If Not rec.HasRecord Then Return Nothing
            rec.TryLock(ReadWriteEnum.Read, True)
            Dim di As New DocInfoManager(mm)
            di.ReadFromDb(rec)
            rec.ReadOnlyUnlock()
            Return di
        Finally
            rec.Cursor.Close()
        End Try
    End Function

    ''' <summary>
    ''' The document entries of the nodes (for the files a copy or drag carries).
    ''' </summary>
    Protected Function GetDocInfos(ByVal nodeIDs As NodeIdList) As DocInfoList
        Dim list As New DocInfoList
        For Each nodeID As Integer In nodeIDs
            Dim di As DocInfoManager = ReadDocInfo(nodeID)
            If di IsNot Nothing Then list.Add(di)
        Next
        Return list
    End Function

    Private Shared Function GetIndexPath(ByVal node As UltraTreeNode) As List(Of Integer)
        Dim path As New List(Of Integer)
        While node IsNot Nothing
            path.Insert(0, node.Index)
            node = node.Parent
        End While
        Return path
    End Function

    Private Shared Function ComparePaths(ByVal a As List(Of Integer), ByVal b As List(Of Integer)) As Integer
        For i As Integer = 0 To Math.Min(a.Count, b.Count) - 1
            If a(i) <> b(i) Then Return a(i).CompareTo(b(i))
        Next
        Return a.Count.CompareTo(b.Count)
    End Function

    Private Shared Function HasSelectedAncestor(ByVal node As UltraTreeNode, ByVal selected As List(Of UltraTreeNode)) As Boolean
        Dim parent As UltraTreeNode = node.Parent
        While parent IsNot Nothing
            If selected.Contains(parent) Then Return True
            parent = parent.Parent
        End While
        Return False
    End Function
#End Region

End Class
End Namespace
