Imports System.IO

''' <summary>
''' The structure file jobs that need more than the Basic licence: Refresh, for several users.
''' </summary>
<Collection("program")>
Public Class StructureFileTests
    Private ReadOnly Program As ProgramDriver

    Public Sub New(ByVal running As RunningProgram)
        Program = running.Driver
    End Sub

    <Fact>
    Public Sub RefreshShowsAnotherUsersChange()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim filePath As String = Path.Combine(folder, "Shared.nf4")
        Program.DoCommand("ID_New", filePath)
        Try
            Program.SelectNode("Structure")
            ' Another user renames the node in the file.
            Dim connection As New ADODB.Connection
            connection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filePath
            connection.Open()
            connection.Execute("UPDATE Items SET Title = 'Renamed elsewhere' WHERE Title = 'New node'")
            connection.Close()
            Program.DoCommand("ID_Refresh")
            Assert.Equal({"Renamed elsewhere"}, Program.ChildNodes("Structure"))
        Finally
            Program.DoCommand("ID_Close")
        End Try
    End Sub
End Class
