' Holds process-wide settings, constants and enumerations for the manager, with one setup routine.
' InitializeGlobalVariables runs its steps in a fixed order: resource base name, random seed,
' naming GlobalUIThread, Images.InitImages, then localized names and icon overlays that depend on
' the loaded images. Only a DontCatch raised on the way is caught, and it goes to
' ManagerServices.RegisterStartupError. Most enumerations list a few distinct values followed by
' alias members equal to them, so an alias and its target are the same number and compare equal.
' An enum variable never assigned holds 0, whichever member that is.
Imports elvobex.lib
Imports System.Threading
Imports elvobex.lib.ErrorDisplayForm
Imports elvobex.lib.ex
Imports elvobex.lib.inifiles
Imports elvobex.manager.languages
Imports Util = elvobex.lib.Util
Imports ex = elvobex.lib.ex
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Public Module GlobalDeclarations

    Public Const GlobalNameVorlagendatei = "Template"
    Public Const GlobalIniFileName = "NormMgr4.ini"
    Public Const GlobalConnectedInfoFile = "Elvobex.ini"

    Public Const GlobalRegKey = "Software\Elvobex\Manager\4.0"
    Public Const GlobalRegStructureKey = "Software\Elvobex\Manager\4.0\Structures"

    Public Const GlobalPdfViewerExeName_old = "NFPDFViewer"
    Public Const GlobalPdfViewerExeName = "nfpdf"


    ''' <summary>
    ''' These are Const False, so any If on them is settled at compile time and its other branch
    ''' never runs.
    ''' </summary>
    Public Const GlobalSuppressJuris = False
    Public Const AlwaysRequireLicense = False

    ''' <summary>
    ''' Each prefix includes its trailing colon, so appending a value to it needs no separator.
    ''' </summary>
    Public Const GlobalUrlPrefix = "norm:"
    Public Const GlobalNF4LicensePrefix = "NF4:"
    Public Const GlobalLicenseFileExtension = ".nl4"

    Public Const GlobalDBPasswort = "<DB_PASSWORD>"

    ''' <summary>
    ''' IsBeta is set only by InitializeGlobalVariables. NormDebug decides whether
    ''' CategoriesClass.TransferIcon shows a caught exception through DoDialog.
    ''' </summary>
    Public IsBeta As Boolean
    Public NormDebug As Boolean

    Public AppVersion As Version
    ''' <summary>
    ''' TransferIcon reads Options.AutoCopyIcons and copies nothing unless it is True.
    ''' </summary>
    Public Options As AppOptions
    Public VersionMajor As Integer
    Public VersionMinorHi As Integer
    Public VersionMinorLo As Integer
    Public Build As Integer
    Public OriginalParams As NormParams

    '================================Globale Variable=================================
    ' Globale Variablen Dokumenttyp
    Public GlobalBezStammdatenbank As String
    Public GlobalBeispielDatei As String
    Public GlobalDefaultSuffix As String



    ''' <summary>
    ''' Called once at startup. isBetaVersion is stored before the Try, so IsBeta keeps it even if a
    ''' later step fails. Exceptions other than DontCatch propagate to the caller. In either case
    ''' the steps after the failing one do not run.
    ''' </summary>
    Public Sub InitializeGlobalVariables(isBetaVersion As Boolean)
        IsBeta = isBetaVersion
        Try

            VB6.SetResourceBaseName("Elvobex")

            ' Randomize seeds the Visual Basic Rnd generator from the system timer, so Rnd
            ' sequences differ between runs.
            Randomize()

            ' Thread.Name can be assigned only once: a thread already named (the one a NormApp made
            ' through COM starts the program on) keeps its name.
            If GlobalUIThread.Name Is Nothing Then GlobalUIThread.Name = "UIThread"

            ' This must come before the overlay calls below, which read Images.IconOverlayHardlink
            ' and Images.IconOverlayShortcut.
            Images.InitImages()

            GlobalBezStammdatenbank = languages.Languages.GetString(305)
            ' This is set before the next line, which appends it: if string 618 read Sample,
            ' GlobalBeispielDatei would become Sample.nf4.
            GlobalDefaultSuffix = ".nf4"
            GlobalBeispielDatei = languages.Languages.GetString(618) & GlobalDefaultSuffix
            IconStruct.SetOverlayImageShared(Images.IconOverlayHardlink.ToBitmap())
            IconStruct.SetOverlayImageShortcut(Images.IconOverlayShortcut.ToBitmap())

        Catch ex As DontCatch
            ManagerServices.RegisterStartupError(ex, GetType(GlobalDeclarations).Name)
        End Try

    End Sub

#Region "Const und Enum"
    Public Const TabKeyDocList = "DocList"
    Public Const TabKeySharedNodes = "SharedNodes"
    Public Const TabKeyHistory = "History"
    Public Const TabKeyExtHistory = "ExtHistory"
    Public Const TabKeyMailInbox = "MailInbox"
    Public Const TabKeyFileInbox = "FileInbox"
    Public Const TabKeyExplorer = "Explorer"

    Public Const SI_FOLDER_CLOSED As Short = 3 ' ehemals ICON_NFFOLDER
    Public Const SI_FOLDER_OPEN As Short = 4 ' ehemals ICON_NFFOLDER2
    Public Const SI_RECYCLEBIN_EMPTY As Short = 31

    ''' <summary>
    ''' Levels rise with the value: None 0, Read 1, Write 2. The aliases add no levels, so
    ''' AccessRead, adLockRead and Read are all 1, and ToString on such a value may give any of
    ''' those names.
    ''' </summary>
    Public Enum AccessLevelEnum
        None = 0
        Read = 1
        Write = 2
        ' Names the callers use for the members above.
        AccessNone = None
        adLockNone = None
        AccessRead = Read
        adLockRead = Read
        AccessWrite = Write
        adLockWrite = Write
    End Enum

    ''' <summary>
    ''' Only ReadOnly 0, Transaction 1, UI 2, Default 256 and ComboCursor 3 are distinct values, and
    ''' every alias collapses onto one of them. CursorType.Dynamic = CursorType.Edit is True because
    ''' both are 2. Bracketed names are Visual Basic keywords used as member names.
    ''' </summary>
    Public Enum CursorType
        [ReadOnly] = 0
        Transaction = 1
        UI = 2
        [Default] = 256
        ' Names the callers use for the members above.
        ctReadOnly = [ReadOnly]
        ctStatic = [ReadOnly]
        StaticType = [ReadOnly]
        cursorRead = [ReadOnly]
        cursorNoLookup = [ReadOnly]
        ForwardOnly = [ReadOnly]
        DiscreteCursor = [ReadOnly]
        ctDynamic = UI
        Dynamic = UI
        DynamicType = UI
        ctDynamicWithWriteAccess = UI
        ReadWrite = UI
        keyset = UI
        cursorWrite = UI
        ctUpdatable = UI
        Edit = UI
        Standard = UI
        dynaCursor = UI
        smallCursor = UI
        ForceRebuild = UI
        SearchCursor = UI
        [Static] = UI
        Transactional = Transaction
        ctDefault = [Default]
        ' Meanings no member above has.
        ComboCursor = 3
    End Enum

    ''' <summary>
    ''' These are bit flags combined with Or. FireMoveEvents 1 through AppendToActionList 32 each
    ''' take one bit, and DBEvents is 2 Or 4 = 6. AllFeatures 32767 sets bits 0 to 14 and so covers
    ''' all six, while DefaultFeatures 32768 is bit 15, outside AllFeatures. Aliases equal to
    ''' NoFeatures are 0, so testing a value with And against one of them always gives 0.
    ''' </summary>
    Public Enum DataFeaturesEnum
        FireMoveEvents = 1
        FireRecordLockEvents = 2
        FireRecordEditEvents = 4
        FireUpdateEvents = 8
        CreateUndoListObjOnUpdate = 16
        AppendToActionList = 32
        AllFeatures = 32767
        DefaultFeatures = 32768
        NoFeatures = 0
        ' Names the callers use for the members above.
        Cursor = FireMoveEvents
        Sync = FireRecordLockEvents
        DBEvents = FireRecordLockEvents Or FireRecordEditEvents
        UpdateEvents = FireUpdateEvents
        FireUpdatedEventOnUpdate = FireUpdateEvents
        UndoRedo = CreateUndoListObjOnUpdate
        createUndoEntries = AppendToActionList
        Everything = AllFeatures
        InheritFeatures = DefaultFeatures
        None = NoFeatures
        [Nothing] = NoFeatures
        dtNone = NoFeatures
        NullFeature = NoFeatures
        dbNodesOnly = NoFeatures
        dbStructureRec = NoFeatures
        searchByIndex = NoFeatures
        OnlyImage = createUndoEntries
        SuppressNodeSecurity = NoFeatures
        Attach = NoFeatures
    End Enum

    ''' <summary>
    ''' The document kinds stay at or below bit 9, so masking with Link (&amp;H3FF = 1023, bits 0 to
    ''' 9) keeps them: DocJuris 512 And &amp;H3FF = 512. Members from 1024 on lose bit 10, so
    ''' docTypLink 1024 And &amp;H3FF = 0 and Embedded 1026 And &amp;H3FF = 2.
    ''' </summary>
    Public Enum DocTypeEnum
        DocAny = 0
        DocNone = 1
        DocAcrobat = 2
        DocWord = 3
        DocStructure = 4
        DocHTML = 6
        DocFolder = 8
        DocExcel = 9
        DocPowerPoint = 10
        DocUnknown = 32
        DocMAPI = 128
        DocMapiActivity = 129
        DocMapiAppointment = 130
        DocMapiContact = 131
        DocMapiDistList = 132
        DocMapiNote = 133
        DocMapiPost = 134
        DocMapiMeetingRequest = 135
        DocMapiStickyNote = 136
        DocMapiTask = 137
        DocMapiTaskRequest = 138
        DocMapiReport = 139
        DocTrainerModule = 256
        DocJuris = 512
        ' Names the callers use for the members above.
        None = DocAny
        doctypeAttachment = DocAny
        doctypeNone = DocNone
        nodoc = DocNone
        DocTypeNode = DocNone
        Normal = DocNone
        AppBar = DocNone
        Jurafnr = DocNone
        PDF = DocAcrobat
        dt_pdf = DocAcrobat
        DocTypeAcrobat = DocAcrobat
        DOC = DocWord
        DocTypeWord = DocWord
        normword = DocWord
        DocTypeStructure = DocStructure
        ntStructure = DocStructure
        NormfachLink = DocStructure
        hyperlink = DocStructure
        DocAbstract = DocStructure
        HTML = DocHTML
        Web = DocHTML
        url = DocHTML
        file_url = DocHTML
        file_fs = DocHTML
        fm = DocHTML
        DocTypeWebLink = DocHTML
        DocHyperlink = DocHTML
        directory = DocFolder
        DocTypeFolder = DocFolder
        docTypFolder = DocFolder
        Folder = DocFolder
        XLS = DocExcel
        DocTypeExcel = DocExcel
        PPT = DocPowerPoint
        DocTypePowerpoint = DocPowerPoint
        Unknown = DocUnknown
        DocType_Unknown = DocUnknown
        UNKNOWN_DOCTYPE = DocNone ' a new item, before a document is attached
        file = DocUnknown
        Message = DocMAPI
        Mail = DocMAPI
        outlook_message = DocMAPI
        DocTypeOutlActivity = DocMapiActivity
        DocTypeAppointment = DocMapiAppointment
        DocTypeContact = DocMapiContact
        DocTypeDistributionList = DocMapiDistList
        DocTypeOutlNote = DocMapiNote
        DocTypePost = DocMapiPost
        DocTypeMeeting = DocMapiMeetingRequest
        DocTypeStickyNote = DocMapiStickyNote
        DocTypeTask = DocMapiTask
        DocTypeTaskRequest = DocMapiTaskRequest
        DocTypeReportItem = DocMapiReport
        Training = DocTrainerModule
        DocTypeTrainer = DocTrainerModule
        Juris = DocJuris
        JurisLink = DocJuris
        ' Meanings no member above has.
        Link = &H3FF ' any document kind above, tested with And
        docTypLink = 1024
        docTypVirtual = 1025
        Embedded = 1026
        quickview = 1027
        Rar = 1028
        zip = 1029
        zipfile = 1030
        [Single] = 1031
    End Enum

    ''' <summary>
    ''' Values are distinct reason numbers, not bit flags: DbWritable 1 Or EditStructLicense 2 gives
    ''' 3, which is RecordMarkedEditable. Tier1, Tier2 and Tier3 step by 32 (32, 64, 96) and share
    ''' numbers with reasons, NoDbLoaded being 32 and PdfViewerInstalled 64, so such a value may
    ''' print as a Tier name.
    ''' </summary>
    Public Enum EnableReasonEnum
        NextTier = 32
        Tier1 = 32
        Tier2 = 64
        Tier3 = 96
        DbLoaded = 0
        DbWritable = 1
        EditStructLicense = 2
        RecordMarkedEditable = 3
        RecordSelected = 4
        RecordActive = 5
        NotFirstRow = 6
        DetailsVisible = 7
        RecordNotLocked = 8
        MultiUserLicense = 9
        IsDbRecord = 10
        DbPrivileged = 11
        ModeAuthoring = 12
        TreeBack = 13
        TreeForward = 14
        Never = 15
        ClipboardHasNodes = 16
        ClipboardHasCopyNodes = 17
        ClipboardHasNfHyperlinks = 18
        ClipboardInternalOp = 19
        ClipboardStructure = 20
        ActiveRecordShared = 21
        JetDbLoaded = 22
        ActiveRowIsTreeItem = 23
        TreeNodeEditable = 24
        EditListLicense = 25
        SqlServer = 26
        AddRefLicense = 27
        ClipboardHasData = 28
        NoDbLoaded = 32
        AttachedDoc = 33
        FindDialog = 34
        ActiveRowIsListItem = 38
        SiblingList = 42
        TreeUndo = 45
        TreeRedo = 46
        ActiveRecordSoftlink = 53
        SqlDbLoaded = 54
        NoFolderSelected = 48
        DocExportAllowed = 55
        TextUndo = 77
        TextRedo = 78
        NoAttachedDoc = 65
        FolderCanGoUp = 86
        HasSourceDoc = 66
        PdfViewerInstalled = 64
        AllowNew = 80
        ' Names the callers use for the members above.
        reDocument = DbLoaded
        StructurePresent = DbLoaded
        reDocumentModifiable = DbWritable
        reDocumentFullyLoaded = AllowNew
        reWordAvailable = AddRefLicense
        reUserCanEdit = EditStructLicense
        reNode = ActiveRowIsTreeItem
        reTreeItem = ActiveRowIsTreeItem
        reRename = RecordMarkedEditable
        reTextFocused = RecordActive
        reMultiUser = MultiUserLicense
        reAccessServer = SqlServer
        reNoClipboardFilesOnly = ClipboardHasNfHyperlinks
        rePasteCatalog = ClipboardInternalOp
        reClipboardHasNodes = ClipboardHasNodes
        rePasteNode = ClipboardHasCopyNodes
        reLinkNodes = ClipboardStructure
        reNodeSelected = RecordSelected
        enableReasonNodeSelected = RecordSelected
        DocInfoPresent = RecordSelected
        rePrivilleged = DbPrivileged
        reCanUndo = TextUndo
        reCanRedo = TextRedo
        reStructureUndoAvailable = TreeUndo
        Undo = TreeUndo
        reStructureRedoAvailable = TreeRedo
        reExportContext = DocExportAllowed
        reNavigationBack = TreeBack
        reNavigationForward = TreeForward
        IsStructureSibling = ActiveRowIsListItem
        reTreeUserFile = RecordNotLocked
        toolEnableReasonReadOnly = RecordNotLocked
        reFile = AttachedDoc
        reIsManagerNode = IsDbRecord
        reIsSoftlink = ActiveRecordSoftlink
        IsSoftLink = ActiveRecordSoftlink
        reHasOriginal = HasSourceDoc
        IsHardLink = HasSourceDoc
        reListFolderUp = FolderCanGoUp
        ToolEnableExplorerListSubfolder = FolderCanGoUp
        rePdfViewerAvailable = PdfViewerInstalled
        reAuthoringAvailable = ModeAuthoring
        reAuthoringData = ModeAuthoring
        ShowSharedNodes = ActiveRecordShared
        JetConnection = JetDbLoaded
        SqlServerConnection = SqlDbLoaded
        Detail = DetailsVisible
        ClipEmpty = ClipboardHasData
        EditList = EditListLicense
        ParentList = SiblingList
        ' The sibling list sets it for every row but its top row (the node itself): promote and delete.
        reTreeUserItem = SiblingList
        ToolEnableExplorerListFile = NoFolderSelected
        ' Meanings no member above has, at indexes the members above leave free.
        reBackupExists = 29
        reBackupFolderExists = 30
        reFileBox = 31
        reModuleFolderOrProject = 35
        reTreeUserFileFolder = 36
        toolEnableReasonLeereFelder = 37
        IsWordDoc = 39
        IsEmailDoc = 40
        NotWriteEnabled = 41
        HasRows = 43
        ExactlyOneRow = 44
        LocEnabled = 47
        CanDelFile = 49
        CanEditFiles = 50
        ToolEnableExplorerList = 51
        ToolEnableExplorerListSelect = 52
        ' The list's row being a tree node too; reNode and reTreeItem are the tree's node, which a list item's promote and delete need.
        IsStruct = 56
        ' The active list has rows selected, which the list's commands take (export, remove...).
        reList = 57
    End Enum

    Public Enum ExportFormatEnum
        Html = 0
        Word = 1
        ' Names the callers use for the members above.
        ExportToHtml = Html
        ExportToOfficeWord = Word
        MSWord = Word
    End Enum

    Public Enum ExportTargetEnum
        NewDocument = 0
        ExistingDocument = 1
        ' Names the callers use for the members above.
        ExportTargetNewDoc = NewDocument
        ExportTargetExistingDoc = ExistingDocument
    End Enum

    ''' <summary>
    ''' ReplaceBookmak and its alias ReplaceBookmark are both 2 and select the same case.
    ''' </summary>
    Public Enum ExportToWordPositionEnum
        AfterBookmark = 0
        BeforeBookmark = 1
        ReplaceBookmak = 2
        EndOfDocument = 3
        ' Names the callers use for the members above.
        exportAfterBookmark = AfterBookmark
        exportBeforeBookmark = BeforeBookmark
        exportReplaceBookmark = ReplaceBookmak
        ReplaceBookmark = ReplaceBookmak
        exportAddAtEnd = EndOfDocument
        EndOfWord = EndOfDocument
    End Enum

    ''' <summary>
    ''' CompeleteStructure 0, also named completeStruct, is the unassigned value; CurrentBranch is
    ''' SelectedNodes 1.
    ''' </summary>
    Public Enum ExportWhatEnum
        CompeleteStructure = 0
        SelectedNodes = 1
        ' Names the callers use for the members above.
        completeStruct = CompeleteStructure
        CurrentBranch = SelectedNodes
    End Enum

    ''' <summary>
    ''' Cancel is 0, so a FileOrServerEnum variable left unassigned reads as Cancel.
    ''' </summary>
    Public Enum FileOrServerEnum
        Cancel = 0
        File = 1
        Server = 2
        AskMe = 3
        ' Names the callers use for the members above.
        toFile = File
        toServer = Server
        SqlServer = Server
        FileOrServer = AskMe
    End Enum

    Public Enum HtmlPasteMethodEnum
        Original = 0
        Normalized = 1
        PlainText = 2
        ' Names the callers use for the members above.
        Html = Original
        htmlPasteKeepFontFormat = Original
        NormWord = Normalized
        htmlPasteKeepTextFormat = Normalized
        [Text] = PlainText
        htmlPasteNoFormat = PlainText
    End Enum

    ''' <summary>
    ''' Unknown is 2 rather than 0, so an unassigned variable reads as NewStructure, not Unknown;
    ''' NewOrCurrentStruct is the alias for Unknown.
    ''' </summary>
    Public Enum ImportTargetEnum
        NewStructure = 0
        CurrentStructure = 1
        Unknown = 2
        ' Names the callers use for the members above.
        NewStruct = NewStructure
        IntoNewStructure = NewStructure
        NewFile = NewStructure
        CurrentStruct = CurrentStructure
        InsertHere = CurrentStructure
        NewOrCurrentStruct = Unknown
    End Enum

    ''' <summary>
    ''' Here, too, the unassigned value 0 is AddAsChildNode, with Unknown at 3.
    ''' </summary>
    Public Enum ImportTargetPlaceEnum
        AddAsChildNode = 0
        AddBelow = 1
        Replace = 2
        Unknown = 3
        ' Names the callers use for the members above.
        AddAsChild = AddAsChildNode
        child = AddAsChildNode
        sibling = AddBelow
        ReplaceSelected = Replace
    End Enum

    ''' <summary>
    ''' CompleteDocument 0 is the unassigned value; each frmImport name shares its number with the
    ''' plain member it aliases.
    ''' </summary>
    Public Enum ImportWhatEnum
        CompleteDocument = 0
        SelectedText = 1
        Bookmark = 2
        ' Names the callers use for the members above.
        everything = CompleteDocument
        frmImportRbtnSrcCompeleteDoc = CompleteDocument
        selected = SelectedText
        frmImportRbtnSrcSelection = SelectedText
        frmImportRbtnSrcBookmark = Bookmark
    End Enum

    ''' <summary>
    ''' There are nine distinct operations, 0 to 8. Seven aliases (New, AddNewNode, Empty, Insert,
    ''' Import, CreateDocRefs, newDocLink) all equal OpNew, so a value of 0 cannot tell them apart.
    ''' </summary>
    Public Enum OperationTypeEnum
        OpNew = 0
        OpMove = 1
        OpCopy = 2
        OpLink = 3
        OpSoftlink = 4
        OpHyperlink = 5
        OpPromote = 6
        OpDemote = 7
        OpPaste = 8
        ' Names the callers use for the members above.
        [New] = OpNew
        AddNewNode = OpNew
        Empty = OpNew
        Insert = OpNew
        Import = OpNew
        CreateDocRefs = OpNew
        newDocLink = OpNew
        Move = OpMove
        Duplicate = OpCopy
        Link = OpLink
        Browse = OpLink
        Softlink = OpSoftlink
        Hyperlink = OpHyperlink
        Promote = OpPromote
        Demote = OpDemote
        Paste = OpPaste
        [Structure] = OpPaste
        MoveOrCopyStructure = OpPaste
    End Enum

    ''' <summary>
    ''' File 0 is what an unassigned ProjectType holds; Unknown here is 2, not the 32 that
    ''' ProviderEnum uses.
    ''' </summary>
    Public Enum ProjectType
        File = 0
        Server = 1
        Unknown = 2
    End Enum

    ''' <summary>
    ''' The providers are 0 to 7 plus Unknown 32, with zip, zipentry and SimpleOpener following at
    ''' 33 to 35. Go by each alias's value, not its wording: ProviderInternet is URL 2, but internet
    ''' is NfManager 7.
    ''' </summary>
    Public Enum ProviderEnum
        None = 0
        FileSystem = 1
        URL = 2
        MAPI = 3
        Juris = 4
        NfTrainer = 5
        WebDAV = 6
        NfManager = 7
        Unknown = 32
        ' Names the callers use for the members above.
        NoProvider = None
        providerNone = None
        provNone = None
        NULL = None
        Neutral = None
        ProviderGlobal = None
        Windows = None
        Explorer = FileSystem
        UpperExplorer = FileSystem
        AnyFile = FileSystem
        file = FileSystem
        FileSystemProvider = FileSystem
        Local = FileSystem
        Local2 = FileSystem
        localfile = FileSystem
        LocalByPath = FileSystem
        LocalFileWithSubsOrSearch = FileSystem
        provFileSystem = FileSystem
        ProvFS = FileSystem
        ProviderLocalFileSystem = FileSystem
        providerWindowsDoc = FileSystem
        providerDefault = FileSystem
        prov_Acrobat = FileSystem
        provBrowser = FileSystem
        main = FileSystem
        MsgFileProvider = FileSystem ' a .msg file on disk, and the attachments extracted from it
        ProviderInternet = URL
        ProvWww = URL
        providerExternal = URL
        Out = MAPI
        Outlook = MAPI
        OutlookBackwardProvider = MAPI
        ProvMapi = MAPI
        ProviderJuris = Juris
        Trainer = NfTrainer
        Remote = NfManager
        internet = NfManager
        ProviderFolder = NfManager
        ProvUnknown = Unknown
        OLE = Unknown
        Office = Unknown
        ' Meanings no member above has.
        zip = 33
        zipentry = 34
        SimpleOpener = 35
    End Enum

    ''' <summary>
    ''' Read 0 is the unassigned value. WriteImmediate and temporary equal UndoableWrite 3, not
    ''' Write 1.
    ''' </summary>
    Public Enum ReadWriteEnum
        Read = 0
        Write = 1
        ReadWithUndoableWriteOption = 2
        UndoableWrite = 3
        ' Names the callers use for the members above.
        cursorRead = Read
        modeRead = Read
        [ReadOnly] = Read
        rwRead = Read
        WriteBeforeUpdate = Write
        ReadWrite = Write
        cursorWrite = Write
        Modify = Write
        rwModify = Write
        Update = Write
        Exclusive = Write
        WriteDeadLock = Write
        WriteImmediate = UndoableWrite
        temporary = UndoableWrite
        rwUndoMove = UndoableWrite
        ReadWithRestore = ReadWithUndoableWriteOption
    End Enum

    Public Enum ReplizierModusEnum
        rpmAbo = 0
        rpmAllgemein = 1
    End Enum

    ''' <summary>
    ''' Each alias takes the value of the member it names, which need not match its wording:
    ''' MSSearchServiceAPI is MSIndexingService 1, while JetEngine is MSSearch 2. SearchEngineNone 4
    ''' lies past DefaultSearch 3.
    ''' </summary>
    Public Enum SearchEngineTypeEnum
        LuceneSearch = 0
        MSIndexingService = 1
        MSSearch = 2
        DefaultSearch = 3
        ' Names the callers use for the members above.
        LuceneNet = LuceneSearch
        SearchEngineGoolag = LuceneSearch
        ' The options dialog's second choice, the Indexing Service.
        SqlSearch = MSIndexingService
        SearchEngineBlekko = MSIndexingService
        JetEngine = MSSearch
        MSSearchServiceAPI = MSIndexingService
        SearchEngineMS = MSIndexingService
        SearchEngineDefault = DefaultSearch
        ' Meanings no member above has.
        SearchEngineNone = 4
    End Enum

    ''' <summary>
    ''' Invalid 0 is what an unassigned SourceType holds.
    ''' </summary>
    Public Enum SourceType
        Invalid = 0
        Tree = 1
        List = 2
        External = 3
        ' Names the callers use for the members above.
        [Structure] = Tree
        Outlook = External
    End Enum

    ''' <summary>
    ''' None 0 is the unassigned value; Header1 and frmImportRbtnImportStandardStyle are both
    ''' Standard 1.
    ''' </summary>
    Public Enum StyleToImportEnum
        None = 0
        Standard = 1
        Bodytext = 2
        ' Names the callers use for the members above.
        dontImport = None
        Header1 = Standard
        frmImportRbtnImportStandardStyle = Standard
        OrdinaryText = Bodytext
        frmImportRbtnImportBodytextStyle = Bodytext
    End Enum

    ''' <summary>
    ''' Numbers 3, 7, 8 and 14 are unused, and 21 to 27 follow the slide targets. None, NoTarget,
    ''' NotSet, LinkNone, tt_NoTarget, Unknown and Invalid are all 0, the unassigned value, so a
    ''' check against any of them also matches a target never set.
    ''' </summary>
    Public Enum TargetTypeEnum
        TargetTypeNone = 0
        TargetTypePage = 1
        TargetTypeBookmark = 2
        TargetTypeNameDest = 4
        TargetTypeAnchor = 5
        TargetTypeStructure = 6
        TargetTypeCase = 9
        TargetTypeAnnot = 10
        TargetTypeSoftlink = 11
        TargetTypeHyperlink = 12
        TargetTypeBrokenLink = 13
        TargetTypeCellRange = 15
        TargetTypeWorksheet = 16
        TargetTypeNamedRange = 17
        TargetTypeNamedRangeLocal = 18
        TargetTypeSlideByIndex = 19
        TargetTypeSlideById = 20
        ' Names the callers use for the members above.
        None = TargetTypeNone
        NoTarget = TargetTypeNone
        NotSet = TargetTypeNone
        LinkNone = TargetTypeNone
        tt_NoTarget = TargetTypeNone
        Unknown = TargetTypeNone
        Invalid = TargetTypeNone
        tt_Seite = TargetTypePage
        TargetTypePid = TargetTypePage
        WdBookmark = TargetTypeBookmark
        tt_Ziel = TargetTypeNameDest
        anker = TargetTypeAnchor
        Link = TargetTypeAnchor
        TargetTypeHtmlBookmark = TargetTypeAnchor
        Fall = TargetTypeCase
        tt_Annotation = TargetTypeAnnot
        Softlink = TargetTypeSoftlink
        Poi = TargetTypeSoftlink
        Shortcut = TargetTypeSoftlink
        TargetTypeSoftLinkResolved = TargetTypeSoftlink
        Hyperlink = TargetTypeHyperlink
        BrokenLink = TargetTypeBrokenLink
        TargetTypeSoftLinksBroken = TargetTypeBrokenLink
        cellrange = TargetTypeCellRange
        worksheet = TargetTypeWorksheet
        rangename = TargetTypeNamedRange
        rangenamelocal = TargetTypeNamedRangeLocal
        PpTextbySlideIndex = TargetTypeSlideByIndex
        PpTextbySlideId = TargetTypeSlideById
        ' Meanings no member above has.
        Juris = 21
        Imagelink = 22
        Container = 23
        Folder = 24
        targettypeFileInMail = 25
        targettypeTarget = 26
        TargetTypeExporterID = 27
    End Enum

    ''' <summary>
    ''' TextFormat and TextFormatEnum share member names but give them different numbers. Html is 1
    ''' here and 0 there, and PlainText is 0 here and 2 there, so casting a value from one type to
    ''' the other changes its meaning; only Rtf is 3 in both.
    ''' </summary>
    Public Enum TextFormat
        Plain = 0
        Html = 1
        OrigHtml = 2
        ' Names the callers use for the members above.
        HtmlFromEdit = Html
        Original = OrigHtml
        PlainText = Plain
        ' Meanings no member above has.
        Rtf = 3
    End Enum

    Public Enum TextFormatEnum
        Html = 0
        OrigHtml = 1
        PlainText = 2
        ' Names the callers use for the members above.
        TextHTML = Html
        HtmlOrig = OrigHtml
        TextHTMLWithWebPages = OrigHtml
        Plain = PlainText
        ''' <summary>
        ''' RichText refers to Rtf, declared two lines below, and still takes Rtf's value 3.
        ''' </summary>
        RichText = Rtf
        ' Meanings no member above has.
        Rtf = 3
    End Enum

    ''' <summary>
    ''' Unknown 0, also named Escape, is the unassigned value.
    ''' </summary>
    Public Enum UIContextEnum
        Unknown = 0
        TreeSource = 1
        ListSource = 2
        ' Names the callers use for the members above.
        Escape = Unknown
        [Structure] = TreeSource
        structureContext = TreeSource
        StructureTree = TreeSource
        List = ListSource
        GlobalList = ListSource
    End Enum

    ''' <summary>
    ''' There are only two priorities, 0 and 1000; strongTop is the same 1000.
    ''' </summary>
    Public Enum nfItemPrioEnum
        nfItemPrioNone = 0
        nfItemPrioTop = 1000
        ' Names the callers use for the members above.
        strongTop = nfItemPrioTop
    End Enum

    ''' <summary>
    ''' The unassigned value 0 searches structure only; nodes_docs is the alias for
    ''' nfSearchInOptBoth 2.
    ''' </summary>
    Public Enum nfSearchInOptEnum
        nfSearchInOptStructure = 0
        nfSearchInOptDocuments = 1
        nfSearchInOptBoth = 2
        ' Names the callers use for the members above.
        nodes = nfSearchInOptStructure
        searchStructureData = nfSearchInOptStructure
        docs = nfSearchInOptDocuments
        searchDocumentData = nfSearchInOptDocuments
        nodes_docs = nfSearchInOptBoth
    End Enum

    ''' <summary>
    ''' And, Or and Like are bracketed because they are Visual Basic operators. An unassigned value
    ''' 0 is nfSearchOptAll.
    ''' </summary>
    Public Enum nfSearchOptEnum
        nfSearchOptAll = 0
        nfSearchOptAny = 1
        nfSearchOptSentence = 2
        ' Names the callers use for the members above.
        [And] = nfSearchOptAll
        [Or] = nfSearchOptAny
        matchAny = nfSearchOptAny
        [Like] = nfSearchOptSentence
        matchExact = nfSearchOptSentence
    End Enum

    ''' <summary>
    ''' No member is 0, so a variable of this type left unassigned matches neither nfTreeStructure
    ''' nor nfTreeIndex.
    ''' </summary>
    Public Enum nfTreeModeEnum
        nfTreeStructure = 1
        nfTreeIndex = 2
    End Enum


#End Region 'Const und Enum


    ' Globale Zielarten
    Public TargetTypeNameCellRange As String
    Public TargetTypeNameWorksheet As String
    Public TargetTypeNameRangeName As String '          Spitznamen von Zellbereichen
    Public TargetTypeNameSlideById As String
    Public TargetTypeNameSlideByIndex As String
    Public TargetTypeNameRangeNameLocal As String '     Spitznamen von Zellbereichen
    Public TargetTypeNameTextmarke As String '          Word Textmarke eingefügt von Norm
    Public TargetTypeNameAnker As String '              Word Bookmark AcrobatNorm eingefügt von SetBookmarks
    Public TargetTypeNameSeite As String '              Word Bookmark NTS eingefügt von SetBookmarks
    Public TargetTypeNameZiel As String '               Word Bookmark erzeugt von Autor
    Public TargetTypeNameStruktur As String
    Public TargetTypeNameNone As String
    Public TargetTypeNameJurisDok As String
    Public TargetTypeNameFall As String
    Public TargetTypeNameAnnot As String
    Public TargetTypeNameUnknown As String

    ''' <summary>
    ''' This is captured during the module's shared field initialization, so it holds whichever
    ''' thread that runs on, not necessarily the one that calls InitializeGlobalVariables.
    ''' </summary>
    Public GlobalUIThread As Thread = Thread.CurrentThread

    Public Const GlobalShowSplashScreenTime As Short = 1200

    Public ReadOnly ZeroGUID As GuidString = New GuidString("{00000000-0000-0000-0000-000000000000}")

    Public Const DBLock = "DBLock"


    Public Const TabSelColorList = &H80000018
    Public Const TabSelColorTree = &H80000018

    Public Const GlobalBookmarkPrefix As String = "_nf"

    Public Const ID_PASTE_SPECIAL As Short = 2000

    Public BetaTestWarningDate As Date = #6/1/2008#
    Public BetaTestExpiryDate As Date = #7/1/2008#

End Module
