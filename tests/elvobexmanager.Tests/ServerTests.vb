Imports System.IO

''' <summary>
''' The server jobs as the program offers them to a user of the free Basic licence: its commands
''' stay off, so no connection is made to the server.
''' </summary>
<Collection("program")>
Public Class ServerTests
    Private ReadOnly Program As ProgramDriver

    Public Sub New(ByVal running As RunningProgram)
        Program = running.Driver
    End Sub

    <Fact>
    Public Sub BasicLicenceIsRefusedTheServer()
        Program.WaitForMainWindow()
        Dim serverFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(serverFolder)
        Environment.SetEnvironmentVariable("ADODB_SERVER_FOLDER", serverFolder)
        ' Let through, either would ask for the server (a login window the test does not answer) or
        ' make its folder.
        Program.DoCommand("ID_OpenServer")
        Program.DoCommand("ID_ManageServer")
        Assert.False(Program.IsStructureOpen())
        Assert.Empty(Directory.GetFileSystemEntries(serverFolder))
    End Sub
End Class
