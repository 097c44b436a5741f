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
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' FromFsPath with the path kept relative when it lies in the document folder, absolute
    ''' otherwise.
    ''' </summary>
    Public Shared Function FromFsPathAuto(ByVal mm As MainManager, ByVal path As String) As DocInfoManager
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Sets DocType from the document's path (extension, folder).
    ''' </summary>
    Public Sub DetectFileType()
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' For a shortcut file (.lnk), an entry for the document the shortcut points to, with
    ''' LinkedToBy set to the shortcut; otherwise this entry.
    ''' </summary>
    Public Function GetResolvedDiForFsShortcut() As DocInfoManager
        Throw New NotImplementedException()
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
    ''' The name of a target type, from the document's application.
    ''' </summary>
    Public Function GetTargetTypeString(ByVal tt As TargetTypeEnum) As String
        Return DocApplication.GetTargetTypeName(tt)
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
    ''' Whether the document is offered to be opened offline (a local copy of a remote
    ''' document); the open command then says so.
    ''' </summary>
    Public ReadOnly Property ShowOfflineButton() As Boolean
        Get
            Throw New NotImplementedException()
        End Get
    End Property
#End Region

#Region " Database "
    ''' <summary>
    ''' Reads the entry of a group row from the record's parent node (the node the list items
    ''' hang under).
    ''' </summary>
    Public Sub ReadParentFromDB(ByVal rec As StructureRecord)
        Throw New NotImplementedException()
    End Sub
#End Region

End Class
