Option Compare Text

Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.apps
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations

''' <summary>
''' One document entry of the program: the concrete DocInfoManagerBase, made for a MainManager.
''' It finds the browser of its provider (ProviderID, SourceProviderID) and the application of
''' its document type (DocType) among the program's apps, and knows the program's document
''' folder as the base of its relative paths.
''' </summary>
Friend Class DocInfoManager
    Inherits DocInfoManagerBase
    Implements StructureOperation.INewNodeInfoProvider

    Protected mm As MainManager

    ''' <summary>
    ''' When set, the folder that relative paths are relative to, instead of the structure's
    ''' document folder (an inbox, a transport target). Blank: the document folder.
    ''' </summary>
    Public StaticBaseFolder As String
    ''' <summary>
    ''' The entry comes from the recent documents (history lists).
    ''' </summary>
    Public IsHistoryEntry As Boolean
    ''' <summary>
    ''' The shortcut file (.lnk) that points to the document (recent documents, inbox shortcuts);
    ''' deleting or moving the entry deletes that file.
    ''' </summary>
    Public LinkedToBy As String

#Region " Construction "
    Public Sub New(ByVal mm As MainManager)
        MyBase.New(If(mm Is Nothing, Nothing, mm.db))
        Me.mm = mm
    End Sub

    Public Sub New(ByVal pr As Project)
        Me.New(pr.mm)
    End Sub
#End Region

#Region " DocInfoManagerBase "
    ''' <summary>
    ''' A flat clone leaves the children out; otherwise they are shared with this entry.
    ''' </summary>
    Public Overrides Function CreateClone(Optional ByVal bFlat As Boolean = False) As DocInfoManagerBase
        Dim di As DocInfoManager = CType(MemberwiseClone(), DocInfoManager)
        If bFlat Then di.Children = Nothing
        Return di
    End Function

    Public Overrides Function CreateEmptyClone() As DocInfoManagerBase
        Return New DocInfoManager(mm)
    End Function

    Public Overrides Function GetProgressUI() As IProgressUI
        Return mm.Project.ProgressUI
    End Function

    ''' <summary>
    ''' Relative paths are relative to the structure's document folder.
    ''' </summary>
    Public Overrides Function BasePath() As String
        If Not String.IsNullOrEmpty(StaticBaseFolder) Then Return StaticBaseFolder
        Return mm.DocOperations.DocFolder
    End Function

    Public Overrides Function BasePathUNC() As String
        Return Util.GetUNCPath(BasePath())
    End Function

    ''' <summary>
    ''' The application of DocType (Word, Excel, Acrobat, Outlook, ...), made on first use.
    ''' </summary>
    Public Overrides Property DocApplication() As IApplication
        Get
            If myApplication Is Nothing Then myApplication = mm.DocOperations.GetAppInterface(DocType)
            Return myApplication
        End Get
        Set(ByVal value As IApplication)
            myApplication = value
        End Set
    End Property

    ''' <summary>
    ''' The browser of ProviderID (file system, web, Outlook, Juris, node links), made on first
    ''' use.
    ''' </summary>
    Public Overrides Property ProviderBrowser() As IBrowser
        Get
            If myBrowser Is Nothing Then myBrowser = mm.DocOperations.GetBrowserInterface(ProviderID)
            Return myBrowser
        End Get
        Set(ByVal value As IBrowser)
            myBrowser = value
        End Set
    End Property

    ''' <summary>
    ''' The browser of SourceProviderID, made on first use.
    ''' </summary>
    Public Overrides Property SourceProviderBrowser() As IBrowser
        Get
            If mySourceBrowser Is Nothing Then mySourceBrowser = mm.DocOperations.GetBrowserInterface(SourceProviderID)
            Return mySourceBrowser
        End Get
        Set(ByVal value As IBrowser)
            mySourceBrowser = value
        End Set
    End Property
#End Region

#Region " File system entries "
    ''' <summary>
    ''' A file system entry for the file or folder at path: absolute, or relative to baseFolder
    ''' (Nothing: the document folder); its type detected from the path.
    ''' </summary>
    Public Shared Function FromFsPath(ByVal mm As MainManager, ByVal path As String, ByVal absolute As Boolean, ByVal baseFolder As String) As DocInfoManager
        Dim di As New DocInfoManager(mm)
        di.ProviderID = ProviderEnum.FileSystem
        di.AbsolutePath = absolute
        If Not absolute Then di.StaticBaseFolder = baseFolder
        di.DocPath = path
        ' The entry is dated like the file or folder it stands for.
        If File.Exists(path) Then
            di.AddDate = File.GetLastWriteTime(path)
        ElseIf Directory.Exists(path) Then
            di.AddDate = Directory.GetLastWriteTime(path)
        End If
        di.DetectFileType()
        Return di
    End Function

    ''' <summary>
    ''' FromFsPath with the path kept relative when it lies in the document folder, absolute
    ''' otherwise.
    ''' </summary>
    Public Shared Function FromFsPathAuto(ByVal mm As MainManager, ByVal path As String) As DocInfoManager
        Dim di As DocInfoManager = FromFsPath(mm, path, True, Nothing)
        di.NormalizeBasePath()
        Return di
    End Function

    ''' <summary>
    ''' Sets DocType from the document's path (extension, folder): a shortcut file is a link, a
    ''' RAR archive is Rar (which the lists leave out), a folder a folder, any other path the type
    ''' of the first application that supports it. An entry without a provider gets the file system
    ''' or the web as its provider, from the form of the path.
    ''' </summary>
    Public Sub DetectFileType()
        Dim path As String = DocPath
        If ProviderID = ProviderEnum.None AndAlso Not Util.IsBlank(path) Then
            Dim provider As ProviderEnum
            AttachUiManager.DetectProviderType(provider, path, DocTypeEnum.file)
            ProviderID = provider
        End If
        If ProviderID = ProviderEnum.FileSystem AndAlso Not Directory.Exists(path) Then
            Select Case DocSuffix.ToLower
                Case ".lnk"
                    DocType = DocTypeEnum.docTypLink
                    Return
                Case ".rar"
                    DocType = DocTypeEnum.Rar
                    Return
            End Select
        End If
        AttachUiManager.DetectDocType(Me, mm.DocOperations)
    End Sub

    ''' <summary>
    ''' Makes the paths absolute (absolute) or relative to newBase (StaticBaseFolder), before the
    ''' caller sets the new path; resetPaths drops the old local and global paths.
    ''' </summary>
    Public Sub ChangeBase(ByVal absolute As Boolean, ByVal newBase As String, ByVal resetPaths As Boolean)
        If resetPaths Then
            MyLocalPath = ""
            MyGlobalPath = ""
        End If
        MyAbsolutePath = absolute
        StaticBaseFolder = newBase
    End Sub

    ''' <summary>
    ''' An absolute file system path that lies in the document folder becomes relative to it
    ''' (a StaticBaseFolder is dropped).
    ''' </summary>
    Public Sub NormalizeBasePath()
        If ProviderID <> ProviderEnum.FileSystem Then Return
        Dim path As String = DocPath
        If Util.IsBlank(path) Then Return
        ' The file system browser gives the path relative to the document folder, or none when the
        ' path lies outside it or in one of its excluded folders (the inboxes).
        Dim inDocFolder As Boolean
        If Not Util.IsBlank(mm.DocOperations.DocFolder) Then
            ChangeBase(False, Nothing, True)
            DocPath = path
            inDocFolder = Not Util.IsBlank(GlobalDocPath)
        End If
        If Not inDocFolder Then
            ChangeBase(True, Nothing, True)
            DocPath = path
        End If
    End Sub

    ''' <summary>
    ''' For a shortcut file (.lnk), an entry for the document the shortcut points to, with
    ''' LinkedToBy set to the shortcut; otherwise this entry.
    ''' </summary>
    Public Function GetResolvedDiForFsShortcut() As DocInfoManager
        If ProviderID <> ProviderEnum.FileSystem OrElse DocType <> DocTypeEnum.docTypLink Then Return Me
        Dim target As String = New ShellShortcut(DocPath).Path
        If Util.IsBlank(target) Then Return Me
        Dim di As DocInfoManager = FromFsPathAuto(mm, target)
        di.LinkedToBy = DocPath
        ' What was given for the entry (in the attach box, say) stays with it.
        di.SpecialDisplayName = SpecialDisplayName
        di.AddComment = AddComment
        di.AddTextFormat = AddTextFormat
        di.SetListStructElem(ListElem, StructElem)
        Return di
    End Function

    ''' <summary>
    ''' Moving the entry moves only its shortcut (LinkedToBy), not the document itself.
    ''' </summary>
    Public ReadOnly Property MoveRefersToShortcut() As Boolean
        Get
            Return Not String.IsNullOrEmpty(LinkedToBy)
        End Get
    End Property

    ''' <summary>
    ''' The entry refers to a document (it has a path).
    ''' </summary>
    Public ReadOnly Property IsDocAttached() As Boolean
        Get
            Return Not String.IsNullOrEmpty(GlobalDocPath)
        End Get
    End Property
#End Region

#Region " Targets and source "
    ''' <summary>
    ''' The name of a target type, from the document's application, as the target type lists
    ''' show it (DocOperations.GetTargetTypeName).
    ''' </summary>
    Public Function GetTargetTypeString(ByVal tt As TargetTypeEnum) As String
        Return DocOperations.GetTargetTypeName(DocApplication, tt)
    End Function

    ''' <summary>
    ''' The target type whose name (GetTargetTypeString) is s; TargetTypeNone for none.
    ''' </summary>
    Public Function GetTargetTypeFromString(ByVal s As String) As TargetTypeEnum
        For Each tt As Integer In DocApplication.GetTargetTypes()
            If GetTargetTypeString(CType(tt, TargetTypeEnum)) = s Then Return CType(tt, TargetTypeEnum)
        Next
        Return TargetTypeEnum.TargetTypeNone
    End Function

    ''' <summary>
    ''' The name of TargetType.
    ''' </summary>
    Public ReadOnly Property TargetTypeString() As String
        Get
            Return GetTargetTypeString(TargetType)
        End Get
    End Property

    ''' <summary>
    ''' The document's default action opens its source (original) instead of the document.
    ''' </summary>
    Public ReadOnly Property UseSourceForDefaultAction() As Boolean
        Get
            If SourceProviderID = ProviderEnum.None OrElse String.IsNullOrEmpty(SourcePath) Then Return False
            Return DefaultActionSource = DocSource.OriginalPath
        End Get
    End Property

    ''' <summary>
    ''' The tooltip of the "view original" button: which provider holds the source, and where.
    ''' </summary>
    Public Function GetSourceDescription() As String
        Return mm.DocOperations.GetProviderName(SourceProviderID) & ": " & SourcePath
    End Function

    ''' <summary>
    ''' Whether the document is offered to be opened offline: it is a local copy of a remote
    ''' document (its source), so the open command, which opens the document and not its source,
    ''' says so.
    ''' </summary>
    Public ReadOnly Property ShowOfflineButton() As Boolean
        Get
            If SourceProviderID = ProviderEnum.None OrElse Util.IsBlank(SourcePath) Then Return False
            Return IsRemoteSource AndAlso Not IsRemote
        End Get
    End Property
#End Region

#Region " Database "
    ''' <summary>
    ''' Reads the entry of a group row: the item that the record's rows share (the document or
    ''' shared item), from the columns that Cursor.FetchDocItems and FetchSharedNodes join to
    ''' each of its parents (Title2, Path2, ...), as ReadFromDb reads the record's own item.
    ''' </summary>
    Public Sub ReadParentFromDB(ByVal rec As StructureRecord)
        ProviderID = rec.Provider2
        DocType = rec.DocType2
        GlobalDocPath = rec.DocPath2
        Target = rec.Target2
        TargetType = rec.TargetType2
        SpecialDisplayName = rec.Title2
        SourceProviderID = rec.SourceProvider2
        SourcePath = rec.SourcePath2
        SetListStructElem(rec.ListElem2, rec.StructElem2)
    End Sub
#End Region

#Region " One new node "
    ''' <summary>
    ''' The entry is the provider of one new node (the attach box links it under each checked
    ''' node): a copy of it, once.
    ''' </summary>
    Private myProvided As Boolean

    Public Sub ProvideDocInfo(ByRef di As DocInfoManager) Implements StructureOperation.INewNodeInfoProvider.ProvideDocInfo
        di = CType(CreateClone(False), DocInfoManager)
        ' The copy (the new node's entry, then a recent document) is no provider used up yet.
        di.myProvided = False
    End Sub

    Public Function GetNext() As Boolean Implements StructureOperation.INewNodeInfoProvider.GetNext
        GetNext = Not myProvided
        myProvided = True
    End Function

    Public Function GetCount(Optional ByVal recursive As Boolean = False) As Integer Implements StructureOperation.INewNodeInfoProvider.GetCount
        Return 1
    End Function
#End Region

End Class
