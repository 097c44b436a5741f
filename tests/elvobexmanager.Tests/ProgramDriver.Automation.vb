''' <summary>The driver's view of automation: the list's active row and a COM client's calls.</summary>
Partial Public Class ProgramDriver
    ''' <summary>The node id of the active row of the active list (0 for none).</summary>
    Public Function ActiveListNodeID() As Integer
        Return OnWindowThread(Function()
                                  Dim row = Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First().ActiveRow
                                  Return If(row Is Nothing, 0, CInt(row.Cells("NodeID").Value))
                              End Function)
    End Function

    ''' <summary>Ticks "Do not show this message again" in the notice that a node hyperlink shows.</summary>
    Public Sub RecallHyperlinkInfo()
        OnWindowThread(Function()
                           GlobalDeclarations.Options.RecallHyperlinkInfo = True
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' Does a COM client's part from this (not the window's) thread: makes NormMgr4.NormApp with
    ''' CreateObject, waits as the example client does until it hands out a current structure, and
    ''' adds the document to it.
    ''' </summary>
    Public Sub AddReferenceThroughCom(ByVal document As String)
        Dim app = CType(CreateObject("NormMgr4.NormApp"), elvobex.manager.COM.INormApp)
        Dim until As Date = Date.Now + Timeout
        While app.GetCurrentStructure() Is Nothing AndAlso Date.Now < until
            Threading.Thread.Sleep(10)
        End While
        app.GetCurrentStructure().AddReference(DocPath:=document)
    End Sub

    ''' <summary>Opens the structure file as Windows does for a client's GetObject(file): IPersistFile.Load of a new Structure.</summary>
    Public Sub LoadThroughCom(ByVal structurePath As String)
        CType(elvobex.manager.COM.Structure.SharedGetStructureForIPersistFile(), Runtime.InteropServices.ComTypes.IPersistFile).Load(structurePath, 0)
    End Sub

    ''' <summary>A COM client's Structure.GotoNode, to the node (and its item) that GetCurrentNode gave.</summary>
    Public Sub GotoNodeThroughCom(ByVal itemGUID As String, ByVal nodeID As Integer)
        CType(CreateObject("NormMgr4.NormApp"), elvobex.manager.COM.INormApp).GetCurrentStructure().GotoNode(itemGUID, nodeID)
    End Sub

    ''' <summary>The item GUID and node id of the current node as a COM client's Structure.GetCurrentNode gives them.</summary>
    Public Function CurrentNodeThroughCom() As Tuple(Of String, Integer)
        Dim itemGUID As String = Nothing, nodeID As Integer, title As String = Nothing
        CType(CreateObject("NormMgr4.NormApp"), elvobex.manager.COM.INormApp).GetCurrentStructure().GetCurrentNode(itemGUID, nodeID, title)
        Return Tuple.Create(itemGUID, nodeID)
    End Function

    ''' <summary>The texts of the program's error window once it shows, which is then closed; Nothing when none shows.</summary>
    Public Function CloseErrorWindow() As String
        Dim until As Date = Date.Now + Timeout
        While Date.Now < until
            Dim shown As Form = Application.OpenForms.OfType(Of ErrorDisplayForm).FirstOrDefault(Function(f) f.Visible)
            If shown IsNot Nothing Then Return CStr(shown.Invoke(Function()
                                                                     Dim texts As String = String.Join(" ", Descendants(shown).Select(Function(c) c.Text))
                                                                     shown.Close()
                                                                     Return texts
                                                                 End Function))
            Threading.Thread.Sleep(200)
        End While
        Return Nothing
    End Function

    ''' <summary>Sends a DDE command to the running program, as another program's DDE client does.</summary>
    Public Sub DdeExecute(ByVal command As String)
        Dim client As New NDde.Client.DdeClient("NormMgr4", "Tests")
        client.Connect()
        client.Execute(command, 20000)
        client.Disconnect()
    End Sub
End Class
