Imports System.IO

''' <summary>
''' Search in the structure and in its documents, import from Word, export to
''' HTML and to Word, each through the program's commands. Word's key is made as Word's setup does.
''' </summary>
<Collection("program")>
Public Class SearchImportExportTests
    Inherits ProgramTests

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes its structures, Word documents
    ''' and exports into a folder of its own.
    ''' </summary>
    Private ReadOnly Folder As String = NewFolder()

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
        ' This runs in the constructor, so every test starts with Word's key in place, including
        ' the tests that never touch Word.
        Program.RegisterWord()
    End Sub

    ''' <summary>
    ''' A Word document of three headings at two levels, each with its text: Alpha (text holding
    ''' "contract") with Beta below it, then Gamma (text holding "contract"); its path.
    ''' </summary>
    Private Function ThreeHeadings() As String
        Dim docPath As String = Path.Combine(Folder, "three.doc")
        ' Each line is a number, a tab, then a text. Lines marked 1 and 2 become headings at those
        ' levels, so Beta (2) goes under Alpha and Gamma (1) is Alpha's sibling. The lines marked
        ' 10 are the text that the contract searches later find.
        File.WriteAllLines(docPath, {"1" & vbTab & "Alpha", "10" & vbTab & "Alpha text of the contract",
                                     "2" & vbTab & "Beta", "10" & vbTab & "Beta text",
                                     "1" & vbTab & "Gamma", "10" & vbTab & "Gamma text of the contract"})
        Return docPath
    End Function

    ''' <summary>A new structure, the Word document of three headings inserted under its first node.</summary>
    Private Sub NewStructureFromWord()
        Program.DoCommand("ID_New", Path.Combine(Folder, "s.nf4"))
        Program.SelectTreeNode("New node")
        ' The headings are inserted under the selected node, which is why "New node" is selected
        ' first.
        Program.ImportFromWord(ThreeHeadings(), False)
    End Sub

    <Fact>
    Public Sub WordHeadingsBecomeTheTree()
        NewStructureFromWord()
        ' TreeNodes indents by two spaces per depth. Alpha, a level-1 heading, sits one depth
        ' below "New node" (four spaces), and Beta sits one depth below Alpha (six spaces).
        Assert.Equal({"Structure", "  New node", "    Alpha", "      Beta", "    Gamma"}, Program.TreeNodes())
    End Sub

    <Fact>
    Public Sub AWordHeadingFollowedByAHeadingGetsNoNotes()
        Program.DoCommand("ID_New", Path.Combine(Folder, "e.nf4"))
        Program.SelectTreeNode("New node")
        Dim docPath As String = Path.Combine(Folder, "bare.doc")
        ' Beta is followed straight away by the Gamma heading, with no 10 line between them, so
        ' Beta has no text of its own.
        File.WriteAllLines(docPath, {"1" & vbTab & "Alpha", "10" & vbTab & "Alpha text", "1" & vbTab & "Beta", "1" & vbTab & "Gamma"})
        Program.ImportFromWord(docPath, False)
        Program.SelectTreeNode("Beta")
        ' The editor's empty notes.
        Assert.Equal("<p>&nbsp;</p>", Program.EditorNotes())
    End Sub

    <Fact>
    Public Sub WordHeadingsInsertedAsSiblingsKeepTheirOrder()
        Program.DoCommand("ID_New", Path.Combine(Folder, "b.nf4"))
        Program.SelectTreeNode("New node")
        ' With asSiblings, Alpha and Gamma take New node's depth (two spaces) and follow it. Beta
        ' stays one depth below Alpha.
        Program.ImportFromWord(ThreeHeadings(), False, asSiblings:=True)
        Assert.Equal({"Structure", "  New node", "  Alpha", "    Beta", "  Gamma"}, Program.TreeNodes())
    End Sub

    <Fact>
    Public Sub SearchFindsTheTwoNodesByAWordInTheirNotesAndNoneForAMissingWord()
        NewStructureFromWord()
        Program.Search("contract")
        ' The tab caption is the quoted search text with its hit count. Alpha's and Gamma's texts
        ' hold "contract" and Beta's does not, which gives 2.
        Assert.Equal("""contract"" (2)", Program.ActiveListTab())
        ' The rows are sorted so that only which nodes were found is checked, not the list's
        ' order.
        Assert.Equal({"Alpha", "Gamma"}, Program.ListRows().OrderBy(Function(t) t))
        Program.Search("nowhere")
        Assert.Equal("""nowhere"" (0)", Program.ActiveListTab())
    End Sub

    <Fact>
    Public Sub SearchInADateSpanFindsOnlyTheFileDatedInIt()
        Program.DoCommand("ID_New", Path.Combine(Folder, "t.nf4"))
        Program.SelectTreeNode("New node")
        Dim older As String = Path.Combine(Folder, "older.txt"), newer As String = Path.Combine(Folder, "newer.txt")
        File.WriteAllText(older, "")
        File.WriteAllText(newer, "")
        ' Only older.txt gets a write time inside the searched span. newer.txt keeps the write
        ' time it had when it was created.
        File.SetLastWriteTime(older, #6/15/2023#)
        ' Both paths are quoted and joined by a space into one answer for the attach box.
        Program.DoCommand("ID_FastAttachFileBox", """" & older & """ """ & newer & """")
        Program.Search("txt", fromDay:=#1/1/2022#, toDay:=#12/31/2024#)
        ' Both file names hold "txt", so only the date span leaves newer.txt out.
        Assert.Equal({"older.txt"}, Program.ListRows())
    End Sub

    <Fact>
    Public Sub QuickFindSearchesForTheTextOfTheFindBox()
        NewStructureFromWord()
        Program.QuickFind("contract")
        Assert.Equal("""contract"" (2)", Program.ActiveListTab())
    End Sub

    <Fact>
    Public Sub FindInBranchFindsNoNodeOutsideTheBranch()
        NewStructureFromWord()
        Program.SelectTreeNode("Alpha")
        ' Gamma's text also holds "contract", but it lies outside Alpha's branch, so Alpha is the
        ' only row.
        Program.Search("contract", key:="ID_FindInBranch")
        Assert.Equal({"Alpha"}, Program.ListRows())
    End Sub

    <Fact>
    Public Sub AnEmptySearchTextSearchesNothing()
        NewStructureFromWord()
        Program.Search("")
        ' A search that ran would show its count in brackets. No bracket in the caption means no
        ' search ran.
        Assert.DoesNotContain("(", Program.ActiveListTab())
    End Sub

    <Fact>
    Public Sub DocumentSearchFindsTheFileHoldingAWord()
        Program.DoCommand("ID_New", Path.Combine(Folder, "d.nf4"))
        Program.SelectTreeNode("New node")
        Dim outside As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Folder, "outside")).FullName, "zebra.txt")
        File.WriteAllText(outside, "a letter about the zebra")
        Program.DoCommand("ID_ItemFileAttach", outside)
        ' "zebra" is in no node title, only inside zebra.txt, so the single hit comes from the
        ' file's contents.
        Program.Search("zebra", True)
        Assert.Equal("""zebra"" (1)", Program.ActiveListTab())
        Assert.Equal({"zebra.txt"}, Program.ListRows())
    End Sub

    <Fact>
    Public Sub HtmlExportHoldsEveryNodeTitleInTreeOrder()
        NewStructureFromWord()
        Dim htmlPath As String = Path.Combine(Folder, "out.htm")
        Program.Export(True, htmlPath)
        Dim html As String = File.ReadAllText(htmlPath)
        ' IndexOf gives -1 for a missing title. Positions such as {120, 340, 410} are already
        ' ascending, which means Alpha, Beta, Gamma appear in tree order.
        Dim positions As Integer() = {"Alpha", "Beta", "Gamma"}.Select(Function(t) html.IndexOf(t)).ToArray()
        Assert.DoesNotContain(-1, positions)
        Assert.Equal(positions.OrderBy(Function(p) p), positions)
    End Sub

    <Fact>
    Public Sub HtmlExportHoldsANodeTitleWithBraces()
        Program.DoCommand("ID_New", Path.Combine(Folder, "b.nf4"))
        Program.SelectTreeNode("New node")
        Program.DoCommand("ID_NodeNew")
        Program.EndLabelEdit("Costs {2024}")
        Dim htmlPath As String = Path.Combine(Folder, "out.htm")
        Program.Export(True, htmlPath)
        ' The braces must come through the export unchanged, as part of the title.
        Assert.Contains("Costs {2024}", File.ReadAllText(htmlPath))
    End Sub

    <Fact>
    Public Sub WordExportReadBackGivesTheHeadings()
        NewStructureFromWord()
        Dim docPath As String = Path.Combine(Folder, "out.doc")
        ' False writes a Word document, where True wrote HTML in the export tests above.
        Program.Export(False, docPath)
        ' The structure is closed first, so the read-back goes into a structure of its own.
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_New", Path.Combine(Folder, "back.nf4"))
        Program.SelectTreeNode("New node")
        Program.ImportFromWord(docPath, False)
        ' The export's top heading is the "New node" it was made under. Read back, it becomes a
        ' second "New node" under the selected one, with Alpha, Beta and Gamma each one depth
        ' deeper than in the first import.
        Assert.Equal({"Structure", "  New node", "    New node", "      Alpha", "        Beta", "      Gamma"}, Program.TreeNodes())
    End Sub

    <Fact>
    Public Sub ExportDialogOffersTheLastBrowsedDocumentsBookmarksAndStartsANewDocumentAgain()
        NewStructureFromWord()
        Dim first As String = Path.Combine(Folder, "first.doc"), second As String = Path.Combine(Folder, "second.doc")
        ' Each document holds one heading and one bookmark line: a name and two numbers, separated
        ' by tabs.
        File.WriteAllLines(first, {"1" & vbTab & "Terms", "bookmark" & vbTab & "terms" & vbTab & "0" & vbTab & "5"})
        File.WriteAllLines(second, {"1" & vbTab & "Costs", "bookmark" & vbTab & "costs" & vbTab & "0" & vbTab & "5"})
        Dim shown As Tuple(Of String(), Boolean) = Program.ExportToBrowsedDocuments(first, second)
        ' Only the bookmark of second.doc, the last document browsed, is offered. Item2 must be
        ' true for the dialog to start a new document again.
        Assert.Equal({"costs"}, shown.Item1)
        Assert.True(shown.Item2)
    End Sub

    <Fact>
    Public Sub AFolderOfTwoSubfoldersBecomesTheSameTreeWithTheFilesAttached()
        Dim tree As String = Directory.CreateDirectory(Path.Combine(Folder, "papers")).FullName
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(tree, "letters")).FullName, "letter.txt"), "a letter")
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(tree, "bills")).FullName, "bill.txt"), "a bill")
        ' The import is a new structure in this window, once no structure is open (one was, and closed).
        Program.DoCommand("ID_New", Path.Combine(Folder, "f.nf4"))
        Program.DoCommand("ID_Close")
        Program.ImportFolder(tree, Path.Combine(Folder, "papers.nf4"))
        ' The two subfolders come out as bills before letters, each with its file as a child node.
        Assert.Equal({"Structure", "  papers", "    bills", "      bill.txt", "    letters", "      letter.txt"}, Program.TreeNodes())
        Program.SelectTreeNode("letter.txt")
        ' The document attached to the letter.txt node holds the original file's text.
        Assert.Equal("a letter", File.ReadAllText(Program.CurrentDocPath()))
    End Sub
End Class
