' Process-wide helpers for a Windows Forms application, kept as module state: single-instance
' detection, a nested wait cursor, exception display, message boxes, property access through the
' control's thread and a culture switch. InitLibrary must be called first, on the UI thread. It
' hooks the Application thread-modal and Idle events and stores the application object, which
' turns on TopMost handling. Modal windows take one of two paths: unowned dialogs and common
' dialogs count on ShowingGlobalModalWindowSwitch, while EmulateModalDialog shows owned dialogs
' and lets the Idle handler re-enable every other form so only the owner is blocked. Both paths
' demote TopMost forms before a modal window and restore them afterwards through a stack, so the
' before and after calls must pair. MsgBox2 writes a JavaScript alert instead when an HTTP
' response is present.
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Imports System.Web
Imports System.Web.UI
Imports elvobex.lib.languages
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms

Public Module AppServices

#Region " Global instancing "

    ''' <summary>
    ''' Created with initial ownership by SameProcessRunning and kept, with the file lock below, in
    ''' module fields so both stay referenced for the life of the process.
    ''' </summary>
    Public GlobalInstancingMutex As Mutex
    ''' <summary>
    ''' Held with the mutex: a lock on a file of the same name, which other processes see where
    ''' a named mutex is seen by its own process only (Mono).
    ''' </summary>
    Private GlobalInstancingLock As IO.FileStream

#Region " Global Instancing Detection "

    ''' <summary>
    ''' Tries to initialize a global application mutex.
    ''' If the operation failes, similar program has benn started allready
    ''' </summary>
    ''' <param name="mutexName">Name of the mutex. This should be unique for the application</param>
    ''' <returns>True, if similar program is running. False, if clean start</returns>
    ''' <remarks></remarks>
    Public Function SameProcessRunning(ByVal mutexName As String) As Boolean
        ' The Mutex constructor sets this to True only when this call created the mutex; False
        ' means something already holds a mutex of that name.
        Dim fIgnored As Boolean
        GlobalInstancingMutex = New Mutex(True, mutexName, fIgnored)
        If Not fIgnored Then Return True
        Try
            ' Second check: FileShare.ReadWrite lets every instance open the same file in the temp
            ' folder, so only the byte lock decides.
            GlobalInstancingLock = New IO.FileStream(IO.Path.Combine(IO.Path.GetTempPath(), mutexName & ".lock"), IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            ' If another process already holds byte 0, Lock raises IOException and the result
            ' below is True.
            GlobalInstancingLock.Lock(0, 1)
        Catch ex As IO.IOException
            Return True
        End Try
        Return False
    End Function

#End Region

#End Region

#Region " Hourglass "

  ''' <summary>
  ''' Nesting depth of HourglassShow calls. The cursor changes only on the 0 to 1 and 1 to 0 steps,
  ''' so Show, Show, Hide keeps the wait cursor, and the next Hide restores the default.
  ''' </summary>
  Private Hourglasses As Int32

  Public Sub HourglassShow()
    If Hourglasses = 0 Then Cursor.Current = Cursors.WaitCursor
    Hourglasses += 1
  End Sub

  Public Sub HourglassHide()
    Hourglasses -= 1
    If Hourglasses = 0 Then Cursor.Current = Cursors.Default
  End Sub

#End Region

#Region " WindowLock"

  Public Sub WindowLock()
  End Sub


  Public Sub WindowUnlock()
  End Sub

#End Region

#Region " WebPage "

  ''' <summary>
  ''' Module-wide, so every caller of GetCurrentWebPage sees the last page passed to
  ''' SetCurrentWebPage.
  ''' </summary>
  Private myWebPage As Page

  Public Function GetCurrentWebPage() As Page
    Return myWebPage
  End Function

  Public Sub SetCurrentWebPage(ByVal newPage As Page)
    myWebPage = newPage
  End Sub

#End Region

#Region " Registry access check "

  ''' <summary>
  ''' Passes when the browser version is 7 or above. Otherwise both the machine and the user zone 3
  ''' settings must pass, and because of OrElse the user branch is read only if the machine branch
  ''' passes.
  ''' </summary>
  Public Function CheckIePasteSettings() As Boolean


    If Not CheckIeVersionHigher7() Then
      If Not CheckIePasteSettings(LocalMachine) OrElse _
         Not CheckIePasteSettings(CurrentUser) Then
        Return False
      End If
    End If

    Return True
  End Function

  ''' <summary>
  ''' checks the internet explorer version registry key
  ''' </summary>
  ''' <returns>true, if higher or equal 7</returns>
  ''' <remarks></remarks>
  Private Function CheckIeVersionHigher7() As Boolean
    Dim versionKey As RegistryKey
    versionKey = Util.GetRegKey(LocalMachine, "Software\Microsoft\Internet Explorer", False, False, Nothing)
    ' A missing key, like a blank Version below, counts as 7 or above, so the paste checks are
    ' skipped.
    If versionKey Is Nothing Then Return True
    Dim version As String
    Try
      version = CStr(versionKey.GetValue("Version"))
    Catch ex As Exception
    End Try
    If Util.IsBlank(version) Then Return True
    ' Only the number before the first dot decides: "6.0.2900" gives 6 and False, while "8.0.6001"
    ' gives 8 and True.
    Dim versionParts() As String = version.Split("."c)
    Dim versionMain As Integer = CInt(versionParts(0))
    If versionMain > 6 Then
      Return True
    Else
      Return False
    End If
  End Function


  Private Function CheckIePasteSettings(ByVal branch As RegistryKey) As Boolean

    Dim pasteKey As RegistryKey
    Dim psFlag As Integer
    pasteKey = Util.GetRegKey(branch, "Software\Microsoft\Windows\CurrentVersion\Internet Settings\Zones\3", False, False, Nothing)
    ' A branch without this key counts as a pass.
    If pasteKey Is Nothing Then Return True

    Try
      ' A missing value makes GetValue return Nothing, which CInt turns into 0 (a pass). A value
      ' that can't be converted throws, is swallowed, and psFlag also stays 0.
      psFlag = CInt(pasteKey.GetValue("1407"))
    Catch ex As Exception
    End Try

    ' Any nonzero value fails the check for this branch.
    If psFlag = 0 Then Return True

      Return False



  End Function

#End Region

#Region " Exceptions "

    ''' <summary>
    ''' Exception with no message of its own that wraps another and reports, as its StackTrace,
    ''' whatever string SetStackTrace stored; that is Nothing until set.
    ''' </summary>
    Public Class StackTraceException
        Inherits Exception
        Private myStackTrace As String

        Public Overrides ReadOnly Property StackTrace() As String
            Get
                Return myStackTrace
            End Get
        End Property

        Public Sub SetStackTrace(ByVal stackTrace As String)
            myStackTrace = stackTrace
        End Sub

        Public Sub New(ByVal innerException As Exception)
            MyBase.New(Nothing, innerException)
        End Sub
    End Class

  ''' <summary>
  ''' Counts nested DebugDisplayException calls, and ShowingException reads its Active state.
  ''' Activate and Deactivate are paired in Try/Finally, so an error in the dialog still lowers it.
  ''' </summary>
  Private myShowingException As New CountingSwitch

  Public Sub DebugDisplayException(ByVal owner As Form, ByVal ex As Exception, ByVal bDetail As Boolean, ByVal bCritical As Boolean, Optional ByVal debugInfo As ErrorDisplayForm.DebugInfoClass = Nothing, Optional ByVal bTerminateButton As Boolean = True)
    myShowingException.Activate()
    Try
      If owner IsNot Nothing Then

        ' A disposed owner, or one whose handle is zero, is dropped, and the dialog is shown
        ' without an owner.
        If TypeOf owner Is Form AndAlso owner.IsDisposed Then
          owner = Nothing
        ElseIf owner.Handle = 0 Then
          owner = Nothing
        End If

      End If
      ' Debug info carried in the exception's Data is used only when the caller passed none. The
      ' entry is removed either way, so a later display of the same exception doesn't pick it up
      ' again.
      If ex.Data("DebugInfo") IsNot Nothing Then
        If debugInfo Is Nothing Then debugInfo = CType(ex.Data("DebugInfo"), ErrorDisplayForm.DebugInfoClass)
        ex.Data.Remove("DebugInfo")

      End If

            ErrorDisplayForm.DoDialog(owner, ex, debugInfo, bDetail, bCritical, bTerminateButton)
    Finally
    myShowingException.Deactivate()
    End Try
  End Sub

  Public Sub DisplayException(ByVal owner As IWin32Window, ByVal ex As Exception)
    ' Plain display: no details, not critical, and the terminate button shown by default.
    DebugDisplayException(owner, ex, False, False)
  End Sub

  Public ReadOnly Property ShowingException() As Boolean
    Get
      Return myShowingException.Active
    End Get
  End Property

#End Region

#Region " Application "

    ''' <summary>
    ''' Stays Nothing until InitLibrary runs. DoBeforeModalMessageShow checks it, so TopMost
    ''' handling is off before initialization.
    ''' </summary>
    Private myApp As Object
    Private MyAppTitle As String
    Public SpecialMode As Boolean

    Public ReadOnly Property AppTitle() As String
        Get
            Return MyAppTitle
        End Get
    End Property

#End Region

    ''' <summary>
    ''' All components should call this during initialization.
    ''' </summary>
    ''' <param name="myApplication">Application instance</param>
    ''' <remarks></remarks>
    Public Sub InitLibrary(ByVal myApplication As Object, ByVal appTitle As String)
        ' ----- Initialize user
        My.User.InitializeWithWindowsUser()

        ' ----- Application Title
        MyAppTitle = appTitle

        ' ----- Initialize custom languages
        Languages.Initialize(New Resources.ResourceManager("elvobex.lib.NFStrings", System.Reflection.Assembly.GetExecutingAssembly))


        ' ----- Track global modal windows
        AddHandler Application.EnterThreadModal, AddressOf myApp_EnterThreadModal
        AddHandler Application.LeaveThreadModal, AddressOf myApp_LeaveThreadModal

        ' ----- Local Modal Dialogs emulation
        idleThread = Threading.Thread.CurrentThread
        ' idleThread is the calling thread and Idle ignores every other thread, so InitLibrary
        ' must run on the UI thread.
        AddHandler Application.Idle, AddressOf Idle

        ' ----- Activate autocheck for garbage collector
        GarbageCollectionTracker.ActivateAutoCheck()

        myApp = myApplication
    End Sub


  Public Function GetAppFolder() As String
    ' Turns the entry assembly's location into a local path. A folder named bin (any case) is
    ' stepped over, so App\bin\x.exe and App\x.exe both give the App folder.
    With New Uri(System.Reflection.Assembly.GetEntryAssembly.CodeBase)
      With New System.IO.FileInfo(.LocalPath)
        With .Directory
          If String.Compare(.Name, "bin", True) = 0 Then Return .Parent.FullName
          Return .FullName
        End With
      End With
    End With
  End Function

  ''' <summary>
  ''' Adds the source stack trace to a data dictionary key StackTraceN, where N is an automatic increment.
  ''' </summary>
  ''' <param name="source">exception, where to take the stack trace from</param>
  ''' <param name="target">exception, which receives the source stack trace in its data dictionary</param>
  ''' <returns>the target exception</returns>
  ''' <remarks></remarks>
  Public Function AppendStackTrace(ByVal source As Exception, ByVal target As Exception) As Exception
    Dim count As Integer
    Dim key As String = "StackTrace"
    Dim keyN As String = key
    ' Keys run StackTrace, StackTrace1, StackTrace2 and so on; if the first two exist, the loop
    ' stops at count 2 and StackTrace2 is added.
    While target.Data.Contains(keyN)
      count += 1
      keyN = key & count
    End While
    target.Data.Add(keyN, source.StackTrace)
    Return target
  End Function

#Region " Safe control access "

    Private Delegate Sub SetValueDelegate(ByVal obj As Object, ByVal val As Object, ByVal index() As Object)
    Private Delegate Function GetValueDelegate(ByVal obj As Object, ByVal index() As Object) As Object

    ''' <summary>
    ''' Finds the property by reflection and calls PropertyInfo.SetValue through Control.Invoke, so
    ''' the set runs on the control's own thread. The Nothing index is for a non-indexed property,
    ''' and Invoke needs the control's handle to exist.
    ''' </summary>
    Public Sub SafeSetControlProperty(ByVal ctrl As System.Windows.Forms.Control, ByVal propName As String, ByVal val As Object)
        Dim prop As System.Reflection.PropertyInfo = ctrl.GetType().GetProperty(propName)
        Dim setter As New SetValueDelegate(AddressOf prop.SetValue)
        ctrl.Invoke(setter, New Object() {ctrl, val, Nothing})
    End Sub

    ''' <summary>
    ''' Same pattern as the setter: GetValue runs on the control's thread, and the value comes back
    ''' boxed as Object.
    ''' </summary>
    Public Function SafeGetControlProperty(ByVal ctrl As System.Windows.Forms.Control, ByVal propName As String) As Object
        Dim prop As System.Reflection.PropertyInfo = ctrl.GetType().GetProperty(propName)
        Dim getter As New GetValueDelegate(AddressOf prop.GetValue)
        Return ctrl.Invoke(getter, New Object() {ctrl, Nothing})
    End Function

#End Region

#Region " IDispatch language "

    ''' <summary>
    ''' True pushes the thread's culture and switches it to en-US; False pops the saved culture and
    ''' restores it. The Static stack is shared by every thread, so calls must pair in last-in,
    ''' first-out order, and a False with nothing pushed throws from Pop.
    ''' </summary>
    Public Sub InitIDispatchLanguage(ByVal value As Boolean)
        Static cultureStack As New Stack(Of CultureInfo)
        With Thread.CurrentThread
            If value Then
                cultureStack.Push(.CurrentCulture)
                .CurrentCulture = New CultureInfo("en-US")
            Else
                .CurrentCulture = cultureStack.Pop()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Wraps the pair for a Using block: the constructor switches to en-US and Dispose restores the
    ''' previous culture.
    ''' </summary>
    Public Class NeutralLanguageForIDispatch
        Implements IDisposable

        Private disposedValue As Boolean = False

        Public Sub New()
            InitIDispatchLanguage(True)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' disposedValue makes a second Dispose skip the Pop, which keeps the shared stack
            ' balanced.
            If Not Me.disposedValue Then
                InitIDispatchLanguage(False)
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

#End Region

#Region " Custom Events "

    Public Enum ContextSwitchResultEnum As Short
        Success = 0
        TryAgain = 1


    End Enum
#End Region

    ''' <summary>
    ''' Links modal windows to TopMost handling: global ones reach it through the listener calls
    ''' from the switch, local ones through the Fire methods that EmulateModalDialog calls.
    ''' </summary>
    Public Class ModalEventClass
        Implements ICountingSwitchListener


        Public Event BeforeLocalModalMessageShow(ByVal owner As form)

        Public Event AfterLocalModalMessageShow(ByVal owner As form)

        Public Sub New()
            ' This needs ShowingGlobalModalWindowSwitch built first. LocalModalEvents is declared
            ' after it, and module fields initialize in declaration order, so keep that order.
            ShowingGlobalModalWindowSwitch.Subscribe(Me)
        End Sub

        Friend Sub FireBeforeLocalModalMessageShow(ByVal owner As form)
            ' Forms are demoted before handlers run and, in the After method, restored only after
            ' they run, so handlers see the same state on both sides.
            DoBeforeModalMessageShow()
            RaiseEvent BeforeLocalModalMessageShow(owner)
        End Sub

        Friend Sub FireAfterLocalModalMessageShow(ByVal owner As form)
            RaiseEvent AfterLocalModalMessageShow(owner)
            DoAfterModalMessageShow()
        End Sub

        Public Sub Activated(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Activated
        End Sub


        Public Sub Deactivated(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Deactivated
        End Sub

        ''' <summary>
        ''' Count changes on the global switch drive the same restore and demote pair that local
        ''' dialogs use.
        ''' </summary>
        Public Sub Decreased(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Decreased
            DoAfterModalMessageShow()
        End Sub

        Public Sub Increased(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Increased
            DoBeforeModalMessageShow()
        End Sub
    End Class

#Region " MsgBox2 "

    Private ModalMessageInfoStack As New Stack
    Public Sub MsgBox2Async(ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = Nothing)
        ' Returns at once without a result; the box (no owner) is shown by the message loop of
        ' the first window's thread. Under Mono a message loop of its own on another thread takes
        ' the X events that the window's thread waits for, and that thread hangs.
        Dim window As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.IsHandleCreated)
        ' Nothing is shown when no open form has a handle yet.
        If window IsNot Nothing Then window.BeginInvoke(New ParameterlessDelegate(Sub() MsgBox2(Nothing, Prompt, Buttons, Title)))
    End Sub

    ''' <summary>
    ''' Shows a message box, or writes a JavaScript alert into the response when
    ''' Util.GetHTTPResponse yields one. On that web path nothing is returned, so the result is the
    ''' default value 0.
    ''' </summary>
    Public Function MsgBox2(ByVal owner As Form, ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = Nothing) As MsgBoxResult
        ' Moves to the deepest modal dialog the owner has open, so the box sits above it.
        owner = GetModalChild(owner)
        Dim response As HttpResponse = Util.GetHTTPResponse()
        If response Is Nothing Then

            Try

            Catch ex As Exception
            End Try

            If IsNothing(Title) Then
                Title = AppTitle
            End If
            ' MsgBoxStyle packs buttons, icon and default button into separate bit ranges whose
            ' values match the Windows Forms enums. For example, YesNo Or Question = 36 gives
            ' buttons 4 (YesNo) and icon 32 (Question).
            Dim messageBoxButtons As MessageBoxButtons = CType(Buttons And &H7, MessageBoxButtons)
            Dim messageBoxIcon As MessageBoxIcon = CType(Buttons And &H70, MessageBoxIcon)
            Dim defaultButton As MessageBoxDefaultButton = CType(Buttons And &H300, MessageBoxDefaultButton)

            If owner IsNot Nothing Then
                Try
                    ' The active form is used instead when the owner owns it directly or up to
                    ' three levels up its owner chain. A missing active form or owner throws,
                    ' which stops the checks and keeps what was set so far.
                    If Form.ActiveForm.Owner Is owner Then
                        owner = Form.ActiveForm
                    End If
                    If Form.ActiveForm.Owner.Owner Is owner Then
                        owner = Form.ActiveForm
                    End If
                    If Form.ActiveForm.Owner.Owner.Owner Is owner Then
                        owner = Form.ActiveForm
                    End If
                Catch
                End Try
                Try
                    ' If the custom dialog fails, owner is cleared and the standard box below is
                    ' shown instead.
                    Return MessageBoxForm.DoDialog(owner, Prompt.ToString(), messageBoxButtons, messageBoxIcon, Title, False, DialogResult.None, True)
                Catch ex As Exception
                    owner = Nothing
                End Try
            End If

            If owner Is Nothing Then
                ' An unowned box is counted on the global switch while it is open.
                ShowingGlobalModalWindowSwitch.Activate()
                Try
                    ' DialogResult and MsgBoxResult share numeric values, so the cast maps OK to
                    ' Ok, Yes to Yes and so on.
                    Return CType(System.Windows.Forms.MessageBox.Show(Prompt.ToString(), Title, messageBoxButtons, messageBoxIcon, defaultButton), MsgBoxResult)
                Finally
                    ShowingGlobalModalWindowSwitch.Deactivate()
                End Try
            End If

        Else

            ' A Nothing title compares as empty here, so only a non-empty title is put in front,
            ' followed by a blank line.
            If Title > "" Then
                Prompt = Title & vbCrLf & vbCrLf & Prompt
            End If

            ' Escaped before it is placed between the double quotes of the alert call.
            Prompt = Util.MaskJavaScriptCharacters(Prompt)

            With response
                .Write("<script language=""Javascript"">")
                .Write("alert (" & Chr(34) & Prompt & Chr(34) & ");")
                .Write("</script>")
            End With
        End If
    End Function

#End Region

#Region " Modal Messaging "

    ''' <summary>
    ''' Clears TopMost on every form that had it and pushes the list of those forms. An empty list
    ''' is still pushed, so each call is undone by exactly one DoAfterModalMessageShow. Example: if
    ''' A is TopMost and B isn't, [A] is pushed and later only A gets TopMost back.
    ''' </summary>
    Private Sub DoBeforeModalMessageShow()

        Dim movedDownForms As New List(Of Form)
        If myApp IsNot Nothing Then
            Dim allForms As New ArrayList
            ' A copy of OpenForms is walked. Forms without a handle are skipped because the
            ' property helpers go through Control.Invoke.
            allForms.AddRange(Application.OpenForms)
            For Each form As Form In allForms
                If form.IsHandleCreated Then
                    Dim isTop As Boolean = SafeGetControlProperty(form, "TopMost")
                    If isTop Then
                        movedDownForms.Add(form)
                        SafeSetControlProperty(form, "TopMost", False)
                    End If
                End If

            Next

            ModalMessageInfoStack.Push(movedDownForms)
        End If

    End Sub

    Private Sub DoAfterModalMessageShow()
        ' An empty stack means nothing was pushed, as happens before InitLibrary, so there is
        ' nothing to restore.
        If ModalMessageInfoStack.Count = 0 Then Return

        Dim movedDownForms As List(Of Form) = CType(ModalMessageInfoStack.Pop(), List(Of Form))
        For Each form As Form In movedDownForms

            SafeSetControlProperty(form, "TopMost", True)


        Next
    End Sub

#End Region

#Region " Shell execute "

  ''' <summary>
  ''' Counts global modal windows: thread-modal events, unowned MsgBox2 boxes and common dialogs;
  ''' ShowingGlobalModalWindow reads it.
  ''' </summary>
  Public ReadOnly ShowingGlobalModalWindowSwitch As New CountingSwitch
  Public ReadOnly LocalModalEvents As New ModalEventClass

  ''' <summary>
  ''' Builds start info that relaunches this executable in the current directory with the runas
  ''' verb, which goes through the shell and asks Windows for elevation. If the launch fails, the
  ''' shell shows an error dialog, owned by parentForm when one is given.
  ''' </summary>
  Public Function GetStartInfoForElevation(ByVal parentForm As Form) As ProcessStartInfo
    Dim fileName As String
    Dim ret As New ProcessStartInfo
    With ret
      .UseShellExecute = True
      .WorkingDirectory = Environment.CurrentDirectory
      fileName = Application.ExecutablePath
      .Verb = "runas"
      .FileName = fileName
      .ErrorDialog = True

      If parentForm IsNot Nothing Then .ErrorDialogParentHandle = parentForm.Handle

    End With
    Return ret
  End Function

#End Region


#Region " ShowModalDialog "

  ''' <summary>
  ''' EmulateModalDialog sets discardEnterThreadModalEvent before showing a local dialog, so local
  ''' dialogs never touch the global count. Trace: the flag is True, so this enter event clears it
  ''' and sets the leave flag; the next leave event then clears that flag without calling
  ''' Deactivate.
  ''' </summary>
  Private Sub myApp_EnterThreadModal(ByVal sender As Object, ByVal e As EventArgs)
    If discardEnterThreadModalEvent Then
      discardEnterThreadModalEvent = False
      discardLeaveThreadModalEvent = True
    Else
      ShowingGlobalModalWindowSwitch.Activate()
    End If

  End Sub

  Private Sub myApp_LeaveThreadModal(ByVal sender As Object, ByVal e As EventArgs)
    If discardLeaveThreadModalEvent Then
      discardLeaveThreadModalEvent = False
    Else
      ShowingGlobalModalWindowSwitch.Deactivate()
    End If
  End Sub

  <NonGuiThread()> _
  Public ReadOnly Property ShowingGlobalModalWindow() As Boolean
    Get
      Return ShowingGlobalModalWindowSwitch.Active
    End Get
  End Property

  Private Delegate Function BooleanFunction() As Boolean

  Private Delegate Sub BooleanSub(ByVal b As Boolean)

  ''' <summary>
  ''' Forms go through local-modal emulation and common dialogs count as global windows. Any other
  ''' object gets the default, DialogResult.None.
  ''' </summary>
  Public Function ShowModalDialog(ByVal owner As Form, ByVal dialog As Object) As DialogResult
    owner = GetModalChild(owner)
    If TypeOf dialog Is Form Then
      Return EmulateModalDialog(owner, DirectCast(dialog, Form))

    ElseIf TypeOf dialog Is CommonDialog Then
      ShowingGlobalModalWindowSwitch.Activate()
      Try
        Return CType(dialog, CommonDialog).ShowDialog(owner)
      Finally
        ShowingGlobalModalWindowSwitch.Deactivate()
      End Try
    End If
  End Function

  ''' <summary>
  ''' Follows the first modal form each form owns, as far down as the chain goes: A owning modal B,
  ''' which owns modal C, gives C. A form with no modal child gives itself.
  ''' </summary>
  Public Function GetModalChild(ByVal f As Form) As Form
    If f Is Nothing Then Return Nothing
    For Each f1 As Form In f.OwnedForms
      If f1.Modal Then Return GetModalChild(f1)
    Next
    Return f

  End Function

  ''' <summary>
  ''' Like GetModalChild, but gives Nothing when f owns no modal form; Idle uses this to leave forms
  ''' under a modal dialog disabled.
  ''' </summary>
  Public Function GetModalChildOrNothing(ByVal f As Form) As Form
    If f Is Nothing Then Return Nothing
    For Each f1 As Form In f.OwnedForms
      If f1.Modal Then Return GetModalChild(f1)
    Next
    Return Nothing

  End Function

  ''' <summary>
  ''' Climbs the Owner chain and returns the first form that has no owner.
  ''' </summary>
  Public Function GetRootOwner(ByVal f As Form) As Form
    If f.Owner Is Nothing Then Return f
    Return GetRootOwner(f.Owner)
  End Function

#Region " EmulateModalDialog "

  ''' <summary>
  ''' Without an owner this is an ordinary ShowDialog, counted as global by the thread-modal events.
  ''' With an owner, the fields below pass the owner and dialog to the next Idle, which re-enables
  ''' every other form so only the owner is blocked. The Finally keeps the before and after calls
  ''' paired even if ShowDialog throws.
  ''' </summary>
  Public Function EmulateModalDialog(ByVal owner As Form, ByVal dialog As Form) As DialogResult
    If owner Is Nothing Then
      Return dialog.ShowDialog
    Else
      FormToDisable = owner
      FormToMakeModal = dialog
      discardEnterThreadModalEvent = True
      LocalModalEvents.FireBeforeLocalModalMessageShow(owner)
      Try

        Return dialog.ShowDialog(owner)
      Finally

        LocalModalEvents.FireAfterLocalModalMessageShow(owner)
      End Try

    End If

  End Function

#Region " Local Modal Dialogs Emulation "

  Private FormToDisable As Form
  Private FormToMakeModal As Form
  Private discardEnterThreadModalEvent As Boolean
  Private discardLeaveThreadModalEvent As Boolean

  Private idleThread As Threading.Thread

  ''' <summary>
  ''' Runs the fix-up that EmulateModalDialog queued, once the dialog's message loop goes idle. The
  ''' Finally clears the fields, so it happens once per dialog, even on error.
  ''' </summary>
  Private Sub Idle(ByVal sender As Object, ByVal e As EventArgs)
    ' Mono raises Idle on every thread with a message loop, not only on the one that added it.
    If Threading.Thread.CurrentThread IsNot idleThread Then Return

    If FormToDisable IsNot Nothing Then
      Try
        ' Any mouse capture is ended before the forms are re-enabled.
        Dim capture As IntPtr = WinAPI.GetCapture()
        If Not capture.Equals(IntPtr.Zero) Then
          WinAPI.SendMessage(capture, &H1F, 0, 0)
        End If
        WinAPI.ReleaseCapture()


        For Each openForm As Form In Application.OpenForms
          ' Only forms on this thread that own no modal dialog and aren't the owner are
          ' re-enabled. Forms on other threads are skipped.
          If Not openForm.InvokeRequired AndAlso GetModalChildOrNothing(openForm) Is Nothing AndAlso openForm IsNot FormToDisable Then
            WinAPI.EnableWindow(openForm.Handle, True)
          End If

        Next

        FormToMakeModal.BringToFront()
        FormToMakeModal.Update()
      Finally
        FormToDisable = Nothing
        FormToMakeModal = Nothing
      End Try
    End If
  End Sub

#End Region
#End Region
#End Region

End Module
