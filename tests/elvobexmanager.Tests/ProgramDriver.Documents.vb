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
End Class
