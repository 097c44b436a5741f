Imports System.IO
Imports System.Threading

''' <summary>
''' Runs the program as its start does (AppMain.Main, through AppDomain.ExecuteAssemblyByName, so that it
''' finds its own folder and Template.nf4), in an application domain of its own, and drives it from
''' the test: it answers message boxes with their first button and file dialogs with the path a
''' test gives, and runs commands on the window's thread as the toolbars do.
''' </summary>
Partial Public Class ProgramDriver
    Inherits MarshalByRefObject
    Implements IDisposable

    Private Const ProgramLicenceKey As String = "Software\Elvobex\Manager\4.0\License"
    Private Shared ReadOnly Timeout As TimeSpan = TimeSpan.FromMinutes(3)

    Private myThread As Thread
    Private myFileAnswer As String
    Private myButtonAnswer As String
    Private ReadOnly myMessages As New List(Of String)

    ''' <summary>
    ''' Stores the free Basic licence, or the 30-day evaluation (evaluation), as the licence
    ''' assistant does, then starts the program.
    ''' </summary>
    Public Shared Function StartWithLicence(ByVal evaluation As Boolean) As ProgramDriver
        languages.Initialize()
        Dim chosen As New LicenseData With {.LicenseID = ""}
        Dim helper As New LicensingHelper
        If evaluation Then helper.CreateEvaluationLicense(chosen) Else helper.CreateBasicLicense(chosen)
        helper.StoreLicense(chosen, False, Nothing)

        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .ConfigurationFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "elvobexmanager.exe.config")}
        Dim domain As AppDomain = AppDomain.CreateDomain("elvobexmanager", Nothing, setup)
        Dim inside = CType(domain.CreateInstanceAndUnwrap(GetType(ProgramDriver).Assembly.FullName, GetType(ProgramDriver).FullName), ProgramDriver)
        inside.Run()
        Return inside
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>Inside the program's domain: runs AppMain.Main on a thread of its own.</summary>
    Private Sub Run()
        myThread = New Thread(
            Sub()
                Dim answering As New System.Windows.Forms.Timer With {.Interval = 200}
                AddHandler answering.Tick, AddressOf AnswerDialogs
                answering.Start()
                AppDomain.CurrentDomain.ExecuteAssemblyByName(GetType(MainManager).Assembly.FullName, New String() {})
            End Sub)
        myThread.SetApartmentState(ApartmentState.STA)
        myThread.IsBackground = True
        myThread.Start()
    End Sub

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        ' A box is listed twice while it is shown, and has its buttons only once it is laid out.
        For Each f As Form In Application.OpenForms.Cast(Of Form).Distinct().ToList()
            Dim buttons = AllButtons(f)
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso buttons.Any() Then
                SyncLock myMessages
                    myMessages.Add(f.Text)
                End SyncLock
                ' On the box's own thread: a box a COM client's thread shows has a message loop of its own.
                f.Invoke(New Action(AddressOf If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = myButtonAnswer), buttons.Last()).PerformClick))
            ElseIf f.GetType().Name = "DialogForm" AndAlso f.Visible AndAlso myFileAnswer IsNot Nothing Then
                f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = myFileAnswer
                myFileAnswer = Nothing
                f.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
            End If
        Next
    End Sub

    Private ReadOnly Property Manager As MainManager
        Get
            Return AppMain.Hub.ActiveMainManager
        End Get
    End Property

    ''' <summary>
    ''' Waits until the program's window is shown and started; its caption, or Nothing after the
    ''' time out. AppMain is first touched here, once the program has made it on its own thread.
    ''' </summary>
    Public Function WaitForMainWindow() As String
        Dim until As Date = Date.Now + Timeout
        While Date.Now < until
            Dim shown As MainForm = Application.OpenForms.OfType(Of MainForm).FirstOrDefault(Function(f) f.Visible)
            If shown IsNot Nothing AndAlso shown.Manager.StartupComplete Then
                OnWindowThread(Function() StopLeakCheck())
                Return OnWindowThread(Function() shown.Text)
            End If
            Thread.Sleep(200)
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes out the debug build's leak check (GarbageCollectionTracker, on each idle of the window's
    ''' thread): it waits for the finalizers, and under Mono that wait can deadlock when the idle is
    ''' raised in a modal dialog's loop.
    ''' </summary>
    Private Function StopLeakCheck() As Boolean
        Dim check As Reflection.MethodInfo = GetType(GarbageCollectionTracker).GetMethod("Idle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        RemoveHandler Application.Idle, CType([Delegate].CreateDelegate(GetType(EventHandler), check), EventHandler)
        Return True
    End Function

    ''' <summary>The captions of the message boxes answered so far.</summary>
    Public Function Messages() As String()
        SyncLock myMessages
            Return myMessages.ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs the command of the tool key as a click on the tool does; a file dialog that it shows
    ''' is answered with fileAnswer. A structure that it opens has its recent documents read in
    ''' the background, which a user's next click comes after: a document opened while they are
    ''' read is not kept in them. The click also comes after an open that DDE or COM started, which
    ''' holds the commands: a command given meanwhile would wait in the queue for the next one.
    ''' </summary>
    Public Sub DoCommand(ByVal key As String, Optional ByVal fileAnswer As String = Nothing)
        Dim opened As Date = Date.Now + Timeout
        While OnWindowThread(Function() Manager.Menus.Lock.Active) AndAlso Date.Now < opened
            Thread.Sleep(100)
        End While
        myFileAnswer = fileAnswer
        OnWindowThread(Function()
                           Manager.Menus.DoCommand(key, True)
                           Return True
                       End Function)
        Dim until As Date = Date.Now.AddSeconds(10)
        While Manager IsNot Nothing AndAlso OnWindowThread(Function() Manager.DocOperations.DocListManager.CommonHistoryListAsyncWaiting) AndAlso Date.Now < until
            Threading.Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' Runs the command of the tool key; in the dialog of the type dialogType that it shows, sets
    ''' the property of the named control to value (unless value is Nothing) and clicks the named
    ''' button. The property's value as the dialog showed it.
    ''' </summary>
    Public Function DoCommandInDialog(ByVal key As String, ByVal dialogType As String, ByVal controlName As String, ByVal propertyName As String,
                                      ByVal value As Object, ByVal buttonName As String) As Object
        Dim window As Form = Manager.Form
        Dim command As IAsyncResult = window.BeginInvoke(New Action(Sub() Manager.Menus.DoCommand(key, True)))
        Dim dialog As Form = Nothing
        Dim until As Date = Date.Now + Timeout
        While dialog Is Nothing AndAlso Date.Now < until
            Thread.Sleep(200)
            dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = dialogType AndAlso f.Visible)
        End While
        If dialog Is Nothing Then Throw New TimeoutException(dialogType & " was not shown; open windows: " & String.Join(", ", OpenWindows()))
        Dim shown As Object = OnWindowThread(Function()
                                                 Dim target As Control = dialog.Controls.Find(controlName, True).First()
                                                 Dim before As Object = CallByName(target, propertyName, CallType.Get)
                                                 If value IsNot Nothing Then CallByName(target, propertyName, CallType.Let, value)
                                                 CType(dialog.Controls.Find(buttonName, True).First(), Button).PerformClick()
                                                 Return before
                                             End Function)
        If Not command.AsyncWaitHandle.WaitOne(Timeout) Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        window.EndInvoke(command)
        Return shown
    End Function

    ''' <summary>
    ''' Hands a second start's arguments to the running program, as its launchnew command does;
    ''' whether a window came of it.
    ''' </summary>
    Public Function StartNewWindow(ByVal args() As String) As Boolean
        Return OnWindowThread(Function() AppMain.Hub.StartNewWindow(args) IsNot Nothing)
    End Function

    ''' <summary>
    ''' An option as a new start of the program reads it: the policies and the options file read anew.
    ''' </summary>
    Public Function OptionAfterRestart(ByVal name As String) As Object
        Dim restarted As New AppOptions(New PoliciesClass().OptionOverride)
        restarted.ReadOptions()
        Return GetType(AppOptions).GetField(name).GetValue(restarted)
    End Function

    ''' <summary>The type of the program licence as the program loads it.</summary>
    Public Function ProgramLicenceType() As LicensingHelpModule.LicenseType
        Dim stored As New LicenseData With {.LicenseID = ""}
        Call New LicensingHelper().LoadLicense(stored)
        Return stored.LicenseType
    End Function

    ''' <summary>
    ''' Sets a value of the user's registry as the program's domain sees it (Mono's registry keeps
    ''' the keys it read in each domain), or with value Nothing removes the key.
    ''' </summary>
    Public Sub SetUserRegistryValue(ByVal keyPath As String, ByVal name As String, ByVal value As String)
        If value Is Nothing Then
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(keyPath, False)
        Else
            Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(keyPath)
                key.SetValue(name, value)
            End Using
        End If
    End Sub

    ''' <summary>Whether the active window has a structure open.</summary>
    Public Function IsStructureOpen() As Boolean
        Return OnWindowThread(Function() Manager.IsProjectLoaded())
    End Function

    ''' <summary>The texts of the tree's top nodes in the active window.</summary>
    Public Function TreeTopNodes() As String()
        Return OnWindowThread(Function() Manager.ActiveStructureControl.TreeView.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Text).ToArray())
    End Function

    ''' <summary>The node at path (texts from a top node down), its children loaded as an expand does.</summary>
    Private Function NodeAt(ByVal path As String()) As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim nodes As Infragistics.Win.UltraWinTree.TreeNodesCollection = Manager.ActiveStructureControl.TreeView.Nodes
        Dim node As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing
        For Each text As String In path
            node = nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).First(Function(n) n.Text = text)
            node.Expanded = True
            nodes = node.Nodes
        Next
        Return node
    End Function

    ''' <summary>Selects the node at path in the tree, as a click on it does (the tree takes the focus).</summary>
    Public Sub SelectNode(ByVal ParamArray path As String())
        OnWindowThread(Function()
                           Manager.Form.Activate()
                           Manager.ActiveStructureControl.TreeView.Focus()
                           Manager.ActiveStructureControl.TreeView.ActiveNode = NodeAt(path)
                           Return True
                       End Function)
    End Sub

    ''' <summary>The texts of the children of the node at path, in the tree's order.</summary>
    Public Function ChildNodes(ByVal ParamArray path As String()) As String()
        Return OnWindowThread(Function() NodeAt(path).Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Text).ToArray())
    End Function

    ''' <summary>Ends the tree's label edit (as after a new node or Rename) with the text typed.</summary>
    Public Sub EndLabelEdit(ByVal text As String)
        OnWindowThread(Function()
                           Dim tree As TreeView = Manager.ActiveStructureControl.TreeView
                           TextBoxes(tree).First().Text = text
                           tree.SelectedNode.EndEdit(False)
                           Return True
                       End Function)
    End Sub

    ''' <summary>The titles of the rows of the active list.</summary>
    Public Function ListRows() As String()
        Return OnWindowThread(Function() Descendants(Manager.Form.ActiveListControl).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).First().Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) CStr(r.Cells("Title").Value)).ToArray())
    End Function

    ''' <summary>Types text into the detail pane's box of that name (txtTitle, txtDate), as a user does.</summary>
    Public Sub TypeInDetail(ByVal box As String, ByVal text As String)
        OnWindowThread(Function()
                           Descendants(Manager.Form).First(Function(c) c.Name = box AndAlso c.Visible).Text = text
                           Return True
                       End Function)
    End Sub

    ''' <summary>The text of the detail pane's box of that name.</summary>
    Public Function DetailText(ByVal box As String) As String
        Return OnWindowThread(Function() Descendants(Manager.Form).First(Function(c) c.Name = box AndAlso c.Visible).Text)
    End Function

    Private Function OnWindowThread(Of T)(ByVal work As Func(Of T)) As T
        Dim result As IAsyncResult = Manager.Form.BeginInvoke(work)
        If Not result.AsyncWaitHandle.WaitOne(Timeout) Then Throw New TimeoutException("The window did not answer; open windows: " & String.Join(", ", OpenWindows()))
        Return CType(Manager.Form.EndInvoke(result), T)
    End Function

    ''' <summary>The captions of the open windows, each with the texts of its text boxes.</summary>
    Private Function OpenWindows() As String()
        Return Application.OpenForms.Cast(Of Form).Select(Function(f) f.Text & " " & String.Join(" ", TextBoxes(f).Select(Function(t) t.Text))).ToArray()
    End Function

    Private Function AllButtons(ByVal parent As Control) As IEnumerable(Of Button)
        Return Descendants(parent).OfType(Of Button).Where(Function(b) b.Visible)
    End Function

    Private Function TextBoxes(ByVal parent As Control) As IEnumerable(Of TextBoxBase)
        Return Descendants(parent).OfType(Of TextBoxBase)
    End Function

    ''' <summary>The controls inside a control, at every depth (a message box keeps its buttons in a panel).</summary>
    Private Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>
    ''' Closes the open structure and removes the stored licence. The program stays running: quitting
    ''' its last window ends the process (End), the test runner's too.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If IsStructureOpen() Then DoCommand("ID_Close")
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(ProgramLicenceKey, False)
    End Sub
End Class

''' <summary>
''' The program, started once for every test class of the collection "program" (a second start in
''' the same process would find the first as its running instance): behind the Basic licence, or
''' in the test project that defines EVALUATION behind the 30-day evaluation, which reaches the
''' jobs Basic leaves out (references, list editing).
''' </summary>
Public Class RunningProgram
    Implements IDisposable

#If EVALUATION Then
    Public ReadOnly Driver As ProgramDriver = ProgramDriver.StartWithLicence(True)
#Else
    Public ReadOnly Driver As ProgramDriver = ProgramDriver.StartWithLicence(False)
#End If
    ''' <summary>The caption of the program's window once it is shown, or Nothing.</summary>
    Public ReadOnly Caption As String = Driver.WaitForMainWindow()

    Public Sub Dispose() Implements IDisposable.Dispose
        Driver.Dispose()
    End Sub
End Class

<CollectionDefinition("program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of RunningProgram)
End Class

''' <summary>
''' A test class of the collection "program": its tests drive the running program, and a structure
''' that a test leaves open is closed after it.
''' </summary>
Public MustInherit Class ProgramTests
    Implements IDisposable

    Protected ReadOnly Program As ProgramDriver

    Protected Sub New(ByVal running As RunningProgram)
        Program = running.Driver
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Program.IsStructureOpen() Then Program.DoCommand("ID_Close")
    End Sub

    ''' <summary>A new empty folder under the temporary folder; its path.</summary>
    Protected Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Does the work with a desktop opener (xdg-open) that notes what it was given; that, or ""
    ''' when it was not called within 10 s.
    ''' </summary>
    Protected Shared Function ShownByOpener(ByVal work As Action) As String
        Dim folder As String = NewFolder()
        Dim shown As String = Path.Combine(folder, "shown.txt")
        File.WriteAllText(Path.Combine(folder, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & shown & """" & vbLf)
        Diagnostics.Process.Start("chmod", "+x """ & Path.Combine(folder, "xdg-open") & """").WaitForExit()
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & Path.PathSeparator & searchPath)
        Try
            work()
            Dim until As Date = Date.Now.AddSeconds(10)
            While Not File.Exists(shown) AndAlso Date.Now < until
                Threading.Thread.Sleep(200)
            End While
            Return If(File.Exists(shown), File.ReadAllText(shown).Trim(), "")
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
    End Function
End Class
