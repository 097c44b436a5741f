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
        OnWindowThread(Function() RaiseDrop(data, path))
    End Sub

    ''' <summary>
    ''' Drags the node at source onto the node at target: the tree makes its drag data as its drag
    ''' start does (the drop's grace period left out), and gets the drag events at the target with
    ''' it, as a drop does (Mono's drag loop waits for the pointer, which Xvfb does not move).
    ''' </summary>
    Public Sub DragNode(ByVal source As String(), ByVal target As String())
        OnWindowThread(Function()
                           Dim tree = Manager.ActiveStructureControl
                           tree.TreeView.ActiveNode = NodeAt(source)
                           Dim ids As NodeIdList = tree.GetSelectedNodes(False, True, False)
                           AppMain.Hub.SetActiveDragSource(Manager)
                           Try
                               Return RaiseDrop(Manager.StructureOperations.SetCutData(ids, True, Manager.DocOperations.DocFolder, UIContextEnum.Structure), target)
                           Finally
                               AppMain.Hub.SetActiveDragSource(Nothing)
                           End Try
                       End Function)
    End Sub

    Private Function RaiseDrop(ByVal data As IDataObject, ByVal path As String()) As Boolean
        Dim tree As TreeView = Manager.ActiveStructureControl.TreeView
        Dim bounds As Rectangle = Shown(tree, NodeAt(path)).Bounds
        Dim point As Point = tree.PointToScreen(New Point(bounds.X + 2, bounds.Y + bounds.Height \ 2))
        Dim e As New DragEventArgs(data, 0, point.X, point.Y, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link, DragDropEffects.None)
        For Each handler As String In {"OnDragEnter", "OnDragOver", "OnDragDrop"}
            Raise(tree, handler, e)
        Next
        Return True
    End Function

    ''' <summary>Raises a control's event as its own input does (through its protected On... method).</summary>
    Private Sub Raise(ByVal target As Control, ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ''' <summary>The tree's own node that shows the node.</summary>
    Private Function Shown(ByVal tree As TreeView, ByVal node As Object) As TreeNode
        Return AllTreeNodes(tree.Nodes).First(Function(n) n.Tag Is node)
    End Function

    Private Function AllTreeNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(AllTreeNodes(n.Nodes)))
    End Function
End Class
