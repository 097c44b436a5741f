Option Compare Text

Imports elvobex.manager.db
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports System.ComponentModel

Namespace controls
Partial Friend Class SiblingListControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Make sure grid fills container
        Grid.Dock = DockStyle.Fill

        'Add any initialization after the InitializeComponent() call
        ShowChildren = True

    End Sub

    Protected myStructureControl As StructureControl

#Region " properties "

    Public Overrides Property BasePath() As String
        Get
            Return mm.DocOperations.DocFolder
        End Get
        Set(ByVal Value As String)
            ' The base path always comes from the document folder; setting it is not supported.
            Throw New NotImplementedException
        End Set
    End Property

#End Region

#Region " move code "
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.SuspendLayout()
        Grid.Dock = DockStyle.Fill
        Me.ResumeLayout()
    End Sub

    Public Overrides Sub DoLocate()
        ' Locating is not supported on this list, so callers must not invoke it.
        Throw New NotSupportedException
    End Sub

#End Region

#Region " Events "

    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)

        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp

                SetToolbar(MainForm.SiblingListBarKey)

                Me.RegisterContextMenu("ID_PopMenuItems")

            Case NfEvent.EventTypeEnum.StartDB

            Case NfEvent.EventTypeEnum.FinishDB
                ' invalidate old node ID to avoid updates on list content changed events
                myNodeID = 0
                ' With the flag cleared, activating the list after the database closes does not
                ' fetch children.
                RefreshPending = False
                ' Row count and cached values are reset so the grid keeps nothing from the closed
                ' database.
                UltraDataSource.Rows.SetCount(0)
                UltraDataSource.ResetCachedValues()

                ' force cleanup of managed memory
                System.GC.Collect()
                ' Waits for the finalizers queued by the collection above, so they have run before
                ' this returns.
                System.GC.WaitForPendingFinalizers()

                ' reset sort string
                GlobalDeclarations.Options.SortString = WriteCursor.SortString
        End Select

    End Sub

#End Region

#Region " row display "

    Protected Overrides Sub ClearRowStateIcon(ByVal gridRow As UltraGridRow, Optional ByVal dataRow As UltraDataRow = Nothing)
        MyBase.ClearRowStateIcon(gridRow, dataRow)
    End Sub

#End Region

#Region " standard mm action "

    ''' <summary>
    ''' Select-all does nothing when the grid is empty or while row 0 is active or selected.
    ''' Otherwise it selects every row except row 0.
    ''' </summary>
    Public Overrides Sub DoSelectAll()
        If Me.Grid.Rows.Count = 0 Then
            Exit Sub
        End If

        If Me.Grid.Rows(0).Activated Or Me.Grid.Rows(0).Selected Then
            Exit Sub
        End If

        ' sibling list has to exclude the header for select all
        Dim gridRow As UltraGridRow
        For Each gridRow In Me.Grid.Rows
            ' Compared by reference with the top-level first row.
            If gridRow IsNot Me.Grid.Rows(0) Then
                gridRow.Selected = True
            End If
        Next

    End Sub
#End Region

#Region " initiating actions "

    ' add icon for persistent changes (compare first row border colors)
    Protected ReadOnly FirstRowColor As Object = Drawing.Color.FromKnownColor(Drawing.KnownColor.Goldenrod)
    Protected ReadOnly FirstRowIcon As Object = Nothing

    Protected Overrides Sub Grid_InitializeRow(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
        Try
            MyBase.Grid_InitializeRow(sender, e)

            ' Only the top-level first row gets the head styling; child rows with index 0 keep the
            ' normal look.
            If e.Row.ListObject.Index = 0 And e.Row.ParentRow Is Nothing Then

                With e.Row.Appearance
                    If AppMain.UsingAppStyling Then
                        Dim bStyleApplied As Boolean = True
                        ' Setting the style resource can fail. The row then gets the same
                        ' goldenrod, italic look it gets without app styling.
                        Try
                            .StyleResourceName = "GridRow_First"
                        Catch ex2 As Exception
                            bStyleApplied = False
                        End Try
                        If Not bStyleApplied Then
                            .BackColor = FirstRowColor
                            .FontData.Italic = Infragistics.Win.DefaultableBoolean.True
                            e.Row.RowSelectorAppearance.BackColor = FirstRowColor
                        End If
                    Else
                        .BackColor = FirstRowColor
                        .FontData.Italic = Infragistics.Win.DefaultableBoolean.True
                        e.Row.RowSelectorAppearance.BackColor = FirstRowColor
                    End If
                End With

            End If

        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try

    End Sub

    ''' <summary>
    ''' The head row never stays in a multi-row selection. If it is the active row, the selection
    ''' shrinks to it alone; otherwise it is dropped. Selecting it on its own is kept.
    ''' </summary>
    Protected Overrides Sub Grid_AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)

        ' check first element selection status - it cannot even be selected via keyboard
        Try
            If Me.Grid.Rows.Count > 0 Then
                Dim headRow As UltraGridRow = Me.Grid.Rows(0)
                If Me.Grid.Selected.Rows.Contains(headRow) Then
                    If Me.Grid.Selected.Rows.Count > 1 Then
                        If Me.Grid.ActiveRow Is headRow Then
                            ' if head row is active, unselect k.o. rows
                            Me.Grid.Selected.Rows.Clear()
                            headRow.Selected = True
                        Else
                            ' if another row is the active one, unselect default row
                            headRow.Selected = False
                        End If

                    End If
                End If
            End If

            ' Skipped while isInternalAction is set.
            If Not Me.isInternalAction Then
                mm.Form.RecordUIState(GlobalDeclarations.UIContextEnum.GlobalList)
            End If
            MyBase.Grid_AfterSelectChange(sender, e)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try


    End Sub

    ''' <summary>
    ''' Does nothing without an active row, when the active row is the head row, or when no node is
    ''' selected. The operation is created as a paste and then switched to Move.
    ''' </summary>
    Public Sub DoPromoteNodes()
        Dim SourceParentID As Integer
        ' idea: select previous sibling and do paste
        If Me.Grid.ActiveRow Is Nothing Then
            Exit Sub
        End If
        If (Me.Grid.ActiveRow.Index = 0) AndAlso (Me.Grid.ActiveRow.ParentRow Is Nothing) Then
            Exit Sub
        End If

        Dim IDList As System.Collections.IList = Me.GetSelectedNodeIDs
        If IDList.Count = 0 Then
            Exit Sub
        End If
        ' Read before the move and passed to the tree refresh as the source parent.
        SourceParentID = Me.GetCurNodeID

        With Me.mm.StructureOperations.CreateOp(GlobalDeclarations.OperationTypeEnum.Paste)
            .SourceNodeIDs = CType(IDList, NodeIdList)
            .TargetParentID = myNodeID

            ' The promote op makes the items tree nodes where they are, under the list's node,
            ' which is the op's target parent.
            .OpType = GlobalDeclarations.OperationTypeEnum.Promote
            .Internal = True
            .ElemCount = IDList.Count

            Dim res As Boolean = .PerformOperation

            ' update the structure view
            If res Then
                ' Tree refresh, focus, menu update and dependent controls run only when the move
                ' succeeded.
                mm.ActiveStructureControl.DoRefresh(CType(IDList, NodeIdList), myNodeID, False, "", True, SourceParentID)
                mm.ActiveStructureControl.Focus()
                ' update the menu
                mm.FireUiCommandCompleted(GlobalDeclarations.UIContextEnum.StructureTree, False)
                mm.ActiveStructureControl.UpdateDependentControls()

            End If
        End With

    End Sub

    ''' <summary>
    ''' Adds one blank node under the tree's current node, then reloads the list.
    ''' </summary>
    Public Sub DoNewItem()
        Dim newNodeID As Integer

        ' Runs before the insert and before the requery below, which reloads the grid.
        UpdateCurrentRecord()

        ' Create the new node
        With Me.mm.StructureOperations.CreateOp(GlobalDeclarations.OperationTypeEnum.Paste)
            .TargetParentID = Me.mm.ActiveStructureControl.CurNodeID(False)
            .OpType = GlobalDeclarations.OperationTypeEnum.AddNewNode
            .Internal = True
            .ElemCount = 1
            .OpNewNodeDelegate = New StructureOperation.BlankNodeProvider(True, False, Nothing)
            ' get new node and queue for later selection
            Dim Res As Boolean = .PerformOperation
            newNodeID = 0
            ' The new node ID is queued for selection after the list reloads. A node change before
            ' then discards it.
            QueueSelection(0, .NewNodeIDs, newNodeID)
        End With

        ' re-query and reload list grid data
        MyBase.Requery()
        mm.FireUiCommandCompleted(GlobalDeclarations.UIContextEnum.GlobalList)
    End Sub

    ''' <summary>
    ''' This is the inverse of the search list menu: new item, promote, delete and the soft link
    ''' entry are shown, and GotoThis is hidden.
    ''' </summary>
    Public Overrides Sub AdaptMenu()
        MyBase.AdaptMenu()

        ' re-enable paste
        mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.EditList, True)
        mm.Menus.ToolSetVisible("ID_ItemNew", True)

        'disable GotoThis
        mm.Menus.ToolSetVisible("ID_GotoThis", False)

        ' and enable "promote" and "delete"
        With CType(mm.Form.ToolBars.Tools("ID_PopMenuItems"), Infragistics.Win.UltraWinToolbars.PopupMenuTool)
            .Tools("ID_PromoteNodes").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
            .Tools("ID_ItemDelete").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
            .Tools("ID_ShowSoftlinkTarget").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
        End With

        ' enable paste in menu
        mm.Menus.EnablePasteMenu(True)

    End Sub

    Public Overrides Sub AdaptMenuBySelection()
        MyBase.AdaptMenuBySelection()
    End Sub

    Public Overrides Sub RestoreMenu()
        MyBase.RestoreMenu()
        ' disable paste
        mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.EditList, False)
    End Sub

#End Region

#Region " Loading data "

    Protected Overrides Sub OnListLoaded()
        MyBase.OnListLoaded()

        ' enable right/up editing
        mm.Form.RecordUIState(GlobalDeclarations.UIContextEnum.GlobalList)

    End Sub

#End Region

#Region " navigate "

    Protected Overrides Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As EventArgs)
        ' not very helpful on Sibling List
        Try
            MyBase.Grid_AfterRowActivate(sender, e)
            ' set left/right editability on first row

            ' disable promote and delete if activated row is top row
            If (Me.Grid.Rows(0) IsNot Nothing) AndAlso Me.Grid.Rows(0).IsActiveRow Then
                mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ParentList, False)
            Else
                mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.ParentList, True)
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try

    End Sub

#End Region

#Region " properties "

    Public Overrides ReadOnly Property AutoRefreshDocList() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region " refresh node view "

    ' this flag avoids requeries if a tree model operation is done multipe times for structure refresh
    Protected RefreshPending As Boolean

    ''' <summary>
    ''' A change of node discards the queued selection, which belonged to the old node, and marks a
    ''' refresh as pending. The fetch runs at once only if this is the active list or the control is
    ''' not yet initialized; otherwise it waits for OnListActivate. The same node reloads only when
    ''' forceRefresh is set.
    ''' </summary>
    Protected Sub CurrentRecordManager_CurrentNodeChanged(ByVal NodeID As Integer, ByVal forceRefresh As Boolean) Handles CurrentRecordManager.CurrentNodeChanged

        ' synch current node on right side, 
        If myNodeID <> NodeID Then
            myNodeID = NodeID
            If SelectionQueued Then
                QueuedSelectionInfo = Nothing
            End If
            RefreshPending = True

            ' refresh content right away if control is current,
            ' otherwise wait for load request caused by sibling list activation
            If (Me Is mm.Form.ActiveListControl) OrElse (Not Me.Initialized) Then
                UpdateNodeView()
            End If

        ElseIf forceRefresh Then
            Requery(False)
        End If
    End Sub

    Protected Sub UpdateNodeView()
        ' redraw if we have to
        If RefreshPending Then
            ' Cleared before fetching, so repeated calls load only once per node change. If the
            ' fetch throws, it is not retried until the next node change.
            RefreshPending = False
            ' The fetch reads the rows anew; a requery still pending (a forced refresh of the node)
            ' would read them once more and drop the selection queued for them (Go to node). Its
            ' "use current" selection belonged to the rows of the former node and goes too.
            RequeryPending = False
            If SelectionQueued AndAlso QueuedSelectionInfo.UseCurrent Then QueuedSelectionInfo = Nothing
            Try
                ' this is where the automatic regular source refresh takes place
                WriteCursor.FetchChildren(myNodeID, True, Nothing, False, Not GlobalDeclarations.Options.ShowNodesInListView, (myNodeID <> mm.db.TreeModel.RootID), False, GlobalDeclarations.Options.ShowNodesInListView)

                ' load datasource
                DoLoadGridData()

                ' The queued selection, such as the node just created by DoNewItem, is applied
                ' only after the grid holds the new rows.
                If SelectionQueued Then
                    PerformQueuedSelection()
                End If
            Catch ex As Exception
                StructureOperations.HandleDBException(ex, mm)
            End Try


        End If
    End Sub

    ''' <summary>
    ''' The deferred refresh from CurrentNodeChanged runs before the base activation.
    ''' </summary>
    Public Overrides Sub OnListActivate()
        ' redraw if we have to
        UpdateNodeView()

        ' super call
        MyBase.OnListActivate()
    End Sub

#End Region

    ''' <summary>
    ''' Returns False, unlike the search list.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property TreeClickWillChangeTab() As Boolean
        Get
            Return False
        End Get
    End Property

#Region " edit mode "

    Friend Overrides Sub InitGridLoad()
        MyBase.InitGridLoad()
        ' Without list edit access, editing is disabled on every grid load.
        If Not mm.UserAccess.EditList Then
            DisableEdit()
        End If
    End Sub

#End Region

#Region " drag'n'drop "
    Protected Overrides Function GetDropEffect(ByVal e As System.Windows.Forms.DragEventArgs) As System.Windows.Forms.DragDropEffects
        ' Dropping on the list acts like dropping on the tree's current node, so the tree decides
        ' the effect.
        Return mm.ActiveStructureControl.GetDropEffectForCurrentNode(e)
    End Function

    Protected Overrides Sub Grid_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try

            ' While the grace period is active, drops are refused with no effect.
            If IsGracePeriodActive() Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If

            Me.mm.ActiveStructureControl.DoDropOnCurrentNode(e, True)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub
#End Region

#Region " copy/paste "
    Protected Overrides Function UiContextForCopyPaste() As GlobalDeclarations.UIContextEnum
        Dim activeRow As UltraGridRow = Me.Grid.ActiveRow

        If activeRow Is Nothing Then
            Return MyBase.UiContextForCopyPaste()
        End If

        ' Copy and paste on the head row use the structure tree context.
        If ((activeRow.Index = 0) AndAlso (activeRow.ParentRow Is Nothing)) Then
            Return GlobalDeclarations.UIContextEnum.StructureTree
        End If

        Return MyBase.UiContextForCopyPaste()
    End Function
#End Region
End Class
End Namespace
