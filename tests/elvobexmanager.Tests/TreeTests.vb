Imports System.IO

''' <summary>
''' The tree, node detail and list jobs from the main window's commands, on a structure made by the
''' test (File > New from the template: a root "Structure" with one child "New node").
''' </summary>
<Collection("program")>
Public Class TreeTests
    Inherits ProgramTests

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    Private Function NewStructure() As String
        Dim filePath As String = Path.Combine(NewFolder(), "Tree.nf4")
        Program.DoCommand("ID_New", filePath)
        Return filePath
    End Function

    Private Sub NewNode(ByVal command As String, ByVal title As String)
        Program.DoCommand(command)
        Program.EndLabelEdit(title)
    End Sub

    ''' <summary>A new structure with a second first-level node "Second" made after "New node"; its path.</summary>
    Private Function NewStructureWithSecondNode() As String
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNew", "Second")
        Return filePath
    End Function

    Private Sub Reopen(ByVal filePath As String)
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", filePath)
    End Sub

    <Fact>
    Public Sub NewNodeIsStoredAndUndoRemovesIt()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNew", "New node")
        Reopen(filePath)
        Assert.Equal({"New node", "New node"}, Program.ChildNodes("Structure"))
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNewSub", "New node")
        Program.DoCommand("ID_TreeUndo")
        Reopen(filePath)
        Assert.Empty(Program.ChildNodes("Structure", "New node"))
    End Sub

    <Fact>
    Public Sub NewSubNodeGoesUnderTheSelectedNode()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNewSub", "Child")
        Assert.Equal({"Child"}, Program.ChildNodes("Structure", "New node"))
    End Sub

    <Fact>
    Public Sub MoveUpThenSortPutsTheNodesInOrder()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNew", "Alpha")
        Program.DoCommand("ID_MoveUp")
        Assert.Equal({"Alpha", "New node"}, Program.ChildNodes("Structure"))
        NewNode("ID_NodeNew", "Zulu")
        Program.SelectNode("Structure")
        Program.DoCommand("ID_ReorderNodesReverse")
        Assert.Equal({"Zulu", "New node", "Alpha"}, Program.ChildNodes("Structure"))
        Program.DoCommand("ID_ReorderNodes")
        Assert.Equal({"Alpha", "New node", "Zulu"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub TitleAndDateTypedInTheDetailPaneAreStored()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.TypeInDetail("txtTitle", "Typed title")
        Program.TypeInDetail("txtDate", "03/04/2025")
        Program.SelectNode("Structure")
        Reopen(filePath)
        Assert.Equal({"Typed title"}, Program.ChildNodes("Structure"))
        Program.SelectNode("Structure", "Typed title")
        Assert.Equal("03/04/2025", Program.DetailText("txtDate"))
    End Sub

    <Fact>
    Public Sub UndoBringsBackTheTitleTypedOverInTheDetailPane()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.TypeInDetail("txtTitle", "Harbour ledger")
        Program.SelectNode("Structure")
        Program.DoCommand("ID_TreeUndo")
        Reopen(filePath)
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub BasicLicenceKeepsTheListReadOnly()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_ItemNew")
        Assert.Equal({"New node"}, Program.ListRows())
    End Sub
    <Fact>
    Public Sub NewFirstLevelNodeGoesUnderTheRootAndUndoRemovesIt()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNewSub", "Child")
        Program.SelectNode("Structure", "New node", "Child")
        NewNode("ID_NodeNewFirstLevel", "New node")
        Assert.Equal({"New node", "New node"}, Program.ChildNodes("Structure"))
        Assert.Equal({"Child"}, Program.ChildNodes("Structure", "New node"))
        Program.DoCommand("ID_TreeUndo")
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub RenameIsStoredAndUndoAndRedoTakeItBackAndForth()
        Dim filePath As String = NewStructure()
        Program.ActivateWindow()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Rename")
        Program.EndLabelEdit("Renamed")
        Reopen(filePath)
        Assert.Equal({"Renamed"}, Program.ChildNodes("Structure"))
        Program.SelectNode("Structure", "Renamed")
        Program.DoCommand("ID_Rename")
        Program.EndLabelEdit("Other")
        Program.DoCommand("ID_TreeUndo")
        Assert.Equal({"Renamed"}, Program.ChildNodes("Structure"))
        Program.DoCommand("ID_TreeRedo")
        Reopen(filePath)
        Assert.Equal({"Other"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub TheDetailPaneShowsTheTitleRenamedInTheTree()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Rename")
        Program.EndLabelEdit("Renamed")
        Assert.Equal("Renamed", Program.DetailText("txtTitle"))
    End Sub

    <Fact>
    Public Sub UndoOfATitleChangedSinceAsksFirst()
        Dim filePath As String = NewStructure()
        Program.ActivateWindow()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Rename")
        Program.EndLabelEdit("Renamed")
        ' Another user changes the title in the file after that.
        Dim connection As New ADODB.Connection With {.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filePath}
        connection.Open()
        connection.Execute("UPDATE Items SET Title = 'Renamed elsewhere' WHERE Title = 'Renamed'")
        connection.Close()
        Program.DoCommandAnswering("ID_TreeUndo", "Yes")
        Assert.Equal("Tree conflict", Program.Messages().Last())
        Reopen(filePath)
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub RenameToAnEmptyTitleKeepsTheTitle()
        Dim filePath As String = NewStructure()
        Program.ActivateWindow()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Rename")
        Program.EndLabelEdit("  ")
        Reopen(filePath)
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheNodeAndUndoRestoresIt()
        Dim filePath As String = NewStructureWithSecondNode()
        Program.DoCommand("ID_NodeDelete")
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
        Program.DoCommand("ID_TreeUndo")
        Reopen(filePath)
        Assert.Equal({"New node", "Second"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub DeletingABranchWithSubNodesAsksAndUndoRestoresIt()
        Dim filePath As String = NewStructureWithSecondNode()
        NewNode("ID_NodeNewSub", "Child")
        Program.SelectNode("Structure", "Second")
        Dim before As Integer = Program.Messages().Length
        Program.DoCommand("ID_NodeDelete")
        Assert.Equal(before + 1, Program.Messages().Length)
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
        Program.DoCommand("ID_TreeUndo")
        Reopen(filePath)
        Assert.Equal({"Child"}, Program.ChildNodes("Structure", "Second"))
    End Sub

    <Fact>
    Public Sub TheOnlyNodeUnderTheRootIsNotDeleted()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        Dim before As Integer = Program.Messages().Length
        Program.DoCommand("ID_NodeDelete")
        Assert.Equal(before + 1, Program.Messages().Length)
        Reopen(filePath)
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub CategoryIsStoredClearedAndUndoRestoresIt()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("CB_3")
        Reopen(filePath)
        Assert.Equal(3S, Program.NodeCategory("Structure", "New node"))
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("CB_0")
        Assert.Equal(0S, Program.NodeCategory("Structure", "New node"))
        Program.DoCommand("ID_TreeUndo")
        Assert.Equal(3S, Program.NodeCategory("Structure", "New node"))
    End Sub

    <Fact>
    Public Sub CategoryChosenInTheMenuForTwoNodesIsStoredAndUndoTakesItBack()
        NewStructureWithSecondNode()
        Program.SelectNode("Structure", "New node")
        Program.AddToSelection("Structure", "Second")
        Program.ChooseInMenu("ID_MenuCategories", "Red")
        Assert.Equal({2S, 2S}, {Program.NodeCategory("Structure", "New node"), Program.NodeCategory("Structure", "Second")})
        Program.DoCommand("ID_TreeUndo")
        Assert.Equal({0S, 0S}, {Program.NodeCategory("Structure", "New node"), Program.NodeCategory("Structure", "Second")})
    End Sub

    <Fact>
    Public Sub DemotedNodeLeavesTheTreeForItsParentsListAndUndoBringsItBack()
        Dim filePath As String = NewStructureWithSecondNode()
        Program.SelectNode("Structure", "New node")
        NewNode("ID_NodeNewSub", "Child")
        Program.SelectNode("Structure", "New node", "Child")
        Program.DoCommand("ID_DemoteNodes")
        Assert.Empty(Program.ChildNodes("Structure", "New node"))
        Program.SelectNode("Structure", "New node")
        Assert.Equal({"New node", "Child"}, Program.ListRows())
        ' Tree undo asks for a tree node as the list's active row (the demoted node's row is a list item).
        Program.SelectNode("Structure", "Second")
        Program.DoCommand("ID_TreeUndo")
        Reopen(filePath)
        Assert.Equal({"Child"}, Program.ChildNodes("Structure", "New node"))
    End Sub

    <Fact>
    Public Sub BackAndForwardGoThroughTheSelectedNodes()
        NewStructureWithSecondNode()
        Program.SelectNode("Structure", "New node")
        Program.SelectNode("Structure", "Second")
        Program.DoCommand("ID_Back")
        Assert.Equal("New node", Program.ActiveNodeText())
        Program.DoCommand("ID_Forward")
        Assert.Equal("Second", Program.ActiveNodeText())
    End Sub

    <Fact>
    Public Sub ListIsHiddenAndShownAgain()
        NewStructure()
        Program.DoCommand("ID_HideList")
        Assert.False(Program.IsListShown())
        Program.DoCommand("ID_ShowList")
        Assert.True(Program.IsListShown())
    End Sub

    <Fact>
    Public Sub ViewCommandsShowAndHideTheListTabs()
        NewStructure()
        Dim tabs As String() = {"Explorer", "FileInbox", "MailInbox", "History", "ExtHistory", "SharedNodes", "DocList"}
        For Each key As String In tabs
            Dim shown As Boolean = Program.ShownListTabs().Contains(key)
            Program.ClickTool("ID_Vw" & key)
            Assert.Equal(Not shown, Program.ShownListTabs().Contains(key))
            Program.ClickTool("ID_Vw" & key)
            Assert.Equal(shown, Program.ShownListTabs().Contains(key))
        Next
    End Sub
    <Fact>
    Public Sub BasicLicenceRefusesToOpenAStructureOverItsNodeLimit()
        Dim filePath As String = NewStructure()
        Program.DoCommand("ID_Close")
        ' The structure's nodes are doubled ten times in the file (over 1000, the Basic limit is 550).
        Dim connection As New ADODB.Connection With {.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filePath}
        connection.Open()
        Const columns As String = "ParentID, Pos, NodeReadOnly, ItemGUID, Fertile, ListChildren, StructChildren, StructElem, ListElem"
        For i As Integer = 1 To 10
            connection.Execute("INSERT INTO Nodes (" & columns & ") SELECT " & columns & " FROM Nodes WHERE ParentID <> 0")
        Next
        connection.Close()
        Dim before As Integer = Program.Messages().Length
        Program.DoCommand("ID_Open", filePath)
        Assert.False(Program.IsStructureOpen())
        Assert.Equal(before + 1, Program.Messages().Length)
    End Sub
End Class
