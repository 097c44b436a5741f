Option Compare Text
Imports elvobex.lib
Imports elvobex.manager.forms
Imports elvobex.manager.languages
Imports elvobex.manager.deployment
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace COM

   ''' <summary>
   '''  Containts the COM object used to create other elvobex objects.
   ''' </summary>
   ''' <remarks>This object is registered as an Active Object (see http://msdn.microsoft.com/en-us/library/ms220974.aspx).
   ''' On registration there can be only one object registered at a time. Calling Registration a second time will overwrite the most recently
   ''' registered object with the new one (VBNets ActiveObject is such a new one). Clients get the active instance by calling
   ''' "GetActiveObject" and get thus always the most recently instatiated object.
   ''' <para>To prevent multiple instances to be registered, only in the first instance active object is registered (the COMClassHandle). The
   ''' second instance is detected by checking whether there is a most recently registered object (through GetActiveObject()). To clean this up,
   ''' VBNets active object registration is revoked programmatically, in case the process exits like usual.</para>
   ''' </remarks>
   <ComSourceInterfaces(GetType(_DNormApp)), _
    Guid("CC652750-D624-38E5-99BC-311E918A08DF"), _
    ComVisible(True), ClassInterface(ClassInterfaceType.None), _
    ProgId("NormMgr4.NormApp")> Partial Public Class NormApp
      Implements INormApp

      ''' <summary>This GUID MUST be declared on the CLASS too, otherwise other projects cannot access this interface</summary>
      Public Const INormAppGuid As String = "9A10129D-60A2-42e8-B3C1-9863454AE919"
      ''' <summary>
      ''' Must equal the Guid attribute on the class; InitCOM registers the factory under this
      ''' CLSID.
      ''' </summary>
      Public Const NormAppGuid As String = "CC652750-D624-38E5-99BC-311E918A08DF"

      ''' <summary>
      ''' The class registration handle; used for unregistering the class (Calls for the same Class Id will overwrite the previous registration)
      ''' </summary>
      Public Shared NormAppRegClassHandle As Int32
      Public Shared StructureRegClassHandle As Int32
      Public NfHub As Object
      Private ReadOnly PendingStructures As New Queue(Of [Structure])
      Private ReadOnly FireLock As New Object
      Private Shared COMClassHandle As Int32
      Private Shared COMInitialized As Boolean
      Public Shared ReadOnly CommandQ As New Queue(Of ComCommand)

      Public Shared ComCommandCaller As New ComCommandDelegate(AddressOf DoCommand)

      Friend Shared ProcessLaunchedByCOM As Boolean = True

      Private Function GetGlobalObject() As INormApp
         Return DirectCast(Runtime.InteropServices.Marshal.GetActiveObject("NormMgr4.NormApp"), INormApp)
      End Function


      Public Shared Function CheckThreadingModel() As Boolean
         If Threading.Thread.CurrentThread.GetApartmentState <> Threading.ApartmentState.MTA Then
            Try
               ' Throwing and catching gives the exception a stack trace for the debug display;
               ' the function still returns True whatever the apartment.
               Throw New ex.ProgrammingError("")
            Catch ex As Exception
               AppServices.DebugDisplayException(Nothing, ex, NormDebug, False, Nothing, True)
            End Try
         End If
         Return True
      End Function
      Public Event CurrentStructureChanged(ByVal newStructure As IStructure)
      Friend Sub FireCurrentStructureChangedAsync(ByVal mm As MainManager)
         Dim del As New StructureChangedDelegate(AddressOf FireCurrentStructureChanged)
         If mm Is Nothing Then
            ' BeginInvoke runs the event on a thread pool thread, so slow COM subscribers do not
            ' block the caller.
            SyncLock PendingStructures
               PendingStructures.Enqueue(Nothing)
            End SyncLock
            del.BeginInvoke(Nothing, Nothing, Nothing)
         Else : If mm.UserAccess.AllowCOM Then
               SyncLock PendingStructures
                  PendingStructures.Enqueue(mm.ComObject)
               End SyncLock
               del.BeginInvoke(mm.ComObject, Nothing, Nothing)
            End If
         End If
      End Sub

      Private Sub FireCurrentStructureChanged(ByVal struct As [Structure])
         Static InitialEvent As Boolean = True
         SyncLock FireLock
         SyncLock PendingStructures
            struct = PendingStructures.Dequeue()
         End SyncLock
         ' structPresent is True when no structure is passed; InitialEvent takes this value at the
         ' end, so the next call knows whether a structure was present before.
         Dim structPresent As Boolean = (struct Is Nothing)

         If NfHub IsNot Nothing Then
            Try
               ' AppStarted fires on the change from no structure to a structure, and
               ' AppTerminated on the change back; repeated calls with the same state fire
               ' neither.
               If InitialEvent AndAlso Not structPresent Then
                  NfHub.FireAppStarted()
               Else : If Not InitialEvent AndAlso structPresent Then
                     NfHub.FireAppTerminated()
                  End If
               End If
            Catch ex As Exception When Not NormDebug
            End Try
         End If
         ' After a call with a structure this becomes False, and after a call with Nothing it
         ' becomes True again.
         InitialEvent = structPresent
         Try
            RaiseEvent CurrentStructureChanged(struct)
         Catch ex As Exception When Not NormDebug
         End Try
         End SyncLock

      End Sub


      Private Function GetCurrentStructure() As IStructure Implements INormApp.GetCurrentStructure
         Dim mm As MainManager = AppMain.Hub.ActiveStructure
         Dim struct As IStructure
         ' CheckThreadingModel always returns True, so this exit is never taken.
         If CheckThreadingModel() = False Then Exit Function
         If mm IsNot Nothing Then struct = mm.ComObject
         Return struct
      End Function

      Public Sub New()
         PluginDeployerMain.DoNfResiliency()
         Try
            Dim NfHubCreator As Object = CreateObject("NfHub.HubCreator")
            NfHub = NfHubCreator.GetHub
         Catch ex As Exception
         End Try
         If ProcessLaunchedByCOM = True Then
            MsgBox2(Nothing, "Die Anwendung wurde über COM gestartet. Dies ist derzeit nicht vorgesehen. Bitte an Elvobex berichten.", MsgBoxStyle.OkOnly)
            Try
               System.Threading.Thread.CurrentThread.ApartmentState = ApartmentState.STA
            Catch ex As ThreadStateException
               ' Mono refuses a started thread's apartment change, which the Framework ignores.
            End Try
            Dim th As New Thread(AddressOf LaunchApp)
            ' A foreground thread keeps the process alive while the application runs, even after
            ' the thread that created this object returns.
            th.IsBackground = False
            th.ApartmentState = ApartmentState.STA
            th.Name = "Async NF-COM Thread (LauncherThread)"
            th.Start()
         End If
      End Sub

      Private Sub LaunchApp()
         ' This instance is set as the hub's COM object before Main runs.
         AppMain.Hub.ComObject = Me
         AppMain.LaunchedByCOM = True
         AppMain.Main(New String() {})
      End Sub

      <ComVisible(False)> Public Shared Sub FinishCOM()
         Try
            Dim result As Int32
            If NormAppRegClassHandle <> 0 Then
               ' The handles are revoked in this order; a failing HRESULT jumps to the message
               ' box, so that handle stays nonzero and later handles are not revoked.
               result = ComAPI.CoRevokeClassObject(NormAppRegClassHandle)
               Marshal.ThrowExceptionForHR(result)
               NormAppRegClassHandle = 0
            End If
            If StructureRegClassHandle <> 0 Then
               result = ComAPI.CoRevokeClassObject(StructureRegClassHandle)
               Marshal.ThrowExceptionForHR(result)
               StructureRegClassHandle = 0
            End If
            If COMClassHandle <> 0 Then
               COMInterop.RevokeActiveObject(COMClassHandle)
               COMClassHandle = 0
            End If
         Catch ex As Exception
            MsgBox("FinishCOM Exception: " & ex.Message)
         End Try
      End Sub

      <ComVisible(False)> Public Shared Sub InitCOM()
         ' The flag is always True, so the class factory is registered whether or not the process
         ' was started by COM.
         Dim RegisterClassObjectBothFlag As Boolean = True
         Dim ai As Object
         If (OriginalParams.LaunchedByCOM Or RegisterClassObjectBothFlag) Then
            Dim rclsid As Guid = New Guid(NormAppGuid)
            Dim factory As IClassFactory = New MyClassFactory
            ' LOCAL_SERVER with MULTIPLEUSE lets one registered factory serve every out-of-process
            ' client until it is revoked.
            Dim result As Int32 = ComAPI.CoRegisterClassObject(rclsid, factory, CLSCTX.CLSCTX_LOCAL_SERVER, REGCLS.REGCLS_MULTIPLEUSE, NormAppRegClassHandle)
            Marshal.ThrowExceptionForHR(result)
         End If

         Try
            ' GetActiveObject throws when nothing is registered; the empty Catch turns that into
            ' ai being Nothing.
            ai = Marshal.GetActiveObject("NormMgr4.NormApp")
         Catch ex As Exception
         End Try
         If ai Is Nothing Then
            ' Only the first instance registers the active object, so clients always reach that
            ' process.
            COMClassHandle = COMInterop.RegisterActiveObject(AppMain.Hub.ComObject)
         End If
         ' The reference to another process's object is dropped and a collection is requested so
         ' its runtime callable wrapper can be released.
         ai = Nothing
         GC.Collect()
      End Sub

      <ComVisible(False)> Public ReadOnly Property OtherProcessRunning() As Boolean
         Get
            ' Also True before InitCOM and after FinishCOM, since the handle is zero then too.
            Return COMClassHandle = 0
         End Get
      End Property

      Friend Sub Activate()
         If Not CheckThreadingModel Then Exit Sub
         Try
            AppActivate(Process.GetCurrentProcess.Id)
         Catch ex As Exception
         End Try
      End Sub

      Private Sub Activate_() Implements INormApp.Activate
         Activate()
      End Sub

      Public MustInherit Class ComCommand
         ''' <summary>
         ''' The structure the command is for; Nothing runs it in the active window.
         ''' </summary>
         Friend ComStructure As [Structure]
      End Class

      Private Class ComCmdWord2Structure : Inherits ComCommand
         Public DocPath As String
         Public Sel As TextSelection
      End Class

      Friend Sub Word2Structure(ByVal docPath As String, ByVal selStart As Integer, ByVal selEnd As Integer)
         If CheckThreadingModel() = False Then Exit Sub
         Dim sel As TextSelection
         ' 0 and 0 mean no selection, so Sel stays Nothing.
         If selStart <> 0 OrElse selEnd <> 0 Then
            sel = New TextSelection
            sel.Start = selStart
            sel.End = selEnd
         End If
         Dim cmd As ComCmdWord2Structure
         cmd = New ComCmdWord2Structure
         cmd.DocPath = docPath
         cmd.Sel = sel
         DoCommandAsync(cmd)
      End Sub

      Private Sub Word2Structure_(ByVal docPath As String, ByVal selStart As Integer, ByVal selEnd As Integer) Implements INormApp.Word2Structure
         Word2Structure(docPath, selStart, selEnd)
      End Sub

      Private Function Word2StructureGui(ByVal docPath As String, ByVal sel As TextSelection) As AppServices.ContextSwitchResultEnum
         Dim defaultTarget As ImportTargetEnum
         Dim imp As Word2Structure
         Dim mm As MainManager = AppMain.Hub.ActiveMainManager
         If Not mm.UserAccess.AllowCOM Then
            mm.Form.MsgBox2(Languages.GetString("AlertNoComLicense"), MsgBoxStyle.Information)
            Exit Function
         End If
         ' Without an open database connection the import gets target 0 instead of
         ' IntoNewStructure.
         defaultTarget = 0
         If mm.Db.ConnectionOpen Then defaultTarget = GlobalDeclarations.ImportTargetEnum.IntoNewStructure
         imp = New Word2Structure(mm)
         ' An empty range imports the whole document; for example selStart 5 and selEnd 5 pass
         ' Nothing.
         If sel IsNot Nothing AndAlso sel.Start <> sel.End Then
            imp.InitImport(defaultTarget, docPath, sel)
         Else : imp.InitImport(defaultTarget, docPath, Nothing)
         End If
      End Function
      Public Delegate Sub ComCommandDelegate(ByVal cmd As ComCommand)

      <NonGuiThreadAttribute()> _
      Public Shared Sub DoCommandOnMainThread(ByVal cmd As ComCommand)
         Dim mm As MainManager = Nothing
         Dim Done As Boolean

         Try
            Do
               If mm Is Nothing Then
                  mm = GetMainManager(cmd)
               End If
               ' Polls every 10 ms until a window exists with a created handle and finished
               ' startup (Form.Invoke needs the handle), and a structure's command until its
               ' structure is open and no command or event holds the menus: the menus would only
               ' queue it.
               If mm IsNot Nothing AndAlso mm.Form IsNot Nothing AndAlso mm.Form.IsHandleCreated AndAlso mm.StartupComplete AndAlso (cmd.ComStructure Is Nothing OrElse mm.ReadyForComCommand) Then
                  ' While a modal dialog is open the command is dropped with a message, not
                  ' queued.
                  If mm.Form.ModalityManager.FormDisabled Then
                     AppServices.MsgBox2Async(Languages.GetString("DlgComBusyModal"), MsgBoxStyle.Information, Languages.GetString("AppTitle"))
                     Exit Sub
                  End If

                  Done = True
                  ' Invoke runs DoCommand on the form's UI thread and blocks this pool thread
                  ' until it returns.
                  mm.Form.Invoke(ComCommandCaller, New Object() {cmd})
               Else
                  Threading.Thread.Sleep(10)
               End If
            Loop While Not Done
         Catch ex As Exception
            AppServices.DebugDisplayException(Nothing, ex, GlobalDeclarations.NormDebug, False, _
               Nothing, True)
         End Try
      End Sub

      <NonGuiThreadAttribute()> _
      Public Shared Sub DoCommandAsync(ByVal cmd As ComCommand)
         If ShowingGlobalModalWindow Then
            AppServices.MsgBox2Async(Languages.GetString("DlgComBusyModal"), MsgBoxStyle.Information, Languages.GetString("AppTitle"))
            Exit Sub
         End If

         Dim DelInstance As New ComCommandDelegate(AddressOf DoCommandOnMainThread)
         ' The COM caller returns at once; the waiting loop runs on a thread pool thread.
         DelInstance.BeginInvoke(cmd, Nothing, Nothing)
      End Sub

      Private Shared Sub DoCommand(ByVal cmd As ComCommand)
         Dim mm As MainManager = GetMainManager(cmd)
         If mm IsNot Nothing Then
            If mm.Form Is Nothing Then Exit Sub
            If mm.Form.ModalityManager Is Nothing Then Exit Sub
            If mm.Form.ModalityManager.FormDisabled Then
               ' A window disabled by a modal dialog cannot take the command, so a new window is
               ' opened for it.
               mm = AppMain.Hub.StartNewWindow(Nothing)
            End If
            Try
               mm.Form.Activate()
            Catch ex As Exception
            End Try
            mm.Menus.DoCommand(cmd, True)
         End If
      End Sub

      <NonGuiThreadAttribute()> _
      Private Shared Function GetMainManager(ByVal cmd As ComCommand) As MainManager
         Dim mm As MainManager
         ' A command bound to a structure runs in that structure's window; otherwise the active
         ' window is used.
         If cmd.ComStructure IsNot Nothing Then
            mm = cmd.ComStructure.MainManager
         Else : mm = AppMain.Hub.ActiveMainManager
         End If
         Return mm
      End Function

      Friend Sub HandleCommand(ByVal cmd As ComCommand)
         ' Only Word2Structure commands are handled; other command types are ignored.
         If TypeOf cmd Is ComCmdWord2Structure Then
            Dim w2scmd As ComCmdWord2Structure = CType(cmd, ComCmdWord2Structure)
            Word2StructureGui(w2scmd.DocPath, w2scmd.Sel)
         End If
      End Sub
      <Guid("5837550A-B65D-4956-A925-D4B94A3D5AB4"), ComVisible(True)> _
      Public Enum TextFormatEnum
         PlainText = 0
         HtmlOrig = 1
         Html = 2
      End Enum

      ''' <summary>
      ''' Enumerates the possible locations for the target of a link
      ''' </summary>
      ''' <remarks>This is extremely futile effort to have a translation between enums in different assemblies; thus - between 
      ''' UI.Utility.TargetTypeEnum and elvobex.manager.COM.NormApp.TargetTypeEnum</remarks>
      <Guid("5837550A-B65D-4956-A925-D4B94A3D5AB1"), ComVisible(True)> _
      Enum TargetTypeEnum
         TargetTypeNone = 0
         TargetTypePage = 1
         TargetTypeBookmark = 2
         TargetTypeNameDest = 4
         TargetTypeAnchor = 5
         TargetTypeCase = 9
         TargetTypeAnnot = 10
         TargetTypeCellRange = 15
         TargetTypeWorksheet = 16
         TargetTypeNamedRange = 17
         TargetTypeNamedRangeLocal = 18
         TargetTypeSlideByIndex = 19
         TargetTypeSlideById = 20
      End Enum

      ''' <summary>
      ''' Enumerates the source systems from which documents can be imported into Elvobex
      ''' </summary>
      <Guid("5837550A-B65D-4956-A925-D4B94A3D5AB3"), ComVisible(True)> _
      Enum ProviderEnum
         None = 0         'No provider.
         FileSystem = 1
         URL = 2
         MAPI = 3
         Juris = 4
         NfTrainer = 5
         WebDAV = 6
         NfManager = 7
         ''' <summary>
         ''' &amp;H20 is 32.
         ''' </summary>
         Unknown = &H20
      End Enum


      ''' <summary>Document types; corresponds to elvobex.lib.LinkTypeEnums 
      '''   Do not make changes here without changing the VB Enumeration in synch or they won't match (for COM)!
      ''' </summary>
      ''' <remarks></remarks>
      <Guid("5837550A-B65D-4956-A925-D4B94A3D5AB2"), ComVisible(True)> _
      Enum DocTypeEnum
         DocAny = 0
         DocNone = 1
         DocAcrobat = 2
         DocWord = 3
         DocStructure = 4  'Elvobex Document
         DocHTML = 6
         DocFolder = 8 ' Folder in Elvobex
         DocExcel = 9
         DocPowerPoint = 10
         DocUnknown = 32

         ''' <summary>
         ''' 2 ^ 7 is 128, so the MAPI values run from 129 to 139; 2 ^ 8 is 256 and 2 ^ 9 is 512.
         ''' </summary>
         DocMAPI = 2 ^ 7 'MAPI provider, all document types
         DocMapiActivity = 128 + 1
         DocMapiAppointment = 128 + 2
         DocMapiContact = 128 + 3
         DocMapiDistList = 128 + 4
         DocMapiNote = 128 + 5
         DocMapiPost = 128 + 6
         DocMapiMeetingRequest = 128 + 7
         DocMapiStickyNote = 128 + 8
         DocMapiTask = 128 + 9
         DocMapiTaskRequest = 128 + 10
         DocMapiReport = 128 + 11
         DocTrainerModule = 2 ^ 8
         DocJuris = 2 ^ 9
      End Enum

      Friend Class MyClassFactory
         Implements IClassFactory
         Friend Function CreateInstance(ByVal pUnkOuter As IntPtr, _
             ByRef riid As Guid, _
             ByRef ppvObject As IntPtr) _
             As Integer Implements IClassFactory.CreateInstance
            ppvObject = IntPtr.Zero

            'If unkOuter is non-nothing, it should fail, as aggregation is  
            'Not support
            If Not pUnkOuter.Equals(IntPtr.Zero) Then
               Return &H80040110 'CLASS_E_NOAGGREGATION
            End If

            ' IUnknown or INormApp is accepted, and both return the hub's single object, so every
            ' client shares one instance.
            If riid = New Guid(INormAppGuid) OrElse _
                riid = New Guid("00000000-0000-0000-C000-000000000046") Then
               ppvObject = Marshal.GetComInterfaceForObject(AppMain.Hub.ComObject, GetType(INormApp))
               Return 0

            Else
               Return &H80004002 'E_NOINTERFACE
            End If
         End Function
         'Obligatory lock functionality
         Friend Function LockServer(ByVal lockIt As Boolean) _
             As Integer Implements IClassFactory.LockServer
            ' Locks are not counted, so the server's lifetime does not depend on LockServer.
            Return 0
         End Function
      End Class
   End Class
End Namespace
