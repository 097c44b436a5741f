' Describes one document or tree node for the manager: which provider owns it, its type, its local
' and global paths, a link target and an optional source provider and path. The two path fields
' stay in step lazily through DocPath and GlobalDocPath, which convert through the provider
' browser on demand. ReadFromDb and SaveToDB move this state to and from a db.StructureRecord.
' GetResolvedDi and ReadSoftlinkFromDb turn a resolved soft link into a fresh clone filled from
' the target node, or into a broken-link node. CreateIcon picks an icon by provider, type and file
' extension, and caches icons per extension in a shared collection.
Imports System.IO

Public MustInherit Class DocInfoManagerBase
  Protected MyProviderID As manager.GlobalDeclarations.ProviderEnum
  Protected MyDocType As manager.GlobalDeclarations.DocTypeEnum = GlobalDeclarations.DocTypeEnum.DocTypeNode
  Protected MyLocalPath As String = ""  'the file system path. This one might be relative.
  Protected MyGlobalPath As String = ""  'MyGlobalPath is the global version of MyLocalPath.
  Public Target As String = ""            'a target node for GlobTarget links
  Protected MyDisplayName As String = ""
  Public GUID As elvobex.lib.GuidString      'used when moving a document
  Protected MyTargetType As manager.GlobalDeclarations.TargetTypeEnum
  Protected MyFertile As Boolean
  ''' <summary>
  ''' Only the AbsolutePath setter guards this flag: it can be set through the setter only while
  ''' both path fields are still empty.
  ''' </summary>
  Protected MyAbsolutePath As Boolean
  Protected MyRepresentsOriginal As Boolean
  Protected myStructElem, myListElem As Boolean
  Protected myComment As String
  Public SourcePath As String
  Public SourceProviderID As manager.GlobalDeclarations.ProviderEnum = manager.GlobalDeclarations.ProviderEnum.NoProvider

  ' the following objects are created through a property on demand.
  Protected myApplication As apps.IApplication
  Protected myBrowser As apps.IBrowser
  Protected mySourceBrowser As apps.IBrowser

  ''' <summary>
  ''' Shared icon cache for every instance, keyed by the lowercased file extension (for example
  ''' ".pdf"), filled and read only by CreateIcon.
  ''' </summary>
  Public Shared GlobalIconDB As New Collection

  Public AddTextFormat As manager.GlobalDeclarations.TextFormatEnum

  ' SpecialIcon keeps a custom icon.
  Public SpecialIcon As ImageUnion
  Protected myNodeReadOnly As Boolean
  ''' <summary>
  ''' SaveToDB checks this flag and writes nothing while it is set.
  ''' </summary>
  Protected myIsResolvedSoftlink As Boolean   ' only informal
  Protected myDB As manager.db.DbMain

  Public Children As DocInfoList
  Public AddDate As Date
  Public ConnectedFolder As String
  Public JurisDBName As String = "" ' only used to store the infex (see InsertDocBase.cs)
  Public MustOverride Function CreateClone(Optional ByVal bFlat As Boolean = False) As DocInfoManagerBase
  Public MustOverride Function CreateEmptyClone() As DocInfoManagerBase
  Public MustOverride Function GetProgressUI() As elvobex.lib.IProgressUI

  Public MustOverride Property DocApplication() As apps.IApplication

  'these are only called once when the object is created. So no need for a complex syntax
  Public MustOverride Property ProviderBrowser() As apps.IBrowser

  Public MustOverride Property SourceProviderBrowser() As apps.IBrowser

  Public ReadOnly Property DB As manager.db.DbMain
    Get
      Return myDB
    End Get
  End Property

  Public ReadOnly Property IsResolvedSoftlink As Boolean 'DocInfoBase object which has been "Deref"ed
    Get
      Return myIsResolvedSoftlink
    End Get
  End Property

  Public ReadOnly Property DefaultActionSource() As apps.DocSource
    Get
      Return SourceProviderBrowser(Me)
    End Get
  End Property

  Public MustOverride Function BasePathUNC() As String
  Public MustOverride Function BasePath() As String
  Public ReadOnly Property DocTypeIsMapi As Boolean
    Get
      ' Tests the numeric range of the document type: values 128 through 167 count, 168 does not.
      Return CInt(DocType) >= 128 AndAlso CInt(DocType) < 168
    End Get
  End Property

  Public ReadOnly Property RepresentsOriginal As Boolean
    Get
      Return MyRepresentsOriginal
    End Get
  End Property

  Public ReadOnly Property IsRemote As Boolean
    Get
      Return ProviderBrowser.IsRemote
    End Get
  End Property

  Public ReadOnly Property IsRemoteSource As Boolean
    Get
      Return SourceProviderBrowser.IsRemote
    End Get
  End Property

  Public ReadOnly Property NodeReadOnly As Boolean
    Get
      Return myNodeReadOnly
    End Get
  End Property

  'Compare two DocInfos for beeing the same node or not
  Public Function IsSameLocalDoc(ByVal di As DocInfoManagerBase) As Boolean
    ' Two nodes match only when they have the same provider and the same local path, compared
    ' case-insensitively through ToLower; a Nothing path on the other node never matches.
    If di.ProviderID <> ProviderID Then Return False
    If di.DocPath Is Nothing Then Return False
    Return (di.DocPath.ToLower().Equals(DocPath.ToLower))
  End Function

  Public Function IsSameGlobalDoc(ByVal di As DocInfoManagerBase) As Boolean
    If di.ProviderID <> ProviderID Then Return False
    If di.GlobalDocPath Is Nothing Then Return False
    ' Reading GlobalDocPath on both sides may first derive the global path from the local one
    ' through the provider browser.
    Return (di.GlobalDocPath.ToLower().Equals(GlobalDocPath.ToLower))
  End Function

  Public Function CreateSourceClone(Optional ByVal bFlat As Boolean = True) As DocInfoManagerBase
    ' Clones first, then swaps the source provider and path into the primary ones, so the clone
    ' points at the original document rather than at this node.
    Dim ndi As DocInfoManagerBase = CreateClone(bFlat)
    'copy the source provider and path over the provider and path
    If Not elvobex.lib.Util.IsBlank(ndi.SourcePath) AndAlso ndi.SourceProviderID <> manager.GlobalDeclarations.ProviderEnum.NoProvider Then
      ' Assigns the field directly, so the ProviderID setter, which also clears ProviderBrowser,
      ' is not run here.
      ndi.MyProviderID = ndi.SourceProviderID
      ndi.DocPath = ndi.SourcePath
      ndi.MyRepresentsOriginal = True
      ' Assigns the field directly because the AbsolutePath setter throws once a path is set, and
      ' DocPath was just set.
      ndi.MyAbsolutePath = True
      ' Clearing the source makes the clone a plain node, so CreateIcon on it does not follow the
      ' source again.
      ndi.SourceProviderID = manager.GlobalDeclarations.ProviderEnum.NoProvider
      ndi.SourcePath = vbNullString
    End If
    Return ndi
  End Function

  Public ReadOnly Property DocSuffix() As String
    Get
      Dim path As String
      ' Local files use the local path and fall back to the global one, without triggering a
      ' conversion through the provider browser.
      If ProviderID = GlobalDeclarations.ProviderEnum.ProviderLocalFileSystem Then
        path = MyLocalPath

        If path = "" Then path = MyGlobalPath

      ElseIf ProviderID = GlobalDeclarations.ProviderEnum.ProviderInternet Then
        Try
          Dim uri As New Uri(DocPath)
          path = uri.GetComponents(System.UriComponents.Path, System.UriFormat.Unescaped)
        Catch ex As Exception
        End Try
      End If

      ' Also true when path is Nothing, which covers every provider other than local files and
      ' internet, and failed URI parsing.
      If path = "" Then
        Return ""
      End If

      Return System.IO.Path.GetExtension(path)
    End Get
  End Property

  Public ReadOnly Property ListElem() As Boolean
    Get
      Return myListElem
    End Get
  End Property

  Public ReadOnly Property StructElem() As Boolean
    Get
      Return myStructElem
    End Get
  End Property

  Public Sub SetListStructElem(ByVal doListElem As Boolean, ByVal doStructElem As Boolean)
    Me.myListElem = doListElem
    Me.myStructElem = doStructElem
  End Sub

  Public Property DocPath() As String
    Get
      ' The local path is derived from the global one on first read and kept in MyLocalPath; if
      ' the provider browser cannot convert, the global path is used unchanged.
      If MyLocalPath = "" And Not MyGlobalPath = "" Then
        If TypeOf (ProviderBrowser) Is IGlobalLocalConverter Then
          MyLocalPath = CType(ProviderBrowser, IGlobalLocalConverter).GetLocalFromGlobal(Me)
        Else
          MyLocalPath = MyGlobalPath
        End If
      End If
      Return MyLocalPath
    End Get
    Set(ByVal Value As String)
      MyLocalPath = Value
      ' Setting one path clears the other, so the other is derived again on its next read under
      ' the current provider.
      MyGlobalPath = ""
    End Set
  End Property

  Public Property AbsolutePath() As Boolean
    Get
      Return MyAbsolutePath
    End Get
    Set(ByVal Value As Boolean)
      If MyLocalPath <> "" Or MyGlobalPath <> "" Then
        Throw New elvobex.lib.ex.ProgrammingError("DocInfoManager.AbsolutePath: Invoked after Path was set!")
      Else
        MyAbsolutePath = Value
      End If
    End Set
  End Property

  Public Function HasTarget() As Boolean
    If TargetType = GlobalDeclarations.TargetTypeEnum.TargetTypeNone OrElse (TargetType = GlobalDeclarations.TargetTypeEnum.TargetTypePid AndAlso Target = "1" OrElse Target = "") Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Property GlobalDocPath() As String
    Get
      ' Mirror of DocPath: the global path is derived from the local one on first read and kept.
      If MyGlobalPath = "" And Not MyLocalPath = "" Then
        If TypeOf (ProviderBrowser) Is IGlobalLocalConverter Then
          MyGlobalPath = CType(ProviderBrowser, IGlobalLocalConverter).GetGlobalFromLocal(Me)
        Else
          MyGlobalPath = MyLocalPath
        End If
      End If
      Return MyGlobalPath
    End Get
    Set(ByVal Value As String)
      MyGlobalPath = Value
      MyLocalPath = ""
    End Set
  End Property

  Public Function CanMakeGlobalPath() As Boolean
    ' Reading GlobalDocPath forces the conversion, so this is False only when the converter
    ' returns Nothing.
    Return Not GlobalDocPath Is Nothing
  End Function

  Public Function CreateIcon() As elvobex.lib.IconStruct
    Dim di As DocInfoManagerBase
    ' When the source browser says the icon should come from the original path, the icon of the
    ' source clone is returned instead of this node's.
    If SourceProviderID <> manager.GlobalDeclarations.ProviderEnum.NoProvider Then
      If SourceProviderBrowser.IconSource(Me) = apps.DocSource.OriginalPath Then
        di = CreateSourceClone()
        di.SourceProviderID = manager.GlobalDeclarations.ProviderEnum.NoProvider
        Return di.CreateIcon()
      End If
    End If

    Dim tmpIcon As elvobex.lib.IconStruct
    Dim localIcon As elvobex.lib.IconStruct
    Dim docName, ext As String, dt As manager.GlobalDeclarations.DocTypeEnum = DocType
    ' First pass: fixed icons by provider or document type; whatever it leaves as Nothing goes on
    ' to the extension and shell lookups below.
    If ProviderID = GlobalDeclarations.ProviderEnum.ProviderJuris Then
      If RepresentsOriginal Then
        tmpIcon = Images.picJurisOfflineIcon
      Else
        tmpIcon = Images.picJurisIcon
      End If

    ElseIf dt = manager.GlobalDeclarations.DocTypeEnum.DocTypeWebLink Then
      tmpIcon = Images.picURLIcon

    ElseIf dt = manager.GlobalDeclarations.DocTypeEnum.DocTypeStructure Then
      'inspectstruct dummy node
      If TargetType = manager.GlobalDeclarations.TargetTypeEnum.TargetTypeSoftLinksBroken Then tmpIcon = Images.picErrorIcon ' only since 1.9.030

    ElseIf dt = manager.GlobalDeclarations.DocTypeEnum.DocTypeNode Then
      If Not ListElem Then
        If NodeReadOnly Then
          tmpIcon = Images.picGrayNodeIcon
        Else
          tmpIcon = Images.picNodeIcon
        End If
      Else
        tmpIcon = Images.picNoteIcon
      End If

    ElseIf dt = manager.GlobalDeclarations.DocTypeEnum.DocTypeFolder Then
      tmpIcon = Images.picFolderIcon

    ElseIf (CInt(dt) And 128) > 0 Then
      Select Case dt
        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeAppointment
          tmpIcon = Images.picOutlAppointment

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeContact
          tmpIcon = Images.picOutlContact

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeDistributionList
          tmpIcon = Images.picOutlDistList

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeMeeting
          tmpIcon = Images.picOutlScheduleMeeting

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeOutlNote
          tmpIcon = Images.picOutlNote

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypePost
          tmpIcon = Images.picOutlPost

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeOutlActivity
          tmpIcon = Images.picOutlActivity

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeStickyNote
          tmpIcon = Images.picOutlStickyNote

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeTask
          tmpIcon = Images.picOutlTask

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeTaskRequest
          tmpIcon = Images.picOutlTaskRequest

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeReportItem
          tmpIcon = Images.picOutlReport

        Case Else
          tmpIcon = Images.picOutlookIcon
      End Select

    Else
      'no icon is known immediately. Search for extension icon.

    End If

    If tmpIcon Is Nothing Then
      If ProviderID = GlobalDeclarations.ProviderEnum.ProviderInternet Then tmpIcon = Images.picURLIcon
    End If

    If tmpIcon IsNot Nothing Then
      Return tmpIcon
    End If

    ' Only the local file system branch assigns ext, so only those icons are looked up in or added
    ' to GlobalIconDB.
    docName = DocPath
    If ProviderID = GlobalDeclarations.ProviderEnum.ProviderLocalFileSystem Then
      If docName > "" Then
        Try
          Dim fileInfoObj As System.IO.FileInfo = New System.IO.FileInfo(docName)
          ext = fileInfoObj.Extension.ToLower
        Catch ex As System.NotSupportedException
          Return Nothing
        End Try
      End If

      ' Executables, libraries, icon, cursor and shortcut files are never read from or added to
      ' the cache, so each such file gets its own shell lookup.
      If ext > "" And ext <> ".exe" And ext <> ".dll" And ext <> ".ico" And ext <> ".cur" And ext <> ".lnk" Then
        If GlobalIconDB.Contains(ext) Then
          Return CType(GlobalIconDB(ext), elvobex.lib.IconStruct)
        End If
      End If

      tmpIcon = New elvobex.lib.IconStruct

      ' get icon for that particular file
      If docName <> "" Then
        ' Asks the shell for the icon associated with the actual file.
        Dim icon As System.Drawing.Icon = elvobex.lib.ShellFolders.GetAssociatedIcon(docName)
        If Not icon Is Nothing Then
          tmpIcon.Icon = icon.ToBitmap
        End If
      End If

      ' create icon from appicon
      If Not tmpIcon.HasIcon Then

        If Len(docName) > 4 Then
          ' When the file gave no icon, an empty file "temp" plus the same extension is created in
          ' the temp folder, so the shell still returns the icon of that file type; creation
          ' errors are ignored and the file is checked for afterwards.
          Dim tempfile As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "temp" & ext)
          Try
            File.CreateText(tempfile).Close()
          Catch normEx As Exception

          End Try
          GC.Collect()
          If File.Exists(tempfile) Then
            Dim icon As System.Drawing.Icon = elvobex.lib.ShellFolders.GetAssociatedIcon(tempfile)
            If Not icon Is Nothing Then
              tmpIcon.Icon = icon.ToBitmap
            End If
          End If

        End If
      End If
    Else
      ' Providers without a shell lookup get the unknown-document icon, or an empty IconStruct
      ' that the fallback below fills by type.
      If TypeOf ProviderBrowser Is apps.BrowserUnknown Then
        tmpIcon = Images.picUnknownDocIcon

      Else
        tmpIcon = New elvobex.lib.IconStruct
      End If

    End If

    ' if tmpIcon has no icon at this point we have: doctype node, doctype folder, all other file system types with docinfo that
    ' have a nonexistent filetype (such files don't happen). And in rare cases, any other valid doctype
    If Not tmpIcon.HasIcon Then
      Select Case dt
        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeStructure
          tmpIcon = Images.picStructureIcon

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeTrainer
          Dim registry As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot

          Try
            ' For trainer documents the icon comes from the default icon registered under the
            ' "ntr" class; any failure leaves the built-in trainer icon.
            tmpIcon.Icon = elvobex.lib.ShellFolders.GetAssociatedIcon(CStr(registry.OpenSubKey("ntr\DefaultIcon").GetValue(Nothing))).ToBitmap
          Catch
          End Try

          If Not tmpIcon.HasIcon Then
            tmpIcon = Images.picTrainerIcon
          End If

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeWord
          tmpIcon = Images.picWordIcon

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeExcel
          tmpIcon = Images.picExcelIcon

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypePowerpoint
          tmpIcon = Images.picPowerPointIcon

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeAcrobat
          tmpIcon = Images.picAcrobatIcon

        Case manager.GlobalDeclarations.DocTypeEnum.DocTypeWebLink
          tmpIcon = Images.picHTMLIcon

        Case Else
          tmpIcon = Images.picOtherIcon

      End Select
    End If

    If ext > "" And ext <> ".exe" And ext <> ".dll" And ext <> ".ico" And ext <> ".cur" And ext <> ".lnk" Then
      ' Caches the result for this extension; later calls with the same extension return it from
      ' the lookup above.
      DocInfoManagerBase.GlobalIconDB.Add(tmpIcon, ext)
    End If

    Return tmpIcon

  End Function


  Public ReadOnly Property Fertile() As Boolean
    Get
      Return MyFertile
    End Get
  End Property

  Public ReadOnly Property DocName() As String
    Get
      Try
        ' The provider browser supplies the name; if it throws, the raw DocPath is shown instead.
        Return ProviderBrowser.GetDocName(Me)
      Catch ex As Exception
        Return DocPath
      End Try
    End Get

  End Property

  Public Property SpecialDisplayName As String
    Get
      Return MyDisplayName
    End Get

    Set(value As String)
      MyDisplayName = value
    End Set

  End Property

  Public ReadOnly Property DisplayName() As String
    Get
      ' An explicit display name wins.
      DisplayName = MyDisplayName
      If DisplayName = "" Then
        If TargetType = manager.GlobalDeclarations.TargetTypeEnum.TargetTypeSoftLinkResolved Then
          ' For a resolved soft link the name of the target node is read through a fresh clone and
          ' kept, so the lookup happens only once.
          MyDisplayName = GetResolvedDi().DisplayName
          Return MyDisplayName
        End If

        Dim name As String = DocName

        If Not name Is Nothing AndAlso name.EndsWith(".lnk", System.StringComparison.OrdinalIgnoreCase) Then
          ' Strips a shortcut suffix regardless of case, for example "Report.LNK" becomes
          ' "Report"; this derived name is not stored.
          name = name.Substring(0, name.Length - 4)
        End If

        DisplayName = name
      End If
    End Get
  End Property

  Public Property DocType() As manager.GlobalDeclarations.DocTypeEnum
    Get
      Return MyDocType
    End Get
    Set(ByVal Value As manager.GlobalDeclarations.DocTypeEnum)
      If Value <> MyDocType Then
        MyDocType = Value
        'break referrence of App SOURCE
        DocApplication = Nothing

      End If
    End Set
  End Property

  Public Property TargetType() As manager.GlobalDeclarations.TargetTypeEnum
    Get
      Dim ret As manager.GlobalDeclarations.TargetTypeEnum
      ret = MyTargetType
      Return ret
    End Get
    Set(ByVal Value As manager.GlobalDeclarations.TargetTypeEnum)
      MyTargetType = Value
    End Set
  End Property

  Public Property ProviderID() As manager.GlobalDeclarations.ProviderEnum
    Get
      Return MyProviderID
    End Get
    Set(ByVal Value As manager.GlobalDeclarations.ProviderEnum)
      If MyProviderID <> Value Then
        MyProviderID = Value

        ' Clearing the browser makes the ProviderBrowser property create one again for the new
        ' provider.
        ProviderBrowser = Nothing

      End If

    End Set
  End Property

  Public Property AddComment() As String
    Get
      Dim ret As String
      ret = myComment
      Return ret
    End Get
    Set(ByVal Value As String)
      myComment = Value
    End Set
  End Property

  Public Overrides Function ToString() As String
    Dim ret As String = DisplayName
    If ret Is Nothing Then
      ret = ""
    End If
    If ret.Trim() = "" Then
      ' Blank or whitespace display names fall back to a fixed localized text.
      ret = languages.Languages.GetString(984)
    End If
    Return ret
  End Function

  Public ReadOnly Property CopyToName() As String
    Get
      If Me.ProviderID = 0 Then Return ""
      ' A local file without a target is named after its display name, or its file name, and gets
      ' the document's suffix when it lacks it; for example "Budget" with DocPath
      ' "C:\x\budget.XLSX" gives "Budget.xlsx".
      If (Target = "" AndAlso ProviderID = GlobalDeclarations.ProviderEnum.ProviderLocalFileSystem) Then
        Dim newName As String
        Dim ext As String
        ext = DocSuffix.ToLower
        newName = DisplayName
        If newName = "" Then
          newName = System.IO.Path.GetFileName(DocPath)
        End If
        newName = elvobex.lib.Util.MakeStringFileSystemCompatible(newName, True)
        If System.IO.Path.GetExtension(newName).ToLower <> ext Then
          newName = newName & ext
        End If
        Return newName
      Else
        ' Every other node takes its provider's document name, made usable as a file name.
        Return elvobex.lib.Util.MakeStringFileSystemCompatible(DocName, True)
      End If

    End Get
  End Property

  ' Constructor. In order to initialize the internals of this class always make sure you step throwgh here, too.
  Public Sub New(db As db.DbMain)
    Me.myDB = db
  End Sub

  Public Function GetResolvedDi() As DocInfoManagerBase
    ' Nodes that are not resolved soft links stand for themselves.
    If TargetType <> GlobalDeclarations.TargetTypeEnum.TargetTypeSoftLinkResolved Then
      Return Me
    Else
      ' Target holds the link in string form; its NodeID selects the node to read.
      Dim hi As HyperlinkInfo = HyperlinkInfo.FromString(Target)
      Dim targetRec As db.StructureRecord = Nothing

      Try
        ' Fetch errors are swallowed; a Nothing record is then turned into a broken link by
        ' ReadSoftlinkFromDb.
        targetRec = DB.TreeModel.FetchNodeWithItem(hi.NodeID, GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ForwardOnly)
      Catch ex As Exception
      End Try


      ' The target's data goes into a new empty clone, so this node keeps its own state.
      Dim di As DocInfoManagerBase = CreateEmptyClone
      di.ReadSoftlinkFromDb(targetRec, hi)
      ' Releases the record once the clone has read it.
      If Not targetRec Is Nothing Then targetRec.ReadOnlyUnlock()
      Return di
    End If


  End Function

  Protected Sub SetBrokenLink()
    ' Each assignment goes through its property, so DocApplication and ProviderBrowser are reset
    ' as well; IsBrokenLink tests these same three values.
    DocType = GlobalDeclarations.DocTypeEnum.DocTypeStructure
    ProviderID = GlobalDeclarations.ProviderEnum.ProviderFolder
    TargetType = GlobalDeclarations.TargetTypeEnum.TargetTypeSoftLinksBroken
  End Sub

  Public ReadOnly Property IsBrokenLink As Boolean
    Get
      Return DocType = manager.GlobalDeclarations.DocTypeEnum.DocTypeStructure AndAlso ProviderID = manager.GlobalDeclarations.ProviderEnum.ProviderFolder AndAlso TargetType = manager.GlobalDeclarations.TargetTypeEnum.TargetTypeSoftLinksBroken
    End Get
  End Property

  Public Function ReadSoftlinkFromDb(targetRec As db.StructureRecord, hi As HyperlinkInfo) As Object
    ' Set before any branch, so even a broken-link result is never written back by SaveToDB.
    myIsResolvedSoftlink = True

    If targetRec Is Nothing OrElse Not targetRec.HasRecord() Then
      SetBrokenLink()
      SpecialDisplayName = languages.Languages.GetString("ErrSoftlinkTargetNodeMissing")
      Return Nothing
    End If

    Try
      targetRec.TryLock(GlobalDeclarations.ReadWriteEnum.modeRead, False)
      ReadFromDb(targetRec)

      ' A link that stores a non-zero item GUID is broken when the target node now holds an item
      ' with a different GUID.
      If hi.ItemGUID IsNot Nothing AndAlso Not hi.ItemGUID.Equals(GlobalDeclarations.ZeroGUID) AndAlso Not targetRec.GUID.Equals(hi.ItemGUID) Then
        SetBrokenLink()
        SpecialDisplayName = languages.Languages.GetString("ErrSoftlinkTargetItemChanged") ' "Soft.Link: Target changed!"
      End If
    Catch ex As Exception
      SetBrokenLink()
      SpecialDisplayName = languages.Languages.GetString("ErrSoftlinkTargetOtherError") ' "Soft.Link: Other Error!"
    End Try

    Return Nothing
  End Function

  'Save the current state of the DocInfoManager to the database record.
  Public Sub SaveToDB(rec As db.StructureRecord)
    ' A resolved soft link holds the target's data, so saving it would copy that data into this
    ' record.
    If myIsResolvedSoftlink Then Return
    If Not rec.RecOK() Then Return

    rec.Path = GlobalDocPath
    rec.Provider = ProviderID
    rec.DocType = DocType
    rec.Target = Target
    rec.TargetType = TargetType
    rec.Title = DisplayName
    If SpecialIcon IsNot Nothing Then rec.Icon = SpecialIcon

    ' The source is written unless it is a local file and the option to store file system sources
    ' is off; in that case provider and path are cleared.
    If SourceProviderID <> GlobalDeclarations.ProviderEnum.ProviderLocalFileSystem OrElse GlobalDeclarations.Options.StoreFileSystemSource Then
      rec.SourceProvider = SourceProviderID
      rec.SourcePath = SourcePath
    Else
      rec.SourceProvider = GlobalDeclarations.ProviderEnum.ProviderGlobal ' set this to 0
      rec.SourcePath = Nothing
    End If

    ' An empty comment or a default date leaves the record's existing note or date as it is.
    If AddComment <> "" Then rec.Note = AddComment
    rec.TextFormat = AddTextFormat
    If AddDate <> Nothing Then rec.RefDate = AddDate
  End Sub

  Public Sub ReadFromDb(rec As db.StructureRecord)
    ' The provider is set before the path, so a local path is later derived through the browser of
    ' this provider.
    ProviderID = rec.Provider
    DocType = rec.DocType
    ' Assigns the global path, which clears the local one until DocPath is next read.
    GlobalDocPath = rec.Path
    Target = rec.Target
    TargetType = rec.TargetType
    SpecialDisplayName = rec.Title
    AddDate = CDate(rec.RefDate)

    SourceProviderID = rec.SourceProvider
    SourcePath = rec.SourcePath

    ' An exporter ID with no path moves into the path and the target type is cleared.
    If TargetType = manager.GlobalDeclarations.TargetTypeEnum.TargetTypeExporterID AndAlso elvobex.lib.Util.IsBlank(GlobalDocPath) Then
      GlobalDocPath = Target
      TargetType = manager.GlobalDeclarations.TargetTypeEnum.TargetTypeNone
    End If

    SpecialIcon = rec.Icon
    ' An empty icon becomes Nothing, so SaveToDB does not write it back.
    If SpecialIcon.DataType = ImageUnion.TypeSelector.Empty Then SpecialIcon = Nothing

    ' Node flags are read only when the record reports node data.
    If rec.GetHasNodes() Then
      myNodeReadOnly = rec.NodeReadOnlyFlag
      MyFertile = rec.Fertile
      myStructElem = rec.StructElem
      myListElem = rec.ListElem
    End If
  End Sub

  Public Overridable Sub Dispose()
    If Children IsNot Nothing Then
      ' Children are disposed recursively before the database reference is dropped.
      For Each di In Children
        di.Dispose()
      Next
    End If

    myDB = Nothing
  End Sub

End Class
