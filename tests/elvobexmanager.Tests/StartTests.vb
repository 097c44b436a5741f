Imports System.IO

''' <summary>
''' The start as a user with a stored licence meets it, and the structure file jobs it leads to:
''' File > New from the template, Close, Open.
''' </summary>
<Collection("program")>
Public Class StartTests
    Private ReadOnly Running As RunningProgram
    Private ReadOnly Program As ProgramDriver

    Public Sub New(ByVal running As RunningProgram)
        Me.Running = running
        Program = running.Driver
    End Sub

    Private Shared Function NewFilePath() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, "Test structure.nf4")
    End Function

    <Fact>
    Public Sub StartWithStoredBasicLicenceShowsTheMainWindow()
        Assert.NotNull(Running.Caption)
        Assert.Contains("Basic", Running.Caption)
    End Sub

    <Fact>
    Public Sub NewThenCloseLeavesANewStructureFile()
        Dim filePath As String = NewFilePath()
        Program.DoCommand("ID_New", filePath)
        Assert.True(Program.IsStructureOpen())
        Program.DoCommand("ID_Close")
        Assert.False(Program.IsStructureOpen())
        Assert.True(New FileInfo(filePath).Length > 0)
    End Sub

    <Fact>
    Public Sub OpenShowsTheRootInTheTree()
        Dim filePath As String = NewFilePath()
        Program.DoCommand("ID_New", filePath)
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", filePath)
        Assert.True(Program.IsStructureOpen())
        Assert.Equal({"Structure"}, Program.TreeTopNodes())
    End Sub
End Class
