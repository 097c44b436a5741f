' Binds a grid of structure records to database cursors and keeps both in step while the user
' browses, edits, sorts, drags and deletes. LoadGridData clones ReadCursor from WriteCursor and
' only sets a row count; UltraDataSource_InitializeDataRow then fills rows on demand through
' GetRowInDB and UpdateDataSource, and nested child rows read through a short-lived cursor held in
' NestedRowsInfo. Requery and SelectById only queue work when the list is inactive; OnListActivate
' runs InternalPerformRequery and then PerformQueuedSelection. Editing write-locks Record on the
' first keystroke, and ConditionalRecordUpdate commits it when the row is left.
Option Compare Text

Imports elvobex.manager.db
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinDataSource
Imports System.Windows.Forms


Namespace controls
Friend Class DbListControl
    Inherits ListControl

    ''' <summary>
    ''' Shared across all instances; set from the start parameters when the StartApp event arrives.
    ''' </summary>
    Public Shared DebugRaceCondition As Boolean
    ''' <summary>
    ''' Set while DB_RecordResynced pushes a cell value into the open editor, so
    ''' EditControl_ValueChanged does not take that for user input and try to lock the record.
    ''' </summary>
    Protected SettingData As Boolean

    ''' <summary>
    ''' Declared WithEvents so the RecordFieldChanged, RecordUpdated, RecordBeforeUpdate,
    ''' RecordLocked, RecordCancelled, RecordNotLockable and RecordResynced handlers below are wired
    ''' to whatever instance StartDB assigns.
    ''' </summary>
    Protected WithEvents DB As elvobex.manager.db.DbMain

    ''' <summary>
    ''' Static cursor with no extra data features, cloned from WriteCursor on each load; rows of the
    ''' top band are read through it when no write access is needed.
    ''' </summary>
    Protected ReadCursor As elvobex.manager.db.Cursor
    ''' <summary>
    ''' Dynamic cursor carrying the sort string; it is requeried and is the source for ReadCursor
    ''' clones and for rows opened for editing.
    ''' </summary>
    Protected WriteCursor As elvobex.manager.db.Cursor
    ''' <summary>
    ''' Set by Requery and cleared by InternalPerformRequery, so a requery requested while the list
    ''' is hidden runs once when it is activated.
    ''' </summary>
    Protected RequeryPending As Boolean
    ''' <summary>
    ''' The record of the active top-level row as returned by GetRowInDB for editing; Nothing while
    ''' a child row is active or between FinishDB and StartDB, in which case the commit paths skip
    ''' their work.
    ''' </summary>
    Protected Record As StructureRecord

    ' Speichert in der Liste einen Id, der aktiviert werden soll, sobald die Liste aktiviert wird.
    ' Die Kombination RequeryPending + ActivateId kann ähnlich benutzt werden.

    Protected Class SelectionInfo
        ''' <summary>
        ''' Node to make the active row; 0 means the first of SelectIds is activated instead.
        ''' </summary>
        Public ActivateId As Integer
        Public SelectIds As NodeIdList
        ''' <summary>
        ''' Activated instead of ActivateId when no row with ActivateId could be made current.
        ''' </summary>
        Public FallbackId As Integer
        ''' <summary>
        ''' When True, ActivateId and SelectIds are filled from the grid at the moment the deferred
        ''' requery actually runs, not when it was requested.
        ''' </summary>
        Public UseCurrent As Boolean
    End Class
    ''' <summary>
    ''' Nothing when no selection is pending; PerformQueuedSelection clears it before applying it,
    ''' so a queued selection is applied at most once.
    ''' </summary>
    Protected QueuedSelectionInfo As SelectionInfo

    ''' <summary>
    ''' The editor of the cell that last entered edit mode; held WithEvents so its exit and
    ''' value-change events can be intercepted.
    ''' </summary>
    Protected WithEvents EditControl As EmbeddableEditorBase
    ''' <summary>
    ''' True once TryLockRecord obtained a write lock for the current editing session; it is reset
    ''' when the lock is dropped or the row's values were copied into the record.
    ''' </summary>
    Protected RowDataChanged As Boolean

    ''' <summary>
    ''' Replaces any pending selection; SelectById and DoStartDrag use this, and the selection is
    ''' applied by PerformQueuedSelection after the next load or on activation.
    ''' </summary>
    Public Sub QueueSelection(ByVal activateId As Integer, ByVal selectIds As NodeIdList, Optional ByVal fallbackId As Integer = 0)
        Dim si As New DbListControl.SelectionInfo
        si.ActivateId = activateId
        si.SelectIds = selectIds
        si.FallbackId = fallbackId
        QueuedSelectionInfo = si
    End Sub

    Private Sub Grid_AfterEnterEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.AfterEnterEditMode
        Try
            ' Leaves drag preparation and marks the control as editing, then remembers the cell's
            ' editor so its events reach the handlers declared on EditControl.
            ClearDragBox()

            myIsEditing = True
            EditControl = Grid.ActiveCell.Column.Editor

            ' Date cells get year auto-fill, overwrite mode and the caret at the start, so typing
            ' replaces the shown date from the left.
            If TypeOf EditControl Is DateTimeEditor Then
                With CType(EditControl, DateTimeEditor)
                    .AutoFillDate = UltraWinMaskedEdit.AutoFillDate.Year
                    .InsertMode = False
                    .SelectionLength = 0
                    .SelectionStart = 0
                End With
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for DBNull; otherwise the date is converted with the current culture, with
    ''' or without its time part.
    ''' </summary>
    Protected Shared Function DateToString(ByVal dateValue As Object, ByVal bWithTime As Boolean) As String
        If IsDBNull(dateValue) Then
            Return Nothing
        Else
            Dim myDate As Date = CDate(dateValue)
            If bWithTime Then
                Return CStr(myDate)
            Else
                Return CStr(myDate.Date)
            End If
        End If
    End Function

    ''' <summary>
    ''' Example: stored value is day D at 14:30. Entering day D again returns the stored value
    ''' including 14:30; entering day D+1 returns D+1 at 00:00. A new value of Nothing or DBNull
    ''' yields DBNull, and the original may be DBNull as it is passed through CDate2.
    ''' </summary>
    Protected Shared Function GetDateValueToStore(ByVal origDate As Object, ByVal newDate As Object) As Object
        ' Das ursprüngliche Datum samt Uhrzeit zurückgeben, wenn der Tag gleich geblieben ist,
        ' sonst Mitternacht des eingegebenen Datums.

        Dim myOrigDate As DateTime = elvobex.lib.Util.CDate2(origDate)

        If newDate Is Nothing OrElse IsDBNull(newDate) Then
            Return DBNull.Value
        Else
            Dim myNewDate As DateTime = CDate(newDate)

            If myNewDate.Date.Equals(myOrigDate.Date) Then
                Return myOrigDate
            Else
                Return myNewDate.Date
            End If
        End If
    End Function

    ''' <summary>
    ''' Exposes the write cursor, whose sort string and requery state describe the list as shown.
    ''' </summary>
    Friend ReadOnly Property DBCursor() As elvobex.manager.db.Cursor
        Get
            Return WriteCursor
        End Get
    End Property

    ''' <summary>
    ''' Opens a separate static cursor with all data features holding the children of nodeID; the
    ''' caller owns it and NestedRowsInfo closes it when done.
    ''' </summary>
    Protected Function GetChildCursor(ByVal nodeID As Integer) As elvobex.manager.db.Cursor
        Dim c As elvobex.manager.db.Cursor
        c = DB.CreateCursor(DataFeaturesEnum.Everything, CursorType.StaticType)

        c.FetchChildren(nodeID, False, 0, False, False, False, False, False)

        Return c
    End Function

    ' Wird beim Locate benötigt
    Protected Overridable Function GetIdForLocate() As Integer
        ' Overridable so a derived list can locate a different node than the active row's.
        Return GetCurNodeID()
    End Function

    ''' <summary>
    ''' Jumps from this list to the item's place in the structure: selects the item's structure
    ''' ancestor, lets dependent controls update, then selects the item itself in the sibling list
    ''' and switches to the structure tab. Nothing happens when there is no id to locate.
    ''' </summary>
    Overridable Sub DoLocate()
        Dim sNodeID As Integer
        Dim shouldBeSelected As Integer = GetIdForLocate()
        If shouldBeSelected = 0 Then Return

        'In nächste Struktur-Ebene navigieren
        sNodeID = mm.db.TreeModel.GetStructureAncestor(shouldBeSelected)
        mm.ActiveStructureControl.SelectNode(sNodeID, False, True, Nothing)
        mm.ActiveStructureControl.UpdateDependentControls()
        mm.Form.ListTabControl.SiblingListControl.SelectById(shouldBeSelected, Nothing, 0)

        mm.Form.ListTabControl.ActivateStructureTab(False)

        mm.FireUiCommandCompleted(UIContextEnum.List, False)
    End Sub

    Protected Overrides Sub LoadGridData()
        ' Forgets the cached data row so nothing refers to a row of the list that is about to be
        ' cleared.
        currentDataRow = Nothing

        ' Forces a collection and waits for finalizers before the new read cursor is cloned, so
        ' objects dropped from the previous load are finalized first.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        Try
            ' ReadCursor becomes a static snapshot of WriteCursor's current result and order; if
            ' cloning fails the grid keeps its old rows.
            ReadCursor = WriteCursor.CreateClone(DataFeaturesEnum.Nothing, False, CursorType.StaticType)
        Catch ex As Exception
            HandleDBException(ex)
            Exit Sub
        End Try

        If Not Me.Initialized Then
            InitGridLoad()
        End If

        ' Grid sort arrows are set from the cursor's sort string, since sorting is done by the
        ' cursor and not by the grid.
        SetSortOrderIndicators(WriteCursor.SortString)

        Me.UltraDataSource.Rows.Clear()

        GC.Collect()
        GC.WaitForPendingFinalizers()

        Dim count As Integer = ReadCursor.RecordCount()

        Try
            isInternalAction = True
            ' Only the number of rows is set here; the rows stay empty until the grid asks for
            ' them and UltraDataSource_InitializeDataRow fills them. isInternalAction marks the
            ' row activations made during this block as internal.
            Me.UltraDataSource.Rows.SetCount(count)
            ' With a selection queued, the first row gets no active icon because
            ' PerformQueuedSelection is about to choose the row.
            If count > 0 AndAlso Not SelectionQueued Then
                Me.SetRowActiveIcon(Grid.Rows(0), Nothing)
            End If

            If count > 0 AndAlso Me.Grid.Rows.Count > 0 Then
                If SelectionQueued Then
                    PerformQueuedSelection()
                ElseIf Grid.ActiveRow Is Nothing Then
                    Grid.ActiveRow = Grid.Rows(0)
                End If
            End If
        Finally
            isInternalAction = False
        End Try

        ' Runs even when the list is empty, so list-loaded handling also covers zero rows.
        DoAfterListLoadEvents()
    End Sub
    Protected Overrides Sub RowEndEdit(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDataSource.RowEndEditEventArgs)
        Try
            ' After the base handling, a write-locked record is written to the database once the
            ' row's edit ends.
            MyBase.RowEndEdit(sender, e)
            ConditionalRecordUpdate()
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' keepCurrentRecord queues a selection with UseCurrent, so the active and selected rows are
    ''' read just before the requery and restored after it. Only the active list requeries at once;
    ''' any other list keeps RequeryPending until OnListActivate.
    ''' </summary>
    Overrides Sub Requery(Optional ByVal keepCurrentRecord As Boolean = False)
        RequeryPending = True

        If keepCurrentRecord Then
            Dim si As New DbListControl.SelectionInfo
            si.UseCurrent = True
            QueuedSelectionInfo = si
        End If

        If Me Is mm.Form.ActiveListControl Then
            InternalPerformRequery()
        End If
    End Sub

    ''' <summary>
    ''' Assigns a category to all selected nodes. In a sibling list this needs list edit rights;
    ''' pending edits are committed first, and after a successful assignment the list is requeried
    ''' keeping the selection and the structure view is refreshed.
    ''' </summary>
    Sub DoAssignCategory(ByVal cat As CategoriesClass.Category)
        Try
            Dim lst As NodeIdList
            lst = GetSelectedNodeIDs()
            If lst.Count = 0 Then Exit Sub

            If TypeOf Me Is SiblingListControl AndAlso Not mm.UserAccess.EditList Then Exit Sub

            ' Writes any pending edit before the category change, so the requery that follows does
            ' not discard it.
            UpdateCurrentRecord()
            If mm.StructureOperations.SetCategory(lst, cat) Then
                Try
                    Requery(True)
                Finally
                End Try

                mm.ActiveStructureControl.DoRefresh(Nothing, 0, False, "", False, 0)
            End If

            mm.FireUiCommandCompleted(UIContextEnum.List, False)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected branches after confirmation. Nothing happens without a selection or
    ''' when the active row is the node held in myNodeID.
    ''' </summary>
    Sub DoDeleteBranches()
        Try
            Dim lst As NodeIdList
            lst = GetSelectedNodeIDs()
            If lst.Count = 0 Then Exit Sub

            If GetCurNodeID() = myNodeID Then Exit Sub

            ' The row to land on is determined before deleting, while the rows still exist; after
            ' the requery the grid moves to that node.
            Dim nodeIDAfterDel As Integer = GetRemainingNodeID()

            UpdateCurrentRecord()
            If mm.StructureOperations.DeleteBranches(lst, False, False, _
                "EditDeleteRowsConfirm", "CmdDeleteItem", False, Nothing, Nothing) Then

                Try
                    Requery()
                    GridGotoNodeID(nodeIDAfterDel)

                    mm.FireUiCommandCompleted(UIContextEnum.List, False)
                Finally
                End Try
            End If
        Catch ex As Exception When Not NormDebug
            ' The When filter lets exceptions pass unhandled while NormDebug is set.
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Searches only the top-level rows; when no row carries the id, the active row stays as it is.
    ''' </summary>
    Protected Sub GridGotoNodeID(ByVal nodeID As Integer)
        For Each gridRow As UltraGridRow In Grid.Rows
            If Me.GetNodeID(gridRow) = nodeID Then
                Grid.ActiveRow = gridRow
                Return
            End If
        Next
    End Sub

    Overrides Sub DoDelete()
        DoDeleteBranches()
    End Sub


    ' Gibt an, ob gerade auf eine andere Selektion und Aktivierung gewartet wird.
    Public ReadOnly Property SelectionQueued() As Boolean
        Get
            Return Not QueuedSelectionInfo Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Cancels edit mode when the row is read-only, a list item or a tree item and the user lacks
    ''' the matching right; one missing right is enough to cancel.
    ''' </summary>
    Private Sub Grid_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Grid.BeforeEnterEditMode
        Try
            Dim isListItem As Boolean
            Dim isTreeItem As Boolean
            Dim readOnlyValue As Boolean

            ' If a flag column is missing or its value cannot be converted, the flags read so far
            ' stay as they are and the rest remain False, so that row is not blocked by them.
            Try
                Dim row As UltraGridRow = Me.Grid.ActiveRow
                isListItem = CBool(row.Cells("IsListItem").Value)
                isTreeItem = CBool(row.Cells("IsTreeItem").Value)
                readOnlyValue = CBool(row.Cells("ReadOnly").Value)
            Catch
            End Try

            If readOnlyValue And (Not mm.UserAccess.EditReadOnly) Then
                e.Cancel = True
            End If

            If isListItem And (Not mm.UserAccess.EditList) Then
                e.Cancel = True
            End If

            If isTreeItem And (Not mm.UserAccess.EditStructure) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ' Führt ein bis dato noch nicht durchgeführtes Requery aus
    Protected Sub InternalPerformRequery()
        ' Does nothing unless a requery was requested; the flag is cleared first so a nested call
        ' does not requery twice.
        If Not RequeryPending Then Exit Sub

        RequeryPending = False

        Dim si As SelectionInfo = QueuedSelectionInfo

        ' Captures the active and selected nodes now, before the cursor is requeried, turning a
        ' UseCurrent request into concrete ids that PerformQueuedSelection can restore.
        If Not si Is Nothing AndAlso si.UseCurrent Then
            si.ActivateId = GetCurNodeID()
            si.SelectIds = GetSelectedNodeIDs()
            si.UseCurrent = False
        End If

        ' The hourglass is hidden in Finally, so a failing requery or load still restores the
        ' cursor.
        elvobex.lib.AppServices.HourglassShow()
        Try
            WriteCursor.Requery()
            DoLoadGridData()
        Finally
            elvobex.lib.AppServices.HourglassHide()
        End Try

        If WriteCursor.RecordCount() > 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Positions a cursor on the data row and returns its record, read-locked or write-locked. Rows
    ''' of a nested band use the NestedRowsInfo cursor kept in the rows collection's Tag and are
    ''' never opened for editing; top-band rows use WriteCursor for editing and ReadCursor
    ''' otherwise.
    ''' </summary>
    Protected Function GetRowInDB(ByVal row As UltraDataRow, ByVal forEdit As Boolean) As StructureRecord
        Dim cur As elvobex.manager.db.Cursor

        Dim rowIndex As Integer = DataRowToCursorIndex(row)

        If Not row.ParentCollection.Tag Is Nothing Then
            Dim info As NestedRowsInfo = CType(row.ParentCollection.Tag, DbListControl.NestedRowsInfo)

            ' Registers the row as fetched, opening the child cursor on first use, so the cursor
            ' can be closed after all child rows were read.
            info.RequestRow(rowIndex)
            cur = info.Cur
            forEdit = False
        ElseIf forEdit Then
            cur = WriteCursor
        Else
            cur = ReadCursor
        End If

        cur.MoveToRow(rowIndex, True)

        Dim rec As StructureRecord = cur.StructureRec

        If forEdit Then
            ' The False argument is passed to TryLock in both branches; the returned record stays
            ' locked, and callers such as GetCurrentDI release read locks themselves.
            rec.TryLock(ReadWriteEnum.Write, False)
        Else
            rec.TryLock(ReadWriteEnum.Read, False)
        End If

        Return rec
    End Function

    ''' <summary>
    ''' Opens the target of the active row's softlink without resolving it.
    ''' </summary>
    Public Sub DoShowSoftlinkTarget()
        If Me.Grid.ActiveRow Is Nothing Then Exit Sub
        OpenAttachedDoc(Me.Grid.ActiveRow, False, False, False)
    End Sub

    ''' <summary>
    ''' Leaves the ByRef arguments untouched when there is no active row.
    ''' </summary>
    Public Sub GetCurrentItemInfo(ByRef guid As elvobex.lib.GuidString, ByRef di As DocInfoManager, ByRef caption As String)
        Dim row As UltraGridRow

        row = Me.Grid.ActiveRow

        If row Is Nothing Then Exit Sub

        caption = elvobex.lib.Util.CStr2(row.Cells("Title").Value)
        guid = New elvobex.lib.GuidString(CStr(row.Cells("Guid").Value))
        di = GetCurrentDI()
    End Sub
    ''' <summary>
    ''' Nothing is shown without a current item; otherwise the open command's caption depends on
    ''' whether the item offers the offline button, before the base class builds the menu.
    ''' </summary>
    Protected Overrides Sub OnContextMenu(ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs)
        Try
            Dim myDI As DocInfoManager = GetCurrentDI()

            If myDI Is Nothing Then
                Exit Sub
            End If

            If myDI.ShowOfflineButton Then
                CtxMenu.Tools("ID_ItemFileOpen").InstanceProps.Caption = languages.Languages.GetString("CmdOpenDocOffline")
            Else
                CtxMenu.Tools("ID_ItemFileOpen").InstanceProps.Caption = languages.Languages.GetString(708)
            End If

            MyBase.OnContextMenu(e)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
            Exit Sub
        End Try
    End Sub

    ' Most of the table can be filled with raw information just from the recordset
    ' But some fields have to be set through code. This is done here.
    Protected Sub UpdateDataSource(ByVal row As UltraDataRow, ByVal rec As StructureRecord, ByVal setMenuCommands As Boolean)
        ' Binding notifications are suspended while many cells are written, so the grid is not
        ' refreshed after every single cell.
        row.DataSource.SuspendBindingNotifications()
        Try
            Dim myDi As DocInfoManager
            myDi = New DocInfoManager(mm)
            myDi.ReadFromDb(rec)

            ' Zunaechst den Softlink aufloesen falls moeglich

            row.Item("DI") = myDi
            myDi = myDi.GetResolvedDi

            Dim bIsResolvedSoftlink As Boolean
            Dim bIsShared As Boolean
            Dim bIsCutNode As Boolean

            bIsResolvedSoftlink = myDi.IsResolvedSoftlink
            ' A record with more than one parent is shown as shared.
            bIsShared = rec.ParentCount > 1

            bIsCutNode = mm.StructureOperations.CutNodeIDs.Contains(rec.NodeID)

            Dim ico As ImageUnion
            ' Special icons are used only when the beta option is on, for structure elements, or
            ' when the item or its source comes from the OLE provider; otherwise ico stays empty.
            If GlobalDeclarations.Options.EnableRowIconsBeta OrElse myDi.StructElem OrElse myDi.ProviderID = ProviderEnum.OLE OrElse myDi.SourceProviderID = ProviderEnum.OLE Then
                ico = myDi.SpecialIcon
            End If
            row.Item("Icon") = mm.StructureOperations.GetPictureFromDi(myDi, bIsCutNode, bIsResolvedSoftlink And bIsShared, False, False, ico, Nothing)

            If row.Band.Columns.Exists("MultiIcon") Then
                ' A resolved softlink takes precedence over the shared mark, so a row shows one of
                ' the two markers.
                If bIsResolvedSoftlink Then
                    row.Item("MultiIcon") = Images.picShortcutIcon.GetImage(elvobex.lib.IconStruct.IconFlavourEnum.Normal)
                ElseIf bIsShared Then
                    row.Item("MultiIcon") = Images.IconSharedRow
                End If
            End If

            ' The target icon appears only when a link target is set and the provider is not
            ' Office.
            If Not myDi.TargetType = TargetTypeEnum.LinkNone AndAlso Not myDi.Target = "" AndAlso Not myDi.ProviderID = ProviderEnum.Office Then
                If row.Band.Columns.Exists("TargetIcon") Then
                    row.Item("TargetIcon") = Images.IconTarget
                End If
            End If

            row.Item("Title") = myDi.DisplayName()
            row.Item("RefDate") = rec.RefDate
            row.Item("NodeID") = rec.NodeID

            ' The GUID is stored in braced form; GetItemGuid and GetCurrentItemInfo read it back
            ' from this cell.
            row.Item("GUID") = rec.GUID.ToString("B")
            row.Item("DocType") = myDi.DocType
            row.Item("Path") = myDi.DocPath
            row.Item("Target") = myDi.Target
            row.Item("TargetType") = myDi.TargetType

            row.Item("IsResolvedSoftlink") = bIsResolvedSoftlink
            row.Item("IsShared") = bIsShared
            row.Item("IsListItem") = elvobex.lib.Util.CBool2(rec.ListElem)
            row.Item("IsTreeItem") = elvobex.lib.Util.CBool2(rec.StructElem)
            row.Item("ReadOnly") = elvobex.lib.Util.CBool2(rec.ReadOnlyCombined)

            ' Menu states are set only for the active row; during lazy filling of other rows this
            ' argument is False.
            If setMenuCommands Then
                mm.Menus.EnableTools(EnableReasonEnum.NotWriteEnabled, True)
                mm.Menus.EnableTools(EnableReasonEnum.ShowSharedNodes, Record.ParentCount > 1)
                mm.Menus.EnableTools(EnableReasonEnum.IsHardLink, (myDi.SourceProviderID <> ProviderEnum.NULL AndAlso Not elvobex.lib.Util.IsBlank(myDi.SourcePath)) OrElse myDi.IsRemote)
                mm.Menus.EnableTools(EnableReasonEnum.IsSoftLink, myDi.IsResolvedSoftlink)
                mm.Menus.EnableTools(EnableReasonEnum.IsWordDoc, Not (myDi.DocType = DocTypeEnum.Mail))
                mm.Menus.EnableTools(EnableReasonEnum.IsEmailDoc, (myDi.DocType = DocTypeEnum.Mail))
                mm.Menus.EnableTools(EnableReasonEnum.IsStructureSibling, rec.ListElem)
                mm.Menus.EnableTools(EnableReasonEnum.IsStruct, rec.StructElem)
            End If

            ' Document lists additionally show the parent group's title and icon for top-band
            ' rows.
            If TypeOf Me Is DocListControl AndAlso row.Band.ParentBand Is Nothing Then
                Dim myGroupDI As New DocInfoManager(mm)
                myGroupDI.ReadParentFromDB(rec)
                myGroupDI = myGroupDI.GetResolvedDi()

                row.Item("GroupTitle") = myGroupDI.DisplayName
                row.Item("ChildIcon") = mm.StructureOperations.GetPictureFromDi(myGroupDI, False, False, myGroupDI.IsResolvedSoftlink, False, Nothing, Nothing)

                row.Item("NodeID2") = rec.NodeID2
                row.Item("GUID2") = rec.GUID.ToString("B")

                If rec.HasChildNodes2 Then
                    row.Item("HasChildrenIcon") = Images.HasChildren
                End If
            End If

            ' Bei ListElem mit Kindknoten eine Platzhalterzeile anlegen, die beim Aufklappen nachgeladen wird.
            If MyShowChildren AndAlso row.Band Is Me.UltraDataSource.Band AndAlso rec.HasChildNodes AndAlso myDi.ListElem Then
                If Not TypeOf Me Is SiblingListControl OrElse row.Index <> 0 Then
                    Dim childRows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection
                    childRows = row.GetChildRows(Me.ChildBandKey)
                    ' A Tag that is already set means the placeholder exists, so a repeated
                    ' refresh keeps the existing child state.
                    If childRows.Tag Is Nothing Then
                        childRows.Tag = New DbListControl.NestedRowsInfo(Me, rec.NodeID)
                        childRows.SetCount(1)
                    End If
                End If
            End If
        Finally
            row.DataSource.ResumeBindingNotifications(False)

            ' Assigning the first cell to itself raises one change for the row after notifications
            ' were resumed, so the grid redraws the values written above.
            row(0) = row(0)

            ' For child rows, the shared child cursor is closed once every child row has been
            ' fetched once.
            If Not row.ParentCollection.Tag Is Nothing Then
                Dim info As NestedRowsInfo = CType(row.ParentCollection.Tag, DbListControl.NestedRowsInfo)

                info.CheckDisposeCursor()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Nesting depth of UltraDataSource_InitializeDataRow.
    ''' </summary>
    Dim w As Integer

    ''' <summary>
    ''' Fills a data row on first access. Rows whose NodeId is already set count as filled and are
    ''' skipped, so this reads from the database once per row until the rows are recreated. Reentry
    ''' is reported through the exception handler, but the row is still processed.
    ''' </summary>
    Protected Overrides Sub UltraDataSource_InitializeDataRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDataSource.InitializeDataRowEventArgs) Handles UltraDataSource.InitializeDataRow
        Try
            If w = 1 Then
                Throw New elvobex.lib.ex.InternalException("UltraDataSource_InitializeRow: Recursion Detected")
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try

        w += 1
        Try
            ' Rows requested before initialization or with a closed connection stay empty and are
            ' filled on a later request.
            If Not Me.Initialized Then Exit Sub
            If mm.db.ConnectionOpen = False Then Exit Sub

            If Not IsDBNull(e.Row("NodeId")) Then Exit Sub

            Dim parent As UltraDataRowsCollection = e.Row.ParentCollection

            ' A row that cannot be read stays empty rather than interrupting the grid's painting.
            Try
                Dim rec As StructureRecord
                rec = GetRowInDB(e.Row, False)
                UpdateDataSource(e.Row, rec, False)
            Catch ex As Exception
            End Try

        Finally
            w -= 1
        End Try
    End Sub

    ''' <summary>
    ''' For StartApp and StartDB the base class runs first, so the cursors here are built on an
    ''' initialized base; for all other events the overrides here run first and the base last.
    ''' </summary>
    Overrides Sub HandleEvent(ByVal ev As NfEvent)
        Dim callBaseFirst As Boolean

        If ev.Type = NfEvent.EventTypeEnum.StartApp Or ev.Type = NfEvent.EventTypeEnum.StartDB Then
            callBaseFirst = True
        End If

        If callBaseFirst Then
            MyBase.HandleEvent(ev)
        End If

        ' Bestimmte Ereignisse müssen vor und bestimmte nach den Überschreibungen erfolgen, weshalb dieser Quatsch anders nicht
        ' lösbar ist.

        Select Case ev.Type

            Case NfEvent.EventTypeEnum.StartApp
                If mm.Params.DebugDbListControlRaceCondition Then
                    DbListControl.DebugRaceCondition = True
                End If

            Case NfEvent.EventTypeEnum.StartDB
                DB = mm.db

                ' ReadCursor is a static cursor without extra data; WriteCursor is dynamic,
                ' carries all features and the saved sort string, and its record becomes Record.
                ReadCursor = DB.CreateCursor(DataFeaturesEnum.Nothing, CursorType.StaticType)

                WriteCursor = DB.CreateCursor(DataFeaturesEnum.Everything, CursorType.DynamicType)
                WriteCursor.SortString = GlobalDeclarations.Options.SortString

                Record = WriteCursor.StructureRec

            Case NfEvent.EventTypeEnum.FinishDB
                ' Pending edits are written before the database goes away; afterwards Record is
                ' Nothing, which disables the commit paths.
                UpdateCurrentRecord()

                DB = Nothing

                Record = Nothing

                RequeryPending = False

            Case NfEvent.EventTypeEnum.FinishApp
                EditControl = Nothing


                ' Dient nur dem Debug: Registrierung der Objekte im GCTrackerControl 
                If Not WriteCursor Is Nothing Then
                    WriteCursor.DebugRegisterForGCTracker()
                End If
                If Not ReadCursor Is Nothing Then
                    ReadCursor.DebugRegisterForGCTracker()
                End If

                ' The cursors are released only at application end, not at FinishDB.
                WriteCursor = Nothing
                ReadCursor = Nothing

        End Select


        If Not callBaseFirst Then
            MyBase.HandleEvent(ev)
        End If
    End Sub

    ''' <summary>
    ''' Copies the active cell's value into Record: the editor's value while editing, otherwise the
    ''' cell's. Only Title and RefDate are written; other columns are ignored. ChangingData is
    ''' active meanwhile so the resulting record events are not echoed back into the grid.
    ''' </summary>
    Protected Overridable Sub WriteActiveFieldToDB()
        Dim cell As UltraGridCell
        cell = Me.Grid.ActiveCell

        If cell Is Nothing Then Exit Sub

        Dim col As String
        col = cell.Column.Key

        Dim dataValue As Object
        If cell.EditorResolved.IsInEditMode Then
            dataValue = cell.EditorResolved.Value
        Else
            dataValue = cell.Value
        End If

        ChangingData.Activate()
        Try
            With Record
                Select Case col
                    Case "RefDate"
                        ' Datumswert nicht aus der editierten Zelle, 
                        ' sondern aus dem UltraDataSource-Backend verwenden
                        Dim cachedDataValue As Object = Me.DataRowFromGridRow(Me.Grid.ActiveRow).Item(col)
                        .RefDate = GetDateValueToStore(cachedDataValue, dataValue)
                    Case "Title"
                        .Title = elvobex.lib.Util.CStr2(dataValue)
                End Select
            End With
        Catch ex As Exception
            Me.HandleDBException(ex)
        Finally
            ChangingData.Deactivate()
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for a read-only list; otherwise the grid's edits are pushed to the data row
    ''' first and the record is then written.
    ''' </summary>
    Protected Sub FinishCurrentRow()
        If Editable Then
            UpdateData()
            ConditionalRecordUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Writes only when this control holds a write lock on Record, so merely visiting a row never
    ''' updates the database.
    ''' </summary>
    Protected Sub ConditionalRecordUpdate()
        If Record IsNot Nothing Then
            Try
                If Record.IsLockedForWrite Then
                    Record.Update(False, False)
                End If
            Catch ex As Exception
                StructureOperations.HandleDBException(ex, mm)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Commits pending edits of the active row; there is nothing to commit without Record or an
    ''' active row.
    ''' </summary>
    Overridable Sub UpdateCurrentRecord()
        If Me.Record Is Nothing Then Exit Sub

        If Editable AndAlso Grid.ActiveRow IsNot Nothing Then
            FinishCurrentRow()
        End If
    End Sub

    ''' <summary>
    ''' Leaving a row commits its edits and clears its state icon before another row becomes active.
    ''' </summary>
    Protected Overrides Sub DoGrid_BeforeRowDeactivate(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Aufräumen, wenn die Zeile verlassen wird.
        Try
            FinishCurrentRow()
            ClearRowStateIcon(Me.Grid.ActiveRow, Nothing)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' When a date editor is left with a valid value, the cell's original time is kept if the day
    ''' did not change, using the same rule as GetDateValueToStore.
    ''' </summary>
    Private Sub EditControl_BeforeExitEditMode(ByVal sender As Object, ByVal e As Infragistics.Win.BeforeExitEditModeEventArgs) Handles EditControl.BeforeExitEditMode
        Try
            ' Datumswert bewahren, weil sich beim Editieren der Zeitanteil geändert haben kann
            If EditControl.IsInEditMode AndAlso EditControl.IsValid Then

                Dim cell As UltraGridCell = Me.Grid.ActiveCell
                If cell.Column.DataType.Equals(GetType(System.DateTime)) Then
                    EditControl.Value = GetDateValueToStore(cell.Value, EditControl.Value)
                End If
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' The first change of the editor value tries to lock the record; if that fails, or the list is
    ''' not editable, the editor value is set back to the cell value so the edit is undone.
    ''' </summary>
    Private Sub EditControl_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditControl.ValueChanged
        Dim ignoreInput As Boolean

        Try
            If SettingData Then Exit Sub

            If Editable Then
                TryLockRecord(Me.Grid.ActiveRow, ignoreInput)
            Else
                ignoreInput = True
            End If

            If ignoreInput Then
                EditControl.Value = Me.Grid.ActiveCell.Value
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' The grid's key events are routed to EditControl_KeyPress, which has no Handles clause, only
    ''' while an editor is open.
    ''' </summary>
    Private Sub Grid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Grid.KeyPress
        Try
            If Not EditControl Is Nothing AndAlso EditControl.IsInEditMode Then
                EditControl_KeyPress(sender, e)
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try

    End Sub
    ''' <summary>
    ''' Enter commits the data and leaves edit mode, Escape leaves it discarding the edit. Ctrl+C
    ''' (character 3) is let through without locking, since copying does not change data. Any other
    ''' key needs the write lock, and without it the key is swallowed.
    ''' </summary>
    Private Sub EditControl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim ignoreInput As Boolean

        If Editable Then
            Select Case e.KeyChar
                Case ChrW(13)
                    UpdateData()
                    EditControl.ExitEditMode(False, True)
                    e.Handled = True
                    Exit Sub
                Case ChrW(27)
                    EditControl.ExitEditMode(True, False)
                    e.Handled = True
                    Exit Sub
                Case ChrW(3)
                Case Else
                    TryLockRecord(Me.Grid.ActiveRow, ignoreInput)
            End Select
        Else
            ignoreInput = True
        End If

        If ignoreInput Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' On leaving the editor, an unchanged cell releases the lock taken for it; a changed cell is
    ''' written into the record, which is committed later when the row is left.
    ''' </summary>
    Private Sub EditControl_AfterExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditControl.AfterExitEditMode
        Try
            myIsEditing = False
            ' Wurde der Editor ohne Datenänderung verlassen, dann die Sperre auf den Datensatz freigeben
            If RowDataChanged AndAlso Me.Grid.ActiveCell IsNot Nothing AndAlso Not Me.Grid.ActiveCell.DataChanged Then
                RowDataChanged = False
                Record.CancelLock()
            End If

            If RowDataChanged Then
                WriteActiveFieldToDB()
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the open command's default caption; OnContextMenu may override it per item.
    ''' </summary>
    Overrides Sub AdaptMenu()
        Me.mm.Menus.ToolSetCaption("ID_ItemFileOpen", languages.Languages.GetString(708))
    End Sub

    ''' <summary>
    ''' Disables the same tool groups that UpdateDataSource enables for the active row.
    ''' </summary>
    Overrides Sub RestoreMenu()
        MyBase.RestoreMenu()
        mm.Menus.EnableTools(EnableReasonEnum.ShowSharedNodes, False)
        mm.Menus.EnableTools(EnableReasonEnum.IsSoftLink, False)
        mm.Menus.EnableTools(EnableReasonEnum.IsStructureSibling, False)
        mm.Menus.EnableTools(EnableReasonEnum.IsStruct, False)
        mm.Menus.EnableTools(EnableReasonEnum.IsHardLink, False)
        mm.Menus.EnableTools(EnableReasonEnum.NotWriteEnabled, False)
        mm.Menus.EnableTools(EnableReasonEnum.IsWordDoc, False)
        mm.Menus.EnableTools(EnableReasonEnum.IsEmailDoc, False)
    End Sub

    ''' <summary>
    ''' On activation, a deferred requery and a queued selection are carried out in that order, so
    ''' the selection applies to the fresh rows, and then the current row is read again.
    ''' </summary>
    <elvobex.lib.AppEvents()> Overrides Sub OnListActivate()
        MyBase.OnListActivate()

        Me.InternalPerformRequery()
        Me.PerformQueuedSelection()

        RefreshCurrentRow(False)

        mm.Form.ShowDetailView = True
    End Sub


    ''' <summary>
    ''' Shows the error on the active row when it concerns this control's record.
    ''' </summary>
    Private Sub CurrentRecordManager_RecordHasError(ByVal source As CurrentRecordManager, ByVal ex As System.Exception) Handles CurrentRecordManager.RecordHasError
        Try
            If source.Record Is Me.Record Then
                Dim row As UltraGridRow
                row = Me.Grid.ActiveRow
                If Not row Is Nothing Then
                    Me.SetRowError(Me.Grid.ActiveRow, ex.Message)
                End If
            End If
        Catch ex2 As Exception
            StructureOperations.HandleDBException(ex2, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the write lock through the current-record manager once per editing session; a failed
    ''' lock sets ignoreInput and leaves RowDataChanged False, so the next key tries again.
    ''' </summary>
    Protected Overridable Sub TryLockRecord(ByVal row As UltraGridRow, ByRef ignoreInput As Boolean)
        ' Ist der Datensatz bereits gesperrt, ist kein weiterer Sperrversuch nötig.
        If RowDataChanged Then Exit Sub

        If Not mm.CurrentRecordManager.LockForEditWrite(Me, Nothing) Then
            ignoreInput = True
        Else
            RowDataChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Reacts only to changes of this control's own record while the list is active and an active
    ''' row exists; changes made by the control itself, marked by ChangingData, are ignored. The row
    ''' is rebuilt including menu states and shown as edited.
    ''' </summary>
    Private Sub DB_RecordFieldChanged(ByVal rec As StructureRecord, ByVal field As String) Handles DB.RecordFieldChanged
        Dim Row As UltraGridRow
        Dim UltraRow As UltraDataRow

        If rec IsNot Record Then Exit Sub
        If Not Me.IsActive Then Exit Sub

        Row = Me.Grid.ActiveRow

        If Row Is Nothing Then Exit Sub
        UltraRow = Me.currentDataRow
        If ChangingData.Active Then Exit Sub

        Try
            UpdateDataSource(UltraRow, Record, True)
            Row.Refresh()
        Catch ex As Exception
            HandleDBException(ex)
            Me.SetRowError(Me.Grid.ActiveRow, ex.Message)
        End Try

        SetRowEditIcon(Me.Grid.ActiveRow, Nothing)
    End Sub

    ''' <summary>
    ''' Committing the open editor first keeps the user's edit from being overwritten by the
    ''' refresh.
    ''' </summary>
    Private Sub CurrentRecordManager_PleaseRefreshData() Handles CurrentRecordManager.PleaseRefreshData
        If Me.IsActive Then
            If myIsEditing Then
                EditControl.ExitEditMode(False, True)
            End If

            RefreshData()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the visible top-level rows of the first scroll region; child rows are skipped.
    ''' Without guid all of them are rebuilt; with guid only rows holding that item, and a row whose
    ''' record cannot be read is rebuilt anyway. Read failures during the rebuild are ignored per
    ''' row.
    ''' </summary>
    Protected Overridable Sub RefreshData(Optional ByVal guid As elvobex.lib.GuidString = Nothing)
        Dim row As UltraDataRow

        For Each visRow As VisibleRow In Grid.DisplayLayout.RowScrollRegions(0).VisibleRows
            If Not visRow.Row.ParentRow Is Nothing Then Continue For

            row = Me.UltraDataSource.Rows(visRow.Row.Index)

            Dim rec As StructureRecord
            Dim refreshIt As Boolean


            If guid Is Nothing Then
                refreshIt = True
            Else
                Try
                    rec = GetRowInDB(row, False)
                    refreshIt = rec.GUID.Equals(guid)
                Catch ex As Exception
                    refreshIt = True
                End Try
            End If

            If refreshIt Then
                Try
                    rec = GetRowInDB(row, False)
                    UpdateDataSource(row, rec, False)
                Catch ex As Exception
                End Try
            End If
        Next

        ' Die aktive Zeile neu einlesen, da sich die Daten im Hintergrund geändert haben können
        RefreshCurrentRow(True)
    End Sub

    ''' <summary>
    ''' Another record was written: the visible rows are refreshed because the item may be shown
    ''' here too. Own writes, an inactive list and this control's own record are skipped.
    ''' </summary>
    Protected Sub DB_RecordUpdated(ByVal rec As StructureRecord) Handles DB.RecordUpdated
        ' Wenn das Update durch die Liste selbst durchgeführt wurde, nichts durchführen
        If Me.ChangingData.Active Then Exit Sub

        ' Wenn die Liste nicht aktiv ist, alles unnötige vermeiden
        If Not Me.IsActive Then Exit Sub

        If rec Is Me.Record Then
            Exit Sub
        End If

        Me.RefreshData()

        SetRowActiveIcon(Me.Grid.ActiveRow, Me.currentDataRow)

    End Sub

    ''' <summary>
    ''' Each change is written into the record as it is typed, but only once the write lock is held.
    ''' RefDate is left out here, because a half-typed date would be stored; it is written when the
    ''' editor is left or before the update.
    ''' </summary>
    Private Sub Grid_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles Grid.CellChange
        Try
            If Not RowDataChanged Then Exit Sub
            Dim columnKey As String
            columnKey = e.Cell.Column.Key

            ' Spalte "Erfassungsdatum" NICHT in die Datenbank schreiben
            If columnKey = "RefDate" Then
                Exit Sub
            End If

            WriteActiveFieldToDB()
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Formats a grid row: italic for resolved softlinks, bold for read-only rows, and a structure
    ''' style for non-list items. A row with a GUID but an empty ReadOnly cell triggers a diagnostic
    ''' report.
    ''' </summary>
    Protected Overrides Sub Grid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
        Dim errText As String
        Dim di As DocInfoManager

        Dim isResolvedSoftlink As Boolean
        Dim nodeID As Integer
        Dim writeBookmark As Integer

        Dim row As UltraDataRow

        Try
            MyBase.Grid_InitializeRow(sender, e)

            ' Bei einem Softlink immer kursive Schrift verwenden.
            Try
                ' A missing or unconvertible flag leaves the row in normal style.
                isResolvedSoftlink = elvobex.lib.Util.CBool2(e.Row.Cells("IsResolvedSoftlink").Value)
            Catch
            End Try
            If isResolvedSoftlink Then e.Row.Appearance.FontData.Italic = DefaultableBoolean.True

            ' Fehlen die Daten einer Zeile, wird der Zustand der Grid-, Daten- und Recordset-Ebene gemeldet.

            If IsDBNull(e.Row.Cells("ReadOnly").Value) _
            AndAlso Not elvobex.lib.Util.IsBlank(elvobex.lib.Util.CStr2(e.Row.Cells("GUID").Value)) _
            Then

                ' The report compares the row's grid values, its data-row values and the record at
                ' the same node in both cursors. It is built and shown twice, with pending window
                ' messages processed and a one-second pause in between.
                For i As Integer = 1 To 2
                    Try

                        errText = _
                        "Error concerning underlying data in DbListControl.Grid_InitializeRow" _
                        & vbCr & vbLf & vbCr & vbLf

                        errText += "Grid layer: " & vbCr & vbLf
                        errText += "Row index: " & e.Row.Index & vbCr & vbLf

                        errText += "Title: " & e.Row.Cells("Title").Value.ToString() & vbCr & vbLf

                        errText += "NodeID: " & e.Row.Cells("NodeID").Value.ToString() & " - "
                        errText += "ItemGUID: " & e.Row.Cells("GUID").Value.ToString() & _
                            vbCr & vbLf & vbCr & vbLf

                        row = Me.DataRowFromGridRow(e.Row)
                        If Not row Is Nothing Then
                            errText += "Data layer: " & vbCr & vbLf

                            errText += "Title: " & row.Item("Title").ToString() & vbCr & vbLf

                            errText += "NodeID: " & row.Item("NodeID").ToString() & " - "
                            errText += "ItemGUID: " & row.Item("GUID").ToString() & _
                                vbCr & vbLf & vbCr & vbLf
                        End If

                        nodeID = elvobex.lib.Util.CInt2(e.Row.Cells("NodeID").Value)

                        If nodeID <> 0 Then
                            ' The write cursor position is remembered and restored afterwards.
                            writeBookmark = 0
                            If WriteCursor.HasRecord Then writeBookmark = WriteCursor.GetBookmark()
                            WriteCursor.MoveToNodeID(nodeID)
                            WriteCursor.StructureRec.TryLock(ReadWriteEnum.Read, True)

                            errText += "Recordset write layer: " & vbCr & vbLf

                            errText += "Title: " & WriteCursor.StructureRec.Title.ToString() & vbCr & vbLf
                            errText += "IsCombo: " & CStr(WriteCursor.StructureRec.GetIsCombo()) & vbCr & vbLf
                            errText += "NodeID: " & WriteCursor.StructureRec.NodeID.ToString() & " - "
                            errText += "ItemGUID: " & WriteCursor.StructureRec.GUID.ToString("B") & _
                                vbCr & vbLf & vbCr & vbLf

                            ReadCursor.MoveToNodeID(nodeID)
                            ReadCursor.StructureRec.TryLock(ReadWriteEnum.Read, True)

                            errText += "Recordset read layer: " & vbCr & vbLf

                            errText += "Title: " & ReadCursor.StructureRec.Title.ToString() & vbCr & vbLf
                            errText += "IsCombo: " & CStr(ReadCursor.StructureRec.GetIsCombo()) & vbCr & vbLf
                            errText += "NodeID: " & ReadCursor.StructureRec.NodeID.ToString() & " - "
                            errText += "ItemGUID: " & ReadCursor.StructureRec.GUID.ToString("B")
                        End If

                    Catch ex As Exception
                        StructureOperations.HandleDBException(ex, mm)
                    Finally
                        If WriteCursor.StructureRec.IsLockedForRead Then WriteCursor.StructureRec.ReadOnlyUnlock()
                        If ReadCursor.StructureRec.IsLockedForRead Then ReadCursor.StructureRec.ReadOnlyUnlock()
                        If writeBookmark <> 0 Then WriteCursor.MoveBookmark(writeBookmark)
                        writeBookmark = 0
                    End Try

                    elvobex.lib.AppServices.MsgBox2(mm.Form, errText, MsgBoxStyle.Exclamation, mm.AppTitle)

                    System.Windows.Forms.Application.DoEvents()
                    elvobex.lib.WinAPI.Sleep(1000)
                Next

            End If

            If elvobex.lib.Util.CBool2(e.Row.Cells("ReadOnly").Value) Then
                e.Row.Appearance.FontData.Bold = DefaultableBoolean.True
            End If

            di = Me.GetDI(e.Row)

            If Not di Is Nothing Then
                ' Rows that are not list elements get the structure-element style.
                If Not Me.GetDI(e.Row).ListElem Then
                    e.Row.Appearance.StyleResourceName = "GridRow_StructElem"
                End If
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub


    ''' <summary>
    ''' Before a record is written, the edited Title and RefDate are copied from the data row into
    ''' Record. A different record instance is accepted when it carries the same GUID as Record; an
    ''' empty grid or a Record without data ends the handler.
    ''' </summary>
    Private Sub DB_RecordBeforeUpdate(ByVal rec As StructureRecord) Handles DB.RecordBeforeUpdate
        ' Wird das Ereignis für einen anderen Record gefeuert, nur reagieren,
        ' wenn dieser denselben Datensatz repräsentiert.

        If rec IsNot Record Then
            If Not IsInitialized Then
                Exit Sub
            End If
            If Me.Grid Is Nothing Then
                Exit Sub
            End If

            If Me.Grid.Rows.Count = 0 Then
                Exit Sub
            End If

            Try
                If Me.Record Is Nothing OrElse Not Me.Record.HasRecord Then
                    Exit Sub
                End If

                If Not rec.GUID.Equals(Me.Record.GUID) Then
                    Exit Sub
                End If
            Catch ex As Exception
                ' The exception gets this control's type name and a context note attached before
                ' it is rethrown.
                ex.Data.Add("ListControl", TypeName(Me))
                ex.Data.Add("Info", "Das Probleme wurde vermutlich nicht in der aktiven Liste ausgelöst, sondern in einer anderen, die gerade in einem Zustand ist, in dem ihr Cursor kein Recordset enthält.")
                Throw
            End Try
        End If

        SetRowActiveIcon(Me.Grid.ActiveRow, Me.currentDataRow)

        ' Without an edit in this control, only the icon is reset and the record keeps its values.
        If Not RowDataChanged Then
            Exit Sub
        End If

        Dim ultraRow As UltraDataRow = currentDataRow

        ChangingData.Activate()
        Try
            ' Datumswert unter Beibehaltung der Uhrzeit übernehmen
            Record.RefDate = GetDateValueToStore(Record.RefDate, ultraRow.Item("RefDate"))

            Record.Title = elvobex.lib.Util.CStr2(ultraRow.Item("Title"))

        Catch ex As Exception
            HandleDBException(ex)
            Exit Sub
        Finally
            ChangingData.Deactivate()
        End Try

        ' Left True when copying failed, so the edit stays marked as pending.
        RowDataChanged = False
    End Sub

    ''' <summary>
    ''' Shows the edit icon when this record, or another instance of the same item, gets locked.
    ''' </summary>
    Private Sub DB_RecordLocked(ByVal rec As StructureRecord) Handles DB.RecordLocked
        If rec IsNot Record Then
            If Me.Grid Is Nothing OrElse Me.Grid.Rows.Count = 0 Then
                Exit Sub
            End If

            If Me.Record Is Nothing Then
                Exit Sub
            End If

            If Not Me.Record.HasRecord Then
                Exit Sub
            End If

            If Not rec.GUID.Equals(Me.Record.GUID) Then
                Exit Sub
            End If
        End If

        SetRowEditIcon(Me.Grid.ActiveRow, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the row to the active icon when an edit of this record, or of the same item
    ''' elsewhere, is cancelled.
    ''' </summary>
    Private Sub DB_RecordCancelled(ByVal rec As StructureRecord) Handles DB.RecordCancelled
        If rec IsNot Record Then
            If Me.Grid Is Nothing OrElse Me.Grid.Rows.Count = 0 Then
                Exit Sub
            End If

            If Me.Record Is Nothing Then
                Exit Sub
            End If

            If Not Me.Record.HasRecord Then
                Exit Sub
            End If

            If Not rec.GUID.Equals(Me.Record.GUID) Then
                Exit Sub
            End If
        End If

        SetRowActiveIcon(Me.Grid.ActiveRow, Me.currentDataRow)
    End Sub

    ''' <summary>
    ''' A deleted record makes the list requery, since its rows no longer match the database; other
    ''' errors mark the control as failed. In both cases the error is then passed to the shared
    ''' handler.
    ''' </summary>
    Protected Overridable Sub HandleDBException(ByVal Exception As Exception)
        If TypeOf Exception Is RecordDeletedException Then
            ' Requery, weil der Datensatz nicht mehr existiert
            Requery()
        Else
            SetErrorState()
        End If

        StructureOperations.HandleDBException(Exception, mm)
    End Sub


    ' Gibt False zurück, wenn das Umbenennen nicht möglich war.
    Public Overrides Function DoRename() As Boolean
        ' Returns the default False for a read-only list and when no cell can be activated. The
        ' RefDate cell stays active for editing; any other cell is replaced by the Title cell.
        If Not Editable Then Exit Function

        Try
            If Me.Grid.ActiveCell Is Nothing OrElse Me.Grid.ActiveCell.Column.Key <> "RefDate" Then
                Me.Grid.ActiveRow.Cells("Title").Activate()
            End If

            Me.Grid.PerformAction(UltraGridAction.EnterEditMode)

            Return True
        Catch
            ' laufzeitfehler Column Not Available fangen
        End Try
    End Function


    ''' <summary>
    ''' Activating a row reads it from the database and announces it as the current record.
    ''' </summary>
    Protected Overrides Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ReadCurrentRowFromDB(False)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the active row current. A child row clears Record and announces no record, so child
    ''' rows cannot be edited. A top-level row in an editable list is opened with a write lock,
    ''' shown fresh and announced with its GUID. With bRefreshOnly the row is reread without
    ''' announcing a change.
    ''' </summary>
    <elvobex.lib.AppEvents()> _
    Protected Sub ReadCurrentRowFromDB(ByVal bRefreshOnly As Boolean)
        Dim row As UltraGridRow
        Dim bIsResolvedSoftlink As Boolean

        row = Me.Grid.ActiveRow
        If row Is Nothing Then Exit Sub

        Me.SetRowActiveIcon(row, Nothing)

        Me.currentDataRow = Me.DataRowFromGridRow(row)

        If Not row.ParentRow Is Nothing Then
            Record = Nothing
        End If

        bIsResolvedSoftlink = elvobex.lib.Util.CBool2(row.Cells("IsResolvedSoftlink").Value)

        ' Rows that are resolved softlinks are disabled for editing.
        If bIsResolvedSoftlink Then
            row.Activation = Activation.Disabled
        End If

        If Not row.ParentRow Is Nothing Then
            If Not bRefreshOnly Then
                mm.CurrentRecordManager.FireCurrentRowChanged(Nothing, Nothing, True)
            End If
        ElseIf Me.Editable Then
            Try
                Record = GetRowInDB(Me.currentDataRow, True)

                UpdateDataSource(currentDataRow, Record, True)
            Catch ex As Exception
                HandleDBException(ex)
                Exit Sub
            End Try

            If Not bRefreshOnly Then
                If Record.HasRecord Then
                    mm.CurrentRecordManager.FireCurrentRowChanged(Record, GetItemGuid(row), False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rereads the active row after background changes; nothing happens without an initialized
    ''' Record.
    ''' </summary>
    Public Sub RefreshCurrentRow(ByVal refreshOnly As Boolean)
        Dim startTick As Int64
        startTick = elvobex.lib.Util.GetTickCount()

        If Record Is Nothing Then Exit Sub
        If Not Record.IsInitialized Then Exit Sub

        Try
            ' A read lock, or a write lock without edits (its pending self-assignment would stop the
            ' cursor moving to the row), is dropped. A write lock with edits, and the edits, are kept.
            If Not Record.IsLockedForWrite OrElse Not Record.Dirty Then
                ' Drop potential read-lock so new data can be read in
                Record.CancelLock()
            End If

            ReadCurrentRowFromDB(refreshOnly)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the active row as locked when the record cannot be locked for editing.
    ''' </summary>
    Private Sub DB_RecordNotLockable(ByVal rec As StructureRecord, ByVal lockEx As System.Exception) Handles DB.RecordNotLockable
        If rec IsNot Record Then Exit Sub

        SetRowLockedIcon(Me.Grid.ActiveRow, Nothing)
    End Sub

    ''' <summary>
    ''' After the record was reread from the database, the row and an open editor show the new
    ''' values; SettingData keeps the editor update from being taken as typing.
    ''' </summary>
    Private Sub DB_RecordResynced(ByVal rec As StructureRecord) Handles DB.RecordResynced
        If rec IsNot Record Then Exit Sub

        SetRowResyncedIcon(Me.Grid.ActiveRow, Nothing)

        Try
            UpdateDataSource(currentDataRow, Record, True)
        Catch ex As Exception
            HandleDBException(ex)
        End Try

        Dim cell As UltraGridCell
        SettingData = True
        cell = Grid.ActiveCell
        If Not cell Is Nothing AndAlso cell.IsInEditMode Then EditControl.Value = cell.Value
        SettingData = False
    End Sub

    ' Liest den Datensatz zu einer Zeile dieses ListControls aus der Datenbank
    Public Function GetRecord2(ByVal row As UltraGridRow) As StructureRecord
        ' Reads the row's record with a read lock, through ReadCursor or the nested cursor.
        Dim myDataRow As UltraDataRow = DataRowFromGridRow(row)
        Return GetRowInDB(myDataRow, False)
    End Function

    Protected Overrides Sub OpenAttachedDoc(ByVal row As UltraGridRow, ByVal bResolveSoftlink As Boolean, ByVal browser As Boolean, ByVal useDefaultAction As Boolean)
        ' Pending edits of the active row are written before the document opens.
        If row Is Me.Grid.ActiveRow Then
            Me.UpdateCurrentRecord()
        End If

        MyBase.OpenAttachedDoc(row, bResolveSoftlink, browser, useDefaultAction)
    End Sub

    ''' <summary>
    ''' Returns Nothing without an active row; the record comes back read-locked.
    ''' </summary>
    Public Function GetCurrentRecord() As StructureRecord
        Dim row As UltraGridRow

        row = Me.Grid.ActiveRow
        If row Is Nothing Then Exit Function

        Return Me.GetRecord2(row)
    End Function

    ''' <summary>
    ''' Turns the grid's sort columns into the cursor's sort string, saves it as the default for
    ''' later lists, and requeries keeping the selection. Sort changes made by
    ''' SetSortOrderIndicators are ignored.
    ''' </summary>
    Protected Sub Grid_AfterSortChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BandEventArgs) Handles Grid.AfterSortChange
        Try
            ' Not if we did it ourself
            If ChangingSortOrderIndicators.Active Then Exit Sub

            Dim sortParams As New ArrayList
            Dim scl As SortedColumnsCollection

            scl = Me.Grid.DisplayLayout.Bands(0).SortedColumns
            ' Sorting by the icon column alone is dropped entirely; in a mixed sort the icon
            ' column is skipped.
            If scl.Count = 1 AndAlso scl(0).Key = "Icon" Then scl.Clear()

            ' Sortierung als SortString ablegen
            For Each SortCol As UltraGridColumn In CType(scl, IEnumerable)
                If SortCol.Key = "Icon" Then Continue For

                Select Case SortCol.SortIndicator
                    Case Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, _
                        Infragistics.Win.UltraWinGrid.SortIndicator.Descending

                        Dim isIncreasing As Boolean
                        ' MyReverseOrder inverts each direction. Example: Title ascending and
                        ' RefDate descending give "Title ASC" and "RefDate DESC"; with
                        ' MyReverseOrder set, "Title DESC" and "RefDate ASC". The parts are joined
                        ' with SortDelimiter.
                        isIncreasing = SortCol.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending Xor Me.MyReverseOrder

                        If isIncreasing Then
                            sortParams.Add(SortCol.Key & " ASC")
                        Else
                            sortParams.Add(SortCol.Key & " DESC")
                        End If
                End Select
            Next

            WriteCursor.SortString = Join(sortParams.ToArray, SortDelimiter)
            GlobalDeclarations.Options.SortString = WriteCursor.SortString

            Requery(True)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try

    End Sub

    Private Sub Grid_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Grid.GiveFeedback
        ' Set the flag to false - this tell Windows Forms to use our cursor instead
        ' of the default cursor.
        e.UseDefaultCursors = False

        ' Determine the effect and then assign the appropriate cursor
        If e.Effect = System.Windows.Forms.DragDropEffects.None Then
            ' No effect shows the no-drop cursor; any effect containing Copy shows the copy
            ' cursor, all others the move cursor.
            System.Windows.Forms.Cursor.Current = Images.CursorNoDrop
        ElseIf ((e.Effect And System.Windows.Forms.DragDropEffects.Copy) <> 0) Then
            System.Windows.Forms.Cursor.Current = Images.CursorNodesCopy
        Else
            System.Windows.Forms.Cursor.Current = Images.CursorNodesMove
        End If
    End Sub

    ''' <summary>
    ''' Starts dragging the selected nodes. The selection is queued first, with the remaining node
    ''' as fallback, so the list can restore it after the drop requeries. When no handler cleared
    ''' IsExternalDragOperation, the drop went outside and FinalizeExternalDrag completes it.
    ''' </summary>
    Protected Overrides Sub DoStartDrag()
        Dim previousIdBeforeDrag As Integer
        ' The value of ActiveStructureControl(False) before the drag; a sibling list requeries
        ' afterwards only when this value is unchanged.
        previousIdBeforeDrag = CInt(mm.ActiveStructureControl(False))

        Dim nodeIDAfterDrag As Integer

        Dim selectedIDs As NodeIdList

        Try
            selectedIDs = Me.GetSelectedNodeIDs()
        Catch ex As Exception
            HandleDBException(ex)
            Exit Sub
        End Try

        If selectedIDs.Count = 0 Then Exit Sub

        nodeIDAfterDrag = Me.GetRemainingNodeID()

        Dim dataObject As System.Windows.Forms.IDataObject

        dataObject = mm.StructureOperations.SetCutData(selectedIDs, True, Me.BasePath, UIContextEnum.List, Me.GetSelectedDIs(False))

        If dataObject Is Nothing Then Exit Sub

        mm.StructureOperations.IsExternalDragOperation = True

        Me.QueueSelection(Me.GetCurNodeID(), selectedIDs, nodeIDAfterDrag)
        Me.isActiveDragSource = True
        AppMain.Hub.SetActiveDragSource(mm)

        Dim result As System.Windows.Forms.DragDropEffects
        Try
            result = Me.Grid.DoDragDrop(dataObject, GetAllowedDropEffects)
        Finally
            ' set back manually
            Me.isActiveDragSource = False
            AppMain.Hub.SetActiveDragSource(Nothing)
        End Try

        If mm.StructureOperations.IsExternalDragOperation Then

            mm.StructureOperations.IsExternalDragOperation = False
            mm.StructureOperations.FinalizeExternalDrag(result, nodeIDAfterDrag)
        End If

        ' A sibling list requeries when its structure node stayed the same; any other list
        ' requeries when it is the active list tab.
        If TypeOf Me Is SiblingListControl Then
            If mm.ActiveStructureControl(False) = previousIdBeforeDrag Then
                Me.Requery()
            End If
        ElseIf mm.Form.ListTabControl.GetActiveList() Is Me Then
            Me.Requery()
        End If
    End Sub

    Protected Overrides Function GetAllowedDropEffects() As System.Windows.Forms.DragDropEffects
        ' The effects are combined by adding their flag values, which gives the same result as a
        ' bitwise Or since each flag is distinct.
        Const cBaseFlagValue As Integer = System.Windows.Forms.DragDropEffects.Move + System.Windows.Forms.DragDropEffects.Link + System.Windows.Forms.DragDropEffects.Copy + ClipboardClass.DropEffectInto

        Return CType(cBaseFlagValue, System.Windows.Forms.DragDropEffects)
    End Function

    ''' <summary>
    ''' With includeSubnodes, each DI gets the DIs of the row's direct child rows as Children.
    ''' Entries may be Nothing for rows without a DI.
    ''' </summary>
    Overrides Function GetSelectedDIs(Optional ByVal includeSubnodes As Boolean = True) As DocInfoList
        Dim myDI As DocInfoManager
        Dim diList As New DocInfoList

        For Each row As UltraGridRow In Me.GetSelectedRows
            myDI = GetDI(row)
            If includeSubnodes Then RecursiveCopyDIs(myDI, row)
            diList.Add(myDI)
        Next

        Return diList
    End Function

    ''' <summary>
    ''' Returns the DI stored in the hidden DI cell, or Nothing when the row, its cells or the value
    ''' is absent.
    ''' </summary>
    Protected Overrides Function GetDI(ByVal row As UltraGridRow) As DocInfoManager
        If row Is Nothing Then Return Nothing

        If row.Cells Is Nothing Then Return Nothing

        Try
            Dim myDI As DocInfoManager = TryCast(row.Cells("DI").Value, DocInfoManager)
            Return myDI
        Catch ex As System.NullReferenceException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Goes one level deep only, and replaces any Children list the DI had before.
    ''' </summary>
    Protected Sub RecursiveCopyDIs(ByVal parentDI As DocInfoManager, ByVal parentRow As UltraGridRow)
        If Not parentRow.ChildBands Is Nothing Then
            parentDI.Children = New DocInfoList
            For Each c As UltraGridChildBand In parentRow.ChildBands
                For Each r As UltraGridRow In c.Rows
                    parentDI.Children.Add(GetDI(r))
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh DI from the active row's record, so it reflects the database rather than the
    ''' grid cache; the record's read lock is released in Finally.
    ''' </summary>
    Overrides Function GetCurrentDI() As DocInfoManager
        Dim r As StructureRecord

        r = Me.GetCurrentRecord()
        If r Is Nothing Then Exit Function

        Dim myDi As DocInfoManager

        myDi = New DocInfoManager(mm)

        r.TryLock(ReadWriteEnum.Read, True)
        Try
            myDi.ReadFromDb(r)
        Finally
            r.ReadOnlyUnlock()
        End Try

        Return myDi
    End Function

    ''' <summary>
    ''' Persisting means committing the active row's pending edits.
    ''' </summary>
    Overrides Sub PersistData()
        Me.UpdateCurrentRecord()
    End Sub

    ''' <summary>
    ''' Keeps the state of one nested child band: the parent node, a child cursor that is opened on
    ''' demand, and how many distinct rows are still unread, so the cursor can be closed once every
    ''' row was fetched.
    ''' </summary>
    Protected Class NestedRowsInfo
        Protected ReadOnly lc As DbListControl
        Public ReadOnly ParentID As Integer

        Public Cur As elvobex.manager.db.Cursor

        ''' <summary>
        ''' Indexes already fetched with the current cursor; recreated whenever the cursor is
        ''' reopened.
        ''' </summary>
        Protected RequestedRows As List(Of Integer)
        Protected rowsLeft As Integer
        Protected myRowCount As Integer
        ''' <summary>
        ''' How often a cursor was opened for this band; openCursors counts cursors open across all
        ''' bands.
        ''' </summary>
        Protected useCount As Integer
        Protected finalizedCursors As Integer
        Private Shared openCursors As Integer

        Public ReadOnly Property RowCount() As Integer
            Get
                Return myRowCount
            End Get
        End Property

        ''' <summary>
        ''' Opens the cursor if needed, takes the count and closes the cursor right away; RequestRow
        ''' opens it again when rows are actually read.
        ''' </summary>
        Public Function FetchRowCount() As Integer
            If Cur Is Nothing Then
                InternalInitRowset()
            End If

            Dim temp As Integer

            temp = myRowCount

            DisposeCursor()

            Return temp
        End Function

        ''' <summary>
        ''' Example: a parent with 3 children gives myRowCount 3 and rowsLeft 3; three distinct
        ''' RequestRow calls bring rowsLeft to 0.
        ''' </summary>
        Protected Sub InternalInitRowset()
            ' Als erstes erstellen!
            Cur = lc.GetChildCursor(ParentID)

            ' Rowsetgröße initialisieren
            myRowCount = Cur.RecordCount()

            rowsLeft = myRowCount

            useCount += 1
            openCursors += 1

            RequestedRows = New List(Of Integer)
        End Sub

        ''' <summary>
        ''' A repeated index is not counted again, so rowsLeft reaches 0 only after every distinct
        ''' row was requested.
        ''' </summary>
        Public Sub RequestRow(ByVal index As Integer)
            If Cur Is Nothing Then
                InternalInitRowset()
            End If

            If RequestedRows.Contains(index) Then Return 'do not account twice

            RequestedRows.Add(index)
            rowsLeft -= 1
        End Sub

        ''' <summary>
        ''' Called after each child row is filled; closes the cursor once all rows were read.
        ''' </summary>
        Public Sub CheckDisposeCursor()
            If rowsLeft = 0 Then
                DisposeCursor()
            End If
        End Sub


        ''' <summary>
        ''' Forcing collection after closing lets objects held by the closed cursor be finalized
        ''' now.
        ''' </summary>
        Protected Sub DisposeCursor()
            Cur.Close()
            openCursors -= 1

            Cur = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        Public Sub New(ByVal myListControl As DbListControl, ByVal parentID As Integer)
            Me.lc = myListControl
            Me.ParentID = parentID
        End Sub

    End Class

    ''' <summary>
    ''' Before a placeholder band expands, its cached rows are dropped and the real child count is
    ''' set, so the grid requests child rows anew and InitializeDataRow fills them through the
    ''' nested cursor.
    ''' </summary>
    Protected Sub Grid_BeforeRowExpanded(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles Grid.BeforeRowExpanded
        Try
            ' Return immediately if the case is irrelevant
            If Not MyShowChildren Then Exit Sub


            Dim parentRow As UltraDataRow = DataRowFromGridRow(e.Row)
            If parentRow Is Nothing Then Exit Sub

            Dim childRows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection
            childRows = parentRow.GetChildRows(Me.ChildBandKey)
            ' Rows without NestedRowsInfo have no lazily loaded children and expand as they are.
            If childRows Is Nothing Then Exit Sub

            ' Ohne NestedRowsInfo wird nichts unternommen.
            Dim info As NestedRowsInfo = CType(childRows.Tag, NestedRowsInfo)
            If info Is Nothing Then Exit Sub

            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' Von Grund auf neuen RowCache aufbauen
            childRows.ResetCachedValues()

            ' Erst SetCount 0, damit alle vorhandenen Zeilen verworfen werden
            childRows.SetCount(0)

            ' Zeilen zählen
            childRows.SetCount(info.FetchRowCount)

        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the node of the row that stays after the selected rows go away, or 0 when there is
    ''' none.
    ''' </summary>
    Protected Function GetRemainingNodeID() As Integer
        Dim row As UltraGridRow
        row = GetRemainingRow()
        If row Is Nothing Then Return 0

        Return elvobex.lib.Util.CInt2(Me.GetNodeID(row))
    End Function

    ''' <summary>
    ''' Cutting stores only the node ids; copying also stores a flat list of the DIs including
    ''' subnodes.
    ''' </summary>
    Overrides Sub DoCopy(ByVal cut As Boolean)
        If cut Then
            mm.StructureOperations.SetCutData(GetSelectedNodeIDs(), False, Me.BasePath, Me.UiContextForCopyPaste(), Nothing)
        Else
            mm.StructureOperations.SetCopyData(Me.GetSelectedNodeIDs(), DocInfoList.CopyToFlatList(GetSelectedDIs(True)), Me.UiContextForCopyPaste)
        End If
    End Sub

    ''' <summary>
    ''' Overridable so a derived list can report another context to cut and paste.
    ''' </summary>
    Protected Overridable Function UiContextForCopyPaste() As UIContextEnum
        Return UIContextEnum.List
    End Function


    ''' <summary>
    ''' Reads the braced GUID string from the row; an empty cell yields Nothing.
    ''' </summary>
    Protected Function GetItemGuid(ByVal row As UltraGridRow) As elvobex.lib.GuidString
        If row Is Nothing Then Return Nothing
        If row.Cells Is Nothing Then Return Nothing

        Dim itemGuid As String

        itemGuid = elvobex.lib.Util.CStr2(row.Cells("Guid").Value)

        If itemGuid = "" Then
            Return Nothing
        Else
            Return New elvobex.lib.GuidString(itemGuid)
        End If
    End Function

    Protected Function GetCurItemGuid() As elvobex.lib.GuidString
        Dim row As UltraGridRow
        row = Me.Grid.ActiveRow
        If row Is Nothing Then Exit Function

        Return Me.GetItemGuid(row)
    End Function
    ''' <summary>
    ''' Returns 0 without an active row.
    ''' </summary>
    Protected Function GetCurNodeID() As Integer
        Dim row As UltraGridRow
        row = Me.Grid.ActiveRow
        If row Is Nothing Then Exit Function

        Return Me.GetNodeID(row)
    End Function
    ''' <summary>
    ''' Returns 0 for a missing row, missing cells or an empty NodeID cell.
    ''' </summary>
    Function GetNodeID(ByVal row As UltraGridRow) As Integer
        If row Is Nothing Then Return 0
        If row.Cells Is Nothing Then Return 0

        Return elvobex.lib.Util.CInt2(row.Cells("NodeID").Value)
    End Function

    Protected Function GetSelectedNodeIDs() As NodeIdList
        Dim myNodeIDs As New NodeIdList

        For Each Row As UltraGridRow In Me.GetSelectedRows
            myNodeIDs.Add(Me.GetNodeID(Row))
        Next

        Return myNodeIDs
    End Function

    ''' <summary>
    ''' Records the active and selected nodes; SetUIState restores them through SelectById.
    ''' </summary>
    Public Sub GetUIState(ByVal si As UIStateInfo)
        si.ListSelectedNodes = Me.GetSelectedNodeIDs
        si.ListActiveNode = Me.GetCurNodeID()
    End Sub

    Public Sub GetHyperlinkInfo(ByVal hi As HyperlinkInfo)

        Try
            hi.ItemGUID = GetCurItemGuid()
            hi.NodeID = Me.GetCurNodeID()
            ' Reads the title from a fresh DI (none without an active row).
            hi.Title = GetCurrentDI()?.DisplayName
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try

    End Sub

    Public Sub SetUIState(ByVal si As UIStateInfo)
        Me.SelectById(si.ListActiveNode, si.ListSelectedNodes, 0)
    End Sub

    ' Select the node whose ID is selectedID
    Public Sub SelectById(ByVal activateNode As Integer, ByVal selectNodes As NodeIdList, Optional ByVal fallbackId As Integer = 0)
        Me.QueueSelection(activateNode, selectNodes, fallbackId)

        If mm.Form.ActiveListControl Is Me Then
            PerformQueuedSelection()
        End If
    End Sub


    ''' <summary>
    ''' Applies the queued selection to the loaded rows: first the active row, then all ids to
    ''' select, searching nested bands as well. When the active row does not end up on ActivateId,
    ''' the selection is dropped and FallbackId is activated. The stage letter tells where an error
    ''' occurred and travels with the exception.
    ''' </summary>
    Protected Sub PerformQueuedSelection()
        Dim stage As String
        Dim si As SelectionInfo

        Try
            si = QueuedSelectionInfo
            If si Is Nothing Then Exit Sub

            ' Cleared before the work, so a failure or a reentrant call does not apply the same
            ' selection twice.
            QueuedSelectionInfo = Nothing

            stage = "a"

            Me.Grid.Selected.Rows.Clear()

            stage = "b"
            If si.ActivateId <> 0 Then

                stage = "c"

                InternalSelectRow(Me.Grid.Rows, si.ActivateId, True)
            Else
                stage = "d"
                If si.SelectIds IsNot Nothing AndAlso si.SelectIds.Count > 0 Then
                    stage = "e"
                    InternalSelectRow(Me.Grid.Rows, si.SelectIds(0), True)
                End If
            End If

            stage = "f"
            If Not si.SelectIds Is Nothing Then
                stage = "g"
                For Each NodeID As Integer In si.SelectIds
                    stage = "h"
                    InternalSelectRow(Me.Grid.Rows, NodeID, False)
                Next
            End If
            stage = "i"

            ' Fallback verwenden, wenn die zu aktivierende Zeile nicht gefunden wurde.
            If si.ActivateId <> 0 AndAlso Me.GetCurNodeID <> si.ActivateId Then
                stage = "j"
                Me.Grid.Selected.Rows.Clear()
                stage = "k"
                Me.InternalSelectRow(Me.Grid.Rows, si.FallbackId, True)
                stage = "l"
            End If

            stage = "m"
            mm.Form.RecordUIState(UIContextEnum.List)

        Catch ex As Exception
            ex.Data.Add("DbListControl.PerformQueuedSelection", stage)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Searches the rows depth-first, including expanded child bands, selects the first row with
    ''' nodeID and optionally makes it active; returns True when found. Navigation history is
    ''' switched off during the search, and the UI state is recorded only after a hit.
    ''' </summary>
    Protected Function InternalSelectRow(ByVal rows As RowsCollection, ByVal nodeID As Integer, ByVal activate As Boolean) As Boolean
        Dim newSelState As Boolean

        Try
            mm.Form.DisableNavigationHistory(True)

            For Each row As UltraGridRow In rows
                If Me.GetNodeID(row) = nodeID Then
                    row.Selected = True

                    If activate Then
                        Grid.ActiveRow = row
                    End If

                    newSelState = True

                    InternalSelectRow = True

                    ' Exit Try leaves the loops at the first match; the Finally block still runs.
                    Exit Try
                ElseIf Not row.ChildBands Is Nothing Then
                    For Each c As UltraGridChildBand In row.ChildBands
                        newSelState = InternalSelectRow(c.Rows, nodeID, activate)
                        If newSelState Then
                            InternalSelectRow = True

                            Exit Try
                        End If
                    Next
                End If
            Next
        Finally
            mm.Form.DisableNavigationHistory(False)
            If newSelState Then
                mm.Form.RecordUIState(UIContextEnum.List)
            End If
        End Try
    End Function

    Protected Overrides Sub OnListLoaded()
        MyBase.OnListLoaded()

        ' An empty list announces that there is no current record, so dependent views clear their
        ' content.
        If Grid.Rows.Count = 0 Then
            mm.CurrentRecordManager.FireCurrentRowChanged(Nothing, Nothing, False)
        End If
    End Sub

End Class
End Namespace
