' Holds the program's shared images and cursors as module fields. Most bitmaps and icons load from
' embedded resources when the module is first used, looked up relative to the type of
' ResourceAnchor. InitImages must run afterwards. It sets the image folder path and the localized
' target-type names, fills the pic* IconStruct fields and the shell icons, and then makes every
' public Bitmap field transparent through reflection. The remaining functions are loaders: they
' wrap Win32 icon and cursor calls, VB6-compatibility resource loading and embedded-resource
' lookups, and fall back to an alternative value when a load yields no handle.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports elvobex.lib
Imports System.Reflection

Public Module Images

	''' <summary>
	''' This instance exists only so TP can hold ResourceAnchor's Type. The Bitmap(Type, String) and
	''' Icon(Type, String) constructors look up an embedded resource in that type's assembly, scoped
	''' by its namespace.
	''' </summary>
	Private TpOrig As New ResourceAnchor
	''' <summary>
	''' Field initializers run in textual order. TP must stay above every field that passes it;
	''' placed lower, it would still be Nothing when those constructors run.
	''' </summary>
	Private TP As Type = TpOrig.GetType()
	
	' DRAG´N´DROP CURSORS:
    ' Programmatically destroying cursor handles seems to cause a crash, for whatever reason. 
    ' But keeping a reference and never destroying them works fine. 
	Public hCurDragMove As Integer
	Public hCurDragCopy As Integer
	Public hCurDragMoveInto As Integer
	Public hCurDragCopyInto As Integer
	Public hCurDragLinesMove As Integer
	Public hCurDragLinesCopy As Integer
	Public hCurDragNo As Integer
	
	' OLE DRAG'N'DROP IMAGES:
	Public picShortcutIcon As IconStruct
	''' <summary>
	''' These IconStruct fields and the Outlook ones below are assigned only in InitImages, so they
	''' hold no loaded image until it has run.
	''' </summary>
	Public picErrorIcon As IconStruct
	Public picStructureIcon As IconStruct
	Public picWordIcon As IconStruct
	Public picExcelIcon As IconStruct
	Public picPowerPointIcon As IconStruct
	Public picAcrobatIcon As IconStruct
	Public picNoteIcon As IconStruct
	Public picNodeIcon As IconStruct
	Public picGrayNodeIcon As IconStruct
	Public picHTMLIcon As IconStruct
	Public picOtherIcon As IconStruct
	Public picNoneIcon As IconStruct
	Public picURLIcon As IconStruct
	Public picJurisIcon As IconStruct
	Public picJurisOfflineIcon As IconStruct
	Public picFolderIcon As IconStruct
	Public picTrainerIcon As IconStruct
	Public picUnknownDocIcon As IconStruct
	
	Public picOutlookIcon As IconStruct
	Public picOutlActivity As IconStruct
	Public picOutlAppointment As IconStruct
	Public picOutlContact As IconStruct
	Public picOutlDistList As IconStruct
	Public picOutlNote As IconStruct
	Public picOutlPost As IconStruct
	Public picOutlScheduleMeeting As IconStruct
	Public picOutlStickyNote As IconStruct
	Public picOutlTask As IconStruct
	Public picOutlTaskRequest As IconStruct
	Public picOutlReport As IconStruct

	' GESAMTSTRUKTUR-IMAGES (Sib. I):
	Public Const IDC_DragNo_Shadow_Small As Short = 110
	''' <summary>
	''' The numbers 111, 113, 115 and 116 match the .cur file names loaded below for
	''' CursorNodesCopy, CursorNodesMove, CursorRowsCopy and CursorRowsMove.
	''' </summary>
	Public Const IDC_DragCopyNode As Short = 111
	Public Const IDC_DragCopyNodeInto As Short = 112
	Public Const IDC_DragMoveNode As Short = 113
	Public Const IDC_DragMoveNodeInto As Short = 114
	Public Const IDC_DragLinesCopy As Short = 115
	Public Const IDC_DragLinesMove As Short = 116
	Public Const IDC_DragNo_Big As Short = 117
	Public Const IDC_DragNo_Big_Shadow As Short = 118
	Public Const IDC_DragNo_Small As Short = 119
	
	' The shell32 icon indexes that MyLoadShellIcon takes.
	Private Enum SystemIcons
		''' <summary>
		''' The members take their values from the SI_ constants and are passed as shell32.dll icon
		''' indexes to MyLoadShellIcon and MyLoadShellIcon2.
		''' </summary>
		Folder = SI_FOLDER_CLOSED
		RecycleBin = SI_RECYCLEBIN_EMPTY
	End Enum
	
	
	''' <summary>
	''' These initializers run once, on first access to any member of the module. A resource name
	''' that isn't embedded makes its constructor throw there, and the caller sees a
	''' TypeInitializationException. Every Bitmap field is later passed through MakeTransparent by
	''' InitImages.
	''' </summary>
	Public PicClose As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "closeX.ico")
	Public PicCloseOn As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "closeX_1.ico")
	Public PicPlus As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "bmPlus.bmp")
	Public PicMinus As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "bmMinus.bmp")
	Public PicMinusBW As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "bmMinusBW.bmp")
	Public PicPlusBW As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "bmPlusBW.bmp")
	
	Public PicElvobex16 As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "Elvobex.ico")
	''' <summary>
	''' This field loads the same resource as PicElvobex16 but as a separate Bitmap object, so
	''' changing one leaves the other untouched.
	''' </summary>
	Public PicElvobex As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "Elvobex.ico")
	Public IconElvobex As System.Drawing.Icon = New System.Drawing.Icon(TP, "Elvobex.ico")
	Public PicDataLocked As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "DataLocked.bmp")
	Public PicDataEditing As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "DataEditing.bmp")
	Public PicDataResynced As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "DataResynced.bmp")
	Public PicDataActive As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "DataActive.bmp")
	Public OpenAttachedDoc As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "OpenAttachedDoc.bmp")
	Public ViewCurrentDoc As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "ViewCurrentDoc.bmp")
	''' <summary>
	''' The icon is converted with ToBitmap, so the field is a Bitmap and is therefore also included
	''' in InitImages' reflection-based transparency pass.
	''' </summary>
	Public AttachDoc As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "attachDocument.ico")).ToBitmap()
	Public TreePaneMoveIn As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "TreePaneMoveIn.bmp")
	Public TreePaneMoveOut As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "TreePaneMoveOut.bmp")
	Public HasChildren As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "HasChildren.ico")
    ''' <summary>
    ''' In InitImages these three hover bitmaps get a second transparency step that keys out pure
    ''' green, after the general pass.
    ''' </summary>
    Public HoverButtonActive As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "hoverButtonActive.bmp")
    Public HoverButtonPassive As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "hoverButtonPassive.bmp")
    Public HoverButtonHotTrack As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "hoverButtonMouseover.bmp")
    ''' <summary>
    ''' These are Icon objects, not Bitmaps, so the transparency pass in InitImages skips them.
    ''' </summary>
    Public NotifyActive As System.Drawing.Icon = New System.Drawing.Icon(TP, "systrayActive.ico")
    Public NotifyPassive As System.Drawing.Icon = New System.Drawing.Icon(TP, "systrayPassive.ico")
    Public NotifyHotTrack As System.Drawing.Icon = New System.Drawing.Icon(TP, "systrayMouseover.ico")

    ' ICONS & BITMAPS:
    Public IconItemNew As System.Drawing.Icon = New System.Drawing.Icon(TP, "newLine.ico")
    ''' <summary>
    ''' IconRecycleBin and IconExplorer have no initializer; InitImages assigns them from
    ''' shell32.dll and explorer.exe.
    ''' </summary>
    Public IconRecycleBin As System.Drawing.Icon
    Public IconExplorer As System.Drawing.Icon
    Public IconFolder As System.Drawing.Icon
    Public IconShowOriginal As System.Drawing.Icon = New System.Drawing.Icon(TP, "showOriginal.ico")
	Public IconOpen As System.Drawing.Icon = New System.Drawing.Icon(TP, "openDocument2.ico")
    Public IconOpenReadOnly As System.Drawing.Icon = New System.Drawing.Icon(TP, "openDocumentWriteProtected.ico")
    Public IconNew As System.Drawing.Icon = New System.Drawing.Icon(TP, "newStructure.ico")
    Public IconDetach As System.Drawing.Icon = New System.Drawing.Icon(TP, "removeReference.ico")
    Public IconAttachURL As System.Drawing.Icon = New System.Drawing.Icon(TP, "urlReference.ico")
    Public IconItemDelete As System.Drawing.Icon = New System.Drawing.Icon(TP, "deleteLine.ico")
    ''' <summary>
    ''' This field loads the same file as IconItemDelete but as its own Icon instance.
    ''' </summary>
    Public IconRemoveHistoryEntry As System.Drawing.Icon = New System.Drawing.Icon(TP, "deleteLine.ico")
    Public BitmapJuris As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "juris_white.bmp")
    Public IconClearList As System.Drawing.Icon = New System.Drawing.Icon(TP, "clearList.ico")
    Public IconDocument As System.Drawing.Icon = New System.Drawing.Icon(TP, "document_big.ico")
    Public IconDocumentView As System.Drawing.Icon = New System.Drawing.Icon(TP, "documentView_big.ico")
    Public IconBrowseDocuments As System.Drawing.Icon = New System.Drawing.Icon(TP, "dokumenteSichten.ico")
    Public IconFind As System.Drawing.Icon = New System.Drawing.Icon(TP, "searchText.ico")
    Public IconNewSubnode As System.Drawing.Icon = New System.Drawing.Icon(TP, "New_Subnode.ico")
    Public IconNodeMoveDown As System.Drawing.Icon = New System.Drawing.Icon(TP, "nodeDown.ico")
    Public IconNodeMoveUp As System.Drawing.Icon = New System.Drawing.Icon(TP, "nodeUp.ico")
	Public BitmapDocumentAttach As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "addReference.ico")).ToBitmap()
    Public IconDocumentAttach As System.Drawing.Icon = New System.Drawing.Icon(TP, "addReference.ico")
    Public IconDocumentAttach2 As System.Drawing.Icon = New System.Drawing.Icon(TP, "attachDocument.ico")
    Public IconAttachBox As System.Drawing.Icon = New System.Drawing.Icon(TP, "anbindungsbox.ico")
    Public IconAttachWindow As System.Drawing.Icon = New System.Drawing.Icon(TP, "TaskSwitch_16_32.ico")
    Public IconBack As System.Drawing.Icon = New System.Drawing.Icon(TP, "back.ico")
    Public IconForward As System.Drawing.Icon = New System.Drawing.Icon(TP, "forward.ico")
    Public IconDocumentCheckout As System.Drawing.Icon = New System.Drawing.Icon(TP, "checkOutDocument.ico")
    Public IconCopy As System.Drawing.Icon = New System.Drawing.Icon(TP, "copy.ico")
    Public IconCut As System.Drawing.Icon = New System.Drawing.Icon(TP, "cut.ico")
    Public IconDocDelete As System.Drawing.Icon = New System.Drawing.Icon(TP, "deleteFile.ico")
    Public IconDocumentCopy As System.Drawing.Icon = New System.Drawing.Icon(TP, "attachDocument.ico")
    Public IconExportDocs As System.Drawing.Icon = New System.Drawing.Icon(TP, "exportDocumentsYellow.ico")
    Public IconGreyNode As System.Drawing.Icon = New System.Drawing.Icon(TP, "greyNode.ico")
    Public IconJuris As System.Drawing.Icon = New System.Drawing.Icon(TP, "juris.ico")
    Public IconJuris2 As System.Drawing.Icon = New System.Drawing.Icon(TP, "juris_redicon1.ico")
    Public IconPromote As System.Drawing.Icon = New System.Drawing.Icon(TP, "morphReferenceToNode1.ico")
    Public IconDemote As System.Drawing.Icon = New System.Drawing.Icon(TP, "morphNodeToReference.ico")
    Public IconDocumentMove As System.Drawing.Icon = New System.Drawing.Icon(TP, "moveDocument.ico")
    ''' <summary>
    ''' This depends on IconAttachBox, so IconAttachBox must stay declared above it. New Icon(Icon,
    ''' 16, 16) picks the image inside the icon that best fits 16 by 16.
    ''' </summary>
    Public IconMultilink As System.Drawing.Icon = New System.Drawing.Icon(IconAttachBox, 16, 16)
    ''' <summary>
    ''' TaskSwitch_16_32.ico is loaded again here so these fields get the 16-pixel variant, while
    ''' IconAttachWindow keeps the icon's default size.
    ''' </summary>
    Public IconAttachList As System.Drawing.Icon = New System.Drawing.Icon(New System.Drawing.Icon(TP, "TaskSwitch_16_32.ico"), 16, 16)
    Public IconAttachTree As System.Drawing.Icon = New System.Drawing.Icon(New System.Drawing.Icon(TP, "TaskSwitch_16_32.ico"), 16, 16)
    Public IconAttachFiles As System.Drawing.Icon = New System.Drawing.Icon(TP, "openDocument2.ico")
    Public IconDeleteNode As System.Drawing.Icon = New System.Drawing.Icon(TP, "deleteNode.ico")
    Public IconNewNode As System.Drawing.Icon = New System.Drawing.Icon(TP, "insertNode.ico")
    Public IconNote As System.Drawing.Icon = New System.Drawing.Icon(TP, "note.ico")
    Public IconPaste As System.Drawing.Icon = New System.Drawing.Icon(TP, "paste.ico")
    Public IconPasteSub As System.Drawing.Icon = New System.Drawing.Icon(TP, "pasteBelow.ico")
    Public IconPasteAsNode As System.Drawing.Icon = New System.Drawing.Icon(TP, "pasteAsNode.ico")
    Public IconPasteAsHyperlink As System.Drawing.Icon = New System.Drawing.Icon(TP, "pasteAsHyperlink.ico")
    Public IconPasteAsSyncCopy As System.Drawing.Icon = New System.Drawing.Icon(TP, "pasteAsSyncCopy.ico")
    Public IconPasteAsShortcut As System.Drawing.Icon = New System.Drawing.Icon(TP, "pasteAsRelation.ico")
    Public IconPrint As System.Drawing.Icon = New System.Drawing.Icon(TP, "printer.ico")
    Public IconTreeRedo As System.Drawing.Icon = New System.Drawing.Icon(TP, "redoStructure.ico")
    Public IconTreeUndo As System.Drawing.Icon = New System.Drawing.Icon(TP, "undoStructure.ico")
    Public IconRedo As System.Drawing.Icon = New System.Drawing.Icon(TP, "editor_redo.ico")
    Public IconUndo As System.Drawing.Icon = New System.Drawing.Icon(TP, "editor_undo.ico")
    Public IconTarget As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "scrapSmall.ico")).ToBitmap()
    Public IconSearch As System.Drawing.Icon = New System.Drawing.Icon(TP, "searchStructure.ico")
    Public IconSearchIndex As System.Drawing.Icon = New System.Drawing.Icon(TP, "searchIndex.ico")
    Public IconShortcut As System.Drawing.Icon = New System.Drawing.Icon(TP, "tree_relation.ico")
    Public IconOverlayShortcut As System.Drawing.Icon = New System.Drawing.Icon(TP, "relationTreeMarker.ico")
    Public IconOverlayHardlink As System.Drawing.Icon = New System.Drawing.Icon(TP, "synccopyTreeMarker.ico")
    Public IconOverlayHyperlink As System.Drawing.Icon = New System.Drawing.Icon(TP, "hyperlinkTreeMarker.ico")
    Public IconSharedRowIcon As System.Drawing.Icon = New System.Drawing.Icon(TP, "tree_syncCopy.ico")
    ''' <summary>
    ''' This reads IconSharedRowIcon, so it must stay below that field's declaration.
    ''' </summary>
    Public IconSharedRow As System.Drawing.Bitmap = IconSharedRowIcon.ToBitmap()
    Public IconViewDoc As System.Drawing.Icon = New System.Drawing.Icon(TP, "viewDocument.ico")
    ''' <summary>
    ''' With no As clause and Option Strict Off, this field is typed Object. It refers to the same
    ''' Icon object as IconViewDoc, and the reflection pass skips it because it holds no Bitmap.
    ''' </summary>
    Public IconViewCurrentDoc = IconViewDoc
    Public IconExportZip As System.Drawing.Icon = New System.Drawing.Icon(TP, "sendToZip.ico")
    Public IconFileInbox As System.Drawing.Icon = New System.Drawing.Icon(TP, "fileInbox.ico")
    Public IconHistory As System.Drawing.Icon = New System.Drawing.Icon(TP, "history.ico")
    Public IconExportStructure As System.Drawing.Icon = New System.Drawing.Icon(TP, "exportPartialStructure.ico")
    Public IconStructure2Doc As System.Drawing.Icon = New System.Drawing.Icon(TP, "exportAsDocument.ico")
    Public IconNewFromWord As System.Drawing.Icon = New System.Drawing.Icon(TP, "newFromWord.ico")
    Public IconNewFromFolder As System.Drawing.Icon = New System.Drawing.Icon(TP, "newFromFolder.ico")
    Public IconOpenFromServer As System.Drawing.Icon = New System.Drawing.Icon(TP, "openFromServer.ico")
    Public IconManageServer As System.Drawing.Icon = New System.Drawing.Icon(TP, "manageServer.ico")
    Public IconWord2Structure As System.Drawing.Icon = New System.Drawing.Icon(TP, "transformAndPasteFromWord.ico")
    Public IconEdtBgColor As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_backgroudColor.ico")).ToBitmap()
    Public IconEdtBold As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_bold.ico")).ToBitmap()
    Public IconEdtCenter As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_centered.ico")).ToBitmap()
    Public IconEdtColor As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_fontColor.ico")).ToBitmap()
    Public IconEdtItalic As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_italic.ico")).ToBitmap()
    Public IconEdtJustify As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_justified.ico")).ToBitmap()
    Public IconEdtLeft As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_left.ico")).ToBitmap()
    Public IconEdtRight As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_right.ico")).ToBitmap()
    Public IconEdtUnderline As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_underline.ico")).ToBitmap()
    Public IconEdtUL As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_bulletList.ico")).ToBitmap()
    Public IconEdtOL As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_numberedList.ico")).ToBitmap()
    Public IconEdtIndent As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_drawwingin_right.ico")).ToBitmap()
    Public IconEdtHtmlSource As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_HTML.ico")).ToBitmap()
    Public IconEdtRemoveStyle As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_removeStyle.ico")).ToBitmap()
    Public IconEdtStyles As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_styleDialog.ico")).ToBitmap()
    Public IconEdtStyles2 As System.Drawing.Icon = New System.Drawing.Icon(TP, "editor_styleDialog.ico")
	Public IconEdtOutdent As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_drawwingin_left.ico")).ToBitmap()
    Public IconEdtHyperlink As System.Drawing.Bitmap = (New System.Drawing.Icon(TP, "editor_hyperlink.ico")).ToBitmap()
    Public IconZoomIn As System.Drawing.Icon = New System.Drawing.Icon(TP, "editor_zoom_plus.ico")
    Public IconZoomOut As System.Drawing.Icon = New System.Drawing.Icon(TP, "editor_zoom_minus.ico")
    ''' <summary>
    ''' This is the same object as IconClearList, not a copy: disposing either one affects both.
    ''' </summary>
    Public IconHideList As System.Drawing.Icon = IconClearList
    ''' <summary>
    ''' With no As clause this is Object-typed, like the next field, though it holds an Icon.
    ''' </summary>
    Public IconUserList = New System.Drawing.Icon(TP, "userList.ico")
    Public IconStructureMaintenance = New System.Drawing.Icon(TP, "treeMaintenance.ico")
    Public BmpExpandUI As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "showKeywords.bmp")
    Public BmpCollapseUI As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "hideKeywords.bmp")
    Public IconGotoResult As System.Drawing.Icon = New System.Drawing.Icon(TP, "gotoPlaceOfDiscovery.ico")
    Public BmpDocLocked As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "docLocked.bmp")
    Public BmpFolderUp As System.Drawing.Bitmap = New System.Drawing.Bitmap(TP, "folder_up.bmp")

    ' CUSTOM CURSORS:
    Public CursorNodesMove As Cursor = MyLoadCursorFromFile("113.cur", Nothing)       ' 113.cur
    Public CursorNodesCopy As Cursor = MyLoadCursorFromFile("111.cur", Nothing)       ' 111.cur
    Public CursorRowsMove As Cursor = MyLoadCursorFromFile("116.cur", Nothing)        ' 116.cur
    Public CursorRowsCopy As Cursor = MyLoadCursorFromFile("115.cur", Nothing)        ' 115.cur
    Public CursorNoDrop As Cursor = MyLoadCursorFromFile("verbot_klein.cur", Nothing) ' verbot_klein.cur

    ' ASSOCIATION bzw. CONTAINER COLLECTION FOR ICONS:
	Public GlobalImageList As ImageList = New ImageList()
    ' Collection for any icon:
    Public PictureContainer As Collection = New Collection()

	''' <summary>
	''' InitImages sets this to the application path plus "\images". The file branch of MyLoadIcon
	''' reads from here, so before InitImages that branch builds a path beginning with "\".
	''' </summary>
	Public GlobalImagePath As String
    'Verwende alpha channel?
	Public bAlphaChannel As Boolean
	
	''' <summary>
	''' Must be called once before any pic* field, IconRecycleBin or IconExplorer is used. Any
	''' exception ends the method at that step, so later assignments and the transparency pass are
	''' skipped.
	''' </summary>
	Public Sub InitImages()
		Dim ic As Object
        Dim t As Type
		Dim o As Object
		Dim c As Bitmap
		Dim f As System.Reflection.FieldInfo
		Dim fCnt As Integer
		Dim strTemp As String
		Dim i As Integer
		Dim fields() As System.Reflection.FieldInfo
		Dim TransparentColor As System.Drawing.Color
		
		Try 
			
            ' The flag is only ever set to True here, never reset.
            If SystemInfo.SupportsAlphaChannel() Then bAlphaChannel = True
			
			' Typ-Name-Labels setzen:
            GlobalImagePath = Compatibility.VB6.Support.GetPath() & "\images"
            ' GetString takes numeric IDs here and string keys further down. The results are kept
            ' in GlobalDeclarations as display names for target types.
            GlobalDeclarations.TargetTypeNameTextmarke = elvobex.manager.languages.Languages.GetString(358)
            GlobalDeclarations.TargetTypeNameJurisDok = elvobex.manager.languages.Languages.GetString(907)
            GlobalDeclarations.TargetTypeNameAnker = elvobex.manager.languages.Languages.GetString(359)
            GlobalDeclarations.TargetTypeNameSeite = elvobex.manager.languages.Languages.GetString(360)
            GlobalDeclarations.TargetTypeNameZiel = elvobex.manager.languages.Languages.GetString(361)
            GlobalDeclarations.TargetTypeNameAnnot = elvobex.manager.languages.Languages.GetString(362)
            GlobalDeclarations.TargetTypeNameStruktur = elvobex.manager.languages.Languages.GetString(363)
            GlobalDeclarations.TargetTypeNameFall = elvobex.manager.languages.Languages.GetString(978)
            GlobalDeclarations.TargetTypeNameNone = elvobex.manager.languages.Languages.GetString(364)
            ' The looked-up text is wrapped in angle brackets, so a result "X" is stored as "<X>".
            GlobalDeclarations.TargetTypeNameUnknown = "<" & elvobex.manager.languages.Languages.GetString("Unknown") & ">"
            ' New Office 2K improved target types:
            GlobalDeclarations.TargetTypeNameCellRange = elvobex.manager.languages.Languages.GetString("TargetTypeCellRange")
            GlobalDeclarations.TargetTypeNameWorksheet = elvobex.manager.languages.Languages.GetString("TargetTypeWorksheet")
            GlobalDeclarations.TargetTypeNameRangeName = elvobex.manager.languages.Languages.GetString("TargetTypeRangeName")
            GlobalDeclarations.TargetTypeNameRangeNameLocal = elvobex.manager.languages.Languages.GetString("TargetTypeRangeNameLocal")
            GlobalDeclarations.TargetTypeNameSlideById = elvobex.manager.languages.Languages.GetString("TargetTypeSlideById")
            GlobalDeclarations.TargetTypeNameSlideByIndex = elvobex.manager.languages.Languages.GetString("TargetTypeSlideByIndex")

            ' OLE-DragnDrop-Bitmaps etc.:
            picShortcutIcon = MyLoadIconResource("tree_relation.ico")
            picErrorIcon = MyLoadResource("error.bmp")
            picStructureIcon = MyLoadIconResource("structure_2.ico")


            picAcrobatIcon = MyLoadIconResource("icDocAcrobat.ico")
            ' A non-zero second argument selects the colour keyed out. Calls without it use the
            ' default MakeTransparent overload instead.
            picWordIcon = MyLoadResource("bmDocWord.bmp", &HFFFF)
            picPowerPointIcon = MyLoadResource("bmDocPowerPoint.bmp")
            picExcelIcon = MyLoadResource("bmDocExcel.bmp", &HFFFF)
            picNodeIcon = MyLoadIconResource("blueNode.ico")
            picGrayNodeIcon = MyLoadIconResource("greyNode.ico")
            picNoteIcon = MyLoadIconResource("105.ico")
            picHTMLIcon = MyLoadResource("bmDocHTML.bmp")
            picOtherIcon = MyLoadResource("bmDocOther.bmp", &HFFFF)
            picNoneIcon = MyLoadIconResource("icDocNone.ico")
            picUnknownDocIcon = MyLoadIconResource("DocUnknown.ico")
            picURLIcon = MyLoadIconResource("urlReference.ico")
            picJurisIcon = MyLoadIconResource("jurisRef.ico")
            picJurisOfflineIcon = MyLoadIconResource("juris_offline.ico")
            picTrainerIcon = MyLoadIconResource("icDocTrainer.ico")

            picOutlookIcon = MyLoadResource("Outlook.bmp")
            picOutlActivity = MyLoadResource("IPM.Activity.bmp", &HFFFF)
            picOutlActivity = MyLoadResource("IPM.Activity.bmp", &HFFFF)
            picOutlAppointment = MyLoadResource("IPM.Appointment.bmp", &HFFFF)
            picOutlContact = MyLoadResource("IPM.Contact.bmp", &HFFFF)
            picOutlDistList = MyLoadResource("IPM.DistList.bmp", &HFFFF)
            picOutlNote = MyLoadResource("IPM.Note.bmp", &HFFFF)
            picOutlPost = MyLoadResource("IPM.Post.bmp", &HFFFF)
            picOutlScheduleMeeting = MyLoadResource("IPM.Schedule.Meeting.bmp", &HFFFF)
            picOutlStickyNote = MyLoadResource("IPM.StickyNote.bmp", &HFFFF)
            picOutlTask = MyLoadResource("IPM.Task.bmp", &HFFFF)
            picOutlTaskRequest = MyLoadResource("IPM.TaskRequest.bmp", &HFFFF)
            picOutlReport = MyLoadResource("IPM.Report.bmp", &HFFFF)

            ' Folder-Icon:
            picFolderIcon = MyLoadShellIcon(SystemIcons.Folder)
            IconRecycleBin = MyLoadShellIcon2(SystemIcons.RecycleBin)

            ' This takes icon index 1 of explorer.exe, fetched in the size MyLoadIconFromFile
            ' requests.
            IconExplorer = MyLoadIconFromFile("explorer.exe", 1)

			' . Alle Bmps auf MakeTransparent prüfen - weiß!
            t = TP.Assembly.GetType("elvobex.manager.Images")
            ' GetFields without binding flags returns public fields only, so the private TpOrig
            ' and TP are not visited. Module fields are Shared, so GetValue ignores its instance
            ' argument.
            fields = t.GetFields()
            For Each f In fields
                o = f.GetValue(o)

                ' test if field is a bitmap and init it's transparency with white
                c = TryCast(o, Bitmap)
                If Not c Is Nothing Then
                    Try
                        ' The no-argument overload keys out the library's default transparent
                        ' colour. A failure on one bitmap is swallowed so the loop carries on with
                        ' the others.
                        c.MakeTransparent()
                    Catch ex As Exception
                    End Try
                End If
            Next
			
			' . Und spezielle Bmps anpassen: Grün anstatt Weiß als Transparent-Farbe:
			TransparentColor = Color.FromArgb(0, 0, 255, 0)
            ' Color.FromArgb(0, 0, 255, 0) gives alpha 0, red 0, green 255, blue 0. This runs
            ' after the general pass, so these bitmaps end up with both colours keyed out.
            HoverButtonActive.MakeTransparent(TransparentColor)
            HoverButtonPassive.MakeTransparent(TransparentColor)
            HoverButtonHotTrack.MakeTransparent(TransparentColor)
		Catch ex As Exception
            ' The exception is not rethrown. The caller continues with whatever was assigned
            ' before the failure.
            MsgBox("InitImages: " & TypeName(ex) & vbNewLine & vbNewLine & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Loads the shell32.dll icon at the given index via MyLoadShellIcon2, then stores its bitmap
	''' form in a new IconStruct.
	''' </summary>
	Friend Function MyLoadShellIcon(ByVal SHICON_ID As Integer) As IconStruct
        Dim icon As Icon = MyLoadShellIcon2(SHICON_ID)
        MyLoadShellIcon = New IconStruct(icon.ToBitmap())
	End Function

	''' <summary>
	''' Returns the raw Icon from shell32.dll at the given index, with the same size and handle
	''' behaviour as MyLoadIconFromFile.
	''' </summary>
	Friend Function MyLoadShellIcon2(ByRef SHICON_ID As Integer) As Icon
        Return MyLoadIconFromFile("shell32.dll", SHICON_ID)
    End Function

    ''' <summary>
    ''' With no FileName, loads icon resource RES_ID from the process module through LoadImage. With
    ''' a FileName, loads that icon file from GlobalImagePath with LR_LOADFROMFILE and a null
    ''' instance handle. Either way, a zero handle falls back to the VB6-compatible resource loader.
    ''' </summary>
    Friend Function MyLoadIcon(ByVal RES_ID As Integer, Optional ByRef FileName As String = "") As IconStruct
		Dim ret As New IconStruct
        Dim hImage As IntPtr
        Dim f As String
        Dim hInst As IntPtr
        If Len(FileName) = 0 Then
            hImage = WinAPI.LoadImage(Compatibility.VB6.Support.GetHInstance(), RES_ID, WinAPI.ImgTypeEnum.IMAGE_ICON, 0, 0, WinAPI.LoadResourceEnum.LR_DEFAULTCOLOR)
        Else
            f = GlobalImagePath & "\" & FileName
            hInst = New IntPtr(0)
            hImage = WinAPI.LoadImageStr(hInst, f, WinAPI.ImgTypeEnum.IMAGE_ICON, 0, 0, WinAPI.LoadResourceEnum.LR_LOADFROMFILE)
        End If
        If hImage.Equals(IntPtr.Zero) Then ' Fallback:
            ' The fallback always uses RES_ID, even on the file branch, so callers that pass a
            ' FileName still need a valid resource ID for this path.
            ret.Icon = Compatibility.VB6.Support.LoadResPicture(RES_ID, Compatibility.VB6.LoadResConstants.ResIcon)
        Else
            ' Bitmap.FromHicon turns the Win32 icon handle into an Image stored in the IconStruct.
            ret.Icon = Bitmap.FromHicon(hImage)
        End If
        MyLoadIcon = ret
	End Function

    ''' <summary>
    ''' A blank path returns Nothing without calling into Win32. Any other path goes to
    ''' MyLoadIconFromFile with the given index, which defaults to 0.
    ''' </summary>
    Public Function LoadIconFromFile(ByVal FilePath As String, Optional ByVal IconIndex As Integer = 0) As Icon
        If Util.IsBlank(FilePath) Then Return Nothing
        Return MyLoadIconFromFile(FilePath, IconIndex)
    End Function

	''' <summary>
	''' Extracts one icon at IconIndex from an exe, dll or icon file and wraps its handle as an
	''' Icon.
	''' </summary>
	Friend Function MyLoadIconFromFile(ByVal FilePath As String, ByVal IconIndex As Integer) As Icon
		Dim hIcon As IntPtr
        Dim pTemp As IntPtr
        pTemp = New IntPtr(0)
        ' pTemp sits in one icon slot and hIcon in the other, with a count of 1, so only the icon
        ' written to hIcon is used. FilePath is passed as given, so a bare name such as
        ' "shell32.dll" is resolved by Windows.
        WinAPI.ExtractIconEx(FilePath, IconIndex, pTemp, hIcon, 1)
        MyLoadIconFromFile = System.Drawing.Icon.FromHandle(hIcon)
	End Function

    ''' <summary>
    ''' Loads bitmap resource RES_ID through the VB6-compatible loader, without any transparency
    ''' step.
    ''' </summary>
    Friend Function MyLoadPicture(ByVal RES_ID As Short) As IconStruct
		Dim Ret As New IconStruct
        Ret.Icon = Compatibility.VB6.Support.LoadResPicture(RES_ID, Compatibility.VB6.LoadResConstants.ResBitmap)
        MyLoadPicture = Ret
	End Function

    Friend Function MyLoadCursorFromFile(ByVal fileName As String) As IntPtr
        ' this function takes the fileName as input and returns a handle
        ' this handle (IntPtr) is the pointer to a cursor loaded from the file
        ' the cursor file is located in the sub-directory resources\Cursors
        Dim exePath As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName( _
                System.Reflection.Assembly.GetExecutingAssembly().Location))
        ' Applying GetDirectoryName twice climbs from the assembly file to the parent of its
        ' folder. For an assembly at X\bin\app.exe, the result is X\resources\Cursors\113.cur.
        Dim cursorPath As String = Util.ConcatPaths(exePath, "resources\Cursors")
        cursorPath = Util.ConcatPaths(cursorPath, fileName)

        ' Load failures that raise an exception are mapped to IntPtr.Zero, the same value the
        ' overload below treats as "not loaded".
        Try
            Return WinAPI.LoadCursorFromFile(cursorPath)
        Catch ex As Exception
            Return IntPtr.Zero
        End Try
    End Function

    ''' <summary>
    ''' Wraps the handle from the first overload in a Cursor and returns the given alternative when
    ''' no handle came back. The cursor fields above pass Nothing.
    ''' </summary>
    Friend Function MyLoadCursorFromFile(ByVal fileName As String, ByVal alternative As Cursor) As Cursor
        Dim h As IntPtr
        h = MyLoadCursorFromFile(fileName)

        If h.Equals(IntPtr.Zero) Then
            Return alternative
        Else
            Return New Cursor(h)
        End If
    End Function

	''' <summary>
	''' Loads an embedded bitmap resource and keys out a background colour. With transparentColorRGB
	''' = 0 the default MakeTransparent overload is used; otherwise the Integer goes to
	''' Color.FromArgb, which reads it as alpha, red, green and blue bytes from high to low. Because
	''' 0 selects the default, no colour whose Integer value is 0 can be requested.
	''' </summary>
	Friend Function MyLoadResource(ByVal ResName As String, Optional ByVal transparentColorRGB As Integer = 0) As IconStruct
		Dim Ret As New IconStruct
        Dim tempOrig As New ResourceAnchor
        ' A new ResourceAnchor supplies the same lookup type as TP. This constructor sits outside
        ' the Try, so a missing resource name propagates to the caller.
        Dim tempImg As Image = New Bitmap(tempOrig.GetType(), ResName)
		Try 
			' The DirectCast below always succeeds, because tempImg was created as a Bitmap.
			If transparentColorRGB = 0 Then
                'Make background white transparent:
                DirectCast(tempImg, Bitmap).MakeTransparent()
			Else
                'Make the specified RGB color transparent:
                DirectCast(tempImg, Bitmap).MakeTransparent(System.Drawing.Color.FromArgb(transparentColorRGB))
			End If
		Catch e As System.Exception
			'Make no color transparent
		End Try
		' The bitmap is stored even when MakeTransparent failed, in which case it simply has no
		' transparent colour.
		Ret.Icon = tempImg
		MyLoadResource = Ret
	End Function

	''' <summary>
	''' tp selects the type used for the embedded-resource lookup. When it is omitted,
	''' ResourceAnchor's type is used, the same one as TP.
	''' </summary>
	Friend Function MyLoadIconResource(ByVal ResName As String, Optional ByVal tp As Type = Nothing) As IconStruct
        Dim Ret As New IconStruct
        If tp Is Nothing Then
            Dim tempOrig As New ResourceAnchor
            tp = tempOrig.GetType()
        End If
        ' The inner Icon is the full resource; the outer constructor picks its image closest to 16
        ' by 16.
        Dim DocIcon As Icon = New Icon(New Icon(tp, ResName), 16, 16)
        Dim Img As Image = DocIcon.ToBitmap
        ' If the icon holds no exact 16-by-16 image, the bitmap is rescaled to 16 by 16, so the
        ' result always has that size. For example, a 32-by-32-only icon is resized here.
        If Img.Height <> 16 OrElse Img.Width <> 16 Then
            Img = New Bitmap(Img, 16, 16)
        End If
        Ret.Icon = Img
        MyLoadIconResource = Ret
	End Function
End Module
