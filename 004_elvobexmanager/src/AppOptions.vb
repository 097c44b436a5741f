' Holds the manager application's user settings and moves them between its public fields and an
' INI file in the application-data folder, using the OptionIO helpers inherited from IniOptions.
' The constructor applies the overrides, builds the INI path and seeds the language and tab keys,
' but it does not read the file. ReadOptions runs DoIO in the read direction, expands the folder
' paths and resets the transfer prompts; a read pass ends in SetLanguage, which sets the thread UI
' culture and the help file name. WriteOptions first refreshes the plugin-owned values from the
' file through a second instance, then writes. Validate and ChangeOptionsByUserAccess adjust
' fields after loading.
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports elvobex.lib
Imports elvobex.manager.languages
Imports Scripting

Public Class AppOptions
    Inherits IniOptions

    ''' <summary>
    ''' Written under the key "Version" on every DoIO pass, with itself as the default.
    ''' </summary>
    Const IniFileVersion As String = "4.0"
    ''' <summary>
    ''' Set to False only by the protected constructor, which SynchronizePluginSettings uses for its
    ''' temporary instance.
    ''' </summary>
    Protected IsAppOptionsClass As Boolean = True

    Protected InitialOptions As AppOptions

    ''' <summary>
    ''' SetLanguage maps "407" to culture "de" and any other value to "en"; it replaces "0" with
    ''' "407". ProgStartInit sets "407" before any read, and DoIO passes the current value as the
    ''' default, so a file without the key keeps "407".
    ''' </summary>
    Public LangID As String
    ''' <summary>
    ''' Assigned only in SetLanguage, always "de" or "en"; it drives both the thread UI culture and
    ''' GlobalHelpFileName.
    ''' </summary>
    Public CultureCode As String
    Private PrevLangID As String
    ''' <summary>
    ''' When True, SetLanguage ignores the stored LangID and derives both LangID and CultureCode
    ''' from the system culture.
    ''' </summary>
    Public UseSystemLocale As Boolean
    Public ForceStdFont As Boolean

    ''' <summary>
    ''' Relative folder name that the Default* folder properties append to a shell folder.
    ''' </summary>
    Public GlobalDefaultFolder As String = "Elvobex"
    Public GlobalExportFolder As String = "Elvobex\Export"
    ''' <summary>
    ''' Built by SetLanguage from CultureCode, for example "NormMgr4_DE.chm" for "de".
    ''' </summary>
    Public GlobalHelpFileName As String

    Public MailInboxFolder As String
    Public MailInboxFolderActivate As Boolean
    Public FileInboxFolder As String
    Public TypeIconFolder As String

    Public ExportFolder As String
    Public ExportFolderKeepDays As Integer

    Private OldDocumentFolder As String 'temporary locations for use in conversion
    Public WorkingFolder As String
    Public WorkingFolderW2S As String
    Public LinkFolder As String

    Public FormLeft As Short
    Public FormTop As Short
    Public FormHeight As Short
    Public FormWidth As Short
    Public AppBarWidth As Short
    ''' <summary>
    ''' Together with LeftPaneWidthPercent it is checked after each DoIO pass: if either exceeds
    ''' 100, both are reset to 50.
    ''' </summary>
    Public TopPaneHeightPercent As Short
    Public LeftPaneWidthPercent As Short

    Public FormMaximized As Boolean

    ''' <summary>
    ''' Replaced on each read by up to MruMax entries from the "StructureMRU" section, and written
    ''' back with the same limit.
    ''' </summary>
    Public MRU As New ArrayList()
    Public Const MruMax As Integer = 5
    Public RecallTransferCompare As Boolean
    ''' <summary>
    ''' Not kept between sessions: ReadOptions sets it back to Yes after every read.
    ''' </summary>
    Public RecallTransferCompareValue As DialogResult
    Public RecallTransferTargetInformation As Boolean
    Public RecallTransferTargetWarning As Boolean
    Public RecallTransferAutoName As Boolean
    Public RecallTransferAutoNameValue As DialogResult
    ''' <summary>
    ''' This field, RecallWordSaveWarning, RecallAcrobatSaveWarning and MoveEmailToElvobexFolder are
    ''' copied from the file before a default WriteOptions call, so the stored values win over the
    ''' ones held here.
    ''' </summary>
    Public RecallExcelSaveWarning As Boolean
    Public RecallWordSaveWarning As Boolean
    Public RecallAcrobatSaveWarning As Boolean
    Public RecallWordImportSaveWarning As Boolean
    Public RecallWordCommunicationHint As Boolean
    Public RecallTransferJolietWarning As Boolean
    Public RecallChangeStructureIdWarning As Boolean
    Public RecallCommitTransport As Boolean
    Public RecallHyperlinkInfo As Boolean
    Public RecallVistaPasteBugWarning As Boolean
    Public RecallHtmlChangeWarning As Boolean
    Public RecallHtmlNormalizeWarning As Boolean
    Public RecallHtmlOrigWarning As Boolean
    Public RecallMultipleStructureFileWarning As Boolean
    Public RecallChangeDocPathWarning As Boolean

    Public ReferenceShowFileName As Boolean
    Public ReferenceShowKeywords As Boolean

    Public JurisEnabled As Boolean
    Public JurisDBIDs As Dictionary = New DictionaryClass()

    Public JurisLogin As String
    ''' <summary>
    ''' Stored only while JurisSavePassword is True; otherwise DoIO writes an empty string under its
    ''' key.
    ''' </summary>
    Public JurisPassword As String
    Public JurisUseSSL As Boolean
    Public JurisProxyLoginPage As String
    Public JurisDocPage As String
    ''' <summary>
    ''' Must be handled before JurisPassword in DoIO, because it decides which branch handles the
    ''' password in the same pass.
    ''' </summary>
    Public JurisSavePassword As Boolean
    Public JurisUseIE As Boolean

    Public URLUseIE As Boolean

    Public NotifyIconVisible As Boolean
    Public HoverButtonVisible As Boolean

    Public QuickAttachHistoryNumEntries As Integer

    Public ShowNodesInListView As Boolean
    Public InternalTreeVisible As Boolean
    Public AppBarVisible As Boolean
    Public SortString As String

    Public DefaultTargetTypes As String

    Public LogDisplayWriteOnly As Boolean
    Public LogDisplaySharedNodes As Boolean

    Public AutoSaveDefault As Boolean
    Public UseDocumentFolderDefault As Boolean
    Public UseFileInboxFolderDefault As Boolean
    ''' <summary>
    ''' Validate turns this off when BackupFolder is empty.
    ''' </summary>
    Public UseBackupFolder As Boolean
    Public DocumentFolderDefault As String
    Public BackupFolder As String
    Public HideListDefault As Boolean

    Public AutoCopyIcons As Boolean

    Public ShowMenusTooltips As Boolean
    Public ShowDialogsTooltips As Boolean

#Region " Sql Server Options "

    Public HomeServer As String
    Public SqlServerUseServerAuth As Boolean
    Public SqlServerUser As String = "Elvobex"
    ''' <summary>
    ''' Handled by OptionPasswordIO instead of OptionIO, under the key "SqlServerPwd".
    ''' </summary>
    Public SqlServerPsw As String

#End Region
    Public EnableIconSet1 As Boolean
    Public EnableRowIconsBeta As Boolean

    Public HtmlTextPasteMode As HtmlPasteMethodEnum
    Public ImportTargetPlace As ImportTargetPlaceEnum
    Public ImportWhat As ImportWhatEnum
    Public ImportOptionsImportWordStyle As Boolean

    'Word2Struct Global settings
    Public ExportFormat As ExportFormatEnum
    Public ExportOptionsExportAttachments As Boolean
    Public ExportOptionsExportStructStyle As Boolean
    Public ExportOptionsOpenAfterExport As Boolean
    Public ExportOptionsExportText As Boolean
    Public ExportOptionsHeadingLevel As Integer

    'Finite State Indicators for complex operations
    Public SpecialMode As Boolean

    Public NewProjectDestination As FileOrServerEnum

    Public AutoFolderEnableForViewers As Boolean
    Public AutoFolderEnableForBrowsers As Boolean
    Public MoveEmailToElvobexFolder As Boolean

    '''Operational Code
    '   from Here on PluginSettings that are not BL important
    Public ElvobexDesktopButtonVisible As Boolean

    '   Enable the storage of the original filesystem source and source-type
    '   ins the database
    Public StoreFileSystemSource As Boolean

    '   Search Engine Options.
    Public SearchEngine As SearchEngineTypeEnum


    '''Beta options
    Public BetaProgLicense As String
    Public BetaStructureLicense As String

    Private optDataChanged As Boolean

    '''Constants
    'Layout parameters for first run of NormMgr
    Public Const DefaultFormHeight As Integer = 710
    Public Const DefaultFormWidth As Integer = 940
    Public Const DefaultFormLeft As Integer = 80
    Public Const DefaultFormTop As Integer = 60

    ''' <summary>
    ''' DoIO reads and writes only the keys already present here, so a tab must be seeded
    ''' (ProgStartInit adds every entry of VisibleTabKeys as False) or it is never loaded or saved.
    ''' </summary>
    Public VisibleTabs As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Typed as Object, so ProgStartInit enumerates this String array late-bound.
    ''' </summary>
    Protected VisibleTabKeys As Object = New String() {"Explorer", "FileInbox", "MailInbox", "History", "ExtHistory", "DocList", "SharedNodes"}


    Private Sub DoIOReg(ByRef IODir As [lib].Options.nfIODirEnum)
    End Sub

    ''' <summary>
    ''' legacy: now readonly
    ''' </summary>
    Public ReadOnly Property DefaultExportFolder() As String
        Get
            ' For example, this gives "<Temp>\Elvobex\Export".
            Return Util.ConcatPaths( _
            My.Computer.FileSystem.SpecialDirectories.Temp, _
            GlobalExportFolder)
        End Get
    End Property

    ''' <summary>
    ''' Example: the application-data shell folder plus "\Elvobex\_Mail"; used as the default for
    ''' the "MailInboxFolder" key.
    ''' </summary>
    Public ReadOnly Property DefaultMailInboxFolder() As String
        Get
            Return Util.ConcatPaths( _
                ShellFolders.GetShellFolder(ShellFolders.CSIDL.APPDATA, False), _
                "\Elvobex\_Mail")
        End Get
    End Property

    ''' <summary>
    ''' Includes the localized "InboxFolderName" string, so the result follows the UI culture at the
    ''' time DoIO evaluates it. Within a read pass that is the culture from before SetLanguage runs
    ''' at the end of DoIO.
    ''' </summary>
    Public ReadOnly Property DefaultFileInboxFolder() As String
        Get
            Return Util.ConcatPaths( _
                ShellFolders.GetShellFolder(5, False), _
                GlobalDefaultFolder & "\" & Languages.GetString("InboxFolderName"))

        End Get
    End Property

    ''' <summary>
    ''' Default for "TypeIconFolder": the application-data shell folder plus "\Elvobex\Icons".
    ''' </summary>
    Public ReadOnly Property DefaultTypeIconFolder() As String
        Get
            Return Util.ConcatPaths( _
                ShellFolders.GetShellFolder(ShellFolders.CSIDL.APPDATA, False), _
                "\Elvobex\Icons")
        End Get
    End Property

    'when instantiating an AppObject(), these values have to be passed. And active changing would not work:
    'new StructureOptions also would change.
    Public ReadOnly Property DefaultWorkingFolder() As String
        Get
            ' Same shell folder and GlobalDefaultFolder as DefaultProjectFolder and
            ' DefaultWorkingFolderW2S, so all three give the same path.
            Return Util.ConcatPaths( _
                ShellFolders.GetShellFolder(5, False), _
                GlobalDefaultFolder)
        End Get
    End Property

    Public ReadOnly Property DefaultProjectFolder() As String
        Get
            ' Default for the "DocumentFolderDefault" key.
            Return Util.ConcatPaths( _
                ShellFolders.GetShellFolder(5, False), _
                GlobalDefaultFolder)
        End Get
    End Property

    Public ReadOnly Property DefaultWorkingFolderW2S() As String
        Get
            Return Util.ConcatPaths( _
                ShellFolders.GetShellFolder(5, False), _
                GlobalDefaultFolder)
        End Get
    End Property

    'in inRegistry lies the key - if not specified, the primary key is assumed.
    Public Sub ChangePlugins(ByVal install As Boolean)
        ' Always writes, whatever the install value, putting that value into each of seven keys in
        ' the sections named after each plugin, with True as the default.
        OptionIO([lib].Options.nfIODirEnum.Write, install, "IEToolbarEnabled", True, "IE Plugin")
        OptionIO([lib].Options.nfIODirEnum.Write, install, "EnableToolbar", True, "Acrobat Plugin")
        OptionIO([lib].Options.nfIODirEnum.Write, install, "OutlookToolbarVisible", True, "MsOffice AddIn")
        OptionIO([lib].Options.nfIODirEnum.Write, install, "ExcelToolbarVisible", True, "MsOffice AddIn")
        OptionIO([lib].Options.nfIODirEnum.Write, install, "WordToolbarVisible", True, "MsOffice AddIn")
        OptionIO([lib].Options.nfIODirEnum.Write, install, "PowerPointToolbarVisible", True, "MsOffice AddIn")
        OptionIO([lib].Options.nfIODirEnum.Write, install, "ShellExtensionEnabled", True, "Shell Ext")
    End Sub


    Protected Sub SynchronizePluginSettings()
        ' Builds a second instance and reads the INI into it, then copies these four values
        ' into this one, so a following write keeps what the plugins stored instead of
        ' overwriting it with the values held here. Reading runs SetLanguage on that instance
        ' too, so the thread UI culture is saved before and restored afterwards.
        Dim savedUICulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        ' Same overrides and, through the constructor, the same INI path, so the read sees exactly
        ' what this instance would write over.
        Dim a As New AppOptions(False, myOverrides)
        a.DoIO(Options.nfIODirEnum.Read)
        Thread.CurrentThread.CurrentUICulture = savedUICulture
        RecallAcrobatSaveWarning = a.RecallAcrobatSaveWarning
        RecallExcelSaveWarning = a.RecallExcelSaveWarning
        RecallWordSaveWarning = a.RecallWordSaveWarning
        MoveEmailToElvobexFolder = a.MoveEmailToElvobexFolder
    End Sub

    ''' <summary>
    ''' With the default True, the plugin-owned values are refreshed from the file first; pass False
    ''' to write this instance's own values for them as well.
    ''' </summary>
    Public Sub WriteOptions(Optional ByVal omitPluginSettings As Boolean = True)
        If omitPluginSettings Then
            SynchronizePluginSettings()
        End If
        DoIO(Options.nfIODirEnum.Write)
    End Sub

    ''' <summary>
    ''' Called only from ReadOptions after DoIO, so it works on the values just read; LinkFolder is
    ''' not passed.
    ''' </summary>
    Protected Sub ExpandPaths()
        SafeExpandPath(MailInboxFolder)
        SafeExpandPath(DocumentFolderDefault)
        SafeExpandPath(BackupFolder)
        SafeExpandPath(FileInboxFolder)
        SafeExpandPath(TypeIconFolder)
        SafeExpandPath(ExportFolder)
        SafeExpandPath(WorkingFolder)
        SafeExpandPath(WorkingFolderW2S)
    End Sub

    ''' <summary>
    ''' Callers must call this after construction; the constructor only prepares defaults and the
    ''' file path.
    ''' </summary>
    Public Sub ReadOptions()
        DoIO(Options.nfIODirEnum.Read)
        ExpandPaths()

        'Don't restore this state, use default HideList state
        RecallTransferCompare = True
        RecallTransferTargetWarning = True
        RecallTransferTargetInformation = True
        RecallTransferAutoName = True
        ' Both remembered answers go back to Yes, the same defaults DoIO uses for their keys.
        RecallTransferAutoNameValue = DialogResult.Yes
        RecallTransferCompareValue = DialogResult.Yes
    End Sub

    ''' <summary>
    ''' One method serves both directions: each OptionIO call takes the direction, the field, the
    ''' key, the default and an optional section. The order matters: JurisSavePassword comes before
    ''' the password branch, the pane check runs after all values, and SetLanguage runs last on
    ''' read.
    ''' </summary>
    Protected Overloads Overrides Sub DoIO(ByVal IODir As Elvobex.lib.Options.nfIODirEnum)
        MyBase.DoIO(IODir)
        If IODir = Elvobex.lib.Options.nfIODirEnum.Read Then
            Dim cc As CultureInfo = Languages.GetSystemCulture()
            If cc.TwoLetterISOLanguageName <> "de" Then
                cc = New CultureInfo("en")
            End If
        End If

        ' Takes the INI file's folder and creates it, so a write on first run has a place to go.
        Dim fi As FileInfo = New FileInfo(IniFileName)
        Dim iniFolder As String = fi.DirectoryName
        If Not Util.CreateFolder(iniFolder) Then
            Util.CreateFolder(iniFolder)
        End If

        'make it faster!
        Dim ioDirClass As Options.nfIODirEnum = IODir

        'Changed in Version 2.3
        'setting of defaultfolder 
        'set to read-only property. 


        OptionIO(ioDirClass, LangID, "LangID", LangID)
        ' This and the two previous keys have no section argument, so they go to the base class's
        ' primary section.
        OptionIO(ioDirClass, UseSystemLocale, "UseSystemLocale", True)
        OptionIO(ioDirClass, ForceStdFont, "ForceStdFont", False)

        ' The defaults come from the Default* properties, which are evaluated again on every pass
        ' in both directions.
        OptionIO(ioDirClass, WorkingFolder, "WorkingFolder", DefaultWorkingFolder)
        OptionIO(ioDirClass, MailInboxFolder, "MailInboxFolder", DefaultMailInboxFolder)
        OptionIO(ioDirClass, MailInboxFolderActivate, "MailInboxFolderActivate", False)
        OptionIO(ioDirClass, FileInboxFolder, "FileInboxFolder", DefaultFileInboxFolder)
        OptionIO(ioDirClass, TypeIconFolder, "TypeIconFolder", DefaultTypeIconFolder)
        OptionIO(ioDirClass, ExportFolder, "ExportFolder", DefaultExportFolder)
        OptionIO(ioDirClass, ExportFolderKeepDays, "ExportFolderKeepDays", 3)
        OptionIO(ioDirClass, WorkingFolderW2S, "WorkingFolderW2S", DefaultWorkingFolderW2S)


        OptionIO(ioDirClass, IniFileVersion, "Version", IniFileVersion)
        OptionIO(ioDirClass, DefaultTargetTypes, "DefaultTargetTypes", "")

        ' Short fields with Integer constants as defaults, all in the "Layout" section.
        OptionIO(ioDirClass, FormLeft, "FormLeft", DefaultFormLeft, "Layout")
        OptionIO(ioDirClass, FormTop, "FormTop", DefaultFormTop, "Layout")
        OptionIO(ioDirClass, FormHeight, "FormHeight", DefaultFormHeight, "Layout")
        OptionIO(ioDirClass, FormWidth, "FormWidth", DefaultFormWidth, "Layout")
        OptionIO(ioDirClass, AppBarWidth, "AppBarWidth", 300, "Layout")
        OptionIO(ioDirClass, TopPaneHeightPercent, "TopPaneHeightPercent", 50, "Layout")
        OptionIO(ioDirClass, LeftPaneWidthPercent, "LeftPaneWidthPercent", 30, "Layout")

        OptionIO(ioDirClass, FormMaximized, "FormMaximized", True, "Layout")
        OptionIO(ioDirClass, InternalTreeVisible, "InternalTreeVisible", True, "Layout")
        OptionIO(ioDirClass, AppBarVisible, "AppBarVisible", False, "Layout")

        OptionIO(ioDirClass, ReferenceShowFileName, "RefShowFileName", False, "Layout")
        OptionIO(ioDirClass, ReferenceShowKeywords, "RefShowKeywords", False, "Layout")
        OptionIO(ioDirClass, SortString, "SortString", "", "Layout")


        ' Juris options share the "Juris" section; JurisEnabled defaults to True but can later be
        ' cleared by ChangeOptionsByUserAccess.
        OptionIO(ioDirClass, JurisEnabled, "JurisEnabled", True, "Juris")
        OptionIO(ioDirClass, JurisLogin, "JurisLogin", "", "Juris")
        OptionIO(ioDirClass, JurisUseSSL, "JurisUseSSL", False, "Juris")
        OptionIO(ioDirClass, JurisSavePassword, "JurisPasswordSave", False, "Juris")
        OptionIO(ioDirClass, JurisProxyLoginPage, "JurisProxyLoginPage", "", "Juris")
        OptionIO(ioDirClass, JurisDocPage, "JurisDocPage", "", "Juris")
        OptionIO(ioDirClass, JurisUseIE, "JurisUseIE", True, "Juris")

        OptionIO(ioDirClass, URLUseIE, "URLUseIE", True)

        OptionIO(ioDirClass, LogDisplayWriteOnly, "LogDisplayWriteOnly", True, "Layout")
        OptionIO(ioDirClass, LogDisplaySharedNodes, "LogDisplaySharedNodes", True, "Layout")

        OptionIO(ioDirClass, HoverButtonVisible, "HoverButtonVisible", True, "Layout")
        OptionIO(ioDirClass, NotifyIconVisible, "NotifyIconVisible", False, "Layout")

        OptionIO(ioDirClass, AutoSaveDefault, "AutoSaveDefault", True)
        OptionIO(ioDirClass, UseDocumentFolderDefault, "UseDocumentFolderDefault", False)
        OptionIO(ioDirClass, UseFileInboxFolderDefault, "UseFileInboxFolderDefault", False)
        OptionIO(ioDirClass, UseBackupFolder, "UseBackupFolder", False)
        OptionIO(ioDirClass, DocumentFolderDefault, "DocumentFolderDefault", DefaultProjectFolder)
        OptionIO(ioDirClass, BackupFolder, "BackupFolder", "")
        ' The only key in the "GUI" section; defaults to 20 entries.
        OptionIO(ioDirClass, QuickAttachHistoryNumEntries, "QuickAttachHistoryNumEntries", 20, "GUI")


        OptionIO(ioDirClass, AutoCopyIcons, "AutoCopyIcons", True)

        OptionIO(ioDirClass, HideListDefault, "HideListDefault", False)
        OptionIO(ioDirClass, SpecialMode, "SpecialMode", False)

        ' The key names differ from the field names here ("TransferCompare",
        ' "TransferCompareValue"); renaming either key would orphan stored values.
        OptionIO(ioDirClass, RecallTransferCompare, "TransferCompare", False, "Recall")
        OptionIO(ioDirClass, RecallTransferCompareValue, "TransferCompareValue", DialogResult.Yes, "Recall")
        OptionIO(ioDirClass, RecallTransferTargetInformation, "RecallTransferTargetInformation", False, "Recall")
        OptionIO(ioDirClass, RecallTransferTargetWarning, "RecallTransferTargetWarning", False, "Recall")
        OptionIO(ioDirClass, RecallTransferAutoName, "RecallTransferAutoName", False, "Recall")
        OptionIO(ioDirClass, RecallTransferAutoNameValue, "RecallTransferAutoNameValue", DialogResult.Yes, "Recall")

        OptionIO(ioDirClass, RecallWordImportSaveWarning, "RecallWordImportSaveWarning", False, "Recall")
        OptionIO(ioDirClass, RecallWordCommunicationHint, "RecallWordCommunicationHint", False, "Recall")
        OptionIO(ioDirClass, RecallTransferJolietWarning, "RecallTransferJolietWarning", False, "Recall")
        OptionIO(ioDirClass, RecallChangeStructureIdWarning, "RecallChangeStructureIdWarning", False, "Recall")
        OptionIO(ioDirClass, RecallCommitTransport, "RecallCommitTransport", False, "Recall")
        OptionIO(ioDirClass, RecallHyperlinkInfo, "RecallHyperlinkInfo", False, "Recall")
        OptionIO(ioDirClass, RecallVistaPasteBugWarning, "RecallVistaPasteBugWarning", False, "Recall")
        OptionIO(ioDirClass, RecallExcelSaveWarning, "RecallExcelSaveWarning", False, "Recall")
        OptionIO(ioDirClass, RecallWordSaveWarning, "RecallWordSaveWarning", False, "Recall")
        OptionIO(ioDirClass, RecallAcrobatSaveWarning, "RecallAcrobatSaveWarning", False, "Recall")
        OptionIO(ioDirClass, RecallHtmlChangeWarning, "RecallHtmlChangeWarning", False, "Recall")
        OptionIO(ioDirClass, RecallHtmlNormalizeWarning, "RecallHtmlNormalizeWarning", False, "Recall")
        OptionIO(ioDirClass, RecallHtmlOrigWarning, "RecallHtmlOrigWarning", False, "Recall")
        OptionIO(ioDirClass, RecallMultipleStructureFileWarning, "RecallMultipleStructureFileWarning", False, "Recall")
        OptionIO(ioDirClass, RecallChangeDocPathWarning, "RecallChangeDocPathWarning", False, "Recall")


        ' The key name is "IconSet1" in the "NodeIconSets" section, not the field name.
        OptionIO(ioDirClass, EnableIconSet1, "IconSet1", False, "NodeIconSets")
        OptionIO(ioDirClass, EnableRowIconsBeta, "EnableRowIconsBeta", False)

        OptionIO(ioDirClass, ShowMenusTooltips, "ShowMenusTooltips", True)
        OptionIO(ioDirClass, ShowDialogsTooltips, "ShowDialogsTooltips", True)

        ' Server connection settings use the "DbServer" section, which NewProjectDestination
        ' shares further down.
        OptionIO(ioDirClass, HomeServer, "HomeServer", "", "DbServer")
        OptionIO(ioDirClass, SqlServerUseServerAuth, "SqlServerUseServerAuth", False, "DbServer")
        OptionIO(ioDirClass, SqlServerUser, "SqlServerUser", "Elvobex", "DbServer")
        OptionPasswordIO(ioDirClass, SqlServerPsw, "SqlServerPwd", "DbServer")

        OptionIO(ioDirClass, HtmlTextPasteMode, "HtmlTextPasteMode", HtmlPasteMethodEnum.Normalized)
        OptionIO(ioDirClass, ImportTargetPlace, "ImportTargetPlace", ImportTargetPlaceEnum.AddBelow)
        OptionIO(ioDirClass, ImportWhat, "ImportWhat", ImportWhatEnum.CompleteDocument)
        OptionIO(ioDirClass, ImportOptionsImportWordStyle, "ImportOptionsImportWordStyle", False)

        OptionIO(ioDirClass, ExportFormat, "ExportFormat", ExportFormatEnum.Word)
        OptionIO(ioDirClass, ExportOptionsExportAttachments, "ExportOptionsExportAttachments", False)
        OptionIO(ioDirClass, ExportOptionsExportStructStyle, "ExportOptionsExportStructStyle", False)
        OptionIO(ioDirClass, ExportOptionsOpenAfterExport, "ExportOptionsOpenAfterExport", True)
        OptionIO(ioDirClass, ExportOptionsExportText, "ExportOptionsExportText", True)
        OptionIO(ioDirClass, ExportOptionsHeadingLevel, "ExportOptionsHeadingLevel", 1)

        OptionIO(ioDirClass, NewProjectDestination, "NewProjectDestination", FileOrServerEnum.AskMe, "DbServer")

        OptionIO(ioDirClass, AutoFolderEnableForViewers, "AutoFolderEnableForViewers", False, "Plugins")
        OptionIO(ioDirClass, AutoFolderEnableForBrowsers, "AutoFolderEnableForBrowsers", True, "Plugins")
        OptionIO(ioDirClass, MoveEmailToElvobexFolder, "MoveEmailToElvobexFolder", False, "Plugins")

        OptionIO(ioDirClass, ElvobexDesktopButtonVisible, "ElvobexDesktopButtonVisible", True)

        OptionIO(ioDirClass, StoreFileSystemSource, "StoreFileSystemSourceInfo", True)
        ' Stored under "ShowNodesInListViewBeta" even though the field has no suffix.
        OptionIO(ioDirClass, ShowNodesInListView, "ShowNodesInListViewBeta", False)

        OptionIO(ioDirClass, SearchEngine, "SearchEngine", SearchEngineTypeEnum.MSIndexingService)

        ' Results go into a new dictionary, because assigning into VisibleTabs while the For Each
        ' is enumerating it would throw InvalidOperationException.
        Dim tmpVisibleTabs As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
        For Each kvp As KeyValuePair(Of String, Boolean) In VisibleTabs
            Dim visible As Boolean = kvp.Value
            ' Each tab key is its own entry in the "VisibleTabs" section, defaulting to False when
            ' absent.
            OptionIO(ioDirClass, visible, kvp.Key, False, "VisibleTabs")
            tmpVisibleTabs(kvp.Key) = visible
        Next
        VisibleTabs = tmpVisibleTabs

        ' JurisSavePassword was read earlier in this same pass, so on read the branch follows the
        ' stored choice.
        If JurisSavePassword Then
            OptionPasswordIO(ioDirClass, JurisPassword, "JurisPassword", "Juris")
        Else
            ' On write this clears any stored password; on read the literal argument receives the
            ' value, so no field changes.
            OptionIO(ioDirClass, "", "JurisPassword", "", "Juris")
        End If


        If IODir = Elvobex.lib.Options.nfIODirEnum.Read Then
            ' Example: with MruMax 5 and seven entries stored, at most five come back.
            MRU = ReadStringList("MRU", MruMax, "StructureMRU")
        Else
            'Write section
            WriteStringList(MRU, MruMax, "MRU", "StructureMRU")
        End If

        ' Example: a file with LeftPaneWidthPercent 120 shows the message once and then loads both
        ' percentages as 50.
        If LeftPaneWidthPercent > 100 Or TopPaneHeightPercent > 100 Then
            'This Message should never be shown. If ever, Send your IniFile for further examination.
            AppServices.MsgBox2(Nothing, "Sanity Check: AppOptions.DoIO tried to save or load invalid parameters!", MsgBoxStyle.OkOnly)
            LeftPaneWidthPercent = 50
            TopPaneHeightPercent = 50
        End If

        ''changes for the registry:
        DoIOReg(IODir)

        ' Read-only finishing steps: apply the language, then force the app bar hidden whatever
        ' was stored.
        If IODir = [lib].Options.nfIODirEnum.Read Then
            SetLanguage()
            Me.AppBarVisible = False
            ' Since AppBarVisible was just set False, this means a hidden internal tree is always
            ' made visible, so at least one of the two panes shows.
            If Me.InternalTreeVisible = False And Me.AppBarVisible = False Then
                Me.InternalTreeVisible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example: UseSystemLocale False and LangID "0" gives "407", CultureCode "de", help file
    ''' "NormMgr4_DE.chm" and UI culture "de". With UseSystemLocale True on a French system it gives
    ''' "409" and "en".
    ''' </summary>
    Protected Sub SetLanguage()
        If LangID = "0" Then
            LangID = "407" '"1031" - is german too, but this way we allow the system to change anytime
        End If

        If (UseSystemLocale) Then
            Dim cc As CultureInfo = Languages.GetSystemCulture()
            If cc.TwoLetterISOLanguageName = "de" Then
                LangID = "407"
                CultureCode = "de"
            Else
                LangID = "409"
                CultureCode = "en"
            End If
        Else
            If LangID = "407" Then
                CultureCode = "de"
            Else
                CultureCode = "en"
            End If
        End If
        ' ToUpper turns "de" into "DE", so the name becomes "NormMgr4_DE.chm" or
        ' "NormMgr4_EN.chm".
        GlobalHelpFileName = "NormMgr4_" & CultureCode.ToUpper & ".chm"

        ' The second argument makes the culture use the user's overridden settings from the
        ' system.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(CultureCode, True)
    End Sub

    ''' <summary>
    ''' Narrows the loaded options to what the given access object allows; call it after
    ''' ReadOptions, because a later read would restore the stored values.
    ''' </summary>
    Public Sub ChangeOptionsByUserAccess(ByVal ua As UserAccessClass)

        'If not authorized for German UI, then switch to English
        If Not ua.AllowGermanUi Then
            ' Example: UseSystemLocale True on a German system without German UI access sets
            ' UseSystemLocale False and LangID "409", and SetLanguage then yields "en". When the
            ' values already say English with no system locale, nothing is recomputed.
            If Me.UseSystemLocale OrElse Me.LangID <> "409" Then
                Me.UseSystemLocale = False
                Me.LangID = "409"
                SetLanguage()
            End If
        End If

        'Juris (and Eurofiling) are unauthorized
        If Not ua.AllowJuris Then
            JurisEnabled = False
        End If

        'Newly created file without German UI: switch Juris off
        If IsNewFile AndAlso (Not ua.AllowGermanUi) Then
            ' IsNewFile comes from the base class.
            JurisEnabled = False
        End If
    End Sub


    ''' <summary>
    ''' Turns off the two "use folder" flags whose folder is empty, so no feature runs with an empty
    ''' path.
    ''' </summary>
    Public Sub Validate()
        If UseBackupFolder Then
            If BackupFolder = "" Then
                UseBackupFolder = False
            End If
        End If

        If UseDocumentFolderDefault Then
            If DocumentFolderDefault = "" Then
                UseDocumentFolderDefault = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives LangID its first-run value before any read and seeds every tab key as hidden, so DoIO
    ''' knows which tab keys to handle.
    ''' </summary>
    Public Function ProgStartInit() As Boolean
        LangID = "407"
        For Each key As String In VisibleTabKeys
            VisibleTabs(key) = False
        Next
    End Function

    Private Sub CreateIniFileName()
        ' For example, this gives "<AppData>\Elvobex\NormMgr4.ini". DoIO creates the folder
        ' when it is missing.
        IniFileName = ShellFolders.GetShellFolder(ShellFolders.CSIDL.APPDATA, True)
        ' Appended to the folder returned for the application-data shell folder; both constructors
        ' come here, so every instance uses the same file.
        IniFileName = IniFileName & "\Elvobex\NormMgr4.ini"
    End Sub

    Public Function InitRegistry() As Boolean

    End Function

    ''' <summary>
    ''' Chains to the public constructor, so the INI path and seeded defaults match, then marks the
    ''' instance as a secondary one.
    ''' </summary>
    Protected Sub New(ByVal isAppOptions As Boolean, ByVal newOverrides As Options)
        Me.New(newOverrides)
        Me.IsAppOptionsClass = isAppOptions
    End Sub


    ''' <summary>
    ''' Order: overrides first, then the INI path, then ProgStartInit under an error handler; the
    ''' file itself is not read here.
    ''' </summary>
    Sub New(ByVal newOverrides As [lib].Options)
        MyBase.New()
        Me.SetOverrides(newOverrides)

        CreateIniFileName()

        On Error GoTo exitroutine

        ProgStartInit()
        Exit Sub

exitroutine:
        ' Records a startup error under "NormOptions"; Resume Next then continues after the
        ' failing statement, which reaches Exit Sub, so construction still finishes.
        ManagerServices.RegisterStartupError(New Exception(), "NormOptions")
        Resume Next
    End Sub

End Class
