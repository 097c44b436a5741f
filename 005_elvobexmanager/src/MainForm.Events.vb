Option Compare Text

Imports elvobex.lib
Imports elvobex.manager.controls
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' The main window's handling of its own events (start, activation, closing, keys, help, pane
''' sizes), its panes (tree, list, details), the navigation history (Back and Forward through
''' UIStateInfo) and its messages.
''' </summary>
Partial Friend Class MainForm

    ''' <summary>
    ''' The width of the tree pane before it was hidden, for showing it again.
    ''' </summary>
    Protected LastSplitterDistance As Integer

#Region " Form events "
    ''' <summary>
    ''' Starts the window's MainManager (which fires StartApp) once the window has its handle: the
    ''' window's controls load after that (before the window's Load), and their Load handlers use
    ''' what StartApp set up (the detail pane's toolbars, cloned from the main toolbars).
    ''' </summary>
    Private Sub MainForm_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.HandleCreated
        Manager.Start(True)
    End Sub

    ''' <summary>
    ''' Sets up the toolbars (captions, icons, enable reasons) of the started window.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        InitToolbars()
    End Sub

    ''' <summary>
    ''' Under Mono the background panel's window stays above the others after SendToBack (the
    ''' stacking of the windows does not follow the order of the controls): it shows only while
    ''' it is in front of pnMain, that is while no structure is open.
    ''' </summary>
    Private Sub MainForm_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs) Handles Me.Layout
        pnBackground.Visible = Controls.GetChildIndex(pnBackground) < Controls.GetChildIndex(pnMain)
    End Sub

    ''' <summary>
    ''' Set once the window is shown: the progress window may be made (StartProgressUIThread).
    ''' </summary>
    Protected ProgressUIMayStart As New Threading.ManualResetEvent(False)

    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ProgressUIMayStart.Set()
    End Sub

    ''' <summary>
    ''' The window becomes the hub's top window; stale cut marks of the clipboard are reset.
    ''' </summary>
    Private Sub MainForm_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        AppMain.Hub.SetTopWindow(Manager)
        Manager.StructureOperations.PollClipboard()
    End Sub

    ''' <summary>
    ''' Closing the window finishes its MainManager (closing the structure, which the user may
    ''' cancel).
    ''' </summary>
    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not Manager.FinishAppUI() Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' F1: the help topic of the active command or control.
    ''' </summary>
    Private Sub MainForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles Me.HelpRequested
        Dim key As String = ""
        If ActiveControl IsNot Nothing Then key = ActiveControl.Name
        MainManager.DoShowHelp(Me, key)
        hlpevent.Handled = True
    End Sub

    ''' <summary>
    ''' The global shortcuts (KeyPreview): MenuManager.HandleGlobalKey.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Mono makes no HelpRequested of F1 (the WM_HELP of Windows).
        If e.KeyCode = Keys.F1 Then OnHelpRequested(New HelpEventArgs(MousePosition))
        If Manager Is Nothing OrElse Not Manager.HasGui Then Return
        e.Handled = Manager.Menus.HandleGlobalKey(e)
    End Sub

    ''' <summary>
    ''' Keeps the pane layout when the window is resized: with the details hidden the list keeps
    ''' the whole height; the list pane snaps to whole grid rows (AdjustSplitterModulus).
    ''' </summary>
    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If DetailControl Is Nothing OrElse WindowState = FormWindowState.Minimized Then Return
        If Not ShowDetailView Then
            SplitContainer2.SplitterDistance = Math.Max(0, SplitContainer2.Height - SplitContainer2.SplitterWidth)
        End If
    End Sub

    ''' <summary>
    ''' The tree pane's width was dragged: kept for showing the tree again and in the options.
    ''' </summary>
    Private Sub SplitContainer1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SplitContainer1.MouseUp
        If SplitContainer1.SplitterDistance > 0 Then LastSplitterDistance = SplitContainer1.SplitterDistance
        If SplitContainer1.ClientRectangle.Width > 0 Then
            Options.LeftPaneWidthPercent = CShort(SplitContainer1.SplitterDistance * 100 \ SplitContainer1.ClientRectangle.Width)
        End If
    End Sub

    ''' <summary>
    ''' The list pane's height was dragged: it snaps to whole grid rows and is kept in the options.
    ''' </summary>
    Private Sub SplitContainer2_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SplitContainer2.MouseUp
        AdjustSplitterModulus()
        MyListTabPaneHeight = SplitContainer2.SplitterDistance
        If SplitContainer2.ClientRectangle.Height > 0 Then
            Options.TopPaneHeightPercent = CShort(SplitContainer2.SplitterDistance * 100 \ SplitContainer2.ClientRectangle.Height)
        End If
    End Sub

    ''' <summary>
    ''' The recent documents changed: rebuilds the MainBar's ID_RecentDocs combo from
    ''' AttachUi.DocHistory (newest first) and selects the current document.
    ''' </summary>
    Private Sub AttachUi_UpdateRecentDocs() Handles AttachUi.UpdateRecentDocs
        ' The list may change on another thread (a list loaded in the background).
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf AttachUi_UpdateRecentDocs))
            Return
        End If
        Dim combo As ComboBoxTool = CType(ToolBars.Tools("ID_RecentDocs"), ComboBoxTool)
        Dim list As New Infragistics.Win.ValueList
        Dim history As DocInfoList = AttachUi.DocHistory
        For i As Integer = history.Count - 1 To 0 Step -1
            list.ValueListItems.Add(AttachUiManager.DItoVLI(CType(history(i), DocInfoManager)))
        Next
        combo.ValueList = list
        AttachUi_UpdateRecentDocSelection()
    End Sub

    ''' <summary>
    ''' The current document changed: selects it in the ID_RecentDocs combo
    ''' (UpdateRecentDocToolAppearance).
    ''' </summary>
    Private Sub AttachUi_UpdateRecentDocSelection() Handles AttachUi.UpdateRecentDocSelection
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf AttachUi_UpdateRecentDocSelection))
            Return
        End If
        Dim combo As ComboBoxTool = CType(ToolBars.Tools("ID_RecentDocs"), ComboBoxTool)
        If combo.ValueList.ValueListItems.Count > 0 Then
            combo.Value = AttachUi.CurrentDoc
        Else
            ' With no recent documents there is nothing to select.
            combo.Text = ""
        End If
        UpdateRecentDocToolAppearance(combo)
    End Sub

    ''' <summary>
    ''' A command has run: records the UI state for Back (unless NavigationHistoryDisabled or
    ''' restoring), clears Forward, and updates the Back/Forward, undo and paste tools.
    ''' </summary>
    Private Sub Manager_UiCommandCompleted(ByVal isUndo As Boolean, ByVal context As UIContextEnum) Handles Manager.UiCommandCompleted
        If Not Manager.IsProjectLoaded Then Return
        RecordUIState(context)
        AdaptUndoUI()
        Manager.Menus.UpdatePasteMenu(False, context = UIContextEnum.List)
    End Sub
#End Region

#Region " Panes "
    ''' <summary>
    ''' Whether the list pane is shown (ID_HideList); without it the details fill the window.
    ''' </summary>
    Public Property ShowList() As Boolean
        Get
            Return myShowList
        End Get
        Set(ByVal value As Boolean)
            myShowList = value
            SplitContainer2.Panel1Collapsed = Not value
        End Set
    End Property

    ''' <summary>
    ''' Snaps the list pane's height to whole grid rows (GridLineHeight, plus Splitter2Modulus for
    ''' the header).
    ''' </summary>
    Protected Sub AdjustSplitterModulus()
        Dim rows As Integer = Math.Max(1, CInt(Math.Round((SplitContainer2.SplitterDistance - Splitter2Modulus) / GridLineHeight)))
        Try
            SplitContainer2.SplitterDistance = rows * GridLineHeight + Splitter2Modulus
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Moves the focus to the next pane (tree, list, details).
    ''' </summary>
    Public Sub SwitchPane()
        Dim panes As New List(Of Control)
        If TreeVisible Then panes.Add(Manager.ActiveStructureControl)
        If ShowList AndAlso ActiveListControl IsNot Nothing Then panes.Add(ActiveListControl)
        If ShowDetailView AndAlso Not DetailControl.IsCovered Then panes.Add(DetailControl)
        If panes.Count = 0 Then Return

        Dim current As Integer = panes.FindIndex(Function(pane) pane.ContainsFocus)
        panes((current + 1) Mod panes.Count).Focus()
    End Sub

    ''' <summary>
    ''' Shows the next (backwards: the previous) tab of the list tabs.
    ''' </summary>
    Public Sub SwitchTab(ByVal backwards As Boolean)
        Dim tabs As TabControl = ListTabControl.ListTab
        If tabs.TabCount = 0 Then Return
        Dim stepSize As Integer = If(backwards, tabs.TabCount - 1, 1)
        tabs.SelectedIndex = (Math.Max(tabs.SelectedIndex, 0) + stepSize) Mod tabs.TabCount
    End Sub

    ''' <summary>
    ''' Gives a control the application's visual style (the styling stand-in changes nothing).
    ''' </summary>
    Public Sub EnableStyling(ByVal ctrl As Control)
    End Sub

    ''' <summary>
    ''' Writes the window's bounds and pane sizes to the options.
    ''' </summary>
    Protected Sub WriteFormBoundsToOptions()
        Options.FormMaximized = (WindowState = FormWindowState.Maximized)
        If WindowState = FormWindowState.Normal Then
            Options.FormLeft = CShort(Left)
            Options.FormTop = CShort(Top)
            Options.FormWidth = CShort(ClientSize.Width)
            Options.FormHeight = CShort(ClientSize.Height)
        End If
    End Sub

    ''' <summary>
    ''' Makes the progress window. Under Mono a message loop on a second thread takes the X
    ''' events that this window's thread waits for (scrolling a text box then hangs), so the
    ''' progress window is made on this window's thread once it is shown, and ProgressUIThread
    ''' ends then.
    ''' </summary>
    Protected Sub StartProgressUIThread()
        ProgressUIMayStart.WaitOne()
        Me.Invoke(New ParameterlessDelegate(Sub() ProgressForm = New forms.ProgressIndicatorForm(ProgressMonitor, Me)))
    End Sub
#End Region

#Region " Navigation history and undo "
    ''' <summary>
    ''' Records the current UI state (tree and list selection) as CurrentUiState for the given
    ''' context.
    ''' </summary>
    Public Sub RecordUIState(ByVal context As UIContextEnum)
        If NavigationHistory1 Is Nothing OrElse Not Manager.FullStructureUiPresent Then Return
        ' While the history is off (rows selected by the program) nothing is recorded.
        If NavigationHistoryDisabled Then Return

        Dim state As New UIStateInfo
        state.Focus = context
        Dim tree As StructureControl = Manager.ActiveStructureControl
        state.TreeActiveNode = CStr(tree.CurNodeID(False))
        For Each nodeID As Integer In tree.GetSelectedNodes(False, False, True)
            state.TreeSelectedNodes.Add(CStr(nodeID))
        Next
        Dim list As DbListControl = TryCast(ActiveListControl, DbListControl)
        If list IsNot Nothing Then
            list.GetUIState(state)
            state.ListControl = list
        End If

        ' Back goes to the states before; a new state (not one restored) drops those of Forward.
        If Not restoringUiState AndAlso Not state.Equals(CurrentUiState) Then
            NavigationHistory1.Push(state)
            NavigationHistory2.Clear()
        ElseIf NavigationHistory1.Count > 0 AndAlso state.Equals(NavigationHistory1.Peek()) Then
            ' The same place with another selection: the history keeps the newest selection.
            NavigationHistory1.Pop()
            NavigationHistory1.Push(state)
        End If
        CurrentUiState = state
        SetNavigationHistoryState()
    End Sub

    ''' <summary>
    ''' Selects again what the UI state holds (tree node, list rows).
    ''' </summary>
    Public Sub RestoreUIState(ByVal state As UIStateInfo)
        If state Is Nothing OrElse Not Manager.FullStructureUiPresent Then Return
        restoringUiState = True
        Try
            Dim tree As StructureControl = Manager.ActiveStructureControl
            If Not String.IsNullOrEmpty(state.TreeActiveNode) AndAlso state.TreeActiveNode <> "0" Then
                tree.SelectNode(state.TreeActiveNode, False, True, Nothing)
            End If
            Dim list As DbListControl = TryCast(state.ListControl, DbListControl)
            If list IsNot Nothing Then list.SetUIState(state)

            If state.Focus = UIContextEnum.List AndAlso list IsNot Nothing Then
                list.Focus()
            ElseIf state.Focus = UIContextEnum.Structure Then
                tree.Focus()
            End If
            CurrentUiState = state
        Finally
            restoringUiState = False
        End Try
    End Sub

    ''' <summary>
    ''' Back (forward: Forward): moves a state between NavigationHistory1 and NavigationHistory2
    ''' and restores it.
    ''' </summary>
    Public Sub DoNavigationHistory(ByVal forward As Boolean)
        If NavigationHistory1 Is Nothing Then Return
        ' The top of NavigationHistory1 is the state shown now.
        If forward Then
            If NavigationHistory2.Count = 0 Then Return
            NavigationHistory1.Push(NavigationHistory2.Pop())
        Else
            If NavigationHistory1.Count < 2 Then Return
            NavigationHistory2.Push(NavigationHistory1.Pop())
        End If
        RestoreUIState(NavigationHistory1.Peek())
        SetNavigationHistoryState()
    End Sub

    ''' <summary>
    ''' Enables Back and Forward by the navigation history.
    ''' </summary>
    Protected Sub SetNavigationHistoryState()
        Manager.Menus.EnableTools(EnableReasonEnum.reNavigationBack, NavigationHistory1 IsNot Nothing AndAlso NavigationHistory1.Count > 1)
        Manager.Menus.EnableTools(EnableReasonEnum.reNavigationForward, NavigationHistory2 IsNot Nothing AndAlso NavigationHistory2.Count > 0)
    End Sub

    ''' <summary>
    ''' Enables the tree's undo and redo tools, with the name of the action in their captions.
    ''' </summary>
    Public Sub AdaptUndoUI()
        Dim db As elvobex.manager.db.DbMain = Manager.db
        Dim undoList As List(Of elvobex.manager.db.UndoListObject) = If(db Is Nothing, Nothing, db.UndoList)
        Dim redoList As List(Of elvobex.manager.db.UndoListObject) = If(db Is Nothing, Nothing, db.RedoList)
        AdaptUndoTool("ID_TreeUndo", "EditTreeUndo", EnableReasonEnum.reStructureUndoAvailable, undoList)
        AdaptUndoTool("ID_TreeRedo", "EditTreeRedo", EnableReasonEnum.reStructureRedoAvailable, redoList)
    End Sub

    ''' <summary>
    ''' Enables the undo or redo tool by its list, and names the action it would take back.
    ''' </summary>
    Protected Sub AdaptUndoTool(ByVal key As String, ByVal captionId As String, ByVal reason As EnableReasonEnum, ByVal actions As List(Of elvobex.manager.db.UndoListObject))
        Dim available As Boolean = actions IsNot Nothing AndAlso actions.Count > 0
        Manager.Menus.EnableTools(reason, available)
        Dim caption As String = languages.Languages.GetString(captionId)
        ' The newest action is the last of the list.
        If available Then caption &= ": " & actions(actions.Count - 1).ToString()
        Manager.Menus.ToolSetCaption(key, caption)
    End Sub
#End Region

#Region " Recent documents and messages "
    ''' <summary>
    ''' Shows the current document of the ID_RecentDocs combo (its icon and text) and makes the
    ''' chosen entry AttachUi's current document.
    ''' </summary>
    Public Sub UpdateRecentDocToolAppearance(ByVal combo As ComboBoxTool)
        Dim image As Object = Nothing
        If combo.SelectedIndex >= 0 Then image = combo.ValueList.ValueListItems(combo.SelectedIndex).Appearance.Image
        combo.SharedProps.AppearancesSmall.Appearance.Image = image
        combo.SharedProps.ToolTipText = combo.Text

        ' Typed text is no document; a chosen one becomes the current document.
        Dim di As DocInfoManager = TryCast(combo.Value, DocInfoManager)
        If di IsNot Nothing AndAlso di IsNot AttachUi.CurrentDoc Then AttachUi.CurrentDoc = di
    End Sub

    ''' <summary>
    ''' A message box owned by this window.
    ''' </summary>
    Public Function MsgBox2(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = Nothing) As MsgBoxResult
        Return AppServices.MsgBox2(Me, prompt, buttons, title)
    End Function
#End Region

End Class
