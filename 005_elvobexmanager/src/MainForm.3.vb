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
    ''' Starts the window's MainManager (which fires StartApp) and sets up the toolbars.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Manager.Start(True)
        InitToolbars()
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
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' The current document changed: selects it in the ID_RecentDocs combo
    ''' (UpdateRecentDocToolAppearance).
    ''' </summary>
    Private Sub AttachUi_UpdateRecentDocSelection() Handles AttachUi.UpdateRecentDocSelection
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' A command has run: records the UI state for Back (unless NavigationHistoryDisabled or
    ''' restoring), clears Forward, and updates the Back/Forward, undo and paste tools.
    ''' </summary>
    Private Sub Manager_UiCommandCompleted(ByVal isUndo As Boolean, ByVal context As UIContextEnum) Handles Manager.UiCommandCompleted
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the next (backwards: the previous) tab of the list tabs.
    ''' </summary>
    Public Sub SwitchTab(ByVal backwards As Boolean)
        Throw New NotImplementedException()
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
    ''' Runs the progress window on its own thread (ProgressUIThread), so that it shows while
    ''' this window is busy; EndProgressUIThread ends it.
    ''' </summary>
    Protected Sub StartProgressUIThread()
        ProgressForm = New forms.ProgressIndicatorForm(ProgressMonitor, Me)
        Application.Run(ProgressForm)
    End Sub
#End Region

#Region " Navigation history and undo "
    ''' <summary>
    ''' Records the current UI state (tree and list selection) as CurrentUiState for the given
    ''' context.
    ''' </summary>
    Public Sub RecordUIState(ByVal context As UIContextEnum)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Selects again what the UI state holds (tree node, list rows).
    ''' </summary>
    Public Sub RestoreUIState(ByVal state As UIStateInfo)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Back (forward: Forward): moves a state between NavigationHistory1 and NavigationHistory2
    ''' and restores it.
    ''' </summary>
    Public Sub DoNavigationHistory(ByVal forward As Boolean)
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " Recent documents and messages "
    ''' <summary>
    ''' Shows the current document of the ID_RecentDocs combo (its icon and text) and makes the
    ''' chosen entry AttachUi's current document.
    ''' </summary>
    Public Sub UpdateRecentDocToolAppearance(ByVal combo As ComboBoxTool)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' A message box owned by this window.
    ''' </summary>
    Public Function MsgBox2(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = Nothing) As MsgBoxResult
        Return AppServices.MsgBox2(Me, prompt, buttons, title)
    End Function
#End Region

End Class
