Imports System.IO

''' <summary>
''' The list items of a node (the sibling list), behind the evaluation licence that allows list
''' editing, on a structure made by the test (a root "Structure" with one child "New node").
''' </summary>
<Collection("program")>
Public Class ListTests
    Inherits ProgramTests

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    ''' <summary>A new structure, its first node selected; its path.</summary>
    Private Function NewStructure() As String
        ' Each test's structure lies in its own new folder, so the same file name does no harm.
        Dim filePath As String = Path.Combine(NewFolder(), "List.nf4")
        Program.DoCommand("ID_New", filePath)
        ' "New node" is selected so list commands act on its list.
        Program.SelectNode("Structure", "New node")
        Return filePath
    End Function

    ''' <summary>A new empty file of that name attached under the selected node by the file box.</summary>
    Private Sub FastAttachNewFile(ByVal name As String)
        Dim filePath As String = Path.Combine(NewFolder(), name)
        ' An empty file is enough, because these tests look only at names in the tree and the
        ' lists.
        File.WriteAllText(filePath, "")
        Program.DoCommand("ID_FastAttachFileBox", filePath)
    End Sub

    <Fact>
    Public Sub NewListItemIsStoredInTheNodesList()
        Dim filePath As String = NewStructure()
        Program.DoCommand("ID_ItemNew")
        ' Two rows: the node's own row plus the new item. After the reopen there are still two, so
        ' the item was stored.
        Assert.Equal(2, Program.ListRows().Length)
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", filePath)
        Program.SelectNode("Structure", "New node")
        Assert.Equal(2, Program.ListRows().Length)
    End Sub

    <Fact>
    Public Sub ClickedListItemIsDeleted()
        NewStructure()
        Program.DoCommand("ID_ItemNew")
        ' Row 1 is the new item, since row 0 is the node's own row.
        Program.ClickListRow(1)
        Program.DoCommand("ID_ItemDelete")
        Assert.Equal(1, Program.ListRows().Length)
    End Sub

    <Fact>
    Public Sub DelRemovesAnItemWhoseCellEditWasLeftWithEscape()
        NewStructure()
        Program.DoCommand("ID_ItemNew")
        Program.ClickListRow(1)
        ' The cell edit is started, then left with Escape, before Delete is pressed.
        Program.TypeInCellAndEscape("Draft")
        Program.PressKey(Keys.Delete)
        ' Delete removes the item, leaving only the node's own row.
        Assert.Equal(1, Program.ListRows().Length)
    End Sub

    <Fact>
    Public Sub ClickedListItemIsPromotedIntoTheTree()
        NewStructure()
        Program.DoCommand("ID_ItemNew")
        Program.ClickListRow(1)
        Program.DoCommand("ID_PromoteNodes")
        ' The promoted item becomes a child node in the tree, and the node's list is back to its
        ' own row.
        Assert.Equal(1, Program.ChildNodes("Structure", "New node").Length)
        Program.SelectNode("Structure", "New node")
        Assert.Equal(1, Program.ListRows().Length)
    End Sub

    <Fact>
    Public Sub TheHistoryShownFromTheSearchTabBesideTheStructureTabIsTheActiveList()
        NewStructure()
        Program.Search("node")
        Program.ShowListTab("History")
        ' The history's toolbar being shown is what marks it as the active list here.
        Assert.True(Program.IsToolbarShown("IntMruBar"))
    End Sub

    <Fact>
    Public Sub TheHistoryShownForAWhileGoesWhenTheRecentDocumentsAreShownForAWhile()
        NewStructure()
        Program.ShowListTab("History")
        Program.ShowListTab("ExtHistory")
        ' No tab whose name starts with "History" is left.
        Assert.DoesNotContain(Program.ListTabs(), Function(t) t.StartsWith("History"))
    End Sub

    <Fact>
    Public Sub ClosingTheMiddleAndThenTheChosenSearchTabLeavesTheFirstWithItsHits()
        NewStructure()
        ' Each search opens its own tab, three in all.
        For Each text As String In {"New", "node", "Structure"}
            Program.Search(text)
        Next
        ' Search tabs are named by the search text in double quotes.
        Program.CloseListTab("""node""")
        Program.CloseListTab("""Structure""")
        ' With the middle and the chosen search tab closed, the Structure tab is active.
        Assert.Equal("Structure", Program.ActiveListTab())
        Program.ShowListTab("""New"" (1)")
        ' The first search tab's name carries its hit count, "(1)", and it still lists its hit.
        Assert.Equal({"New node"}, Program.ListRows())
    End Sub

    <Fact>
    Public Sub ClosingASearchTabLeavesTheTreeOnItsNode()
        NewStructure()
        FastAttachNewFile("hit.txt")
        Program.Search("hit")
        Program.ShowListTab("Structure")
        ' The root is selected in the Structure tab before the search tab is closed.
        Program.SelectNode("Structure")
        Program.CloseListTab("""hit""")
        ' Closing the search tab does not move the tree from the root.
        Assert.Equal("Structure", Program.ActiveNodeText())
    End Sub

    <Fact>
    Public Sub GoToNodeFromASearchHitShownAgainShowsItsNodeWithItsList()
        NewStructure()
        FastAttachNewFile("target.txt")
        Program.SelectNode("Structure")
        Program.Search("target")
        Program.ClickListRow(0)
        ' The hit's node ID and the search tab's name are kept before switching away and back.
        Dim hit As Integer = Program.ActiveListNodeID()
        Dim searchTab As String = Program.ActiveListTab()
        Program.ShowListTab("Structure")
        Program.ShowListTab(searchTab)
        Program.DoCommand("ID_GotoThis")
        Assert.Equal("Structure", Program.ActiveListTab())
        Assert.Equal("New node", Program.ActiveNodeText())
        ' Going to the node from the search tab shown again shows "New node" in the Structure tab,
        ' with the hit as the active row.
        Assert.Equal(hit, Program.ActiveListNodeID())
    End Sub
End Class
