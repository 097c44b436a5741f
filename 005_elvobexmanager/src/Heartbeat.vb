Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.controls

''' <summary>
''' Watches, while a structure is open, the folders behind the memory lists: the recent
''' documents (a new or rewritten shortcut there goes into the history) and the file and mail inboxes (a
''' change there refreshes the inbox's list). Stop and Resume pause it while the program changes
''' these folders itself; pauses nest.
''' </summary>
Friend Class Heartbeat
    Protected mm As MainManager
    Protected Paused As New CountingSwitch
    Protected Watchers As New List(Of FileSystemWatcher)

    ''' <summary>
    ''' The shell's recent documents folder (CSIDL_RECENT).
    ''' </summary>
    Protected Const CSIDL_RECENT As Integer = 8

    Public Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
            Case NfEvent.EventTypeEnum.StartDB
                Watch(ShellFolders.GetShellFolder(CSIDL_RECENT, False), "*.lnk", AddressOf RecentDocs_Changed)
                Watch(mm.DocOperations.FileInboxFolder, "*", AddressOf Inbox_Changed)
                Watch(mm.DocOperations.MailInboxFolder, "*", AddressOf Inbox_Changed)
            Case NfEvent.EventTypeEnum.FinishDB, NfEvent.EventTypeEnum.FinishApp
                For Each w As FileSystemWatcher In Watchers
                    w.Dispose()
                Next
                Watchers.Clear()
        End Select
    End Sub

    ''' <summary>
    ''' Pauses the watching (the program is about to change a watched folder).
    ''' </summary>
    Public Sub [Stop]()
        Paused.Activate()
    End Sub

    ''' <summary>
    ''' Ends a pause begun with Stop.
    ''' </summary>
    Public Sub [Resume]()
        Paused.Deactivate()
    End Sub

    Protected Sub Watch(ByVal folder As String, ByVal filter As String, ByVal handler As FileSystemEventHandler)
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return
        Try
            ' The program joins paths with "\"; a watcher on such a path raises nothing under Mono.
            Dim w As New FileSystemWatcher(folder.Replace("\"c, Path.DirectorySeparatorChar), filter)
            w.SynchronizingObject = mm.Form
            AddHandler w.Created, handler
            AddHandler w.Deleted, handler
            AddHandler w.Renamed, AddressOf Watcher_Renamed
            ' A shortcut written again (a recent document opened again) is taken as a new one.
            If filter = "*.lnk" Then AddHandler w.Changed, handler
            w.EnableRaisingEvents = True
            Watchers.Add(w)
        Catch ex As Exception
            AppServices.DebugDisplayException(Nothing, ex, NormDebug, False, Nothing, True)
        End Try
    End Sub

    Private Sub Watcher_Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs)
        Dim w As FileSystemWatcher = CType(sender, FileSystemWatcher)
        If w.Filter = "*.lnk" Then
            RecentDocs_Changed(sender, e)
        Else
            Inbox_Changed(sender, e)
        End If
    End Sub

    Private Sub RecentDocs_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        If Paused.Active OrElse Not mm.FullStructureUiPresent Then Return
        If e.ChangeType = WatcherChangeTypes.Deleted Then Return
        mm.DocOperations.DocListManager.AddFromRecentDocs(e.FullPath)
    End Sub

    Private Sub Inbox_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        If Paused.Active OrElse Not mm.FullStructureUiPresent Then Return
        mm.DocOperations.DocListManager.RefreshInbox(e.FullPath, Nothing)
    End Sub
End Class
