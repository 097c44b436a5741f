''' <summary>The driver's view of structure files: the open file, windows, dialogs that ask for text.</summary>
Partial Public Class ProgramDriver
    ''' <summary>The file of the structure open in the active window.</summary>
    Public Function StructureFile() As String
        Return OnWindowThread(Function() Manager.db.DBFile)
    End Function

    ''' <summary>The structure ID of the structure open in the active window.</summary>
    Public Function StructureID() As String
        Return OnWindowThread(Function() Manager.db.GetProjectID())
    End Function

    ''' <summary>The caption of the active window.</summary>
    Public Function WindowCaption() As String
        Return OnWindowThread(Function() Manager.Form.Text)
    End Function

    ''' <summary>The caption of the tool of that key in the active window's menus.</summary>
    Public Function ToolCaption(ByVal key As String) As String
        Return OnWindowThread(Function() Manager.Form.ToolBars.Tools(key).SharedProps.Caption)
    End Function

    ''' <summary>The file open in each main window, in the order they were opened ("" for none).</summary>
    Public Function WindowFiles() As String()
        Return OnWindowThread(Function() Application.OpenForms.OfType(Of MainForm).Select(Function(f) If(f.Manager.IsProjectLoaded(), f.Manager.db.DBFile, "")).ToArray())
    End Function

    ''' <summary>The pane of the active window that has the focus: "tree", "list", "detail" or "".</summary>
    Public Function FocusedPane() As String
        Return OnWindowThread(Function()
                                  If Manager.ActiveStructureControl.ContainsFocus Then Return "tree"
                                  If Manager.Form.ActiveListControl IsNot Nothing AndAlso Manager.Form.ActiveListControl.ContainsFocus Then Return "list"
                                  If Manager.Form.DetailControl.ContainsFocus Then Return "detail"
                                  Return ""
                              End Function)
    End Function

    ''' <summary>
    ''' Sets the backup folder of the options (Nothing: none), and whether the open structure is
    ''' backed up on closing (its option "backup copy on exit").
    ''' </summary>
    Public Sub SetBackupFolder(ByVal folder As String, ByVal onClose As Boolean)
        OnWindowThread(Function()
                           GlobalDeclarations.Options.UseBackupFolder = folder IsNot Nothing
                           GlobalDeclarations.Options.BackupFolder = If(folder, "")
                           If Manager.IsProjectLoaded() Then Manager.ProjectOpts.AutoSave = onClose
                           Return True
                       End Function)
    End Sub

    ''' <summary>Closes every main window but the first (the program's own), as their close box does.</summary>
    Public Sub CloseOtherWindows()
        OnWindowThread(Function()
                           For Each other As MainForm In Application.OpenForms.OfType(Of MainForm).Skip(1).ToList()
                               other.Close()
                           Next
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' Runs the command of the tool key as a click does, answering each file dialog it shows with
    ''' the next of fileAnswers.
    ''' </summary>
    Public Sub DoCommandAnsweringFiles(ByVal key As String, ByVal ParamArray fileAnswers As String())
        Dim window As Form = Manager.Form
        Dim command As IAsyncResult = window.BeginInvoke(New Action(Sub() Manager.Menus.DoCommand(key, True)))
        For Each answer As String In fileAnswers
            myFileAnswer = answer
            Dim until As Date = Date.Now + Timeout
            While myFileAnswer IsNot Nothing AndAlso Date.Now < until
                Threading.Thread.Sleep(100)
            End While
        Next
        If Not command.AsyncWaitHandle.WaitOne(Timeout) Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        window.EndInvoke(command)
    End Sub

    ''' <summary>
    ''' Runs the command of the tool key (a file dialog answered with fileAnswer); each form of the
    ''' type (or the caption) formName that it shows in turn gets the next of texts typed into its
    ''' text boxes, in their order (Nothing leaves a box), and is accepted. The texts the first
    ''' form showed.
    ''' </summary>
    Public Function DoCommandFillingForms(ByVal key As String, ByVal formName As String, ByVal fileAnswer As String, ByVal ParamArray texts As String()()) As String()
        myFileAnswer = fileAnswer
        Dim window As Form = Manager.Form
        Dim command As IAsyncResult = window.BeginInvoke(New Action(Sub() Manager.Menus.DoCommand(key, True)))
        Dim shown As String() = Nothing
        Dim filled As Form = Nothing
        For Each boxTexts As String() In texts
            Dim dialog As Form = Nothing
            Dim until As Date = Date.Now + Timeout
            While dialog Is Nothing AndAlso Date.Now < until
                Threading.Thread.Sleep(200)
                dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) (f.GetType().Name = formName OrElse f.Text = formName) AndAlso f.Visible AndAlso f IsNot filled)
            End While
            If dialog Is Nothing Then Throw New TimeoutException(formName & " was not shown; open windows: " & String.Join(", ", OpenWindows()))
            Dim before As String() = OnWindowThread(
                Function()
                    Dim boxes = TextBoxes(dialog).ToList()
                    Dim current As String() = boxes.Select(Function(b) b.Text).ToArray()
                    For i As Integer = 0 To boxTexts.Length - 1
                        If boxTexts(i) IsNot Nothing Then boxes(i).Text = boxTexts(i)
                    Next
                    Dim accept As Button = If(TryCast(dialog.AcceptButton, Button), AllButtons(dialog).First(Function(b) b.Text = "OK"))
                    accept.PerformClick()
                    Return current
                End Function)
            If shown Is Nothing Then shown = before
            filled = dialog
        Next
        If Not command.AsyncWaitHandle.WaitOne(Timeout) Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        window.EndInvoke(command)
        Return shown
    End Function
End Class
