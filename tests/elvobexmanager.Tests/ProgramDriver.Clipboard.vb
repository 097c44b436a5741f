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

    ''' <summary>The texts of the tree's active node and its parents, from the top node down.</summary>
    Public Function ActiveNodePath() As String()
        Return OnWindowThread(Function()
                                  Dim path As New List(Of String)
                                  Dim node = Manager.ActiveStructureControl.TreeView.ActiveNode
                                  While node IsNot Nothing
                                      path.Insert(0, node.Text)
                                      node = node.Parent
                                  End While
                                  Return path.ToArray()
                              End Function)
    End Function

    ''' <summary>
    ''' Drops the files on the node at path, as a drop from a file manager does: the tree gets
    ''' DragEnter, DragOver and DragDrop at the node's point, with the files as FileDrop.
    ''' </summary>
    Public Sub DropFiles(ByVal files As String(), ByVal ParamArray path As String())
        DropOnNode(New DataObject(DataFormats.FileDrop, files), path)
    End Sub

    ''' <summary>Drops the files on the active list, as a drop from a file manager does.</summary>
    Public Sub DropFilesOnList(ByVal files As String())
        OnWindowThread(Function() RaiseDrop(New DataObject(DataFormats.FileDrop, files), ListGrid()))
    End Sub

    Private Function ListGrid() As Control
        Return Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First()
    End Function

    Private Sub DropOnNode(ByVal data As IDataObject, ByVal path As String())
        OnWindowThread(Function() RaiseDrop(data, path))
    End Sub

    ''' <summary>
    ''' Drags the node at source onto the node at target: the left button is pressed on the source,
    ''' the tree makes its drag data as its drag start does (the drop's grace period left out), and
    ''' gets the drag events at the target with it, as a drop does (Mono's drag loop waits for the
    ''' pointer, which Xvfb does not move);
    ''' ontoTheList: the target node is selected and the drop goes onto the list that shows it.
    ''' </summary>
    Public Sub DragNode(ByVal source As String(), ByVal target As String(), Optional ByVal ontoTheList As Boolean = False)
        OnWindowThread(Function()
                           Dim tree = Manager.ActiveStructureControl
                           Dim pressed As Rectangle = Shown(tree.TreeView, NodeAt(source)).Bounds
                           Raise(tree.TreeView, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, pressed.X + 2, pressed.Y + pressed.Height \ 2, 0))
                           Dim ids As NodeIdList = tree.GetSelectedNodes(False, True, False)
                           AppMain.Hub.SetActiveDragSource(Manager)
                           Try
                               Dim data As IDataObject = Manager.StructureOperations.SetCutData(ids, True, Manager.DocOperations.DocFolder, UIContextEnum.Structure)
                               If Not ontoTheList Then Return RaiseDrop(data, target)
                               tree.TreeView.ActiveNode = NodeAt(target)
                               Return RaiseDrop(data, ListGrid())
                           Finally
                               AppMain.Hub.SetActiveDragSource(Nothing)
                           End Try
                       End Function)
    End Sub

    Private Function RaiseDrop(ByVal data As IDataObject, ByVal path As String()) As Boolean
        Dim tree As TreeView = Manager.ActiveStructureControl.TreeView
        Dim bounds As Rectangle = Shown(tree, NodeAt(path)).Bounds
        Return RaiseDrop(data, tree, tree.PointToScreen(New Point(bounds.X + 2, bounds.Y + bounds.Height \ 2)))
    End Function

    ''' <summary>The drag events of a drop at the point (on the screen) of the control, or at its middle.</summary>
    Private Function RaiseDrop(ByVal data As IDataObject, ByVal target As Control, Optional ByVal point As Point? = Nothing) As Boolean
        Dim at As Point = If(point, target.PointToScreen(New Point(target.Width \ 2, target.Height \ 2)))
        Dim e As New DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link, DragDropEffects.None)
        For Each handler As String In {"OnDragEnter", "OnDragOver", "OnDragDrop"}
            Raise(target, handler, e)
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
