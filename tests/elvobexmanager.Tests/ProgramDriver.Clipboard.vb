''' <summary>The driver's view of nodes moved between places: a second window, drops.</summary>
Partial Public Class ProgramDriver
    ''' <summary>
    ''' Makes the other main window the active one, as a click into it does (without a window
    ''' manager no window is activated).
    ''' </summary>
    Public Sub SwitchWindow()
        OnWindowThread(Function()
                           Dim other As MainForm = Application.OpenForms.OfType(Of MainForm).First(Function(f) f.Manager IsNot Manager)
                           AppMain.Hub.ActiveMainManager = other.Manager
                           Return True
                       End Function)
    End Sub

    ''' <summary>Closes the active window, as its close box does; the other becomes the active one.</summary>
    Public Sub CloseWindow()
        OnWindowThread(Function()
                           Manager.Form.Close()
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' Drops the files on the node at path, as a drop from a file manager does: the tree gets
    ''' DragEnter, DragOver and DragDrop at the node's point, with the files as FileDrop.
    ''' </summary>
    Public Sub DropFiles(ByVal files As String(), ByVal ParamArray path As String())
        DropOnNode(New DataObject(DataFormats.FileDrop, files), path)
    End Sub

    Private Sub DropOnNode(ByVal data As IDataObject, ByVal path As String())
        OnWindowThread(Function()
                           Dim tree As TreeView = Manager.ActiveStructureControl.TreeView
                           Dim target As Object = NodeAt(path)
                           Dim shown As TreeNode = AllTreeNodes(tree.Nodes).First(Function(n) n.Tag Is target)
                           Dim point As Point = tree.PointToScreen(New Point(shown.Bounds.X + 2, shown.Bounds.Y + shown.Bounds.Height \ 2))
                           Dim e As New DragEventArgs(data, 0, point.X, point.Y, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link, DragDropEffects.None)
                           For Each handler As String In {"OnDragEnter", "OnDragOver", "OnDragDrop"}
                               GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tree, {e})
                           Next
                           Return True
                       End Function)
    End Sub

    Private Function AllTreeNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllTreeNodes(n.Nodes)))
    End Function
End Class
