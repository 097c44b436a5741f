''' <summary>The driver's view of the detail pane's notes editor.</summary>
Partial Public Class ProgramDriver
    ''' <summary>The notes that the detail pane's editor holds, as it hands them on to be saved.</summary>
    Public Function EditorNotes() As String
        Return OnWindowThread(Function() Manager.Form.DetailControl.EditorManager.GetContent())
    End Function

    ''' <summary>
    ''' Puts notes into the detail pane's editor as typing would, with the change notice the
    ''' browser's engine (none under Mono) gives the editor.
    ''' </summary>
    Public Sub TypeNotes(ByVal notes As String)
        OnWindowThread(Function()
                           Dim editor As HTMLEditor = Manager.Form.DetailControl.Editor
                           Dim inside As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                           GetType(HTMLEditor).GetProperty("BodyHtml", inside).SetValue(editor, notes)
                           GetType(HTMLEditor).GetMethod("OnTextChanged", inside, Nothing, {GetType(Boolean).MakeByRefType()}, Nothing).Invoke(editor, {False})
                           Return True
                       End Function)
    End Sub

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

    ''' <summary>
    ''' Runs Format > Style (ID_Font) and in its dialog picks the alignment (a name of TextAlignEnum)
    ''' and clicks OK.
    ''' </summary>
    Public Sub ChooseNotesStyle(ByVal alignment As String)
        Dim command As IAsyncResult = Manager.Form.BeginInvoke(New Action(Sub() Manager.Menus.DoCommand("ID_Font", True)))
        Dim dialog As Form = Nothing
        Dim until As Date = Date.Now + Timeout
        While dialog Is Nothing AndAlso Date.Now < until
            Threading.Thread.Sleep(200)
            dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "frmStyleDialog" AndAlso f.Visible)
        End While
        If dialog Is Nothing Then Throw New TimeoutException("frmStyleDialog was not shown; open windows: " & String.Join(", ", OpenWindows()))
        OnWindowThread(Function()
                           dialog.Controls.OfType(Of ComboBox).First().SelectedItem = alignment
                           CType(dialog.AcceptButton, Button).PerformClick()
                           Return True
                       End Function)
        If Not command.AsyncWaitHandle.WaitOne(Timeout) Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        Manager.Form.EndInvoke(command)
    End Sub

    ''' <summary>The structure's stylesheet of the notes.</summary>
    Public Function NotesStyle() As String
        Return OnWindowThread(Function() Manager.db.Properties.CSS)
    End Function
End Class
