' Keeps the in-memory document history lists in step with the attach UI, the history list
' controls, inbox lists and the Windows recent-documents folder. Events passed to HandleEvent
' supply the MainManager and DocOperations, and are forwarded to AttachUiManager and
' AsyncListCreator, so StartApp must arrive before any method that uses mm. Asynchronous rebuilds
' of the common history follow a generation protocol: RegisterAsyncDataSource hands out a number
' and IndicateAsyncWaiting(True) hides the list. NotifyAsyncDataComplete then shows the list
' again, but only for the newest generation. Additions go through AddToMemoryList and deletions
' through InternalDeleteFromRecentDocs, both via AsyncListCreator.
Option Compare Text
Option Explicit On 

Imports System.IO
Imports System.Threading
Imports elvobex.manager.apps
Imports elvobex.manager.controls
Imports elvobex.manager.languages
Imports elvobex.lib

Friend Class DocListManager
    Protected mm As MainManager
    Protected DocOps As DocOperations

    ''' <summary>
    ''' Backing store for CommonHistoryList; readers should use the property, which hides this list
    ''' while an asynchronous rebuild is pending.
    ''' </summary>
    Protected myCommonHistoryList As DocInfoList
    ''' <summary>
    ''' Last number handed out by RegisterAsyncDataSource; completions carrying any other number are
    ''' ignored.
    ''' </summary>
    Protected CommonHistoryListGeneration As Integer
    ''' <summary>
    ''' Held as an Integer so Thread.VolatileRead/VolatileWrite can be used; a Boolean True is
    ''' stored as -1 and CBool turns any nonzero value back into True.
    ''' </summary>
    Protected myCommonHistoryListAsyncWaiting As Integer
    Public Const ResolveConnectedFilesInExtHistory As Boolean = False

    Public ReadOnly AttachUiManager As New AttachUiManager()

    Public ReadOnly AsyncListCreator As New AsyncListCreator

    Sub New()

    End Sub

    Public Sub IndicateAsyncWaiting(ByVal waiting As Boolean)
        Thread.VolatileWrite(myCommonHistoryListAsyncWaiting, waiting)
    End Sub

    Public ReadOnly Property CommonHistoryListAsyncWaiting() As Boolean
        Get
            Return CBool(Thread.VolatileRead(myCommonHistoryListAsyncWaiting))
        End Get
    End Property

    Public Delegate Sub NotifyAsyncDataDelegate(ByVal generation As Integer, ByVal success As Boolean)

    Public Sub NotifyAsyncDataComplete(ByVal generation As Integer, ByVal success As Boolean)
        ' Drops completions from superseded rebuilds: after two registrations returned 1 and 2, a
        ' completion for generation 1 leaves the waiting flag set.
        If CommonHistoryListGeneration <> generation Then Return

        Thread.VolatileWrite(myCommonHistoryListAsyncWaiting, False)
        Try
            AttachUiManager.FireUpdateRecentDocs()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub DebugPrintDocList(ByVal list As DocInfoList)
        For Each di As DocInfoManagerBase In list
            Debug.WriteLine(di.GetType.Name & " " & Path.GetFileName(di.DocPath))
        Next
    End Sub

    <NonGuiThread()>
    Public Function RegisterAsyncDataSource() As Integer
        ' Atomic increment, so rebuilds started on different threads each get a distinct
        ' generation and only the latest one can clear the waiting state.
        Return Interlocked.Increment(CommonHistoryListGeneration)
    End Function

    Friend Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                ' Every later member that touches mm or DocOps depends on this event having been
                ' handled first.
                mm = ev.MainManager
                DocOps = mm.DocOperations
            Case NfEvent.EventTypeEnum.StartDB
            Case NfEvent.EventTypeEnum.FinishDB
        End Select

        AttachUiManager.HandleEvent(ev)
        AsyncListCreator.HandleEvent(ev)
    End Sub

    Public Sub RefreshHistoryVisuals(ByVal absolute As Boolean, ByVal relative As Boolean)
        With mm.Form.ListTabControl
            If absolute Then .ExtHistoryList.RefreshList()
            If relative Then .HistoryList.RefreshList()
        End With

        AttachUiManager.FireUpdateRecentDocs()
    End Sub

#Region "Remove from recent docs"

    ''' <summary>
    ''' deletes a docinfomanagerbase from the de-facto recent history. don't use directly
    ''' </summary>
    ''' <remarks>does not update visuals</remarks>
    Friend Function InternalDeleteFromRecentDocs(ByVal di As DocInfoManager) As Boolean
        ' Returning Nothing from a Boolean function yields False, so detached or missing entries
        ' report failure to the caller.
        If di Is Nothing Then Return Nothing
        If Not di.IsDocAttached Then Return Nothing

        AttachUiManager.RemoveRecentDocInUI(di)

        If mm IsNot Nothing Then
            With mm.Form.ListTabControl
                ' Removes the entry from the common history, both history list controls and the
                ' attach UI history in one pass; this is skipped when no MainManager is set yet.
                AsyncListCreator.RemoveFromDocHistory(di, CommonHistoryList, .HistoryList.List,
                                .ExtHistoryList.List, AttachUiManager.DocHistory)
            End With
        End If

        Return True
    End Function

    Public Function DeleteFromRecentDocs(ByVal list As IList, ByRef encounteredProblem As Boolean) As Boolean
        ' A count of zero also selects the plural wording.
        Dim plural As Boolean = Not (list.Count = 1)
        Dim failCount As Integer

        If AppServices.MsgBox2(mm.Form,
                CStr(Languages.GetString2("PromptHistoryDelete", True, plural, list.Count)),
                MsgBoxStyle.YesNo Or MsgBoxStyle.Question,
                CStr(Languages.GetString2("CmdHistoryDelete", True, plural))) = MsgBoxResult.Yes Then

            For Each di As DocInfoManager In list
                ' The heartbeat is paused per entry and resumed in the Finally block, so it
                ' restarts even when deleting the shortcut file throws.
                mm.Heartbeat.Stop()
                Try
                    ' Entries created from a shortcut are removed by deleting that .lnk file;
                    ' local path entries without a shortcut cannot be removed from the Windows
                    ' recent folder and are counted as failures instead.
                    If Not Util.IsBlank(di.LinkedToBy) Then
                        File.Delete(di.LinkedToBy)
                    ElseIf di.ProviderID = ProviderEnum.LocalByPath Then
                        failCount += 1
                    End If

                    ' encounteredProblem is only ever OR-ed, so a True passed in by the caller
                    ' stays True.
                    encounteredProblem = encounteredProblem Or Not InternalDeleteFromRecentDocs(di)
                    ' Refreshes only the list that holds this entry: absolute paths live in the
                    ' external history list and relative ones in the history list.
                    RefreshHistoryVisuals(di.AbsolutePath, Not di.AbsolutePath)
                Finally
                    mm.Heartbeat.Resume()
                End Try
            Next

            If failCount > 0 Then
                AppServices.MsgBox2(mm.Form, Languages.GetString("DlgHistoryDeleteFail", failCount),
                                    MsgBoxStyle.Exclamation, Nothing)
                encounteredProblem = True
            End If
        Else
            ' False means the user declined the prompt; True means deletion was attempted, with
            ' problems reported through encounteredProblem.
            Return False
        End If

        Return True
    End Function

#End Region

    Public Property CommonHistoryList() As DocInfoList
        Get
            Dim list As DocInfoList

            ' While a rebuild is pending, and when nothing has been stored yet, callers get a
            ' fresh empty list, so changes made to it in that state are not kept.
            If Not CommonHistoryListAsyncWaiting Then list = myCommonHistoryList
            If list Is Nothing Then list = New DocInfoList
            Return list
        End Get
        Set(ByVal Value As DocInfoList)
            myCommonHistoryList = Value
        End Set
    End Property

    Public Sub RefreshExplorer(ByVal listCtrl As MemoryListControl)
        AsyncListCreator.RefreshInbox("Explorer", listCtrl)
    End Sub

    Public Sub RefreshInbox(ByVal filePath As String, ByVal listCtrl As ListControl)
        Dim x As New FileInfo(filePath)
        Dim dir As String = x.DirectoryName
        ' Maps the file's directory to the name of an inbox list; an empty result means the
        ' directory belongs to no inbox and nothing is refreshed.
        Dim inbox As String = mm.Form.ListTabControl.GetListForPath(dir)
        If inbox <> "" Then
            AsyncListCreator.RefreshInbox(inbox, CType(listCtrl, MemoryListControl))
        End If
    End Sub

    Public Sub AddFromFileInbox(ByVal filePath As String, ByVal listCtrl As ListControl)
        If filePath = "" Then Return
        If Control.ModifierKeys And Keys.Alt Then MsgBox("AddFromFileInbox " & filePath)

        ' The file's own directory is passed as the base path for the new entry.
        Dim di = DocInfoManager.FromFsPath(mm, filePath, False, Path.GetDirectoryName(filePath))
        If Not di.DocType = DocTypeEnum.Rar Then AddToMemoryList(di, listCtrl)
    End Sub

    Public Sub AddFromRecentDocs(ByVal lnk As String)
#If LINKTODBREC = 0 Then

        Dim x As New FileInfo(lnk)
        ' Compares the extension case-sensitively, so only a lowercase ".lnk" is accepted.
        If String.Compare(x.Extension, ".lnk", False) <> 0 Then Return

        Dim s As New ShellShortcut(lnk)
        Dim di As New DocInfoManager(mm)
        di.ProviderID = ProviderEnum.LocalByPath

        di.AbsolutePath = True
        di.DocPath = s.Path
        di.IsHistoryEntry = True
        di.DetectFileType()

        ' Reuses an existing history entry with the same provider and the same path, ignoring
        ' case, so the shortcut data is stamped onto it instead of a duplicate being added.
        For Each di2 As DocInfoManager In CommonHistoryList
            If di2.ProviderID = di.ProviderID AndAlso
                    String.Compare(di2.DocPath, di.DocPath, True) = 0 Then di = di2 : Exit For
        Next

        di.LinkedToBy = lnk
        di.AddDate = x.LastWriteTime

        If di.DocType <> DocTypeEnum.Rar Then AddToMemoryList(di, Nothing)
#End If
    End Sub

    ''' <summary>
    ''' after successful attach
    ''' </summary>
    ''' <remarks>if listCtrl is specified, absoluteDi MUST be
    ''' absolute (DocPath, not file name).</remarks>
    Public Sub AddToMemoryList(ByVal absoluteDi As DocInfoManager, ByVal listCtrl As ListControl)
        ' With the full structure UI present, the relative form is a normalized clone and the
        ' caller's object is not changed; otherwise both names refer to the same object.
        Dim relativizedDi As DocInfoManager
        If mm.FullStructureUiPresent Then
            relativizedDi = CType(absoluteDi.CreateClone(False), DocInfoManager)
            relativizedDi.NormalizeBasePath()
        Else
            relativizedDi = absoluteDi
        End If

        Dim isHistory As Boolean
        Dim targetListCtrl As MemoryListControl
        If listCtrl IsNot Nothing Then
            If Not mm.FullStructureUiPresent Then Return

            targetListCtrl = CType(listCtrl, MemoryListControl)
            ' An explicit target list skips the history bookkeeping entirely: isHistory stays
            ' False and only this control is updated.
            DocOps.AutoArchiv.ResolveConnectedFiles(absoluteDi, False, False, False, False, targetListCtrl.IsInbox)
            'target list was specified explicitly.
        Else
            If DocOps.IsMyself(relativizedDi) Then Return

            ' Absolute entries go to the external history list, which is only set with the full
            ' UI; relative entries need the full UI and are dropped without it.
            If relativizedDi.AbsolutePath Then
                If mm.FullStructureUiPresent Then targetListCtrl = mm.Form.ListTabControl.ExtHistoryList
                isHistory = True
            Else
                If Not mm.FullStructureUiPresent Then Return

                targetListCtrl = mm.Form.ListTabControl.HistoryList
                isHistory = True
            End If
        End If

        Dim dataListdi As DocInfoManager
        ' An entry that stays absolute after normalization is stored in its original form;
        ' otherwise the relativized clone is stored.
        If relativizedDi.AbsolutePath Then dataListdi = absoluteDi Else dataListdi = relativizedDi

        If isHistory Then
            ' The common history and the attach UI each get their own clone, so the entry placed
            ' in the control's list is not shared with them.
            AsyncListCreator.AppendMemList(CommonHistoryList,
                                           CType(absoluteDi.CreateClone(False), DocInfoManager), False)
            AttachUiManager.AddRecentDocInUI(CType(dataListdi.CreateClone(False), DocInfoManager),
                                             False, False, True)
        End If

        If targetListCtrl IsNot Nothing Then
            AsyncListCreator.AppendMemList(targetListCtrl.List, dataListdi, False)
            targetListCtrl.RefreshList()
        End If
    End Sub

    Public Sub AddToRecentDocs(ByVal di As DocInfoManager, ByVal attachUiOnly As Boolean)
        ' Only local path entries are registered with the Windows shell, and attachUiOnly
        ' suppresses that step, while the memory lists are updated in every case.
        If Not attachUiOnly AndAlso di.ProviderID = ProviderEnum.LocalByPath Then _
            WinAPI.SHAddToRecentDocs(di.DocPath)

        AddToMemoryList(di, Nothing)
    End Sub

End Class
