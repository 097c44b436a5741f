Option Compare Text

Imports System.IO
Imports System.Text.RegularExpressions
Imports elvobex.lib
Imports elvobex.manager.languages
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinGrid

Partial Friend Class DocListControl : Inherits elvobex.manager.controls.DbListControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected mySharedItemsOnly As Boolean
    Protected myItemGUID As GuidString
    Protected myDocInfo As DocInfoManager 'keeps the current DocInfo during SetDoc

#Region " Aktivieren Deaktivieren "

    Public Property SharedItemsOnly() As Boolean
        Get
            Return Me.mySharedItemsOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.mySharedItemsOnly = Value
            SetState()
        End Set
    End Property

    Protected Friend Overrides ReadOnly Property TreeClickWillChangeTab() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region " Docuemnt "

    ' "SetDoc" bewirkt, dass die Einträge eines Dokuments angezeigt werden
    Public Sub SetDoc(ByVal di As DocInfoManager)
        Try
            ' The nodes are read on every call, also for the document shown already, so that the
            ' nodes attached or deleted since show. myDocInfo is replaced before the fetch.
            myDocInfo = di

            Dim curCursor As db.Cursor = Me.WriteCursor

            ' retrieve nodes for given dl
            WriteCursor.FetchDocItems(myDocInfo.ProviderID, myDocInfo.GlobalDocPath)

            DoLoadGridData()

            ' sort by guid
            Grid.DisplayLayout.Bands(0).SortedColumns.Add("GUID2", False, True)

            curCursor = Nothing

            ShowDocMenuCommands(True)

        Finally
            ' The Finally block also runs when the fetch throws, so a queued deletion is handled
            ' then too. The flag is cleared first, so the request is used up even if the removal
            ' throws.
            If mm.Form.ListTabControl.DeleteQueuedForDLC Then
                mm.Form.ListTabControl.DeleteQueuedForDLC = False
                DoRemoveNodes(True)
                mm.Form.ListTabControl.DoShowTabTemp("Explorer")
            End If
        End Try
    End Sub

    Public Sub SetSharedItem(ByVal guid As GuidString, ByVal di As DocInfoManager)
        WriteCursor.FetchSharedNodes(guid)

        ' The resolved DocInfo is kept instead of the one passed in. Later path and DocType checks
        ' use it.
        Me.myDocInfo = CType(di.GetResolvedDi(), DocInfoManager)
        DoLoadGridData()
        myItemGUID = guid
        ' sort by guid
        Grid.DisplayLayout.Bands(0).SortedColumns.Add("GUID2", False, True)
        ShowDocMenuCommands(False)
    End Sub

#End Region

#Region " On // Evt "

    Public Overrides Sub OnListActivate()
        mm.Form.ShowDetailView = False
    End Sub

    Protected Overrides Sub OnListLoaded()
        MyBase.OnListLoaded()

        ' HasRows is enabled after loading only when rows are already selected.
        If Grid.Selected.Rows.Count > 0 Then
            mm.Menus.EnableTools(EnableReasonEnum.HasRows, True)
        End If
    End Sub

    Public Overrides Sub OnListDeactivate()
        mm.ActiveStructureControl.ClearTempNode()
    End Sub

    Public Sub SetState()

        If mySharedItemsOnly Then  ' Multilinks in Word
            SetToolbar(MainForm.MultilinkBarKey)
        Else                       ' Toolbar "Manage"
            SetToolbar(MainForm.ManageDocBarKey)
        End If
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.SuspendLayout()

        Grid.Dock = DockStyle.Fill

        Me.ResumeLayout()
    End Sub

    Public Overrides Sub HandleEvent(ByVal ev As elvobex.manager.controls.NfEvent)

        MyBase.HandleEvent(ev)
        Select Case ev.Type
            Case elvobex.manager.controls.NfEvent.EventTypeEnum.StartApp
                ' the manage docs tab is displayed, so set the color:
                Me.BackColor = Color.FromKnownColor(Drawing.KnownColor.Control)
                RegisterContextMenu("ID_DocListMenu")
        End Select
    End Sub

    Protected Overrides Function GetAllowedDropEffects() As System.Windows.Forms.DragDropEffects
        Return DragDropEffects.Copy Or CType(ClipboardClass.DropEffectInto, DragDropEffects)
    End Function

#End Region

#Region " Grid "

    Private Sub Grid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles Grid.InitializeRow
    End Sub

    Protected Overrides Function GetIdForLocate() As Integer
        Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = _
            Grid.ActiveRow
        If row Is Nothing AndAlso Grid.Selected.Rows.Count > 0 Then
            row = Grid.Selected.Rows(0)
        End If

        Dim gbx As Infragistics.Win.UltraWinGrid.UltraGridGroupByRow = _
            TryCast(row, Infragistics.Win.UltraWinGrid.UltraGridGroupByRow)
        ' A group row with exactly one child stands for that child, so a group with a single entry
        ' can still be located.
        If Not gbx Is Nothing AndAlso gbx.ChildBands(0).Rows.Count = 1 Then
            row = gbx.ChildBands(0).Rows(0)
        End If

        If row Is Nothing Then
            Return 0
        End If

        ' A group row with several children makes the cell lookup throw. The function then ends
        ' without Return and yields 0, meaning nothing to locate.
        Try
            Return Util.CInt2(row.Cells("NodeID2").Value)
        Catch ex As Exception ' e.g. in groupby rows
        End Try
    End Function


    Private Sub Grid_InitializeGroupByRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs) Handles Grid.InitializeGroupByRow
        Dim text1 As String  ' The count in parentheses
        ' A group with one entry shows the "none" label instead of a count. With 3 entries the
        ' description reads "Title (3 " plus the SharedNodes text and ")".
        Select Case e.Row.Rows.Count
            Case Is < 2
                text1 = languages.Languages.GetString2("LabelSharedNodesNone", True, False)
            Case Else
                text1 = e.Row.Rows.Count & " " & _
                        languages.Languages.GetString2("SharedNodes", True, False)
        End Select

        ' Set the row's description as the group title and the count:
        Dim text As String = Util.CStr2(e.Row.Rows(0).Cells("GroupTitle").Value)
        e.Row.Description = String.Concat(text, _
                    " (", text1, ")")

        e.Row.Appearance.Image = e.Row.Rows(0).Cells("ChildIcon").Value
    End Sub

    Friend Overrides Sub InitGridLoad()
        MyBase.InitGridLoad()
        Dim layout As Infragistics.Win.UltraWinGrid.UltraGridLayout = _
            Grid.DisplayLayout

        ' OutlookGroupBy makes every top-level row a group row. DoRemoveNodes depends on this
        ' because it treats each entry of Grid.Rows as an UltraGridGroupByRow.
        Grid.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy

        ' we don't want to sort manually changed cells by guid
        RemoveHandler Grid.AfterSortChange, AddressOf Grid_AfterSortChange

        Grid.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti

        ' The group-by box is hidden so users cannot change the grouping that the delete code
        ' relies on.
        Grid.DisplayLayout.GroupByBox.Hidden = True

        ' sort by guid
        Grid.DisplayLayout.Bands(0).SortedColumns.Add("GUID2", False, True)
        layout = Nothing
    End Sub

#End Region

#Region "Auswahl"

    Protected Sub RefreshDocListRow()
        If Grid.Rows.Count > 0 Then
            Grid_AfterRowActivate(Nothing, Nothing)
        End If
    End Sub

    Protected Overrides Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only a real entry row counts as exactly one row. locEnabled also covers single-child
        ' groups through GetIdForLocate.
        Dim enabled As Boolean = (Not Grid.ActiveRow Is Nothing) _
            AndAlso (Not TypeOf Grid.ActiveRow Is UltraGridGroupByRow)
        Dim locEnabled As Boolean = GetIdForLocate() <> 0
        mm.Menus.EnableTools(EnableReasonEnum.HasRows, True)
        mm.Menus.EnableTools(EnableReasonEnum.ExactlyOneRow, enabled)
        mm.Menus.EnableTools(EnableReasonEnum.LocEnabled, locEnabled)
        If enabled Then
            MyBase.Grid_AfterRowActivate(sender, e)
        End If

        If locEnabled Then
            ' This locates the nearest structure ancestor of the current node.
            Dim nodeId As Integer = mm.db.TreeModel.GetStructureAncestor(GetCurNodeID())
            mm.ActiveStructureControl.LocateNode(CStr(nodeId), True, Nothing)
        End If
        ' Go to node takes each row that can be located, as in the search list (reading the row set
        ' its reason reHasOriginal by the record's original document); a list read again behind another
        ' tab leaves the reasons to that tab's list.
        If mm.Form.ActiveListControl Is Me Then mm.Menus.EnableTools(New EnableReasonEnum() {EnableReasonEnum.reIsManagerNode, EnableReasonEnum.reHasOriginal}, locEnabled)

        ' Deleting the file and editing files exclude each other, depending on DocType. myDocInfo
        ' must be set before any row is activated.
        mm.Menus.EnableTools(EnableReasonEnum.CanDelFile, Not myDocInfo.DocType = DocTypeEnum.Single)
        mm.Menus.EnableTools(EnableReasonEnum.CanEditFiles, myDocInfo.DocType = DocTypeEnum.Single)
    End Sub

#End Region

#Region " Delete "

    Public Overrides Sub DoDelete()
    End Sub

    Public Sub DoRemoveItem()
    End Sub

    Public Sub DoRemoveNodes(ByVal removeDoc As Boolean)
        Dim dlPath As String
        If removeDoc Then
            dlPath = Util.ConcatPaths(mm.DocOperations.DocFolder, myDocInfo.DocPath)
        End If

        ' collect nodes
        Dim nodes As System.Collections.IList = New NodeIdList
        For Each gbx As Infragistics.Win.UltraWinGrid.UltraGridGroupByRow In Grid.Rows
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In gbx.Rows
                ' Rows with node ID 0 are left out of the deletion.
                If GetNodeID(row) <> 0 Then
                    nodes.Add(row.Cells("NodeID2").Value)
                End If
            Next
        Next

        ' no entries found -> remove empty doc, if asked to
        If nodes.Count = 0 Then
            ' this commands deletes only the file system entry,
            ' so no node has to be removed
            Dim dlc As New DocInfoList
            dlc.Add(Me.myDocInfo)
            If removeDoc Then mm.DocOperations.DeleteFiles(dlc, False, False)
            Exit Sub
        End If

        Dim ok As Boolean
        Dim op As StructureOperation = New StructureOperation(mm)
        Dim trans As Transaction
        If removeDoc Then

            ' Node and file deletion succeed or fail together. The transaction is committed only
            ' when the provider deletes the file. It is rolled back when the provider refuses or
            ' has no delete support, so the entries stay in place.
            If mm.StructureOperations.DeleteBranches(nodes, False, False, _
                "PromptFileDelete", "UndoInfoFileDelete", True, trans, Nothing) Then

                ' works like unlinking a manual in a branch -
                ' but the file should have to be deleted from the hard disk
                Try
                    If Me.myDocInfo.ProviderBrowser.DeleteDocument(Me.myDocInfo) Then
                        trans.Commit()
                        ok = True
                    Else
                        AppServices.MsgBox2(mm.Form, languages.Languages.GetString2("ErrCantDeleteFileSystem", True, False), _
                          MsgBoxStyle.Exclamation, languages.Languages.GetString2("CmdFileDelete", False, False))
                        trans.Rollback()
                        Exit Sub
                    End If
                Catch ex As NotImplementedException
                    AppServices.MsgBox2(mm.Form, languages.Languages.GetString2("ErrCantDeleteProvider", True, False), _
                      MsgBoxStyle.Exclamation, languages.Languages.GetString2("CmdFileDelete", False, False))
                    trans.Rollback()
                    Exit Sub
                Catch
                    trans.Rollback()
                    Throw
                End Try

            End If

        Else
            ' Without removeDoc, only the shared nodes are removed and the file is kept.
            ok = mm.StructureOperations.DeleteBranches(nodes, False, False, _
                "PromptSharedNodesDelete", "UndoInfoSharedNodesDelete", False, Nothing, Nothing)
        End If

        ' The refresh and tab switch happen only after a successful deletion. They are skipped
        ' when the user declines or deletion fails.
        If ok Then
            mm.ActiveStructureControl.DoRefresh(Nothing, Nothing, False, "", True, Nothing)

            mm.Form.ListTabControl.ActivateStructureTab(False)
        End If

    End Sub

#End Region

#Region " Copy "

    ''' <summary>
    ''' Copy operations use the document folder as their base. Assigned values are ignored.
    ''' </summary>
    Public Overrides Property BasePath() As String
        ' return reference doc path
        Get
            Return mm.DocOperations.DocFolder
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Overrides Sub DoCopy(ByVal cut As Boolean)
    End Sub

#End Region

#Region "Methods "

    Public Overrides Function GetCurrentDI() As DocInfoManager
        Return myDocInfo
    End Function

    Public Overrides Function GetSelectedDIs(Optional includeSubnodes As Boolean = True) _
    As DocInfoList
        ' The list always holds exactly the current document, regardless of selection or
        ' includeSubnodes.
        Dim list As New DocInfoList
        list.Add(myDocInfo)
        Return list
    End Function

    ' adapt or restore menu and toolbar for specific list views
    Public Overrides Sub AdaptMenu()
        MyBase.AdaptMenu()
        mm.Menus.ToolSetVisible("ID_GotoThis", True)
        mm.Menus.ToolSetVisible("ID_ItemNew", False)
        ' This reapplies the row-dependent tool states after the base menu reset. It is skipped
        ' when the grid is empty.
        RefreshDocListRow()
    End Sub

    ''' <summary>
    ''' The list's commands take its document, whichever row (an entry or its group) is selected.
    ''' </summary>
    Public Overrides Sub AdaptMenuBySelection()
        MyBase.AdaptMenuBySelection()
        mm.Menus.EnableTools(EnableReasonEnum.reList, myDocInfo IsNot Nothing)
    End Sub

    Public Overrides Sub RestoreMenu()
        MyBase.RestoreMenu()
        ' The reason the list's rows set (Grid_AfterRowActivate) holds again for the other lists.
        mm.Menus.EnableTools(EnableReasonEnum.reIsManagerNode, True)
    End Sub

    ''' <summary>
    ''' A row is a node the document hangs under: the list's own document is opened or shown.
    ''' </summary>
    Protected Overrides Sub OpenAttachedDoc(ByVal row As UltraGridRow, ByVal bResolveSoftlink As Boolean, ByVal browser As Boolean, ByVal useDefaultAction As Boolean)
        OpenDocument(myDocInfo, bResolveSoftlink, browser, useDefaultAction)
    End Sub

    ''' <summary>
    ''' The list's popup has no Open command to name: its tools follow the selection only.
    ''' </summary>
    Protected Overrides Sub OnContextMenu(ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs)
        AdaptMenuBySelection()
    End Sub


    Protected Overrides Sub Grid_MouseMove(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
#End Region

    Protected Sub ShowDocMenuCommands(ByVal value As Boolean)
        Dim popupTool As Infragistics.Win.UltraWinToolbars.PopupMenuTool = _
           CType(mm.Form.ToolBars.Tools("ID_DocListMenu"), _
           Infragistics.Win.UltraWinToolbars.PopupMenuTool)
        Dim defValue As Infragistics.Win.DefaultableBoolean = _
            MenuManager.GetDefaultableBoolean(value)
        ' These entries are shown for a whole document (SetDoc) and hidden for shared items
        ' (SetSharedItem).
        popupTool.Tools("ListExplorer").InstanceProps.Visible = defValue
        popupTool.Tools("ID_SendToZip").InstanceProps.Visible = defValue
        popupTool.Tools("ID_SendToMenu").InstanceProps.Visible = defValue
        popupTool.Tools("ID_ExportDocs").InstanceProps.Visible = defValue
    End Sub
End Class
