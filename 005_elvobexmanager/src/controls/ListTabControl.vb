Imports elvobex.lib
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars

Namespace controls
''' <summary>
''' The tabs of the main window that hold the lists: the sibling list (the current node's
''' items, on the structure tab), the explorer, the file and mail inboxes, the history and
''' extended history, the document list and the shared nodes; search tabs and further document
''' lists come and go beside them. Which tabs are shown follows the options (the View menu); a
''' hidden tab can be shown for a while. The list of the chosen tab is the active list: its
''' toolbar and menus are shown while a structure is open. The lists get the NfEvents through
''' HandleEvent.
''' </summary>
Friend Class ListTabControl
    Inherits NfControl

    ''' <summary>
    ''' The tab control; its tab keys are the lists' keys ("Structure", "Explorer", "FileInbox",
    ''' "MailInbox", "History", "ExtHistory", "DocList", "SharedNodes").
    ''' </summary>
    Public WithEvents ListTab As New UltraTabControl

    ''' <summary>
    ''' Set when a document list has deleted documents (the explorer is shown again once they are
    ''' gone).
    ''' </summary>
    Public DeleteQueuedForDLC As Boolean

    ''' <summary>
    ''' The key of the sibling list's tab, which is always shown.
    ''' </summary>
    Protected Const StructureTabKey As String = "Structure"
    ''' <summary>
    ''' The tabs this control makes, in their order, with their lists and the string ids of
    ''' their names.
    ''' </summary>
    Protected ReadOnly KeyedTabs As New List(Of UltraTab)
    Protected ReadOnly TabLists As New Dictionary(Of String, ListControl)
    Protected ReadOnly TabNameIds As New Dictionary(Of String, String)
    ''' <summary>
    ''' The list whose toolbar and menus are shown (Nothing while no structure is open).
    ''' </summary>
    Protected myActiveList As ListControl
    ''' <summary>
    ''' Set between StartDB and FinishDB: the chosen tab's list is the active one.
    ''' </summary>
    Protected ListsActive As Boolean
    ''' <summary>
    ''' The key of the tab shown only for a while (DoShowTabTemp); it is hidden again when
    ''' another tab is chosen.
    ''' </summary>
    Protected TempTabKey As String
    ''' <summary>
    ''' Set while a chosen tab's list is made the active one.
    ''' </summary>
    Protected ChoosingTab As Boolean
    ''' <summary>
    ''' Set once the memory lists have got their toolbars and first (empty) lists.
    ''' </summary>
    Protected MemoryListsStarted As Boolean
    Protected DocListCount As Integer

    Public Sub New()
        MyBase.New()
        ListTab.Dock = DockStyle.Fill
        ListTab.CloseButtonLocation = TabCloseButtonLocation.Tab
        Controls.Add(ListTab)
        AddKeyedTab(StructureTabKey, "202", New SiblingListControl)
        AddKeyedTab("Explorer", "TabNameExplorer", New MemoryListControl(MemoryListControl.ListEnum.Explorer))
        AddKeyedTab("FileInbox", "TabNameFileInbox", New MemoryListControl(MemoryListControl.ListEnum.Inbox))
        AddKeyedTab("MailInbox", "TabNameMailInbox", New MemoryListControl(MemoryListControl.ListEnum.Inbox))
        AddKeyedTab("History", "TabNameHistory", New MemoryListControl(MemoryListControl.ListEnum.IntHistory))
        AddKeyedTab("ExtHistory", "TabNameExtHistory", New MemoryListControl(MemoryListControl.ListEnum.ExtHistory))
        AddKeyedTab("DocList", "TabNameDocList", New DocListControl)
        AddKeyedTab("SharedNodes", "TabNameSharedNodes", New DocListControl)
        CType(TabLists("DocList"), DocListControl).SharedItemsOnly = False
        CType(TabLists("SharedNodes"), DocListControl).SharedItemsOnly = True
        ' Until the options are read only the structure tab shows.
        For Each tab As UltraTab In KeyedTabs
            If tab.Key <> StructureTabKey Then SetTabVisible(tab.Key, False)
        Next
    End Sub

    Protected Sub AddKeyedTab(ByVal key As String, ByVal nameId As String, ByVal list As ListControl)
        Dim tab As UltraTab = MakeTab(key, list)
        KeyedTabs.Add(tab)
        TabLists(key) = list
        TabNameIds(key) = nameId
    End Sub

    ''' <summary>
    ''' Makes a tab with its page holding the list, and adds it to the tabs; it has a close button
    ''' when the list asks for one.
    ''' </summary>
    Friend Function MakeTab(ByVal key As String, ByVal list As ListControl) As UltraTab
        Dim tab As New UltraTab
        tab.Key = key
        tab.CloseButtonVisibility = If(list.HasCloseButton, TabCloseButtonVisibility.Always, TabCloseButtonVisibility.Never)
        tab.TabPage = New UltraTabPageControl
        list.Dock = DockStyle.Fill
        tab.TabPage.Controls.Add(list)
        ListTab.Controls.Add(tab.TabPage)
        ListTab.Tabs.AddRange(New UltraTab() {tab})
        Return tab
    End Function

    ''' <summary>
    ''' The list on a tab's page (Nothing for none).
    ''' </summary>
    Protected Shared Function ListOf(ByVal tab As UltraTab) As ListControl
        If tab Is Nothing OrElse tab.TabPage Is Nothing Then Return Nothing
        For Each c As Control In tab.TabPage.Controls
            If TypeOf c Is ListControl Then Return CType(c, ListControl)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The tabs made beside the keyed ones (search tabs, further document lists) that are shown.
    ''' </summary>
    Protected Function OtherTabs() As List(Of UltraTab)
        Dim tabs As New List(Of UltraTab)
        For Each tab As UltraTab In ListTab.Tabs
            If Not KeyedTabs.Contains(tab) AndAlso tab.TabPage IsNot Nothing AndAlso ListTab.TabPages.Contains(tab.TabPage) Then tabs.Add(tab)
        Next
        Return tabs
    End Function

    ''' <summary>
    ''' The NfEvent goes to every list. StartDB makes the chosen tab's list the active one (after
    ''' the lists have their database), FinishDB first writes and leaves it, goes back to the
    ''' structure tab and closes the search and further document list tabs. A changed
    ''' configuration shows the tabs and folders anew.
    ''' </summary>
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)

        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                For Each tab As UltraTab In KeyedTabs
                    tab.Text = TabName(tab.Key)
                Next
            Case NfEvent.EventTypeEnum.FinishDB
                ListsActive = False
                SwitchActiveList(Nothing)
                ' Leaving the list took its row's reason away; with no structure it holds again as at the start (New from Word, folder import).
                mm.Menus.EnableTools(EnableReasonEnum.reNode, True)
                ActivateStructureTab(False)
                For Each tab As UltraTab In OtherTabs()
                    CloseTab(tab, ev)
                Next
        End Select

        For Each list As ListControl In TabLists.Values
            list.HandleEvent(ev)
        Next
        For Each tab As UltraTab In OtherTabs()
            ListOf(tab).HandleEvent(ev)
        Next

        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartDB
                ListsActive = True
                SwitchActiveList(GetActiveList())
            Case NfEvent.EventTypeEnum.ConfigChange
                If mm.db.ConnectionOpen Then SetTabVisibilityFromOptions()
        End Select
    End Sub

#Region " Lists "
    ''' <summary>
    ''' The list of the current node's items.
    ''' </summary>
    Public ReadOnly Property SiblingListControl() As SiblingListControl
        Get
            Return CType(TabLists(StructureTabKey), SiblingListControl)
        End Get
    End Property

    ''' <summary>
    ''' The recent documents in the document folder.
    ''' </summary>
    Public ReadOnly Property HistoryList() As MemoryListControl
        Get
            Return CType(TabLists("History"), MemoryListControl)
        End Get
    End Property

    ''' <summary>
    ''' The recent documents elsewhere.
    ''' </summary>
    Public ReadOnly Property ExtHistoryList() As MemoryListControl
        Get
            Return CType(TabLists("ExtHistory"), MemoryListControl)
        End Get
    End Property

    ''' <summary>
    ''' The list of the chosen tab (Nothing when none).
    ''' </summary>
    Public Function GetActiveList() As ListControl
        Return ListOf(ListTab.SelectedTab)
    End Function

    ''' <summary>
    ''' The list of the tab with the given key (Nothing when none).
    ''' </summary>
    Public Function GetList(ByVal key As String) As ListControl
        Dim list As ListControl = Nothing
        TabLists.TryGetValue(key, list)
        Return list
    End Function

    ''' <summary>
    ''' The key of the folder list (inboxes, explorer) that shows the folder path ("" when none
    ''' does); "\" and "/" count as the same separator.
    ''' </summary>
    Public Function GetListForPath(ByVal path As String) As String
        If String.IsNullOrEmpty(path) Then Return ""
        For Each key As String In New String() {"FileInbox", "MailInbox", "Explorer"}
            Dim folder As String = TabLists(key).CurrentPath
            If String.IsNullOrEmpty(folder) Then Continue For
            If String.Compare(folder.Replace("\"c, "/"c).TrimEnd("/"c), path.Replace("\"c, "/"c).TrimEnd("/"c), True) = 0 Then Return key
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Shows the number of rows of a list after its tab's name (not on the structure tab).
    ''' </summary>
    Friend Sub ShowRowCount(ByVal list As ListControl, ByVal count As Integer)
        For Each tab As UltraTab In KeyedTabs
            If tab.Key <> StructureTabKey AndAlso TabLists(tab.Key) Is list Then
                tab.Text = TabName(tab.Key) & " (" & count & ")"
            End If
        Next
    End Sub

    Protected Function TabName(ByVal key As String) As String
        Dim id As String = TabNameIds(key)
        If IsNumeric(id) Then Return languages.Languages.GetString(CInt(id))
        Return languages.Languages.GetString(id)
    End Function

    ''' <summary>
    ''' Makes a list the active one: the former list writes its edits and gives the menus back,
    ''' the new one shows its toolbar and adapts the menus (Nothing: none is active).
    ''' </summary>
    Protected Sub SwitchActiveList(ByVal list As ListControl)
        If list Is myActiveList Then Return
        Dim former As ListControl = myActiveList
        myActiveList = list
        If former IsNot Nothing Then former.DeactivateList()
        If list IsNot Nothing Then list.ActivateList()
    End Sub

    ''' <summary>
    ''' Another tab was chosen: while a structure is open the new tab's list becomes the active
    ''' one, and a tab shown only for a while is hidden again once the choice (and the command that
    ''' made it) is over: the list left may still be read, and Mono's TabControl fails when a page
    ''' is removed while it chooses a tab.
    ''' </summary>
    Private Sub ListTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListTab.SelectedIndexChanged
        Dim outerChoice As Boolean = ChoosingTab
        ChoosingTab = True
        Try
            If ListsActive Then SwitchActiveList(GetActiveList())
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        Finally
            ChoosingTab = outerChoice
        End Try
        If TempTabKey IsNot Nothing Then BeginInvoke(New MethodInvoker(AddressOf HideTempTab))
    End Sub

    ''' <summary>
    ''' A tab's close button (a search tab's) was clicked: the tab goes as at FinishDB.
    ''' </summary>
    Private Sub ListTab_TabClosed(ByVal sender As Object, ByVal e As TabClosedEventArgs) Handles ListTab.TabClosed
        Try
            CloseTab(e.Tab, New NfEvent(NfEvent.EventTypeEnum.FinishDB, mm))
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a tab made beside the keyed ones away; its list gets finishDB and FinishApp, and its
    ''' page is disposed.
    ''' </summary>
    Protected Sub CloseTab(ByVal tab As UltraTab, ByVal finishDB As NfEvent)
        ChangeTabs(tab, ListTab.TabPages.IndexOf(tab.TabPage), False)
        Dim list As ListControl = ListOf(tab)
        If list IsNot Nothing Then
            list.HandleEvent(finishDB)
            list.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.FinishApp, mm))
        End If
        tab.TabPage.Dispose()
    End Sub

    ''' <summary>
    ''' Hides the tab shown only for a while, unless it is the chosen one; not while a tab is being
    ''' chosen (a list's activation lets messages through), whose end asks again.
    ''' </summary>
    Private Sub HideTempTab()
        If ChoosingTab Then Return
        Try
            Dim selected As UltraTab = ListTab.SelectedTab
            If TempTabKey IsNot Nothing AndAlso (selected Is Nothing OrElse selected.Key <> TempTabKey) Then
                Dim key As String = TempTabKey
                TempTabKey = Nothing
                If Not Options.VisibleTabs.ContainsKey(key) OrElse Not Options.VisibleTabs(key) Then SetTabVisible(key, False)
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub
#End Region

#Region " Tabs "
    Protected Function GetKeyedTab(ByVal key As String) As UltraTab
        Return KeyedTabs.Find(Function(t) t.Key = key)
    End Function

    Protected Function IsTabShown(ByVal key As String) As Boolean
        Return ListTab.TabPages.Contains(GetKeyedTab(key).TabPage)
    End Function

    ''' <summary>
    ''' Shows a keyed tab in its place among the keyed tabs, or hides it.
    ''' </summary>
    Protected Sub SetTabVisible(ByVal key As String, ByVal visible As Boolean)
        Dim tab As UltraTab = GetKeyedTab(key)
        If visible = ListTab.TabPages.Contains(tab.TabPage) Then Return
        Dim index As Integer = 0
        For Each other As UltraTab In KeyedTabs
            If other Is tab Then Exit For
            If ListTab.TabPages.Contains(other.TabPage) Then index += 1
        Next
        ChangeTabs(tab, index, visible)
    End Sub

    ''' <summary>
    ''' Inserts a tab's page at index, or removes it; the chosen tab stays chosen. Mono's TabControl
    ''' keeps its chosen index while a page comes or goes at or before the chosen tab: an inserted
    ''' page would be chosen without a change (its page not shown, its list not active), so the
    ''' former tab is chosen again; while a page goes its focus and paint messages fail, so the
    ''' structure tab is chosen meanwhile.
    ''' </summary>
    Protected Sub ChangeTabs(ByVal tab As UltraTab, ByVal index As Integer, ByVal insert As Boolean)
        Dim chosen As UltraTab = ListTab.SelectedTab
        If insert Then
            ListTab.TabPages.Insert(index, tab.TabPage)
        Else
            If chosen IsNot Nothing AndAlso ListTab.TabPages.IndexOf(chosen.TabPage) >= index Then ActivateStructureTab(False)
            ListTab.TabPages.Remove(tab.TabPage)
        End If
        If chosen IsNot tab AndAlso ListTab.SelectedTab IsNot chosen Then ListTab.SelectedTab = chosen
    End Sub

    ''' <summary>
    ''' Shows the tabs the options ask for (and checks their tools in the View menu), and gives the
    ''' folder lists the folders of the open structure and the options: the explorer the document
    ''' folder, the inboxes theirs, the internal history the document folder as its base; then the
    ''' folder and history lists are read anew.
    ''' </summary>
    Public Sub SetTabVisibilityFromOptions()
        For Each tab As UltraTab In KeyedTabs
            If tab.Key = StructureTabKey Then Continue For
            Dim visible As Boolean
            Options.VisibleTabs.TryGetValue(tab.Key, visible)
            SetTabVisible(tab.Key, visible OrElse tab.Key = TempTabKey)
            Dim tool As StateButtonTool = TryCast(ViewTool(tab.Key), StateButtonTool)
            If tool IsNot Nothing AndAlso tool.Checked <> visible Then tool.Checked = visible
        Next

        With mm.DocOperations
            TabLists("Explorer").BasePath = .DocFolder
            TabLists("FileInbox").BasePath = .FileInboxFolder
            TabLists("MailInbox").BasePath = .MailInboxFolder
            HistoryList.BasePath = .DocFolder
        End With
        If Not MemoryListsStarted Then
            MemoryListsStarted = True
            For Each key As String In New String() {"Explorer", "FileInbox", "MailInbox", "History", "ExtHistory"}
                CType(TabLists(key), MemoryListControl).InitList(New DocInfoList)
            Next
        End If
        For Each key As String In New String() {"Explorer", "FileInbox", "MailInbox"}
            TabLists(key).Requery()
        Next
        mm.DocOperations.DocListManager.AsyncListCreator.AsyncAssembleMemoryList(HistoryList, ExtHistoryList)
    End Sub

    ''' <summary>
    ''' The View menu's tool of a tab (ID_Vw + key), or Nothing.
    ''' </summary>
    Protected Function ViewTool(ByVal key As String) As ToolBase
        If Not mm.Form.ToolBars.Tools.Exists("ID_Vw" & key) Then Return Nothing
        Return mm.Form.ToolBars.Tools("ID_Vw" & key)
    End Function

    ''' <summary>
    ''' Shows or hides the tab of the key (View menu) and keeps it in the options. The tab follows
    ''' the check of its tool in the View menu, which a click has just turned; a shown tab is
    ''' chosen.
    ''' </summary>
    Public Sub ToggleTabVisibility(ByVal key As String)
        If key = StructureTabKey OrElse Not TabLists.ContainsKey(key) Then Return
        Dim tool As StateButtonTool = TryCast(ViewTool(key), StateButtonTool)
        Dim visible As Boolean
        If tool IsNot Nothing Then visible = tool.Checked Else visible = Not IsTabShown(key)
        Options.VisibleTabs(key) = visible
        If key = TempTabKey Then TempTabKey = Nothing
        SetTabVisible(key, visible)
        If visible Then ListTab.SelectedTab = GetKeyedTab(key)
    End Sub

    ''' <summary>
    ''' Shows the tab of the key for a while (also when it is hidden), and chooses it; a tab shown
    ''' for a while before goes, as when another tab is chosen.
    ''' </summary>
    Public Sub DoShowTabTemp(ByVal key As String)
        If Not TabLists.ContainsKey(key) Then Return
        mm.EnsureListVisible1()
        Dim temporary As Boolean = Not IsTabShown(key)
        If temporary Then SetTabVisible(key, True)
        ListTab.SelectedTab = GetKeyedTab(key)
        HideTempTab()
        If temporary Then TempTabKey = key
    End Sub

    ''' <summary>
    ''' Chooses the sibling list's tab (the structure tab); giveFocus also focuses the list.
    ''' </summary>
    Public Sub ActivateStructureTab(ByVal giveFocus As Boolean)
        ListTab.SelectedTab = GetKeyedTab(StructureTabKey)
        If giveFocus Then SiblingListControl.Focus()
    End Sub

    ''' <summary>
    ''' Shows the View menu (the tabs to show) at the tabs.
    ''' </summary>
    Public Sub DoShowViewMenu()
        CType(mm.Form.ToolBars.Tools("ID_MenuView"), PopupMenuTool).ShowPopup(ListTab.PointToScreen(Point.Empty))
    End Sub
#End Region

#Region " Commands "
    ''' <summary>
    ''' Moves the selected items of the sibling list up into the tree.
    ''' </summary>
    Public Sub DoPromoteNodes()
        SiblingListControl.DoPromoteNodes()
    End Sub

    ''' <summary>
    ''' Shows the document list of a document (the nodes it is attached to): di, or the active
    ''' list's current document when Nothing; newTab opens another document list tab.
    ''' </summary>
    Public Sub DoShowDoc(ByVal newTab As Boolean, ByVal di As DocInfoManager)
        If di Is Nothing Then
            Dim list As ListControl = GetActiveList()
            If list IsNot Nothing Then di = list.GetCurrentDI()
        End If
        If di Is Nothing Then Return
        Dim docList As DocListControl = ShowDocListTab(newTab, "DocList")
        docList.SetDoc(CType(di.GetResolvedDi(), DocInfoManager))
    End Sub

    ''' <summary>
    ''' Shows the list of the nodes that share an item (the item of guid and di, or of the active
    ''' list's current row when Nothing) under the title; newTab opens another tab; the nodes of
    ''' nodeIDs are selected in it.
    ''' </summary>
    Public Sub DoShowSharedItemList(ByVal guid As GuidString, ByVal di As DocInfoManager, ByVal title As String, ByVal newTab As Boolean, ByVal nodeIDs As NodeIdList)
        If guid Is Nothing Then
            Dim list As DbListControl = TryCast(GetActiveList(), DbListControl)
            If list Is Nothing Then Return
            list.GetCurrentItemInfo(guid, di, title)
        End If
        If guid Is Nothing OrElse di Is Nothing Then Return
        Dim docList As DocListControl = ShowDocListTab(newTab, "SharedNodes")
        docList.SharedItemsOnly = True
        docList.SetSharedItem(guid, di)
        If Not Util.IsBlank(title) Then ListTab.SelectedTab.Text = TabName("SharedNodes") & ": " & title
        If nodeIDs IsNot Nothing Then docList.SelectById(0, nodeIDs, 0)
    End Sub

    ''' <summary>
    ''' Shows the document list tab of the key (for a while when it is hidden), or with newTab a
    ''' further document list on a tab of its own; its list is the active one then.
    ''' </summary>
    Protected Function ShowDocListTab(ByVal newTab As Boolean, ByVal key As String) As DocListControl
        If Not newTab Then
            DoShowTabTemp(key)
            Return CType(TabLists(key), DocListControl)
        End If
        mm.EnsureListVisible1()
        DocListCount += 1
        Dim docList As New DocListControl
        docList.SharedItemsOnly = key = "SharedNodes"
        Dim tab As UltraTab = MakeTab(key & DocListCount, docList)
        tab.Text = TabName(key)
        docList.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.StartApp, mm))
        docList.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.StartDB, mm))
        ListTab.SelectedTab = tab
        Return docList
    End Function
#End Region

End Class
End Namespace
