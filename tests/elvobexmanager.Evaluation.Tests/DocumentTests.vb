Imports System.IO

''' <summary>
''' Documents on nodes: a file attached to a node, and archived into the structure's folder.
''' </summary>
<Collection("program")>
Public Class DocumentTests
    Implements IDisposable

    Private ReadOnly Program As ProgramDriver

    Public Sub New(ByVal running As RunningProgram)
        Program = running.Driver
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Program.IsStructureOpen() Then Program.DoCommand("ID_Close")
    End Sub

    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function NewFile(ByVal name As String) As String
        Dim filePath As String = Path.Combine(NewFolder(), name)
        File.WriteAllText(filePath, "text of " & name)
        Return filePath
    End Function

    ''' <summary>A new structure in a folder of its own, its first node selected; its path.</summary>
    Private Function NewStructure() As String
        Dim structurePath As String = Path.Combine(NewFolder(), "Documents.nf4")
        Program.DoCommand("ID_New", structurePath)
        Program.SelectTreeNode("New node")
        Return structurePath
    End Function

    Private Shared Function Native(ByVal filePath As String) As String
        Return filePath.Replace("\", "/")
    End Function

    <Fact>
    Public Sub AttachedFileIsFoundOnTheNodeAfterReopening()
        Dim structurePath As String = NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("report.txt"))
        Dim attached As String = Program.CurrentDocPath()
        Assert.EndsWith("report.txt", attached)
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", structurePath)
        Program.SelectTreeNode("report.txt")
        Assert.Equal(attached, Program.CurrentDocPath())
    End Sub

    <Fact>
    Public Sub AttachingAFileFromOutsideArchivesItInTheStructureFolder()
        Dim structurePath As String = NewStructure()
        Dim outside As String = NewFile("letter.txt")
        Program.DoCommand("ID_ItemFileAttach", outside)
        Dim attached As String = Native(Program.CurrentDocPath())
        Assert.StartsWith(Path.GetDirectoryName(structurePath) & "/", attached)
        Assert.Equal("text of letter.txt", File.ReadAllText(attached))
    End Sub
End Class
