' Sets up the application's ribbon and toolbar tools in a single pass through InitTools. Each tool
' is given a localized caption from the language tables, fetched by numeric id or by string key,
' along with an optional icon and any number of EnableReasonEnum values. The two popup context
' menus are cached into fields first, because a later step edits a tool instance inside the tree
' menu. After the shared setup, individual tools get direct overrides: instance captions, a
' minimum width, hidden or disabled states, a bitmap image, and the PDF viewer icon loaded from
' the path AppAcrobat reports. myIsInitialized is set last, and Option Compare Text makes any
' string comparison in this file case-insensitive.
Option Compare Text

Imports System.IO
Imports elvobex.manager.languages
Imports elvobex.manager.apps
Imports elvobex.manager.GlobalDeclarations
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms

Partial Friend Class MenuManager

#Region "Tool creation"

    ''' <summary>
    ''' Needs Toolbars already filled with the tools and toolbars named below, because several steps
    ''' read them straight from its collections by key. These include ID_PopMenuTree,
    ''' ID_PopMenuItems, ID_ShowLog, ID_FindWhat on the main bar, and the MiniBar toolbar. Captions
    ''' are read from Languages when this runs, so they reflect whichever language is loaded at that
    ''' moment.
    ''' </summary>
    Public Sub InitTools()

        If AppMain.UsingAppStyling = True Then
            'unterbinden, dass das hier fälschlich von AppStylist überschrieben wird
        End If

        ' Both popup menus are stored in fields before any tool is configured, because the
        ' ID_FindInBranch caption override further down reaches into contextMenuTree. CType throws
        ' an InvalidCastException if the tool found under either key is not a PopupMenuTool.
        contextMenuTree = CType(Toolbars.Tools.Item("ID_PopMenuTree"), PopupMenuTool)
        contextMenuList = CType(Toolbars.Tools.Item("ID_PopMenuItems"), PopupMenuTool)

        'Popup menus of ribbon
        InitTool("ID_MenuFile", _
                 Languages.Languages.GetString(152), Nothing, Nothing)
        ' The top-level menus pass Nothing for both the icon and the enable-reason argument, so
        ' they get a caption only. MenuView and MenuTree show that captions can be looked up by
        ' string key as well as by numeric id.
        InitTool("ID_MenuEdit", _
                 Languages.Languages.GetString(159), Nothing, Nothing)
        InitTool("ID_MenuItems", _
                         Languages.Languages.GetString(255), Nothing, Nothing)
        InitTool("ID_MenuTools", _
                         Languages.Languages.GetString(172), Nothing, Nothing)
        InitTool("ID_MenuView", _
                         Languages.Languages.GetString("MenuView"), Nothing, Nothing)
        InitTool("ID_MenuHelp", _
                         Languages.Languages.GetString(756), Nothing, Nothing)
        InitTool("ID_MenuTree", _
                 Languages.Languages.GetString("MenuTree"), Nothing, Nothing)
        ' ID_MenuSubnodes is the only menu in this group given an icon. Its caption comes from
        ' GetString2, which returns a value that CStr turns into a String; the second optional
        ' argument is left out and True is passed third.
        InitTool("ID_MenuSubnodes", CStr(Languages.Languages.GetString2("EditMenuSubnodes", , True)), Images.IconPasteSub, Nothing)

        'tools in mainmenu and/or mainbar / menubar

        ''tools in "File" menu
        'Project
        InitTool("ID_Open", Languages.Languages.GetString(790), Images.IconOpen, Nothing)
        ' ID_OpenPrivileged gets no icon and no reason, while ID_OpenReadOnly gets an icon but
        ' still passes Nothing as its reason.
        InitTool("ID_OpenPrivileged", Languages.Languages.GetString(241), Nothing, Nothing)
        InitTool("ID_OpenReadOnly", Languages.Languages.GetString(674), Images.IconOpenReadOnly, Nothing)
        ' ID_OpenServer is tied to reAccessServer instead of reDocument, the same reason used by
        ' ID_ManageServer further down.
        InitTool("ID_OpenServer", Languages.Languages.GetString("FileOpenServer"), Images.IconOpenFromServer, EnableReasonEnum.reAccessServer)
        InitTool("ID_New", Languages.Languages.GetString(154), Images.IconNew, EnableReasonEnum.reDocumentFullyLoaded)
        ' ID_NewFromWord stacks four reasons: Word availability, edit rights, a node, and a fully
        ' loaded document. Plain ID_New above passes only reDocumentFullyLoaded.
        InitTool("ID_NewFromWord", Languages.Languages.GetString("NewFromWord"), Images.IconNewFromWord, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reNode, EnableReasonEnum.reDocumentFullyLoaded)
        ' Where the icon argument is left empty, as for Close, Refresh, SaveAs and FileProperties,
        ' the optional parameter's default is used. Refresh additionally passes reMultiUser.
        InitTool("ID_Close", Languages.Languages.GetString(156), , EnableReasonEnum.reDocument)
        InitTool("ID_Refresh", Languages.Languages.GetString(901), , EnableReasonEnum.reDocument, EnableReasonEnum.reMultiUser)
        InitTool("ID_SaveAs", Languages.Languages.GetString(157), , EnableReasonEnum.reDocument)
        InitTool("ID_Quit", Languages.Languages.GetString(158), Nothing, Nothing)
        InitTool("ID_FileProperties", Languages.Languages.GetString(642), , EnableReasonEnum.reDocument)

        'Documnt
        InitTool("ID_PrintCurText", Languages.Languages.GetString(685), Images.IconPrint, EnableReasonEnum.reDocument, EnableReasonEnum.reTextFocused)
        InitTool("ID_PrintStructure", Languages.Languages.GetString(686), , EnableReasonEnum.reDocument)
        ' ID_ExportHTML and ID_ExportHtmlContext receive the same icon and the same five reasons,
        ' differing only in key and caption. A change to one list has to be repeated on the other
        ' to keep them aligned.
        InitTool("ID_ExportHTML", Languages.Languages.GetString("FileExportHtml"), Images.IconStructure2Doc, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reDocument, EnableReasonEnum.reNode, EnableReasonEnum.reModuleFolderOrProject)
        InitTool("ID_ExportHtmlContext", Languages.Languages.GetString("FileExportHtmlContext"), Images.IconStructure2Doc, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reDocument, EnableReasonEnum.reNode, EnableReasonEnum.reModuleFolderOrProject)
        'PrintFromHere
        InitTool("ID_PrintFromHere", Languages.Languages.GetString(687), Images.IconPrint, EnableReasonEnum.reDocument)
        'BackupFolder
        InitTool("ID_OpenBackupFolder", Languages.Languages.GetString("FileOpenBackupFolder"), , EnableReasonEnum.reBackupFolderExists)
        ' RestoreBackup passes reBackupExists while OpenBackupFolder passes reBackupFolderExists,
        ' so the two commands are tied to separate reasons.
        InitTool("ID_RestoreBackup", Languages.Languages.GetString("FileRestoreBackup"), , EnableReasonEnum.reBackupExists)
        'ImportFileSystemStructure
        InitTool("ID_ImportFileSystemStructure", Languages.Languages.GetString("FileImportFileSystemStructure"), Images.IconNewFromFolder, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reNode, EnableReasonEnum.reDocumentFullyLoaded)

        ''tools in "Edit" menu
        InitTool("ID_Cut", Languages.Languages.GetString(690), Images.IconCut, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable)
        ' Copy passes only reDocument. Cut, Paste, Rename and NodeDelete also pass
        ' reDocumentModifiable, so Copy does not depend on that reason.
        InitTool("ID_Copy", Languages.Languages.GetString(160), Images.IconCopy, EnableReasonEnum.reDocument)
        InitTool("ID_Paste", Languages.Languages.GetString(161), Images.IconPaste, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable)
        ' PasteToShellFolder reuses Paste's caption id 161 and its icon but leaves out
        ' reDocumentModifiable.
        InitTool("ID_PasteToShellFolder", Languages.Languages.GetString(161), Images.IconPaste, EnableReasonEnum.reDocument)
        InitTool("ID_Rename", Languages.Languages.GetString(169), , EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode, EnableReasonEnum.reRename)
        InitTool("ID_NodeDelete", Languages.Languages.GetString(689), Images.IconDeleteNode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)

        InitTool("ID_TextFind", Languages.Languages.GetString(688), Images.IconFind, EnableReasonEnum.reDocument, EnableReasonEnum.reTextFocused)
        InitTool("ID_SelectAll", Languages.Languages.GetString(691), , EnableReasonEnum.reDocument)
        ' Every paste variant from here to LinkNodesRoot starts from reDocument plus
        ' reDocumentModifiable and then adds its own reasons. The hyperlink and softlink pastes
        ' add reNoClipboardFilesOnly, softlinks and links add rePasteCatalog, and the node and
        ' link pastes add reClipboardHasNodes, rePasteNode or reLinkNodes. The hyperlink, node and
        ' link Sub variants add reNodeSelected, but PasteAsSoftlinkSub adds reClipboardHasNodes
        ' instead.
        InitTool("ID_PasteMenu", Languages.Languages.GetString("EditPasteMenu"), Images.IconPaste, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly)
        InitTool("ID_PasteNfHyperlink", CStr(Languages.Languages.GetString2("EditPasteAsHyperlink")), Images.IconPasteAsHyperlink, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly)
        InitTool("ID_PasteNfHyperlinkSub", CStr(Languages.Languages.GetString2("EditPasteAsHyperlinkSub")), Images.IconPasteAsHyperlink, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly, EnableReasonEnum.reNodeSelected)
        InitTool("ID_PasteNfHyperlinkRoot", CStr(Languages.Languages.GetString2("EditPasteAsHyperlinkRoot")), Images.IconPasteAsHyperlink, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly)
        InitTool("ID_PasteNfHyperlinkItems", CStr(Languages.Languages.GetString2("EditPasteAsHyperlinkItems")), Images.IconPasteAsHyperlink, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly)
        InitTool("ID_PasteAsSoftlink", CStr(Languages.Languages.GetString2("EditPasteAsSoftlink")), Images.IconPasteAsShortcut, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly, EnableReasonEnum.rePasteCatalog)
        InitTool("ID_PasteAsSoftlinkSub", CStr(Languages.Languages.GetString2("EditPasteAsSoftlinkSub")), Images.IconPasteAsShortcut, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly, EnableReasonEnum.rePasteCatalog, EnableReasonEnum.reClipboardHasNodes)
        InitTool("ID_PasteAsSoftlinkRoot", CStr(Languages.Languages.GetString2("EditPasteAsSoftlinkRoot")), Images.IconPasteAsShortcut, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNoClipboardFilesOnly, EnableReasonEnum.rePasteCatalog)
        ' The node, link, demote and promote captions use the two-argument GetString overload,
        ' with an empty string passed second.
        InitTool("ID_PasteNodes", Languages.Languages.GetString("EditPasteNodes", ""), Images.IconPasteAsNode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.rePasteNode)
        InitTool("ID_PasteNodesRoot", Languages.Languages.GetString("EditPasteNodesRoot", ""), Images.IconPasteAsNode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reClipboardHasNodes)
        InitTool("ID_PasteNodesSub", Languages.Languages.GetString("EditPasteNodesSub", ""), Images.IconPasteAsNode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reClipboardHasNodes, EnableReasonEnum.reNodeSelected)
        InitTool("ID_LinkNodes", Languages.Languages.GetString("EditLinkNodes", ""), Images.IconPasteAsSyncCopy, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reLinkNodes, EnableReasonEnum.rePasteCatalog)
        InitTool("ID_LinkNodesSub", Languages.Languages.GetString("EditLinkNodesSub", ""), Images.IconPasteAsSyncCopy, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reLinkNodes, EnableReasonEnum.reNodeSelected, EnableReasonEnum.rePasteCatalog)
        InitTool("ID_LinkNodesRoot", Languages.Languages.GetString("EditLinkNodesRoot", ""), Images.IconPasteAsSyncCopy, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reLinkNodes, EnableReasonEnum.rePasteCatalog)
        InitTool("ID_DemoteNodes", Languages.Languages.GetString("EditDemoteNodes", ""), Images.IconDemote, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode, EnableReasonEnum.reUserCanEdit)

        'In-tree search
        InitTool("ID_IndexInput", Languages.Languages.GetString(723), , EnableReasonEnum.reDocument)
        InitTool("ID_FindWhat", Languages.Languages.GetString(724), , EnableReasonEnum.reDocument)
        ' InstanceProps changes only the ID_FindWhat instance that sits on the toolbar keyed by
        ' MainForm.MainBarKey; other instances of the tool keep their width. This lookup depends
        ' on that toolbar containing the tool under exactly this key.
        Toolbars.Toolbars(MainForm.MainBarKey).Tools.Item("ID_FindWhat").InstanceProps.MinWidth = 60

        'Full Text Search
        InitTool("ID_Find", Languages.Languages.GetString(711), Images.IconSearch, EnableReasonEnum.reDocument, EnableReasonEnum.rePrivilleged)
        ' Find, QuickFind and OutlookFind_Shortcut receive identical caption, icon and reasons,
        ' differing only in key. FindInBranch differs from them only in its key and caption.
        InitTool("ID_QuickFind", Languages.Languages.GetString(711), Images.IconSearch, EnableReasonEnum.reDocument, EnableReasonEnum.rePrivilleged)
        InitTool("ID_OutlookFind_Shortcut", Languages.Languages.GetString(711), Images.IconSearch, EnableReasonEnum.reDocument, EnableReasonEnum.rePrivilleged)
        InitTool("ID_FindInBranch", Languages.Languages.GetString("SearchInBranch"), Images.IconSearch, EnableReasonEnum.reDocument, EnableReasonEnum.rePrivilleged)
        ' This runs after InitTool for ID_FindInBranch. An instance caption takes precedence over
        ' the shared caption for that one instance, so only the tree context menu shows the
        ' SearchHere text.
        contextMenuTree.Tools("ID_FindInBranch").InstanceProps.Caption = Languages.Languages.GetString("SearchHere")
        InitTool("ID_IndexShow", Languages.Languages.GetString(715), Images.IconSearchIndex, EnableReasonEnum.reDocument)

        ' Text Undo and Redo each add a single availability reason, reCanUndo or reCanRedo, on top
        ' of the modifiable-document pair.
        InitTool("ID_Undo", Languages.Languages.GetString(828), Images.IconUndo, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reCanUndo)
        InitTool("ID_Redo", Languages.Languages.GetString(829), Images.IconRedo, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reCanRedo)

        'Structure undo/redo
        InitTool("ID_TreeUndo", Languages.Languages.GetString("EditTreeUndo"), Images.IconTreeUndo, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode, EnableReasonEnum.reStructureUndoAvailable)
        ' Structure undo and redo also require reNode, which the text Undo and Redo do not.
        InitTool("ID_TreeRedo", Languages.Languages.GetString("EditTreeRedo"), Images.IconTreeRedo, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode, EnableReasonEnum.reStructureRedoAvailable)
        InitTool("ID_NodeExport", Languages.Languages.GetString("ExportNode"), Images.IconExportStructure, EnableReasonEnum.reDocument, EnableReasonEnum.reExportContext)
        ' ID_NodeExport is initialized with caption, icon and reasons and then hidden through
        ' SharedProps. SharedProps applies to every instance of the tool on all toolbars and menus
        ' at once.
        Toolbars.Tools("ID_NodeExport").SharedProps.Visible = False

        ''Tools in "Items" menu
        'node operations
        InitTool("ID_MoveUp", Languages.Languages.GetString(167), Images.IconNodeMoveUp, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        InitTool("ID_MoveDown", Languages.Languages.GetString(168), Images.IconNodeMoveDown, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        ' ID_ReorderNodes and ID_ReorderNodesReverse share the CmdReorder caption and identical
        ' reasons, so only the key tells them apart here.
        InitTool("ID_ReorderNodes", Languages.Languages.GetString("CmdReorder"), , EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        InitTool("ID_ReorderNodesReverse", Languages.Languages.GetString("CmdReorder"), , EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        InitTool("ID_NodeNew", Languages.Languages.GetString(201), Images.IconNewNode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        InitTool("ID_NodeNewSub", Languages.Languages.GetString(692), Images.IconNewSubnode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        InitTool("ID_NodeNewFirstLevel", Languages.Languages.GetString(1200), Images.IconNewNode, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)

        ' ID_CategoriesOptions passes Nothing as its image and no reason. ID_MenuCategories, by
        ' contrast, requires reDocument, reDocumentModifiable and reRename.
        InitTool("ID_CategoriesOptions", Languages.Languages.GetString("CmdCategoriesOptions"), Nothing)
        InitTool("ID_MenuCategories", Languages.Languages.GetString("CmdCategory"), , EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reRename)

        ' Back and Forward each pair reDocument with their own navigation reason.
        InitTool("ID_Back", Languages.Languages.GetString(713), Images.IconBack, EnableReasonEnum.reDocument, EnableReasonEnum.reNavigationBack)
        InitTool("ID_Forward", Languages.Languages.GetString(714), Images.IconForward, EnableReasonEnum.reDocument, EnableReasonEnum.reNavigationForward)

        'tree items
        InitTool("ID_InsertFromWord", Languages.Languages.GetString("TreeInsertFromWord"), Images.IconWord2Structure, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reNode)
        'tree user item
        InitTool("ID_ItemDelete", Languages.Languages.GetString(707), Images.IconItemDelete, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reList, EnableReasonEnum.reTreeUserItem, EnableReasonEnum.reTreeItem)
        ' This key, like the List-prefixed keys further down, has no ID_ prefix. The string passed
        ' must match the key defined in Toolbars exactly.
        InitTool("ListRemoveHistoryEntry", Languages.Languages.GetString("CmdRemoveHistoryEntries"), Images.IconRemoveHistoryEntry, EnableReasonEnum.reDocument, EnableReasonEnum.reList)
        'tree user file item
        InitTool("ID_ItemFileAttach", Languages.Languages.GetString(705), Images.IconDocumentAttach, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reTreeUserFile, EnableReasonEnum.reTextFocused)
        InitTool("ID_AttachURL", Languages.Languages.GetString(731), Images.IconAttachURL, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reTreeUserFile, EnableReasonEnum.reTextFocused)
        InitTool("ID_AttachJuris", Languages.Languages.GetString(906), Images.IconJuris, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reTreeUserFile, EnableReasonEnum.reTextFocused)
        ' ID_AttachMenu carries the same reasons as the three attach commands above except
        ' reDocumentModifiable.
        InitTool("ID_AttachMenu", Languages.Languages.GetString("MenuAttach"), Images.IconDocumentAttach, EnableReasonEnum.reDocument, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reTreeUserFile, EnableReasonEnum.reTextFocused)

        'tree user file sub-item
        InitTool("ID_ItemFileOpen", Languages.Languages.GetString(708), Images.IconViewDoc, EnableReasonEnum.reDocument, EnableReasonEnum.reFile)
        'tree user file/folder/project item
        InitTool("ID_ItemNew", Languages.Languages.GetString(704), Images.IconItemNew, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reTreeItem)
        InitTool("ID_ItemDetach", Languages.Languages.GetString(706), Images.IconDetach, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reTreeUserFile, EnableReasonEnum.reFile, EnableReasonEnum.reTextFocused, EnableReasonEnum.reFile)

        'Tool in filebox context menu
        InitTool("ID_ViewDoc", Languages.Languages.GetString(702), , EnableReasonEnum.reDocument)
        InitTool("ID_ViewDocJuris", Languages.Languages.GetString(910), Images.IconJuris, EnableReasonEnum.reDocument)
        ' The icon is converted with CType to Drawing.Icon before it is passed in; CType throws if
        ' the member holds an incompatible type.
        InitTool("ID_ViewCurrentDoc", Languages.Languages.GetString(709), CType(Images.IconViewCurrentDoc, Drawing.Icon), EnableReasonEnum.reDocument)
        ' ManageDocument adds reFile and reIsManagerNode on top of reDocument.
        InitTool("ID_ManageDocument", Languages.Languages.GetString("CmdDocList"), , EnableReasonEnum.reDocument, EnableReasonEnum.reFile, EnableReasonEnum.reIsManagerNode)

        ' ID_RecentDocs passes only key and caption, so both the image and the reasons fall back
        ' to InitTool's optional defaults.
        InitTool("ID_RecentDocs", Languages.Languages.GetString(722))

        InitTool("ID_PromoteNodes", Languages.Languages.GetString("EditPromoteNodes", ""), Images.IconPromote, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reUserCanEdit, EnableReasonEnum.reNode, EnableReasonEnum.reTreeUserItem, EnableReasonEnum.reTreeItem)
        ' ID_ViewOriginal stacks five reasons, among them reHasOriginal and reFileBox. ID_GotoThis
        ' further down shares reHasOriginal and reIsManagerNode with it.
        InitTool("ID_ViewOriginal", Languages.Languages.GetString("RefViewOriginal"), Images.IconShowOriginal, EnableReasonEnum.reDocument, EnableReasonEnum.reIsManagerNode, EnableReasonEnum.reFile, EnableReasonEnum.reHasOriginal, EnableReasonEnum.reFileBox)
        ' ID_ShowLog does not go through InitTool. It is disabled and hidden directly through
        ' SharedProps, which affects every instance of the tool.
        Toolbars.Tools("ID_ShowLog").SharedProps.Enabled = False
        Toolbars.Tools("ID_ShowLog").SharedProps.Visible = False

        ' The export, zip and send-to tools all pair reDocument with reList.
        InitTool("ID_ExportDocs", Languages.Languages.GetString("CmdExportDocs"), Images.IconExportDocs, EnableReasonEnum.reDocument, EnableReasonEnum.reList)
        InitTool("ID_SendToZip", Languages.Languages.GetString("CmdZip"), Images.IconExportZip, EnableReasonEnum.reDocument, EnableReasonEnum.reList)
        InitTool("ID_SendToMenu", Languages.Languages.GetString("MenuSendTo"), Nothing, EnableReasonEnum.reDocument, EnableReasonEnum.reList)

        InitTool("ID_ShowSharedItems", Languages.Languages.GetString("RefShowSharedItems"), Images.IconSharedRowIcon, EnableReasonEnum.reDocument)
        ' ID_ShowSharedItems is configured and then hidden for all its instances, in the same way
        ' as ID_NodeExport.
        Toolbars.Tools("ID_ShowSharedItems").SharedProps.Visible = False
        ' ID_ShowSoftlinkTarget adds reIsSoftlink on top of reIsManagerNode.
        InitTool("ID_ShowSoftlinkTarget", Languages.Languages.GetString("RefShowSoftlinkTarget"), Images.IconShortcut, EnableReasonEnum.reDocument, EnableReasonEnum.reIsManagerNode, EnableReasonEnum.reIsSoftlink)
        InitTool("ID_GotoThis", Languages.Languages.GetString("CmdGotoThis"), Images.IconGotoResult, EnableReasonEnum.reDocument, EnableReasonEnum.reHasOriginal, EnableReasonEnum.reIsManagerNode)

        ' HideList and ShowList both depend only on reDocument; ShowList gets no icon.
        InitTool("ID_HideList", Languages.Languages.GetString("CmdHideList"), Images.IconClearList, EnableReasonEnum.reDocument)
        InitTool("ID_ShowList", Languages.Languages.GetString("BtnShowList"), Nothing, EnableReasonEnum.reDocument)

        '' PDF viewer
        InitTool("ID_LaunchPdfViewer", Languages.Languages.GetString("CmdPdfViewer"), Images.LoadIconFromFile(AppAcrobat.GetPdfViewerPath(), 0), EnableReasonEnum.rePdfViewerAvailable)
        ''Tool in dataview context menu
        InitTool("ID_MultilinkGlobal", Languages.Languages.GetString("MenuMultilink"), Images.IconMultilink, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable)

        '' Filebox context menu
        InitTool("ID_FastAttachList", Languages.Languages.GetString("CmdFastAttachList"), Images.IconAttachList, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable)
        ' The three fast-attach tools receive identical reasons and differ only in key, caption
        ' and icon.
        InitTool("ID_FastAttachTree", Languages.Languages.GetString("CmdFastAttachTree"), Images.IconAttachTree, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable)
        InitTool("ID_FastAttachFileBox", Languages.Languages.GetString("CmdFastAttachFileBox"), Images.IconAttachFiles, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable)

        '' Window
        InitTool("ID_NextWindow", "HotKeyF6", , EnableReasonEnum.reDocument)

        '' Views
        InitTool("ID_VwExplorer", Languages.Languages.GetString("TabNameExplorer"), Images.IconExplorer, Nothing)
        ' The view tabs pass Nothing as their reason, like ID_VwExplorer above them.
        InitTool("ID_VwHistory", Languages.Languages.GetString("TabNameHistory"), Images.IconHistory, Nothing)
        InitTool("ID_VwExtHistory", Languages.Languages.GetString("TabNameExtHistory"), Images.IconHistory, Nothing)
        InitTool("ID_VwFileInbox", Languages.Languages.GetString("TabNameFileInbox"), Images.IconFileInbox, Nothing)
        InitTool("ID_VwMailInbox", Languages.Languages.GetString("TabNameMailInbox"), Images.IconFileInbox, Nothing)
        InitTool("ID_VwDocList", Languages.Languages.GetString("TabNameDocList"), Images.IconDocument, Nothing)
        InitTool("ID_VwSharedNodes", Languages.Languages.GetString("TabNameSharedNodes"), Images.IconSharedRowIcon, Nothing)

        '' Tools
        InitTool("ID_AuthoringUpdateExecute", Languages.Languages.GetString(173), , EnableReasonEnum.reDocument)
        ' The authoring tools in this group depend only on reDocument.
        InitTool("ID_AuthoringExchangeItems", Languages.Languages.GetString(174), , EnableReasonEnum.reDocument)
        InitTool("ID_AuthoringUpdateCreate", Languages.Languages.GetString(175), , EnableReasonEnum.reDocument)
        ' FileCompact, Plugouts, OtherAppSettings and Options pass only key and caption, leaving
        ' image and reasons to the optional defaults.
        InitTool("ID_FileCompact", Languages.Languages.GetString(176))
        InitTool("ID_Plugouts", Languages.Languages.GetString("MenuPlugouts"))
        InitTool("ID_OtherAppSettings", Languages.Languages.GetString("MenuOtherAppSettings"))
        InitTool("ID_Options", Languages.Languages.GetString(178))
        ' Password requires a modifiable document, while IndexAutoCreate and IndexDelete require a
        ' node instead.
        InitTool("ID_Password", Languages.Languages.GetString(258), , EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable)
        InitTool("ID_AuthoringConvert", Languages.Languages.GetString(269), , EnableReasonEnum.reDocument)
        InitTool("ID_IndexAutoCreate", Languages.Languages.GetString(716), , EnableReasonEnum.reDocument, EnableReasonEnum.reNode)
        InitTool("ID_IndexDelete", Languages.Languages.GetString(717), , EnableReasonEnum.reDocument, EnableReasonEnum.reNode)
        InitTool("ID_IndexRefresh", Languages.Languages.GetString(718), , EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable)
        ' AuthoringShow is the only authoring tool here that does not pass reDocument; it depends
        ' on reAuthoringAvailable and reAuthoringData.
        InitTool("ID_AuthoringShow", Languages.Languages.GetString(719), , EnableReasonEnum.reAuthoringAvailable, EnableReasonEnum.reAuthoringData)
        ' As with ViewCurrentDoc, the icon is converted with CType to Drawing.Icon first, and the
        ' tool also requires reMultiUser.
        InitTool("ID_ManageUsers", Languages.Languages.GetString(885), CType(Images.IconUserList, Drawing.Icon), EnableReasonEnum.reDocument, EnableReasonEnum.reMultiUser)

        '' Server
        InitTool("ID_ManageServer", Languages.Languages.GetString("ToolsManageServer"), Images.IconManageServer, EnableReasonEnum.reAccessServer)

        '' Editor
        InitTool("ID_Font", Languages.Languages.GetString("FormatStyle"), Nothing, EnableReasonEnum.reDocument, EnableReasonEnum.reNode, EnableReasonEnum.reDocumentModifiable)

        ''Tool in menu "Help"
        'Information
        InitTool("ID_Manual", Languages.Languages.GetString(180), Nothing, Nothing)
        ' The help and information tools pass Nothing for both icon and reason. The exceptions are
        ' FileLicense and FileInfo, which require an open document.
        InitTool("ID_ProgLicense", Languages.Languages.GetString(181), Nothing, Nothing)
        InitTool("ID_EULA", Languages.Languages.GetString(182), Nothing, Nothing)
        InitTool("ID_FileLicense", Languages.Languages.GetString(183), , EnableReasonEnum.reDocument)
        InitTool("ID_Readme", Languages.Languages.GetString(601), Nothing, Nothing)
        InitTool("ID_Feedback", Languages.Languages.GetString(679), Nothing, Nothing)

        InitTool("ID_FileInfo", Languages.Languages.GetString(720), , EnableReasonEnum.reDocument)
        InitTool("ID_ProgInfo", Languages.Languages.GetString(721), Nothing, Nothing)
        'Support
        InitTool("ID_ViewHelp", Languages.Languages.GetString(827), Nothing, Nothing)
        ' CheckForUpdate follows the same no-icon, no-reason pattern as the other help entries.
        InitTool("ID_CheckForUpdate", Languages.Languages.GetString("CmdCheckForUpdate"), Nothing, Nothing)

        '' Project tree buttons
        InitTool("ListTransportCopy", Languages.Languages.GetString("BtnFileCopyAndLink"), Images.IconDocumentCopy, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reList)
        ' ListTransportMove and ID_MoveDoc share the BtnFileMoveAndLink caption but take different
        ' reasons. The list button needs reDocumentModifiable, reWordAvailable and reList, while
        ' ID_MoveDoc needs reList and reTreeUserFileFolder.
        InitTool("ListTransportMove", Languages.Languages.GetString("BtnFileMoveAndLink"), Images.IconDocumentMove, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reList)
        InitTool("ID_FolderUp", Languages.Languages.GetString("ListFolderUp"), , EnableReasonEnum.reListFolderUp)
        ' ID_FolderUp gets no icon from InitTool. Its small-appearance image is instead set here
        ' directly from a bitmap, the only tool in this method configured this way.
        Toolbars.Tools("ID_FolderUp").SharedProps.AppearancesSmall.Appearance.Image = Images.BmpFolderUp
        InitTool("ListDocDelete", Languages.Languages.GetString("BtnFileDelete"), Images.IconDocDelete, EnableReasonEnum.reDocument, EnableReasonEnum.reList)
        InitTool("ListAttach", Languages.Languages.GetString("BtnLink"), Images.IconDocumentAttach2, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reList)
        InitTool("ListExplorer", Languages.Languages.GetString("BtnShowInExplorer"), Images.IconExplorer, EnableReasonEnum.reDocument)
        ' These two captions come from GetString2 with True as the second argument, converted to
        ' String by CStr.
        InitTool("ListManageDocRemove", CStr(Languages.Languages.GetString2("BtnDocListDelete", True)), Images.IconItemDelete, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reList)
        InitTool("ListMultilinkRemove", CStr(Languages.Languages.GetString2("BtnSharedNodesDelete", True)), Images.IconClearList, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reList)

        InitTool("ID_Multilink", Languages.Languages.GetString("MenuMultilink"), Images.IconMultilink, EnableReasonEnum.reDocument, EnableReasonEnum.reDocumentModifiable, EnableReasonEnum.reWordAvailable, EnableReasonEnum.reList)
        ' ID_RenameDoc reuses caption id 169 from ID_Rename but requires a list and a file or
        ' folder item instead of a modifiable document and a node.
        InitTool("ID_RenameDoc", Languages.Languages.GetString(169), , EnableReasonEnum.reDocument, EnableReasonEnum.reList, EnableReasonEnum.reTreeUserFileFolder)
        InitTool("ID_MoveDoc", Languages.Languages.GetString("BtnFileMoveAndLink"), , EnableReasonEnum.reDocument, EnableReasonEnum.reList, EnableReasonEnum.reTreeUserFileFolder)
        InitTool("ID_ItemFilePrint", Languages.Languages.GetString("BtnPrintAttachedFile"), Images.IconPrint, EnableReasonEnum.reDocument, EnableReasonEnum.reFile)

        With Toolbars
            ' Replaces the shared ID_Open caption according to mm.UserAccess.MultiUser.
            ' Single-user sets the same text id 790 already used when the tool was initialized,
            ' and multi-user switches to id 155. Instances that have their own instance caption do
            ' not show this change.
            If mm.UserAccess.MultiUser = False Then
                .Tools.Item("ID_Open").SharedProps.Caption = Languages.Languages.GetString(790)
            Else
                .Tools.Item("ID_Open").SharedProps.Caption = Languages.Languages.GetString(155)
            End If

            ' The MiniBar instances of Open and New get their own captions. Because an instance
            ' caption wins over the shared one, these stay whatever the MultiUser branch above
            ' chose.
            .Toolbars("MiniBar").Tools.Item("ID_Open").InstanceProps.Caption = Languages.Languages.GetString(757)
            .Toolbars("MiniBar").Tools.Item("ID_New").InstanceProps.Caption = Languages.Languages.GetString(758)
        End With

        ' Set last, so it becomes True only if every earlier step finished without throwing.
        myIsInitialized = True

    End Sub

#End Region

End Class
