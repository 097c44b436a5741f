Imports elvobex.lib
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinTabControl

Namespace controls
''' <summary>
''' The tabs of the main window that hold the lists: the sibling list (the current node's
''' items), the explorer, the file and mail inboxes, the history and extended history, the
''' shared items, document lists and search lists (some shown only for a while). Which tabs are
''' shown follows the options; the lists get the NfEvents through HandleEvent.
''' </summary>
Friend Class ListTabControl
    Inherits NfControl

    ''' <summary>
    ''' The tab control; its tab keys are the lists' keys ("Explorer", "FileInbox", "MailInbox",
    ''' "History", "ExtHistory", "DocList", "SharedNodes").
    ''' </summary>
    Public ReadOnly ListTab As New UltraTabControl

    ''' <summary>
    ''' Set when a document list has deleted documents (the explorer is shown again once they are
    ''' gone).
    ''' </summary>
    Public DeleteQueuedForDLC As Boolean

    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Throw New NotImplementedException()
    End Sub

#Region " Lists "
    ''' <summary>
    ''' The list of the current node's items.
    ''' </summary>
    Public ReadOnly Property SiblingListControl() As SiblingListControl
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' The recent documents in the document folder.
    ''' </summary>
    Public ReadOnly Property HistoryList() As MemoryListControl
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' The recent documents elsewhere.
    ''' </summary>
    Public ReadOnly Property ExtHistoryList() As MemoryListControl
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' The list of the active tab (Nothing when none).
    ''' </summary>
    Public Function GetActiveList() As ListControl
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The list of the tab with the given key (Nothing when none).
    ''' </summary>
    Public Function GetList(ByVal key As String) As ListControl
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The key of the folder list that shows the folder path ("" when none does).
    ''' </summary>
    Public Function GetListForPath(ByVal path As String) As String
        Throw New NotImplementedException()
    End Function
#End Region

#Region " Tabs "
    ''' <summary>
    ''' Shows the tabs the options ask for.
    ''' </summary>
    Public Sub SetTabVisibilityFromOptions()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows or hides the tab of the key (View menu) and keeps it in the options.
    ''' </summary>
    Public Sub ToggleTabVisibility(ByVal key As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the tab of the key for a while (also when it is hidden), and activates it.
    ''' </summary>
    Public Sub DoShowTabTemp(ByVal key As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Activates the sibling list's tab (the structure tab); giveFocus also focuses it.
    ''' </summary>
    Public Sub ActivateStructureTab(ByVal giveFocus As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the View menu (tabs to show) at the tabs.
    ''' </summary>
    Public Sub DoShowViewMenu()
        Throw New NotImplementedException()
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
    ''' Shows the document list of a document (where it is attached): di, or the active list's
    ''' current document when Nothing; newTab opens another document list tab.
    ''' </summary>
    Public Sub DoShowDoc(ByVal newTab As Boolean, ByVal di As DocInfoManager)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the list of the nodes that share an item (the item of guid, or of the current row
    ''' when Nothing) under the title; newTab opens another tab.
    ''' </summary>
    Public Sub DoShowSharedItemList(ByVal guid As GuidString, ByVal di As DocInfoManager, ByVal title As String, ByVal newTab As Boolean, ByVal nodeIDs As NodeIdList)
        Throw New NotImplementedException()
    End Sub
#End Region

End Class
End Namespace
