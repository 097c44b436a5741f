Imports System.IO

''' <summary>
''' Automation of the running program: DDE commands from another process, and the COM objects
''' NormApp and Structure as a client reaches them.
''' </summary>
<Collection("program")>
Public Class AutomationTests
    Inherits ProgramTests

    Public Sub New(ByVal running As RunningProgram)
        MyBase.New(running)
    End Sub

    Private Shared Function NewFilePath(ByVal name As String) As String
        Return Path.Combine(NewFolder(), name)
    End Function

    Private Shared Function NewFile(ByVal name As String) As String
        Dim filePath As String = NewFilePath(name)
        ' Writes a short text, so the file exists and is not empty when it is attached.
        File.WriteAllText(filePath, "text of " & name)
        Return filePath
    End Function

    ''' <summary>A new structure, its first node selected; its path.</summary>
    Private Function NewStructure() As String
        ' ID_New creates the structure file at the path. Selecting "New node" puts later
        ' attachments under that node.
        Dim structurePath As String = NewFilePath("Automation.nf4")
        Program.DoCommand("ID_New", structurePath)
        Program.SelectTreeNode("New node")
        Return structurePath
    End Function

    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal what As String)
        ' Polls every 300 ms for up to two minutes, then fails with what as the message. The
        ' commands are carried out by the other process, so their result can arrive late.
        Dim until As Date = Date.Now.AddMinutes(2)
        While Not condition()
            If Date.Now > until Then Throw New TimeoutException(what)
            Threading.Thread.Sleep(300)
        End While
    End Sub

    ''' <summary>Starts the program again, as a user does: that start hands its arguments over and ends.</summary>
    Private Shared Sub SecondStart(ByVal argument As String)
        ' Runs elvobexmanager.exe from the test's base folder under mono. The program path and the
        ' argument are each quoted, so paths with spaces stay one argument.
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "elvobexmanager.exe")
        Using second As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & argument & """") With {.UseShellExecute = False})
            ' Waits up to two minutes for the second start to hand over and end, and expects exit
            ' code 0.
            Assert.True(second.WaitForExit(120000), "The second start did not end.")
            Assert.Equal(0, second.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub DdeOpenFromASecondStartOpensTheFileAndSelectsTheNode()
        Dim structurePath As String = NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("report.txt"))
        ' This is the list node just made by attaching report.txt; the DDE command later asks to
        ' select it.
        Dim node As Integer = Program.ActiveListNodeID()
        Assert.NotEqual(0, node)
        ' The structure is closed, so the open command from the second start must reopen it.
        Program.DoCommand("ID_Close")
        Program.RecallHyperlinkInfo()

        ' The /NORM: argument carries the DDE command as semicolon-separated parts, here cmd, file
        ' and node.
        SecondStart("/NORM:cmd=open;file=" & structurePath & ";node=" & node)
        WaitUntil(Function() Program.IsStructureOpen() AndAlso Program.ActiveListNodeID() = node, "the node was not selected")
    End Sub

    <Fact>
    Public Sub DdeAttachListAddsAListItem()
        NewStructure()
        Program.DdeExecute("cmd=attachlist;path=" & NewFile("minutes.txt"))
        WaitUntil(Function() Program.ListRows().Contains("minutes.txt"), "no list item")
    End Sub

    <Fact>
    Public Sub AddReferenceOfTheCurrentStructureAttachesADocumentToTheCurrentNode()
        NewStructure()
        Program.AddReferenceThroughCom(NewFile("letter.txt"))
        WaitUntil(Function() Program.ListRows().Contains("letter.txt"), "nothing attached")
    End Sub

    <Fact>
    Public Sub DdeOpenOfAMissingFileIsAnsweredWithTheOpenError()
        Dim missing As String = NewFilePath("Missing.nf4")
        Program.DdeExecute("cmd=open;file=" & missing)
        ' Opening a missing file shows an error window; closing it returns its text, which must
        ' hold the file-not-found message.
        Assert.Contains("Could not find file '" & missing & "'", Program.CloseErrorWindow())
        Assert.False(Program.IsStructureOpen())
    End Sub

    <Fact>
    Public Sub GotoNodeOfTheCurrentStructureSelectsTheNodeThatGetCurrentNodeGave()
        NewStructure()
        Program.DoCommand("ID_ItemFileAttach", NewFile("notice.txt"))
        ' Item1 and Item2 are what GetCurrentNode gave through COM, later handed back to GotoNode.
        Dim current As Tuple(Of String, Integer) = Program.CurrentNodeThroughCom()
        ' Moving to the Structure node first proves that GotoNode really changes the selection.
        Program.SelectTreeNode("Structure")
        Assert.NotEqual(current.Item2, Program.ActiveListNodeID())

        Program.GotoNodeThroughCom(current.Item1, current.Item2)
        WaitUntil(Function() Program.ActiveListNodeID() = current.Item2, "the node was not selected")
    End Sub

    <Fact>
    Public Sub AddReferenceWhileAStructureOpensThroughComAttachesOnceItIsOpen()
        Dim structurePath As String = NewStructure()
        ' With the structure closed, LoadThroughCom starts opening it, and AddReference is called
        ' right after, without waiting for the open to finish.
        Program.DoCommand("ID_Close")

        Program.LoadThroughCom(structurePath)
        Program.AddReferenceThroughCom(NewFile("letter.txt"))
        WaitUntil(Function() Program.ListRows().Contains("letter.txt"), "nothing attached")
    End Sub
End Class
