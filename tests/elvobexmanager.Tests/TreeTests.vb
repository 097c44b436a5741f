Imports System.IO

''' <summary>
''' The tree, node detail and list jobs from the main window's commands, on a structure made by the
''' test (File > New from the template: a root "Structure" with one child "New node").
''' </summary>
<Collection("program")>
Public Class TreeTests
    Private ReadOnly Program As ProgramDriver

    Public Sub New(ByVal running As RunningProgram)
        Program = running.Driver
    End Sub

    Private Function NewStructure() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim filePath As String = Path.Combine(folder, "Tree.nf4")
        Program.DoCommand("ID_New", filePath)
        Return filePath
    End Function

    Private Sub NewNode(ByVal command As String, ByVal title As String)
        Program.DoCommand(command)
        Program.EndLabelEdit(title)
    End Sub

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
    Public Sub BasicLicenceKeepsTheListReadOnly()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_ItemNew")
        Assert.Equal({"New node"}, Program.ListRows())
    End Sub
End Class
