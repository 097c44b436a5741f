' An example automation client: it does a COM client's part for NormMgr4.NormApp and
' NormMgr4.Structure. There is no COM server here: CreateObject makes NormApp in this process, and a
' NormApp made so starts the program in this process, as when COM loads it into a client.
' Arguments: [structure file [documents to attach to the current node ...]], or /word:<Word document>
' to import that document into a structure, as Word asks the program to.
Module ComClient
    Private WithEvents App As NormApp

    <MTAThread>
    Sub Main(ByVal args() As String)
        ' The program's string table, which its Main loads first, before NormApp's notices need it.
        elvobex.manager.languages.Initialize()
        App = CType(CreateObject("NormMgr4.NormApp"), NormApp)
        Dim norm As INormApp = App
        If args.Length > 0 AndAlso args(0).StartsWith("/word:") Then
            norm.Word2Structure(args(0).Substring(6), 0, 0)
            Return
        End If
        ' A structure file is opened as Windows opens one for GetObject(file): a new Structure loads it.
        If args.Length > 0 Then CType([Structure].SharedGetStructureForIPersistFile(), IPersistFile).Load(args(0), 0)

        Dim struct As IStructure = norm.GetCurrentStructure()
        Do While struct Is Nothing
            Threading.Thread.Sleep(500)
            struct = norm.GetCurrentStructure()
        Loop
        norm.Activate()
        Console.WriteLine("{0}: folder {1}, auto folder {2}, inbox {3}, window {4}", struct.Title, struct.ProjectFolder, struct.AutoFolder, struct.InboxFolder, struct.WindowHandle)

        Dim itemGUID As String = Nothing, nodeID As Integer, title As String = Nothing
        struct.GetCurrentNode(itemGUID, nodeID, title)
        Console.WriteLine("Current node {0} {1} {2}", nodeID, itemGUID, title)
        If args.Length > 1 Then
            struct.TransactionStart()
            For Each document As String In args.Skip(1)
                struct.AddReference(DocPath:=document, Title:=IO.Path.GetFileName(document))
            Next
            struct.TransactionCommit()
        End If
        struct.GotoNode(itemGUID, nodeID)
    End Sub

    Private Sub App_CurrentStructureChanged(ByVal newStructure As IStructure) Handles App.CurrentStructureChanged
        Console.WriteLine("CurrentStructureChanged: " & If(newStructure Is Nothing, "none", newStructure.Title))
    End Sub
End Module
