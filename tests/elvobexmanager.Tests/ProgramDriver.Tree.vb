''' <summary>The driver's view of the tree's current node, node categories and the list pane.</summary>
Partial Public Class ProgramDriver
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal revertTo As Integer, ByVal time As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer

    ''' <summary>
    ''' Gives the program's window the input focus, as a window manager does on a click (Xvfb runs
    ''' none): Mono makes it the active form then, which the commands that ask where the focus is
    ''' (Rename) need.
    ''' </summary>
    Public Sub ActivateWindow()
        Dim window As IntPtr = OnWindowThread(Function() Manager.Form.Handle)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        XSetInputFocus(display, window, 2, IntPtr.Zero)
        XCloseDisplay(display)
        Dim until As Date = Date.Now + Timeout
        While Not OnWindowThread(Function() Form.ActiveForm Is Manager.Form) AndAlso Date.Now < until
            Threading.Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>Clicks the tool of that key; a state button (the View menu's tabs) turns its check, as a click does.</summary>
    Public Sub ClickTool(ByVal key As String)
        Dim turned As Boolean = OnWindowThread(Function()
                                                   Dim tool = TryCast(Manager.Form.ToolBars.Tools(key), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                                                   If tool IsNot Nothing Then tool.Checked = Not tool.Checked
                                                   Return tool IsNot Nothing
                                               End Function)
        If Not turned Then DoCommand(key)
    End Sub
    ''' <summary>The text of the tree's active node.</summary>
    Public Function ActiveNodeText() As String
        Return OnWindowThread(Function() Manager.ActiveStructureControl.TreeView.ActiveNode.Text)
    End Function

    ''' <summary>Adds the node at path to the tree's selection, as a Ctrl+click on it does.</summary>
    Public Sub AddToSelection(ByVal ParamArray path As String())
        OnWindowThread(Function()
                           NodeAt(path).Selected = True
                           Return True
                       End Function)
    End Sub

    ''' <summary>Chooses the item of that caption in the menu of that key, as a click on it does.</summary>
    Public Sub ChooseInMenu(ByVal menuKey As String, ByVal caption As String)
        DoCommand(OnWindowThread(Function() CType(Manager.Form.ToolBars.Tools(menuKey), Infragistics.Win.UltraWinToolbars.PopupMenuTool).Tools.Cast(Of Infragistics.Win.UltraWinToolbars.ToolBase).First(Function(t) t.CaptionResolved = caption).Key))
    End Sub

    ''' <summary>The id of the category stored in the item of the node at path (0 for none).</summary>
    Public Function NodeCategory(ByVal ParamArray path As String()) As Short
        Return OnWindowThread(Function()
                                  Dim nodeID As Integer = CInt(NodeAt(path).Key)
                                  Dim rec = Manager.db.TreeModel.FetchItemForNode(nodeID, GlobalDeclarations.DataFeaturesEnum.OnlyImage, GlobalDeclarations.CursorType.ReadOnly)
                                  rec.TryLock(GlobalDeclarations.ReadWriteEnum.Read, False)
                                  Dim icon As ImageUnion = rec.Icon
                                  rec.ReadOnlyUnlock()
                                  rec.Cursor.Close()
                                  Return If(icon Is Nothing OrElse icon.IsEmpty(), 0S, icon.ImageId)
                              End Function)
    End Function

    ''' <summary>Whether the list pane is shown.</summary>
    Public Function IsListShown() As Boolean
        Return OnWindowThread(Function() Manager.Form.ShowList)
    End Function

    ''' <summary>The keys of the list tabs shown, in their order.</summary>
    Public Function ShownListTabs() As String()
        Return OnWindowThread(Function()
                                  Dim tabs = Manager.Form.ListTabControl.ListTab
                                  Return tabs.Tabs.Cast(Of Infragistics.Win.UltraWinTabControl.UltraTab).Where(Function(t) tabs.TabPages.Contains(t.TabPage)).Select(Function(t) t.Key).ToArray()
                              End Function)
    End Function
End Class
