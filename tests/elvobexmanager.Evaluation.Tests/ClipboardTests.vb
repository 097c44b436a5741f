Imports System.IO

''' <summary>
''' Nodes between places: cut, copy and paste of nodes (also between two structures, with their
''' documents), softlinks and links, and drops onto the tree and the list.
''' </summary>
<Collection("program")>
Public Class ClipboardTests
    Inherits ProgramTests

    ''' <summary>
    ''' The fixture for the "program" collection goes to the base class. xUnit runs the tests of one
    ''' collection one after another, so each test here drives the single running program by itself.
    ''' </summary>
    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    ''' <summary>A new structure in a folder of its own (root "Structure", child "New node"); its path.</summary>
    Private Function NewStructure(ByVal name As String) As String
        ' Each structure gets a fresh folder from NewFolder, so documents archived beside it land
        ' in a folder that holds nothing else. The returned path is used later to reopen the
        ' structure or to open it in a second window.
        Dim structurePath As String = Path.Combine(NewFolder(), name & ".nf4")
        Program.DoCommand("ID_New", structurePath)
        Return structurePath
    End Function

    ''' <summary>A new node after the node at path, titled title.</summary>
    Private Sub NewNodeAfter(ByVal title As String, ByVal ParamArray path As String())
        ' Selecting first decides where the new node goes. NewNodeAfter("Target", "Structure",
        ' "New node") leaves the root with "New node" and then "Target".
        Program.SelectNode(path)
        Program.DoCommand("ID_NodeNew")
        ' The title is given by ending the label edit that the new node starts, not through the
        ' detail pane's txtTitle field.
        Program.EndLabelEdit(title)
    End Sub

    <Fact>
    Public Sub NodesCopiedIntoAnotherStructureArriveWithTheirDocuments()
        Dim target As String = NewStructure("Target")
        ' Target is closed before Source is made, so Source is the structure of the first window
        ' and Target can be opened in a second one.
        Program.DoCommand("ID_Close")
        NewStructure("Source")
        Dim document As String = Path.Combine(NewFolder(), "minutes.txt")
        File.WriteAllText(document, "text of the minutes")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_ItemFileAttach", document)
        ' The attach leaves a node titled after the file directly under the root, and that node is
        ' the one copied.
        Program.SelectNode("Structure", "minutes.txt")
        Program.DoCommand("ID_Copy")
        ' The Try covers only the second window, so it is closed even when an assertion fails and
        ' the next test starts with one window.
        Try
            ' Asserting the result stops the test before anything is pasted into the first window
            ' when the second one did not come up.
            Assert.True(Program.StartNewWindow({target}))
            Program.SelectNode("Structure", "New node")
            Program.DoCommand("ID_PasteNodesSub")
            Assert.Equal({"minutes.txt"}, Program.ChildNodes("Structure", "New node"))
            Program.SelectTreeNode("minutes.txt")
            ' Backslashes become forward slashes so the path can be compared with the target's
            ' folder followed by "/". The prefix check shows the copy was archived under the
            ' target structure's folder, and the content check shows it is the same text.
            Dim arrived As String = Program.CurrentDocPath().Replace("\", "/")
            Assert.StartsWith(Path.GetDirectoryName(target) & "/", arrived)
            Assert.Equal("text of the minutes", File.ReadAllText(arrived))
        Finally
            Program.CloseWindow()
        End Try
    End Sub

    <Fact>
    Public Sub CopiedNodeIsPastedAsSubNode()
        NewStructure("Copy")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure", "Target")
        ' The copied node becomes a child of the selected Target, which is all this test asserts.
        Program.DoCommand("ID_PasteNodesSub")
        Assert.Equal({"New node"}, Program.ChildNodes("Structure", "Target"))
    End Sub

    <Fact>
    Public Sub CutNodeIsMovedByPaste()
        NewStructure("Cut")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Cut")
        Program.SelectNode("Structure", "Target")
        Program.DoCommand("ID_PasteNodesSub")
        ' After the paste the root holds only Target, so the cut node left its first place rather
        ' than being duplicated.
        Assert.Equal({"Target"}, Program.ChildNodes("Structure"))
        Assert.Equal({"New node"}, Program.ChildNodes("Structure", "Target"))
    End Sub

    <Fact>
    Public Sub SoftlinkShowsItsTargetsTitle()
        Dim structurePath As String = NewStructure("Softlink")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure", "Target")
        ' The softlink is pasted under Target and at first shows the original's title, "New node".
        Program.DoCommand("ID_PasteAsSoftlinkSub")
        Assert.Equal({"New node"}, Program.ChildNodes("Structure", "Target"))
        Program.SelectNode("Structure", "New node")
        Program.TypeInDetail("txtTitle", "Renamed")
        ' Selecting another node leaves the edited title field before the structure is closed.
        Program.SelectNode("Structure", "Target")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' After a close and a reopen the softlink shows "Renamed", so the rename of the original
        ' reaches the link through the stored structure and not only on screen.
        Assert.Equal({"Renamed"}, Program.ChildNodes("Structure", "Target"))
    End Sub

    <Fact>
    Public Sub SoftlinkTargetIsSelectedFromTheList()
        NewStructure("ShowTarget")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure", "Target")
        Program.DoCommand("ID_PasteAsSoftlinkSub")
        Program.SelectNode("Structure", "Target", "New node")
        ' The softlink is chosen as a row in the list of its own node, which is where
        ' ID_ShowSoftlinkTarget takes its row from here.
        Program.SelectListRows("New node")
        Program.DoCommand("ID_ShowSoftlinkTarget")
        ' The active node moves from the softlink under Target to the original at root level.
        Assert.Equal({"Structure", "New node"}, Program.ActiveNodePath())
    End Sub

    <Fact>
    Public Sub LinkedCopyChangesWithItsOriginal()
        Dim structurePath As String = NewStructure("Link")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure", "Target")
        Program.DoCommand("ID_LinkNodesSub")
        Program.SelectNode("Structure", "Target", "New node")
        ' The title is typed into the linked copy, not into the original.
        Program.TypeInDetail("txtTitle", "Shared")
        Program.SelectNode("Structure", "Target")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' Both nodes at root level now read "Shared", so the original changed with its linked
        ' copy. It stays first, ahead of "Target".
        Assert.Equal({"Shared", "Target"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub FileDroppedOnTheTreeBecomesANode()
        NewStructure("Drop")
        Dim dropped As String = Path.Combine(NewFolder(), "dropped.txt")
        File.WriteAllText(dropped, "dropped text")
        ' The file is dropped onto the "New node" node itself, which gains a child named after the
        ' file.
        Program.DropFiles({dropped}, "Structure", "New node")
        Assert.Equal({"dropped.txt"}, Program.ChildNodes("Structure", "New node"))
    End Sub

    <Fact>
    Public Sub FileDroppedOnTheListBecomesAListItem()
        NewStructure("ListDrop")
        Dim dropped As String = Path.Combine(NewFolder(), "dropped.txt")
        File.WriteAllText(dropped, "dropped text")
        Program.SelectNode("Structure", "New node")
        Program.DropFilesOnList({dropped})
        ' A drop on the list adds no child node to the tree.
        Assert.Empty(Program.ChildNodes("Structure", "New node"))
        ' The list shows the selected node's own row first, then one row per item, so the dropped
        ' file becomes the second row.
        Assert.Equal({"New node", "dropped.txt"}, Program.ListRows())
        Program.SelectListRows("dropped.txt")
        ' Selecting the new row makes its document current, and that document is named after the
        ' dropped file.
        Assert.EndsWith("dropped.txt", Program.CurrentDocPath())
    End Sub

    <Fact>
    Public Sub NodeDraggedOntoTheSelectedOneMovesUnderIt()
        NewStructure("Drag")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "Target")
        ' Target is selected before the drag, so the drop lands on the selected node.
        Program.DragNode({"Structure", "New node"}, {"Structure", "Target"})
        Assert.Equal({"Target"}, Program.ChildNodes("Structure"))
        Assert.Equal({"New node"}, Program.ChildNodes("Structure", "Target"))
    End Sub

    <Fact>
    Public Sub NodeDroppedOnTheListMovesUnderItsNode()
        NewStructure("ListDrag")
        NewNodeAfter("Target", "Structure", "New node")
        ' The trailing True is what sets this apart from the tree drag, and the asserted outcome
        ' is the same: the node ends up under Target.
        Program.DragNode({"Structure", "New node"}, {"Structure", "Target"}, True)
        Assert.Equal({"Target"}, Program.ChildNodes("Structure"))
        Assert.Equal({"New node"}, Program.ChildNodes("Structure", "Target"))
    End Sub

    <Fact>
    Public Sub NodeCutAndPastedIntoAnotherStructureLeavesTheFirst()
        Dim target As String = NewStructure("Target")
        Program.DoCommand("ID_Close")
        NewStructure("Source")
        NewNodeAfter("Moved", "Structure", "New node")
        Program.SelectNode("Structure", "Moved")
        ' The node is cut in the first window and pasted in a second window that holds another
        ' structure.
        Program.DoCommand("ID_Cut")
        Try
            Assert.True(Program.StartNewWindow({target}))
            Program.SelectNode("Structure", "New node")
            Program.DoCommand("ID_PasteNodesSub")
            Assert.Equal({"Moved"}, Program.ChildNodes("Structure", "New node"))
        Finally
            Program.CloseWindow()
        End Try
        ' Back in the first window, the root has only "New node", so the cut removed "Moved" from
        ' the source structure.
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub NodePastedAsHyperlinkIsTitledWithItsStructure()
        NewStructure("Hyperlink")
        NewNodeAfter("Target", "Structure", "New node")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure", "Target")
        ' The hyperlink's title joins the structure's file name without its extension, " - ", and
        ' the node's title. For "Hyperlink.nf4" and "New node" this gives "Hyperlink - New node".
        Program.DoCommand("ID_PasteNfHyperlinkSub")
        Assert.Equal({"Hyperlink - New node"}, Program.ChildNodes("Structure", "Target"))
        ' The link's separators in a title.
        NewNodeAfter("Costs; 2024=final", "Structure", "Target")
        ' The node just made by NewNodeAfter is still selected, so its title with ";" and "=" is
        ' the one copied.
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure", "Target")
        Program.DoCommand("ID_PasteNfHyperlinkSub")
        ' The ";" and "=" come through unchanged in the hyperlink's title, and the second
        ' hyperlink follows the first under Target.
        Assert.Equal({"Hyperlink - New node", "Hyperlink - Costs; 2024=final"}, Program.ChildNodes("Structure", "Target"))
    End Sub
End Class
