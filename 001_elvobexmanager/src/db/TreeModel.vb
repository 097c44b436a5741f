' Maintains a tree of nodes stored in DbMain, where each node record points by GUID to an item
' record that several nodes may share, tracked by the item's ParentCount. Sibling order is kept in
' a Pos field spaced in steps of 10. AttachNode and DetachNode renumber siblings and adjust the
' parent's ListChildren and StructChildren counters. Higher operations such as blank attach,
' multilink, move, delete, duplicate, reorder and promote are built on them inside a
' caller-supplied Transaction and fill its undo action list. Several public operations convert
' failures with DbMain.ConvertException, roll back a running transaction and rethrow. The fetch
' helpers each open a new cursor and return its record, so callers close it through the record's
' Cursor.
Imports elvobex.manager.languages.Languages
Imports elvobex.manager.DB.UndoRedo
Imports elvobex.lib
Imports elvobex.lib.ex

Namespace db
  Public Class TreeModel

    ''' <summary>
    ''' Database that every fetch and cursor in this class goes through, set once in the
    ''' constructor. Lowercase db in the methods refers to this same field, since VB names are
    ''' case-insensitive. The exception is a method that declares its own local db taken from
    ''' trans.db.
    ''' </summary>
    Public ReadOnly DB As DbMain
    Protected mybReadOnly As Boolean

    ''' <summary>
    ''' Clipboard XML serializer; CopyXML and PasteXML delegate to it.
    ''' </summary>
    Protected XmlGenerator As New elvobex.manager.DB.XML

    ''' <summary>
    ''' Maps an imported item GUID, in "B" string format, to the GUID of its copy. An item reached
    ''' through several imported nodes is therefore copied once, and later nodes reuse the copy with
    ''' a raised ParentCount. It is created at the start of DuplicateBranches and reset to Nothing
    ''' when that call ends.
    ''' </summary>
    Private GUIDTableForSynchronizedCopies As System.Collections.Specialized.StringDictionary = Nothing

    ''' <summary>
    ''' During an import duplication, maps each source node ID to the ID of its copy. It is used
    ''' afterwards to retarget softlinks whose target was copied too.
    ''' </summary>
    Private NodeIDTableForSoftlinkExport As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Pairs a copied node ID with the GUID of its copied item, so a copied softlink can be reached
    ''' both as a node and as an item.
    ''' </summary>
    Protected Class ExtendedRecID
      Sub New(ByVal nodeId As Integer, ByVal itemGUID As GuidString)
        Me.nodeId = nodeId
        Me.itemGUID = itemGUID
      End Sub

      Public itemGUID As GuidString
      Public nodeId As Integer
    End Class
    ''' <summary>
    ''' Keyed by the source item GUID of each softlink copied during an import. The value locates
    ''' the copy to retarget once all branches are duplicated.
    ''' </summary>
    Private SoftlinkTable As Dictionary(Of GuidString, ExtendedRecID)

    ''' <summary>
    ''' Appends the IDs of all descendants of startNodeID, but not startNodeID itself, to list
    ''' depth-first, each node before its own descendants. Children come in the order the unsorted
    ''' fetch returns them: A with children B and C, and B with child D, gives B, D, C. The root ID
    ''' is never added or descended into. A False from a nested call stops the walk. An exception
    ''' shows a message box and leaves the function returning its default False.
    ''' </summary>
    Public Function GetNodeIDsInBranch(ByVal startNodeID As Integer, ByRef list As NodeIdList) As Boolean
      Try
        Dim CTree As Cursor = db.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ReadOnly)
        CTree.FetchChildren(startNodeID, False, 0.0#, False, False, False, True, False)
        ' An empty child set is a leaf: nothing is added and the walk reports success.
        If CTree.IsEmpty Then
          CTree.Close()
          Return True
        End If
        Dim id As Integer
        Dim myNodeRec As StructureRecord
        Dim idRoot As Integer = RootID

        CTree.MoveFirst()
        While CTree.HasRecord
          myNodeRec = CTree.StructureRec
          ' The record is read-locked only long enough to copy its NodeID, so the lock is released
          ' before recursing and opening further cursors.
          myNodeRec.TryLock(ReadWriteEnum.Read, True)
          id = CTree.StructureRec.NodeID
          myNodeRec.ReadOnlyUnlock()

          ' Skipping the root keeps the walk from re-entering the top of the tree when the root is
          ' returned as a child.
          If id <> idRoot Then
            list.Add(id)
            If Not GetNodeIDsInBranch(id, list) Then
              CTree.Close()
              Return False
            End If
          End If

          CTree.MoveNext()
        End While
        CTree.Close()
        CTree = Nothing
        myNodeRec = Nothing
        GC.Collect()

        Return True

      Catch e As Exception
        MsgBox(e.Message, MsgBoxStyle.Critical, "SQL-Problem")
      End Try
    End Function

    ''' <summary>
    ''' Returns the IDs of the direct children of parentNodeID in sorted order, collected through a
    ''' read-only cursor that the Finally block closes. On an exception the message is shown and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetChildNodeIDs(ByVal parentNodeID As Integer) As NodeIdList
      Dim CTree As Cursor
      Try
        Dim list As New NodeIdList
        CTree = db.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ReadOnly)
        CTree.FetchChildren(parentNodeID, True, 0.0#, True, False, False, True, False)

        CTree.MoveFirst()
        While CTree.HasRecord
          CTree.StructureRec.TryLock(ReadWriteEnum.Read, True)
          list.Add(CTree.StructureRec.NodeID)
          CTree.MoveNext()
        End While
        CTree.StructureRec.ReadOnlyUnlock()
        Return list
      Catch e As Exception
        MessageBox.Show(e.Message)
      Finally
        CTree.Close()
        CTree = Nothing
      End Try
    End Function


    ''' <summary>
    ''' Opens a new cursor on the children of nodeID and returns it; the caller owns it and must
    ''' close it. fromPos is passed through to the fetch, and AttachNode passes the insertion
    ''' position there before renumbering the following siblings. customSortString replaces the
    ''' cursor's sort string, which ReorderNodes uses for sorting by title.
    ''' </summary>
    Public Function FetchChildren( _
         ByVal nodeID As Integer, _
         ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum, _
         ByVal cursorType As GlobalDeclarations.CursorType, _
         Optional ByVal sorted As Boolean = False, _
         Optional ByVal fromPos As Double = 0.0#, _
         Optional ByVal structureOnly As Boolean = False, _
         Optional ByVal withoutItems As Boolean = False, _
         Optional ByVal customSortString As String = Nothing) As Cursor

      Dim CTree As Cursor = db.CreateCursor(dataFeatures, cursorType)
      CTree.SortString = customSortString
      CTree.FetchChildren(nodeID, sorted, fromPos, structureOnly, False, False, withoutItems, False)

      Return CTree
    End Function

    ''' <summary>
    ''' Builds one HyperlinkInfo for each node ID that resolves to a record, stamped with this
    ''' database's project ID and title. For a softlink node the info is replaced by the one parsed
    ''' from the link target, so its NodeID and Title come from the target rather than the listed
    ''' node. The structure name and ID are still overwritten with this database's values. Node IDs
    ''' with no record are skipped after their cursor is closed.
    ''' </summary>
    Public Function GetHyperlinks( _
         ByVal list As NodeIdList) As HyperlinkList
      Dim result As Object = New HyperlinkList
      Dim structureID As String = db.Properties.ProjectID
      Dim structureName As String = db.GetTitle
      For Each nodeID As Integer In list
        Dim hli As New HyperlinkInfo
        Dim nRec As StructureRecord = FetchNodeWithItem(nodeID, GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ReadOnly)
        If nRec.HasRecord Then
          nRec.TryLock(ReadWriteEnum.Read, True)
          hli.NodeID = nodeID
          hli.Title = nRec.Title

          If nRec.TargetType = GlobalDeclarations.TargetTypeEnum.Softlink Then
            hli = HyperlinkInfo.FromString(nRec.Target)
          End If

          hli.StructureName = structureName
          hli.StructureID = structureID
          nRec.ReadOnlyUnlock()
          nRec.Cursor.Close()
          nRec = Nothing
          GC.Collect()
          result.Add(hli)
        Else
          nRec.Cursor.Close()
        End If

      Next
      Return result
    End Function

    ''' <summary>
    ''' Creates one node under each parent in parentIDs, all pointing to the same item, inside an
    ''' already running transaction. When guid is ZeroGUID, a new item is created with ParentCount 0
    ''' and its GUID is passed back through guid. After the loop, the item's ParentCount rises by
    ''' the size of trans.NewNodesList. With an empty list on entry and three parents, a fresh item
    ''' therefore ends at ParentCount 3.
    ''' </summary>
    Public Sub CreateMultilink(ByVal trans As Transaction, _
         ByVal parentIDs As List(Of Integer), _
         ByVal fertile As Boolean, _
         ByVal listElem As Boolean, _
         ByVal structElem As Boolean, _
         ByRef guid As GuidString, _
         ByVal appendUndoList As Boolean)
      Dim newID As Integer
      Dim nodeCursor As Cursor = db.Nodes.CreateClone(DataFeaturesEnum.SuppressNodeSecurity, False, GlobalDeclarations.CursorType.ctDefault)
      'transaction needed for undo
      trans.AssertRunning()

      If guid.Equals(ZeroGUID) Then
        Dim itemCursor As Cursor
        itemCursor = db.Items.CreateClone(GlobalDeclarations.DataFeaturesEnum.None, False, GlobalDeclarations.CursorType.ctDefault)
        guid = itemCursor.AddNewItem(0, Nothing)
        itemCursor.Close()
      End If

      Try
        For Each parentID As Integer In parentIDs
          ' Each node is created unattached. AttachNode below gives it a Pos after the parent's
          ' last child and raises the parent's child counters.
          newID = nodeCursor.AddNewNode(parentID, guid, fertile, listElem, structElem, False)
          If appendUndoList Then
            Dim act As UndoAction
            act = nodeCursor.LastUndoAction
            act.UndoActionMode = UndoActionModeEnum.CreateBranch
            trans.ActionList.Add(act)
          End If
          trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch
          ' isNewNode True skips LockAncestors, and the Nothing sibling and position place the
          ' node at the end.
          AttachNode(trans, newID, parentID, False, Nothing, Nothing, True)
          trans.NewNodesList.Add(newID)
        Next parentID
        nodeCursor.Close()
        ' The shared item is reread through a dynamic cursor so all new references are added in
        ' one update.
        Dim srec As StructureRecord = FetchItem(guid, DataFeaturesEnum.None, CursorType.Dynamic)
        srec.TryLock(ReadWriteEnum.Update, False)
        srec.ParentCount += trans.NewNodesList.Count
        srec.Update(False, False)
        srec.Cursor.Close()
      Catch ex As Exception
        ' Failures are converted and rethrown without a rollback here, which leaves the
        ' transaction to the caller.
        Throw db.ConvertException("CreateMultilink", ex, Nothing)
      Finally

      End Try
    End Sub
    'returns id of attached node
    Public Function AttachBlankNode(ByVal trans As Transaction, _
                                    ByVal parentID As Integer, _
                                    ByVal InsertAbove As Boolean, _
                                    ByVal siblingID As Object, _
                                    ByVal fertile As Boolean, _
                                    ByVal listElem As Boolean, _
                                    ByVal structElem As Boolean, _
                                    Optional ByRef newGUID As GuidString = Nothing, _
                                    Optional ByVal comboCursor As Cursor = Nothing, _
                                    Optional ByVal startNewTransaction As Boolean = True, _
                                    Optional ByVal appendUndoList As Boolean = True) As Integer
      ' Creates a node under parentID. Its item is new, or, when newGUID names an existing item,
      ' shared with that item's ParentCount raised by one; a newGUID with no record yields a new
      ' item under that GUID. AttachNode then positions the node relative to siblingID. The
      ' function returns the new node ID, newGUID receives the item GUID, and trans.NewNodesList
      ' holds only the new node. Any failure rolls back a running transaction, including one begun
      ' by the caller.
      Dim guid As GuidString
      Dim nodeCursor As Cursor
      Dim itemCursor As Cursor
      Dim newID As Integer
      Dim newNodesList As New NodeIdList

      ' A combo cursor serves both the node and the item table. It must report itself as combo,
      ' otherwise it is rejected as a programming error.
      If Not comboCursor Is Nothing Then
        If Not comboCursor.StructureRec.GetIsCombo Then
          Throw New ProgrammingError("Must use Combo Cursor to AttachBlankNode")
        End If
        nodeCursor = comboCursor
        itemCursor = comboCursor
      Else
        nodeCursor = db.Nodes
        itemCursor = db.Items
      End If

      Try
        If startNewTransaction Then
          trans.Begin()
        End If
        trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch

        ' With one combo cursor, combo mode is switched off while the item and node are added. The
        ' Finally below switches it back on even when adding fails.
        If nodeCursor Is itemCursor Then
          itemCursor.StructureRec.DeactivateCombo(True)
        End If
        Try
          If newGUID Is Nothing Then
            ' AddNewItem(1, ...) starts the item at ParentCount 1 because exactly one node will
            ' refer to it.
            guid = itemCursor.AddNewItem(1, Nothing)
            newID = nodeCursor.AddNewNode(parentID, guid, fertile, listElem, structElem, False)
          Else
            itemCursor.Seek(newGUID)
            If itemCursor.HasRecord Then
              itemCursor.StructureRec.TryLock(ReadWriteEnum.Update, False)
              itemCursor.StructureRec.ParentCount += 1
              itemCursor.StructureRec.Update(False, False)
            Else
              itemCursor.AddNewItem(1, newGUID)
            End If
            guid = newGUID
            newID = nodeCursor.AddNewNode(parentID, guid, fertile, listElem, structElem, False)
          End If
          newGUID = guid
          If appendUndoList Then
            Dim act As UndoAction
            act = nodeCursor.LastUndoAction
            act.UndoActionMode = UndoRedo.UndoActionModeEnum.CreateBranch
            trans.ActionList.Add(act)
          End If
        Finally
          If nodeCursor Is itemCursor Then
            itemCursor.StructureRec.DeactivateCombo(False)
          End If
        End Try
        ' AddNewNode returning 0 means no node was created, which is treated as an error before
        ' any attaching.
        If newID = 0 Then
          Throw New Exception("AttachBlankNodes returned 0")
        End If

        AttachNode(trans, newID, parentID, InsertAbove, siblingID, Nothing, True)
        newNodesList.Add(newID)

        If (Not siblingID Is Nothing) And Not InsertAbove Then
          siblingID = newID
        End If

        trans.NewNodesList = newNodesList
        ' The transaction's Mode is set to ForceNew for whoever reads the finished transaction.
        trans.Mode = XML.ClipboardPasteModeEnum.ForceNew

      Catch ex As Exception
        ex = db.ConvertException("", ex, Nothing)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      Finally

      End Try
      Return newID
    End Function

    ''' <summary>
    ''' Seeks id in the nodes table through a fresh cursor and returns that cursor's record;
    ''' HasRecord is False when the ID does not exist. The record's Cursor stays open and is closed
    ''' by the caller.
    ''' </summary>
    Public Function FetchNode(ByVal id As Integer, Optional ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum = GlobalDeclarations.DataFeaturesEnum.None, Optional ByVal cursorType As GlobalDeclarations.CursorType = GlobalDeclarations.CursorType.ReadOnly) As StructureRecord
      Dim nRec As Cursor

      nRec = db.CreateCursor(dataFeatures, cursorType)
      nRec.FetchNodesTable()
      nRec.Seek(id)
      Return nRec.StructureRec
    End Function

    ''' <summary>
    ''' Seeks an item by GUID through a fresh cursor and returns that cursor's record; HasRecord is
    ''' False when no item has the GUID. The caller closes the record's Cursor.
    ''' </summary>
    Public Function FetchItem(ByVal itemGUID As GuidString, _
         ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum, _
         ByVal cursorType As GlobalDeclarations.CursorType) As StructureRecord
      Dim iRec As Cursor

      iRec = db.CreateCursor(dataFeatures, cursorType)
      iRec.FetchItemsTable()
      iRec.Seek(itemGUID)
      Return iRec.StructureRec
    End Function

    ''' <summary>
    ''' Walks up from ancestorID, the prospective parent, toward the root, one recursion per level.
    ''' It write-locks and updates every ancestor whose own parent is a real, distinct node.
    ''' Reaching 0 or nodeID itself means nodeID would become its own ancestor, so
    ''' CircularNodeChainException is thrown. For example, moving node 5 under its child 9 checks 9,
    ''' climbs to 5 and throws. The root ends the walk, as does a node whose parent is 0 or itself.
    ''' A transaction must be running before any write lock is taken.
    ''' </summary>
    Friend Sub LockAncestors(ByVal ancestorID As Integer, ByVal nodeID As Integer)
      If ancestorID = RootID Then
        Return
      End If
      If (ancestorID = 0) Or (ancestorID = nodeID) Then
        Throw New CircularNodeChainException
      End If
      Dim cAncestors As Cursor = db.Nodes.CreateClone(DataFeaturesEnum.None, False, GlobalDeclarations.CursorType.ctDefault)
      cAncestors.Seek(ancestorID)
      Dim grandId As Integer
      With cAncestors.StructureRec
        ' The parent ID is read under a short read lock first, so the next level is known before
        ' the write lock is taken.
        .TryLock(ReadWriteEnum.Read, True)
        grandId = .ParentID
        .ReadOnlyUnlock()
        If (grandId = 0) Or (grandId = ancestorID) Then
          Exit Sub
        End If
        If Not db.IsTransactionRunning Then
          Throw New Exception("LockAncestors: Transaction not running!")
        End If

        .TryLock(ReadWriteEnum.Write, False)
        ' Nothing on the ancestor is changed; the write lock followed by the update is the whole
        ' effect at this level.
        .Update(False, True)
      End With
      cAncestors.Close()
      LockAncestors(grandId, nodeID)
    End Sub

    'attaches a node to a parent
    'InsertAbove is forced to false if SiblingID is null
    'NodePos is evaluated only if SiblingID is not null and InsertAbove is false or null
    Friend Function AttachNode(ByVal trans As Transaction, _
        ByVal ID As Integer, _
        ByVal ParentID As Integer, _
        Optional ByVal InsertAbove As Boolean = False, _
        Optional ByVal SiblingID As Object = Nothing, _
        Optional ByVal NodePos As Object = Nothing, _
        Optional ByVal isNewNode As Boolean = False) As Boolean

      ' Places node ID under ParentID and renumbers siblings, with undo logging suspended for the
      ' whole call and resumed in Finally. Positions use steps of 10: with children at 0, 10 and
      ' 20, appending gives 30. Inserting above the sibling at 10 gives 10, and inserting below it
      ' gives 20, after which the following siblings are renumbered in steps of 10. The node must
      ' be a list or structure element, and the parent must be fertile; the parent's matching
      ' child counters rise by one.
      Dim AttCount As Integer
      Dim nodeCursor As Cursor
      Dim nodeRecord As StructureRecord
      Dim parentRec As StructureRecord

      Dim db As DbMain
      Dim fertile As Boolean
      Dim newPos As Integer
      Dim listElem As Boolean
      Dim structElem As Boolean

      Dim AttachNodeUndoState As Boolean

      db = trans.db
      AttachNodeUndoState = trans.CreateUndoObjectFlag
      trans.UndoLogSuspend()
      Try
        ' Existing nodes being re-parented get their new ancestor chain locked and checked for
        ' cycles. Brand-new nodes have no descendants, so the check is skipped.
        If Not isNewNode Then
          LockAncestors(ParentID, ID)
        End If
        If SiblingID Is Nothing Then
          'insert at end
          If NodePos Is Nothing Then
            nodeCursor = FetchChildren(ParentID, DataFeaturesEnum.None, CursorType.ReadOnly, True, 0.0#)
            If Not nodeCursor.IsEmpty Then
              nodeCursor.MoveLast()
              nodeCursor.StructureRec.TryLock(ReadWriteEnum.Read, True)
              newPos = nodeCursor.StructureRec.Pos + 10
            Else
              newPos = 0
            End If
            nodeCursor.Close()
            'insert at specific offset from end, ignored for multiple restore
          Else
            newPos = CInt(NodePos)
            nodeCursor = FetchChildren(ParentID, DataFeaturesEnum.None, CursorType.ReadOnly, True, 0.0#)
            ' A NodePos below 10, or a parent with no children, puts the node first. Otherwise
            ' NodePos is kept unless it lies past the last child: with children at 0, 10 and 20,
            ' NodePos 50 becomes 30, while NodePos 15 stays 15.
            If nodeCursor.IsEmpty Or (NodePos < 10) Then
              newPos = 0
            Else
              nodeCursor.MoveLast()
              nodeCursor.StructureRec.TryLock(ReadWriteEnum.Read, False)
              If nodeCursor.StructureRec.Pos < NodePos Then
                newPos = nodeCursor.StructureRec.Pos + 10
              Else
                newPos = CInt(NodePos)
              End If
            End If
            nodeCursor.Close()
          End If

          'insert node below or above sibling
        Else
          nodeRecord = FetchNode(CInt(SiblingID), GlobalDeclarations.DataFeaturesEnum.None, CursorType.ReadOnly)
          nodeRecord.TryLock(ReadWriteEnum.Read, True)
          If InsertAbove Then
            newPos = nodeRecord.Pos
          Else
            newPos = nodeRecord.Pos + 10
          End If
          ' The sibling must already be a child of ParentID; a sibling under another parent is
          ' reported as RecordLockedException.
          If nodeRecord.ParentID <> ParentID Then
            Throw New RecordLockedException
          End If
          nodeRecord.Cursor.Close()
        End If

        ' The dynamic cursor stays open so the node's Pos and ParentID can be written after the
        ' siblings are renumbered.
        nodeRecord = FetchNode(ID, GlobalDeclarations.DataFeaturesEnum.None, CursorType.Dynamic)
        If nodeRecord.HasRecord Then
          nodeRecord.TryLock(ReadWriteEnum.Read, False)
          structElem = nodeRecord.StructElem
          listElem = nodeRecord.ListElem
          nodeRecord.ReadOnlyUnlock()
        End If
        ' A node that is neither a list nor a structure element would appear in no view. This also
        ' triggers when the node record is missing, since both flags then stay False.
        If Not listElem And Not structElem Then
          Throw New ProgrammingError("AttachNode: Diese Element würde nirgends erscheinen!")
        End If

        parentRec = FetchNode(ParentID, GlobalDeclarations.DataFeaturesEnum.None, CursorType.Dynamic)
        ' The new parent's counters rise here, and DetachNode lowers the old parent's counters, so
        ' a move through both keeps the counts balanced.
        parentRec.TryLock(ReadWriteEnum.Update, True)
        If parentRec.HasRecord Then
          fertile = parentRec.Fertile
          If Not fertile Then
            Throw New NodeInfertileException
          End If
          If structElem Then
            parentRec.StructChildren += 1
          End If
          If listElem Then
            parentRec.ListChildren += 1
          End If
        End If
        parentRec.Update(True, True)
        parentRec.Cursor.Close()

        'move down other nodes

        nodeCursor = FetchChildren(ParentID, DataFeaturesEnum.None, CursorType.Dynamic, True, newPos)

        ' The cursor is advanced once, and the remaining records from newPos on are numbered
        ' newPos + 10, newPos + 20 and so on.
        If Not nodeCursor.IsEmpty Then
          nodeCursor.MoveNext()
          AttCount = newPos + 10
        End If
        Do While nodeCursor.HasRecord
          nodeCursor.StructureRec.TryLock(ReadWriteEnum.Update, False)
          ' The node itself is left out of the numbering. It can appear here when it already
          ' belongs to ParentID, and its Pos is set separately below.
          If Not nodeCursor.StructureRec.NodeID = ID Then
            nodeCursor.StructureRec.Pos = AttCount
            AttCount = AttCount + 10
          End If
          nodeCursor.StructureRec.Update(True, False)
          nodeCursor.MoveNext()
        Loop

        nodeCursor.Close()

        ' The node's Pos and ParentID are written last, after the siblings have moved out of the
        ' way.
        If nodeRecord.HasRecord Then
          nodeRecord.TryLock(ReadWriteEnum.Update, False)
          nodeRecord.Pos = newPos
          nodeRecord.ParentID = ParentID
          nodeRecord.Update(False, False)
        End If
        nodeRecord.Cursor.Close()
        nodeRecord = Nothing
        nodeCursor = Nothing
        parentRec = Nothing
        GC.Collect()

        Return True

      Catch
        AttachNode = False
        Throw
      Finally
        trans.UndoLogResume()
      End Try
    End Function

    Public Function ReorderNodes(ByVal trans As Transaction, _
ByVal ParentID As Integer, Optional ByVal bReverse As Boolean = False) As Boolean

      ' Sorts the children of ParentID by title, ascending, or descending when bReverse is set. It
      ' compares the current Pos order with the title order and lets ChangeNodeOrder swap
      ' positions. Only positions change; no node gets a new parent.
      Dim CurTree As Cursor
      Dim db As DbMain = trans.db
      Dim oldOrder As NodeIdList
      Dim newOrder As NodeIdList
      Dim sSort As String
      If bReverse Then
        sSort = "Title DESC"
      Else
        sSort = "Title ASC"
      End If
      Try
        CurTree = FetchChildren(ParentID, DataFeaturesEnum.None, CursorType.ReadOnly, True, 0.0#, True)
        oldOrder = CurTree.GetNodeIds
        CurTree.Close()
        CurTree = FetchChildren(ParentID, DataFeaturesEnum.None, CursorType.ReadOnly, False, 0.0#, True, False, sSort)
        newOrder = CurTree.GetNodeIds
        CurTree.Close()

        ChangeNodeOrder(trans, oldOrder, newOrder, ParentID)

      Catch ex As Exception
        ex = db.ConvertException("", ex, Nothing)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      Finally
        If CurTree.IsOpen Then
          CurTree.Close()
        End If
        CurTree = Nothing
        GC.Collect()
      End Try
      Return True
    End Function

    'enter with node record to delete and item record to be cloned
    'check relink of item and node then exit
    Friend Function DetachNode(ByVal trans As Transaction, _
         ByVal ID As Integer, Optional ByVal allowEmptyStructure As Boolean = False) As Boolean

      ' Removes node ID from its parent's sibling sequence without deleting it. Each sibling at or
      ' after its Pos moves down by 10 to close the gap: with siblings at 0 and 20 and the node at
      ' 10, the sibling at 20 becomes 10. The parent's ListChildren and StructChildren drop by one
      ' for each flag the node has. The node's own ParentID and Pos are left for AttachNode or the
      ' delete to change. Undo logging is suspended throughout and resumed in Finally.
      Dim nodeCursor As Cursor
      Dim db As DbMain = trans.db

      trans.UndoLogSuspend()
      Try
        Dim nodeRec As StructureRecord
        Dim ptid As Integer
        Dim pos As Integer
        Dim listElem As Boolean
        Dim structElem As Boolean

        nodeRec = FetchNode(ID, DataFeaturesEnum.None, CursorType.ReadOnly)
        nodeRec.TryLock(ReadWriteEnum.Read, True)

        ptid = nodeRec.ParentID
        pos = nodeRec.Pos
        listElem = nodeRec.ListElem
        structElem = nodeRec.StructElem

        ' Under the root, the last remaining top-level node may not be detached unless
        ' allowEmptyStructure is set; PreventDeleteLastNode throws in that case.
        If Not allowEmptyStructure AndAlso ptid = RootID Then
          PreventDeleteLastNode(ID)
        End If

        nodeCursor = FetchChildren(ptid, DataFeaturesEnum.None, CursorType.Dynamic, False, 0.0#)

        ' The loop starts after one MoveNext, the same pattern as the renumbering loop in
        ' AttachNode.
        If Not nodeCursor.IsEmpty Then
          nodeCursor.MoveNext()
        End If

        While nodeCursor.HasRecord
          nodeCursor.StructureRec.TryLock(ReadWriteEnum.Write, False)
          'snip this branch
          If Not nodeCursor.StructureRec.NodeID = ID Then
            If nodeCursor.StructureRec.Pos >= pos Then
              nodeCursor.StructureRec.Pos -= 10
            End If
          End If
          nodeCursor.StructureRec.Update(True, False)
          nodeCursor.MoveNext()
        End While
        nodeCursor.Close()
        nodeRec.ReadOnlyUnlock()
        nodeRec.Cursor.Close()
        nodeRec = FetchNode(ptid, DataFeaturesEnum.None, CursorType.Dynamic)
        If nodeRec.HasRecord Then
          nodeRec.TryLock(ReadWriteEnum.Write, False)
          If listElem Then
            nodeRec.ListChildren -= 1
          End If
          If structElem Then
            nodeRec.StructChildren -= 1
          End If
          nodeRec.Update(True, True)
        End If
        nodeRec.Cursor.Close()

        DetachNode = True
      Finally
        trans.UndoLogResume()
      End Try
    End Function

    ''' <summary>
    ''' Throws DeleteAllNodesException unless the root has a child other than ID. Each visited root
    ''' child is write-locked and updated before it is checked, and the scan stops at the first
    ''' other node found. With ID as the only root child, the exception is raised.
    ''' </summary>
    Friend Sub PreventDeleteLastNode(ByVal ID As Integer)
      Dim siblingFound As Boolean
      Dim cRoots As Cursor = FetchChildren(RootID, DataFeaturesEnum.None, CursorType.Dynamic, False, 0.0#)
      For Each sRec As StructureRecord In cRoots
        sRec.TryLock(ReadWriteEnum.Write, False)
        If sRec.NodeID <> ID Then
          siblingFound = True
        End If
        sRec.Update(False, True)
        If siblingFound Then
          Exit For
        End If
      Next sRec
      cRoots.Close()
      If Not siblingFound Then
        Throw New DeleteAllNodesException
      End If
    End Sub

    ''' <summary>
    ''' Reads the root node ID from the database properties on first access and caches it in Static
    ''' locals. In an instance property these locals live per TreeModel instance, so that instance
    ''' keeps the first value it read.
    ''' </summary>
    Public ReadOnly Property RootID() As Integer
      Get
        Static RootIDReadFromDB As Boolean
        Static sRootID As Integer
        If Not RootIDReadFromDB Then
          sRootID = db.Properties.RootNode
          RootIDReadFromDB = True
        End If
        Return sRootID
      End Get
    End Property

    ''' <summary>
    ''' Works like FetchNode, but the cursor fetches the node together with its item. Item fields
    ''' such as Title, Target and TargetType are therefore read from the returned record. The caller
    ''' closes its Cursor.
    ''' </summary>
    Public Function FetchNodeWithItem(ByVal nodeID As Integer, _
         ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum, _
         ByVal cursorType As GlobalDeclarations.CursorType) As StructureRecord
      Dim nRec As Cursor

      nRec = db.CreateCursor(dataFeatures, cursorType)
      nRec.FetchNodeWithItem(nodeID)
      Return nRec.StructureRec
    End Function

    'dereferences itemGuid from structureRecord and returns FetchItem (applying license check for item)
    'returns none if not found or license disallows to edit item
    Public Function FetchItemForNode(ByVal nodeID As Integer, _
         ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum, _
         ByVal cursorType As GlobalDeclarations.CursorType, _
         Optional ByVal checkEditLicense As Boolean = False) As StructureRecord
      ' The node is read through a short-lived cursor that is closed before the item cursor opens,
      ' so only the item cursor reaches the caller, who must close it. With checkEditLicense, a
      ' list element needs EditList and a structure element needs EditStructure; a node with both
      ' flags needs both rights. An item with ReadOnlyFlag set is refused as well.
      Dim rec As StructureRecord
      Dim noEditAccess As Boolean
      rec = FetchNode(nodeID, GlobalDeclarations.DataFeaturesEnum.None, CursorType.ReadOnly)
      rec.TryLock(ReadWriteEnum.Read, False)
      Dim itemGuid As GuidString = rec.ItemGUID
      If checkEditLicense Then
        If Not db.UserAccess.EditList Then
          If rec.ListElem Then
            noEditAccess = True
          End If
        End If

        If Not db.UserAccess.EditStructure Then
          If rec.StructElem Then
            noEditAccess = True
          End If
        End If
      End If
      rec.ReadOnlyUnlock()
      rec.Cursor.Close()

      If noEditAccess Then
        Return Nothing
      End If

      Dim cItems As Cursor = db.CreateCursor(dataFeatures, cursorType)
      cItems.FetchItemsTable()
      cItems.Seek(itemGuid)
      If checkEditLicense Then
        cItems.StructureRec.TryLock(ReadWriteEnum.Read, False)
        If cItems.StructureRec.ReadOnlyFlag Then
          noEditAccess = True
        End If
        cItems.StructureRec.ReadOnlyUnlock()
      End If
      If noEditAccess Then
        cItems.Close()
        Return Nothing
      End If

      Return cItems.StructureRec
    End Function

    ''' <summary>
    ''' The TreeModel is bound to one database for its whole life.
    ''' </summary>
    Public Sub New(ByVal new_DB As DbMain)
      db = new_DB
    End Sub

#Region "Clipboard"

    'copy XML from selection of nodes
    Public Function CopyXML(ByVal Nodes As System.Collections.IEnumerable, _
            ByVal basePath As String) As String

      ' Database access and fatal library exceptions are passed on unchanged; no conversion
      ' happens here.
      Try
        Return XmlGenerator.Copy(db, Nodes, basePath)

      Catch e As DBAccessException
        CopyXML = Nothing
        Throw
      Catch ex As elvobex.lib.ex.Catastrophe
        CopyXML = Nothing
        Throw
      End Try
    End Function

    Public Function PasteXML(ByVal trans As Transaction, _
                  ByVal XML As String, _
                  ByVal ParentID As Integer, _
                  Optional ByVal SiblingID As Object = Nothing, _
                  Optional ByVal Mode As ClipBoardPasteModeEnum = ClipBoardPasteModeEnum.CreateNew) As Boolean

      ' Mode is converted by numeric value, so the member values of ClipBoardPasteModeEnum must
      ' line up with XML.ClipboardPasteModeEnum.
      Return XmlGenerator.Paste(trans, XML, ParentID, SiblingID, CType(Mode, elvobex.manager.DB.XML.ClipboardPasteModeEnum))

    End Function

#End Region 'Clipboard 

#Region "OrderChange"

    ''' <summary>
    ''' The values are Replace 0, CreateNew 1 and ForceNew 2. link and insert are aliases with the
    ''' same numbers, and PasteXML passes them on by value.
    ''' </summary>
    Public Enum ClipBoardPasteModeEnum
      Replace
      CreateNew
      ForceNew
      ' Names the callers use for the members above.
      link = Replace
      insert = ForceNew
    End Enum

    ''' <summary>
    ''' Rearranges nodes from order ids1 to order ids2 with a selection pass that records swaps,
    ''' then exchanges positions pair by pair with SwitchNodes. Example: ids1 is A, B, C and ids2 is
    ''' C, A, B. At index 0, C is found at 2, so A and C swap, giving C, B, A. At index 1, A is
    ''' found at 2, so B and A swap, giving C, A, B, and index 2 already matches. The recorded swaps
    ''' (A, C) and (B, A), applied in turn, produce the target order.
    ''' </summary>
    Public Sub ChangeNodeOrder(ByVal trans As Transaction, _
                               ByVal ids1 As NodeIdList, _
                               ByVal ids2 As NodeIdList, _
                               Optional ByVal parentId As Object = Nothing)
      ' Lists of different length mean the two lists no longer describe the same nodes. So does an
      ' id2 that is missing from the working list (IndexOf gives -1) or found at an index already
      ' fixed. Both cases are reported as RecordChangedException.
      If ids1.Count <> ids2.Count Then Throw New RecordChangedException
      Dim id1 As Integer
      Dim id2 As Integer
      Dim i As Integer
      ' actualIds is a working copy, so ids1 is left untouched while the swaps are simulated.
      Dim actualIds As New NodeIdList(ids1.ToArray)
      Dim j As Integer
      Dim index As Integer
      ' Row k holds the k-th swap pair in columns 0 and 1; there is at most one swap per position.
      Dim changedRec(ids1.Count, 2) As Integer
      Dim changedRecCount As Integer
      Try
        For i = 0 To ids1.Count - 1
          id1 = actualIds(i)
          id2 = ids2(i)
          index = actualIds.IndexOf(id2)
          If index < i Then
            'ids1 and ids2 must contain the same nodes!
            Throw New RecordChangedException
          ElseIf index > i Then
            'id2 is before id1: switch them
            actualIds(index) = id1
            actualIds(i) = id2
            changedRec(changedRecCount, 0) = id1
            changedRec(changedRecCount, 1) = id2
            changedRecCount += 1
          End If

        Next i
        For j = 0 To changedRecCount
          SwitchNodes(trans, changedRec(j, 0), changedRec(j, 1), parentId)
        Next j
      Catch ex As Exception
        ex = Me.DB.ConvertException("", ex, Nothing)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      End Try
    End Sub

    ''' <summary>
    ''' Exchanges the Pos values of two structure-element nodes. When no parentId is given and their
    ''' parents differ, it also exchanges their ParentIDs after locking both new ancestor chains.
    ''' When parentId is given, both nodes must already belong to it. If either node fails the
    ''' edit-access check, the call returns quietly. A missing node or item throws
    ''' RecordDeletedException.
    ''' </summary>
    Friend Sub SwitchNodes(ByVal trans As Transaction, _
                       ByVal nodeId1 As Integer, _
                       ByVal nodeId2 As Integer, _
                       Optional ByVal parentId As Object = Nothing)
      If nodeId1 = nodeId2 Then
        Exit Sub
      End If

      trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.Switch

      Dim itemRec1 As StructureRecord
      Dim itemRec2 As StructureRecord
      Dim oldParent1 As Integer
      Dim oldParent2 As Integer
      Dim oldPos1 As Double
      Dim oldPos2 As Double

      Dim nodeRec1 As StructureRecord = FetchNode(nodeId1, DataFeaturesEnum.None, CursorType.Dynamic)
      If Not nodeRec1.HasRecord Then
        Throw New RecordDeletedException(Nothing, Nothing)
      End If

      If Not nodeRec1.CheckEditAccess(trans, True) Then
        nodeRec1.Cursor.Close()
        Exit Sub
      End If

      nodeRec1.TryLock(ReadWriteEnum.Write, False)
      ' The item titles are read only for the undo record, so the item cursors are read-only.
      itemRec1 = FetchItemForNode(nodeId1, DataFeaturesEnum.None, CursorType.ReadOnly, False)

      If Not itemRec1.HasRecord Then
        Throw New RecordDeletedException(Nothing, Nothing)
      End If

      itemRec1.TryLock(ReadWriteEnum.Read, True)
      Dim nodeRec2 As StructureRecord
      Dim oldTitle1 As String = itemRec1.Title
      itemRec1.ReadOnlyUnlock()

      nodeRec2 = FetchNode(nodeId2, DataFeaturesEnum.None, CursorType.Dynamic)
      If Not nodeRec2.HasRecord Then
        Throw New RecordDeletedException(Nothing, Nothing)
      End If

      If Not nodeRec2.CheckEditAccess(trans, True) Then
        nodeRec1.Cursor.Close()
        itemRec1.Cursor.Close()
        nodeRec2.Cursor.Close()
        Exit Sub
      End If

      nodeRec2.TryLock(ReadWriteEnum.Write, False)
      itemRec2 = FetchItemForNode(nodeId2, DataFeaturesEnum.None, CursorType.ReadOnly, False)
      If Not itemRec2.HasRecord Then
        Throw New RecordDeletedException(Nothing, Nothing)
      End If
      itemRec2.TryLock(ReadWriteEnum.Read, True)
      Dim oldTitle2 As String = itemRec2.Title
      itemRec2.ReadOnlyUnlock()

      ' Only structure elements can be swapped; a list-only node on either side throws
      ' RecordChangedException.
      If Not nodeRec1.StructElem OrElse Not nodeRec2.StructElem Then
        Throw New RecordChangedException
      End If

      oldParent1 = nodeRec1.ParentID
      oldParent2 = nodeRec2.ParentID
      If parentId Is Nothing Then

        If nodeRec1.ParentID <> nodeRec2.ParentID Then
          ' Each node's ancestry check runs against the parent it is about to get. A swap that
          ' would put a node under its own subtree therefore throws CircularNodeChainException.
          LockAncestors(oldParent2, nodeId1)
          LockAncestors(oldParent1, nodeId2)

          'ParentIDs being changed after LockAncestors not to default load/save all ancestors on lock
          nodeRec1.ParentID = oldParent2
          nodeRec2.ParentID = oldParent1
        End If

      ElseIf oldParent1 <> parentId OrElse oldParent2 <> parentId Then
        Throw New RecordChangedException
      End If
      oldPos1 = nodeRec1.Pos
      oldPos2 = nodeRec2.Pos
      If oldPos1 <> oldPos2 Then
        nodeRec1.Pos = oldPos2
        nodeRec2.Pos = oldPos1
      End If

      nodeRec1.Update(False, False)
      nodeRec2.Update(False, False)

      ' The undo action of the second update is given the first node's ID and both titles, so one
      ' entry describes the whole swap. Only this action is added to the transaction.
      nodeRec2.LastUndoAction.OriginalValues("id") = nodeId1
      nodeRec2.LastUndoAction.OriginalValues("title") = oldTitle1

      nodeRec2.LastUndoAction.NewValues("title") = oldTitle2

      trans.ActionList.Add(nodeRec2.LastUndoAction)
      nodeRec1.Cursor.Close()
      itemRec1.Cursor.Close()
      nodeRec2.Cursor.Close()
      itemRec2.Cursor.Close()

    End Sub


#End Region 'OrderChange

#Region "MoveNodes"
    ''' <summary>
    ''' Moves each listed node under parentID by detaching and reattaching it, and records one Move
    ''' undo action per node with its values before and after. Nodes that are missing or fail the
    ''' edit-access check are skipped. If no node is moved, the transaction is rolled back and False
    ''' is returned.
    ''' </summary>
    Public Function MoveNodes(ByVal trans As Transaction, _
      ByVal nodeIDs As NodeIdList, _
      ByVal parentID As Integer, _
      ByVal InsertAbove As Boolean, _
      ByVal siblingID As Object, _
      Optional ByVal Pos As Integer = 0) As Boolean

      Dim toHandleList As New NodeIdList
      Dim nodeRec As StructureRecord
      Dim newNodesList As New NodeIdList
      toHandleList.InsertRange(0, nodeIDs)
      'if InsertAbove is true: Leave order, else reverse it:
      If Not InsertAbove Then
        ' Every node is attached at the same sibling reference, so the attach direction decides
        ' the order. Moving A, B below S attaches B and then A, giving S, A, B; above S, A and
        ' then B gives A, B, S.
        toHandleList.Reverse()
      End If

      Try
        For Each nodeID As Integer In toHandleList
          nodeRec = FetchNode(nodeID, GlobalDeclarations.DataFeaturesEnum.None, CursorType.Dynamic)

          If Not nodeRec.HasRecord Then
            nodeRec.Cursor.Close()
            Continue For
          End If

          If Not nodeRec.CheckEditAccess(trans, True) Then
            nodeRec.Cursor.Close()
            Continue For
          End If

          ' The undo action is created before detaching, so it captures the node's old parent and
          ' position. The new values are added after reattaching.
          nodeRec.CreateUndoAction(False, True, False)

          Dim undoAct As UndoAction
          undoAct = nodeRec.LastUndoAction
          undoAct.UndoActionMode = UndoActionModeEnum.Move
          ' Detaching closes the gap at the old place and lowers the old parent's counters.
          ' AttachNode then runs with isNewNode False, so the target's ancestors are locked and
          ' cycles are rejected.
          DetachNode(trans, nodeID, False)
          AttachNode(trans, nodeID, parentID, InsertAbove, siblingID, Pos, False)
          nodeRec.Cursor.Close()

          nodeRec = FetchNodeWithItem(nodeID, GlobalDeclarations.DataFeaturesEnum.None, CursorType.Dynamic)
          If nodeRec.HasRecord Then
            nodeRec.AddNewValuesToUndoAction(undoAct)
          End If
          trans.ActionList.Add(undoAct)
          nodeRec.Cursor.Close()
          newNodesList.Add(nodeID)
        Next nodeID

        trans.NewNodesList = newNodesList

        If newNodesList.Count = 0 Then
          trans.Rollback()
          Return False 'nothing to do - don't want a dirty cursor this time
        Else
          Return True
        End If
      Catch ex As Exception
        ex = Me.DB.ConvertException("", ex, Nothing)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      End Try
    End Function
#End Region ' MoveNodes

#Region "DeleteNodes"
    'NodeIDs must be ordered from bottom level to top level!
    Private myNodeCount As Integer
    ''' <summary>
    ''' Deletes every listed node with its whole subtree and its items, or one parent reference to
    ''' each shared item. It adds one DeleteBranch undo action per top-level node. myNodeCount,
    ''' shared with InternalDeleteBranches, counts deleted top-level and descendant nodes and ends
    ''' up in trans.SubNodeCount. Zero deletions or a cancel in the progress UI roll back and return
    ''' False. With embeddedTrans set, the progress UI is neither opened nor closed here.
    ''' </summary>
    Public Function DeleteBranches(ByVal trans As Transaction, _
                                   ByVal NodeIDs As System.Collections.IList, _
                                   ByVal treeMode As Boolean, _
                                   ByVal embeddedTrans As Boolean, _
                                   Optional ByVal allowEmptyStructure As Boolean = False, _
                                   Optional ByVal progressUI As [lib].IProgressUI = Nothing) As Boolean

      Dim itemCursor As Cursor = Nothing
      Dim nodeCursor As Cursor = Nothing
      Dim delProg As Integer = 0
      Dim cancelled As Boolean = False
      Dim myProgress As [lib].IProgressUI

      myNodeCount = 0

      If Not progressUI Is Nothing Then
        myProgress = progressUI
      Else
        myProgress = DB.GetProgressUI
      End If

      If Not embeddedTrans Then
        myProgress.BeginUI(True)
        ' Without treeMode, the bar counts top-level nodes. In treeMode, InternalDeleteBranches
        ' sizes it to each top-level node's child count in turn.
        If Not treeMode Then
          myProgress.SetMaxProgress(NodeIDs.Count, True)
        End If
      End If

      Try

        Dim nodeID As Integer
        Dim myUndoAction As UndoAction

        itemCursor = DB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.Dynamic)
        itemCursor.FetchItemsTable()
        nodeCursor = DB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.Dynamic)
        nodeCursor.FetchNodesTable()

        For Each nodeID In NodeIDs
          delProg += 1
          If Not embeddedTrans Then
            If Not treeMode Then
              myProgress.UpdateProgress(1)
            End If
            myProgress.SetInfo(GetString(2002, New Object() {delProg, NodeIDs.Count}))
          End If
          If myProgress.QueryCancel Then
            trans.Rollback()
            myProgress.EndUI()
            Return False
          End If
          ' nodeCursor and itemCursor are shared across the whole loop and the recursion; they are
          ' moved by ID or GUID instead of opening a cursor per node.
          nodeCursor.MoveToNodeID(nodeID)
          ' Nodes without edit access are skipped silently and do not count.
          If Not nodeCursor.StructureRec.CheckEditAccess(trans, True) Then
            Continue For
          End If

          ' Detaching first closes the sibling gap and lowers the parent's counters; the subtree
          ' is then deleted record by record.
          DetachNode(trans, nodeID, allowEmptyStructure)
          trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.DeleteBranch
          myUndoAction = InternalDeleteBranches(trans, nodeCursor.StructureRec, _
              itemCursor, _
              myProgress, _
              treeMode And Not embeddedTrans, _
              0)

          If myUndoAction Is Nothing Then
            trans.Rollback()
            If Not embeddedTrans Then
              myProgress.EndUI()
            End If
            Return False
          End If
          myUndoAction.UndoActionMode = UndoActionModeEnum.DeleteBranch
          myUndoAction.TreeMode = treeMode
          trans.ActionList.Add(myUndoAction)
          myNodeCount += 1

        Next nodeID
        If Not embeddedTrans Then
          myProgress.EndUI()
        End If

        trans.SubNodeCount = myNodeCount
        If myNodeCount = 0 Then
          trans.Rollback()
          Return False
        End If

        Return True
      Catch ex As Exception
        ' The original type, message and stack trace are captured before conversion. If the
        ' rollback itself fails, the new exception carries them in its Data under
        ' DeleteBranchesErrHandlerOrigException.
        Dim msg As String = TypeName(ex) + vbCrLf + _
                ex.Message + vbCrLf + _
                ex.StackTrace
        ex = DB.ConvertException("", ex, Nothing)
        msg = TypeName(ex) + vbCrLf + msg

        Try
          If trans.Running Then
            trans.Rollback()
          End If

        Catch oex2 As Exception
          oex2.Data.Add("DeleteBranchesErrHandlerOrigException", msg)
          Throw oex2
        Finally
          If Not embeddedTrans Then
            myProgress.EndUI()
          End If
        End Try
        Throw ex
      Finally
        If Not nodeCursor Is Nothing Then
          nodeCursor.Close()
        End If
        If Not itemCursor Is Nothing Then
          itemCursor.Close()
        End If
      End Try

    End Function

    ''' <summary>
    ''' Deletes nodeRec, then recursively its children, then its item. It returns the node's undo
    ''' action merged with the item's, carrying the children's actions as a child list. Nothing is
    ''' returned as soon as the progress UI reports a cancel, at any depth, and each caller passes
    ''' that Nothing upward.
    ''' </summary>
    Protected Function InternalDeleteBranches(ByVal trans As Transaction, _
        ByVal nodeRec As StructureRecord, _
        ByVal itemCursor As Cursor, _
        ByVal myProgress As [lib].IProgressUI, _
        ByVal show2ndLevelProgress As Boolean, _
        ByVal level As Integer) As UndoAction

      'delete all subnodes and their items

      Dim guid As GuidString
      Dim nodeID As Integer
      Dim db As DbMain = trans.db
      Dim deleteBranchAction As New UndoAction(UndoActionModeEnum.DeleteBranch)

      nodeRec.TryLock(ReadWriteEnum.Update, False)
      nodeID = nodeRec.NodeID
      guid = nodeRec.ItemGUID
      Dim hasChildNodes As Boolean

      hasChildNodes = nodeRec.HasChildNodes

      nodeRec.Delete(False, False)
      Dim parentRecLastUndoAction As UndoAction = nodeRec.LastUndoAction

      If hasChildNodes Then
        ' Children are fetched by the node ID captured before the delete.
        Dim subNodesCursor As Cursor = db.TreeModel.FetchChildren(nodeID, _
                DataFeaturesEnum.None, _
                CursorType.Dynamic, _
                False, 0.0#, False, True)
        'Now we will do a nested loop
        'in order to create a nested undoAction

        If level = 0 And show2ndLevelProgress Then
          myProgress.SetMaxProgress(subNodesCursor.RecordCount, True)
        End If

        Dim subStructureRec As StructureRecord
        Dim subAction As UndoAction

        Try
          For Each subStructureRec In subNodesCursor
            ' On a cancel, the UI is closed here and Nothing travels up to DeleteBranches, which
            ' rolls back.
            If myProgress.QueryCancel Then
              myProgress.EndUI()
              Return Nothing
            End If
            If level = 0 And show2ndLevelProgress Then
              myProgress.UpdateProgress(1)
            End If
            If myProgress.QueryCancel() Then
              Return Nothing
            End If

            myNodeCount += 1
            subAction = InternalDeleteBranches(trans, subStructureRec, itemCursor, _
                myProgress, show2ndLevelProgress, level + 1)
            If subAction Is Nothing Then
              Return Nothing

            End If
            deleteBranchAction.GetChildList.Add(subAction)
          Next
        Finally
          If subNodesCursor.IsOpen Then subNodesCursor.Close()
        End Try
      End If

      With itemCursor
        .MoveToGUID(guid)
        .StructureRec.TryLock(ReadWriteEnum.Update, False)
        ' A shared item loses one parent reference, and the last reference deletes the item. An
        ' item used by three nodes goes from ParentCount 3 to 2; an item used by one node is
        ' deleted.
        If .StructureRec.ParentCount > 1 Then
          .StructureRec.ParentCount -= 1
          .StructureRec.Update(False, False)
        Else
          .StructureRec.Delete(False, False)
        End If

        'only show the last UndoAction!
        parentRecLastUndoAction = .StructureRec.LastUndoAction.GetMergedAction(parentRecLastUndoAction)
      End With

      If deleteBranchAction.HasChildren Then
        parentRecLastUndoAction.SetChildList(deleteBranchAction.GetChildList)
      End If

      Return parentRecLastUndoAction

    End Function

#End Region

#Region "Duplicate"

    ''' <summary>
    ''' DuplicateItem (0) gives each copy its own new item, and ReferenceOldItem (1) makes the copy
    ''' share the original item. Normal, recreate and link are aliases with the same values.
    ''' DuplicateBranches hands the mode to trans.Mode by numeric value.
    ''' </summary>
    Public Enum DuplicateModeEnum
      DuplicateItem = 0
      ReferenceOldItem = 1
      ' Names the callers use for the members above.
      Normal = DuplicateItem
      recreate = DuplicateItem
      link = ReferenceOldItem
    End Enum

    'duplicates a branch below the actual node
    Public Function DuplicateBranches(ByVal trans As Transaction, _
       ByVal NodeIDs As System.Collections.IEnumerable, _
       ByVal ParentID As Integer, _
       ByVal FileStorageManager As IFileStorageManager, _
       Optional ByVal SiblingID As Object = Nothing, _
       Optional ByVal Mode As DuplicateModeEnum = DuplicateModeEnum.DuplicateItem, _
       Optional ByVal ImportFromDB As DbMain = Nothing, _
       Optional ByVal insertAbove As Boolean = False) As Boolean


      ' Copies each listed node and its subtree, from this database or from ImportFromDB, and
      ' attaches every top-level copy under ParentID. Without SiblingID, copies go to the end.
      ' With it, the first copy goes above or below SiblingID as insertAbove says, and each later
      ' copy goes directly below the previous one, so the listed order is kept. Cancel, failure,
      ' or no copies at all roll back and return False.
      Dim xi As Integer = 0

      Dim NewParentID, restoreNodeID As Integer
      Dim NewNodesList As New NodeIdList
      Dim myProgress As [lib].IProgressUI
      ' A Nothing list returns False without touching the transaction.
      If NodeIDs Is Nothing Then
        Return False
      End If
      Try
        Dim cNodeCopy, cNodeOrigin As Cursor
        If ImportFromDB Is Nothing Then
          cNodeOrigin = db.CreateCursor(0, CursorType.ReadOnly)
        Else
          cNodeOrigin = ImportFromDB.CreateCursor(0, CursorType.ReadOnly)
        End If
        cNodeOrigin.FetchNodesTable()
        cNodeCopy = db.CreateCursor(0, CursorType.Dynamic)
        cNodeCopy.FetchNodesTable()
        Dim cItemCopy, cItemOriginal As Cursor
        If ImportFromDB Is Nothing Then
          ' ReferenceOldItem raises ParentCount on the original items, so their cursor must be
          ' writable; otherwise it only reads.
          If Mode = DuplicateModeEnum.ReferenceOldItem Then
            cItemOriginal = db.CreateCursor(0, CursorType.Dynamic)
          Else
            cItemOriginal = db.CreateCursor(0, CursorType.ReadOnly)
          End If
        Else
          cItemOriginal = ImportFromDB.CreateCursor(0, CursorType.ReadOnly)
        End If
        cItemOriginal.FetchItemsTable()

        cItemCopy = db.CreateCursor(0, CursorType.Dynamic)
        cItemCopy.FetchItemsTable()

        myProgress = db.GetProgressUI()
        myProgress.BeginUI(True)
        ' The three mapping tables exist only for this call and are reset in Finally, so no state
        ' carries into the next duplication.
        GUIDTableForSynchronizedCopies = New System.Collections.Specialized.StringDictionary
        NodeIDTableForSoftlinkExport = New Dictionary(Of Integer, Integer)
        SoftlinkTable = New Dictionary(Of GuidString, ExtendedRecID)
        Dim id As Integer

        For Each id In NodeIDs
          ' The count casts NodeIDs to NodeIdList, so callers must pass that type even though the
          ' parameter is IEnumerable.
          myProgress.SetInfo(GetString(2003, _
            New Object() {xi + 1, CType(NodeIDs, NodeIdList).Count}))
          If myProgress.QueryCancel() Then
            trans.Rollback()
            myProgress.EndUI()
            cNodeOrigin.Close()
            cNodeCopy.Close()
            cItemOriginal.Close()
            cItemCopy.Close()
            Return False
          End If
          cNodeOrigin.MoveToNodeID(id)
          cNodeOrigin.StructureRec.TryLock(ReadWriteEnum.Read, True)
          ' Nodes failing the edit-access check are skipped and do not count as copies.
          If cNodeOrigin.StructureRec.CheckEditAccess(trans, False) Then

            ' InternalDuplicateBranches returns True on a cancel, so True here means abort: roll
            ' back and close all four cursors.
            If InternalDuplicateBranches(trans, id, ParentID, _
                NewParentID, Mode, _
                cNodeOrigin, cNodeCopy, cItemOriginal, cItemCopy, _
                FileStorageManager, myProgress, 0, ImportFromDB) Then
              trans.Rollback()
              myProgress.EndUI()
              cNodeOrigin.Close()
              cNodeCopy.Close()
              cItemOriginal.Close()
              cItemCopy.Close()
              Return False
            End If

            NewNodesList.Add(NewParentID)
            cNodeCopy.Seek(NewParentID)
            cNodeCopy.StructureRec.TryLock(ReadWriteEnum.Read, True)
            If SiblingID Is Nothing Then
              db.TreeModel.AttachNode(trans, cNodeCopy.StructureRec.NodeID, ParentID, _
                False, SiblingID, Nothing, True)
            ElseIf NewNodesList.Count > 1 Then
              ' restoreNodeID is the copy attached just before, so the copies chain one below
              ' another after the first.
              restoreNodeID = NewNodesList.Item(NewNodesList.Count - 2)
              db.TreeModel.AttachNode(trans, cNodeCopy.StructureRec.NodeID, ParentID, _
                False, restoreNodeID, Nothing, True)
            Else
              db.TreeModel.AttachNode(trans, cNodeCopy.StructureRec.NodeID, ParentID, _
                insertAbove, SiblingID, Nothing, True)
            End If

          End If
          xi += 1
        Next id
        If Not ImportFromDB Is Nothing Then
          If SoftlinkTable.Count > 0 Then
            'Then we should update the softlinks to the new nodes
            'Even with identical structures, this copy may cause problems with better import, where some of the
            'copied nodes are deleted immediatelly afterwards.
            myProgress.SetInfo(GetString2("ActUpdatingSoftlinks", True, (SoftlinkTable.Count > 1)))
            ' For each copied softlink whose target node was also copied, the link is redirected
            ' to the target's copy: a link to node 12, copied as node 40, becomes a link to 40.
            ' Otherwise the link keeps the old node ID but names the source project. It is then
            ' marked Invalid, and its node is made fertile.
            For Each oldGuid As GuidString In SoftlinkTable.Keys
              cItemOriginal.MoveToGUID(oldGuid)
              cItemCopy.MoveToGUID(SoftlinkTable(oldGuid).itemGUID)
              cItemOriginal.StructureRec.TryLock(ReadWriteEnum.Read, False)
              cItemCopy.StructureRec.TryLock(ReadWriteEnum.Read, False)
              Dim oldItemLink As HyperlinkInfo = HyperlinkInfo.FromString(cItemOriginal.StructureRec.Target)
              Dim newItemLink As HyperlinkInfo = HyperlinkInfo.FromString(cItemCopy.StructureRec.Target)
              cItemOriginal.StructureRec.ReadOnlyUnlock()
              cItemCopy.StructureRec.ReadOnlyUnlock()
              cItemCopy.StructureRec.TryLock(ReadWriteEnum.Write, False)
              If NodeIDTableForSoftlinkExport.ContainsKey(oldItemLink.NodeID) Then
                newItemLink.NodeID = NodeIDTableForSoftlinkExport(oldItemLink.NodeID)
                cItemCopy.StructureRec.Target = newItemLink.ToString(True, False)
              Else
                'Link is outside synced project. Adapt structureID accordingly
                newItemLink.StructureID = ImportFromDB.GetProjectID
                cItemCopy.StructureRec.Target = newItemLink.ToString(False, False)
                cItemCopy.StructureRec.TargetType = GlobalDeclarations.TargetTypeEnum.Invalid
                'Make sure softlink is fertile.
                'E.g. using "Copy Node" with drag & drop might have resulted in a fixed, but not fertile softlink
                With cNodeCopy
                  .MoveToNodeID(SoftlinkTable(oldGuid).nodeId)
                  .StructureRec.TryLock(ReadWriteEnum.Write, False)
                  .StructureRec.Fertile = True
                  .StructureRec.Update(False, False)
                End With
              End If
              cItemCopy.StructureRec.Update(False, False)
            Next
          End If
        End If
        cNodeOrigin.Close()
        cNodeCopy.Close()
        cItemOriginal.Close()
        cItemCopy.Close()
        myProgress.EndUI()
        trans.NewNodesList = NewNodesList
        ' Mode is handed on by numeric value.
        trans.Mode = CType(Mode, XML.ClipboardPasteModeEnum)
        GUIDTableForSynchronizedCopies = Nothing
        NodeIDTableForSoftlinkExport = Nothing
        SoftlinkTable = Nothing
        GC.Collect()
        If NewNodesList.Count = 0 Then
          'don't want a dirty cursor this time
          trans.Rollback()
          Return False
        Else
          Return True
        End If
      Catch e As DBAccessException
        myProgress.EndUI()
        trans.Rollback()
        Throw
      Catch e As RecordLockedException
        myProgress.EndUI()
        trans.Rollback()
        Throw
      Catch ex As Exception
        myProgress.EndUI()
        ex = Me.DB.ConvertException("", ex, ImportFromDB)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      Finally
        GUIDTableForSynchronizedCopies = Nothing
        NodeIDTableForSoftlinkExport = Nothing
        SoftlinkTable = Nothing
      End Try
    End Function


    ''' <summary>
    ''' Copies the node at nodeOriginal's current record, then its children through recursion.
    ''' ParentID carries the ID of the source node and is used to fetch its children. NewParentID
    ''' becomes the copy's parent only below level 0, because the caller attaches top-level copies;
    ''' newNodeID returns the copy's ID. The return value is inverted: True means cancelled and
    ''' False means success. Progress advances once per level-1 node, on a bar sized at level 0 to
    ''' the source node's child count.
    ''' </summary>
    Private Function InternalDuplicateBranches(ByVal trans As Transaction, _
                  ByVal ParentID As Integer, _
                  ByVal NewParentID As Integer, _
                  ByRef newNodeID As Integer, _
                  ByVal Mode As DuplicateModeEnum, _
                  ByVal nodeOriginal As Cursor, _
                  ByVal nodeCopy As Cursor, _
                  ByVal itemOriginal As Cursor, _
                  ByVal itemCopy As Cursor, _
                  ByVal FileStorageManager As IFileStorageManager, _
                  ByVal myProgress As [lib].IProgressUI, _
                  ByVal level As Integer, _
                  Optional ByVal ImportFromDB As DbMain = Nothing) As Boolean
      'newNodeID is the newly copied node
      If myProgress.QueryCancel() Then
        Return True
      End If
      If level = 1 Then
        myProgress.UpdateProgress(1)
      End If
      Dim hasChildren, keepStruct, isStructElem As Boolean
      Dim newItemGuid As GuidString
      With nodeOriginal.StructureRec

        hasChildren = .HasChildNodes
        ' keepStruct holds only when items are shared within the same database. A structure
        ' element copied that way gets zeroed child counters and no copied children.
        keepStruct = ((Mode = DuplicateModeEnum.ReferenceOldItem) AndAlso (ImportFromDB Is Nothing))

        nodeCopy.AddNewBlank()
        nodeCopy.StructureRec.Pos = .Pos
        nodeCopy.StructureRec.Fertile = .Fertile
        nodeCopy.StructureRec.ListElem = .ListElem
        isStructElem = .StructElem
        nodeCopy.StructureRec.StructElem = isStructElem
        Dim oldItemGuid As GuidString
        Dim oldNodeId As Integer
        oldNodeId = .NodeID

        If keepStruct And isStructElem Then
          nodeCopy.StructureRec.ListChildren = 0
          nodeCopy.StructureRec.StructChildren = 0

        Else
          nodeCopy.StructureRec.ListChildren = .ListChildren
          nodeCopy.StructureRec.StructChildren = .StructChildren
        End If
        nodeCopy.StructureRec.SetNodeReadOnly()
        If (nodeCopy.GetDB.ActiveConnection Is db.SqlServerConnection) Then
          nodeCopy.StructureRec.NodeStructureID = nodeCopy.GetDB.ActiveSqlServerConnection.ActiveStructureId  ' used in join query
        End If

        If level > 0 Then
          nodeCopy.StructureRec.ParentID = NewParentID
        End If
        Dim wasInHistory As Boolean = False

        oldItemGuid = .ItemGUID
        ' When importing, an item already copied during this call is found through the GUID table
        ' and reused instead of being copied again.
        If (Not ImportFromDB Is Nothing AndAlso GUIDTableForSynchronizedCopies.ContainsKey(oldItemGuid.ToString("B"))) Then
          newItemGuid = New GuidString(GUIDTableForSynchronizedCopies.Item(oldItemGuid.ToString("B")))
          wasInHistory = True
        End If
        Dim act As UndoAction
        ' There are three item cases. An earlier import copy is reused with its ParentCount raised
        ' by one. In ReferenceOldItem mode the original item is shared, with its ParentCount
        ' raised. Otherwise a fresh item with a new GUID and copied content is created.
        If Not ImportFromDB Is Nothing And Mode = DuplicateModeEnum.DuplicateItem And wasInHistory Then
          trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch
          itemCopy.MoveToGUID(newItemGuid)
          With itemCopy.StructureRec
            .TryLock(ReadWriteEnum.Update, False)
            .ParentCount += 1
            .Update(False, False)
          End With
          nodeCopy.StructureRec.ItemGUID = newItemGuid

        ElseIf Mode = DuplicateModeEnum.ReferenceOldItem Then
          'As we are updating a whiteboard item (a tree from an old version restored from backup) with the same GUIDs,
          'and the item might have since been deleted in the live database, we just make sure the item is restored if deleted.
          trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch
          itemOriginal.MoveToGUID(.ItemGUID)
          With itemOriginal.StructureRec
            .TryLock(ReadWriteEnum.Update, False)
            .ParentCount += 1
            .Update(False, False)
          End With
          nodeCopy.StructureRec.ItemGUID = .ItemGUID
        Else
          'normal duplication, also if structureID's differ
          trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.CreateBranch
          itemCopy.AddNewBlank()
          Dim guid As GuidString = GuidString.FromGuid(System.Guid.NewGuid())
          If Not ImportFromDB Is Nothing Then
            oldItemGuid = .ItemGUID
            ' Recorded so that later source nodes pointing to the same imported item reuse this
            ' copy.
            GUIDTableForSynchronizedCopies.Add(oldItemGuid.ToString("B"), guid.ToString("B"))
          End If
          itemCopy.StructureRec.GUID = guid
          nodeCopy.StructureRec.ItemGUID = itemCopy.StructureRec.GUID
          itemOriginal.MoveToGUID(.ItemGUID)
          newNodeID = nodeCopy.StructureRec.NodeID
          itemOriginal.StructureRec.TryLock(ReadWriteEnum.Read, True)
          itemOriginal.StructureRec.CopyTo(itemCopy.StructureRec, False)

          ' With a FileStorageManager, the original's stored file is transported and the copy gets
          ' the new path. A failed transport throws FileStorageException naming both paths.
          If Not FileStorageManager Is Nothing Then
            Dim path As String
            If Not FileStorageManager.Transport(itemOriginal.StructureRec, path) Then
              Throw New FileStorageException(itemOriginal.StructureRec.Path, path)
            End If
            itemCopy.StructureRec.Path = path
          End If
          itemCopy.StructureRec.ParentCount = 1      ' Resets the ParentCount as we are adding a new item that has only this one parent.
          If (itemCopy.GetDB.ActiveConnection Is db.SqlServerConnection) Then
            itemCopy.StructureRec.ItemStructureID = itemCopy.GetDB.ActiveSqlServerConnection.ActiveStructureId  ' used in join query
          End If
          itemOriginal.StructureRec.ReadOnlyUnlock()
          'record has to be stored to database to allow the statement bellow
          itemCopy.StructureRec.Update(False, False)
          itemCopy.StructureRec.TryLock(ReadWriteEnum.Read, True)
          nodeCopy.StructureRec.ItemGUID = itemCopy.StructureRec.GUID
          itemCopy.StructureRec.ReadOnlyUnlock()
        End If
        nodeCopy.StructureRec.Update(False, False)
        nodeCopy.StructureRec.TryLock(ReadWriteEnum.Read, True)
        newNodeID = nodeCopy.StructureRec.NodeID
        nodeCopy.StructureRec.ReadOnlyUnlock()
        ' Only freshly copied items from an import are tracked for softlink retargeting; reused or
        ' shared items are not.
        If Mode = DuplicateModeEnum.DuplicateItem And Not wasInHistory And Not ImportFromDB Is Nothing Then
          NodeIDTableForSoftlinkExport.Add(oldNodeId, newNodeID)
          itemCopy.StructureRec.TryLock(ReadWriteEnum.Read, False)
          itemOriginal.StructureRec.TryLock(ReadWriteEnum.Read, False)

          If itemCopy.StructureRec.TargetType = GlobalDeclarations.TargetTypeEnum.Softlink Then
            SoftlinkTable.Add(itemOriginal.StructureRec.GUID, New ExtendedRecID(newNodeID, itemCopy.StructureRec.GUID))
          End If
          itemCopy.StructureRec.ReadOnlyUnlock()
          itemOriginal.StructureRec.ReadOnlyUnlock()
        End If
        ' Only the top-level copy adds an undo action to the transaction; nested copies add none.
        If level = 0 Then
          act = nodeCopy.LastUndoAction
          act.UndoActionMode = UndoActionModeEnum.CreateBranch
          trans.ActionList.Add(act)
        End If

        If hasChildren And Not (keepStruct And isStructElem) Then

          'Then we call it recursively for every child
          Dim childDB As DbMain
          If ImportFromDB Is Nothing Then
            childDB = trans.db
          Else
            childDB = ImportFromDB
          End If
          Dim oldChildren As Cursor = childDB.CreateCursor(0, CursorType.ReadOnly)
          ' Children come from the source database through a new read-only cursor. That cursor
          ' becomes the nodeOriginal of each recursive call, with its current record being the
          ' child.
          oldChildren.FetchChildren(ParentID, True, 0.0#, False, False, False, False, False)
          If level = 0 Then
            myProgress.SetMaxProgress(oldChildren.RecordCount, True)
          End If
          Dim sr As StructureRecord
          Dim newID As Integer
          Dim childParentID As Integer
          Dim modeUsed As DuplicateModeEnum
          For Each sr In oldChildren
            childParentID = newNodeID
            sr.TryLock(ReadWriteEnum.Read, True)
            newID = sr.NodeID
            modeUsed = Mode
            If keepStruct And isStructElem Then
              modeUsed = DuplicateModeEnum.DuplicateItem          ' The item will always be duplicated.
            End If
            If InternalDuplicateBranches(trans, newID, childParentID, 0, modeUsed, _
                    oldChildren, nodeCopy, _
                    itemOriginal, itemCopy, _
                    FileStorageManager, _
                    myProgress, level + 1, ImportFromDB) Then
              ' A cancel deep in the tree returns True straight up through every level.
              Return True
            End If
          Next
          oldChildren.Close()

        End If
      End With
      Return False        ' If we made it this far there should be no problems ...
    End Function

    'reverts elemental status and children of node
    Public Sub InternalPromote(ByVal trans As Transaction, _
      ByVal curNode As StructureRecord, _
      ByVal demote As Boolean, _
      ByVal level As Integer)

      ' Sets curNode and, recursively, all its descendants to list elements when demoting, or to
      ' structure elements when promoting. The counter for the new kind is set to the number of
      ' children: demoting a node with 3 children gives ListChildren 3 and StructChildren 0. With
      ' maxDeep 2, demotion throws RecursionLevelException on reaching a grandchild, so only nodes
      ' without grandchildren can be demoted. Promotion has no depth limit.
      Dim maxDeep As Integer = 2

      'exit if we reach developer defined depth
      If demote And level = maxDeep Then
        Throw New RecursionLevelException
      End If

      'count elements; promote children
      Dim childElemCount As Integer
      Dim childNode As StructureRecord
      With curNode
        .TryLock(ReadWriteEnum.Read, False)
        Dim cChildren As Cursor = db.CreateCursor(0, CursorType.Dynamic)
        cChildren.FetchChildren(.NodeID, False, 0.0#, False, False, False, False, False)

        ' The read lock is released before recursing so children can be locked and updated; the
        ' node is locked for update again afterwards.
        .ReadOnlyUnlock()
        For Each childNode In cChildren
          InternalPromote(trans, childNode, demote, level + 1)
          childElemCount += 1
        Next

        .TryLock(ReadWriteEnum.Update, False)
        .ListElem = demote
        .StructElem = Not demote
        If demote Then
          .ListChildren = childElemCount
          .StructChildren = 0
        Else
          .ListChildren = 0
          .StructChildren = childElemCount
        End If
        .Update(False, False)
        cChildren.Close()
      End With

    End Sub


    ''' <summary>
    ''' Sets the icon on the item of each node. Nodes are skipped when FetchItemForNode refuses edit
    ''' access or finds a read-only item.
    ''' </summary>
    Public Sub SetImage(ByVal trans As Transaction, _
            ByVal nodeIDs As NodeIdList, _
            ByVal iu As ImageUnion)
      Dim myItemRec As StructureRecord
      Dim nodeID As Integer
      Try
        For Each nodeID In nodeIDs
          myItemRec = FetchItemForNode(nodeID, DataFeaturesEnum.OnlyImage, CursorType.Dynamic, True)
          If myItemRec Is Nothing Then
          Else
            myItemRec.TryLock(ReadWriteEnum.UndoableWrite, False)
            myItemRec.Icon = iu
            myItemRec.Update(False, False)
            myItemRec.Cursor.Close()
          End If
        Next nodeID
      Catch ex As Exception
        ex = DB.ConvertException("", ex, Nothing)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      End Try
    End Sub


#End Region 'duplicate

    'promotes or demotes nodes and their structElem children
    Public Function Promote(ByVal trans As Transaction, ByVal nodeIDs As NodeIdList, ByVal demote As Boolean) As Object
      ' For each node, InternalPromote changes the node's kind and its subtree, and the parent's
      ' child counters are corrected for the node's own change. Refused nodes are unlocked and
      ' skipped. Example: demoting a structure-only node raises the parent's ListChildren by one
      ' and lowers its StructChildren by one. Accepted node IDs are appended to
      ' trans.NewNodesList.
      Dim nodeID As Integer
      Dim curNode As StructureRecord
      Dim parentNode As StructureRecord
      Dim structElem As Boolean
      Dim listElem As Boolean

      Try
        trans.UndoActionInfoFlag = UndoRedo.UndoActionModeEnum.Promote

        For Each nodeID In nodeIDs

          'get curnode and lock
          curNode = FetchNode(nodeID, DataFeaturesEnum.None, CursorType.Dynamic)
          curNode.TryLock(ReadWriteEnum.Read, True)

          'transfer elem status
          structElem = curNode.StructElem
          listElem = curNode.ListElem

          parentNode = FetchNode(curNode.ParentID, DataFeaturesEnum.None, CursorType.Dynamic)
          parentNode.TryLock(ReadWriteEnum.Write, False)
          ' Promotion requires a structure-element parent, and demotion is refused when the parent
          ' is the root.
          If (demote OrElse parentNode.StructElem) AndAlso (Not demote OrElse Not curNode.ParentID = RootID) Then
            curNode.ReadOnlyUnlock()
            InternalPromote(trans, curNode, demote, 0)

            'correct parent struct count
            If demote Then
              If Not listElem Then
                parentNode.ListChildren += 1
              End If
              If structElem Then
                parentNode.StructChildren -= 1
              End If
            Else
              If listElem Then
                parentNode.ListChildren -= 1
              End If
              If Not structElem Then
                parentNode.StructChildren += 1
              End If
            End If


            If Not curNode.LastUndoAction Is Nothing Then
              trans.ActionList.Add(curNode.LastUndoAction)
            End If

            parentNode.Update(False, False)
            curNode.Cursor.Close()
            parentNode.Cursor.Close()
            trans.NewNodesList.Add(nodeID)
          Else
            ' The parent was write-locked above, so it is updated even when the node is refused.
            parentNode.Update(False, False)
            curNode.ReadOnlyUnlock()
            parentNode.Cursor.Close()
            curNode.Cursor.Close()
          End If
        Next nodeID

      Catch ex As Exception
        ex = DB.ConvertException("", ex, Nothing)
        If trans.Running Then
          trans.Rollback()
        End If
        Throw ex
      End Try

    End Function

#Region "Undo/Redo"
    ''' <summary>
    ''' Undo and redo delegate to the database's UndoRedo component, each with its undo or redo
    ''' list.
    ''' </summary>
    Public Function DoUndo(ByVal trans As Transaction) As Boolean
      Return trans.db.UndoRedo.DoUndo(trans, DB.UndoList)
    End Function

    Public Function DoRedo(ByVal trans As Transaction) As Boolean
      Return trans.db.UndoRedo.DoRedo(trans, DB.RedoList)
    End Function

#End Region 'Undo/Redo

    ''' <summary>
    ''' Uses the shared DB.Nodes cursor, which is left positioned at nodeID. Returns False for a
    ''' missing node, or for a node pointing to another item when itemGuid is given; otherwise True,
    ''' boxed as Object.
    ''' </summary>
    Public Function CheckNodeExists(ByVal nodeID As Integer, Optional ByVal itemGuid As GuidString = Nothing) As Object
      Dim nodeGuid As GuidString
      With DB.Nodes
        .MoveToNodeID(nodeID)
        If Not .HasRecord Then
          Return False
        End If
        If Not itemGuid Is Nothing Then
          .StructureRec.TryLock(ReadWriteEnum.Read, True)
          nodeGuid = .StructureRec.ItemGUID
          .StructureRec.ReadOnlyUnlock()
          If (nodeGuid Is Nothing) OrElse Not nodeGuid.Equals(itemGuid) Then
            Return False
          End If
        End If
      End With
      Return True
    End Function

    ''' <summary>
    ''' Climbs from nodeID toward the root and returns the lowest node of the unbroken run of
    ''' structure elements that reaches up to just below the root. A list element on the way resets
    ''' the result. Example: node N (list) under P (structure) under G (structure) under the root
    ''' gives P; if G were a list element the result would be 0. A missing node returns 0, and a
    ''' node that is its own parent ends the climb.
    ''' </summary>
    Public Function GetStructureAncestor(ByVal nodeID As Integer) As Integer
      Dim structureAncestorID As Integer
      While Not nodeID = 0 AndAlso Not nodeID = RootID
        Dim cTree As Cursor = DB.Nodes
        cTree.Seek(nodeID)
        If Not cTree.HasRecord Then
          Return 0
        End If
        cTree.StructureRec.TryLock(ReadWriteEnum.Read, True)
        If cTree.StructureRec.StructElem Then
          If structureAncestorID = 0 Then
            structureAncestorID = cTree.StructureRec.NodeID
          End If
        Else
          structureAncestorID = 0
        End If
        If nodeID = cTree.StructureRec.ParentID Then
          Exit While
        Else
          nodeID = cTree.StructureRec.ParentID
          cTree.StructureRec.ReadOnlyUnlock()
          cTree = Nothing
        End If
      End While
      Return structureAncestorID
    End Function

    ''' <summary>
    ''' Returns the parent of nodeID through the shared DB.Nodes cursor, or 0 when the node does not
    ''' exist.
    ''' </summary>
    Public Function GetParentID(ByVal nodeID As Object) As Integer
      With DB.Nodes
        .Seek(nodeID)
        If Not .HasRecord Then
          Return 0
        End If
        .StructureRec.TryLock(ReadWriteEnum.Read, True)
        GetParentID = .StructureRec.ParentID
        .StructureRec.ReadOnlyUnlock()
      End With
    End Function

    ''' <summary>
    ''' Returns the node ID that a softlink node points to, parsed from its item's Target, using the
    ''' shared DB.Nodes and DB.Items cursors. The result is 0 for node ID 0, a missing node or item,
    ''' or an item that is not a softlink.
    ''' </summary>
    Public Function GetSoftlinkTarget(ByVal nodeId As Integer) As Integer

      If (nodeId = 0) Then
        Return 0
      End If

      With DB.Nodes
        .Seek(nodeId)
        If Not .HasRecord Then
          Return 0
        End If
      End With

      Dim itemGuid As GuidString
      With DB.Nodes.StructureRec
        .TryLock(ReadWriteEnum.Read, True)
        itemGuid = .ItemGUID
        .ReadOnlyUnlock()
      End With

      With DB.Items
        .Seek(itemGuid)
        If Not .HasRecord Then
          Return 0
        End If
      End With

      Dim linkTarget As Integer
      With DB.Items.StructureRec
        .TryLock(ReadWriteEnum.Read, True)
        If .TargetType = GlobalDeclarations.TargetTypeEnum.Softlink Then
          Dim hli As HyperlinkInfo = HyperlinkInfo.FromString(.Target)
          linkTarget = hli.NodeID
        Else
          linkTarget = 0
        End If
        .ReadOnlyUnlock()
      End With

      Return linkTarget

    End Function

    ''' <summary>
    ''' Returns rec itself unless it is a softlink. Otherwise it fetches the target node with its
    ''' item, using rec's data features and cursor type, and lets di read softlink details from it.
    ''' It returns that record, or Nothing when the target no longer exists. A returned target
    ''' record has its own cursor for the caller to close.
    ''' </summary>
    Public Function ResolveSoftlink(ByVal rec As StructureRecord, Optional ByVal di As DocInfoManagerBase = Nothing) As StructureRecord
      If Not rec.TargetType = TargetTypeEnum.Softlink Then
        ' Item is not a link
        Return rec
      End If
      Dim linkRecord As StructureRecord
      Dim ptr As HyperlinkInfo = HyperlinkInfo.FromString(rec.Target)
      Try
        linkRecord = DB.TreeModel.FetchNodeWithItem(ptr.NodeID, rec.DataFeatures, rec.Cursor.Type)
      Catch
        Throw
      End Try
      If Not di Is Nothing Then
        di.ReadSoftlinkFromDb(linkRecord, ptr)
      End If
      If Not linkRecord.HasRecord Then
        Return Nothing
      Else
        Return linkRecord
      End If
    End Function

  End Class

End Namespace
