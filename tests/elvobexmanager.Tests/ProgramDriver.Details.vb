''' <summary>The driver's view of the detail pane's notes editor.</summary>
Partial Public Class ProgramDriver
    ''' <summary>Stores HTML notes in the item of the node at path through the structure's own records.</summary>
    Public Sub StoreNotes(ByVal notes As String, ByVal ParamArray path As String())
        OnWindowThread(Function()
                           Dim rec = Manager.db.TreeModel.FetchItemForNode(CInt(NodeAt(path).Key), GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.UI)
                           rec.TryLock(GlobalDeclarations.ReadWriteEnum.Write, False)
                           rec.Note = notes
                           rec.TextFormat = GlobalDeclarations.TextFormatEnum.Html
                           rec.Update()
                           rec.Cursor.Close()
                           Return True
                       End Function)
    End Sub

    ''' <summary>The notes that the detail pane's editor holds, as it hands them on to be saved.</summary>
    Public Function EditorNotes() As String
        Return OnWindowThread(Function() Manager.Form.DetailControl.EditorManager.GetContent())
    End Function

    ''' <summary>
    ''' Runs the detail pane's Find (ID_TextFind), searches its window for text and closes it; the
    ''' captions of the message boxes the search showed.
    ''' </summary>
    Public Function FindInNotes(ByVal text As String) As String()
        DoCommand("ID_TextFind")
        Dim before As Integer = Messages().Length
        OnWindowThread(Function()
                           Dim window As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType().Name = "frmSearch")
                           window.Controls.OfType(Of TextBox).First().Text = text
                           CType(window.AcceptButton, Button).PerformClick()
                           window.Close()
                           Return True
                       End Function)
        Return Messages().Skip(before).ToArray()
    End Function
End Class
