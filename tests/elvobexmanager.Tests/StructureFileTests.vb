Imports System.IO

''' <summary>
''' The structure file jobs from the main window's commands (File menu and Tools > Compact), on
''' structures made by the test (File > New from the template: a root "Structure" with one child
''' "New node").
''' </summary>
<Collection("program")>
Public Class StructureFileTests
    Inherits ProgramTests

    Private ReadOnly Folder As String = NewFolder()

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    Public Overrides Sub Dispose()
        Program.SetBackupFolder(Nothing, False)
        MyBase.Dispose()
    End Sub

    ''' <summary>A new structure of that name in the test's folder, open; its path.</summary>
    Private Function NewStructure(ByVal name As String) As String
        Dim filePath As String = Path.Combine(Folder, name & ".nf4")
        Program.DoCommand("ID_New", filePath)
        Return filePath
    End Function

    ''' <summary>A new structure given the password "secret" (File > Password), then closed; its path.</summary>
    Private Function ClosedStructureWithPassword(ByVal name As String) As String
        Dim filePath As String = NewStructure(name)
        Program.DoCommandFillingForms("ID_Password", "PasswordForm", Nothing, {"secret", "secret"})
        Program.DoCommand("ID_Close")
        Return filePath
    End Function

    ''' <summary>A new node after "New node", with that title.</summary>
    Private Sub AddNode(ByVal title As String)
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_NodeNew")
        Program.EndLabelEdit(title)
    End Sub

    <Fact>
    Public Sub SaveAsGivesAFileThatOpensWithTheSameNodes()
        NewStructure("Original")
        AddNode("Copied")
        Dim copy As String = Path.Combine(Folder, "Copy.nf4")
        Program.DoCommand("ID_SaveAs", copy)
        Assert.Equal(copy, Program.StructureFile())
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", copy)
        Assert.Equal({"New node", "Copied"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub TheStructureIdOfTheOriginalOfASaveAsStillOpensTheOriginal()
        Dim original As String = NewStructure("Original")
        Dim id As String = Program.StructureID()
        Program.DoCommand("ID_SaveAs", Path.Combine(Folder, "Copy.nf4"))
        Program.DoCommand("ID_Close")
        Program.DdeExecute("cmd=open;struct=" & id)
        ' The open runs on the window's thread after the command returns; the caption names it once it is done.
        Dim until As Date = Date.Now.AddSeconds(30)
        While Not Program.WindowCaption().StartsWith("Original") AndAlso Date.Now < until
            Threading.Thread.Sleep(300)
        End While
        Assert.Equal(original, Program.StructureFile())
    End Sub

    <Fact>
    Public Sub BackupMadeOnCloseIsRestored()
        ' With the default option (no backup folder of its own) backups go to the temporary folder.
        Dim filePath As String = NewStructure("Backed up")
        Program.SetBackupFolder(Nothing, True)
        AddNode("Kept")
        Program.DoCommand("ID_Close")
        Dim backup As String = Path.Combine(Path.GetTempPath(), "Backed up.nf4")
        Assert.True(File.Exists(backup))

        File.Delete(filePath)
        Program.DoCommandAnsweringFiles("ID_RestoreBackup", backup, filePath)
        Assert.Equal(filePath, Program.StructureFile())
        Assert.Equal({"New node", "Kept"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub OpenBackupFolderShowsTheFolder()
        ' The desktop's opener (xdg-open) shows the folder.
        Dim backups As String = Path.Combine(Folder, "Backups")
        Directory.CreateDirectory(backups)
        Program.SetBackupFolder(backups, False)
        NewStructure("Shown")
        Assert.Equal(backups, ShownByOpener(Sub() Program.DoCommand("ID_OpenBackupFolder")))
    End Sub

    <Fact>
    Public Sub CompactionKeepsTheNodes()
        NewStructure("Compacted")
        AddNode("Kept")
        Program.DoCommand("ID_FileCompact")
        Assert.True(Program.IsStructureOpen())
        Assert.Equal({"New node", "Kept"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub ReadOnlyOpenRefusesAnEdit()
        Dim filePath As String = NewStructure("Read only")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_OpenReadOnly", filePath)
        Assert.Contains(languages.GetString(671), Program.WindowCaption())
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_NodeNew")
        Assert.Equal({"New node"}, Program.ChildNodes("Structure"))
    End Sub

    <Fact>
    Public Sub RecentFileReopens()
        Dim first As String = NewStructure("First")
        Dim second As String = NewStructure("Second")
        Program.DoCommand("ID_MRU2")
        Assert.Equal(first, Program.StructureFile())
        Program.DoCommand("ID_MRU2")
        Assert.Equal(second, Program.StructureFile())
    End Sub

    <Fact>
    Public Sub PasswordIsAskedOnOpen()
        Dim filePath As String = ClosedStructureWithPassword("Locked")
        Program.DoCommandFillingForms("ID_Open", "Form", filePath, {"secret"})
        Assert.True(Program.IsStructureOpen())
    End Sub

    <Fact>
    Public Sub PrivilegedOpenAsksThePasswordAndIsListedAsPrivileged()
        Dim filePath As String = ClosedStructureWithPassword("Privileged")
        Program.DoCommandFillingForms("ID_OpenPrivileged", "Form", filePath, {"secret"})
        Assert.Equal(filePath, Program.StructureFile())
        Assert.EndsWith("[" & languages.GetString(971) & "]", Program.ToolCaption("ID_MRU1"))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsAskedAgainAndNoneCancelsTheOpen()
        Dim filePath As String = ClosedStructureWithPassword("Locked")
        Program.DoCommandFillingForms("ID_Open", "Form", filePath, {"wrong"}, {""})
        Assert.False(Program.IsStructureOpen())
    End Sub

    <Fact>
    Public Sub PropertiesAreStoredInTheStructure()
        Dim filePath As String = NewStructure("Described")
        Program.DoCommandFillingForms("ID_FileProperties", "StructurePropertiesForm", Nothing, {Nothing, "Ann Author"})
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", filePath)
        Dim shown As String() = Program.DoCommandFillingForms("ID_FileProperties", "StructurePropertiesForm", Nothing, New String() {})
        Assert.Equal("Ann Author", shown(1))
    End Sub

    <Fact>
    Public Sub NextWindowMovesTheFocusToTheNextPane()
        NewStructure("Panes")
        Program.SelectNode("Structure", "New node")
        Assert.Equal("tree", Program.FocusedPane())
        Program.DoCommand("ID_NextWindow")
        Assert.NotEqual("tree", Program.FocusedPane())
    End Sub

    <Fact>
    Public Sub SecondStructureOpensInAWindowOfItsOwn()
        Dim first As String = NewStructure("First window")
        Program.DoCommand("ID_Close")
        Dim second As String = NewStructure("Second window")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", first)
        Assert.True(Program.StartNewWindow({second}))
        Try
            Assert.Equal({first, second}, Program.WindowFiles())
            ' A structure open in a window is not opened a second time: its window comes forward.
            Program.DoCommand("ID_Open", first)
            Assert.Equal({first, second}, Program.WindowFiles())
        Finally
            Program.CloseOtherWindows()
        End Try
    End Sub

    <Fact>
    Public Sub ExportedBranchOpensAsANewStructure()
        NewStructure("Source")
        Program.SelectNode("Structure", "New node")
        Program.DoCommand("ID_NodeNewSub")
        Program.EndLabelEdit("Exported")
        Program.SelectNode("Structure", "New node", "Exported")
        Dim exported As String = Path.Combine(Folder, "Exported.nf4")
        Try
            Program.ExportBranches(exported)
            Assert.Equal(exported, Program.StructureFile())
            Assert.Equal({"Exported"}, Program.ChildNodes("Structure"))
        Finally
            Program.CloseOtherWindows()
        End Try
    End Sub
End Class
