Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinToolbars

Namespace controls
''' <summary>
''' A list of the program (sibling, search, document, explorer, inbox and history lists) on a
''' grid over an UltraDataSource: the base of DbListControl and MemoryListControl. It lays out
''' and loads the grid, keeps the row icons (active, edit, locked, resynced, error), the sort
''' indicators, the list's toolbar and context menu, drag and drop, and the commands every list
''' offers. The grid's events reach the Overridable Grid_* handlers here; a subclass that handles
''' an event itself (Handles) is not called a second time from here.
''' </summary>
Friend MustInherit Class ListControl
    Inherits NfControl

    ''' <summary>
    ''' What a list shows: the items of a node, search results, the nodes of a document or of a
    ''' shared item, or files (the folder and history lists).
    ''' </summary>
    Public Enum ListModesEnum
        Siblings
        SearchResults
        DocumentNodes
        Files
    End Enum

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
    ''' The key of the child band that holds the sub-rows of a row (made when MyShowChildren).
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

    ''' <summary>
    ''' The columns of every band: each row's document entry (DI), its icons, title and date, and
    ''' the values the lists read back (node, item, document, flags; the group columns of the
    ''' document list). Only Icon, MultiIcon, TargetIcon, Title and RefDate are shown.
    ''' </summary>
    Private Shared ReadOnly ColumnKeys() As String = {"Icon", "MultiIcon", "TargetIcon", "Title", "RefDate", "HasChildrenIcon", _
        "DI", "NodeID", "GUID", "DocType", "Path", "Target", "TargetType", "IsResolvedSoftlink", "IsShared", _
        "IsListItem", "IsTreeItem", "ReadOnly", "GroupTitle", "ChildIcon", "NodeID2", "GUID2"}
    Private Shared ReadOnly ColumnTypes() As Type = {GetType(Image), GetType(Image), GetType(Image), GetType(String), GetType(Date), GetType(Image), _
        GetType(Object), GetType(Integer), GetType(String), GetType(Object), GetType(String), GetType(String), GetType(Object), GetType(Boolean), GetType(Boolean), _
        GetType(Boolean), GetType(Boolean), GetType(Boolean), GetType(String), GetType(Image), GetType(Integer), GetType(String)}
    Private Const ShownColumnCount As Integer = 5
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
    ''' Set once the grid layout has been made (InitGridLoad).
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
    ''' Whether the list's rows are taken for editing (their records locked and written, the
    ''' row's record made the current one); search results set it off. Whether the grid's cells
    ''' take input is DisableEdit's.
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
    ''' Where the mouse was last pressed on the grid (client coordinates), for a double click.
    ''' </summary>
    Protected MouseClickX, MouseClickY As Integer
    ''' <summary>
    ''' The list's context menu (a popup menu of the main form's toolbars), set by
    ''' RegisterContextMenu.
    ''' </summary>
    Protected CtxMenu As PopupMenuTool

    ''' <summary>
    ''' The key of the main form's toolbar that shows above the list while it is active.
    ''' </summary>
    Private myToolbarKey As String
    ''' <summary>
    ''' Set between ActivateList and DeactivateList: the list's toolbar and menus are shown.
    ''' </summary>
    Private myActivated As Boolean
    ''' <summary>
    ''' True while this list shows its context menu, so that only it adapts the shared menu.
    ''' </summary>
    Private myShowingContextMenu As Boolean
    ''' <summary>
    ''' The row that carries the state icon (active, edit, locked, resynced, error).
    ''' </summary>
    Private myStateIconRow As UltraGridRow
    Private ReadOnly ErrorToolTip As New ToolTip
#End Region

    ''' <summary>
    ''' Makes the grid (filling the control) and its data source with the columns of the lists;
    ''' InitGridLoad lays them out.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Grid = New UltraGrid
        UltraDataSource = New UltraDataSource
        AddColumns(UltraDataSource.Band)
        Grid.Dock = DockStyle.Fill
        Grid.AllowDrop = True
        Controls.Add(Grid)
    End Sub

    Private Shared Sub AddColumns(ByVal band As UltraDataBand)
        For i As Integer = 0 To ColumnKeys.Length - 1
            band.Columns.Add(ColumnKeys(i), ColumnTypes(i))
        Next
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
    ''' True when this list is the active list of the main form (its tab is the selected one).
    ''' </summary>
    Public ReadOnly Property IsActive() As Boolean
        Get
            Return mm IsNot Nothing AndAlso mm.Form IsNot Nothing AndAlso mm.Form.ActiveListControl Is Me
        End Get
    End Property

    ''' <summary>
    ''' True when the list's rows are taken for editing (MyEditable).
    ''' </summary>
    Public ReadOnly Property Editable() As Boolean
        Get
            Return MyEditable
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

#Region " Events "
    ''' <summary>
    ''' StartApp: takes the current record's events; FinishApp: lets go of them and of the
    ''' toolbars.
    ''' </summary>
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        If ev.Type = NfEvent.EventTypeEnum.FinishApp AndAlso mm IsNot Nothing Then
            If CtxMenu IsNot Nothing Then RemoveHandler mm.Form.ToolBars.BeforeToolDropdown, AddressOf ToolBars_BeforeToolDropdown
            CtxMenu = Nothing
            CurrentRecordManager = Nothing
        End If

        MyBase.HandleEvent(ev)

        If ev.Type = NfEvent.EventTypeEnum.StartApp Then
            CurrentRecordManager = mm.CurrentRecordManager
        End If
    End Sub
#End Region

#Region " Loading "
    ''' <summary>
    ''' Makes the grid layout once: the child band (MyShowChildren), the grid bound to
    ''' UltraDataSource, the shown columns and their captions. Database lists sort in their cursor,
    ''' so a header click only changes the indicators (AfterSortChange); a subclass may let the
    ''' grid sort itself. Sets Initialized.
    ''' </summary>
    Friend Overridable Sub InitGridLoad()
        If MyShowChildren AndAlso UltraDataSource.Band.ChildBands.Count = 0 Then
            AddColumns(UltraDataSource.Band.ChildBands.Add(ChildBandKey))
        End If

        With Grid.DisplayLayout
            .ViewStyle = If(MyShowChildren, ViewStyle.MultiBand, ViewStyle.SingleBand)
            .Override.HeaderClickAction = HeaderClickAction.ExternalSortMulti
            .Override.SelectTypeRow = SelectType.Extended
            .Override.RowSelectors = DefaultableBoolean.True
            .Override.AllowAddNew = AllowAddNew.No
            .Override.AllowDelete = DefaultableBoolean.False
        End With
        Grid.DataSource = UltraDataSource

        For b As Integer = 0 To Grid.DisplayLayout.Bands.Count - 1
            With Grid.DisplayLayout.Bands(b)
                For i As Integer = 0 To ColumnKeys.Length - 1
                    .Columns(ColumnKeys(i)).Header.VisiblePosition = i
                    .Columns(ColumnKeys(i)).Hidden = i >= ShownColumnCount
                Next
                .Columns("HasChildrenIcon").Hidden = Not TypeOf Me Is DocListControl
                For Each key As String In New String() {"Icon", "MultiIcon", "TargetIcon", "HasChildrenIcon"}
                    .Columns(key).Header.Caption = ""
                    .Columns(key).Width = 22
                Next
                .Columns("Title").Header.Caption = languages.Languages.GetString(733).TrimEnd(":"c)
                .Columns("Title").Width = 300
                .Columns("RefDate").Header.Caption = languages.Languages.GetString(205).TrimEnd(":"c)
                .Columns("RefDate").Width = 90
            End With
        Next

        If Not MyEditable Then DisableEdit()
        Initialized = True
    End Sub

    ''' <summary>
    ''' Fills UltraDataSource from the list's data (cursor or memory list).
    ''' </summary>
    Protected MustOverride Sub LoadGridData()

    ''' <summary>
    ''' Loads the grid (LoadGridData makes the layout first when it is not there yet), with the
    ''' control's layout suspended meanwhile.
    ''' </summary>
    Protected Sub DoLoadGridData()
        Me.SuspendLayout()
        Try
            LoadGridData()
        Finally
            Me.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' After a load: shows the row count and calls OnListLoaded.
    ''' </summary>
    Protected Sub DoAfterListLoadEvents()
        UpdateRowCountUi()
        OnListLoaded()
    End Sub

    ''' <summary>
    ''' Called after the list has been loaded: the menus follow the new rows of the active list.
    ''' </summary>
    Protected Overridable Sub OnListLoaded()
        If IsActive Then AdaptMenuBySelection()
    End Sub

    ''' <summary>
    ''' Reads the list's data again; keepCurrentRecord keeps the active row.
    ''' </summary>
    Public MustOverride Sub Requery(Optional ByVal keepCurrentRecord As Boolean = False)

    ''' <summary>
    ''' Shows the row count of the list in its tab.
    ''' </summary>
    Protected Sub UpdateRowCountUi()
        If mm Is Nothing OrElse mm.Form Is Nothing OrElse mm.Form.ListTabControl Is Nothing Then Return
        mm.Form.ListTabControl.ShowRowCount(Me, UltraDataSource.Rows.Count)
    End Sub

    ''' <summary>
    ''' Turns editing in the grid off (the cells take no input).
    ''' </summary>
    Protected Sub DisableEdit()
        Grid.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
    End Sub

    ''' <summary>
    ''' Shows the sort columns of the sort string (SortDelimiter-separated, each "column ASC" or
    ''' "column DESC") on the grid's columns; columns the grid does not have are left out.
    ''' MyReverseOrder shows each the other way round.
    ''' </summary>
    Protected Sub SetSortOrderIndicators(ByVal sortString As String)
        ChangingSortOrderIndicators.Activate()
        Try
            Dim band As UltraGridBand = Grid.DisplayLayout.Bands(0)
            band.SortedColumns.Clear()
            If Util.IsBlank(sortString) Then Return
            For Each part As String In sortString.Split(","c)
                Dim words() As String = part.Trim().Split(" "c)
                If Not band.Columns.Exists(words(0)) Then Continue For
                Dim descending As Boolean = words.Length > 1 AndAlso String.Compare(words(words.Length - 1), "DESC", True) = 0
                If descending Xor MyReverseOrder Then
                    band.Columns(words(0)).SortIndicator = SortIndicator.Descending
                Else
                    band.Columns(words(0)).SortIndicator = SortIndicator.Ascending
                End If
            Next
        Finally
            ChangingSortOrderIndicators.Deactivate()
        End Try
    End Sub

    ''' <summary>
    ''' Ends the grid's pending cell edit, so that its value reaches the data source.
    ''' </summary>
    Protected Sub UpdateData()
        Grid.EndEdit()
    End Sub

    ''' <summary>
    ''' Writes the pending edits of the list to its records (here: the grid's pending cell edit).
    ''' </summary>
    Public Overridable Sub PersistData()
        UpdateData()
    End Sub
#End Region

#Region " Activation, menus and toolbar "
    ''' <summary>
    ''' Makes this list the active list of the main form (ListTabControl, when its tab is chosen):
    ''' shows its toolbar, adapts the menus and calls OnListActivate; then the menus follow the
    ''' selection, as the list holds it once its pending requery has run.
    ''' </summary>
    Friend Sub ActivateList()
        myActivated = True
        ShowToolbar(True)
        AdaptMenu()
        OnListActivate()
        AdaptMenuBySelection()
    End Sub

    ''' <summary>
    ''' Another list becomes active: writes the pending edits, gives the menus back, hides the
    ''' toolbar and calls OnListDeactivate.
    ''' </summary>
    Friend Sub DeactivateList()
        PersistData()
        RestoreMenu()
        ShowToolbar(False)
        myActivated = False
        OnListDeactivate()
    End Sub

    ''' <summary>
    ''' Called when the list becomes the active list of the main form.
    ''' </summary>
    Public Overridable Sub OnListActivate()
    End Sub

    ''' <summary>
    ''' Called when another list becomes active.
    ''' </summary>
    Public Overridable Sub OnListDeactivate()
    End Sub

    ''' <summary>
    ''' Adapts the menu captions and tools to this list.
    ''' </summary>
    Public MustOverride Sub AdaptMenu()

    ''' <summary>
    ''' Adapts the menu tools to the selected rows: the document commands need a document at the
    ''' current row; the list commands (export, send to, remove, delete...) take the selected rows.
    ''' </summary>
    Public Overridable Sub AdaptMenuBySelection()
        If mm Is Nothing Then Return
        Dim di As DocInfoManager = GetCurrentDI()
        mm.Menus.EnableTools(EnableReasonEnum.AttachedDoc, di IsNot Nothing AndAlso di.GetResolvedDi().ProviderID <> ProviderEnum.NoProvider)
        mm.Menus.EnableTools(EnableReasonEnum.reList, GetSelectedRows().Count > 0)
    End Sub

    ''' <summary>
    ''' Gives back the menu captions and tools that AdaptMenu and AdaptMenuBySelection changed.
    ''' </summary>
    Public Overridable Sub RestoreMenu()
        mm.Menus.ToolSetCaption("ID_ItemFileOpen", languages.Languages.GetString(708))
        mm.Menus.EnableTools(EnableReasonEnum.AttachedDoc, False)
        mm.Menus.EnableTools(EnableReasonEnum.reList, False)
    End Sub

    ''' <summary>
    ''' Makes the main form's toolbar of the given key (MainForm.*BarKey) the list's toolbar; it is
    ''' shown while the list is active.
    ''' </summary>
    Protected Sub SetToolbar(ByVal toolbarKey As String)
        If myActivated Then ShowToolbar(False)
        myToolbarKey = toolbarKey
        If myActivated Then ShowToolbar(True)
    End Sub

    Private Sub ShowToolbar(ByVal visible As Boolean)
        If mm Is Nothing OrElse String.IsNullOrEmpty(myToolbarKey) Then Return
        If mm.Form.ToolBars.Toolbars.Exists(myToolbarKey) Then mm.Form.ToolBars.Toolbars(myToolbarKey).Visible = visible
    End Sub

    ''' <summary>
    ''' Makes the popup menu of the given id the list's context menu (CtxMenu), shown by a right
    ''' click on the grid.
    ''' </summary>
    Protected Sub RegisterContextMenu(ByVal menuId As String)
        If CtxMenu Is Nothing Then AddHandler mm.Form.ToolBars.BeforeToolDropdown, AddressOf ToolBars_BeforeToolDropdown
        CtxMenu = CType(mm.Form.ToolBars.Tools(menuId), PopupMenuTool)
    End Sub

    Private Sub ToolBars_BeforeToolDropdown(ByVal sender As Object, ByVal e As BeforeToolDropdownEventArgs)
        If myShowingContextMenu AndAlso e.Tool.Key = CtxMenu.Key Then OnContextMenu(e)
    End Sub

    ''' <summary>
    ''' Called before the context menu drops down, to set its tools: they follow the selection.
    ''' </summary>
    Protected Overridable Sub OnContextMenu(ByVal e As BeforeToolDropdownEventArgs)
        AdaptMenuBySelection()
    End Sub

    ''' <summary>
    ''' Shows the context menu at the mouse pointer.
    ''' </summary>
    Private Sub ShowContextMenu()
        If CtxMenu Is Nothing Then Return
        myShowingContextMenu = True
        Try
            CtxMenu.ShowPopup()
        Finally
            myShowingContextMenu = False
        End Try
    End Sub
#End Region

#Region " Rows "
    ''' <summary>
    ''' The data row behind a grid row (Nothing for no row and for a group-by row).
    ''' </summary>
    Protected Function DataRowFromGridRow(ByVal row As UltraGridRow) As UltraDataRow
        If row Is Nothing Then Return Nothing
        Return TryCast(row.ListObject, UltraDataRow)
    End Function

    ''' <summary>
    ''' The index in the list's data (cursor or memory list) of a data row: its position among
    ''' the rows of its band under its parent row; -1 for none.
    ''' </summary>
    Protected Function DataRowToCursorIndex(ByVal row As UltraDataRow) As Integer
        If row Is Nothing Then Return -1
        Return row.Index
    End Function

    ''' <summary>
    ''' The selected grid rows, or the active row when none is selected; group-by rows are no
    ''' items and are left out.
    ''' </summary>
    Protected Function GetSelectedRows() As List(Of UltraGridRow)
        Dim rows As New List(Of UltraGridRow)
        For Each row As UltraGridRow In Grid.Selected.Rows
            If Not TypeOf row Is UltraGridGroupByRow Then rows.Add(row)
        Next
        If rows.Count = 0 AndAlso Grid.ActiveRow IsNot Nothing AndAlso Not TypeOf Grid.ActiveRow Is UltraGridGroupByRow Then
            rows.Add(Grid.ActiveRow)
        End If
        Return rows
    End Function

    ''' <summary>
    ''' The top-level row that stays next to the selection once the selected rows are gone: the
    ''' first one after the selection, else the last one before it (Nothing when no row remains).
    ''' With only sub-rows selected, their top-level row stays.
    ''' </summary>
    Protected Function GetRemainingRow() As UltraGridRow
        Dim index As Integer = GetRemainingRowIndex()
        Dim selected As List(Of UltraGridRow) = GetSelectedRows()
        For Each row As UltraGridRow In Grid.Rows
            If selected.Contains(row) Then Continue For
            If index = 0 Then Return row
            index -= 1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The index that GetRemainingRow has among the top-level rows once the selected rows are
    ''' gone (so that it can be activated after they were deleted); when no row remains, the
    ''' count of the rows that remain (no row has that index: the callers check it against the count).
    ''' </summary>
    Protected Function GetRemainingRowIndex() As Integer
        Dim selected As List(Of UltraGridRow) = GetSelectedRows()
        If selected.Count = 0 Then Return Grid.Rows.Count
        Dim rows As New List(Of UltraGridRow)
        For Each row As UltraGridRow In Grid.Rows
            rows.Add(row)
        Next
        Dim first As Integer = -1, last As Integer = -1
        For i As Integer = 0 To rows.Count - 1
            If selected.Contains(rows(i)) Then
                If first < 0 Then first = i
                last = i
            End If
        Next
        If first < 0 Then
            ' Only sub-rows are selected: their top-level row stays.
            Dim top As UltraGridRow = selected(0)
            Do Until top.ParentRow Is Nothing : top = top.ParentRow : Loop
            Return rows.IndexOf(top)
        End If
        Dim removedBefore As Integer = 0
        For i As Integer = 0 To last
            If selected.Contains(rows(i)) Then removedBefore += 1
        Next
        For i As Integer = last + 1 To rows.Count - 1
            If Not selected.Contains(rows(i)) Then Return i - removedBefore
        Next
        For i As Integer = first - 1 To 0 Step -1
            If Not selected.Contains(rows(i)) Then Return i
        Next
        Return rows.Count - removedBefore
    End Function

    ''' <summary>
    ''' The document entry of a grid row (Nothing for none).
    ''' </summary>
    Protected MustOverride Function GetDI(ByVal row As UltraGridRow) As DocInfoManager

    ''' <summary>
    ''' The document entry of the active row (Nothing for none).
    ''' </summary>
    Public MustOverride Function GetCurrentDI() As DocInfoManager

    ''' <summary>
    ''' The document entries of the selected rows; includeSubnodes adds their sub-rows.
    ''' </summary>
    Public MustOverride Function GetSelectedDIs(Optional ByVal includeSubnodes As Boolean = True) As DocInfoList

    ''' <summary>
    ''' The row under a point of the grid (client coordinates), or Nothing.
    ''' </summary>
    Private Function RowAt(ByVal point As Point) As UltraGridRow
        Dim element As UIElement = Grid.DisplayLayout.UIElement.ElementFromPoint(point)
        If element Is Nothing Then Return Nothing
        Return TryCast(element.GetContext(GetType(UltraGridRow)), UltraGridRow)
    End Function
#End Region

#Region " Row icons "
    ''' <summary>
    ''' Gives the row's selector the state icon (and takes it off the row that had it).
    ''' </summary>
    Private Sub SetStateIcon(ByVal gridRow As UltraGridRow, ByVal icon As Image)
        If gridRow Is Nothing Then Return
        If myStateIconRow IsNot Nothing AndAlso myStateIconRow IsNot gridRow Then ClearRowStateIcon(myStateIconRow)
        gridRow.RowSelectorAppearance.Image = icon
        myStateIconRow = gridRow
    End Sub

    ''' <summary>
    ''' Marks the row as the active one (the row selector's icon).
    ''' </summary>
    Protected Sub SetRowActiveIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        SetStateIcon(gridRow, Images.PicDataActive)
        ErrorToolTip.SetToolTip(Grid, Nothing)
    End Sub

    ''' <summary>
    ''' Marks the row as being edited.
    ''' </summary>
    Protected Sub SetRowEditIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        SetStateIcon(gridRow, Images.PicDataEditing)
    End Sub

    ''' <summary>
    ''' Marks the row as locked by another user.
    ''' </summary>
    Protected Sub SetRowLockedIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        SetStateIcon(gridRow, Images.PicDataLocked)
    End Sub

    ''' <summary>
    ''' Marks the row as changed by another user and read again.
    ''' </summary>
    Protected Sub SetRowResyncedIcon(ByVal gridRow As UltraGridRow, ByVal dataRow As UltraDataRow)
        SetStateIcon(gridRow, Images.PicDataResynced)
    End Sub

    ''' <summary>
    ''' Marks the row with the error icon; the error text shows as the grid's tooltip.
    ''' </summary>
    Protected Sub SetRowError(ByVal gridRow As UltraGridRow, ByVal errorText As String)
        SetStateIcon(gridRow, Images.picErrorIcon.GetImage(IconStruct.IconFlavourEnum.Normal))
        ErrorToolTip.SetToolTip(Grid, errorText)
    End Sub

    ''' <summary>
    ''' Takes the state icon off the row.
    ''' </summary>
    Protected Overridable Sub ClearRowStateIcon(ByVal gridRow As UltraGridRow, Optional ByVal dataRow As UltraDataRow = Nothing)
        If gridRow Is Nothing Then Return
        gridRow.RowSelectorAppearance.Image = Nothing
        If gridRow Is myStateIconRow Then myStateIconRow = Nothing
    End Sub

    ''' <summary>
    ''' Shows that reading or writing the active row failed (after a database error): the row gets
    ''' the error icon.
    ''' </summary>
    Protected Sub SetErrorState()
        SetRowError(Grid.ActiveRow, Nothing)
    End Sub
#End Region

#Region " Grid events "
    ''' <summary>
    ''' MemoryListControl handles AfterRowActivate itself (Handles); every other list gets it here.
    ''' </summary>
    Private Sub Grid_AfterRowActivateBase(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.AfterRowActivate
        If TypeOf Me Is MemoryListControl Then Return
        Grid_AfterRowActivate(sender, e)
    End Sub

    ''' <summary>
    ''' A row became active: it gets the active icon, and the menus follow it.
    ''' </summary>
    Protected Overridable Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        SetRowActiveIcon(Grid.ActiveRow, Nothing)
        currentDataRow = DataRowFromGridRow(Grid.ActiveRow)
        If IsActive Then AdaptMenuBySelection()
    End Sub

    ''' <summary>
    ''' The selection changed: the menus of the active list follow it.
    ''' </summary>
    Protected Overridable Sub Grid_AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs) Handles Grid.AfterSelectChange
        If IsActive AndAlso Not isInternalAction Then AdaptMenuBySelection()
    End Sub

    ''' <summary>
    ''' A row is shown for the first time or again after its data changed; the subclasses style it.
    ''' </summary>
    Protected Overridable Sub Grid_InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs) Handles Grid.InitializeRow
    End Sub

    ''' <summary>
    ''' A double click on a row opens its document.
    ''' </summary>
    Protected Overridable Sub Grid_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Grid.DoubleClick
        Dim row As UltraGridRow = RowAt(New Point(MouseClickX, MouseClickY))
        If row IsNot Nothing Then OpenAttachedDoc(row, True, False, True)
    End Sub

    ''' <summary>
    ''' The mouse was pressed: the point is kept (MouseClickX/Y), and a left press on a row marks
    ''' the box the mouse must leave to start dragging.
    ''' </summary>
    Private Sub Grid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid.MouseDown
        MouseClickX = e.X
        MouseClickY = e.Y
        ClearDragBox()
        If e.Button = MouseButtons.Left AndAlso RowAt(e.Location) IsNot Nothing Then
            DragBoxFromMouseDown = New Rectangle(New Point(e.X - DragSize.Width \ 2, e.Y - DragSize.Height \ 2), DragSize)
        End If
    End Sub

    ''' <summary>
    ''' The mouse moved with the left button down out of the drag box: the selected rows are
    ''' dragged (DoStartDrag).
    ''' </summary>
    Protected Overridable Sub Grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid.MouseMove
        If e.Button <> MouseButtons.Left OrElse myIsEditing OrElse Not CanStartDragNow(e.X, e.Y) Then Return
        ClearDragBox()
        DragTime = Util.GetTickCount()
        Try
            DoStartDrag()
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        Finally
            DragTime = Long.MaxValue
        End Try
    End Sub

    ''' <summary>
    ''' A right click shows the context menu for the row under the mouse (selected first when it
    ''' was not).
    ''' </summary>
    Private Sub Grid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid.MouseUp
        ClearDragBox()
        If e.Button <> MouseButtons.Right OrElse CtxMenu Is Nothing Then Return
        Dim row As UltraGridRow = RowAt(e.Location)
        If row IsNot Nothing AndAlso Not row.Selected Then
            Grid.Selected.Rows.Clear()
            Grid.ActiveRow = row
            row.Selected = True
        End If
        ShowContextMenu()
    End Sub

    ''' <summary>
    ''' Something is dropped onto the list; the lists that take drops handle it.
    ''' </summary>
    Protected Overridable Sub Grid_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Grid.DragDrop
        e.Effect = DragDropEffects.None
    End Sub

    ''' <summary>
    ''' Something is dragged over the list: the effect is GetDropEffect's (none right after this
    ''' list started the drag).
    ''' </summary>
    Protected Overridable Sub Grid_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Grid.DragOver
        If IsGracePeriodActive() Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = GetDropEffect(e)
        End If
    End Sub

    Protected Overridable Sub Grid_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Grid.DragEnter
        Grid_DragOver(sender, e)
    End Sub

    Protected Overridable Sub Grid_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.DragLeave
    End Sub

    Private Sub Grid_BeforeRowDeactivate(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Grid.BeforeRowDeactivate
        DoGrid_BeforeRowDeactivate(sender, e)
    End Sub

    ''' <summary>
    ''' Called before the active row is left (the grid's BeforeRowDeactivate): it loses its state
    ''' icon.
    ''' </summary>
    Protected Overridable Sub DoGrid_BeforeRowDeactivate(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ClearRowStateIcon(Grid.ActiveRow)
    End Sub

    ''' <summary>
    ''' Called when a data row is first read by the grid, to fill its cells.
    ''' </summary>
    Protected MustOverride Sub UltraDataSource_InitializeDataRow(ByVal sender As Object, ByVal e As InitializeDataRowEventArgs)

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        RowEndEdit(sender, New RowEndEditEventArgs)
    End Sub

    ''' <summary>
    ''' Called when the grid has written an edited value into its data row, to write the row.
    ''' </summary>
    Protected Overridable Sub RowEndEdit(ByVal sender As Object, ByVal e As RowEndEditEventArgs)
    End Sub
#End Region

#Region " Drag and drop "
    ''' <summary>
    ''' Starts dragging the selected rows.
    ''' </summary>
    Protected MustOverride Sub DoStartDrag()

    ''' <summary>
    ''' The effects a drag from this list allows.
    ''' </summary>
    Protected MustOverride Function GetAllowedDropEffects() As System.Windows.Forms.DragDropEffects

    ''' <summary>
    ''' The effect of a drop onto this list (none; the lists that take drops say theirs).
    ''' </summary>
    Protected Overridable Function GetDropEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects
        Return DragDropEffects.None
    End Function
#End Region

#Region " Commands "
    ''' <summary>
    ''' Deletes the selected rows.
    ''' </summary>
    Public MustOverride Sub DoDelete()

    ''' <summary>
    ''' Puts the selected rows on the clipboard (cut: to be moved).
    ''' </summary>
    Public MustOverride Sub DoCopy(ByVal cut As Boolean)

    ''' <summary>
    ''' Starts renaming the active row; False when the list cannot rename (the caller then renames
    ''' in the tree).
    ''' </summary>
    Public MustOverride Function DoRename() As Boolean

    ''' <summary>
    ''' Selects all rows.
    ''' </summary>
    Public Overridable Sub DoSelectAll()
        For Each row As UltraGridRow In Grid.Rows
            row.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Opens the document of the active row (browser: shows it in its browser instead).
    ''' </summary>
    Public Sub DoOpenAttachedDoc(ByVal browser As Boolean)
        If Grid.ActiveRow Is Nothing Then Return
        OpenAttachedDoc(Grid.ActiveRow, True, browser, True)
    End Sub

    ''' <summary>
    ''' Opens the document of a row through its application; bResolveSoftlink opens a softlink's
    ''' target (else the softlink itself, which leads to its target node), browser shows the
    ''' document in its browser instead, useDefaultAction opens the source where the document
    ''' says so.
    ''' </summary>
    Protected Overridable Sub OpenAttachedDoc(ByVal row As UltraGridRow, ByVal bResolveSoftlink As Boolean, ByVal browser As Boolean, ByVal useDefaultAction As Boolean)
        OpenDocument(GetDI(row), bResolveSoftlink, browser, useDefaultAction)
    End Sub

    ''' <summary>
    ''' Opens a document (Nothing: none) as OpenAttachedDoc opens a row's.
    ''' </summary>
    Protected Sub OpenDocument(ByVal di As DocInfoManager, ByVal bResolveSoftlink As Boolean, ByVal browser As Boolean, ByVal useDefaultAction As Boolean)
        If di Is Nothing Then Return
        If bResolveSoftlink Then di = CType(di.GetResolvedDi(), DocInfoManager)
        If browser Then
            mm.DocOperations.LocateDocInBrowser(di)
        Else
            mm.DocOperations.OpenDoc(di, useDefaultAction)
        End If
    End Sub

    ''' <summary>
    ''' Prints the documents of the selected rows.
    ''' </summary>
    Public Sub DoPrintAttachedDoc()
        For Each di As DocInfoManager In GetSelectedDIs(False)
            If di IsNot Nothing Then mm.DocOperations.PrintDoc(CType(di.GetResolvedDi(), DocInfoManager))
        Next
    End Sub

    ''' <summary>
    ''' Shows the document of the active row in its browser (folder, mail folder).
    ''' </summary>
    Public Sub DoLocateInBrowser()
        DoOpenAttachedDoc(True)
    End Sub

    ''' <summary>
    ''' Opens the original (source) of the document of the active row.
    ''' </summary>
    Public Sub DoViewOriginal()
        Dim di As DocInfoManager = GetDI(Grid.ActiveRow)
        If di Is Nothing Then Return
        di = CType(di.GetResolvedDi(), DocInfoManager)
        If di.SourceProviderID = ProviderEnum.NoProvider Then Return
        mm.DocOperations.OpenDoc(CType(di.CreateSourceClone(True), DocInfoManager), False)
    End Sub

    ''' <summary>
    ''' Copies the documents of the selected rows (and of their sub-rows) into a new folder of the
    ''' export folder and shows it.
    ''' </summary>
    Public Sub DoExportDocs()
        mm.DocOperations.DoExport(DocInfoList.CopyToFlatList(GetSelectedDIs(True)))
    End Sub

    ''' <summary>
    ''' Sends the documents of the selected rows to the Send To target of the given path (the
    ''' Send To menu's tool: its Tag and caption).
    ''' </summary>
    Public Sub DoSendTo(ByVal sendToPath As String, ByVal caption As String)
        mm.DocOperations.PerformShellDrop2(DocInfoList.CopyToFlatList(GetSelectedDIs(True)), sendToPath, caption)
    End Sub

    ''' <summary>
    ''' Packs the documents of the selected rows into a zip file in the export folder.
    ''' </summary>
    Public Sub DoSendToZip()
        mm.DocOperations.DoZip(DocInfoList.CopyToFlatList(GetSelectedDIs(True)))
    End Sub

    ''' <summary>
    ''' Shows the Send To menu below the active row.
    ''' </summary>
    Public Sub DoShowSendToMenu()
        Dim location As Point = Grid.PointToScreen(Point.Empty)
        If Grid.CurrentCell IsNot Nothing Then
            Dim cell As Rectangle = Grid.GetCellDisplayRectangle(Grid.CurrentCell.ColumnIndex, Grid.CurrentCell.RowIndex, False)
            location = Grid.PointToScreen(New Point(cell.Left, cell.Bottom))
        End If
        CType(mm.Form.ToolBars.Tools("ID_SendToMenu"), PopupMenuTool).ShowPopup(location)
    End Sub
#End Region

End Class
End Namespace
