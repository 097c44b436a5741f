''' <summary>
''' Tests a new structure file copied from the template: a search finds a title with umlauts
''' whatever the case of the words, and a branch copied as XML is pasted with its sub-node. Each
''' test adds its own nodes with AddNode and checks titles through a cursor or ChildTitles.
''' </summary>
Public Class DataTests
    Inherits StructureTest

    <Fact>
    Public Sub SearchFindsAnUmlautTitleInAnyCase()
        Dim db As DbMain = Open(NewStructure())
        Dim root As Integer = db.TreeModel.RootID
        AddNode(db, root, "Ärger mit Müller")
        AddNode(db, root, "Letters")

        Dim found As Cursor = db.CreateCursor(DataFeaturesEnum.None, CursorType.SearchCursor)
        ' With the And option both masked words must occur, so only the first title matches and
        ' "Letters" does not, even though the search words are lower case.
        found.PerformSearch(Cursor.MaskSearchStringForJETSQL("ärger müller"), nfSearchOptEnum.And, False, False, nfSearchInOptEnum.nodes, db.DocFolder)
        Assert.Equal(1, found.RecordCount)
        found.MoveFirst()
        ' The record is locked before its Title is read, as ChildTitles does.
        found.StructureRec.TryLock()
        Assert.Equal("Ärger mit Müller", found.StructureRec.Title)
    End Sub

    <Fact>
    Public Sub BranchCopiedAsXmlIsPastedWithItsSubNodes()
        Dim db As DbMain = Open(NewStructure())
        Dim root As Integer = db.TreeModel.RootID
        Dim branch As Integer = AddNode(db, root, "Cases")
        AddNode(db, branch, "Smith")
        Dim target As Integer = AddNode(db, root, "Archive")

        Dim xml As String = db.TreeModel.CopyXML(New NodeIdList From {branch}, db.DocFolder)
        Dim trans As Transaction = db.PrepareTransaction("Paste")
        Assert.True(db.TreeModel.PasteXML(trans, xml, target, Nothing, TreeModel.ClipBoardPasteModeEnum.insert))
        trans.Commit()
        ' Archive had no children, so its first child is the pasted copy of Cases.
        Dim pasted As Integer = db.TreeModel.GetChildNodeIDs(target)(0)
        Assert.Equal("Cases", ChildTitles(db, target))
        Assert.Equal("Smith", ChildTitles(db, pasted))
        ' The source branch still has its sub-node, so the copy did not move it.
        Assert.Equal("Smith", ChildTitles(db, branch))
    End Sub
End Class
