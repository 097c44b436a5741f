' Resolves the project's document folders, maps provider IDs and document types to browser and
' application plugin objects, and runs the document actions built on them: open, print, check out,
' export, zip, shell drop, delete and attach. HandleEvent must see the StartApp event first,
' because that sets mm, the index folder name and both plugin dictionaries. DetermineDocFolder
' fills the cached folder fields and ResetDocFolder clears them. Option Compare Text makes VB
' string comparisons with = and <> in this file case-insensitive, but String methods such as
' StartsWith are not affected.
Option Compare Text

Imports System.IO
Imports elvobex.lib
Imports elvobex.lib.AppServices
Imports elvobex.manager.languages

Friend Class DocOperations
#Region "Internal Manager"
    ''' <summary>
    ''' Assigned only when HandleEvent receives StartApp; every member that dereferences mm depends
    ''' on that event having been handled first.
    ''' </summary>
    Protected mm As MainManager

    ''' <summary>
    ''' Used by ExportDocs to name each day's export subfolder as eight digits: year, then month,
    ''' then day.
    ''' </summary>
    Public Const ExportFolderDateFormat As String = "yyyyMMdd"
#End Region

#Region "Plugins"
    ''' <summary>
    ''' Fallback used by GetBrowserInterface when a provider has no IBrowser entry; set in
    ''' InitDocHandlers.
    ''' </summary>
    Public DefaultBrowser As apps.IBrowser
    ''' <summary>
    ''' Fallback used by GetAppInterface; InitDocHandlers sets it to the same AppDefault object
    ''' registered under DocTypeEnum.None.
    ''' </summary>
    Public DefaultApp As apps.IApplication

    ''' <summary>
    ''' Keyed by ProviderEnum and filled by InitDocHandlers. ListDictionary.Add throws on a
    ''' duplicate key, so registering a second time would fail.
    ''' </summary>
    Friend ProviderBrowsers As New Collections.Specialized.ListDictionary
    ''' <summary>
    ''' Keyed by DocTypeEnum. Some objects here are also registered as provider browsers, and
    ''' HandleEvent forwards events to both dictionaries.
    ''' </summary>
    Friend DocApplications As New Collections.Specialized.ListDictionary
#End Region

#Region "Sub Classes"

    Public ReadOnly AutoArchiv As New AutoArchiv
    Public ReadOnly DocListManager As New DocListManager
    Public ReadOnly ExternalDocDetector As New ExternalDocDetector
#End Region

#Region "File and Folder Management"
    ''' <summary>
    ''' The Static locals belong to this Shared property, so one lazily read value serves every
    ''' instance. The lock makes the shell folder query run once. Because initialized is set before
    ''' the query, a query that throws leaves later calls returning Nothing instead of retrying.
    ''' </summary>
    Public Shared ReadOnly Property RecentDocsFolder() As String
        Get
            Static lockObject As New Object
            Static initialized As Boolean
            Static recentFolder As String
            SyncLock lockObject
                If Not initialized Then
                    initialized = True
                    recentFolder = ShellFolders.GetShellFolder(ShellFolders.CSIDL_RECENT, False)
                End If
                Return recentFolder
            End SyncLock

        End Get
    End Property

    ''' <summary>
    ''' Filled by DetermineDocFolder and cleared by ResetDocFolder, except myIndexFolderName. That
    ''' one is set from a language string at StartApp and survives resets.
    ''' </summary>
    Protected myDocFolder, myAutoFolder, myAutoFolderName, myLocalInboxFolder, myIndexFolder, myIndexFolderName As String
    <NonGuiThread()> ReadOnly Property AutoFolder() As String
        Get
            Return myAutoFolder
        End Get
    End Property
    ReadOnly Property AutoFolderName() As String
        Get
            Return myAutoFolderName
        End Get
    End Property
    <NonGuiThread()> ReadOnly Property LocalInboxFolder() As String
        Get
            Return myLocalInboxFolder
        End Get
    End Property

    ''' <summary>
    ''' Ensures a usable project folder exists and records it in the project options so
    ''' DetermineDocFolder's first branch applies afterwards. It first needs a non-empty title,
    ''' taken from mm.GetTitle or forced through a repeating input box and saved as the database
    ''' title. It then prompts with DefaultProjectFolder joined to that title and tries to create
    ''' the folder. An empty answer, as from Cancel, never passes Directory.Exists, so neither loop
    ''' can be left without a valid entry.
    ''' </summary>
    Protected Sub PromptForProjectFolder()
        Dim prompt$, defaultText$
        defaultText = mm.GetTitle(True)
        If defaultText = "" Then
            Do
                prompt = Languages.GetString("DlgPromptForStructureName")
                defaultText = InputBox(prompt, Languages.GetString("DlgPromptForStructureNameTitle"), "")
            Loop While defaultText = ""
            mm.db.Properties.Title = defaultText
        End If

        Dim exc As Exception
        Dim projectFolder As String
        Do
            ' The global modal switch is activated on each pass and deactivated in Finally, so the
            ' pair stays balanced when Continue Do or an exception leaves the block.
            AppServices.ShowingGlobalModalWindowSwitch.Activate()
            Try
                prompt = Languages.GetString("DlgPromptForProjectFolder")
                projectFolder = InputBox(prompt, Languages.GetString("DlgPromptForProjectFolderTitle"), Util.ConcatPaths(Options.DefaultProjectFolder, defaultText))
                Try
                    Util.CreateFolder(projectFolder)
                Catch ex As Exception
                    exc = ex
                    ' Continue Do jumps to the Loop While test; the folder was not created, so
                    ' Directory.Exists fails and the prompt repeats.
                    Continue Do
                End Try
            Finally
                AppServices.ShowingGlobalModalWindowSwitch.Deactivate()
            End Try
        Loop While Not Directory.Exists(projectFolder)
        mm.ProjectOpts.DocFolder = projectFolder
        mm.ProjectOpts.UseDocFolder = True

    End Sub

    ''' <summary>
    ''' Returns Nothing while no database connection is open or no project options are loaded.
    ''' Otherwise it returns the cached value, which is itself Nothing until DetermineDocFolder has
    ''' run.
    ''' </summary>
    <NonGuiThread()> ReadOnly Property DocFolder() As String
        Get
            If Not (mm.db.ConnectionOpen AndAlso mm.ProjectOpts IsNot Nothing) Then
                Return Nothing
            End If

            Return myDocFolder
        End Get
    End Property

    ''' <summary>
    ''' Chooses the global file inbox when the project opts into it, otherwise the local inbox under
    ''' the doc folder. Unlike DocFolder, it reads mm.ProjectOpts without checking for Nothing.
    ''' </summary>
    <NonGuiThread()> ReadOnly Property FileInboxFolder() As String
        Get
            If mm.ProjectOpts.UseFileInboxFolder Then
                Return Options.FileInboxFolder
            End If
            Return myLocalInboxFolder
        End Get
    End Property

    ReadOnly Property MailInboxFolder() As String
        Get
            Return Options.MailInboxFolder
        End Get
    End Property

    ReadOnly Property ExportFolder() As String
        Get

            Return Options.ExportFolder
        End Get
    End Property
    ''' <summary>
    ''' Built by DetermineDocFolder from the doc folder and the language-specific index folder name.
    ''' </summary>
    ReadOnly Property IndexFolder() As String
        Get

            Return Me.myIndexFolder
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Recognizes the open file-based database itself, or its .ldb lock file, among file-system
    ''' documents. For a database at folder\data.mdb, the lock path compared is folder\data.ldb. The
    ''' function has no return type, so paths that match nothing reach the end without Return and
    ''' yield Nothing as an Object.
    ''' </summary>
    <NonGuiThread()> Function IsMyself(ByVal di As DocInfoManager)
        Dim DBFile As String
        If mm.db.IsFileConnection Then
            ' Any failure reading the Jet file path leaves DBFile empty, and the whole check is
            ' skipped.
            Try
                DBFile = mm.db.ActiveJetConnection.FilePath
            Catch
            End Try
        End If
        If DBFile <> "" Then
            If di.ProviderID = ProviderEnum.Explorer Then
                If di.DocPath Is Nothing Then
                    Return False
                End If
                If String.Compare(di.DocPath, DBFile, True) = 0 Then
                    Return True
                ElseIf di.DocPath.EndsWith(".ldb", StringComparison.OrdinalIgnoreCase) Then
                    ' Rebuilds the lock file name from the database's directory and base name; the
                    ' comparison ignores case.
                    If String.Compare(Util.ConcatPaths(Path.GetDirectoryName(DBFile), Path.GetFileNameWithoutExtension(DBFile)) & ".ldb", di.DocPath, True) = 0 Then
                        Return True
                    End If
                End If
            End If

        End If
    End Function

    ''' <summary>
    ''' Rewrites every record that points at the old global path so it points at the new one, after
    ''' flushing pending edits. Read-only users stop before any change. A database exception is
    ''' reported, yet both change-history transports still run afterwards.
    ''' </summary>
    Public Sub DoChangeAllDocInstances(ByVal di As DocInfoManager, ByVal newDi As DocInfoManager)


        mm.DoPersistData()
        If mm.UserAccess.ReadOnly Then
            Return
        End If
        Try
            mm.db.Search.ReplacePath(di.ProviderID, di.GlobalDocPath, newDi.GlobalDocPath, mm.Form.DetailControl.Record)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        End Try
        Me.AutoArchiv.TransportChangeHistoryExternal(di, newDi)
        Me.AutoArchiv.TransportChangeHistoryInternal(di, newDi)
    End Sub

    ''' <summary>
    ''' Opens a document through its plugin. Empty input, ProviderID 0 or the Jurafnr type return at
    ''' once. With useDefaultActionSource and a doc that prefers its source, a source clone is
    ''' opened instead. Missing file-system targets produce a message. The doc is recorded in the
    ''' recent list, then Explorer, Out and Remote docs go to their document application, while all
    ''' other providers locate the doc in their browser. Every exception goes to HandleDBException,
    ''' and GC.Collect runs in all cases.
    ''' </summary>
    Public Sub OpenDoc(ByVal di As DocInfoManager, ByVal useDefaultActionSource As Boolean)

        Try
            If di Is Nothing Then
                Return
            End If

            If di.ProviderID = 0 OrElse di.DocType = DocTypeEnum.Jurafnr Then
                Return
            End If

            If useDefaultActionSource Then
                If di.UseSourceForDefaultAction Then
                    ' Only the local variable is replaced, so a caller holding the original object
                    ' does not see the clone.
                    di = DirectCast(di.CreateSourceClone(True), DocInfoManager)
                End If
            End If

            ' Or evaluates both checks; a path counts as present if it is either an existing file
            ' or an existing directory.
            If di.ProviderID = ProviderEnum.Explorer AndAlso
                    Not (File.Exists(di.DocPath) Or Directory.Exists(di.DocPath)) Then
                MsgBox2(mm.Form, Languages.GetString("ErrAttachedFileNotFound", di.DocPath), _
                    MsgBoxStyle.Exclamation, Languages.GetString("ErrAttachedFileNotFoundTitle"))
                Return
            End If

            If di.ProviderID = ProviderEnum.Explorer Then
                DocListManager.AddToRecentDocs(di, False)
            Else
                DocListManager.AttachUiManager.AddRecentDocInUI(di)
            End If
            Dim curTT As TargetTypeEnum = TargetTypeEnum.Unknown
            ' When the stored target type name is the unknown marker, the type is set to Unknown
            ' only for the open call and restored afterwards, so the application receives no
            ' target it cannot name.
            If di.TargetTypeString = TargetTypeNameUnknown Then
                curTT = di.TargetType
                di.TargetType = TargetTypeEnum.Unknown
            End If
            If di.ProviderID = ProviderEnum.Explorer Or _
                    di.ProviderID = ProviderEnum.Out Or _
                    di.ProviderID = ProviderEnum.Remote Then
                di.DocApplication.Open(di)
            Else
                di.ProviderBrowser.LocateInBrowser(di)
            End If
            If curTT <> TargetTypeEnum.Unknown Then
                di.TargetType = curTT
            End If
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, mm)
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Only file-system documents can be printed, through the shell's print verb. ShellExecute
    ''' returns a value above 32 on success, so 32 or less is treated as failure and reported.
    ''' </summary>
    Public Sub PrintDoc(ByVal di As DocInfoManager)
        If di.ProviderID = ProviderEnum.Explorer Then
            'Start a print operation using the file's print verb.
            Dim retVal As Long = WinAPI.ShellExecute(mm.Form.Handle.ToInt32, "print", di.DocPath, _
                Nothing, Nothing, 1)
            If retVal <= 32 Then
                ' Error, the incoming retVal corresponds to the error code.
                MsgBox2(mm.Form, Languages.GetString("DlgPrintFileError"), _
                    MsgBoxStyle.Critical)

            End If
        End If
    End Sub

    ''' <summary>
    ''' After this, DocFolder, AutoFolder, LocalInboxFolder and IndexFolder return Nothing until
    ''' DetermineDocFolder runs again.
    ''' </summary>
    Public Sub ResetDocFolder()

        myDocFolder = Nothing
        myAutoFolder = Nothing
        myAutoFolderName = Nothing
        myLocalInboxFolder = Nothing
        myIndexFolder = Nothing

    End Sub

    ''' <summary>
    ''' Picks the document root by precedence: an explicit project doc folder, then the directory of
    ''' the Jet database file, then the SQL Server project folder property. If none gives a path,
    ''' the user is prompted, but only on the GUI thread. The Finally block always stores the result
    ''' and derives the auto, local inbox and index folders by joining names onto it with
    ''' Util.ConcatPaths, even when an exception escapes.
    ''' </summary>
    Public Sub DetermineDocFolder()


        Dim DocFolder As String
        Try
            If mm.ProjectOpts.UseDocFolder Then
                DocFolder = mm.ProjectOpts.DocFolder
            ElseIf mm.db.ActiveJetConnection IsNot Nothing Then
                Dim finfo As New FileInfo(mm.db.DBFile)
                DocFolder = finfo.DirectoryName
            ElseIf mm.db.ActiveSqlServerConnection IsNot Nothing Then
                DocFolder = mm.db.Properties.SqlServerProjectFolder
            End If

            If String.IsNullOrEmpty(DocFolder) Then

                ' Off the GUI thread no dialog can be shown, so the project option is reread as it
                ' is and may still be empty.
                If Not mm.Form.InvokeRequired Then
                    PromptForProjectFolder()
                End If

                DocFolder = mm.ProjectOpts.DocFolder

            End If
        Finally
            Me.myDocFolder = DocFolder
            Me.myAutoFolderName = mm.db.Properties.AutoFolderName
            Me.myAutoFolder = Util.ConcatPaths(myDocFolder, myAutoFolderName)
            Me.myLocalInboxFolder = Util.ConcatPaths(myDocFolder, mm.db.Properties.InboxFolderName)
            Me.myIndexFolder = Util.ConcatPaths(myDocFolder, myIndexFolderName)
        End Try
    End Sub
#Region "Event Handling"
    ''' <summary>
    ''' Forwards application events to the parts of this class. On StartApp it first sets mm and
    ''' registers the plugins, which the rest of this method needs. AutoArchiv receives every event;
    ''' the doc list manager and external doc detector receive them only with a GUI. Then every
    ''' registered browser and application that implements IEventHandler gets the event. The Remote
    ''' browser object is also registered under NormfachLink, so if it handles events it receives
    ''' each one twice.
    ''' </summary>
    Friend Sub HandleEvent(ByVal ev As controls.NfEvent)
        Select Case ev.Type
            Case controls.NfEvent.EventTypeEnum.StartApp
                myIndexFolderName = Languages.GetString("IndexFolderName")
                Me.mm = ev.MainManager
                Me.InitDocHandlers()
            Case controls.NfEvent.EventTypeEnum.StartDB
            Case controls.NfEvent.EventTypeEnum.FinishDB
        End Select
        AutoArchiv.HandleEvent(ev)
        If mm.HasGui Then
            DocListManager.HandleEvent(ev)
        End If

        If mm.HasGui Then
            Me.ExternalDocDetector.HandleEvent(ev)
        End If
        Dim en1 As Collections.IDictionaryEnumerator = ProviderBrowsers.GetEnumerator()
        Dim br As Collections.DictionaryEntry
        While en1.MoveNext()
            br = CType(en1.Current, Collections.DictionaryEntry)
            If TypeOf br.Value Is IEventHandler Then
                CType(br.Value, IEventHandler).HandleEvent(ev)
            End If
        End While


        Dim en2 As Collections.IDictionaryEnumerator = DocApplications.GetEnumerator()
        Dim ap As Collections.DictionaryEntry
        While en2.MoveNext()
            ap = CType(en2.Current, Collections.DictionaryEntry)
            If TypeOf ap.Value Is IEventHandler Then
                CType(ap.Value, IEventHandler).HandleEvent(ev)
            End If
        End While
    End Sub
#End Region

#Region "Docinfo Management"
    ''' <summary>
    ''' Providers that do not support locating throw NotImplementedException, which is ignored here;
    ''' other exceptions reach the caller.
    ''' </summary>
    Public Sub LocateDocInBrowser(ByVal di As DocInfoManager)
        Try
            di.ProviderBrowser.LocateInBrowser(di)
        Catch ex As NotImplementedException
            Return
        End Try

    End Sub

    ''' <summary>
    ''' True when Util.GetRelativePath relates the path to the file inbox folder, or to the mail
    ''' inbox folder while that inbox is activated. False only when neither relation exists.
    ''' </summary>
    Function IsExcludedFolder(ByVal path As String) As Boolean
        If (Util.GetRelativePath(path, mm.DocOperations.FileInboxFolder) Is Nothing) Then
            If Not (options.MailInboxFolderActivate AndAlso _
                (Util.GetRelativePath(path, mm.DocOperations.MailInboxFolder) IsNot Nothing)) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Disables any inbox that Util.GetRelativePath relates to the doc folder, turning off the
    ''' project's file inbox or the global mail inbox. One combined warning is shown if either was
    ''' disabled. The file inbox path is computed while UseFileInboxFolder is still set.
    ''' </summary>
    Public Sub CheckFolderSettings()
        Dim showFolderConflictMessage As Boolean
        If Util.GetRelativePath(Me.DocFolder, Me.FileInboxFolder) IsNot Nothing Then
            'not allowed
            mm.ProjectOpts.UseFileInboxFolder = False
            showFolderConflictMessage = True
        End If
        If Util.GetRelativePath(Me.DocFolder, Me.MailInboxFolder) IsNot Nothing Then
            'not allowed
            options.MailInboxFolderActivate = False
            showFolderConflictMessage = True
        End If
        If showFolderConflictMessage Then
            MsgBox2(mm.Form, Languages.GetString("MsgOptsFolderConflict"), MsgBoxStyle.Exclamation, Languages.GetString("MsgOptsFolderConflictTitle"))
        End If

    End Sub

    ''' <summary>
    ''' Registers one plugin object per provider and per document type. Called once from HandleEvent
    ''' on StartApp; a second call would hit duplicate keys.
    ''' </summary>
    Friend Sub InitDocHandlers()

        'Plugin initialization
        ProviderBrowsers.Add(ProviderEnum.Windows, New apps.NullInterface)
        ProviderBrowsers.Add(ProviderEnum.Trainer, New apps.AppTrainer)
        ProviderBrowsers.Add(ProviderEnum.Out, New apps.AppOutlook)
        ProviderBrowsers.Add(ProviderEnum.Juris, New apps.AppJuris)
        ProviderBrowsers.Add(ProviderEnum.url, New apps.BrowserURL)
        ProviderBrowsers.Add(ProviderEnum.Remote, New apps.BrowserNfManager)
        ProviderBrowsers.Add(ProviderEnum.Explorer, New apps.BrowserFileSystem)
        DefaultBrowser = New apps.BrowserUnknown


        DocApplications.Add(DocTypeEnum.Jurafnr, New apps.NullInterface)
        DocApplications.Add(DocTypeEnum.PDF, New apps.AppAcrobat)
        DocApplications.Add(DocTypeEnum.DOC, New apps.AppWord)
        DocApplications.Add(DocTypeEnum.XLS, New apps.AppExcel)
        DocApplications.Add(DocTypeEnum.PPT, New apps.AppPowerPoint)

        DocApplications.Add(DocTypeEnum.Message, New apps.AppOutlook)
        DocApplications.Add(DocTypeEnum.Training, New apps.AppTrainer)
        DocApplications.Add(DocTypeEnum.JurisLink, New apps.AppJuris)
        ' Shares the Remote browser object rather than creating a new one, so this document type
        ' and the Remote provider use the same instance.
        DocApplications.Add(DocTypeEnum.NormfachLink, ProviderBrowsers(ProviderEnum.Remote))

        DocApplications.Add(DocTypeEnum.HTML, New apps.AppIE)
        DocApplications.Add(DocTypeEnum.None, New apps.AppDefault)

        ' The AppDefault object registered for DocTypeEnum.None doubles as the fallback for
        ' unknown types.
        DefaultApp = CType(DocApplications(DocTypeEnum.None), apps.IApplication)

    End Sub

    ''' <summary>
    ''' Looks up the application for a document type. Any type value with bit 128 set is folded to
    ''' 128, so all such custom types share the handler registered there; for example, 130 And 128
    ''' gives 128. A missing key or a failed cast leaves app as Nothing, and DefaultApp is returned.
    ''' </summary>
    Public Function GetAppInterface(ByVal DocType As DocTypeEnum) As apps.IApplication
        If (CInt(DocType) And 128) > 0 Then
            'bind also custom message types to outlook
            DocType = CType(128, DocTypeEnum)
        End If
        Dim app As apps.IApplication
        Try
            app = CType(DocApplications.Item(DocType), apps.IApplication)
        Catch ex As Exception
            'skip DocTypes not in dictionary
        End Try
        If app Is Nothing Then
            Return DefaultApp
        End If
        Return app
    End Function

    ''' <summary>
    ''' TryCast turns a missing key or a non-IBrowser entry into Nothing, and DefaultBrowser is then
    ''' returned.
    ''' </summary>
    Public Function GetBrowserInterface(ByVal ProviderID As ProviderEnum) As apps.IBrowser
        Dim brow As apps.IBrowser = TryCast(ProviderBrowsers.Item(ProviderID), apps.IBrowser)
        If brow Is Nothing Then Return DefaultBrowser
        Return brow
    End Function

    ''' <summary>
    ''' Derives a display name from the plugin's type name by removing every "App" and "Browser"
    ''' substring. BrowserFileSystem gives "FileSystem", AppOutlook gives "Outlook", and the
    ''' fallback BrowserUnknown gives "Unknown".
    ''' </summary>
    Public Function GetProviderName(ByVal ProviderID As ProviderEnum) As String

        Dim brow As Object = GetBrowserInterface(ProviderID)

        Dim name As String = TypeName(brow)
        'remove postfixes
        Return name.Replace("App", "").Replace("Browser", "")

    End Function

    ''' <summary>
    ''' Opens the document attached to a tree node and writes the node's doc info back afterwards.
    ''' Node 0 or a node without a record does nothing. An empty basePath makes paths absolute. With
    ''' bResolveSoftlink the linked target is opened instead of the link. The write-back runs inside
    ''' a transaction, is rolled back on failure, and is skipped for resolved softlinks, source
    ''' swaps and records that IsLockedForWrite reports as locked.
    ''' </summary>
    Public Sub OpenAttachedFileByNodeId(ByVal nodeID As Integer, ByVal basePath As String, ByVal bResolveSoftlink As Boolean, ByVal useDefaultAction As Boolean)


        If nodeID = 0 Then
            Return
        End If

        Dim nodeRecord As db.StructureRecord = mm.db.TreeModel.FetchNodeWithItem(nodeID, DataFeaturesEnum.Attach, CursorType.Static)
        If Not nodeRecord.HasRecord Then
            Return
        End If
        Try
            ' If a read-write lock throws RecordLockedException, an exclusive lock is attempted
            ' instead; an exception from that second attempt reaches the caller.
            nodeRecord.TryLock(ReadWriteEnum.ReadWrite, False)
        Catch ex As db.RecordLockedException
            nodeRecord.TryLock(ReadWriteEnum.Exclusive, False)
        End Try

        Dim outerDi As New DocInfoManager(Me.mm)
        outerDi.StaticBaseFolder = basePath
        If basePath = "" Then
            outerDi.AbsolutePath = True
        End If
        outerDi.ReadFromDb(nodeRecord)

        Dim innerDi As DocInfoManager
        If bResolveSoftlink Then
            innerDi = DirectCast(outerDi.GetResolvedDi, DocInfoManager)
        Else
            innerDi = outerDi
        End If
        'next functions alter DB, so save uneditable infomanager...
        Dim doSwap As Boolean = useDefaultAction AndAlso innerDi.UseSourceForDefaultAction

        OpenDoc(innerDi, useDefaultAction)

        If Not innerDi.IsResolvedSoftlink AndAlso Not doSwap AndAlso
            Not nodeRecord.IsLockedForWrite Then
            Dim t As db.Transaction = mm.db.PrepareTransaction(New UIActionInfo(Languages.GetString("CmdEditNode"), Nothing))
            Try
                t.Begin()
                outerDi.SaveToDB(nodeRecord)
                nodeRecord.Update(False, False)
                t.Commit()
            Catch ex As Exception
                If t.Running Then
                    t.Rollback()
                End If
                StructureOperations.HandleDBException(ex, mm)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Copies a document into the file inbox and opens the copy. Copy errors and name collisions
    ''' are reported and stop the action, and an empty target path stops it silently. The opened doc
    ''' is a clone rebased on the inbox folder whose global path is just the copied file's name.
    ''' </summary>
    Public Sub CheckOut(ByVal di As DocInfoManager)
        Dim collided As Boolean
        Dim targetFile As String
        Dim linkDi As DocInfoManager
        Try
            targetFile = di.ProviderBrowser.CopyToFileSystem(di, Me.FileInboxFolder, False, False, collided)

        Catch ex As Exception
            MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Exclamation, Languages.GetString("CmdCheckOut"))
            Return
        End Try

        If collided Then
            MsgBox2(mm.Form, Languages.GetString("AlertCopyToFileExists"), MsgBoxStyle.Exclamation, Languages.GetString("AlertCopyToFileExistsTitle"))

            Return
        End If

        If targetFile = "" Then
            Return
        ElseIf collided Then
            Return
        End If
        'drop DiRef
        linkDi = DirectCast(di.CreateClone(False), DocInfoManager)
        linkDi.ChangeBase(False, Me.FileInboxFolder, True)
        linkDi.GlobalDocPath = Path.GetFileName(targetFile)
        Me.OpenDoc(linkDi, False)
    End Sub

#End Region

#Region "Shell-Drop"
    ''' <summary>
    ''' Launches the target program with every path wrapped in double quotes and separated by
    ''' spaces. For example, a.txt and b.txt become "a.txt" "b.txt".
    ''' </summary>
    Private Sub PassAsParameters(ByVal files As Collections.Specialized.StringCollection, ByVal targetPath As String)
        Dim filesA(files.Count - 1) As String
        files.CopyTo(filesA, 0)
        Dim params As String = Chr(34) & (Join(filesA, Chr(34) & " " & Chr(34))) & Chr(34)
        Process.Start(targetPath, params)
    End Sub

    ''' <summary>
    ''' Hands the file-system documents of a list to a target program. Docs from other providers are
    ''' ignored, and an empty result is reported. A simulated shell drop is tried first. If it
    ''' fails, files spread over several folders without a shell ID list are refused with a message;
    ''' otherwise the paths are passed as command-line arguments.
    ''' </summary>
    Public Sub PerformShellDrop(ByVal list As DocInfoList, ByVal targetFilePath As String, ByVal createShellIdList As Boolean, ByVal actionName As String)
        'create id list
        Dim Files As New Collections.Specialized.StringCollection
        Dim di As DocInfoManager
        For Each di In list
            If di.ProviderID = ProviderEnum.Explorer Then
                Files.Add(di.DocPath)
            End If
        Next
        If Files.Count = 0 Then
            MsgBox2(mm.Form, Languages.GetString("ErrNoDocs"), MsgBoxStyle.Information, actionName)
            Return
        End If
        Dim multiFolders As Boolean
        'Try shell id list copy...
        Dim emulateSuccess As Boolean = COMInterop.EmulateFileDrop(Files, targetFilePath, createShellIdList, multiFolders)
        If Not emulateSuccess Then
            'Application can't receive shell idl, pass directly as parameters
            If multiFolders And Not createShellIdList Then
                MsgBox2(mm.Form, Languages.GetString("ErrMultiFolders"), MsgBoxStyle.Information, actionName)
            Else
                PassAsParameters(Files, targetFilePath)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Unlike PerformShellDrop, this first exports every document to a fresh export folder, so docs
    ''' from any provider can be dropped. It always requests a shell ID list. Nothing or an empty
    ''' collection from ExportDocs means cancel or failure, and nothing is launched.
    ''' </summary>
    Public Sub PerformShellDrop2(ByVal list As DocInfoList, ByVal targetFilePath As String, ByVal actionName As String)
        'create export files
        Dim Files As Collections.Specialized.StringCollection = ExportDocs(list, False, False)
        If Files Is Nothing Then
            Return
        End If
        If Files.Count = 0 Then
            Return
        End If
        Dim multiFolders As Boolean
        'Try shell id list copy...
        Dim emulateSuccess As Boolean = COMInterop.EmulateFileDrop(Files, targetFilePath, True, multiFolders)
        If Not emulateSuccess Then
            'Application can't receive shell idl, pass directly as parameters
            PassAsParameters(Files, targetFilePath)

        End If

    End Sub

    ''' <summary>
    ''' Writes each listed file into a new zip at level 6, showing progress. Each file is read fully
    ''' into memory, named by its file name only, and stamped with the current time rather than its
    ''' own. Entry names use the OEM code page. Empty paths are skipped but still advance the
    ''' counter. Cancel finishes and deletes the partial zip and returns False. An exception closes
    ''' the streams, shows the message and returns Nothing, which this Boolean function yields as
    ''' False.
    ''' </summary>
    Protected Function ZipFiles(ByVal files As Collections.Specialized.StringCollection, ByVal targetFilePath As String) As Boolean
        Dim ActionName As String = CStr(Languages.GetString2("ActZip", False, _
            files.Count <> 1))

        Dim prog As IProgressUI = mm.Form.ProgressUI
        prog.SetTitle(ActionName)
        prog.BeginUI(True)
        prog.SetMaxProgress(files.Count, True)

        Dim s As ICSharpCode.SharpZipLib.Zip.ZipOutputStream = Nothing
        Dim fs As FileStream = Nothing
        Try
            ' Sets a library-wide default, so it affects every later zip operation in the process,
            ' not just this one.
            ICSharpCode.SharpZipLib.Zip.ZipConstants.DefaultCodePage = WinAPI.GetOEMCP
            Dim crc As New ICSharpCode.SharpZipLib.Checksum.Crc32()
            s = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(targetFilePath))
            s.SetLevel(6) ' 0-9, 9 being the highest level of compression

            Dim filePath As String
            Dim c As Integer
            For Each filePath In files
                c += 1
                If String.IsNullOrEmpty(filePath) Then
                    Continue For
                End If
                prog.SetInfo(Languages.GetString("ActZipDetail", c, files.Count))
                fs = File.OpenRead(filePath)
                Dim buffer As Byte() = New Byte(CInt(fs.Length - 1)) {}
                fs.Read(buffer, 0, buffer.Length)
                Dim entry As New ICSharpCode.SharpZipLib.Zip.ZipEntry(ICSharpCode.SharpZipLib.Zip.ZipEntry.CleanName(Path.GetFileName(filePath)))

                entry.DateTime = DateTime.Now
                entry.Size = fs.Length
                fs.Close()
                crc.Reset()
                crc.Update(buffer)
                entry.Crc = crc.Value
                s.PutNextEntry(entry)
                s.Write(buffer, 0, buffer.Length)
                prog.UpdateProgress(1)
                If prog.QueryCancel() Then

                    prog.EndUI()
                    Try
                        s.Finish()
                        s.Close()
                        File.Delete(targetFilePath)
                        Return False
                    Catch ex As Exception
                        Return False
                    End Try

                End If

            Next
            s.Finish()
            s.Close()
        Catch ex As Exception
            Try
                If fs IsNot Nothing Then fs.Close()
                If s IsNot Nothing Then s.Close()
            Catch
            End Try
            prog.EndUI()
            MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Exclamation, ActionName)

            Return Nothing
        End Try
        prog.EndUI()
        Return True
    End Function
    ''' <summary>
    ''' Asks once for confirmation, with singular or plural wording. No returns False and deletes
    ''' nothing. Yes attempts an undoable delete of each file, sets encounteredProblem for any
    ''' failure and still returns True. The ByRef flag is only ever set to True, so the caller must
    ''' initialize it.
    ''' </summary>
    Public Function DeleteFiles(ByVal list As System.Collections.IList, ByRef encounteredProblem As Boolean, ByVal deleteConnectedNfFolders As Boolean) As Boolean

        Dim actName As String = CStr(Languages.GetString2("CmdFilesDelete", True, list.Count <> 1))
        Dim promptText As String = CStr(Languages.GetString2("PromptFilesDelete", True, list.Count <> 1, list.Count))
        If MsgBox2(mm.Form, promptText, MsgBoxStyle.Question Or _
            MsgBoxStyle.YesNo, actName) = MsgBoxResult.Yes Then
            Dim di As DocInfoManager
            For Each di In list
                If Not InternalDeleteDoc(di, True, deleteConnectedNfFolders) Then
                    encounteredProblem = True
                End If

            Next
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes the file, then the folder AutoArchiv reports as connected to it, whose result is
    ''' ignored. Returns True only when the file delete succeeds; otherwise it ends without Return,
    ''' which gives False.
    ''' </summary>
    Protected Function InternalDeleteDoc(ByVal di As DocInfoManager, ByVal undoable As Boolean, ByVal enableNfFolder As Boolean) As Boolean
        If Util.UndoableDeleteFile(di.DocPath, undoable, True) Then
            'del associated auto folder
            Util.UndoableDeleteFile(Me.AutoArchiv.GetConnectedFolder(di.DocPath, enableNfFolder), undoable, True)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Deletes permanently rather than undoably, and removes the doc from the recent list whether
    ''' or not the delete succeeded.
    ''' </summary>
    Public Sub RemoveTempDoc(ByVal di As DocInfoManager)
        InternalDeleteDoc(di, False, True)
        Me.DocListManager.AttachUiManager.RemoveRecentDocInUI(di)
    End Sub

    Public Sub DoExport(ByVal dil As DocInfoList)
        Me.ExportDocs(dil, True, False)
    End Sub

    ''' <summary>
    ''' Exports the documents into a new folder, zips them to a sibling file named after that folder
    ''' plus .zip, then deletes the exported folder whatever the zip result was. The directory of
    ''' the first exported path is taken as that folder. The zip is shown in Explorer only when
    ''' zipping succeeded.
    ''' </summary>
    Public Sub DoZip(ByVal dil As DocInfoList)
        Dim Files As Collections.Specialized.StringCollection = Me.ExportDocs(dil, False, False)
        If Files Is Nothing Then
            Return
        End If
        If Files.Count = 0 Then
            Return
        End If
        If String.IsNullOrEmpty(Files(0)) Then
            Return
        End If
        Dim targetPath As String = Path.GetDirectoryName(Files(0))
        Dim targetFilePath As String = targetPath & ".zip"
        Dim zipSuc As Boolean = Me.ZipFiles(Files, targetFilePath)
        Try
            GC.Collect()
            Directory.Delete(targetPath, True)
        Catch ex As Exception
            'do not sweat
        End Try
        If Not zipSuc Then
            Return
        End If
        apps.BrowserFileSystem.ShowInExplorer(targetFilePath, False)
    End Sub

    ''' <summary>
    ''' Copies the unique documents of a list into a new dated subfolder of the export folder, made
    ''' unique by Util.GetFreeFolderName. It returns the paths of the copies, despite the variable's
    ''' name. Providers throwing NotImplementedException are skipped silently. Other per-document
    ''' errors ask OK or Cancel, and Cancel returns the paths copied so far. Setup failures return
    ''' Nothing. Silent mode suppresses all dialogs and uses an empty progress UI.
    ''' </summary>
    Public Function ExportDocs(ByVal dil As DocInfoList, ByVal showInExplorer As Boolean, ByVal silent As Boolean) As Collections.Specialized.StringCollection
        dil = DocInfoList.ToUniqueDocList(dil)
        Dim actionName As String = CStr(Languages.GetString2("ActExport", False, _
            dil.Count <> 1))
        If Not CheckForDocument(dil, actionName) Then
            Return Nothing
        End If
        Try
            Util.CreateFolder(ExportFolder)
        Catch ex As Exception
            If Not silent Then
                AppServices.DisplayException(mm.Form, ex)
            End If
            Return Nothing
        End Try

        Dim folder As String = Today.ToString(ExportFolderDateFormat)
        Dim path1 As String = Path.Combine(ExportFolder, folder)
        Dim targetPath As String = Util.GetFreeFolderName(path1)

        Try
            Util.CreateFolder(targetPath)
        Catch ex As Exception
            If Not silent Then
                AppServices.DisplayException(mm.Form, ex)
            End If
            Return Nothing
        End Try

        Dim prog As IProgressUI
        If silent Then
            prog = New EmptyProgressUI
        Else
            prog = mm.Form.ProgressUI
        End If

        prog.SetTitle(actionName)
        prog.BeginUI(True)
        prog.SetMaxProgress(dil.Count, True)
        prog.SetInfo(actionName)

        Dim exportFailedList As New Collections.Specialized.StringCollection
        Dim c As Integer
        Try
            Dim exportFileName, exportFilePath As String
            For Each di As DocInfoManager In dil
                c += 1
                prog.SetInfo(Languages.GetString("ActExportDetail", c, dil.Count))

                Try
                    ' Each copy gets a free name inside the target folder, so documents with equal
                    ' CopyToName values do not overwrite one another.
                    exportFileName = Util.GetFreeFileName(Path.Combine(targetPath, di.CopyToName))
                    exportFilePath = di.ProviderBrowser.CopyToFileSystem(di, exportFileName, True, False, Nothing)
                    If Not String.IsNullOrEmpty(exportFilePath) Then
                        exportFailedList.Add(exportFilePath)
                    End If
                Catch ex As NotImplementedException
                Catch ex As Exception
                    If Not silent Then
                        If MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, actionName & " - " & TypeName(ex)) <> MsgBoxResult.Ok Then Return exportFailedList
                    End If
                End Try
                prog.UpdateProgress(1)
                ' Cancelling through the progress UI deletes everything exported so far and sets
                ' the result to Nothing, which also stops the Finally block from showing the
                ' folder.
                If prog.QueryCancel Then
                    Try
                        Directory.Delete(targetPath, True)
                    Catch ex As Exception
                        'do not sweat
                    End Try
                    exportFailedList = Nothing
                    Exit For
                End If
            Next
        Catch ex As Exception
            If Not silent Then
                MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Exclamation, ActionName)
            End If
            Return exportFailedList
        Finally
            ' Runs on every exit, including the early Return after an error prompt, so the
            ' progress UI always ends and the folder is shown whenever the result is not Nothing.
            prog.EndUI()
            If exportFailedList IsNot Nothing Then
                If showInExplorer Then
                    elvobex.manager.apps.BrowserFileSystem.ShowExportFolder(targetPath)
                End If
            End If
        End Try

        Return exportFailedList
    End Function

    ''' <summary>
    ''' Returns the none marker when there is no application or the target type is Unknown. It
    ''' returns the unknown marker when the application throws or gives an empty name, and the
    ''' application's own name otherwise.
    ''' </summary>
    Public Shared Function GetTargetTypeName(ByVal iApp As apps.IApplication, ByVal targetType As TargetTypeEnum) As String


        If iApp Is Nothing Then
            Return TargetTypeNameNone
        End If
        If targetType = TargetTypeEnum.Unknown Then
            Return TargetTypeNameNone
        End If
        Dim res As String
        Try
            res = iApp.GetTargetTypeName(targetType)
        Catch ex As Exception
            Return TargetTypeNameUnknown
        End Try
        If String.IsNullOrEmpty(res) Then
            Return TargetTypeNameUnknown
        End If
        Return res
    End Function

    ''' <summary>
    ''' Reports when the list holds no document, using actTitle as the message title, and returns
    ''' the check result.
    ''' </summary>
    Public Function CheckForDocument(ByVal list As DocInfoList, ByVal actTitle As String) As Boolean
        Dim ok As Boolean = DocInfoList.ContainsDocument(list)
        If Not ok Then
            MsgBox2(mm.Form, Languages.GetString("ErrNoDocs"), MsgBoxStyle.Information, actTitle)
        End If
        Return ok
    End Function

#End Region

    ''' <summary>
    ''' The Static dialog is kept between calls, so each opening starts from its previous state,
    ''' with the initial directory taken from Options.LinkFolder. After a successful pick,
    ''' LinkFolder is set to the directory of the first chosen file. Cancel or an empty result
    ''' returns Nothing.
    ''' </summary>
    Protected Function ShowFileAttachDialog(ByVal multipleFiles As Boolean) As DocInfoList
        Static ofd As New OpenFileDialog
        Dim files As New DocInfoList
        With ofd
            .InitialDirectory = Options.LinkFolder
            If multipleFiles Then
                .Title = Languages.GetString("DlgAttachFiles")
            Else
                .Title = Languages.GetString(787)
            End If
            .Filter = Languages.GetString(369)
            .CheckFileExists = True
            .CheckPathExists = True
            .Multiselect = multipleFiles

            If AppServices.ShowModalDialog(mm.Form, ofd) = DialogResult.OK Then
                If multipleFiles Then
                    For Each fileName As String In ofd.FileNames
                        files.Add(DocInfoManager.FromFsPathAuto(mm, fileName))
                    Next
                Else
                    files.Add(DocInfoManager.FromFsPath(mm, ofd.FileName, False, Nothing))
                End If

                If files.Count = 0 Then
                    Return Nothing
                End If
                Options.LinkFolder = IO.Path.GetDirectoryName(CType(files(0), DocInfoManager).DocPath)

            Else
                Return Nothing
            End If
        End With

        Return files
    End Function

    ''' <summary>
    ''' Fills the given doc info in place from a provider-specific prompt. Returns True when
    ''' something was entered and False on cancel or an empty entry. Explorer picks copy their
    ''' fields from the chosen file and are then transported into the doc folder by AutoArchiv. For
    ''' providers without a case, the result stays False, but AddDate is still set.
    ''' </summary>
    Public Function DoAttachDialog(ByVal di As DocInfoManager, ByVal provider As ProviderEnum) As Boolean

        Select Case provider
            Case ProviderEnum.Explorer, ProviderEnum.UpperExplorer
                Dim files As DocInfoList = ShowFileAttachDialog(False)
                If files Is Nothing OrElse files.Count = 0 Then Return False
                Dim linkDi As DocInfoManager = CType(files(0), DocInfoManager)

                di.SpecialDisplayName = ""
                di.ProviderID = linkDi.ProviderID
                di.DocType = linkDi.DocType
                di.DocPath = linkDi.DocPath
                di.Target = linkDi.Target
                di.TargetType = linkDi.TargetType
                'Transport files to project dir if needed

                AutoArchiv.Transport(di, Me.DocFolder, False, False, False, False, False)
                DoAttachDialog = True
            Case ProviderEnum.Juris
                Dim jur As String = InputBox(Languages.GetString("DlgAttachJuris"), Languages.GetString(351))
                If jur = "" Then
                    Return False
                End If
                di.ProviderID = ProviderEnum.Juris
                di.DocType = DocTypeEnum.JurisLink
                di.DocPath = ""
                di.Target = jur
                di.SpecialDisplayName = jur
                DoAttachDialog = True
            Case ProviderEnum.url
                Dim enteredUrl As String = InputBox(Languages.GetString("DlgAttachURL"), Languages.GetString(351))
                If Not enteredUrl = "" Then
                    If enteredUrl.StartsWith("www") Then enteredUrl = "http://" & enteredUrl

                    di.ProviderID = ProviderEnum.url
                    di.DocType = DocTypeEnum.None
                    di.DocPath = enteredUrl
                    di.SpecialDisplayName = enteredUrl
                    DoAttachDialog = True
                Else
                    Return False
                End If
        End Select
        di.AddDate = Now

    End Function

    Public Sub DoFastAttach(ByVal inTree As Boolean)
        mm.Form.AttachUi.AttachFromHistory(inTree)
    End Sub

    ''' <summary>
    ''' Every type except Jurafnr requires the user's AddReference right; otherwise the single doc
    ''' is wrapped in a list and attached.
    ''' </summary>
    Public Sub AttachDoc(ByVal di As DocInfoManager, ByVal inTree As Boolean)

        If di.DocType <> DocTypeEnum.Jurafnr And Not mm.UserAccess.AddReference Then Return
        Dim list As New DocInfoList
        list.Add(di)
        Me.AttachDocList(list, inTree, False)
    End Sub

#Region "attach SubControl called from class not control"
    ''' <summary>
    ''' The list must not be empty, because the first entry is read through late binding to choose
    ''' the action name. An Explorer doc with an absolute path gets the new-copy wording, and any
    ''' other doc gets the generic reference wording. Connected files are refreshed before the
    ''' insert. The third argument passed to the insert operation is False only when inserting into
    ''' the tree with Shift held.
    ''' </summary>
    Public Sub AttachDocList(ByVal dil As System.Collections.IList, ByVal inTree As Boolean, ByVal move As Boolean)

        Dim actionName As String

        If CBool(dil(0).ProviderID = ProviderEnum.Explorer AndAlso dil(0).AbsolutePath) Then
            actionName = CStr(Languages.GetString2("CmdNewCopy", False, False))
        Else
            actionName = CStr(Languages.GetString2("CmdRefGeneric", False, False))
        End If

        Me.RefreshConnectedFiles(dil, move)
        Dim done As Boolean = mm.ActiveStructureControl.PerformNewDelegateOperation(actionName, _
            New StructureOperation.MemoryListProvider(dil, True), _
            Not (inTree AndAlso (Control.ModifierKeys And Keys.Shift) = 0), False, move, inTree)

    End Sub
    ''' <summary>
    ''' Holding Ctrl while the dialog closes attaches the chosen files in the tree.
    ''' </summary>
    Public Overloads Sub DoAttachFiles()

        Dim files As DocInfoList = Me.ShowFileAttachDialog(True)
        If files Is Nothing Then Exit Sub
        Me.AttachDocList(files, Not ((Control.ModifierKeys And Keys.Control) = 0), False)
    End Sub

    ''' <summary>
    ''' Resolves the files connected to each doc through AutoArchiv; AttachDocList passes its move
    ''' flag here as enableNfFolders.
    ''' </summary>
    Public Sub RefreshConnectedFiles(ByVal dil As System.Collections.IList, ByVal enableNfFolders As Boolean)

        Dim di As DocInfoManager
        For Each di In dil
            Me.AutoArchiv.ResolveConnectedFiles(di, False, False, False, True, enableNfFolders)
        Next
    End Sub
#End Region

End Class
