Imports System.IO
Imports System.Threading
Imports elvobex.lib
Imports elvobex.manager.controls
Imports elvobex.manager.GlobalDeclarations

''' <summary>
''' Builds the memory lists on worker threads: the common history from the shell's recent
''' documents, the two history lists from it (documents in the document folder, and the others),
''' and the folder lists (inboxes, explorer) from their folders. A list shows that it is waiting
''' and takes the result through its NotifyAsyncDataComplete on the GUI thread; only the latest
''' request of a list counts. Entries are also appended and removed here.
''' </summary>
Friend Class AsyncListCreator
    Protected mm As MainManager

    ''' <summary>
    ''' The shell's recent documents folder (CSIDL_RECENT).
    ''' </summary>
    Protected Const CSIDL_RECENT As Integer = 8

    Public Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
            Case NfEvent.EventTypeEnum.StartDB
                If mm.HasGui Then AsyncAssembleHistoryList()
        End Select
    End Sub

#Region " Entries "
    ''' <summary>
    ''' Appends di to list; unless allowDuplicates, an entry for the same document (provider and
    ''' path) is taken out first.
    ''' </summary>
    Public Sub AppendMemList(ByVal list As DocInfoList, ByVal di As DocInfoManager, ByVal allowDuplicates As Boolean)
        SyncLock list
            If Not allowDuplicates Then RemoveSameDoc(list, di)
            list.Add(di)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes the entries for the same document as di (provider and path) out of every list given.
    ''' </summary>
    Public Sub RemoveFromDocHistory(ByVal di As DocInfoManager, ByVal ParamArray lists() As DocInfoList)
        For Each list As DocInfoList In lists
            If list Is Nothing Then Continue For
            SyncLock list
                RemoveSameDoc(list, di)
            End SyncLock
        Next
    End Sub

    Protected Shared Sub RemoveSameDoc(ByVal list As DocInfoList, ByVal di As DocInfoManager)
        For i As Integer = list.Count - 1 To 0 Step -1
            Dim other As DocInfoManagerBase = CType(list(i), DocInfoManagerBase)
            If other.ProviderID = di.ProviderID AndAlso String.Compare(other.DocPath, di.DocPath, True) = 0 Then
                list.RemoveAt(i)
            End If
        Next
    End Sub
#End Region

#Region " History "
    ''' <summary>
    ''' Rebuilds the common history (DocListManager.CommonHistoryList) and the attach box's recent
    ''' documents from the shortcuts in the shell's recent documents folder, oldest first.
    ''' </summary>
    Public Sub AsyncAssembleHistoryList()
        Dim dlm As DocListManager = mm.DocOperations.DocListManager
        Dim generation As Integer = dlm.RegisterAsyncDataSource()
        Dim uiGeneration As Integer = dlm.AttachUiManager.RegisterAsyncDataSource()
        dlm.IndicateAsyncWaiting(True)
        dlm.AttachUiManager.IndicateAsyncWaiting()
        StartWorker(Sub()
                        Dim list As DocInfoList = ReadRecentDocs()
                        mm.Form.BeginInvoke(New Util.ParameterlessDelegate(Sub()
                                                                               ' The attach box holds a document of the document folder relative, as
                                                                               ' AddToMemoryList hands it one (the folder is known once the structure is open).
                                                                               Dim uiList As New DocInfoList
                                                                               For Each di As DocInfoManager In list
                                                                                   Dim uiDi As DocInfoManager = CType(di.CreateClone(False), DocInfoManager)
                                                                                   uiDi.NormalizeBasePath()
                                                                                   uiList.Add(uiDi)
                                                                               Next
                                                                               dlm.CommonHistoryList = list
                                                                               dlm.AttachUiManager.DocHistory = uiList
                                                                               dlm.NotifyAsyncDataComplete(generation, True)
                                                                               dlm.AttachUiManager.NotifyAsyncDataComplete(uiGeneration, True)
                                                                           End Sub))
                    End Sub)
    End Sub

    <NonGuiThread()> _
    Protected Function ReadRecentDocs() As DocInfoList
        Dim list As New DocInfoList
        Dim folder As String = ShellFolders.GetShellFolder(CSIDL_RECENT, False)
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return list
        Dim links As New List(Of FileInfo)(New DirectoryInfo(folder).GetFiles("*.lnk"))
        links.Sort(Function(a, b) a.LastWriteTime.CompareTo(b.LastWriteTime))
        For Each link As FileInfo In links
            Dim target As String = New ShellShortcut(link.FullName).Path
            If String.IsNullOrEmpty(target) Then Continue For
            Dim di As New DocInfoManager(mm)
            di.ProviderID = ProviderEnum.LocalByPath
            di.AbsolutePath = True
            di.DocPath = target
            di.IsHistoryEntry = True
            di.DetectFileType()
            di.LinkedToBy = link.FullName
            di.AddDate = link.LastWriteTime
            If di.DocType <> DocTypeEnum.Rar Then AppendMemList(list, di, False)
        Next
        Return list
    End Function
#End Region

#Region " Memory lists "
    ''' <summary>
    ''' Rebuilds a folder list (inbox, explorer) from its folder; or, given the internal and the
    ''' external history list, both from the common history: entries in the document folder go
    ''' (relative) to listCtrl, the others to secondListCtrl.
    ''' </summary>
    Public Sub AsyncAssembleMemoryList(ByVal listCtrl As MemoryListControl, ByVal secondListCtrl As MemoryListControl)
        Dim dlm As DocListManager = mm.DocOperations.DocListManager
        Dim generation As Integer = listCtrl.RegisterAsyncDataSource()
        listCtrl.IndicateAsyncWaiting(True)
        Dim secondGeneration As Integer
        If secondListCtrl IsNot Nothing Then
            secondGeneration = secondListCtrl.RegisterAsyncDataSource()
            secondListCtrl.IndicateAsyncWaiting(True)
        End If
        Dim folder As String = listCtrl.CurrentPath
        Dim baseFolder As String = listCtrl.BasePath
        Dim isFolder As Boolean = listCtrl.IsFolder
        StartWorker(Sub()
                        Dim list As New DocInfoList
                        Dim secondList As New DocInfoList
                        If isFolder Then
                            list = ReadFolder(folder, baseFolder)
                        Else
                            ' The common history may still be being read.
                            Do While dlm.CommonHistoryListAsyncWaiting
                                Thread.Sleep(10)
                            Loop
                            For Each di As DocInfoManager In dlm.CommonHistoryList
                                Dim relativized As DocInfoManager = CType(di.CreateClone(False), DocInfoManager)
                                relativized.NormalizeBasePath()
                                If relativized.AbsolutePath Then secondList.Add(di) Else list.Add(relativized)
                            Next
                        End If
                        mm.Form.BeginInvoke(New MemoryListControl.NotifyAsyncDataDelegate(AddressOf listCtrl.NotifyAsyncDataComplete), generation, list, True)
                        If secondListCtrl IsNot Nothing Then
                            mm.Form.BeginInvoke(New MemoryListControl.NotifyAsyncDataDelegate(AddressOf secondListCtrl.NotifyAsyncDataComplete), secondGeneration, secondList, True)
                        End If
                    End Sub)
    End Sub

    ''' <summary>
    ''' Reads the folder of a list again (name: the list's key, "Explorer", "FileInbox",
    ''' "MailInbox"; listCtrl Nothing: the list of that key).
    ''' </summary>
    Public Sub RefreshInbox(ByVal name As String, ByVal listCtrl As MemoryListControl)
        If listCtrl Is Nothing Then listCtrl = TryCast(mm.Form.ListTabControl.GetList(name), MemoryListControl)
        If listCtrl Is Nothing Then Return
        AsyncAssembleMemoryList(listCtrl, Nothing)
    End Sub

    <NonGuiThread()> _
    Protected Function ReadFolder(ByVal folder As String, ByVal baseFolder As String) As DocInfoList
        Dim list As New DocInfoList
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return list
        For Each entry As String In Directory.GetFileSystemEntries(folder)
            Dim di As DocInfoManager = DocInfoManager.FromFsPath(mm, entry, False, baseFolder)
            If di.DocType <> DocTypeEnum.Rar Then list.Add(di)
        Next
        Return list
    End Function
#End Region

    Protected Sub StartWorker(ByVal work As ThreadStart)
        Dim th As New Thread(work)
        th.IsBackground = True
        th.Name = "AsyncListCreator"
        th.Start()
    End Sub
End Class
