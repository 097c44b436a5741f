Imports System.IO
Imports System.Threading

''' <summary>
''' Runs the program as its start does (AppMain.Main, through AppDomain.ExecuteAssemblyByName, so that it
''' finds its own folder and Template.nf4), in an application domain of its own, and drives it from
''' the test: it answers message boxes with their first button and file dialogs with the path a
''' test gives, and runs commands on the window's thread as the toolbars do.
''' </summary>
Public Class ProgramDriver
    Inherits MarshalByRefObject
    Implements IDisposable

    Private Const ProgramLicenceKey As String = "Software\Elvobex\Manager\4.0\License"
    Private Shared ReadOnly Timeout As TimeSpan = TimeSpan.FromMinutes(3)

    Private myThread As Thread
    Private myFileAnswer As String
    Private ReadOnly myMessages As New List(Of String)

    ''' <summary>
    ''' Stores the free Basic licence as the licence assistant does, then starts the program.
    ''' </summary>
    Public Shared Function StartWithBasicLicence() As ProgramDriver
        languages.Initialize()
        Dim chosen As New LicenseData With {.LicenseID = ""}
        Dim helper As New LicensingHelper
        helper.CreateBasicLicense(chosen)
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
            Dim buttons = f.Controls.OfType(Of Button)
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso buttons.Any() Then
                SyncLock myMessages
                    myMessages.Add(f.Text)
                End SyncLock
                buttons.Last().PerformClick()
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
            If shown IsNot Nothing AndAlso shown.Manager.StartupComplete Then Return OnWindowThread(Function() shown.Text)
            Thread.Sleep(200)
        End While
        Return Nothing
    End Function

    ''' <summary>The captions of the message boxes answered so far.</summary>
    Public Function Messages() As String()
        SyncLock myMessages
            Return myMessages.ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs the command of the tool key as a click on the tool does; a file dialog that it shows
    ''' is answered with fileAnswer.
    ''' </summary>
    Public Sub DoCommand(ByVal key As String, Optional ByVal fileAnswer As String = Nothing)
        myFileAnswer = fileAnswer
        OnWindowThread(Function()
                           Manager.Menus.DoCommand(key, True)
                           Return True
                       End Function)
    End Sub

    ''' <summary>
    ''' Stores the 30-day evaluation licence (evaluation) or the Basic one as the licence assistant
    ''' does, and has the program check its licence again; structures opened later have its features.
    ''' </summary>
    Public Sub ChooseLicence(ByVal evaluation As Boolean)
        OnWindowThread(Function()
                           Dim chosen As New LicenseData With {.LicenseID = ""}
                           Dim helper As New LicensingHelper
                           If evaluation Then helper.CreateEvaluationLicense(chosen) Else helper.CreateBasicLicense(chosen)
                           helper.StoreLicense(chosen, False, Nothing)
                           Return Manager.LicensingManager.CheckProgramLicense()
                       End Function)
    End Sub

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

    ''' <summary>Whether the active window has a structure open.</summary>
    Public Function IsStructureOpen() As Boolean
        Return OnWindowThread(Function() Manager.IsProjectLoaded())
    End Function

    ''' <summary>The texts of the tree's top nodes in the active window.</summary>
    Public Function TreeTopNodes() As String()
        Return OnWindowThread(Function() Manager.ActiveStructureControl.TreeView.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode).Select(Function(n) n.Text).ToArray())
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

    Private Function TextBoxes(ByVal parent As Control) As IEnumerable(Of TextBoxBase)
        Return parent.Controls.OfType(Of TextBoxBase).Concat(parent.Controls.Cast(Of Control).SelectMany(AddressOf TextBoxes))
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
''' the same process would find the first as its running instance).
''' </summary>
Public Class RunningProgram
    Implements IDisposable

    Public ReadOnly Driver As ProgramDriver = ProgramDriver.StartWithBasicLicence()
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
