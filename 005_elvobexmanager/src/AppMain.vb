' Entry point and startup sequence for a Windows Forms application. Main parses the command line
' and turns on file tracing if asked. If another instance already holds the global mutex, Main
' forwards this launch's arguments to it over DDE and ends. Otherwise it sets up languages, a DDE
' server and COM, then starts the message loop with MyAppContext, whose constructor runs Startup
' to load styling, options, the splash screen, exception handlers and version data before Hub
' opens the first window. The module-level fields (Hub, startArgs, SplashScreen) are the state
' these steps share.
Option Compare Text
Option Explicit On 
Option Strict On

Imports elvobex.manager.COM
Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Security.Principal
Imports System.Diagnostics
Imports System.Threading
Imports System.IO
Imports System.Resources
Imports elvobex.lib


Module AppMain
    Public Hub As New HubClass
    Public HelpContextMapping As Resources.ResourceManager
    Public DdeServer As DdeServerClass
    Public LaunchedByCOM As Boolean
    Public BuiltinCategories As BuiltinCategoriesClass
    Public UsingAppStyling As Boolean

    Private startArgs() As String

    ''' <summary>
    ''' Runs from MyAppContext's constructor, so it executes on the UI thread before Application.Run
    ''' starts the message loop. Each End here terminates the whole process at once.
    ''' </summary>
    Private Sub Startup()
Trace.WriteLine("startup.01")
        Application.EnableVisualStyles()
Trace.WriteLine("startup.02")

        Dim AppStylesFilename As String = elvobex.lib.Util.ConcatPaths(elvobex.lib.AppServices.GetAppFolder, "resources\Customize.isl")
        ' Styling is loaded only when the command line does not suppress it and the style file
        ' exists in the resources folder under the application folder; UsingAppStyling records
        ' that it was loaded.
        If Not OriginalParams.SuppressAppStyles AndAlso System.IO.File.Exists(AppStylesFilename) Then
Trace.WriteLine("startup.04")
            UsingAppStyling = True
            Infragistics.Win.AppStyling.StyleManager.Load(AppStylesFilename)
        End If

Trace.WriteLine("startup.05")
        Hub.Policies = New PoliciesClass
Trace.WriteLine("startup.05b")
        ' Options take their overrides from the policies, so Policies must be created on the line
        ' before.
        Options = New AppOptions(Hub.Policies.OptionOverride)

        ' read options (else we could get a fail in language defaults)
Trace.WriteLine("startup.06")
        ' A failure while reading options is only shown to the user, and startup carries on.
        Try
            Options.ReadOptions()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Elvobex Manager")
        End Try

        ' show splash
Trace.WriteLine("startup.07")
        ' DoEvents lets the splash paint, because the rest of startup runs synchronously on this
        ' same thread.
        If Not OriginalParams.ChangeSettingsOnly AndAlso Not OriginalParams.NoSplash Then
Trace.WriteLine("startup.08")
            SplashScreen = New SplashScreen(Nothing)
Trace.WriteLine("startup.09")
            SplashScreen.Show()
Trace.WriteLine("startup.10")
            System.Windows.Forms.Application.DoEvents()
Trace.WriteLine("startup.11")
        End If

Trace.WriteLine("startup.12")
        AppMain.HelpContextMapping = New Resources.ResourceManager("elvobex.manager.HelpContextMapping", System.Reflection.Assembly.GetExecutingAssembly())

        ' customize infragistics strings
Trace.WriteLine("startup.13")
        ' These strings come from Languages, which Main initializes before Application.Run, so
        ' this must stay after that call.
        With Infragistics.Win.Resources.Customizer
            .SetCustomizedString("TabManagerScrollPrevious", Languages.GetString("IgPrevTab"))
            .SetCustomizedString("TabManagerScrollNext", Languages.GetString("IgNextTab"))
            .SetCustomizedString("TabManagerScrollNext", Languages.GetString("IgNextTab"))
        End With


Trace.WriteLine("startup.14")
        BuiltinCategories = New BuiltinCategoriesClass

Trace.WriteLine("startup.15")
        ' Without full trust, the splash is closed and the process ends before any exception
        ' handler is hooked up or any window opens.
        If Not CheckForSecurityPermissions() Then
            If Not SplashScreen Is Nothing Then SplashScreen.Close()
            End
        End If
Trace.WriteLine("startup.16")

Trace.WriteLine("startup.17")
        ' Exceptions from any thread reach the AppDomain handler, which is fatal. UI-thread
        ' exceptions go to ThreadExceptionHandler, which only displays them.
        With AppDomain.CurrentDomain
            AddHandler .UnhandledException, AddressOf UnhandledExceptionHandler
        End With
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf ThreadExceptionHandler

Trace.WriteLine("startup.18")
        AppVersion = ManagerServices.GetOwnInstalledVersion()

Trace.WriteLine("startup.19")
        ' If the installed version cannot be found, VersionMajor becomes 99 and the other version
        ' fields are not set here.
        If AppVersion Is Nothing Then
            VersionMajor = 99
Trace.WriteLine("startup.20")
        Else
            VersionMajor = AppVersion.Major
            VersionMinorHi = 0
            VersionMinorLo = AppVersion.Minor
            Build = AppVersion.Build
Trace.WriteLine("startup.21")
        End If

Trace.WriteLine("startup.22")
        elvobex.lib.AppServices.SpecialMode = Options.SpecialMode
        elvobex.lib.AppServices.InitLibrary(My.Application, Languages.GetString("AppTitle"))
        ErrorDisplayForm.HelpFile = Options.GlobalHelpFileName
        ErrorDisplayForm.HelpCtx = 2478

Trace.WriteLine("startup.23")
        ' Passes True only when Shift, Ctrl and Alt are all held. For example, Shift+Ctrl masks to
        ' Shift Or Control, which does not equal the three-key value, so False is passed.
        InitializeGlobalVariables((Control.ModifierKeys And (Keys.Shift Or Keys.Control Or Keys.Alt)) = (Keys.Shift Or Keys.Control Or Keys.Alt))

Trace.WriteLine("startup.24")
        ' Plugin deployment mode shows the deployment UI and then ends without opening a main
        ' window.
        If OriginalParams.DeployPlugins Then
            deployment.PluginDeployerMain.DoDeploymentUi(Nothing, True)
            End
        End If

        ' Ends the process if Hub cannot open a window from the startup arguments.
        If Hub.StartNewWindow(startArgs) Is Nothing Then
            End
        End If

Trace.WriteLine("startup.25")
        ' close splash
        If Not SplashScreen Is Nothing Then
Trace.WriteLine("startup.26")
            SplashScreen.Close()
            SplashScreen = Nothing
        End If
Trace.WriteLine("startup.27")

    End Sub

    ''' <summary>
    ''' ExceptionObject may not be an Exception. In that case e is Nothing, no Data tag is added,
    ''' and Nothing is passed on.
    ''' </summary>
    Public Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim e As Exception = TryCast(args.ExceptionObject, System.Exception)
        If Not e Is Nothing Then
            e.Data.Add("Handler", "UnhandledExceptionHandler")
        End If
        ' serious disaster
        GlobalExceptionHandler(e, Nothing)
    End Sub


    ''' <summary>
    ''' Exceptions whose stack trace contains the tooltip-image call are dropped silently. All
    ''' others are tagged and displayed, and the application keeps running.
    ''' </summary>
    Public Sub ThreadExceptionHandler(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        ' Filter out known problems in framework that will be addressed in .net3.0
        If e.Exception.StackTrace.Contains("ToolTipMetrics.GetToolTipImage") Then Return

        ' move handler into exception's data
        e.Exception.Data.Add("Handler", "ThreadExceptionHandler")
        elvobex.lib.AppServices.DebugDisplayException(Nothing, e.Exception, NormDebug, False, Nothing, True)
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets failures inside ShutdownProcedure pass, so End is still reached
    ''' and the process terminates.
    ''' </summary>
    Public Sub GlobalExceptionHandler(ByVal ex As System.Exception, ByVal Thread As Thread)
        elvobex.lib.AppServices.DebugDisplayException(Nothing, ex, NormDebug, True, Nothing, True)
        elvobex.lib.Util.KillHangingIoThreads()
        On Error Resume Next
        ShutdownProcedure()
        End
    End Sub

    ''' <summary>
    ''' Writes to tracelog.txt in a folder under the roaming AppData path, replacing any earlier
    ''' log. In .NET Framework, Debug.Listeners is the same collection as Trace.Listeners, so
    ''' Trace.WriteLine output reaches this file. AutoFlush writes each line at once, so the log
    ''' survives a crash. If an IOException occurs, the program runs without a log.
    ''' </summary>
    Private Sub InitTrace()
        Dim AppDataPath As String = ShellFolders.GetShellFolder(ShellFolders.CSIDL_APPDATA, False)
        AppDataPath = System.IO.Path.Combine(AppDataPath, "Elvobex")
        elvobex.lib.Util.CreateFolder(AppDataPath)

        Try
            Dim twriter As TextWriter = System.IO.File.CreateText(System.IO.Path.Combine(AppDataPath, "tracelog.txt"))

            Debug.Listeners.Add(New TextWriterTraceListener(twriter))
            Trace.AutoFlush = True
            Debug.AutoFlush = True
        Catch ex As System.IO.IOException

        End Try
    End Sub

    ''' <summary>
    ''' Demanding an unrestricted permission set succeeds only under full trust. A SecurityException
    ''' shows a message and makes the result False.
    ''' </summary>
    Public Function CheckForSecurityPermissions() As Boolean
        CheckForSecurityPermissions = True

        Try
            ' test trust level
            Dim pset As New Security.PermissioNSet(Security.Permissions.PermissionState.Unrestricted)
            pset.Demand()
        Catch ex As Security.SecurityException
            CheckForSecurityPermissions = False
            MsgBox(Languages.GetString(("StartupSecurityErrorText")), MsgBoxStyle.Information, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' COM is finished first, then hanging I/O threads are killed.
    ''' </summary>
    Public Sub ShutdownProcedure()
        COM.NormApp.FinishCOM()
        elvobex.lib.Util.KillHangingIoThreads()
    End Sub

    ''' <summary>
    ''' Sends the arguments, rebuilt into a parameter string and masked by
    ''' DdeServerClass.MaskString, to the running instance with a 20-second timeout. Any failure is
    ''' swallowed, and End terminates this process either way.
    ''' </summary>
    Private Sub SendDdeLaunchCommand()
        Try
            Dim ddes As NDde.Client.DdeClient = New NDde.Client.DdeClient("NormMgr4", "LaunchNew")

            ' For NDde to work with arabic letters we need to specify the encoding in context before connecting.
            ddes.Context.Encoding = System.Text.Encoding.Default

            ddes.Connect()

            Dim params As String = NormParams.MakeParamString(startArgs)

            ddes.Execute("cmd=launchnew;params=" & DdeServerClass.MaskString(params), 20000)
            ddes.Disconnect()
        Catch ex As Exception
        End Try
        End
    End Sub

    Public SplashScreen As SplashScreen

#Disable Warning BC42105, BC42353
    ''' <summary>
    ''' Subclasses ApplicationContext only so that Startup runs inside Application.Run's context.
    ''' </summary>
    Public Class MyAppContext
        Inherits System.Windows.Forms.ApplicationContext

        Public Sub New()
            MyBase.New()
            Startup()
        End Sub
    End Class
#Enable Warning BC42105, BC42353

    ''' <summary>
    ''' STAThread is required for Windows Forms and for the COM object created below.
    ''' </summary>
    <STAThread()> _
    <DebuggerHidden()> _
    Public Function Main(ByVal args() As String) As Integer
Trace.WriteLine("main.001")
        ' Kept module-wide because Startup and SendDdeLaunchCommand read it later.
        startArgs = args

        OriginalParams = New NormParams
        OriginalParams.ParseCommandLine(startArgs)

        If OriginalParams.Trace Then
            InitTrace()
        End If

Trace.WriteLine("main.01")
        ' In plugin deployment mode the single-instance check is skipped, so deployment can run
        ' beside an open instance.
        If Not OriginalParams.DeployPlugins Then
            If elvobex.lib.AppServices.SameProcessRunning("NormMgr4GlobalInstanceMutex") Then
Trace.WriteLine("main.02")
                SendDdeLaunchCommand()
                Return 0
            End If
        End If
Trace.WriteLine("main.03")

        Languages.Initialize()
Trace.WriteLine("main.04")

Trace.WriteLine("main.05")
        If Not OriginalParams.ChangeSettingsOnly Then
            DdeServer = New DdeServerClass
        End If

Trace.WriteLine("main.05")
        ' A NormApp object is created here only when the process was not launched by COM. InitCOM
        ' runs in both cases.
        If Not LaunchedByCOM Then
Trace.WriteLine("main.06")
            NormApp.ProcessLaunchedByCOM = False
            Hub.ComObject = New NormApp
        End If

Trace.WriteLine("main.07")
        NormApp.InitCOM()

Trace.WriteLine("main.08")
        Application.Run(New MyAppContext)
    End Function

End Module
