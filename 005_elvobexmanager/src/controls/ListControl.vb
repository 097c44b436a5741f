Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinToolbars

Namespace controls
''' <summary>
''' A list of the program (sibling, search, document, explorer, inbox and history lists) on a
''' grid over an UltraDataSource: the base of DbListControl and MemoryListControl. It loads the
''' grid, keeps the row icons (active, edit, locked, resynced, error), the sort indicators, the
''' list's toolbar and context menu, drag and drop, and the commands every list offers.
''' </summary>
Friend Class ListControl
    Inherits NfControl

#Region " Grid and data source "
    ''' <summary>
    ''' The grid that shows the rows of UltraDataSource; the subclasses handle its events.
    ''' </summary>
    Protected WithEvents Grid As UltraGrid
    ''' <summary>
    ''' The rows of the list; child rows (list items under a node) are in the band ChildBandKey.
    ''' </summary>
    Protected WithEvents UltraDataSource As UltraDataSource
    ''' <summary>
    ''' The key of the child band that holds the sub-rows of a row (shown when MyShowChildren).
    ''' </summary>
    Protected ChildBandKey As String = "Children"
    ''' <summary>
    ''' The data row of the active grid row, kept by Grid_AfterRowActivate.
    ''' </summary>
    Protected currentDataRow As UltraDataRow
    ''' <summary>
    ''' The separator of the sort columns in a cursor's sort string ("Title ASC, RefDate DESC").
    ''' </summary>
    Protected Const SortDelimiter As String = ", "
    ''' <summary>
    ''' The list is sorted the other way round from what the grid's sort indicators show.
    ''' </summary>
    Protected MyReverseOrder As Boolean
#End Region

#Region " State "
    ''' <summary>
    ''' Hands out the current record's events (node changed, refresh, record error); set on
    ''' StartApp from mm.CurrentRecordManager.
    ''' </summary>
    Protected WithEvents CurrentRecordManager As CurrentRecordManager
    ''' <summary>
    ''' Active while the list writes data into the grid itself, so that the grid's change events
    ''' are not taken for the user's edits.
    ''' </summary>
    Protected ChangingData As New CountingSwitch
    ''' <summary>
    ''' Active while SetSortOrderIndicators sets the grid's sort, so that AfterSortChange does not
    ''' write it back.
    ''' </summary>
    Protected ChangingSortOrderIndicators As New CountingSwitch
    ''' <summary>
    ''' Set once the grid layout has been made (InitGridLoad); the loads before it are skipped.
    ''' </summary>
    Protected Initialized As Boolean
    ''' <summary>
    ''' True while the list selects or activates rows itself (not the user).
    ''' </summary>
    Protected isInternalAction As Boolean
    ''' <summary>
    ''' True while a cell of the grid is in edit mode.
    ''' </summary>
    Protected myIsEditing As Boolean
    ''' <summary>
    ''' The node whose rows the list shows (sibling list: the current tree node).
    ''' </summary>
    Protected myNodeID As Integer
    ''' <summary>
    ''' Whether the rows may be edited in the grid; a subclass may set it off in its constructor.
    ''' </summary>
    Protected MyEditable As Boolean = True
    ''' <summary>
    ''' Whether rows with sub-rows get their children (child band) shown.
    ''' </summary>
    Protected MyShowChildren As Boolean
    ''' <summary>
    ''' Whether rows with children are shown expanded.
    ''' </summary>
    Protected ShowSubnodesExpanded As Boolean = True
    ''' <summary>
    ''' The folder the relative document paths of the list are relative to.
    ''' </summary>
    Protected myBasePath As String
    ''' <summary>
    ''' Where the mouse was last clicked on the grid (client coordinates), for a double click.
    ''' </summary>
    Protected MouseClickX, MouseClickY As Integer
    ''' <summary>
    ''' The list's context menu (a popup menu of the main form's toolbars), set by
    ''' RegisterContextMenu.
    ''' </summary>
    Protected CtxMenu As PopupMenuTool
#End Region

    ''' <summary>
    ''' Makes the grid (filling the control) and its data source; InitGridLoad lays them out.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Grid = New UltraGrid
        UltraDataSource = New UltraDataSource
        Grid.Dock = DockStyle.Fill
        Controls.Add(Grid)
    End Sub

#Region " Properties "
    ''' <summary>
    ''' True once the grid layout has been made.
    ''' </summary>
    Protected ReadOnly Property IsInitialized() As Boolean
        Get
            Return Initialized
        End Get
    End Property

    ''' <summary>
    ''' True when this list is the active list of the main form.
    ''' </summary>
    Public ReadOnly Property IsActive() As Boolean
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' True when the rows may be edited here: MyEditable and the user may edit lists.
    ''' </summary>
    Public ReadOnly Property Editable() As Boolean
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' True while a cell or a row title is being edited (keys then go to the editor).
    ''' </summary>
    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return myIsEditing
        End Get
    End Property

    ''' <summary>
    ''' Whether rows with sub-rows show their children.
    ''' </summary>
    Public Property ShowChildren() As Boolean
        Get
            Return MyShowChildren
        End Get
        Set(ByVal value As Boolean)
            MyShowChildren = value
        End Set
    End Property

    ''' <summary>
    ''' The folder the relative document paths of the list are relative to.
    ''' </summary>
    Public Overridable Property BasePath() As String
        Get
            Return myBasePath
        End Get
        Set(ByVal value As String)
            myBasePath = value
        End Set
    End Property

    ''' <summary>
    ''' The folder the list shows (explorer, inbox); Nothing for lists that show no folder.
    ''' </summary>
    Public Overridable ReadOnly Property CurrentPath() As String
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Whether a click in the tree switches the list tabs to the sibling list.
    ''' </summary>
    Protected Friend Overridable ReadOnly Property TreeClickWillChangeTab() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Whether the document list follows the current row.
    ''' </summary>
    Public Overridable ReadOnly Property AutoRefreshDocList() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Whether the list's tab has a close button.
    ''' </summary>
    Public Overridable ReadOnly Property HasCloseButton() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region " Loading "
    ''' <summary>
    ''' Makes the grid layout (bands, columns) once; sets Initialized.
    ''' </summary>
    Friend Overridable Sub InitGridLoad()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Fills UltraDataSource from the list's data (cursor or memory list).
    ''' </summary>
    Protected Overridable Sub LoadGridData()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Loads the grid: InitGridLoad when not yet initialized, then LoadGridData, with the grid's
    ''' painting suspended.
    ''' </summary>
    Protected Sub DoLoadGridData()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' After a load: activates a row, updates the row count and calls OnListLoaded.
    ''' </summary>
    Protected Sub DoAfterListLoadEvents()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Called after the list has been loaded.
    ''' </summary>
    Protected Overridable Sub OnListLoaded()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Reads the list's data again; keepCurrentRecord keeps the active row.
    ''' </summary>
    Public Overridable Sub Requery(Optional ByVal keepCurrentRecord As Boolean = False)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the row count of the list (tab caption).
    ''' </summary>
    Protected Sub UpdateRowCountUi()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Turns editing in the grid off (the cells become read-only).
    ''' </summary>
    Protected Sub DisableEdit()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the sort columns of the sort string (SortDelimiter-separated, each "column ASC" or
    ''' "column DESC") on the grid's columns.
    ''' </summary>
    Protected Sub SetSortOrderIndicators(ByVal sortString As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Ends the grid's pending cell edit, so that its value reaches the data source.
    ''' </summary>
    Protected Sub UpdateData()
        Grid.EndEdit()
    End Sub

    ''' <summary>
    ''' Writes the pending edits of the list to its records.
    ''' </summary>
    Public Overridable Sub PersistData()
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Activation, menus and toolbar "
    ''' <summary>
    ''' Called when the list becomes the active list of the main form: adapts the menus.
    ''' </summary>
    Public Overridable Sub OnListActivate()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Called when another list becomes active.
    ''' </summary>
    Public Overridable Sub OnListDeactivate()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Adapts the menu captions and tools to this list.
    ''' </summary>
    Public Overridable Sub AdaptMenu()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Adapts the menu tools to the selected rows.
    ''' </summary>
    Public Overridable Sub AdaptMenuBySelection()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Gives back the menu captions and tools that AdaptMenu changed.
    ''' </summary>
    Public Overridable Sub RestoreMenu()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the main form's toolbar of the given key (MainForm.*BarKey) above the list.
    ''' </summary>
    Protected Sub SetToolbar(ByVal toolbarKey As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Makes the popup menu of the given id the list's context menu (CtxMenu).
    ''' </summary>
    Protected Sub RegisterContextMenu(ByVal menuId As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Called before the context menu drops down, to set its tools.
    ''' </summary>
    Protected Overridable Sub OnContextMenu(ByVal e As BeforeToolDropdownEventArgs)
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Rows "
    ''' <summary>
    ''' The data row behind a grid row (Nothing for no row).
    ''' </summary>
    Protected Function DataRowFromGridRow(ByVal row As UltraGridRow) As UltraDataRow
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The index in the list's data (cursor or memory list) of a data row.
    ''' </summary>
    Protected Function DataRowToCursorIndex(ByVal row As UltraDataRow) As Integer
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The selected grid rows, or the active row when none is selected.
    ''' </summary>
    Protected Function GetSelectedRows() As List(Of UltraGridRow)
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The row that stays next to the selection once the selected rows are gone (Nothing when no
    ''' row remains).
    ''' </summary>
    Protected Function GetRemainingRow() As UltraGridRow
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The index of GetRemainingRow, -1 when no row remains.
    ''' </summary>
    Protected Function GetRemainingRowIndex() As Integer
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The document entry of a data row.
    ''' </summary>
    Protected Overridable Function GetDI(ByVal row As UltraGridRow) As DocInfoManager
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The document entry of the active row (Nothing for none).
    ''' </summary>
    Public Overridable Function GetCurrentDI() As DocInfoManager
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The document entries of the selected rows; includeSubnodes adds their sub-rows.
    ''' </summary>
    Public Overridable Function GetSelectedDIs(Optional ByVal includeSubnodes As Boolean = True) As DocInfoList
        Throw New NotImplementedException()
    End Function
#End Region

#Region " Row icons "
    ''' <summary>
    ''' Marks the row as the active one (the row selector's icon).
    ''' </summary>
    Protected Sub SetRowActiveIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Marks the row as being edited.
    ''' </summary>
    Protected Sub SetRowEditIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Marks the row as locked by another user.
    ''' </summary>
    Protected Sub SetRowLockedIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Marks the row as changed by another user and read again.
    ''' </summary>
    Protected Sub SetRowResyncedIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Marks the row with an error and its text.
    ''' </summary>
    Protected Sub SetRowError(ByVal gridRow As UltraGridRow, ByVal errorText As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Takes the state icon off the row.
    ''' </summary>
    Protected Overridable Sub ClearRowStateIcon(ByVal gridRow As UltraGridRow, Optional ByVal dataRow As UltraDataRow = Nothing)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the list as failed (after a database error): no rows, no editing.
    ''' </summary>
    Protected Sub SetErrorState()
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Grid events the subclasses override "
    Protected Overridable Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Throw New NotImplementedException()
    End Sub

    Protected Overridable Sub Grid_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Called before the active row is left (the grid's BeforeRowDeactivate).
    ''' </summary>
    Protected Overridable Sub DoGrid_BeforeRowDeactivate(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Called when a data row is first read by the grid, to fill its cells.
    ''' </summary>
    Protected Overridable Sub UltraDataSource_InitializeDataRow(ByVal sender As Object, ByVal e As InitializeDataRowEventArgs)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Called when the edit of a data row ends, to write it.
    ''' </summary>
    Protected Overridable Sub RowEndEdit(ByVal sender As Object, ByVal e As RowEndEditEventArgs)
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Drag and drop "
    ''' <summary>
    ''' Starts dragging the selected rows.
    ''' </summary>
    Protected Overridable Sub DoStartDrag()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' The effects a drag from this list allows.
    ''' </summary>
    Protected Overridable Function GetAllowedDropEffects() As System.Windows.Forms.DragDropEffects
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The effect of a drop onto this list.
    ''' </summary>
    Protected Overridable Function GetDropEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects
        Throw New NotImplementedException()
    End Function
#End Region

#Region " Commands "
    ''' <summary>
    ''' Deletes the selected rows.
    ''' </summary>
    Public Overridable Sub DoDelete()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Puts the selected rows on the clipboard (cut: to be moved).
    ''' </summary>
    Public Overridable Sub DoCopy(ByVal cut As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Starts renaming the active row; False when the list cannot rename (the caller then renames
    ''' in the tree).
    ''' </summary>
    Public Overridable Function DoRename() As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Selects all rows.
    ''' </summary>
    Public Overridable Sub DoSelectAll()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Opens the document of the active row (browser: locate it in its browser instead).
    ''' </summary>
    Public Sub DoOpenAttachedDoc(ByVal browser As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Opens the document of a row through its application; bResolveSoftlink opens a softlink's
    ''' target, useDefaultAction the document's default action.
    ''' </summary>
    Protected Overridable Sub OpenAttachedDoc(ByVal row As UltraGridRow, ByVal bResolveSoftlink As Boolean, ByVal browser As Boolean, ByVal useDefaultAction As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Prints the documents of the selected rows.
    ''' </summary>
    Public Sub DoPrintAttachedDoc()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the document of the active row in its browser (folder, mail folder).
    ''' </summary>
    Public Sub DoLocateInBrowser()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Opens the original (source) of the document of the active row.
    ''' </summary>
    Public Sub DoViewOriginal()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Copies the documents of the selected rows to a folder the user picks.
    ''' </summary>
    Public Sub DoExportDocs()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Sends the documents of the selected rows to the Send To target of the given path (the
    ''' Send To menu's tool: its Tag and caption).
    ''' </summary>
    Public Sub DoSendTo(ByVal sendToPath As String, ByVal caption As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Packs the documents of the selected rows into a zip file.
    ''' </summary>
    Public Sub DoSendToZip()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the Send To menu at the active row.
    ''' </summary>
    Public Sub DoShowSendToMenu()
        Throw New NotImplementedException()
    End Sub
#End Region

End Class
End Namespace
