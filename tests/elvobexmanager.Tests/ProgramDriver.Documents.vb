''' <summary>The driver's view of documents on nodes.</summary>
Partial Public Class ProgramDriver
    ''' <summary>The path of the document attached to the record the detail pane shows ("" for none).</summary>
    Public Function CurrentDocPath() As String
        Return OnWindowThread(Function() Manager.Form.DetailControl.di.DocPath)
    End Function

    ''' <summary>Selects the first node of the active window's tree with this text, as a click on it does.</summary>
    Public Sub SelectTreeNode(ByVal text As String)
        OnWindowThread(Function()
                           Dim tree = Manager.ActiveStructureControl
                           tree.SelectNode(AllNodes(tree.TreeView.Nodes).First(Function(n) n.Text = text).Key, False, True, Nothing)
                           Return True
                       End Function)
    End Sub

    Private Function AllNodes(ByVal nodes As Infragistics.Win.UltraWinTree.TreeNodesCollection) As IEnumerable(Of Infragistics.Win.UltraWinTree.UltraTreeNode)
        Return nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).SelectMany(Function(n) {n}.Concat(AllNodes(n.Nodes)))
    End Function

    ''' <summary>
    ''' Runs the command of the tool key; the message boxes it shows are answered with the button
    ''' of that text (e.g. "Yes") where they have one.
    ''' </summary>
    Public Sub DoCommandAnswering(ByVal key As String, ByVal button As String, Optional ByVal fileAnswer As String = Nothing)
        myButtonAnswer = button
        Try
            DoCommand(key, fileAnswer)
        Finally
            myButtonAnswer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the command of the tool key (a file dialog answered with fileAnswer); the texts of the
    ''' program's error window that it showed, which is closed, or Nothing when none showed.
    ''' </summary>
    Public Function DoCommandShowingError(ByVal key As String, Optional ByVal fileAnswer As String = Nothing) As String
        myFileAnswer = fileAnswer
        Dim command As IAsyncResult = Manager.Form.BeginInvoke(New Action(Sub() Manager.Menus.DoCommand(key, True)))
        Dim texts As String = Nothing
        Dim until As Date = Date.Now + Timeout
        While Not command.IsCompleted AndAlso Date.Now < until
            If Application.OpenForms.OfType(Of ErrorDisplayForm).Any(Function(f) f.Visible) Then texts = CloseErrorWindow()
            Threading.Thread.Sleep(200)
        End While
        If Not command.IsCompleted Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        Manager.Form.EndInvoke(command)
        Return texts
    End Function

    ''' <summary>
    ''' Shows the list tab of the key (FileInbox, Explorer, History...) and chooses it, or chooses
    ''' the shown tab of that caption (a search tab); reread: its list is read anew first (a folder
    ''' list shows the files made since).
    ''' </summary>
    Public Sub ShowListTab(ByVal key As String, Optional ByVal reread As Boolean = False)
        OnWindowThread(Function()
                           If reread Then Manager.Form.ListTabControl.GetList(key).Requery()
                           Manager.Form.ListTabControl.DoShowTabTemp(key)
                           For Each tab As Infragistics.Win.UltraWinTabControl.UltraTab In Manager.Form.ListTabControl.ListTab.Tabs
                               If tab.Text = key Then Manager.Form.ListTabControl.ListTab.SelectedTab = tab
                           Next
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' The titles of the active list's rows once they hold title (folder and history lists are
    ''' read in the background), or as they are after 10 seconds.
    ''' </summary>
    Public Function ListRowsWith(ByVal title As String) As String()
        Dim until As Date = Date.Now.AddSeconds(10)
        Dim rows As String() = ListRows()
        While Not rows.Contains(title) AndAlso Date.Now < until
            Threading.Thread.Sleep(200)
            rows = ListRows()
        End While
        Return rows
    End Function

    ''' <summary>Selects the rows of the active list with these titles, as clicks with Ctrl do.</summary>
    Public Sub SelectListRows(ByVal ParamArray titles As String())
        ListRowsWith(titles.Last())
        OnWindowThread(Function()
                           Dim grid = Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First()
                           Dim rows = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Where(Function(r) titles.Contains(CStr(r.Cells("Title").Value))).ToList()
                           grid.ActiveRow = rows.First()
                           rows.ForEach(Sub(r) r.Selected = True)
                           Return True
                       End Function)
    End Sub

    ''' <summary>The export folder of the options, where exported documents go.</summary>
    Public Function ExportFolder() As String
        Return OnWindowThread(Function() Manager.DocOperations.ExportFolder)
    End Function

    ''' <summary>Makes folder the file inbox of the options and has the open structure use it, as the options dialog does.</summary>
    Public Sub UseFileInbox(ByVal folder As String)
        OnWindowThread(Function()
                           Options.FileInboxFolder = folder
                           Manager.ProjectOpts.UseFileInboxFolder = True
                           Manager.Form.ListTabControl.SetTabVisibilityFromOptions()
                           Return True
                       End Function)
    End Sub

    ''' <summary>The name of the open structure's auto folder, where archived documents go.</summary>
    Public Function AutoFolderName() As String
        Return OnWindowThread(Function() Manager.DocOperations.AutoFolderName)
    End Function

    ''' <summary>
    ''' In the attach box that is shown, checks the tree's nodes with these texts and clicks Link,
    ''' as a user does; the texts of its checked nodes.
    ''' </summary>
    Public Function LinkInAttachBox(ByVal ParamArray texts As String()) As String()
        Return OnWindowThread(Function()
                                  Dim box = Manager.AttachForm
                                  For Each node In AllNodes(box.StructureControl.TreeView.Nodes).Where(Function(n) texts.Contains(n.Text))
                                      node.CheckedState = CheckState.Checked
                                  Next
                                  Dim checkedTexts As String() = AllNodes(box.StructureControl.TreeView.Nodes).Where(Function(n) n.CheckedState = CheckState.Checked).Select(Function(n) n.Text).ToArray()
                                  box.LinkButton.PerformClick()
                                  Return checkedTexts
                              End Function)
    End Function

    ''' <summary>
    ''' Clicks the middle of the desktop hover button with the left mouse button; whether the
    ''' button was shown then.
    ''' </summary>
    Public Function ClickHoverButton() As Boolean
        Return OnWindowThread(Function()
                                  Dim button As Form = AppMain.Hub.HoverButton
                                  Dim middle As New MouseEventArgs(MouseButtons.Left, 1, button.ClientSize.Width \ 2, button.ClientSize.Height \ 2, 0)
                                  Dim shown As Boolean = button.Visible
                                  GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {middle})
                                  Return shown
                              End Function)
    End Function

    ''' <summary>Whether the attach box of the active window is shown.</summary>
    Public Function IsAttachBoxShown() As Boolean
        Return OnWindowThread(Function() Manager.AttachForm IsNot Nothing AndAlso Manager.AttachForm.Visible)
    End Function

    ''' <summary>The path of the current document of the recent-documents combo ("" for none).</summary>
    Public Function CurrentRecentDocPath() As String
        Return OnWindowThread(Function() If(Manager.Form.AttachUi.CurrentDoc Is Nothing, "", Manager.Form.AttachUi.CurrentDoc.DocPath))
    End Function

    ''' <summary>The titles of the rows in the groups of the active list (the document list groups its rows by document).</summary>
    Public Function GroupedListRows() As String()
        Return OnWindowThread(Function() Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First().Rows.OfType(Of Infragistics.Win.UltraWinGrid.UltraGridGroupByRow).SelectMany(Function(g) g.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)).Select(Function(r) CStr(r.Cells("Title").Value)).ToArray())
    End Function

    ''' <summary>
    ''' Moves the mouse over the tray icon of the active window's quick-attach panel; the texts of
    ''' the recent documents the panel then offers, or Nothing while it is not shown.
    ''' </summary>
    Public Function HoverOverQuickAttachIcon() As String()
        Return OnWindowThread(Function()
                                  Dim panel = Manager.HoverButtonForm
                                  RaiseTrayIconEvent(panel.NotifyIcon, "OnMouseMove", MouseButtons.None)
                                  If Not panel.Visible Then Return Nothing
                                  Return panel.RecentDocsCombo.Items.All.Cast(Of Infragistics.Win.ValueListItem).Select(Function(i) i.DisplayText).ToArray()
                              End Function)
    End Function

    ''' <summary>Clicks Create Reference in the active window's quick-attach panel.</summary>
    Public Sub ClickCreateReference()
        OnWindowThread(Function()
                           Manager.HoverButtonForm.CreateRefButton.PerformClick()
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' Chooses the item of that name in the desktop button's context menu (ShowInTaskbar_Item: the
    ''' tray icon instead of the button; HoverMode_Item: the button again); whether the tray icon
    ''' is shown then.
    ''' </summary>
    Public Function ChooseInDesktopButtonMenu(ByVal item As String) As Boolean
        Return OnWindowThread(Function()
                                  Dim button = AppMain.Hub.HoverButton
                                  Dim raiser As Reflection.MethodInfo = GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                  raiser.Invoke(button.ContextMenu, {New ToolStripItemClickedEventArgs(button.ContextMenu.Items(item))})
                                  Return button.NotifyIcon.Visible
                              End Function)
    End Function

    ''' <summary>Clicks the desktop button's tray icon with the left mouse button; whether the icon was shown then.</summary>
    Public Function ClickTrayIcon() As Boolean
        Return OnWindowThread(Function()
                                  Dim icon As NotifyIcon = AppMain.Hub.HoverButton.NotifyIcon
                                  Dim shown As Boolean = icon.Visible
                                  RaiseTrayIconEvent(icon, "OnMouseClick", MouseButtons.Left)
                                  Return shown
                              End Function)
    End Function

    ''' <summary>Raises a mouse event of a tray icon as the desktop's tray does.</summary>
    Private Shared Sub RaiseTrayIconEvent(ByVal icon As NotifyIcon, ByVal raiser As String, ByVal button As MouseButtons)
        GetType(NotifyIcon).GetMethod(raiser, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(icon, {New MouseEventArgs(button, 1, 0, 0, 0)})
    End Sub

    ''' <summary>The texts of the main window's recent-documents combo, newest first.</summary>
    Public Function RecentDocs() As String()
        Return OnWindowThread(Function() RecentDocsCombo().ValueList.ValueListItems.All.Cast(Of Infragistics.Win.ValueListItem).Select(Function(i) i.DisplayText).ToArray())
    End Function

    ''' <summary>Chooses the first entry of the recent-documents combo whose text holds text, as a pick in its list does.</summary>
    Public Sub ChooseRecentDoc(ByVal text As String)
        OnWindowThread(Function()
                           Dim combo = RecentDocsCombo()
                           combo.SelectedIndex = Array.FindIndex(combo.ValueList.ValueListItems.All, Function(i) CType(i, Infragistics.Win.ValueListItem).DisplayText.Contains(text))
                           Return True
                       End Function)
    End Sub

    Private Function RecentDocsCombo() As Infragistics.Win.UltraWinToolbars.ComboBoxTool
        Return CType(Manager.Form.ToolBars.Tools("ID_RecentDocs"), Infragistics.Win.UltraWinToolbars.ComboBoxTool)
    End Function

    ''' <summary>
    ''' Renames the selected row of the active list as a user does: the list has the focus,
    ''' ID_RenameDoc, newName typed into the box that asks for it, then OK.
    ''' </summary>
    Public Sub RenameInList(ByVal newName As String)
        Dim window As Form = Manager.Form
        Dim command As IAsyncResult = window.BeginInvoke(New Action(
            Sub()
                window.Activate()
                Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First().Focus()
                Manager.Menus.DoCommand("ID_RenameDoc", True)
            End Sub))
        Dim box As Form = Nothing
        Dim until As Date = Date.Now + Timeout
        While box Is Nothing AndAlso Date.Now < until AndAlso Not command.IsCompleted
            Threading.Thread.Sleep(200)
            box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType() Is GetType(Form) AndAlso f.Visible AndAlso TextBoxes(f).Any())
        End While
        If box IsNot Nothing Then
            OnWindowThread(Function()
                               TextBoxes(box).First().Text = newName
                               AllButtons(box).First(Function(b) b.Text = "OK").PerformClick()
                               Return True
                           End Function)
        End If
        If Not command.AsyncWaitHandle.WaitOne(Timeout) Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        window.EndInvoke(command)
    End Sub

    ''' <summary>Moves the selected files of the explorer list into folder, chosen in Mono's folder dialog (ID_MoveDoc).</summary>
    Public Sub MoveInList(ByVal folder As String)
        DoCommandAnswering("ID_MoveDoc", "DialogForm",
            Sub(f)
                Dim owner As Reflection.FieldInfo = f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                CType(owner.GetValue(f), FolderBrowserDialog).SelectedPath = folder
                f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
            End Sub)
    End Sub
End Class
