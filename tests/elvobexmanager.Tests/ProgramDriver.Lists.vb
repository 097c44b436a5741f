''' <summary>The driver's hand on the list pane's rows and on the export of branches.</summary>
Partial Public Class ProgramDriver
    ''' <summary>
    ''' Clicks the row of the active list at that index (in the order of ListRows), as a user does:
    ''' the list takes the focus, and its grid gets the mouse down and up on the row's title.
    ''' </summary>
    Public Sub ClickListRow(ByVal index As Integer)
        OnWindowThread(Function()
                           Dim grid As DataGridView = Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First()
                           Dim title As DataGridViewColumn = grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) TypeOf c.Tag Is Infragistics.Win.UltraWinGrid.UltraGridColumn AndAlso CType(c.Tag, Infragistics.Win.UltraWinGrid.UltraGridColumn).Key = "Title")
                           Dim bounds As Rectangle = grid.GetCellDisplayRectangle(title.Index, index, False)
                           Dim e As New MouseEventArgs(MouseButtons.Left, 1, bounds.X + 2, bounds.Y + bounds.Height \ 2, 0)
                           grid.Focus()
                           For Each handler As String In {"OnMouseDown", "OnMouseUp", "OnClick", "OnMouseClick"}
                               Raise(grid, handler, e)
                           Next
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' Opens the editor of the active list's current cell as F2 does, types text into it and leaves
    ''' the edit with Escape, the key going to the editor as a key press does.
    ''' </summary>
    Public Sub TypeInCellAndEscape(ByVal text As String)
        OnWindowThread(Function()
                           Dim grid As DataGridView = Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First()
                           grid.BeginEdit(True)
                           grid.EditingControl.Text = text
                           Return grid.EditingControl.PreProcessMessage(Message.Create(grid.EditingControl.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero))
                       End Function)
    End Sub

    ''' <summary>Presses the key in the program's window, which sees every key first (KeyPreview).</summary>
    Public Sub PressKey(ByVal key As Keys)
        OnWindowThread(Function()
                           Raise(Manager.Form, "OnKeyDown", New KeyEventArgs(key))
                           Return True
                       End Function)
    End Sub

    ''' <summary>Presses the close button of the list tab whose caption holds text, as a click on it does.</summary>
    Public Sub CloseListTab(ByVal text As String)
        OnWindowThread(Function()
                           Dim tabs As TabControl = Manager.Form.ListTabControl.ListTab
                           Dim bounds As Rectangle = tabs.GetTabRect(tabs.TabPages.IndexOf(tabs.TabPages.Cast(Of TabPage).First(Function(p) p.Text.Contains(text))))
                           Raise(tabs, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, bounds.Right - 5, bounds.Y + bounds.Height \ 2, 0))
                           Return True
                       End Function)
    End Sub

    ''' <summary>The captions of the list tabs shown, in their order.</summary>
    Public Function ListTabs() As String()
        Return OnWindowThread(Function() Manager.Form.ListTabControl.ListTab.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())
    End Function

    ''' <summary>Whether the toolbar of that key is shown (a list shows its own while it is the active one).</summary>
    Public Function IsToolbarShown(ByVal key As String) As Boolean
        Return OnWindowThread(Function() Manager.Form.ToolBars.Toolbars(key).Visible)
    End Function

    ''' <summary>Whether the tool of that key is enabled, as its menu entries and buttons show it.</summary>
    Public Function IsEnabled(ByVal key As String) As Boolean
        Return OnWindowThread(Function() Manager.Menus.IsEnabled(key))
    End Function

    ''' <summary>
    ''' Tree > Export branches: the selected branches into a new structure file (its file dialog
    ''' answered with filePath); the closing dialog is left with "keep the branches".
    ''' </summary>
    Public Sub ExportBranches(ByVal filePath As String)
        myFileAnswer = filePath
        DoCommandInDialog("ID_NodeExport", "ExportBranchFinalizeForm", "NoAction", "Checked", True, "OkButton")
    End Sub
End Class
