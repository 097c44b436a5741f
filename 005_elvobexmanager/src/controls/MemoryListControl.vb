' Shows in-memory document lists in a grid: an inbox folder, external and internal history lists,
' and a file explorer kept inside the document folder. Lists arrive as DocInfoList objects through
' SetList, either directly or from asynchronous builders that first register a generation number
' and report back through NotifyAsyncDataComplete, which drops stale results. The grid runs in
' virtual mode: LoadGridData only sets row counts, and InitializeDataRow fills each row on demand
' from the DocInfoManager found by index in MemList or in a child list stored on the parent rows
' collection. Refreshes requested while another list is active wait in RefreshPending until this
' list is activated. Folder lists pass paste and drop to a shell drop target for the current
' folder. Option Compare Text makes the = and <> string comparisons here case-insensitive.
Option Compare Text

Imports System.IO
Imports NDde.Client
Imports NDde
Imports System.Windows.Forms
Imports elvobex.manager.languages
Imports elvobex.lib
Imports elvobex.manager.controls.ListBase2

Namespace controls

    Friend Class MemoryListControl

        Inherits ListControl

        ''' <summary>
        ''' Set only by the constructor, so the Is* properties below give the same answer for the
        ''' whole life of the control.
        ''' </summary>
        Protected myListType As ListEnum
        ''' <summary>
        ''' Backing list for the top-level rows; grid row indexes map to positions in it through
        ''' DataRowToCursorIndex.
        ''' </summary>
        Protected MemList As DocInfoList = New DocInfoList
        ''' <summary>
        ''' Scratch value shared by GetRowInMem and UpdateDataSourceMem: GetRowInMem must run first
        ''' for the same row, or UpdateDataSourceMem fills the row from the wrong document.
        ''' </summary>
        Protected CurrentInfo As DocInfoManager
        ''' <summary>
        ''' Incremented for each asynchronous list request; only a result carrying the latest value
        ''' is applied, in NotifyAsyncDataComplete.
        ''' </summary>
        Protected ListGeneration As Integer
        ''' <summary>
        ''' Assigned when the StartApp event is handled; AsyncRequery and DoDeleteFiles use it, so
        ''' they depend on that event having run.
        ''' </summary>
        Protected dlm As DocListManager
        ''' <summary>
        ''' Created lazily for CurrentPath by EnsureHasDropTarget, and set back to Nothing by
        ''' SetList on folder lists so the next drag builds one for the path then current.
        ''' </summary>
        Protected ShellDropTarget As [lib].COMDefs.IDropTarget
        Protected ReadOnly CtxMenuIdHistory As String = "ID_PopMenuHistory"
        Protected ReadOnly CtxMenuIdExplorer As String = "ID_PopMenuExplorer"

        ''' <summary>
        ''' Shared by every instance and created on first use through DropHelper.
        ''' </summary>
        Public Shared myDropHelper As [lib].COMDefs.IDropTargetHelper
        ''' <summary>
        ''' Folder the explorer list currently shows; it can move below BasePath through
        ''' ChangeExplorerFolder while BasePath stays the same.
        ''' </summary>
        Protected myExplorerPath As String
        ''' <summary>
        ''' Set by RefreshList and consumed by InternalRefreshList, so a reload happens at most once
        ''' per request, even when several requests arrive while the list is inactive.
        ''' </summary>
        Protected RefreshPending As Boolean

        ''' <summary>
        ''' Returns Nothing while the drop target flag is set; each caller wraps its calls in an
        ''' empty Try, and that Try also absorbs the resulting null reference.
        ''' </summary>
        Public Shared ReadOnly Property DropHelper() As [lib].COMDefs.IDropTargetHelper
            Get
                If [lib].COMInterop.AppFlagDisableDropTarget Then Return Nothing
                If myDropHelper Is Nothing Then
                    myDropHelper = New [lib].COMDefs.DragDropHelper
                End If
                Return myDropHelper
            End Get
        End Property

        ''' <summary>
        ''' Explorer lists report the folder they have navigated to; the other lists report the base
        ''' path.
        ''' </summary>
        Public Overrides ReadOnly Property CurrentPath() As String
            Get
                If IsExplorer Then
                    Return myExplorerPath
                Else
                    Return MyBase.myBasePath
                End If
            End Get
        End Property

        ''' <summary>
        ''' Explorer lists start with child rows collapsed, which Grid_InitializeRowsCollection
        ''' applies to every child rows collection.
        ''' </summary>
        Public Sub New(ByVal listType As ListEnum)
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call
            Me.myListType = listType
            If listType = ListEnum.Explorer Then Me.ShowSubnodesExpanded = False
        End Sub

        ''' <summary>
        ''' Clears the record view, enables the file tools in explorer mode only when the current
        ''' item is not a directory, then runs any refresh that was deferred while this list was
        ''' inactive.
        ''' </summary>
        Public Overrides Sub OnListActivate()
            mm.Form.ShowDetailView = False
            mm.CurrentRecordManager.FireCurrentRowChanged(Nothing, Nothing, False)
            If myListType = ListEnum.Explorer Then
                If Not GetCurrentDI() Is Nothing Then mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ToolEnableExplorerListFile, _
                    GetCurrentDI.DocType <> GlobalDeclarations.DocTypeEnum.directory)
            End If
            InternalRefreshList()
        End Sub

        ''' <summary>
        ''' Clicks in the tree never switch away from these lists.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property TreeClickWillChangeTab() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property List() As DocInfoList
            Get
                Return MemList
            End Get
        End Property


        ''' <summary>
        ''' Explorer lists skip the visibility block, so they keep whatever visibility the tools
        ''' already have. An internal history list, for example, shows ListRemoveHistoryEntry and
        ''' ListAttach and hides paste, transport copy, transport move and delete, while the inbox
        ''' shows paste, transport copy, transport move and delete.
        ''' </summary>
        Public Overrides Sub AdaptMenu()
            mm.Menus.ToolSetCaption("ID_ItemFileOpen", Languages.GetString("CmdOpenDoc"))

            mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ToolEnableExplorerList, True)
            mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ToolEnableExplorerListSelect, False)

            If ListType <> MemoryListControl.ListEnum.Explorer Then
                Dim Ishistory As Boolean = Me.IsHistory
                Dim isExt As Boolean = Me.IsExternal
                mm.Menus.ToolSetVisible("ID_PasteToShellFolder", Not Ishistory)
                mm.Menus.ToolSetVisible("ListRemoveHistoryEntry", Ishistory)
                mm.Menus.ToolSetVisible("ListTransportCopy", isExt)
                mm.Menus.ToolSetVisible("ListAttach", Not isExt)
                mm.Menus.ToolSetVisible("ListTransportMove", Me.IsInbox)
                mm.Menus.ToolSetVisible("ListDocDelete", Not Ishistory)
                mm.Menus.ToolSetVisible("ID_FolderUp", Me.IsExplorer)
            End If
        End Sub

        ''' <summary>
        ''' The inbox test comes first because the inbox also counts as external; an inbox list
        ''' would otherwise get ListTransportCopy instead of ListTransportMove.
        ''' </summary>
        Public Function GetAttachCommandId() As String
            If IsInbox Then
                Return "ListTransportMove"
            ElseIf IsExternal Then
                Return "ListTransportCopy"
            Else
                Return "ListAttach"
            End If
        End Function

        ''' <summary>
        ''' Enables paste by having the shell drop target test the clipboard contents: a DragEnter
        ''' followed at once by DragLeave, where paste is allowed unless the effect afterwards is
        ''' None. Without a shell drop target the method returns early and leaves the tool's enabled
        ''' state as it was.
        ''' </summary>
        Protected Overrides Sub OnContextMenu(ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs)
            MyBase.OnContextMenu(e)
            If ShellDropTarget Is Nothing Then Return
            Dim CanPaste As Boolean
            Dim data As IDataObject = Clipboard.GetDataObject
            If Not data Is Nothing Then
                Dim effect As DragDropEffects = ClipboardClass.GetPreferredDropEffect(data)
                Dim imp As IDataObject = data
                ShellDropTarget.DragEnter(DirectCast(imp, System.Runtime.InteropServices.ComTypes.IDataObject), 0, 0, 0, effect)
                ShellDropTarget.DragLeave()
                CanPaste = Not effect = DragDropEffects.None
            End If
            mm.Form.ToolBars.Tools("ID_PasteToShellFolder").SharedProps.Enabled = CanPaste
        End Sub

        ''' <summary>
        ''' Turns off the explorer list tools that AdaptMenu turned on.
        ''' </summary>
        Public Overrides Sub RestoreMenu()
            MyBase.RestoreMenu()
            mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ToolEnableExplorerList, False)
        End Sub

        ''' <summary>
        ''' Only the row count is set here; the cell values are produced row by row in
        ''' UltraDataSource_InitializeDataRow as the grid asks for them.
        ''' </summary>
        Protected Overrides Sub LoadGridData()
            If Not Initialized Then
                InitGridLoad()
            End If
            Me.UltraDataSource.Rows.Clear()

            Dim cnt As Integer = MemList.Count
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Me.UltraDataSource.Rows.SetCount(cnt)

            DoAfterListLoadEvents()
        End Sub

        ''' <summary>
        ''' Top-band rows are always filled. Child-band rows are filled only when their parent
        ''' collection carries a DocInfoList in its Tag, which UpdateDataSourceMem puts there.
        ''' </summary>
        Protected Overrides Sub UltraDataSource_InitializeDataRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDataSource.InitializeDataRowEventArgs) Handles UltraDataSource.InitializeDataRow
            If Not Initialized Then Return
            Dim di As DocInfoList
            Dim rows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection = e.Row.ParentCollection
            If Not e.Row.Band Is Me.UltraDataSource.Band Then
                If Not TypeOf (rows.Tag) Is DocInfoList Then
                    Return
                Else
                    di = CType(rows.Tag, DocInfoList)
                End If
            End If
            ' GetRowInMem must come before UpdateDataSourceMem because it sets the CurrentInfo
            ' that the update reads; if the index lookup fails, CurrentInfo is Nothing and the row
            ' stays empty.
            GetRowInMem(e.Row)
            If Not CurrentInfo Is Nothing Then
                UpdateDataSourceMem(e.Row)
            End If
        End Sub

        Public Sub SetSortOrder(ByVal s As String)
            Me.SetSortOrderIndicators(s)

        End Sub

        ''' <summary>
        ''' The subfolder tool is enabled only when the current path is strictly below the document
        ''' folder, because the relative path is empty at the folder itself. The grid caption shows
        ''' the current path.
        ''' </summary>
        Protected Overrides Sub OnListLoaded()
            MyBase.OnListLoaded()
            If Me.IsExplorer Then
                mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ToolEnableExplorerListSubfolder, _
                  Not String.IsNullOrEmpty(elvobex.lib.Util.GetRelativePath(Me.CurrentPath, mm.DocOperations.DocFolder)))
                Grid.Text = Me.CurrentPath
            End If
        End Sub

        ''' <summary>
        ''' keepCurrentRecord is ignored; every requery goes through the asynchronous builders.
        ''' </summary>
        Public Overrides Sub Requery(Optional ByVal keepCurrentRecord As Boolean = False)
            Me.AsyncRequery()
        End Sub

        ''' <summary>
        ''' Inbox and explorer lists rebuild only themselves. A history list rebuilds the history
        ''' data, then assembles both the internal and external history controls. Results arrive
        ''' later through NotifyAsyncDataComplete.
        ''' </summary>
        Public Sub AsyncRequery()
            If Me.IsFolder Then
                Me.dlm.AsyncListCreator.AsyncAssembleMemoryList(Me, Nothing)
            ElseIf Me.IsHistory Then
                Me.dlm.AsyncListCreator.AsyncAssembleHistoryList()
                Me.dlm.AsyncListCreator.AsyncAssembleMemoryList(mm.Form.ListTabControl.HistoryList, mm.Form.ListTabControl.ExtHistoryList)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing unless a refresh is pending. Before reloading it records the current
        ''' document and the index of its top-level ancestor row. Afterwards it tries to select the
        ''' same document object again, and if that fails it falls back to the same index, clamped
        ''' to the last row. For example, with index 5 and only 3 rows left, row 2 becomes active;
        ''' with no rows, the resulting exception is swallowed.
        ''' </summary>
        Protected Sub InternalRefreshList()
            If Not RefreshPending Then Return
            RefreshPending = False

            Dim keepDi = GetCurrentDI()
            Dim keepIndex As Integer = -1
            Dim row = Me.Grid.ActiveRow
            If row IsNot Nothing Then
                ' Walks up to the top-level row so the saved index refers to Grid.Rows and not to
                ' a child collection.
                Do Until row.ParentRow Is Nothing : row = row.ParentRow : Loop
                keepIndex = row.Index
            End If

            UltraDataSource.Rows.ResetCachedValues()
            DoLoadGridData()

            Dim success As Boolean
            If keepDi IsNot Nothing Then
                success = InternalSelectDI(Grid.Rows, keepDi)
            End If
            If success = False AndAlso keepIndex <> -1 Then
                Try
                    If Grid.Rows.Count > keepIndex Then
                        Grid.ActiveRow = Grid.Rows(keepIndex)
                    Else
                        Grid.ActiveRow = Grid.Rows(Grid.Rows.Count - 1)
                    End If
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Reloads at once only when this control is the active list; otherwise OnListActivate
        ''' performs the refresh later.
        ''' </summary>
        Public Sub RefreshList()
            RefreshPending = True
            If mm.Form.ActiveListControl Is Me Then
                InternalRefreshList()
            End If
        End Sub

        ''' <summary>
        ''' Depth-first search through rows and all their child bands, matching by object identity
        ''' (Is) rather than by value, so only the exact DocInfoManager instance is found. On a
        ''' match the row becomes active and the only selected row.
        ''' </summary>
        Protected Function InternalSelectDI(ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection, _
            ByVal di As DocInfoManager) As Boolean
            Dim res As Boolean
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In rows
                If GetDI(DataRowFromGridRow(row)) Is di Then
                    Grid.ActiveRow = row
                    Me.Grid.Selected.Rows.Clear()
                    row.Selected = True
                    Return True
                End If
                If Not row.ChildBands Is Nothing Then
                    For Each childBand As Infragistics.Win.UltraWinGrid.UltraGridChildBand In row.ChildBands
                        Dim inner As Boolean = InternalSelectDI(childBand.Rows, di)
                        If inner Then
                            res = True
                            Return res
                        End If
                    Next
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' An uninitialised grid loads directly, because the deferred path needs an active list.
        ''' </summary>
        Public Sub SetList(ByVal list As DocInfoList)
            MemList = list
            If Me.Initialized Then
                RefreshList()
            Else
                DoLoadGridData()
            End If

            ' Drops the shell target because the folder may differ after a new list;
            ' EnsureHasDropTarget creates it again on the next drag.
            If Me.IsFolder Then
                Me.ShellDropTarget = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Chooses the toolbar from the list type. Explorer is tested before IsFolder because an
        ''' explorer list also counts as a folder.
        ''' </summary>
        Public Overloads Sub InitList(ByVal list As DocInfoList)
            Me.SetList(list)
            If ListType = ListEnum.Explorer Then
                Me.SetToolbar(MainForm.ExplorerBarKey)
            ElseIf Me.IsFolder Then
                Me.SetToolbar(MainForm.InboxBarKey)
            ElseIf Me.IsHistory Then
                If Me.IsExternal Then
                    Me.SetToolbar(MainForm.ExtMruBarKey)
                Else
                    Me.SetToolbar(MainForm.IntMruBarKey)
                End If
            End If
        End Sub

        Protected Sub GetRowInMem(ByVal row As Infragistics.Win.UltraWinDataSource.UltraDataRow)
            CurrentInfo = GetDI(row)
        End Sub

        ''' <summary>
        ''' Fills the row from CurrentInfo while binding notifications are suspended. An empty
        ''' DisplayName makes the title fall back to DocName for internal history only, and to
        ''' GlobalDocPath for the other lists. Children are attached only to rows of the top band,
        ''' so the grid shows at most one level of nesting.
        ''' </summary>
        Protected Sub UpdateDataSourceMem(ByVal row As Infragistics.Win.UltraWinDataSource.UltraDataRow)
            Dim container As DocInfoManager
            Dim icd As [lib].IconStruct
            Dim rows As Infragistics.Win.UltraWinDataSource.UltraDataRowsCollection
            Dim doc As DocInfoManager
            Try
                row.DataSource.SuspendBindingNotifications()
                container = CurrentInfo
                doc = container
                icd = doc.CreateIcon
                row("Icon") = icd.GetImage([lib].IconStruct.IconFlavourEnum.Normal)
                If doc.DisplayName = "" Then
                    If Not Me.IsExternal And Me.IsHistory Then
                        row("Title") = doc.DocName
                    Else
                        row("Title") = doc.GlobalDocPath
                    End If
                Else
                    row("Title") = doc.DisplayName
                End If
                row("Path") = doc.GlobalDocPath
                row("RefDate") = doc.AddDate
                If MyShowChildren AndAlso row.Band Is UltraDataSource.Band AndAlso Not doc.Children Is Nothing AndAlso Not doc.StructElem Then
                    ' The child list goes into the Tag of the child rows collection; GetList and
                    ' InitializeDataRow read it from there to resolve child rows.
                    rows = row.GetChildRows(ChildBandKey)
                    rows.Tag = doc.Children
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    rows.SetCount(doc.Children.Count)
                End If
            Finally
                ' Notifications resume without a reset, and the first cell is then written to
                ' itself, which is the only cell write in this method made with notifications
                ' turned on again.
                row.DataSource.ResumeBindingNotifications(False)
                row(0) = row(0)
            End Try
        End Sub

        ''' <summary>
        ''' Explorer only. The folder dialog is shown again, with a hint text, until the chosen path
        ''' contains the document folder or the user cancels. Directories are skipped, and each file
        ''' is moved and then every open instance is switched to the new path. Any exit from the
        ''' loop (cancel in the progress UI, a failed move, or the normal end) still runs the
        ''' Finally, which shows the target folder and closes the progress UI.
        ''' </summary>
        Public Sub DoMove()
            If ListType = ListEnum.Explorer Then
                Dim filesToMove As DocInfoList = GetSelectedDIs(True)
                If filesToMove Is Nothing Then Return
                If filesToMove.Count = 0 Then Return
                Dim sourceDir As String = Me.CurrentPath

                Dim fdiag As New FolderBrowserDialog
                fdiag.Description = Languages.GetString("DlgBrowseFolderMoveFileDesc")
                fdiag.SelectedPath = sourceDir
                fdiag.ShowNewFolderButton = True
                Dim diagResult As DialogResult
                Dim targetDir As String
                Dim doLoop As Boolean
                Do
                    doLoop = False
                    diagResult = [lib].AppServices.ShowModalDialog(mm.Form, fdiag)
                    targetDir = fdiag.SelectedPath
                    ' This is an ordinal substring test against the document folder path, not a
                    ' case-insensitive one.
                    If Not targetDir.Contains(mm.DocOperations.DocFolder) Then
                        fdiag.Description = Languages.GetString("DlgBrowseFolderMoveFileHint")
                        fdiag.SelectedPath = sourceDir
                        doLoop = True
                    End If
                Loop Until (diagResult = DialogResult.OK And Not doLoop) OrElse _
                    (diagResult = DialogResult.Cancel)
                ' Nothing happens when the target equals the source folder, compared
                ' case-insensitively.
                If diagResult = DialogResult.OK AndAlso String.Compare(sourceDir, targetDir, True) <> 0 Then
                    Dim ProgUi As [lib].IProgressUI = mm.Form.ProgressUI
                    ProgUi.SetTitle(Languages.GetString("ActMoveProjFolderFiles") & "...")
                    ProgUi.BeginUI(True)
                    ProgUi.SetMaxProgress(filesToMove.Count, True)
                    Try
                        Try
                            For Each existingDi As DocInfoManager In filesToMove
                                ProgUi.UpdateProgress(1)
                                ProgUi.SetInfo(existingDi.DocName)
                                If ProgUi.QueryCancel() Then Return
                                If IO.Directory.Exists(existingDi.DocPath) Then Continue For
                                Dim newDi As DocInfoManager = existingDi.CreateClone(False)
                                newDi.DocPath = Util.ConcatPaths(targetDir, existingDi.DocName)

                                ' A failed move stops the whole batch; files already moved stay
                                ' moved and keep their updated instances.
                                Try
                                    My.Computer.FileSystem.MoveFile(existingDi.DocPath, newDi.DocPath)
                                Catch ex As Exception
                                    [lib].AppServices.MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Critical, Nothing)
                                    Return
                                End Try

                                mm.DocOperations.DoChangeAllDocInstances(existingDi, newDi)
                            Next
                            Return
                        Finally
                            Me.ChangeExplorerFolder(targetDir)
                            ProgUi.EndUI()
                        End Try
                    Catch ex As Exception
                        StructureOperations.HandleDBException(ex, mm)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Explorer only, and only for files: directories are ignored. The suggested name drops the
        ''' last extension, so "a.b.txt" is offered as "a.b". DocSuffix is appended unless the typed
        ''' name already ends with it, compared case-insensitively. Nothing is renamed when the new
        ''' name matches the old one case-insensitively. Returns True for explorer lists even if
        ''' nothing changed, and False otherwise.
        ''' </summary>
        Public Overrides Function DoRename() As Boolean
            If ListType = ListEnum.Explorer Then
                Dim selDi As DocInfoManager = GetCurrentDI()
                If Not selDi Is Nothing Then
                    Dim shortName As String = ""
                    If selDi.DocType <> GlobalDeclarations.DocTypeEnum.directory Then
                        Try
                            If selDi.DocName.LastIndexOf(".") <> -1 Then
                                shortName = selDi.DocName.Substring(0, selDi.DocName.LastIndexOf("."))
                            Else : shortName = selDi.DocName
                            End If
                        Catch : End Try
                        Dim newName As String = InputBox(Languages.GetString("DlgNewName"), _
                            Languages.GetString("DlgRenameTitle"), shortName)
                        If Not String.IsNullOrEmpty(newName) Then
                            Dim newFileName As String = newName
                            If Not newFileName.EndsWith(selDi.DocSuffix, StringComparison.OrdinalIgnoreCase) Then _
                                newFileName = newFileName & selDi.DocSuffix
                            Dim newInfo As DocInfoManager = selDi.CreateClone(False)
                            newInfo.DocPath = Util.ConcatPaths(System.IO.Path.GetDirectoryName(selDi.DocPath), newFileName)
                            If (String.Compare(selDi.DocName, newFileName, True) <> 0) Then
                                ' Instances are switched only after the file is renamed. A failed
                                ' rename only shows the message, and no switch is made.
                                Try
                                    My.Computer.FileSystem.RenameFile(selDi.DocPath, newFileName)
                                    mm.DocOperations.DoChangeAllDocInstances(selDi, newInfo)
                                Catch ex As Exception
                                    [lib].AppServices.MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Critical, Nothing)
                                End Try
                                ' Requery runs whether or not the rename succeeded, so the list
                                ' always shows what is on disk.
                                Requery()
                            End If
                        End If
                    End If
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Handle NfEvent
        ''' </summary>
        ''' <param name="ev">
        ''' NfEvent object
        ''' </param>
        ''' <remarks>
        ''' Calls MyBase first and performs list specific initialization
        ''' </remarks>
        Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
            ' StartApp finishes setup that needs the main form: it takes the list manager, hides
            ' the command panel and registers the context menu for the list type, relabelling
            ' ID_ManageDocument for the explorer. FinishDB cancels any pending refresh.
            MyBase.HandleEvent(ev)
            Select Case ev.Type
                Case NfEvent.EventTypeEnum.StartApp
                    dlm = mm.DocOperations.DocListManager
                    CommandPanel.Visible = False
                    Dim ctxMenuId As String
                    If ListType = ListEnum.Explorer Then
                        ctxMenuId = CtxMenuIdExplorer
                        CType(DirectCast(mm.Form.ToolBars.Tools(ctxMenuId), Infragistics.Win.UltraWinToolbars.PopupMenuTool) _
                            .Tools("ID_ManageDocument").InstanceProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).Caption = _
                            Languages.GetString("BtnShowWhereAttached")
                    Else
                        ctxMenuId = CtxMenuIdHistory
                    End If
                    RegisterContextMenu(ctxMenuId)
                Case NfEvent.EventTypeEnum.StartDB

                Case NfEvent.EventTypeEnum.FinishDB
                    RefreshPending = False
            End Select
        End Sub
        ''' <summary>
        ''' Handles Row Activation
        ''' </summary>
        Protected Overrides Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.AfterRowActivate
            ' In explorer mode the file tools follow the new row: they are enabled for files and
            ' disabled for directories.
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = Grid.ActiveRow
            If row Is Nothing Then Return
            SetRowActiveIcon(Grid.ActiveRow, Nothing)

            If myListType = ListEnum.Explorer Then
                If Not GetCurrentDI() Is Nothing Then
                    mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ToolEnableExplorerListFile, _
                        GetCurrentDI.DocType <> GlobalDeclarations.DocTypeEnum.directory)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Hit-tests the stored mouse position to find the clicked cell. Only the Icon column, or a
        ''' TargetIcon cell holding a value, opens the document, and link resolution is requested
        ''' only for the Icon column.
        ''' </summary>
        Protected Overrides Sub Grid_DoubleClick(ByVal sender As System.Object, _
            ByVal e As System.EventArgs)
            Dim el As Infragistics.Win.UIElement = Me.Grid.DisplayLayout.UIElement
            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell
            Dim p As New System.Drawing.Point(Me.MouseClickX, Me.MouseClickY)
            Dim elem As Infragistics.Win.UIElement = el.ElementFromPoint(p)
            Try
                ' Clicks outside any cell leave cell as Nothing, which the next line handles.
                cell = CType(elem.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)
            Catch ex As Exception
            End Try

            If cell Is Nothing Then Return
            If cell.Column.Key = "Icon" OrElse _
              (cell.Column.Key = "TargetIcon" AndAlso Not cell.Row.Cells("TargetIcon").Value Is Nothing) Then
                Me.OpenAttachedDoc(cell.Row, cell.Column.Key <> "TargetIcon", False, True)
            End If
        End Sub

        ''' <summary>
        ''' Any exception, for example at the top of a drive, is swallowed so the list stays where
        ''' it was.
        ''' </summary>
        Public Sub DoFolderUp()
            If Not Me.IsExplorer Then Return
            Try
                Dim newName As String = IO.Path.GetDirectoryName(Me.CurrentPath)
                ChangeExplorerFolder(newName)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Ignores paths outside the document folder, as GetRelativePath returns Nothing for them;
        ''' otherwise stores the path and has the list manager rebuild this list.
        ''' </summary>
        Protected Sub ChangeExplorerFolder(ByVal folderPath As String)
            If elvobex.lib.Util.GetRelativePath(folderPath, mm.DocOperations.DocFolder) Is Nothing Then Return
            myExplorerPath = folderPath
            mm.DocOperations.DocListManager.RefreshExplorer(Me)
        End Sub

        ''' <summary>
        ''' In explorer mode a directory row navigates into that directory instead of opening it.
        ''' </summary>
        Protected Overrides Sub OpenAttachedDoc(ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow, ByVal bResolveSoftlink As Boolean, ByVal browser As Boolean, ByVal useDefaultAction As Boolean)
            If IsExplorer AndAlso GetDI(row).DocType = GlobalDeclarations.DocTypeEnum.directory Then
                Dim di As DocInfoManager = GetDI(row)
                ChangeExplorerFolder(di.DocPath)
            Else : MyBase.OpenAttachedDoc(row, bResolveSoftlink, browser, useDefaultAction)
            End If
        End Sub

        ''' <summary>
        ''' Top-level rows index into MemList; child rows index into the list their parent
        ''' collection carries in its Tag.
        ''' </summary>
        Protected Function GetList(ByVal row As Infragistics.Win.UltraWinDataSource.UltraDataRow) As Object
            Dim list As System.Collections.IList
            If row.ParentRow Is Nothing Then
                Return MemList
            Else
                list = CType(row.ParentCollection.Tag, System.Collections.IList)
            End If
            Return list
        End Function

        ''' <summary>
        ''' Returns Nothing when the index lookup throws, for example when the row index falls
        ''' outside the list.
        ''' </summary>
        Protected Overloads Function GetDI(ByVal row As Infragistics.Win.UltraWinDataSource.UltraDataRow) As DocInfoManager
            Dim list As System.Collections.IList = CType(Me.GetList(row), System.Collections.IList)

            Dim di As DocInfoManager
            Try
                di = CType(list(DataRowToCursorIndex(row)), DocInfoManager)
            Catch ex As Exception
            End Try
            Return di
        End Function

        Protected Overloads Overrides Function GetDI(ByVal row As Infragistics.Win.UltraWinGrid.UltraGridRow) As DocInfoManager
            Return GetDI(DataRowFromGridRow(row))
        End Function

        Public Overrides Function GetCurrentDI() As DocInfoManager
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = Me.Grid.ActiveRow
            If row Is Nothing Then Return Nothing
            Return GetDI(DataRowFromGridRow(row))
        End Function

        ''' <summary>
        ''' Applies ShowSubnodesExpanded to every child rows collection as it is created, leaving
        ''' the root collection alone.
        ''' </summary>
        Private Sub Grid_InitializeRowsCollection(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowsCollectionEventArgs) Handles Grid.InitializeRowsCollection
            Try
                If Not e.Rows Is Grid.Rows Then
                    e.Rows.ParentRow.Expanded = Me.ShowSubnodesExpanded
                End If
            Catch ex As Exception
                StructureOperations.HandleDBException(ex, mm)
            End Try
        End Sub

        ''' <summary>
        ''' Clicking a header sorts on several columns; RefDate starts with an ascending indicator,
        ''' and cells cannot be edited.
        ''' </summary>
        Friend Overrides Sub InitGridLoad()
            MyBase.InitGridLoad()
            Grid.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
            Grid.DisplayLayout.Bands(0).Columns("RefDate").SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
            DisableEdit()
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)
            Me.SuspendLayout()
            Me.CommandPanel.SendToBack()
            Me.Grid.Dock = DockStyle.Fill
            Me.ResumeLayout()
        End Sub

        ''' <summary>
        ''' Returns clones, not the grid's own objects, passing the inverse of includeSubnodes to
        ''' CreateClone.
        ''' </summary>
        Public Overrides Function GetSelectedDIs(Optional ByVal includeSubnodes As Boolean = True) As DocInfoList
            Dim di As DocInfoManager
            Dim resList = New DocInfoList
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In GetSelectedRows()
                di = GetDI(DataRowFromGridRow(row))
                resList.Add(di.CreateClone(Not includeSubnodes))
            Next
            Return resList
        End Function

        ''' <summary>
        ''' Holding Shift turns a requested move into the non-move case. The operation name depends
        ''' on the mode: link when neither move nor transfer is asked, copy when only transfer is
        ''' asked, move otherwise, each in singular or plural. The heartbeat stays stopped while the
        ''' operation runs. The selected rows and the remaining row index are captured before the
        ''' operation, which is what the move branch uses afterwards.
        ''' </summary>
        Public Sub DoLinkFiles(ByVal move As Boolean,
            ByVal expectTransfer As Boolean)
            mm.Form.ListTabControl.ActivateStructureTab(False)
            If move And (ModifierKeys And Keys.Shift) <> 0 Then
                move = False
            End If
            Dim opType As GlobalDeclarations.OperationTypeEnum = GlobalDeclarations.OperationTypeEnum.newDocLink

            Dim op As StructureOperation = mm.StructureOperations.CreateOp(GlobalDeclarations.OperationTypeEnum.newDocLink)

            Dim selDIs As System.Collections.IList = GetSelectedDIs(True)
            mm.DocOperations.RefreshConnectedFiles(selDIs, IsInbox)

            Dim selectedRows = GetSelectedRows()
            Dim remainingRowIndex = GetRemainingRowIndex()

            op.TargetParentID = mm.ActiveStructureControl(False)
            op.OpType = opType
            op.ElemCount = selDIs.Count
            ' No selected items means no operation, and nothing else changes.
            If op.ElemCount = 0 Then
                Return
            End If

            If Not move And Not expectTransfer Then
                op.OpWaitName = Languages.GetString2("ActNewLink", False, op.ElemCount <> 1)
                op.OpUndoName = Languages.GetString2("CmdNewLink", False, op.ElemCount <> 1)

            ElseIf Not move And expectTransfer Then
                op.OpWaitName = Languages.GetString2("ActNewCopy", False, op.ElemCount <> 1)
                op.OpUndoName = Languages.GetString2("CmdNewCopy", False, op.ElemCount <> 1)

            Else
                op.OpWaitName = Languages.GetString2("ActNewMove", False, op.ElemCount <> 1)
                op.OpUndoName = Languages.GetString2("CmdNewMove", False, op.ElemCount <> 1)
            End If

            op.SourceBasePath = MyBase.BasePath

            op.OpNewNodeDelegate = New StructureOperation.MemoryListProvider(selDIs, Not Me.IsHistory)
            op.TransportMove = move
            op.EnableNfConnectedFolders = Me.IsInbox
            Dim success As Boolean
            mm.Heartbeat.Stop()
            Try
                success = op.PerformOperation
            Finally
                mm.Heartbeat.Resume()
            End Try

            If Not success Then Return


            ' A move removes the moved rows from this list and keeps the cursor near where it was.
            ' Either way the sibling list is requeried and the new nodes selected; only a move
            ' requeries without keeping its current record.
            If move Then
                DeleteRowsFromMemList(selectedRows)

                If Grid.Rows.Count > remainingRowIndex Then
                    Grid.ActiveRow = Grid.Rows(remainingRowIndex)
                End If
                If Not success Then
                    Me.AsyncRequery()
                End If
                Me.UpdateRowCountUi()
                CType(mm.Form.ListTabControl.SiblingListControl, DbListControl).Requery(False)
                mm.Form.ListTabControl.SiblingListControl.SelectById(0, op.NewNodeIDs, 0)
            Else
                CType(mm.Form.ListTabControl.SiblingListControl, DbListControl).Requery(True)
                mm.Form.ListTabControl.SiblingListControl.SelectById(0, op.NewNodeIDs, 0)
            End If
        End Sub

        Public Sub DoDeleteShortcuts()
            If Not Me.IsHistory Then Return
            DoDeleteFiles()
        End Sub

        ''' <summary>
        ''' Each row is removed from its backing list by the index computed from its data row, then
        ''' deleted from the grid without a prompt. Removing from the list first keeps the grid and
        ''' the list the same length for the virtual-mode lookups.
        ''' </summary>
        Public Sub DeleteRowsFromMemList(ByVal rows As List(Of Infragistics.Win.UltraWinGrid.UltraGridRow))
            For Each selectedRow As Infragistics.Win.UltraWinGrid.UltraGridRow In rows
                Dim dataRow As Infragistics.Win.UltraWinDataSource.UltraDataRow = DataRowFromGridRow(selectedRow)
                Dim list As DocInfoList = DirectCast(GetList(dataRow), DocInfoList)
                If Not list Is Nothing Then
                    Dim ind As Integer = DataRowToCursorIndex(dataRow)
                    list.RemoveAt(ind)
                End If
                selectedRow.Delete(False)
            Next
        End Sub

        ''' <summary>
        ''' History lists delete entries from the recent documents, and their rows are not removed
        ''' here. Other lists delete the files and then remove the rows, keeping the cursor near its
        ''' old position. askAsync starts False and can only become True through the delete calls;
        ''' when it does, a full asynchronous requery follows. The Finally resumes the heartbeat
        ''' even after the early returns.
        ''' </summary>
        Public Sub DoDeleteFiles()
            Dim askAsync As Boolean
            Dim remainingRowIndex = GetRemainingRowIndex()
            mm.Heartbeat.Stop()
            Try
                Dim selectedRows = GetSelectedRows()
                Dim success As Boolean
                If Me.IsHistory Then
                    success = dlm.DeleteFromRecentDocs(GetSelectedDIs(True), askAsync)
                Else
                    success = mm.DocOperations.DeleteFiles(GetSelectedDIs(True), askAsync, IsInbox)
                    If Not success Then Return
                    Try
                        DeleteRowsFromMemList(selectedRows)
                        If Grid.Rows.Count > remainingRowIndex Then
                            Grid.ActiveRow = Grid.Rows(remainingRowIndex)
                        End If
                        UpdateRowCountUi()
                    Finally
                    End Try
                End If
                If Not success Then Return

            Finally
                mm.Heartbeat.Resume()
                If askAsync Then
                    AsyncRequery()
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Explorer deletion runs the ID_ManageDocument command and marks a delete as queued for
        ''' the list tab control.
        ''' </summary>
        Protected Sub DoDeleteAttachedDoc()
            mm.Menus.DoCommand("ID_ManageDocument", True)
            mm.Form.ListTabControl.DeleteQueuedForDLC = True
        End Sub

        ''' <summary>
        ''' History lists delete shortcut entries; inbox lists delete the files themselves.
        ''' </summary>
        Public Overrides Sub DoDelete()
            If Me.IsExplorer Then
                DoDeleteAttachedDoc()
            ElseIf Me.IsHistory Then
                DoDeleteShortcuts()
            Else
                DoDeleteFiles()
            End If
        End Sub

        ''' <summary>
        ''' Caption colour and font size saved by IndicateAsyncWaiting(True) and restored by the
        ''' matching call with False, so calls must come in that order and in pairs.
        ''' </summary>
        Private ac As Color
        Private ad As Single

        ''' <summary>
        ''' True switches the grid caption to a large bold italic loading text; False restores the
        ''' saved colour and size and clears the text.
        ''' </summary>
        Public Sub IndicateAsyncWaiting(ByVal waiting As Boolean)
            If waiting Then
                With Me.Grid.DisplayLayout.CaptionAppearance
                    .FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .FontData.Italic = Infragistics.Win.DefaultableBoolean.True
                    ac = .ForeColor
                    .ForeColor = Color.Black
                    ad = .FontData.SizeInPoints
                    .FontData.SizeInPoints = 18.0
                End With
                Me.Grid.Text = Languages.GetString("AlertLoading")
            Else
                With Me.Grid.DisplayLayout.CaptionAppearance
                    .FontData.Bold = Infragistics.Win.DefaultableBoolean.Default
                    .FontData.Italic = Infragistics.Win.DefaultableBoolean.Default
                    .FontData.SizeInPoints = ad
                    .ForeColor = ac
                End With
                Me.Grid.Text = ""

            End If
        End Sub

        ''' <summary>
        ''' Signature that matches NotifyAsyncDataComplete, for delivering asynchronous results.
        ''' </summary>
        Public Delegate Sub NotifyAsyncDataDelegate(ByVal generation As Integer, _
            ByVal list As DocInfoList, ByVal success As Boolean)

        ''' <summary>
        ''' Drops results from superseded requests. For example, when requests register generations
        ''' 1 and 2, a result for 1 arriving after 2 was registered is ignored and only 2 is
        ''' applied.
        ''' </summary>
        Public Sub NotifyAsyncDataComplete(ByVal generation As Integer, ByVal list As DocInfoList, ByVal success As Boolean)
            If Me.ListGeneration <> generation Then Return
            IndicateAsyncWaiting(False)
            Me.SetList(list)
        End Sub

        ''' <summary>
        ''' Runs off the GUI thread, so the increment is atomic; the returned value is the
        ''' generation the builder must pass back with its result.
        ''' </summary>
        <[lib].NonGuiThread()> _
        Public Function RegisterAsyncDataSource() As Integer
            Return System.Threading.Interlocked.Increment(ListGeneration)
        End Function

        ''' <summary>
        ''' Folder lists only: the clipboard contents are dropped into the current folder with the
        ''' effect the clipboard prefers.
        ''' </summary>
        Public Sub DoPaste()
            If Not Me.IsFolder Then Return
            Dim data As IDataObject = Clipboard.GetDataObject
            Dim effect As DragDropEffects = ClipboardClass.GetPreferredDropEffect(data)
            COMInterop.EmulateDataDrop(Me.CurrentPath, CType(Clipboard.GetDataObject, System.Runtime.InteropServices.ComTypes.IDataObject), effect)
        End Sub

        ''' <summary>
        ''' Mask of the effects a shell folder drop may use here: move and copy, never link.
        ''' </summary>
        Protected Function GetDropEffects() As System.Windows.Forms.DragDropEffects
            Return DragDropEffects.Move Or DragDropEffects.Copy
        End Function

        ''' <summary>
        ''' Folder lists with a shell target limit the source's allowed effects to move and copy,
        ''' and pass that through a full enter, over and leave cycle on the target. For example,
        ''' Copy|Link from the source gives Copy. Folder lists without a target accept Copy, and the
        ''' other lists accept nothing.
        ''' </summary>
        Protected Overrides Function GetDropEffect(e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects
            If Me.IsFolder Then
                If Not Me.ShellDropTarget Is Nothing Then
                    Dim allowedEff As DragDropEffects = e.AllowedEffect And GetDropEffects()
                    Dim keyState As elvobex.lib.WinAPI.ModifierKeys = elvobex.lib.Util.GetSystemModifierKeys()
                    ShellDropTarget.DragEnter(DirectCast(e.Data, System.Runtime.InteropServices.ComTypes.IDataObject), CType(keyState, Integer), e.X, e.Y, allowedEff)
                    ShellDropTarget.DragOver(CType(keyState, Integer), e.X, e.Y, allowedEff)
                    ShellDropTarget.DragLeave()
                    Return allowedEff
                Else
                    Return DragDropEffects.Copy
                End If
            Else
                Return DragDropEffects.None
            End If
        End Function


        ''' <summary>
        ''' Setting the base path also resets the explorer folder, so an explorer list starts again
        ''' at the new base.
        ''' </summary>
        Public Overrides Property BasePath() As String
            Get
                Return MyBase.BasePath
            End Get
            Set(ByVal Value As String)
                MyBase.BasePath = Value
                If Me.IsExplorer Then Me.myExplorerPath = Value
            End Set
        End Property

        ''' <summary>
        ''' Created only for folder lists; the other lists never get a shell target.
        ''' </summary>
        Protected Sub EnsureHasDropTarget()
            If IsFolder AndAlso ShellDropTarget Is Nothing Then
                ShellDropTarget = elvobex.lib.COMInterop.GetFolderDropTarget(Me.CurrentPath)
            End If
        End Sub

        ''' <summary>
        ''' Only a folder list with a shell target accepts the drop; the target receives DragEnter
        ''' then Drop with the effect from GetDropEffect. The Finally always tells the drag helper
        ''' about the drop, even on refusal, so its drag image is cleared.
        ''' </summary>
        Protected Overrides Sub Grid_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            EnsureHasDropTarget()
            Try
                If Not IsFolder Then
                    e.Effect = DragDropEffects.None
                    Return
                End If
                If ShellDropTarget Is Nothing Then
                    e.Effect = DragDropEffects.None
                    Return
                End If
                Dim keyState As elvobex.lib.WinAPI.ModifierKeys = elvobex.lib.Util.GetSystemModifierKeys()
                Dim allowEffects As System.Windows.Forms.DragDropEffects = GetDropEffect(e)
                ShellDropTarget.DragEnter(DirectCast(e.Data, System.Runtime.InteropServices.ComTypes.IDataObject), 1, e.X, e.Y, allowEffects)
                ShellDropTarget.Drop(DirectCast(e.Data, System.Runtime.InteropServices.ComTypes.IDataObject), 1, e.X, e.Y, allowEffects)
                e.Effect = allowEffects

            Finally
                Dim poi As [lib].COMDefs.POINT
                poi.x = e.X
                poi.y = e.Y
                Try
                    DropHelper.Drop(DirectCast(e.Data, System.Runtime.InteropServices.ComTypes.IDataObject), poi, e.Effect)
                Catch
                End Try
            End Try

        End Sub


        ''' <summary>
        ''' After the base class sets the effect, the drag helper is told about it so its image
        ''' matches; helper failures are ignored.
        ''' </summary>
        Protected Overrides Sub Grid_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            EnsureHasDropTarget()
            MyBase.Grid_DragOver(sender, e)
            Dim poi As [lib].COMDefs.POINT
            poi.x = e.X
            poi.y = e.Y
            Try
                DropHelper.DragOver(poi, e.Effect)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' The helper is given the grid's window handle, so the drag image is drawn over the grid.
        ''' </summary>
        Protected Overrides Sub Grid_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
            EnsureHasDropTarget()
            MyBase.Grid_DragEnter(sender, e)
            Dim poi As [lib].COMDefs.POINT
            poi.x = e.X
            poi.y = e.Y
            Try
                DropHelper.DragEnter(Me.Grid.Handle, DirectCast(e.Data, System.Runtime.InteropServices.ComTypes.IDataObject), poi, e.Effect)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Tells the drag helper that the drag left the grid; helper failures are ignored.
        ''' </summary>
        Protected Overrides Sub Grid_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs)
            EnsureHasDropTarget()
            MyBase.Grid_DragLeave(sender, e)
            Try
                DropHelper.DragLeave()
            Catch
            End Try
        End Sub


        ''' <summary>
        ''' Flattens the selection, child items included, into file names and puts them on the
        ''' clipboard as a file drop list; an empty selection leaves the clipboard untouched.
        ''' </summary>
        Public Overrides Sub DoCopy(ByVal cut As Boolean)
            If cut Then Throw New System.NotImplementedException
            Dim filesToCopy = DocInfoList.CopyToFlatList(GetSelectedDIs(True)).GetFileNames()
            If Not filesToCopy Is Nothing AndAlso filesToCopy.Count > 0 Then
                Clipboard.Clear()
                Clipboard.SetFileDropList(filesToCopy)
            End If
        End Sub

        ''' <summary>
        ''' Uses the same flattened file list as DoCopy; if building it fails or it is empty, no
        ''' drag starts.
        ''' </summary>
        Protected Overrides Sub DoStartDrag()
            Dim dao As New System.Windows.Forms.DataObject
            Dim filesToCopy As Specialized.StringCollection
            Try
                filesToCopy = DocInfoList.CopyToFlatList(GetSelectedDIs(True)).GetFileNames()
            Catch
            End Try
            If filesToCopy Is Nothing Then Return
            If filesToCopy.Count = 0 Then Return
            dao.SetFileDropList(filesToCopy)
            Dim res As DragDropEffects = Grid.DoDragDrop(dao, Me.GetAllowedDropEffects)
        End Sub

        ''' <summary>
        ''' History lists leave out Move, so dragging from them can only copy or link.
        ''' </summary>
        Protected Overrides Function GetAllowedDropEffects() As System.Windows.Forms.DragDropEffects
            If IsHistory Then
                Return DragDropEffects.Copy Or DragDropEffects.Link
            Else : Return DragDropEffects.Move Or DragDropEffects.Copy Or DragDropEffects.Link
            End If
        End Function

        Public ReadOnly Property ListType() As ListEnum
            Get
                Return myListType
            End Get
        End Property


        ''' <summary>
        ''' Both ExtHistory and Inbox count as external.
        ''' </summary>
        Public ReadOnly Property IsExternal() As Boolean
            Get
                Return (myListType = ListEnum.ExtHistory Or myListType = ListEnum.Inbox)
            End Get
        End Property

        Public ReadOnly Property IsHistory() As Boolean
            Get
                Return (myListType = ListEnum.IntHistory Or myListType = ListEnum.ExtHistory)
            End Get
        End Property

        Public ReadOnly Property IsInbox() As Boolean
            Get
                Return (myListType = ListEnum.Inbox)
            End Get
        End Property

        ''' <summary>
        ''' Inbox and Explorer are the folder lists that work with the file system and a shell drop
        ''' target.
        ''' </summary>
        Public ReadOnly Property IsFolder() As Boolean
            Get
                If Not IsInbox AndAlso Not IsExplorer Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property IsExplorer() As Boolean
            Get
                Return myListType = ListEnum.Explorer
            End Get
        End Property

        ''' <summary>
        ''' Inbox and Explorer are folder lists, and ExtHistory and IntHistory are history lists;
        ''' Inbox and ExtHistory are also external.
        ''' </summary>
        Public Enum ListEnum
            Inbox
            ExtHistory
            IntHistory
            Explorer
        End Enum
    End Class

End Namespace
