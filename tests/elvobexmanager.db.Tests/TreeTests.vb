''' <summary>
''' Tests tree changes on a structure file: undo and redo of a rename and a new node, moving and
''' reordering children, and deleting a branch. Each change prepares a transaction, begins it, calls
''' TreeModel and commits. Results are checked through ChildTitles, ChildPositions and the node and
''' item counts.
''' </summary>
Public Class TreeTests
    Inherits StructureTest

    <Fact>
    Public Sub RenameAndNewNodeAreUndoneAndRedone()
        Dim db As DbMain = Open(NewStructure())
        Dim root As Integer = db.TreeModel.RootID
        Dim node As Integer = AddNode(db, root, "Letters")
        Dim trans As Transaction = db.PrepareTransaction("Rename")
        trans.Begin()
        ' createUndoEntries makes the rename recorded, so it can be undone.
        Dim rec As StructureRecord = db.TreeModel.FetchNodeWithItem(node, DataFeaturesEnum.createUndoEntries, CursorType.keyset)
        rec.TryLock(ReadWriteEnum.WriteImmediate)
        rec.Title = "Briefe"
        rec.Update()
        rec.Cursor.Close()
        trans.Commit()
        Assert.Equal("New node,Briefe", ChildTitles(db, root))

        ' The first undo restores the old title, and the second removes the node added by AddNode.
        For Each expected As String In {"New node,Letters", "New node"}
            trans = db.PrepareTransaction("Undo")
            Assert.True(db.TreeModel.DoUndo(trans))
            trans.Commit()
            Assert.Equal(expected, ChildTitles(db, root))
        Next
        trans = db.PrepareTransaction("Redo")
        ' One redo brings back the node with its first title; the rename stays undone.
        Assert.True(db.TreeModel.DoRedo(trans))
        trans.Commit()
        Assert.Equal("New node,Letters", ChildTitles(db, root))
    End Sub

    <Fact>
    Public Sub MoveAndReorderKeepPositions()
        Dim db As DbMain = Open(NewStructure())
        ' Here "root" is the Cases node, not the tree's root.
        Dim root As Integer = AddNode(db, db.TreeModel.RootID, "Cases")
        Dim b As Integer = AddNode(db, root, "B")
        Dim c As Integer = AddNode(db, root, "C")
        AddNode(db, root, "A")
        ' Positions are read before the changes, to be compared after each one.
        Dim positions As String = ChildPositions(db, root)

        Dim trans As Transaction = db.PrepareTransaction("Move")
        trans.Begin()
        ' With True and b, C is put above B, so B,C,A becomes C,B,A.
        Assert.True(db.TreeModel.MoveNodes(trans, New NodeIdList From {c}, root, True, b))
        trans.Commit()
        Assert.Equal("C,B,A", ChildTitles(db, root))
        ' The position values stay in the same order: they follow the slots, not the nodes that
        ' moved.
        Assert.Equal(positions, ChildPositions(db, root))

        trans = db.PrepareTransaction("Reorder")
        trans.Begin()
        ' Reordering sorts the children by title: C,B,A becomes A,B,C.
        Assert.True(db.TreeModel.ReorderNodes(trans, root))
        trans.Commit()
        Assert.Equal("A,B,C", ChildTitles(db, root))
        Assert.Equal(positions, ChildPositions(db, root))
    End Sub

    <Fact>
    Public Sub DeletedBranchTakesItsSubNodes()
        Dim db As DbMain = Open(NewStructure())
        Dim root As Integer = db.TreeModel.RootID
        Dim branch As Integer = AddNode(db, root, "Cases")
        AddNode(db, AddNode(db, branch, "2024"), "Smith")
        ' Five nodes: the root, the template's "New node", Cases, 2024 and Smith.
        Assert.Equal(5, db.GetNodeCount())

        Dim trans As Transaction = db.PrepareTransaction("Delete")
        trans.Begin()
        Assert.True(db.TreeModel.DeleteBranches(trans, New NodeIdList From {branch}, True, False))
        trans.Commit()
        Assert.Equal("New node", ChildTitles(db, root))
        ' Only the root and "New node" are left, so 2024 and Smith went with Cases.
        Assert.Equal(2, db.GetNodeCount())
        ' The item count drops to two as well, so the deleted nodes' items are removed too.
        Assert.Equal(2, db.GetItemCount())
    End Sub
End Class
