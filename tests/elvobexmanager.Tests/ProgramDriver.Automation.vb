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
    ''' CreateObject and adds the document to its current structure.
    ''' </summary>
    Public Sub AddReferenceThroughCom(ByVal document As String)
        Dim app = CType(CreateObject("NormMgr4.NormApp"), elvobex.manager.COM.INormApp)
        app.GetCurrentStructure().AddReference(DocPath:=document)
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

    ''' <summary>Opens the structure file as Windows does for a client's GetObject(file): IPersistFile.Load of a new Structure.</summary>
    Public Sub LoadThroughCom(ByVal structurePath As String)
        CType(elvobex.manager.COM.Structure.SharedGetStructureForIPersistFile(), Runtime.InteropServices.ComTypes.IPersistFile).Load(structurePath, 0)
    End Sub

    ''' <summary>
    ''' Drops the structure file on a new Structure as an OLE drag source (a file manager) does,
    ''' through its IDropTarget: the drag data holds the file's name as "FileNameW" in global memory.
    ''' </summary>
    Public Sub DropThroughCom(ByVal structurePath As String)
        CType(elvobex.manager.COM.Structure.SharedGetStructureForIPersistFile(), COMDefs.IDropTarget).Drop(New FileNameData(structurePath), 0, 0, 0, DragDropEffects.Copy)
    End Sub

    ''' <summary>OLE drag data of one file name, given in any format asked for as Unicode text in global memory.</summary>
    Private Class FileNameData
        Implements Runtime.InteropServices.ComTypes.IDataObject

        Private ReadOnly myName As String

        Public Sub New(ByVal name As String)
            myName = name
        End Sub

        Public Sub GetData(ByRef format As Runtime.InteropServices.ComTypes.FORMATETC, ByRef medium As Runtime.InteropServices.ComTypes.STGMEDIUM) Implements Runtime.InteropServices.ComTypes.IDataObject.GetData
            medium.tymed = Runtime.InteropServices.ComTypes.TYMED.TYMED_HGLOBAL
            medium.unionmember = Runtime.InteropServices.Marshal.StringToHGlobalUni(myName)
        End Sub

        Public Sub GetDataHere(ByRef format As Runtime.InteropServices.ComTypes.FORMATETC, ByRef medium As Runtime.InteropServices.ComTypes.STGMEDIUM) Implements Runtime.InteropServices.ComTypes.IDataObject.GetDataHere
            Throw New NotSupportedException()
        End Sub

        Public Function QueryGetData(ByRef format As Runtime.InteropServices.ComTypes.FORMATETC) As Integer Implements Runtime.InteropServices.ComTypes.IDataObject.QueryGetData
            Return 0
        End Function

        Public Function GetCanonicalFormatEtc(ByRef formatIn As Runtime.InteropServices.ComTypes.FORMATETC, ByRef formatOut As Runtime.InteropServices.ComTypes.FORMATETC) As Integer Implements Runtime.InteropServices.ComTypes.IDataObject.GetCanonicalFormatEtc
            Throw New NotSupportedException()
        End Function

        Public Sub SetData(ByRef formatIn As Runtime.InteropServices.ComTypes.FORMATETC, ByRef medium As Runtime.InteropServices.ComTypes.STGMEDIUM, ByVal release As Boolean) Implements Runtime.InteropServices.ComTypes.IDataObject.SetData
            Throw New NotSupportedException()
        End Sub

        Public Function EnumFormatEtc(ByVal direction As Runtime.InteropServices.ComTypes.DATADIR) As Runtime.InteropServices.ComTypes.IEnumFORMATETC Implements Runtime.InteropServices.ComTypes.IDataObject.EnumFormatEtc
            Throw New NotSupportedException()
        End Function

        Public Function DAdvise(ByRef pFormatetc As Runtime.InteropServices.ComTypes.FORMATETC, ByVal advf As Runtime.InteropServices.ComTypes.ADVF, ByVal adviseSink As Runtime.InteropServices.ComTypes.IAdviseSink, ByRef connection As Integer) As Integer Implements Runtime.InteropServices.ComTypes.IDataObject.DAdvise
            Throw New NotSupportedException()
        End Function

        Public Sub DUnadvise(ByVal connection As Integer) Implements Runtime.InteropServices.ComTypes.IDataObject.DUnadvise
            Throw New NotSupportedException()
        End Sub

        Public Function EnumDAdvise(ByRef enumAdvise As Runtime.InteropServices.ComTypes.IEnumSTATDATA) As Integer Implements Runtime.InteropServices.ComTypes.IDataObject.EnumDAdvise
            Throw New NotSupportedException()
        End Function
    End Class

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
