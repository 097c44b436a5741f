' Defines the document providers the manager asks about each document: BrowserFileSystem for files
' on disk, BrowserNfManager for internal shortcuts and hyperlinks, and BrowserURL for absolute
' URLs. Each one reports whether it handles an app or URL, names documents, copies them out to the
' file system and locates or opens them. BrowserFileSystem builds on FileProviderBase, which does
' the file naming, deletion and copying, and adds Explorer automation that opens or reuses a
' folder window and selects and focuses the file. It also converts between paths stored relative
' to a base folder and local paths. Handlers take the main manager or form from events, and Option
' Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Imports System.IO

Imports mshtml

Imports elvobex.lib
Imports elvobex.manager.apps

Namespace apps

Friend Class BrowserFileSystem
    Inherits apps.FileProviderBase
    Implements apps.IBrowser
    Implements IGlobalLocalConverter
    Implements IEventHandler

    ''' <summary>
    ''' HandleEvent sets this field, and LocateInBrowser and GetGlobalFSPath dereference it, so an
    ''' event carrying a manager must arrive first.
    ''' </summary>
    Protected mm As MainManager

    'IAC PART BEGIN
    'Nobody said anything specific about what tites exactly these
    'filesystem documents would have when used within IAC. ... Fail.

    Public Function IsAppSupported(ByVal processName As String) As Boolean _
            Implements IBrowser.IsAppSupported
        ' No process is treated as a file-system browser.
        Return False
    End Function

    <NonGuiThread()> _
    Public Function IsDocSupported(ByVal URL As String) As Boolean _
            Implements IBrowser.IsDocSupported
        Try
            ' Only the FileInfo constructor is tried, so any string it accepts as a path counts as
            ' supported, whether or not the file exists.
            Dim fi As New IO.FileInfo(URL)
        Catch ex As Exception
            'probably wasn't a possible filepath
            Return False
        End Try
        Return True
    End Function

    Public Function RetrieveTargetFromApp( _
            ByVal nativeObject As Object, _
            ByVal di As DocInfoManager, _
            ByVal targetType As Integer) As Boolean
        ' Only the target type is recorded here, and the function returns its default False.
        di.TargetType = targetType
    End Function

    Public Function GetNativeObject(ByVal processObj As Object) _
            As Object

    End Function

    Public Function RetrieveDocFromApp( _
            ByVal nativeObject As Object, _
            ByVal di As DocInfoManager) _
            As Boolean

    End Function

    Public Function IsBrowser() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' This polls the foreground window until Util.GetTickCount has advanced 4000 past the start.
    ''' It returns the first foreground window of class ExploreWClass with a non-empty title, or
    ''' IntPtr.Zero if none appears in time. DoEvents keeps this thread's message loop running while
    ''' it waits.
    ''' </summary>
    Private Shared Function GetNewExplorerWindow() As IntPtr
        Dim result As IntPtr
        Dim hwnd As IntPtr
        Dim startTime As Long = Util.GetTickCount()

        Do
            hwnd = WinAPI.GetForegroundWindow()
            If Util.GetWindowClass(hwnd) = "ExploreWClass" Then
                Dim title As String = Util.GetWindowTitle(hwnd)
                If title <> "" Then
                    result = hwnd
                    Exit Do
                End If
            End If
            Application.DoEvents()
        Loop While Util.GetTickCount() - startTime < 4000

        Return result
    End Function

    Public Shared Sub ShowExportFolder(ByVal DocPath As String)
        ' A failure ends the call silently (there is no Explorer outside Windows: the folder is not shown).
        Try
            Shell("explorer.exe """ & DocPath & """", AppWinStyle.NormalFocus)
        Catch ex As IO.FileNotFoundException
        End Try
    End Sub

    Public Shared Sub ShowInExplorer(ByVal DocPath As String, ByVal showFolders As Boolean)
        ' Because this is Static, the Explorer window found by one call is kept for later calls,
        ' which navigate that same window instead of starting a new one as long as it still shows
        ' a folder view.
        Static explorerWnd As SHDocVw.InternetExplorer
        Dim fileName As String
        Dim hwnd As IntPtr
        Dim folder As String
        Dim processId As Integer
        Dim shellApp As New Shell32.Shell
        Dim startTime As Integer
        Dim switches As String
        Dim count, index As Integer
        Dim shellObj As Object

        ' Every failure but a missing Explorer ends the call silently, and the caller gets no result.
        Try
            switches = ""
            If showFolders Then
                ' The /e, switch makes Explorer open with its folder tree pane.
                switches = "/e,"
            End If
            folder = Path.GetDirectoryName(DocPath)
            fileName = Path.GetFileName(DocPath)

            If Not HasFolderView(explorerWnd) Then
                ' Explorer is started with /select so that the file is preselected, and then the
                ' code waits for its window to reach the foreground.
                processId = Shell("explorer.exe " & switches & "/select,""" & DocPath & """", AppWinStyle.NormalFocus)
                hwnd = GetNewExplorerWindow()
                If hwnd.Equals(IntPtr.Zero) Then
                    Return
                End If

                ' This scans the shell's windows until 1000 ticks pass or an automation object is
                ' found whose HWND equals the new window and which has a folder view.
                startTime = CInt(Util.GetTickCount())
                Do
                    count = CInt(shellApp.Windows().Count)
                    For index = 0 To count - 1
                        Try
                            ' The variable is cleared before each attempt, so a failed lookup
                            ' cannot leave an earlier object in place to pass the check.
                            explorerWnd = Nothing
                            ' The call goes through Object so that Windows(index) is resolved
                            ' late-bound.
                            shellObj = shellApp
                            explorerWnd = shellObj.Windows(index)
                        Catch ex As Exception
                        End Try
                        If Not explorerWnd Is Nothing AndAlso HasFolderView(explorerWnd) AndAlso explorerWnd.HWND = hwnd.ToInt32() Then
                            Exit For
                        End If
                        explorerWnd = Nothing
                    Next
                    Application.DoEvents()
                Loop Until Util.GetTickCount() - startTime > 1000 Or Not explorerWnd Is Nothing

                If explorerWnd Is Nothing Then
                    Return
                End If
                ActivateFolderItem(explorerWnd, fileName)
            Else
                ' On reuse, the kept window navigates to the document's folder, selects the file
                ' and is brought to the front.
                explorerWnd.Navigate(folder)
                ActivateFolderItem(explorerWnd, fileName)
                Util.bringToFront(New IntPtr(explorerWnd.HWND))
            End If
        Catch ex As IO.FileNotFoundException
            ' No Explorer to start (outside Windows): the shell opens the document's folder in the
            ' desktop's file manager, as it opens the backup folder.
            WinAPI.ShellExecute(0, "explore", folder, Nothing, Nothing, WinAPI.SW_SHOWNORMAL)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This selects the file in the window's folder view. A window whose document is not a
    ''' ShellFolderView is left untouched.
    ''' </summary>
    Private Shared Sub ActivateFolderItem(ByVal ExplorerWnd As SHDocVw.InternetExplorer, ByVal FileName As String)
        Dim item As Shell32.FolderItem
        Dim folder As Shell32.Folder
        Dim view As Shell32.ShellFolderView = Nothing

        Try
            view = CType(ExplorerWnd.Document, Shell32.ShellFolderView)
        Catch
        End Try

        If view Is Nothing Then
            Return
        End If

        folder = view.Folder
        item = folder.ParseName(FileName)

        ' Any failure while selecting the item or focusing the list, including a name that
        ' ParseName could not resolve, is ignored.
        Try
            view.SelectItem(item, 25)
            FocusListView(New IntPtr(ExplorerWnd.HWND), item.Name)
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub FocusListView(ByVal hwnd As IntPtr, ByVal itemText As String)
        ' Focus goes to the SysListView32 child found under the Explorer window.
        Dim listView As IntPtr = SystemInfo.GetChildWindow(hwnd, "SysListView32")
        ExternalSetFocus(listView)
    End Sub

    ''' <summary>
    ''' The current thread's input is attached to the target window's thread so that SetFocus can
    ''' reach a window owned by another thread, and is then detached again. The third argument is -1
    ''' to attach and 0 to detach.
    ''' </summary>
    Public Shared Sub ExternalSetFocus(ByVal hwnd As IntPtr)
        Dim currentThread, targetThread, processId As Integer
        targetThread = WinAPI.GetWindowThreadProcessId(hwnd, processId)
        currentThread = CInt(SystemInfo.GetCurrentThreadId())
        SystemInfo.AttachThreadInput(currentThread, targetThread, -1)
        WinAPI.SetFocus(hwnd)
        SystemInfo.AttachThreadInput(currentThread, targetThread, 0)
    End Sub

    Private Shared Function HasFolderView(ByVal obj As SHDocVw.InternetExplorer) As Boolean
        ' With On Error Resume Next, a Nothing obj, a failing Document access or a failed cast
        ' leaves view Nothing, so the function returns False instead of throwing.
        On Error Resume Next
        Dim view As Shell32.ShellFolderView = CType(obj.Document, Shell32.ShellFolderView)
        On Error GoTo 0
        Return Not view Is Nothing
    End Function

    Public Overrides Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
        Return MyBase.DeleteDocument(di)
    End Function

    Public Overrides Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem
        Return MyBase.CopyToFileSystem(di, targetPath, pathIncludesFileName, move, alreadyExists)
    End Function

    Public Overridable Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser
        'locates the selected document in the file explorer or the
        'foreground window, if there is one being displayed

        Select Case True
            ' Every branch leaves the function's result at its default False. An empty path does
            ' nothing at all.
            Case di.DocPath = ""
                'internal document (can't deal with these)
            Case di.DocType <> DocTypeEnum.Embedded AndAlso Not (IO.File.Exists(di.DocPath))
                AppServices.MsgBox2(mm.Form, languages.Languages.GetString(410, di.DocPath), MsgBoxStyle.Exclamation, languages.Languages.GetString(808))
            Case Else
                ShowInExplorer(di.DocPath, True)
        End Select
    End Function

    Public Overrides Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements IBrowser.GetDocName
        Return MyBase.GetDocName(di)
    End Function

    Public Function GetLocalFSPath(ByVal basePath As String, ByVal originalPath As String) As String
        ' This joins the stored relative path onto the base folder and is the inverse of
        ' GetGlobalFSPath.
        Return Util.ConcatPaths(basePath, originalPath)
    End Function

    Public Function GetGlobalFSPath(ByVal basePath As String, ByVal LocalPath As String) As String
        ' The UNC form is used only for the excluded-folder check, and the value returned is the
        ' relative path.
        Dim GlobalPath As String = Util.GetUNCPath(LocalPath)
        ' The structure keeps a relative path in the form the program joins it, with "\" (the
        ' file system may give "/").
        Dim RelativePath As String = Util.GetRelativePath(LocalPath, basePath)
        If RelativePath IsNot Nothing Then RelativePath = RelativePath.Replace("/", "\")

        ' Only paths under the document folder are checked against excluded folders, and a path in
        ' one of them gives Nothing instead of a relative path.
        If basePath = mm.DocOperations.DocFolder Then
            'if base path of di indicates that LocalPath is in doc folder,
            'check if it is an excluded folder (like export or working directory)
            If Not mm.DocOperations.IsExcludedFolder(GlobalPath) Then
                Return RelativePath
            Else
                Return Nothing
            End If
        Else
            'not in doc folder, no check whether excluded folder
            Return RelativePath
        End If
    End Function

    Public Overridable Function GetGlobalFromLocal(ByVal di As DocInfoManagerBase) As String Implements IGlobalLocalConverter.GetGlobalFromLocal
        ' Documents with an absolute path keep it unchanged in both directions of the conversion.
        If di.AbsolutePath Then
            Return di.DocPath
        End If

        Return GetGlobalFSPath(di.BasePath(), di.DocPath)
    End Function

    Public Overridable Function GetLocalFromGlobal(ByVal di As DocInfoManagerBase) As String Implements IGlobalLocalConverter.GetLocalFromGlobal
        If di.AbsolutePath Then
            Return di.GlobalDocPath
        End If

        ' An empty stored path maps to "" instead of being joined to the base folder.
        If di.GlobalDocPath = "" Then
            Return ""
        Else
            Return GetLocalFSPath(di.BasePath(), di.GlobalDocPath)
        End If
    End Function

    Public Sub HandleEvent(ByVal ev As controls.NfEvent) Implements IEventHandler.HandleEvent

        ' An event without a manager keeps the manager that was already held.
        If Not ev.MainManager Is Nothing Then
            mm = ev.MainManager
        End If

    End Sub

    Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
        Get
            Return DocSource.File
        End Get
    End Property

    Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
        Get
            Return DocSource.File
        End Get
    End Property

    Public ReadOnly Property IsRemote() As Boolean Implements IBrowser.IsRemote
        Get
            Return False
        End Get
    End Property

    'end of IAC part
End Class

''' <summary>
''' Serves the program's own shortcut (Poi) and hyperlink documents. A shortcut is delegated to its
''' resolved document's provider, and a hyperlink is written out as a .url file or opened through
''' FilterSupport.
''' </summary>
Friend Class BrowserNfManager
    Implements IBrowser
    Implements IEventHandler
    Implements IApplication

    Private mm As MainManager

    Public Sub HandleEvent(ByVal ev As controls.NfEvent) Implements IEventHandler.HandleEvent
        mm = ev.MainManager
    End Sub

    Public Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, _
                ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem

        ' Joins with a literal "\" instead of Path.Combine. A shortcut's resolved document names
        ' its own file.
        If Not pathIncludesFileName AndAlso di.TargetType <> TargetTypeEnum.Poi Then
            ' For a Poi, the target path stays unchanged, because the resolved document's provider
            ' appends its own file name.
            targetPath = targetPath & "\" & IO.Path.GetFileName(di.CopyToName)
        End If

        Dim linkInfo As HyperlinkInfo = HyperlinkInfo.FromString(di.Target)

        Select Case di.TargetType
            Case TargetTypeEnum.Poi
                Dim rdi As DocInfoManagerBase = di.GetResolvedDi()
                ' The resolved document is always copied, never moved, because False is passed
                ' whatever the move argument was.
                Return rdi.ProviderBrowser.CopyToFileSystem(rdi, targetPath, pathIncludesFileName, False, alreadyExists)

            Case TargetTypeEnum.Hyperlink
                ' This writes an Internet Shortcut file that holds the link's URL. An existing
                ' file is not overwritten; alreadyExists is set instead. Other target types return
                ' the path without writing anything.
                If Not File.Exists(targetPath) Then
                    Dim sw As StreamWriter = File.CreateText(targetPath)
                    sw.WriteLine("[InternetShortcut]")
                    sw.WriteLine("URL=" & linkInfo.ToUrl(False))
                    sw.Close()
                Else
                    alreadyExists = True
                End If

        End Select

        Return targetPath
    End Function

    Public Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
    End Function

    Public Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements IBrowser.GetDocName
        ' The name is the resolved document's display name made file-system compatible, with
        ' ".url" appended.
        Return Util.MakeStringFileSystemCompatible(di.GetResolvedDi().SpecialDisplayName, False) & ".url"
    End Function

    Public Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser

        ' A Poi is opened as an internal hyperlink, and a Hyperlink passes "norm:" plus its target
        ' to AutomaticOpen. Other types do nothing, and the result is False.
        If di.TargetType = TargetTypeEnum.Poi Then
            Dim linkInfo As HyperlinkInfo = HyperlinkInfo.FromString(di.Target)
            mm.PerformInternalOpenHyperlink(linkInfo)

        ElseIf di.TargetType = TargetTypeEnum.Hyperlink Then
            FilterSupport.AutomaticOpen(mm.Form, "norm:" & di.Target)

        End If

    End Function

    Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IBrowser.IsAppSupported
        ' The process name is matched without regard to case.
        Return (String.Compare(processName, "NormMgr4", True) = 0)
    End Function

    <NonGuiThread()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IBrowser.IsDocSupported
        ' Only URLs starting with "norm:" in any case are supported, and all others fall through
        ' to the default False.
        If URL.ToLower.StartsWith("norm:") Then
            Return True
        End If

    End Function

    Public Function GetTargetTypeName(ByVal targetType As TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
        ' Target types not listed here give Nothing.
        Select Case targetType
            Case TargetTypeEnum.Hyperlink
                Return "Hyperlink"
            Case TargetTypeEnum.BrokenLink
                Return "Broken Link"
            Case TargetTypeEnum.Poi
                Return "Shortcut"
        End Select
    End Function

    Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
        ' Only Hyperlink is offered as a target type, even though GetTargetTypeName also names
        ' Broken Link and Shortcut.
        Return New Integer() {CInt(TargetTypeEnum.Hyperlink)}
    End Function

    Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
        LocateInBrowser(di)
    End Function

    Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
        Get
            Return DocSource.File
        End Get
    End Property

    Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
        Get
            Return DocSource.File
        End Get
    End Property

    Public ReadOnly Property IsRemote() As Boolean Implements IBrowser.IsRemote
        Get
            Return False
        End Get
    End Property
End Class

Friend Class BrowserURL
    Implements IBrowser
    Implements IEventHandler

    Private Form As Form

    Public Sub HandleEvent(ByVal ev As controls.NfEvent) Implements IEventHandler.HandleEvent
        Form = ev.MainManager.Form
    End Sub

    Public Function IsAppSupported(ByVal processName As String) As Boolean Implements apps.IBrowser.IsAppSupported

    End Function

    <NonGuiThread()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements apps.IBrowser.IsDocSupported
        ' Only absolute, well-formed URI strings are accepted.
        Return Uri.IsWellFormedUriString(URL, UriKind.Absolute)
    End Function

    Public Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements apps.IBrowser.DeleteDocument
    End Function

    Public Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements apps.IBrowser.CopyToFileSystem
    End Function

    Public Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean Implements apps.IBrowser.LocateInBrowser
        ' Passing -1 lets any process take the foreground, so the browser that gets opened can
        ' come to the front.
        WinAPI.AllowSetForegroundWindow(-1)

        Dim url As String = di.DocPath

        ' A Link target becomes a fragment: DocPath "page.htm" with Target "sec" opens
        ' "page.htm#sec". An empty target adds nothing.
        If di.TargetType = TargetTypeEnum.Link AndAlso Not Util.IsBlank(di.Target) Then
            url &= "#" & di.Target
        End If

        Return FilterSupport.AutomaticOpen(Form, url)
    End Function

    Public Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements apps.IBrowser.GetDocName
        ' The Uri constructor throws on a relative or malformed DocPath. The returned name is the
        ' path component with escapes such as %20 decoded.
        Dim docUri As New Uri(di.DocPath)
        Return docUri.GetComponents(UriComponents.Path, UriFormat.Unescaped)
    End Function

    Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As apps.DocSource Implements apps.IBrowser.DefaultAction
        Get
            If di.DocType = DocTypeEnum.Web Then
                Return DocSource.Web
            Else
                Return DocSource.File
            End If
        End Get
    End Property

    Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As apps.DocSource Implements apps.IBrowser.IconSource
        Get
            ' Unknown documents whose path ends in ".mht", in any case, also take their icon from
            ' the web source.
            If di.DocType = DocTypeEnum.Web OrElse _
                    (di.DocType = DocTypeEnum.Unknown AndAlso Not di.DocPath Is Nothing AndAlso _
                    di.DocPath.EndsWith(".mht", StringComparison.OrdinalIgnoreCase)) Then
                Return DocSource.Web
            Else
                Return DocSource.File
            End If
        End Get
    End Property

    Public ReadOnly Property IsRemote() As Boolean Implements apps.IBrowser.IsRemote
        Get
            ' Of the three providers here, only this one reports remote documents.
            Return True
        End Get
    End Property
End Class


Friend Class FileProviderBase
    ''' <summary>
    ''' The name returned is the last segment of DocPath. It is "" for a null document, a null path,
    ''' a path that ends in a separator or a path that GetFileName rejects.
    ''' </summary>
    Public Overridable Function GetDocName(ByVal di As DocInfoManagerBase) As String
        'returns the name of the document to be used on the filesystem
        Dim DocName As String = ""

        'In case there is no document
        If di Is Nothing Then
            Return ""
        End If

        If di.DocPath Is Nothing Then
            Return DocName
        End If

        'Try and get the last part of a filename from the absolute path
        Try
            DocName = System.IO.Path.GetFileName(di.DocPath)
        Catch ex As Exception
            'Probably no filename was present, therefore leave it blank
        End Try

        Return DocName
    End Function

    Public Overridable Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean
        Return Util.UndoableDeleteFile(di.DocPath, True, True)
    End Function

    Public Overridable Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, _
            ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String
        ' Only the last segment of CopyToName is used as the file name.
        If Not pathIncludesFileName Then
            targetPath = Path.Combine(targetPath, Path.GetFileName(di.CopyToName))
        End If

        ' If the target already exists, nothing is copied, alreadyExists is set and the path is
        ' still returned.
        If Not File.Exists(targetPath) Then
            If move Then
                File.Move(di.DocPath, targetPath)
            Else
                ' The overwrite flag never takes effect here, because the target was just found to
                ' be absent.
                File.Copy(di.DocPath, targetPath, True)
            End If

            Dim fi As New FileInfo(targetPath)
            ' This mask clears bit 0, the FileAttributes.ReadOnly flag (1), and keeps every other
            ' attribute, so the copied or moved file ends up writable.
            Const REMOVE_READ_ONLY = &HFFFFFFFE

            'remove read only flag (bug in .NET)
            fi.Attributes = fi.Attributes And REMOVE_READ_ONLY
            Return targetPath
        Else
            'Did not overwrite anything
            alreadyExists = True
            Return targetPath
        End If
    End Function
End Class

End Namespace

Friend Class Old_IAC_Code
End Class
