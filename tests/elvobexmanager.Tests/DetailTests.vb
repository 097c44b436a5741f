Imports System.IO

''' <summary>
''' The detail pane's notes editor and its commands, on a structure made by the test (File > New:
''' a root "Structure" with one child "New node"). The WebBrowser has no engine under Mono: the
''' editor holds its text without showing it.
''' </summary>
<Collection("program")>
Public Class DetailTests
    Inherits ProgramTests

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    Private Function NewStructure() As String
        Dim filePath As String = Path.Combine(NewFolder(), "Details.nf4")
        Program.DoCommand("ID_New", filePath)
        Return filePath
    End Function

    <Fact>
    Public Sub NotesTypedInTheEditorAreSavedAndLoadedAgain()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.TypeNotes("<p>Typed notes</p>")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", filePath)
        Program.SelectNode("Structure", "New node")
        Assert.Equal("<p>Typed notes</p>", Program.EditorNotes())
    End Sub

    <Fact>
    Public Sub TextFindReportsAWordThatIsNotInTheNotes()
        NewStructure()
        Program.SelectNode("Structure", "New node")
        Assert.Equal({"Find"}, Program.FindInNotes("zebra"))
    End Sub

    <Fact>
    Public Sub TheNotesStyleChosenInTheStyleDialogIsStoredInTheStructure()
        Dim filePath As String = NewStructure()
        Program.SelectNode("Structure", "New node")
        Program.ChooseNotesStyle("Center")
        Program.DoCommand("ID_Close")
        Program.DoCommand("ID_Open", filePath)
        Assert.Contains("text-align: center", Program.NotesStyle())
        Assert.Contains("margin-top: 5pt; margin-bottom: 5pt", Program.NotesStyle())
    End Sub
End Class
