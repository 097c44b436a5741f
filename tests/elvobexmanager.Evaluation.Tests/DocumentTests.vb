Imports System.IO

''' <summary>
''' Documents on nodes: a file attached to a node, and archived into the structure's folder.
''' </summary>
<Collection("program")>
Public Class DocumentTests
    Inherits ProgramTests

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    ''' <summary>
    ''' Each file sits in a new folder of its own and holds "text of " plus its name, so a copy can
    ''' be recognised by its content. For example, "report.txt" holds "text of report.txt".
    ''' </summary>
    Private Shared Function NewFile(ByVal name As String) As String
        Dim filePath As String = Path.Combine(NewFolder(), name)
        File.WriteAllText(filePath, "text of " & name)
        Return filePath
    End Function

    ''' <summary>A new structure in a folder of its own, its first node selected; its path.</summary>
    Private Function NewStructure() As String
        ' Every structure here has the same file name, which is harmless because each lies in its
        ' own folder.
        Dim structurePath As String = Path.Combine(NewFolder(), "Documents.nf4")
        Program.DoCommand("ID_New", structurePath)
        ' "New node" is selected so that the attach commands of the tests act on it.
        Program.SelectTreeNode("New node")
        Return structurePath
    End Function

    Private Shared Function Native(ByVal filePath As String) As String
        ' Backslashes become forward slashes so the program's document paths can be compared with
        ' paths built in the test. For example, "C:\a\b.txt" becomes "C:/a/b.txt".
        Return filePath.Replace("\", "/")
    End Function

    ''' <summary>
    ''' A new structure with a new file attached to its node and opened (a recent document), closed
    ''' and opened again, the file's node selected; the structure's path.
    ''' </summary>
    Private Function RecentDocumentAfterReopening(ByVal name As String) As String
        Dim structurePath As String = NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile(name))
        ' Opening the attached document makes it a recent document before the structure is closed.
        Program.DoCommand("ID_ItemFileOpen")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' After the reopen, the node titled after the file is selected again, so the tests
        ' continue from the attached document.
        Program.SelectTreeNode(name)
        Return structurePath
    End Function

    ''' <summary>Two new files of one folder attached under the selected node by the file box.</summary>
    Private Sub FastAttachFiles(ByVal first As String, ByVal second As String)
        Dim firstPath As String = NewFile(first)
        ' The second file goes into the first one's folder, so a single file box command can take
        ' both.
        Dim secondPath As String = Path.Combine(Path.GetDirectoryName(firstPath), second)
        File.WriteAllText(secondPath, "text of " & second)
        ' The argument is both paths, each in double quotes, separated by a space. The VB literal
        ' of four quotes yields one quote character.
        Program.DoCommand("ID_FastAttachFileBox", """" & firstPath & """ """ & secondPath & """")
    End Sub

    ''' <summary>
    ''' A new structure with a new file attached to its node, the explorer list in its archive
    ''' folder with the file's row selected; the structure's path.
    ''' </summary>
    Private Function FileInTheExplorerList(ByVal name As String) As String
        Dim structurePath As String = NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile(name))
        Program.ShowListTab("Explorer", True)
        ' The archive folder's row is selected and opened, so the list moves into that folder
        ' before the file's row is selected.
        Program.SelectListRows(Program.AutoFolderName())
        Program.DoCommand("ID_ItemFileOpen")
        Program.SelectListRows(name)
        Return structurePath
    End Function

    ''' <summary>A new file in a folder used as the file inbox, its row selected in the inbox list; its path.</summary>
    Private Function FileInTheInboxList(ByVal name As String) As String
        Dim inboxFile As String = NewFile(name)
        ' The inbox is pointed at the file's own new folder, so the file is the only one there.
        Program.UseFileInbox(Path.GetDirectoryName(inboxFile))
        Program.ShowListTab("FileInbox")
        Program.SelectListRows(name)
        Return inboxFile
    End Function

    ''' <summary>
    ''' A new structure with a new file attached to its node and linked under its root too, the
    ''' document list of the file shown; the file's folder as the program has it.
    ''' </summary>
    Private Function DocListOfAFileOnTwoNodes(ByVal name As String) As String
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile(name))
        ' The folder is read right after the attach, while the attached document is current, and
        ' in the forward-slash form that the other tests compare against.
        Dim folder As String = Path.GetDirectoryName(Native(Program.CurrentDocPath()))
        Program.SelectNode("Structure", name)
        Program.DoCommand("ID_Copy")
        Program.SelectNode("Structure")
        ' Copying the attached node and linking it under the root puts the same document on two
        ' nodes.
        Program.DoCommand("ID_LinkNodesSub")
        Program.SelectNode("Structure", name)
        ' ID_ManageDocument runs with the attached node selected, so the document list shows that
        ' node's document.
        Program.DoCommand("ID_ManageDocument")
        Return folder
    End Function

    <Fact>
    Public Sub AttachedFileIsFoundOnTheNodeAfterReopening()
        Dim structurePath As String = NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("report.txt"))
        ' The path is taken before the close, so the check after the reopen shows that the stored
        ' path is unchanged.
        Dim attached As String = Program.CurrentDocPath()
        Assert.EndsWith("report.txt", attached)
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        Program.SelectTreeNode("report.txt")
        Assert.Equal(attached, Program.CurrentDocPath())
    End Sub

    <Fact>
    Public Sub AFileIsAttachedToATitledNewEntryAndUndoneWithoutAQuestionOrAnError()
        NewStructure()
        Program.DoCommand("ID_ItemNew")
        ' Row 0 is the node's own row, so row 1 is the item just made by ID_ItemNew.
        Program.ClickListRow(1)
        Program.TypeInDetail("txtTitle", "Harbour ledger")
        ' The message count is taken before the attach. A Nothing from DoCommandShowingError
        ' together with an unchanged count is how the test sees that neither a question nor an
        ' error came up.
        Dim asked As Integer = Program.Messages().Length
        Assert.Null(Program.DoCommandShowingError("ID_ItemFileAttach", NewFile("ledger.txt")))
        Assert.Equal(asked, Program.Messages().Length)
        Assert.EndsWith("ledger.txt", Program.CurrentDocPath())
        Program.DoCommand("ID_TreeUndo")
        Assert.Equal(asked, Program.Messages().Length)
        ' The undo takes the document off the item again, so the current document path is empty.
        Assert.Equal("", Program.CurrentDocPath())
    End Sub

    <Fact>
    Public Sub AttachingAFileFromOutsideArchivesItInTheStructureFolder()
        Dim structurePath As String = NewStructure()
        Dim outside As String = NewFile("letter.txt")
        Program.DoCommand("ID_ItemFileAttach", outside)
        Dim attached As String = Native(Program.CurrentDocPath())
        ' The archived copy lies under the structure's folder, not where the outside file was
        ' made.
        Assert.StartsWith(Path.GetDirectoryName(structurePath) & "/", attached)
        Assert.Equal("text of letter.txt", File.ReadAllText(attached))
    End Sub

    <Fact>
    Public Sub DetachRemovesTheDocumentFromTheNode()
        Dim structurePath As String = NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("memo.txt"))
        ' The confirmation that the detach asks for is answered with Yes.
        Program.DoCommandAnswering("ID_ItemDetach", "Yes")
        Assert.Equal("", Program.CurrentDocPath())
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' The node keeps its title after the detach, and only its document is gone, also after the
        ' reopen.
        Program.SelectTreeNode("memo.txt")
        Assert.Equal("", Program.CurrentDocPath())
    End Sub

    <Fact>
    Public Sub FastAttachMakesANodePerFile()
        NewStructure()
        FastAttachFiles("one.txt", "two.txt")
        ' The rows are sorted because only their set is asserted: the node's own row plus one row
        ' per file.
        Assert.Equal({"New node", "one.txt", "two.txt"}, Program.ListRows().OrderBy(Function(t) t))
    End Sub

    <Fact>
    Public Sub AFileFromTheInboxIsMovedIntoTheStructureFolder()
        Dim structurePath As String = NewStructure()
        Dim inboxFile As String = FileInTheInboxList("scan.txt")
        ' Moving from the inbox takes the file out of the inbox folder.
        Program.DoCommand("ListTransportMove")
        Assert.False(File.Exists(inboxFile))
        Program.SelectTreeNode("New node")
        Assert.Contains("scan.txt", Program.ListRows())
        ' The moved file lies in the archive folder named by AutoFolderName inside the structure's
        ' folder.
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(structurePath), Program.AutoFolderName(), "scan.txt")))
    End Sub

    <Fact>
    Public Sub TheZipExportHoldsTheAttachedFiles()
        NewStructure()
        FastAttachFiles("a.txt", "b.txt")
        Program.SelectListRows("a.txt", "b.txt")
        Program.DoCommand("ID_SendToZip")
        ' Only the newest zip in the export folder by write time is read, so zips already there
        ' from other tests do not matter.
        Dim zipPath As String = New DirectoryInfo(Program.ExportFolder()).GetFiles("*.zip").OrderBy(Function(f) f.LastWriteTime).Last().FullName
        Using zip As New ICSharpCode.SharpZipLib.Zip.ZipFile(zipPath)
            ' The zip holds just the two file names, with no folder entries.
            Assert.Equal({"a.txt", "b.txt"}, zip.Cast(Of ICSharpCode.SharpZipLib.Zip.ZipEntry).Select(Function(e) e.Name).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub AFileThatNoLongerExistsIsRefusedWithAMessage()
        NewStructure()
        Dim inboxFile As String = FileInTheInboxList("gone.txt")
        ' The file is deleted after its row is in the inbox list, so the copy command acts on a
        ' row whose file is gone.
        File.Delete(inboxFile)
        Dim before As Integer = Program.Messages().Length
        Program.DoCommand("ListTransportCopy")
        ' Exactly one message is added, and its text is the one the assertion expects.
        Assert.Equal(before + 1, Program.Messages().Length)
        Assert.Equal("Elvobex Manager", Program.Messages().Last())
        Program.SelectTreeNode("New node")
        ' The refused file does not show up in the node's list.
        Assert.DoesNotContain("gone.txt", Program.ListRows())
    End Sub

    <Fact>
    Public Sub ExportedDocumentsAreCopiedIntoADatedFolder()
        NewStructure()
        Program.DoCommand("ID_FastAttachFileBox", NewFile("offer.txt"))
        ' The export runs from a search tab whose hit is the attached document.
        Program.Search("offer")
        Program.SelectListRows("offer.txt")
        Assert.True(Program.IsEnabled("ID_ExportDocs"))
        Program.DoCommand("ID_ExportDocs")
        ' The export folder's subfolders whose names start with today's date as eight digits
        ' (yyyyMMdd) are searched, and the newest by write time is taken.
        Dim folder As DirectoryInfo = New DirectoryInfo(Program.ExportFolder()).GetDirectories(Date.Today.ToString("yyyyMMdd") & "*").OrderBy(Function(d) d.LastWriteTime).Last()
        Assert.Equal("text of offer.txt", File.ReadAllText(Path.Combine(folder.FullName, "offer.txt")))
    End Sub

    <Fact>
    Public Sub TheAttachBoxLinksTheDocumentUnderTheCheckedNode()
        NewStructure()
        Program.DoCommand("ID_FastAttachFileBox", NewFile("plan.txt"))
        Program.SelectListRows("plan.txt")
        ' ID_Multilink opens the attach box for the selected row.
        Program.DoCommand("ID_Multilink")
        ' LinkInAttachBox links under the named node and returns what the box shows as linked.
        Assert.Equal({"New node"}, Program.LinkInAttachBox("New node"))
        Program.SelectTreeNode("New node")
        ' "New node" now lists plan.txt twice: the attached item and its new link.
        Assert.Equal(2, Program.ListRows().Count(Function(t) t = "plan.txt"))
    End Sub

    <Fact>
    Public Sub TheAttachBoxUsedFromASearchTabLeavesTheStructureTabWithAnActiveRow()
        NewStructure()
        Program.DoCommand("ID_FastAttachFileBox", NewFile("leaves.txt"))
        Program.SelectNode("Structure")
        Program.Search("leaves")
        Program.SelectListRows("leaves.txt")
        Program.DoCommand("ID_Multilink")
        ' The link is made while a search tab is active, and the Structure tab is shown only
        ' afterwards.
        Program.LinkInAttachBox("Structure")
        Program.ShowListTab("Structure")
        ' A nonzero ID means the Structure tab's list has an active row.
        Assert.NotEqual(0, Program.ActiveListNodeID())
    End Sub

    <Fact>
    Public Sub TheHoverButtonOfAnOpenStructureOpensTheAttachBox()
        NewStructure()
        ' ClickHoverButton reports whether the button could be clicked, and that is asserted
        ' before the box is checked.
        Assert.True(Program.ClickHoverButton())
        Assert.True(Program.IsAttachBoxShown())
    End Sub

    <Fact>
    Public Sub AnOpenedDocumentIsInTheHistory()
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("minutes.txt"))
        Program.DoCommand("ID_ItemFileOpen")
        Program.ShowListTab("History")
        ' ListRowsWith is given the name it looks for, and the history must hold a row for the
        ' opened document.
        Assert.Contains("minutes.txt", Program.ListRowsWith("minutes.txt"))
    End Sub

    <Fact>
    Public Sub OpeningADocumentWhoseFileIsGoneShowsNotFound()
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("lost.txt"))
        ' The archived copy is deleted through its forward-slash path, so the node still points at
        ' a missing file.
        File.Delete(Native(Program.CurrentDocPath()))
        Program.DoCommand("ID_ItemFileOpen")
        Assert.Equal("File not found", Program.Messages().Last())
        ' The failed open does not make the missing document the current recent document.
        Assert.NotEqual(Program.CurrentDocPath(), Program.CurrentRecentDocPath())
    End Sub

    <Fact>
    Public Sub AFileDeletedInTheInboxIsGone()
        NewStructure()
        Dim inboxFile As String = FileInTheInboxList("draft.txt")
        ' The delete's confirmation is answered with Yes, and both the file and its inbox row must
        ' be gone.
        Program.DoCommandAnswering("ListDocDelete", "Yes")
        Assert.False(File.Exists(inboxFile))
        Assert.DoesNotContain("draft.txt", Program.ListRows())
    End Sub

    <Fact>
    Public Sub TheExplorerListOpensAFolderAndGoesUpAgain()
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("note.txt"))
        Dim archive As String = Program.AutoFolderName()
        Program.ShowListTab("Explorer", True)
        Program.SelectListRows(archive)
        ' Opening the archive folder's row moves the explorer list into that folder, which holds
        ' the attached file.
        Program.DoCommand("ID_ItemFileOpen")
        Assert.Equal({"note.txt"}, Program.ListRowsWith("note.txt"))
        ' Going up shows the archive folder's own row again.
        Program.DoCommand("ID_FolderUp")
        Assert.Contains(archive, Program.ListRowsWith(archive))
    End Sub

    <Fact>
    Public Sub ViewOriginalOpensTheFileTheArchivedCopyCameFrom()
        NewStructure()
        Program.DoCommand("ID_FastAttachFileBox", NewFile("source.txt"))
        Program.SelectListRows("source.txt")
        ' The original file outside the structure is opened, so it appears in the ExtHistory tab
        ' rather than the archived copy.
        Program.DoCommand("ID_ViewOriginal")
        Program.ShowListTab("ExtHistory")
        Assert.Contains("source.txt", Program.ListRowsWith("source.txt"))
    End Sub

    <Fact>
    Public Sub TheDocListShowsEachNodeOfTheDocument()
        NewStructure()
        Program.DoCommand("ID_FastAttachFileBox", NewFile("budget.txt"))
        Program.SelectListRows("budget.txt")
        Program.DoCommand("ID_Multilink")
        Program.LinkInAttachBox("New node")
        Program.SelectTreeNode("New node")
        Program.SelectListRows("budget.txt")
        Program.DoCommand("ID_ManageDocument")
        ' The document list groups one row per node that holds the document. Both the attach and
        ' the link are under "New node", so there are two rows with that title.
        Assert.Equal({"New node", "New node"}, Program.GroupedListRows())
        Assert.True(Program.IsEnabled("ListManageDocRemove"))
        Assert.True(Program.IsEnabled("ID_GotoThis"))
    End Sub

    <Fact>
    Public Sub TheAttachBoxLinksTheRecentDocumentAgainOnItsNextOpening()
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("budget.txt"))
        Program.DoCommand("ID_ItemFileOpen")
        ' Each round opens the attach box for the recent document and links it under the root
        ' once.
        For Each opening As Integer In {1, 2}
            Program.DoCommand("ID_MultilinkGlobal")
            Program.LinkInAttachBox("Structure")
        Next
        Program.SelectNode("Structure")
        ' After the two rounds the root's list must count two rows named budget.txt.
        Assert.Equal(2, Program.ListRows().Count(Function(t) t = "budget.txt"))
    End Sub

    <Fact>
    Public Sub TheDocListIsShownAndReadAgainAfterAnotherTab()
        DocListOfAFileOnTwoNodes("budget.txt")
        ' The attached node and its link both sit under the root, so each of the two rows reads
        ' "Structure".
        Assert.Equal({"Structure", "Structure"}, Program.GroupedListRows())
        Program.ShowListTab("Structure")
        ' The node active in the Structure tab is deleted, which leaves the document on one node.
        Program.DoCommand("ID_NodeDelete")
        Program.SelectNode("Structure", "budget.txt")
        Program.DoCommand("ID_ManageDocument")
        ' Reopening the document list after another tab reads it afresh, and it now has one row.
        Assert.Equal({"Structure"}, Program.GroupedListRows())
    End Sub

    <Fact>
    Public Sub ShowInFileManagerInTheDocListShowsTheFolderOfItsDocument()
        Dim folder As String = DocListOfAFileOnTwoNodes("survey.txt")
        ' ShownByOpener returns what the command hands to the opener, which must be the folder
        ' found when the document was attached.
        Assert.Equal(folder, ShownByOpener(Sub() Program.DoCommand("ListExplorer")))
    End Sub

    <Fact>
    Public Sub TheOpenedDocumentsAreRecentAgainWhenTheStructureIsOpenedAgain()
        ' The shell names a recent document's link after the file: names of this run alone.
        Dim names As String() = {"agenda " & Path.GetRandomFileName() & ".txt", "minutes " & Path.GetRandomFileName() & ".txt"}
        Dim structurePath As String = NewStructure()
        ' Both files are fast-attached and then opened in the order of the array.
        FastAttachFiles(names(0), names(1))
        For Each title As String In names
            Program.SelectListRows(title)
            Program.DoCommand("ID_ItemFileOpen")
        Next
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' The last document opened comes first. Opening agenda and then minutes gives minutes,
        ' agenda as the first two recent documents, compared by file name only.
        Assert.Equal(names.Reverse(), Program.RecentDocs().Take(2).Select(Function(t) Path.GetFileName(t)))
    End Sub

    <Fact>
    Public Sub TheTreeUndoToolNamesTheAttachThenTheTitleTypedAfterIt()
        NewStructure()
        Program.DoCommand("ID_ItemNew")
        Program.ClickListRow(1)
        Program.DoCommand("ID_ItemFileAttach", NewFile("ledger.txt"))
        ' Right after the attach, the undo tool names the attach as its step.
        Assert.Equal("Undo tree change: Attach document", Program.ToolCaption("ID_TreeUndo"))
        Program.TypeInDetail("txtTitle", "Harbour ledger")
        ' Clicking row 0 leaves the item whose title was typed, and after that the tool's caption
        ' is the one the assertion expects.
        Program.ClickListRow(0)
        Assert.Equal("Undo tree change: Undo", Program.ToolCaption("ID_TreeUndo"))
    End Sub

    <Fact>
    Public Sub RemoveFromTheDocListRemovesTheDocumentsEntryOnly()
        NewStructure()
        Program.DoCommand("ID_FastAttachFileBox", NewFile("memo.txt"))
        Program.SelectListRows("memo.txt")
        Program.DoCommand("ID_ManageDocument")
        Program.DoCommandAnswering("ListManageDocRemove", "Yes")
        ' Only the node's own row is left, so the remove took away the document's item while the
        ' node stays.
        Assert.Equal({"New node"}, Program.ListRows())
    End Sub

    <Fact>
    Public Sub RemovingTheSharedEntriesOfAnUnattachedDocumentKeepsItsFile()
        NewStructure()
        Dim inboxFile As String = FileInTheInboxList("loose.txt")
        ' The document list is opened for a file selected in the inbox, which is on no node.
        Program.DoCommand("ID_ManageDocument")
        Assert.True(Program.IsEnabled("ListMultilinkRemove"))
        Program.DoCommandAnswering("ListMultilinkRemove", "Yes")
        ' Removing its shared entries with Yes leaves the inbox file on disk.
        Assert.True(File.Exists(inboxFile))
    End Sub

    <Fact>
    Public Sub TheQuickAttachPanelOffersTheRecentDocumentAndLinksIt()
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("quick.txt"))
        Program.DoCommand("ID_ItemFileOpen")
        ' Hovering returns the panel's texts, and one of them must name the recent document.
        Assert.Contains(Program.HoverOverQuickAttachIcon(), Function(t) t.Contains("quick.txt"))
        Program.ClickCreateReference()
        Program.SelectTreeNode("quick.txt")
        ' After a reference is made, the document shows up in the list of the node titled after
        ' it.
        Assert.Contains("quick.txt", Program.ListRows())
    End Sub

    <Fact>
    Public Sub TheTrayIconInsteadOfTheDesktopButtonOpensTheAttachBox()
        NewStructure()
        ' The desktop button is switched to the taskbar and tray mode, and the Finally switches it
        ' back to hover mode so later tests find the button as before.
        Assert.True(Program.ChooseInDesktopButtonMenu("ShowInTaskbar_Item"))
        Try
            Assert.True(Program.ClickTrayIcon())
            Assert.True(Program.IsAttachBoxShown())
        Finally
            Program.ChooseInDesktopButtonMenu("HoverMode_Item")
        End Try
    End Sub

    <Fact>
    Public Sub TheDocumentChosenInTheRecentDocumentsIsFastAttached()
        NewStructure()
        FastAttachFiles("first.txt", "second.txt")
        For Each title As String In {"first.txt", "second.txt"}
            Program.SelectListRows(title)
            Program.DoCommand("ID_ItemFileOpen")
        Next
        ' second.txt was opened last, so it heads the recent documents. first.txt is then chosen
        ' from further down.
        Assert.Contains("second.txt", Program.RecentDocs().First())
        Program.ChooseRecentDoc("first.txt")
        Program.DoCommand("ID_FastAttachList")
        ' The fast attach adds first.txt again, so the list counts it twice.
        Assert.Equal(2, Program.ListRows().Count(Function(t) t = "first.txt"))
    End Sub

    <Fact>
    Public Sub AFileRenamedInTheExplorerListStaysOnItsNode()
        Dim structurePath As String = FileInTheExplorerList("draft.txt")
        ' RenameInList is given the name without its extension, and the row becomes final.txt.
        Program.RenameInList("final")
        Assert.Contains("final.txt", Program.ListRowsWith("final.txt"))
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        Program.SelectTreeNode("draft.txt")
        ' After a reopen, the node still has its old title, but its document points at the renamed
        ' file, which exists.
        Assert.EndsWith("final.txt", Program.CurrentDocPath())
        Assert.True(File.Exists(Native(Program.CurrentDocPath())))
    End Sub

    <Fact>
    Public Sub AFileMovedInTheExplorerListStaysOnItsNode()
        Dim structurePath As String = FileInTheExplorerList("plan.txt")
        Dim folder As String = Path.GetDirectoryName(structurePath)
        ' The file is moved out of the archive folder into the structure's own folder.
        Program.MoveInList(folder)
        Assert.True(File.Exists(Path.Combine(folder, "plan.txt")))
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        Program.SelectTreeNode("plan.txt")
        ' After a reopen, the node's document path is the moved file's new place.
        Assert.Equal(Path.Combine(folder, "plan.txt"), Native(Program.CurrentDocPath()))
    End Sub

    <Fact>
    Public Sub AFileCopiedInTheExplorerListIsPastedIntoTheInbox()
        FileInTheExplorerList("copy.txt")
        ' ID_Copy runs with the explorer row of the archived file selected.
        Program.DoCommand("ID_Copy")
        Dim inbox As String = NewFolder()
        Program.UseFileInbox(inbox)
        Program.ShowListTab("FileInbox")
        Program.DoCommand("ID_Paste")
        ' Pasting into the inbox tab writes a copy of the file, with its content, into the new
        ' inbox folder.
        Assert.Equal("text of copy.txt", File.ReadAllText(Path.Combine(inbox, "copy.txt")))
        ' The inbox tab is shown again with True before its rows are read, and the pasted file
        ' must be among them.
        Program.ShowListTab("FileInbox", True)
        Assert.Contains("copy.txt", Program.ListRowsWith("copy.txt"))
    End Sub

    <Fact>
    Public Sub WhereAttachedStaysEnabledInTheStructureListWhenTheDocListTabIsHidden()
        DocListOfAFileOnTwoNodes("index.txt")
        ' The document list tab is hidden, then the Structure tab is shown, then the tool is
        ' clicked a second time.
        Program.ClickTool("ID_VwDocList")
        Program.ShowListTab("Structure")
        Program.ClickTool("ID_VwDocList")
        Program.SelectNode("Structure", "index.txt")
        ' With the node selected in the structure list, ID_ManageDocument stays enabled.
        Assert.True(Program.IsEnabled("ID_ManageDocument"))
    End Sub

    <Fact>
    Public Sub ADocumentOpenedInTheSessionStandsOnceInTheHistory()
        ' The shell names a recent document's link after the file: a name of this run alone.
        Dim name As String = "letter " & Path.GetRandomFileName() & ".txt"
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile(name))
        Program.DoCommand("ID_ItemFileOpen")
        Program.ShowListTab("History")
        ' The program reads the link that the open wrote once the folder tells of it.
        Dim until As Date = Date.Now.AddSeconds(3)
        ' The loop waits for a second history row of the name, which should never come, and stops
        ' after at most 3 seconds. This gives the program time to read the link, so the count of
        ' one is not checked too early.
        While Program.ListRowsWith(name).Count(Function(t) t = name) < 2 AndAlso Date.Now < until
            Threading.Thread.Sleep(200)
        End While
        Assert.Equal(1, Program.ListRows().Count(Function(t) t = name))
    End Sub

    <Fact>
    Public Sub ARecentDocumentOpenedAgainIsRemovedFromTheRecentDocuments()
        Dim name As String = "notice " & Path.GetRandomFileName() & ".txt"
        Dim structurePath As String = RecentDocumentAfterReopening(name)
        Program.DoCommand("ID_ItemFileOpen")
        ' The program reads the link written again once the folder tells of it.
        Threading.Thread.Sleep(1000)
        Program.ShowListTab("History")
        Program.SelectListRows(name)
        ' The history entry of the document opened again is removed with Yes.
        Program.DoCommandAnswering("ListRemoveHistoryEntry", "Yes")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' After a reopen, no recent document contains the name.
        Assert.DoesNotContain(Program.RecentDocs(), Function(t) t.Contains(name))
    End Sub

    <Fact>
    Public Sub ARecentDocumentReadAtTheOpeningIsFastAttachedAsTheSameDocument()
        Dim name As String = "ledger " & Path.GetRandomFileName() & ".txt"
        RecentDocumentAfterReopening(name)
        Program.ChooseRecentDoc(name)
        ' The recent document read when the structure was reopened is fast-attached under the
        ' selected node.
        Program.DoCommand("ID_FastAttachList")
        Program.SelectListRows(name)
        Program.DoCommand("ID_ManageDocument")
        ' Two grouped rows in its document list show the fast attach made a second entry of the
        ' same document and not a new one.
        Assert.Equal(2, Program.GroupedListRows().Length)
    End Sub

    <Fact>
    Public Sub OpenInTheDocListOpensItsDocument()
        Dim folder As String = DocListOfAFileOnTwoNodes("review.txt")
        ' Opening from the document list hands the opener the file's path inside the folder found
        ' when it was attached.
        Assert.Equal(Path.Combine(folder, "review.txt"), ShownByOpener(Sub() Program.DoCommand("ID_ItemFileOpen")))
    End Sub

    <Fact>
    Public Sub AttachInTheHistoryShownForAWhileLinksEachSelectedRow()
        Dim structurePath As String = NewStructure()
        FastAttachFiles("north.txt", "south.txt")
        For Each title As String In {"north.txt", "south.txt"}
            Program.SelectListRows(title)
            Program.DoCommand("ID_ItemFileOpen")
        Next
        ' Opened again, the history holds what the recent documents' folder holds.
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        ' "New node" is selected so the history's attach links under it.
        Program.SelectTreeNode("New node")
        Program.ShowListTab("History")
        Program.SelectListRows("north.txt", "south.txt")
        ' Both history rows are selected before ListAttach, so it links each of them.
        Program.DoCommand("ListAttach")
        ' Four rows: the two fast-attached files plus one new link for each.
        Assert.Equal(4, Program.ListRows().Count(Function(t) t = "north.txt" OrElse t = "south.txt"))
    End Sub
End Class
