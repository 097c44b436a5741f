' Exposes a project window to COM clients so they can add document references, read and jump to
' the current node, query project folders and open a structure file through IPersistFile or a file
' drop. Calls arrive on non-GUI threads and are guarded by NormApp.CheckThreadingModel and by the
' check that mm.ComObject still points back to this instance. The actual work is passed on in one
' of two ways: as ComCmdAttach or ComCmdHyperlink commands through NormApp.DoCommandAsync, which
' HandleCommand routes by type, or through Form.Invoke. References added between TransactionStart
' and TransactionCommit collect in TransactionList and are sent as one batch. Instances made by
' the class factory start without a main manager and become bound only when Load reaches
' PerformLoad.
Option Compare Text

Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices
Imports elvobex.lib
Imports elvobex.manager.languages


Namespace COM


''' <summary>
''' No class interface is generated, so COM clients see only the interfaces implemented below; the
''' Guid and ProgId identify the coclass when it is registered.
''' </summary>
<ClassInterface(ClassInterfaceType.None), Guid("4D925AF5-9D74-49BF-BEA7-D88D2494D4DA"), ProgId("NormMgr4.Structure"), ComVisible(True)> _
Public Class [Structure]
    Implements IStructure
    Implements System.Runtime.InteropServices.ComTypes.IPersistFile
    Implements COMDefs.IDropTarget
    '----------

    Private mm As MainManager

    ''' <summary>
    ''' The IID of IStructure, which the class factory hands out.
    ''' </summary>
    Friend Const StructureIID As String = "5837550A-B65D-4956-A925-D8B94A3D5AB2"

    ''' <summary>
    ''' Nothing means no transaction is open, and TransactionRunning is derived from exactly that. A
    ''' list means AddReference calls are queued here instead of being attached one by one.
    ''' </summary>
    Private TransactionList As List(Of DocInfoManagerCOM)

#Region " Interface Methoden "

    '-----------------

    <NonGuiThread> _
    Friend Sub TransactionCommit() Implements IStructure.TransactionCommit
        ' Exits silently on a threading-model failure, when this instance is no longer its main
        ' manager's COM object, or when no transaction is open.
        If Not NormApp.CheckThreadingModel() Then Exit Sub
        If mm.ComObject IsNot Me Then Exit Sub
        If Not TransactionRunning Then Exit Sub

        ' The whole batch goes out as a single attach command, even when it is empty;
        ' PerformAttach then returns at its Count = 0 check. Clearing the list afterwards closes
        ' the transaction, so later AddReference calls attach at once.
        StartAttachGUIAsync(TransactionList)
        TransactionList = Nothing
    End Sub

    '----------

    <NonGuiThread> _
    Friend Sub TransactionStart() Implements IStructure.TransactionStart
        If Not NormApp.CheckThreadingModel() Then Exit Sub
        If mm.ComObject IsNot Me Then Exit Sub

        ' Starting a transaction while one is open commits the pending references first, so they
        ' are not lost when the list is replaced.
        If TransactionRunning Then TransactionCommit()

        TransactionList = New List(Of DocInfoManagerCOM)
    End Sub

#End Region


    '----------------------
    Friend ReadOnly Property MainManager() As MainManager
        Get
            Return mm
        End Get
    End Property
    '-----------------------------------

    Friend Function IsValidObject() As Boolean
        ' The check dereferences mm, so it needs an instance that was bound by the constructor or
        ' by PerformLoad.
        Return (mm.ComObject Is Me)
    End Function

    '-----------------

    <NonGuiThread> _
    Friend Sub AddReference(Optional ByVal Provider As NormApp.ProviderEnum = NormApp.ProviderEnum.Unknown, Optional ByVal DocType As NormApp.DocTypeEnum = NormApp.DocTypeEnum.DocUnknown, Optional ByVal DocPath As String = "", Optional ByVal RefType As NormApp.TargetTypeEnum = NormApp.TargetTypeEnum.TargetTypeNone, Optional ByVal RefName As String = "", Optional ByVal RefDate As Object = Nothing, Optional ByVal Title As String = "", Optional ByVal RefComment As String = "", Optional ByVal RefCommentFormat As NormApp.TextFormatEnum = NormApp.TextFormatEnum.PlainText, Optional ByVal AddToHistory As Boolean = True, Optional ByVal RemoveAfterTransport As Boolean = False, Optional ByVal ShowAttachBox As Boolean = False, Optional ByVal ShowInTree As Boolean = False, Optional ByVal SourceProvider As NormApp.ProviderEnum = NormApp.ProviderEnum.Unknown, Optional ByVal SourcePath As String = "") Implements IStructure.AddReference
        ' The COM entry point adds only the threading-model check; internal callers use
        ' InternalAddReference directly and skip it.
        If Not NormApp.CheckThreadingModel() Then Exit Sub
        InternalAddReference(Provider, DocType, DocPath, RefType, RefName, RefDate, Title, RefComment, RefCommentFormat, AddToHistory, RemoveAfterTransport, ShowAttachBox, ShowInTree, SourceProvider, SourcePath)

    End Sub

    '----------

    <NonGuiThread> _
    Friend Sub InternalAddReference(Optional ByVal Provider As NormApp.ProviderEnum = NormApp.ProviderEnum.Unknown, Optional ByVal DocType As NormApp.DocTypeEnum = NormApp.DocTypeEnum.DocUnknown, Optional ByVal DocPath As String = "", Optional ByVal RefType As NormApp.TargetTypeEnum = NormApp.TargetTypeEnum.TargetTypeNone, Optional ByVal RefName As String = "", Optional ByVal RefDate As Object = Nothing, Optional ByVal Title As String = "", Optional ByVal RefComment As String = "", Optional ByVal RefCommentFormat As NormApp.TextFormatEnum = NormApp.TextFormatEnum.PlainText, Optional ByVal AddToHistory As Boolean = True, Optional ByVal RemoveAfterTransport As Boolean = False, Optional ByVal ShowAttachBox As Boolean = False, Optional ByVal ShowInTree As Boolean = False, Optional ByVal SourceProvider As NormApp.ProviderEnum = NormApp.ProviderEnum.Unknown, Optional ByVal SourcePath As String = "")
        ' Any exception while the reference is being built goes to the debug display and is not
        ' passed back to the COM caller.
        Try
            If mm.ComObject IsNot Me Then Exit Sub

            Dim di As New DocInfoManagerCOM(mm)
            With di
                .DocPath = DocPath
                .ProviderID = Provider
                .DocType = DocType
                .SourcePath = SourcePath
                .SourceProviderID = SourceProvider

                ' When the caller passes Unknown, the provider is inferred from the path and doc
                ' type, and the detection writes directly into di's fields. The source provider is
                ' inferred the same way, independently.
                If Provider = NormApp.ProviderEnum.Unknown Then
                    AttachUiManager.DetectProviderType(.ProviderID, .DocPath, .DocType)
                End If

                If SourceProvider = NormApp.ProviderEnum.Unknown Then
                    AttachUiManager.DetectProviderType(.SourceProviderID, .SourcePath, .DocType)
                End If

                ' Doc type detection runs after provider detection, so it works on the provider
                ' values already filled in on di.
                If DocType = NormApp.DocTypeEnum.DocUnknown Then
                    AttachUiManager.DetectDocType(di, mm.DocOperations)
                End If


                .TargetType = RefType
                .Target = RefName
                .AddDate = RefDate

                ' Maps the COM enum onto the internal one. Any value other than HtmlOrig or Html,
                ' including an out-of-range one, becomes PlainText.
                If RefCommentFormat = NormApp.TextFormatEnum.HtmlOrig Then
                    .AddTextFormat = GlobalDeclarations.TextFormatEnum.HtmlOrig
                ElseIf RefCommentFormat = NormApp.TextFormatEnum.Html Then
                    .AddTextFormat = GlobalDeclarations.TextFormatEnum.Html
                Else
                    .AddTextFormat = GlobalDeclarations.TextFormatEnum.PlainText
                End If

                ' An empty title leaves the default display name in place; PerformConversions may
                ' still set one later for web or MAPI items.
                If Title <> "" Then .SpecialDisplayName = Title

                .AddComment = RefComment

                .ShowAttachBox = ShowAttachBox
                .RemoveAfterTransfer = RemoveAfterTransport
                .ShowInTree = ShowInTree


                ' Conversions must run last, because they read and rewrite the paths, Target,
                ' comment and display name set above.
                PerformConversions(di)
            End With

            ' Finalisierung der Referenz

            If TransactionRunning Then
                ' Inside a transaction the reference waits for TransactionCommit. Otherwise a
                ' one-element list is dispatched immediately.
                TransactionList.Add(di)
            Else
                Dim dil As New List(Of DocInfoManagerCOM)
                dil.Add(di)
                StartAttachGUIAsync(dil)
            End If


        Catch ex As Exception
            AppServices.DebugDisplayException(Nothing, ex, GlobalDeclarations.NormDebug, False, Nothing, True)
        End Try
    End Sub

    '-----------------

    <NonGuiThread> _
    Public ReadOnly Property TransactionRunning() As Boolean
        Get
            Return TransactionList IsNot Nothing
        End Get
    End Property

    '----------------------------------

    <NonGuiThread> _
    Friend Sub PerformPathConversions(ByRef provider As GlobalDeclarations.ProviderEnum, ByRef path As String)
        ' Filepath normalizing, and conversions
        If provider = GlobalDeclarations.ProviderEnum.ProvWww AndAlso _
           path.StartsWith("file:///") Then

            Dim u As New Uri(path)
            path = u.LocalPath
            provider = GlobalDeclarations.ProviderEnum.ProvFS
        End If
        If provider = GlobalDeclarations.ProviderEnum.ProvFS AndAlso _
           path <> "" Then

            ' For a path such as "/c/dir/f.txt", the character at index 2 is "/", so a colon is
            ' inserted to give "/c:/dir/f.txt" before the path is parsed as a file URI. Any
            ' exception leaves path with whatever changes were made before it, including a
            ' Substring failure on a path shorter than three characters.
            If path.StartsWith("/") Then
                Try
                    If path.Substring(2, 1) = "/" Then
                        path = path.Insert(2, ":")
                    End If
                    Dim u As New Uri("file:///" & path)
                    path = u.LocalPath
                Catch
                End Try
            End If

            ' Every non-empty file-system path is normalized, whether or not it was converted
            ' above.
            path = Util.NormalizePath(path)

        End If

    End Sub

    '-----------------------------------

    <NonGuiThread> _
    Friend Sub PerformConversions(ByVal di As DocInfoManager)
        With di
            ' VB copies ByRef arguments back even when they are members, so the converted provider
            ' and path end up on di.
            PerformPathConversions(.ProviderID, .DocPath)
            PerformPathConversions(.SourceProviderID, .SourcePath)

            ' When the option to store file-system sources is off, such a source is dropped
            ' completely.
            If .SourceProviderID = GlobalDeclarations.ProviderEnum.ProvFS AndAlso Not GlobalDeclarations.Options.StoreFileSystemSource Then
                .SourceProviderID = GlobalDeclarations.ProviderEnum.ProvUnknown
                .SourcePath = Nothing
            End If

            If Len(.DocPath) = 0 AndAlso .ProviderID = GlobalDeclarations.ProviderEnum.ProvWww Then
                ' A web item with no path gets fixed localized text 915 as its display name. A
                ' MAPI item without a title gets text 916.
                .SpecialDisplayName = languages.Languages.GetString(915)
            End If

            If .ProviderID = GlobalDeclarations.ProviderEnum.ProvMapi AndAlso Len(.SpecialDisplayName) = 0 Then
                .SpecialDisplayName = languages.Languages.GetString(916)
            End If

            ' Comments always leave this block as HTML: HTML is prepared, plain text is converted
            ' and relabelled, and HtmlOrig is left exactly as given.
            If .AddTextFormat = GlobalDeclarations.TextFormatEnum.Html Then
                If Not String.IsNullOrEmpty(.AddComment) Then
                    .AddComment = HtmlPasteHelper.PrepareHtml(.AddComment)
                End If
            ElseIf .AddTextFormat = GlobalDeclarations.TextFormatEnum.PlainText Then
                .AddComment = Util.PlainText2HTML(.AddComment)
                .AddTextFormat = GlobalDeclarations.TextFormatEnum.Html
            End If

            ' The icon step below runs only if the doc path or the source path is a web item
            ' starting with "http" (case-insensitive); in every other case the GoTo skips it.
            If Not (.ProviderID = GlobalDeclarations.ProviderEnum.ProvWww AndAlso _
                Not IsNothing(.DocPath) AndAlso _
                .DocPath.StartsWith("http", StringComparison.OrdinalIgnoreCase)) Then

                'Nicht synchronisationswürdig
                If Not .SourceProviderID = GlobalDeclarations.ProviderEnum.ProvWww OrElse _
                   IsNothing(.SourcePath) OrElse _
                   Not .SourcePath.StartsWith("http", StringComparison.OrdinalIgnoreCase) Then GoTo EndInetSync
            End If

            '-----------------------------
            ' Synchronisation der Objekte, falls kein Sub-Content gebucht wurde
            If Not Util.IsBlank(.Target) AndAlso _
               .Target.StartsWith("http") Then

                Dim ico As System.Drawing.Image
                ' An http Target is replaced by an icon fetched from that URL with a limit of
                ' 7000. Target is cleared whether or not an icon came back.
                ico = Util.GetIconFromURL(.Target, 7000)

                .Target = ""
                .TargetType = GlobalDeclarations.TargetTypeEnum.TargetTypeNone

                If Not ico Is Nothing Then
                    Dim ico2 As New ImageUnion
                    ico2.Image = ico
                    .SpecialIcon = ico2
                End If
            End If
EndInetSync:

            ' For hyperlinks the fragment moves into Target. DocPath is split after SourcePath, so
            ' if both carry a "#", the DocPath fragment wins.
            If .DocType = GlobalDeclarations.DocTypeEnum.DocHyperlink Then
                If .SourceProviderID = GlobalDeclarations.ProviderEnum.ProvWww Then
                    SplitHtmlAnchor(.SourcePath, .Target, .TargetType)
                End If

                If .ProviderID = GlobalDeclarations.ProviderEnum.ProvWww Then
                    SplitHtmlAnchor(.DocPath, .Target, .TargetType)
                End If
            End If
        End With
    End Sub

    '------------------

    Protected Sub SplitHtmlAnchor(ByRef url As String, ByRef target As String, ByRef targetType As GlobalDeclarations.TargetTypeEnum)
        ' With url "page.html#sec2", IndexOf returns 9, target becomes "sec2" and url becomes
        ' "page.html". Only the first "#" splits; a url without one leaves all three arguments
        ' unchanged.
        If url Is Nothing Then Exit Sub

        Dim i As Integer = url.IndexOf("#")
        If i >= 0 Then
            targetType = GlobalDeclarations.TargetTypeEnum.TargetTypeHtmlBookmark
            target = url.Substring(i + 1)
            url = url.Substring(0, i)
        End If
    End Sub

    ''' <summary>
    ''' Used by LoadAsync to marshal PerformLoad onto the form's thread.
    ''' </summary>
    Private Delegate Sub StringComDelegate(ByVal fileName As String)

    <NonGuiThread> _
    Private Sub StartAttachGUIAsync(ByVal dil As List(Of DocInfoManagerCOM))
        ' The command carries this instance so that it can be routed back to HandleCommand, which
        ' performs the attach.
        Dim cmd As New ComCmdAttach
        cmd.ComStructure = Me
        cmd.Dil = dil

        NormApp.DoCommandAsync(cmd)
    End Sub

    '---------------

    Friend Sub HandleCommand(ByVal cmd As NormApp.ComCommand)
        ' Commands for an instance no longer bound to its main manager are dropped, and command
        ' types other than the two below are ignored.
        If Not IsValidObject() Then Exit Sub

        If TypeOf cmd Is ComCmdAttach Then
            With DirectCast(cmd, ComCmdAttach)
                PerformAttach(.Dil)
            End With
        ElseIf TypeOf cmd Is ComCmdHyperlink Then
            With DirectCast(cmd, ComCmdHyperlink)
                PerformGotoHyperlink(.Info)
            End With
        End If
    End Sub

    '-------

    Private Class ComCmdAttach
        Inherits NormApp.ComCommand

        Friend Dil As List(Of DocInfoManagerCOM)
    End Class

    '---------------------------------

    Private Class ComCmdHyperlink
        Inherits NormApp.ComCommand

        Friend Info As HyperlinkInfo
    End Class

    '-------------

    Friend Class DocInfoManagerCOM
        Inherits DocInfoManager
        ' How the COM caller asked for the reference to be attached (AddReference).
        Friend ShowAttachBox As Boolean
        Friend RemoveAfterTransfer As Boolean
        Friend ShowInTree As Boolean

        Friend Sub New(ByVal mm As MainManager)
            MyBase.New(mm)

            ' References added over COM are always marked as absolute paths.
            AbsolutePath = True
        End Sub
    End Class

    Private Function PerformAttach(ByVal dil As List(Of DocInfoManagerCOM)) As AppServices.ContextSwitchResultEnum
        ' Only a missing COM license is reported to the user. The checks below (closed database,
        ' no add right, no full structure UI) exit silently.
        If Not mm.UserAccess.AllowCOM Then
            AppServices.MsgBox2(mm.Form, languages.Languages.GetString("AlertNoComLicense"), MsgBoxStyle.Information, Nothing)
            Exit Function
        End If


        'Sicherheitsvalidierung
        If Not mm.db.ConnectionOpen OrElse _
           Not mm.UserAccess.AddReference OrElse _
           Not mm.FullStructureUiPresent Then Exit Function


        If dil.Count = 0 Then Exit Function

        For Each dim_ As DocInfoManagerCOM In dil
            ' Connected files are resolved for each reference; the last flag is set when the
            ' reference should be removed after transfer or is a MAPI document. NormalizeBasePath
            ' runs after resolution.
            mm.DocOperations.AutoArchiv.ResolveConnectedFiles(dim_, False, False, False, False, dim_.RemoveAfterTransfer Or dim_.DocTypeIsMapi)
            dim_.NormalizeBasePath()
        Next

        ' The attach box appears only for a single reference that asked for it, and exceptions
        ' from the box are swallowed. Otherwise the whole list is attached using the ShowInTree
        ' and RemoveAfterTransfer of its first element.
        If dil.Count = 1 AndAlso dil(0).ShowAttachBox Then
            ' Eintragsmaske mit PreInit starten
            Try
                mm.DoShowAttachBox(dil(0), Nothing, dil(0).RemoveAfterTransfer, dil(0).ShowInTree, False)

            Catch ex As Exception
            End Try
        Else
            'GUI-Start important!
            mm.DocOperations.AttachDocList(dil, dil(0).ShowInTree, dil(0).RemoveAfterTransfer)

            ' Brings the main window forward after the attach.
            mm.Form.Activate()
        End If

    End Function

    '---------------

    <ComVisible(False)> _
    Friend Sub RegisterStructureFile(ByVal filePath As String)
        ' The returned handle is kept so that UnregisterStructure can revoke the registration.
        structureRotHandle = COMInterop.RegisterActiveFile(Me, filePath)
    End Sub

    Private structureRotHandle As UInteger
    '-------------

    <ComVisible(False)> _
    Friend Sub UnregisterStructure()
        ' Zero means nothing is registered; resetting to zero makes a second call do nothing.
        If structureRotHandle <> 0 Then
            COMInterop.RevokeActiveObject(structureRotHandle)
        End If
        structureRotHandle = 0
    End Sub
    '-------------

    <NonGuiThread> _
    Friend Sub New(ByVal mm As MainManager)
        Me.mm = mm
    End Sub

    '-------------

    <NonGuiThread> _
    Friend Sub New()
        ' Instances are created only through the MainManager constructor or
        ' SharedGetStructureForIPersistFile.
        Throw New NotSupportedException("Elvobex Manager 4.0 does not currently support the direct creation of new Structure classes.")
    End Sub

    '--------------

    Public ReadOnly Property Application() As INormApp Implements IStructure.Application
        Get
            ' Does not depend on mm: it returns the hub's COM object, or Nothing when the
            ' threading check fails.
            If Not NormApp.CheckThreadingModel() Then
                Return Nothing
            Else
                Return AppMain.Hub.ComObject
            End If
        End Get
    End Property

#Region " Interface Methoden "

    Friend Sub GetClassID(ByRef pClassID As Guid) Implements System.Runtime.InteropServices.ComTypes.IPersistFile.GetClassID
        ' The class ID comes from the Guid attribute on this class.
        pClassID = GetType([Structure]).GUID
    End Sub

    <NonGuiThread> _
    Friend Sub GetCurFile(ByRef ppszFileName As String) Implements System.Runtime.InteropServices.ComTypes.IPersistFile.GetCurFile
        Try
            ' Reports the database file of whichever main manager is active, not necessarily this
            ' instance's. On an exception the argument is left unchanged.
            ppszFileName = AppMain.Hub.ActiveMainManager.db.DBFile

        Catch ex As Exception
        End Try
    End Sub



    <NonGuiThread> _
    Friend Function IsDirty() As Integer Implements System.Runtime.InteropServices.ComTypes.IPersistFile.IsDirty
        ' Returns a fixed value whatever the state.
        Return -1
    End Function

#End Region

    '---------------------------------------

    ' Interface IPersistFile
    <NonGuiThread> _
    Friend Sub Load(ByVal pszFileName As String, ByVal dwMode As Integer) Implements System.Runtime.InteropServices.ComTypes.IPersistFile.Load
        ' Returns at once and ignores dwMode. LoadAsync runs on a thread-pool thread through
        ' BeginInvoke, so the COM caller is not blocked while the application starts.
        Dim del As New LoadAsyncDelegate(AddressOf LoadAsync)
        del.BeginInvoke(pszFileName, Nothing, Nothing)
    End Sub
    Private Delegate Sub LoadAsyncDelegate(ByVal fileName As String)

    <NonGuiThread> _
    Private Sub LoadAsync(ByVal fileName As String)
        ' Polls every 300 until the active main form has a handle and has started (while its
        ' handle is being made, Invoke would run PerformLoad on this thread). It gives up silently
        ' once 45000 have passed on Util.GetTickCount, and the file is not opened.
        Dim tm As Long = Util.GetTickCount
        Do While AppMain.Hub.ActiveMainManager Is Nothing OrElse _
           AppMain.Hub.ActiveMainManager.Form Is Nothing OrElse _
           Not AppMain.Hub.ActiveMainManager.Form.IsHandleCreated OrElse _
           Not AppMain.Hub.ActiveMainManager.StartupComplete
            If Util.GetTickCount - tm > 45000 Then Return
            WinAPI.Sleep(300)
        Loop

        Dim del As New StringComDelegate(AddressOf PerformLoad)
        ' Invoke blocks this pool thread until PerformLoad has finished on the form's thread.
        AppMain.Hub.ActiveMainManager.Form.Invoke(del, fileName)
    End Sub

    '--------------
    Private Sub PerformLoad(ByVal filePath As String)
        ' Lets pending messages run before a new main manager is requested.
        System.Windows.Forms.Application.DoEvents()
        ' Rebinds this instance to a fresh blank main manager. If none is available, the instance
        ' stays unbound and the file is not opened.
        mm = AppMain.Hub.GetBlankInstance()
        If mm Is Nothing Then Exit Sub

        ' The preset must happen before OpenProject, so that the mm.ComObject Is Me guards in the
        ' other members pass for this instance.
        mm.PresetComObject(Me)

        ' Das neue Projekt importieren
        Dim fo As New ProjectFileManager.FileOpenInfo
        fo.FilePath = filePath
        fo.NewWindow = True

        mm.OpenProject(fo, Me)
    End Sub

    ''' <summary>
    ''' Save and SaveCompleted accept the call and do nothing.
    ''' </summary>
    Friend Sub Save(ByVal pszFileName As String, ByVal fRemember As Boolean) Implements System.Runtime.InteropServices.ComTypes.IPersistFile.Save
    End Sub

    '---------------------------------------

    Friend Sub SaveCompleted(ByVal pszFileName As String) Implements System.Runtime.InteropServices.ComTypes.IPersistFile.SaveCompleted
    End Sub
    ' End Interface IPersistFile
    '-----------------------------------

    ' Interface IDropTarget
    Friend Function DragEnter(ByVal pDataObj As System.Runtime.InteropServices.ComTypes.IDataObject, ByVal grfKeyState As Integer, ByVal pt1 As Integer, ByVal pt2 As Integer, ByRef pdwEffect As System.Windows.Forms.DragDropEffects) As Integer Implements COMDefs.IDropTarget.DragEnter

    End Function

    '--------------
    Friend Function DragLeave() As Integer Implements COMDefs.IDropTarget.DragLeave

    End Function

    '--------------------

    Friend Function DragOver(ByVal grfKeyState As Integer, ByVal pt1 As Integer, ByVal pt2 As Integer, ByRef pdwEffect As System.Windows.Forms.DragDropEffects) As Integer Implements COMDefs.IDropTarget.DragOver

    End Function

    ''' <summary>
    ''' The three other drop handlers leave pdwEffect alone and return 0. Drop reads a file name
    ''' from the data object and opens it as if IPersistFile.Load had been called.
    ''' </summary>
    Friend Function Drop(ByVal pDataObj As System.Runtime.InteropServices.ComTypes.IDataObject, ByVal grfKeyState As Integer, ByVal pt1 As Integer, ByVal pt2 As Integer, ByRef pdwEffect As System.Windows.Forms.DragDropEffects) As Integer Implements COMDefs.IDropTarget.Drop

        ' From Connect object (without hyperlink)
        Dim sFNames As String
        Dim wFormat As Integer
        Dim format As FORMATETC, medium As STGMEDIUM
        Dim ptrHGlobal As IntPtr
        Dim ptrMem As IntPtr

        Try
            ' Windows-Format
            wFormat = WinAPI.RegisterClipboardFormat("FileNameW")
            format.cfFormat = CType(wFormat, Short)
            format.tymed = TYMED.TYMED_HGLOBAL
            ' lindex -1 requests all of the data, and DVASPECT_CONTENT requests the content
            ' itself.
            format.lindex = -1
            format.dwAspect = DVASPECT.DVASPECT_CONTENT
            pDataObj.GetData(format, medium)

            ptrHGlobal = medium.unionmember
            ptrMem = COMDataTransfer.GlobalLock(ptrHGlobal)
            ' Reads a null-terminated UTF-16 string from the locked global memory; the memory is
            ' unlocked before the medium is released.
            sFNames = Marshal.PtrToStringUni(ptrMem)
            ptrMem = IntPtr.Zero
            COMDataTransfer.GlobalUnlock(ptrHGlobal)

            COMDefs.ReleaseStgMedium(medium)

        Catch ex As Exception
        End Try

        ' If anything above threw, sFNames stays Nothing, and VB compares Nothing as equal to "",
        ' so nothing is loaded. The mode value is ignored by Load.
        If sFNames <> "" Then Load(sFNames, 2)
    End Function
    ' End Interface IDropTarget

    '--------------------------

    <ComVisible(False), NonGuiThread> _
    Public Shared Function SharedGetStructureForIPersistFile() As IStructure
        ' The new instance has no main manager; it gets one only in PerformLoad.
        Return New [Structure](Nothing)
    End Function

#Region " Interface IStructure "

    ' GetCurrentNode

    <NonGuiThread> _
    Friend Sub GetCurrentNode(ByRef itemGUID As String, ByRef nodeID As Integer, ByRef title As String) Implements IStructure.GetCurrentNode
        If Not NormApp.CheckThreadingModel() Then Exit Sub
        If mm.ComObject IsNot Me Then Exit Sub

        Dim info As New HyperlinkInfo
        ' Runs synchronously. If the form is missing or its handle is not created yet, info keeps
        ' its defaults and those are returned.
        StartGetHyperlink(info)

        With info
            ' The null-conditional gives Nothing when there is no item; otherwise the GUID is
            ' formatted with braces ("B").
            itemGUID = .ItemGUID?.ToString("B")
            nodeID = .NodeID
            title = .Title
        End With
    End Sub

    '--------

    <NonGuiThread> _
    Friend Sub StartGetHyperlink(ByVal infoObj As Object)
        Dim info As HyperlinkInfo = DirectCast(infoObj, HyperlinkInfo)

        ' The lock serializes concurrent COM callers, and it stays held while Invoke waits for the
        ' form's thread.
        SyncLock Me
            If mm Is Nothing Then Exit Sub
            If mm.Form Is Nothing Then Exit Sub
            If mm.Form.IsHandleCreated Then
                Dim del As New GetHyperlinkDelegate(AddressOf PerformGetHyperlink)
                mm.Form.Invoke(del, info)
            End If
        End SyncLock
    End Sub
    Private Delegate Function GetHyperlinkDelegate(ByVal ih As HyperlinkInfo) As AppServices.ContextSwitchResultEnum

    '--------

    Private Function PerformGetHyperlink(ByVal info As HyperlinkInfo) As AppServices.ContextSwitchResultEnum
        ' With the database closed, info is left unfilled.
        If Not mm.db.ConnectionOpen Then Exit Function

        With mm.Form.ListTabControl.SiblingListControl
            .GetHyperlinkInfo(info)
        End With
    End Function

    '--------

    Private Function PerformGotoHyperlink(ByVal info As HyperlinkInfo) As Object
        ' Runs when HandleCommand receives a ComCmdHyperlink posted by InternalGotoNode.
        If Not mm.db.ConnectionOpen Then Exit Function
        mm.PerformInternalOpenHyperlink(info)
    End Function

#End Region

    ' GotoNode
    <NonGuiThread> _
    Friend Sub GotoNode(ByRef itemGUID As String, ByRef nodeID As Integer) Implements IStructure.GotoNode
        If Not NormApp.CheckThreadingModel() Then Exit Sub
        ' Navigation is queued, so GotoNode returns before the node is shown, and its ByRef
        ' arguments are never changed.
        InternalGotoNode(itemGUID, nodeID)
    End Sub

    '----------
    Friend Sub InternalGotoNode(ByRef itemguid As String, ByRef nodeid As Integer)
        If mm.ComObject IsNot Me Then Exit Sub

        Dim cmd As New ComCmdHyperlink
        Dim info As New HyperlinkInfo
        With info
            .NodeID = nodeid
            ' An empty or null item GUID leaves ItemGUID unset, so navigation relies on the node
            ' ID alone.
            If Not String.IsNullOrEmpty(itemguid) Then
                .ItemGUID = New GuidString(itemguid)
            End If
        End With

        cmd.ComStructure = Me
        cmd.Info = info

        NormApp.DoCommandAsync(cmd)

    End Sub

#Region " Public Properties "

    Public ReadOnly Property InboxFolder() As String Implements IStructure.InboxFolder
        Get
            Try
                ' With no project loaded the result is "". Otherwise the folder is created if
                ' missing and then returned. On an exception the message is shown asynchronously
                ' and the property falls through to return Nothing; the other folder properties
                ' and Title follow the same pattern.
                If Not mm.IsProjectLoaded Then Return ""

                Dim ret As String = mm.DocOperations.FileInboxFolder

                Util.CreateFolder(ret)

                Return ret

            Catch ex As Exception
                AppServices.MsgBox2Async(ex.Message, MsgBoxStyle.Exclamation, Nothing)
            End Try
        End Get
    End Property

    Public ReadOnly Property ProjectFolder() As String Implements IStructure.ProjectFolder
        Get
            Try
                If Not mm.IsProjectLoaded Then Return ""

                Dim ret As String = mm.DocOperations.DocFolder

                Util.CreateFolder(ret)

                Return ret

            Catch ex As Exception
                AppServices.MsgBox2Async(ex.Message, MsgBoxStyle.Exclamation, Nothing)
            End Try
        End Get
    End Property

    Public ReadOnly Property AutoFolder() As String Implements IStructure.AutoFolder
        Get
            Try
                If Not mm.IsProjectLoaded Then Return ""

                Dim ret As String = mm.DocOperations.AutoFolder

                Util.CreateFolder(ret)

                Return ret

            Catch ex As Exception
                AppServices.MsgBox2Async(ex.Message, MsgBoxStyle.Exclamation, Nothing)
            End Try
        End Get
    End Property
    Public ReadOnly Property Title() As String Implements IStructure.Title
        Get
            Try
                If Not mm.IsProjectLoaded Then Return ""

                Return mm.GetTitle(False)

            Catch ex As Exception
                AppServices.MsgBox2Async(ex.Message, MsgBoxStyle.Exclamation, Nothing)
            End Try
        End Get
    End Property
    Public ReadOnly Property WindowHandle() As Integer Implements IStructure.WindowHandle
        Get
            Try
                If Not mm.IsProjectLoaded Then Return 0
                ' The cross-thread check is switched off only while the handle is read from this
                ' non-GUI thread, and the Finally block restores it even if the read throws.
                Dim tmp As Boolean = Control.CheckForIllegalCrossThreadCalls
                Control.CheckForIllegalCrossThreadCalls = False
                Dim ret As IntPtr
                Try
                    ret = mm.Project.Gui.Handle
                Finally
                    Control.CheckForIllegalCrossThreadCalls = tmp
                End Try

                ' The handle is narrowed to Integer for the COM signature.
                Return ret.ToInt32

            Catch ex As Exception
                AppServices.MsgBox2Async(ex.Message, MsgBoxStyle.Exclamation, Nothing)
            End Try
        End Get
    End Property

#End Region

    '###################################################################################################################
    Friend Class MyClassFactory
        Implements IClassFactory

        ' IClassFactory
        <NonGuiThread> _
        Friend Function CreateInstance(ByVal pUnkOuter As System.IntPtr, ByRef riid As System.Guid, ByRef ppvObject As System.IntPtr) As Integer Implements IClassFactory.CreateInstance
            ' Clearing the output first means every failure return leaves a null pointer.
            ppvObject = IntPtr.Zero

            ' Aggregation is refused.
            If pUnkOuter <> IntPtr.Zero Then Return &H80040110 ' CLASS_E_NOAGGREGATION

            ' For the IStructure IID or any of three other fixed IIDs, a new unbound instance is
            ' created. It is always returned as its IStructure pointer, whichever of these IIDs
            ' was requested.
            If riid = New Guid(StructureIID) OrElse _
               riid = New Guid("00000000-0000-0000-C000-000000000046") OrElse _
               riid = New Guid("00000122-0000-0000-C000-000000000046") OrElse _
               riid = New Guid("0000010b-0000-0000-C000-000000000046") Then
                ppvObject = Marshal.GetComInterfaceForObject([Structure].SharedGetStructureForIPersistFile(), GetType(IStructure))

                Return elvobex.lib.Constants.S_OK
            Else
                Return &H80004002 ' E_NOINTERFACE
            End If

        End Function
        ''' <summary>
        ''' Server locking is not tracked; the call always reports success.
        ''' </summary>
        Friend Function LockServer(ByVal lockIt As Boolean) As Integer Implements IClassFactory.LockServer
            Return elvobex.lib.Constants.S_OK
        End Function

    End Class

End Class

End Namespace
