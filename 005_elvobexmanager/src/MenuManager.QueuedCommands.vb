' Runs user commands that were queued for later, one per call to DoQueuedCommand. Each queued
' CommandParam holds a command string or a COM command object. String commands are checked against
' IsEnabled and against whether a list control is active, then routed by name to MainManager, the
' form or the active controls. CB_ and CC_ commands go to DoCategoriesCommand, which resolves a
' category and assigns it. The whole dispatch runs with Lock active, and any exception is passed
' to StructureOperations.HandleDBException. Option Compare Text makes the Select Case and =
' comparisons ignore case, but String.StartsWith still compares case-sensitively.
Option Compare Text

#Region "Imports"

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports elvobex.lib
Imports elvobex.manager.COM

#End Region

Partial Friend Class MenuManager

#Region " Declarations split "

#Region " Declarations "

	Protected mm As MainManager

	Protected Form As MainForm

	''' <summary>
	''' Checked only by ID_AuthoringShow: while it is True, that command skips InitDb.
	''' </summary>
	Protected UpdatingGlobalTools As Boolean

	''' <summary>
	''' Activated before each queued command runs and deactivated in a Finally block, so it stays
	''' balanced on early Return and on exceptions.
	''' </summary>
	Public ReadOnly [Lock] As CountingSwitch

#End Region

#End Region

#Region " Toolbars "

	''' <summary>
	''' In the Case Else branch, the command string is used as the tool key, and the tool's Tag and
	''' resolved caption are read for ID_SendToItem commands.
	''' </summary>
	Protected WithEvents Toolbars As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager

#Region "Deferred Command"

	''' <summary>
	''' First in, first out. Each DoQueuedCommand call removes and runs exactly one entry.
	''' </summary>
	Protected CommandQ As Queue(Of CommandParam)

	Protected Sub DoQueuedCommand()
		' The queue must not be empty. Dequeue sits outside the Try, so an empty queue throws to
		' the caller before Lock is touched.
		Dim c As CommandParam = CommandQ.Dequeue
		Dim bFireCommandTriggered As Boolean = c.FireCommandTriggered

		[Lock].Activate()
		Try
			Dim ctl As manager.controls.ListControl
			Dim stemp As String
			Dim cmd As String = TryCast(c.Cmd, String)
			' Fires before the enabled and list-control checks, so it is raised even for commands
			' that are then dropped. For COM commands, cmd is Nothing here.
			If bFireCommandTriggered Then
				Me.FireCommandTriggered(cmd)
			End If
			' A Cmd that is not a String is cast to ComCommand. A value of any other type throws
			' InvalidCastException, which the Catch below handles.
			If cmd Is Nothing Then
				Me.HandleComCommand(CType(c.Cmd, manager.COM.NormApp.ComCommand))
			Else
				' Returning here still runs the Finally block, so Lock is released.
				If Not Me.IsEnabled(cmd) Then
					Return
				End If
				ctl = Me.mm.Form.ActiveListControl
				' Commands that act on the active list control are dropped silently when there is
				' none. Commands such as ID_Quit or ID_New run without one.
				If ctl Is Nothing Then
					' Under Option Compare Text, these names match whatever their case.
					Select Case cmd
						Case "ID_SendToZip", "ID_ExportDocs", "ID_ViewOriginal", "ID_ItemFileOpen", "ID_ItemFilePrint", "ID_Multilink", "ListExplorer"
							Return
					End Select
					' StartsWith ignores Option Compare, so only the exact-case prefix is dropped
					' here.
					If cmd.StartsWith("ID_SendToItem") Then
						Return
					End If
				End If
				Select Case cmd
					Case "ID_AuthoringShow"
						' in this case g.UpdatingGlobalTools is no top level function!
						If Not UpdatingGlobalTools Then
							InitDb(mm.db.ConnectionOpen)
						End If
					Case "ID_New"
						mm.StructureOperations.DoNewProject()
					Case "ID_NewFromWord"
						mm.StructureOperations.ImportFromWord(GlobalDeclarations.ImportTargetEnum.NewFile)
					Case "ID_Open"
						mm.ProjectFileManager.DoOpen(False, Nothing)
					Case "ID_OpenServer"
						mm.ServerManager.DoOpen(Nothing)
					Case "ID_OpenReadOnly"
						mm.ProjectFileManager.DoOpen(True, Nothing)
					Case "ID_OpenPrivileged"
						mm.ProjectFileManager.DoOpen(False, Nothing, True)
					Case "ID_Close"
						mm.DoClose()
					Case "ID_RestoreBackup"
						mm.ProjectFileManager.DoRestoreBackup()
					Case "ID_OpenBackupFolder"
						mm.ProjectFileManager.DoOpenBackupFolder()
					Case "ID_PrintCurText"
						mm.Form.DetailControl.DoPrint()
					Case "ID_SaveAs"
						mm.StructureOperations.DoProjectSaveAs()
					Case "ID_FileProperties"
						mm.DoFileProperties()
					Case "ID_Refresh"
						mm.ActiveStructureControl.DoRefresh(Nothing, 0, False, "", True, 0)
					Case "ID_Quit"
						mm.DoQuit()
					Case "ID_ExportHTML"
						mm.StructureOperations.StructureToHtml(False)
					Case "ID_ExportHtmlContext"
						mm.StructureOperations.StructureToHtml(True)
					Case "ID_ImportFileSystemStructure"
						mm.StructureOperations.ImportFileSystemStructure()
					Case "ID_NextWindow"
						mm.Form.SwitchPane()
					Case "ID_Rename"
						mm.DoRename(False)
					Case "ID_SelectAll"
						mm.DoSelectAll()
					Case "ID_Copy"
						mm.DoCopy(False)
					Case "ID_Paste"
						mm.DoPaste()
					Case "ID_Undo"
						mm.DoUndo(False)
					Case "ID_Redo"
						mm.DoUndo(True)
					Case "ID_Cut"
						mm.DoCopy(True)
					Case "ID_PasteNodesSub"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Structure, True, False, False)
					Case "ID_PasteNodesRoot"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Structure, True, True, False)
					Case "ID_PasteNodes"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Structure, False, False, False)

					Case "ID_PasteAsSoftlink"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Softlink, False, False, False)
					Case "ID_PasteAsSoftlinkSub"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Softlink, True, False, False)
					Case "ID_PasteAsSoftlinkRoot"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Softlink, True, True, False)
					Case "ID_PasteNfHyperlink"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.HyperLink, False, False, False)
					Case "ID_PasteNfHyperlinkSub"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.HyperLink, True, False, False)
					Case "ID_PasteNfHyperlinkRoot"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.HyperLink, True, True, False)
					Case "ID_PasteNfHyperlinkItems"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.HyperLink, True, False, True)

					Case "ID_InsertFromWord"
						mm.StructureOperations.ImportFromWord(GlobalDeclarations.ImportTargetEnum.InsertHere)
					Case "ID_NodeNew"
						' The attach box is refreshed only when DoNew reports success and the box
						' is visible. ID_NodeNewFirstLevel below does not refresh it.
						If mm.ActiveStructureControl.DoNew(False, False, Nothing) Then
							If mm.IsAttachBoxVisible Then
								mm.AttachForm.StructureControl.DoRefresh(Nothing, 0, False, "", False, 0)
							End If
						End If
					Case "ID_NodeNewSub"
						If mm.ActiveStructureControl.DoNew(True, False, Nothing) Then
							If mm.IsAttachBoxVisible Then
								mm.AttachForm.StructureControl.DoRefresh(Nothing, 0, False, "", False, 0)
							End If
						End If
					Case "ID_NodeNewFirstLevel"
						mm.ActiveStructureControl.DoNew(True, True, Nothing)
					Case "ID_LinkNodesSub"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Browse, True, False, False)
					Case "ID_LinkNodesRoot"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Browse, True, True, False)
					Case "ID_LinkNodes"
						mm.ActiveStructureControl.DoPaste(GlobalDeclarations.OperationTypeEnum.Browse, False, False, False)
					Case "ID_ReorderNodes"
						mm.ActiveStructureControl.DoReorder(False)
					Case "ID_ReorderNodesReverse"
						mm.ActiveStructureControl.DoReorder(True)
					Case "ID_DemoteNodes"
						mm.ActiveStructureControl.DoDemote()
					Case "ID_CategoriesOptions"
						mm.DoCategoriesOptions()
					Case "ID_MoveUp"
						mm.ActiveStructureControl.DoMove(True)
					Case "ID_MoveDown"
						mm.ActiveStructureControl.DoMove(False)
					Case "ID_NodeDelete"
						' As with ID_NodeNew, the attach box is refreshed only after a successful
						' delete while the box is visible.
						If mm.ActiveStructureControl.DoDeleteBranches Then
							If mm.IsAttachBoxVisible Then
								mm.AttachForm.StructureControl.DoRefresh(Nothing, 0, False, "", False, 0)
							End If
						End If
					Case "ID_TreeUndo"
						mm.StructureOperations.DoTreeUndo()
					Case "ID_TreeRedo"
						mm.StructureOperations.DoTreeRedo()
					Case "ID_Back"
						mm.Form.DoNavigationHistory(False)
					Case "ID_Forward"
						mm.Form.DoNavigationHistory(True)
					Case "ID_Find"
						mm.ActiveStructureControl.DoSearch(False, False)
					Case "ID_FindInBranch"
						mm.ActiveStructureControl.DoSearch(False, True)
					Case "ID_QuickFind"
						mm.ActiveStructureControl.DoSearch(True, False)
					Case "ID_OutlookFind_Shortcut"
						mm.ActiveStructureControl.DoSearch(False, False)
					Case "ID_NodeExport"
						mm.StructureOperations.DoExportStructure()
					Case "ID_Font"
						mm.Form.DetailControl.EditorManager.ShowStyleDialog()

					Case "ID_PromoteNodes"
						mm.Form.ListTabControl.DoPromoteNodes()
					Case "ID_SendToZip"
						mm.Form.ActiveListControl.DoSendToZip()
					Case "ID_ExportDocs"
						mm.Form.ActiveListControl.DoExportDocs()
					Case "ID_ItemDetach"
						mm.Form.DetailControl.DoDetach()
					Case "ID_FastAttachList"
						mm.DocOperations.DoFastAttach(False)
					Case "ID_FastAttachTree"
						mm.DocOperations.DoFastAttach(True)
					Case "ID_FastAttachFileBox"
						mm.DocOperations.DoAttachFiles()

					Case "ID_MultilinkGlobal"
						mm.DoShowAttachBox( _
						 Nothing, _
						 Nothing, _
						 False, _
						 False, _
						 False)
					Case "ID_HideList"
						mm.DoShowList(True)
					Case "ID_ShowList"
						mm.DoShowList(False)

					Case "ID_LaunchPdfViewer"
						apps.AppAcrobat.LaunchPdfViewer(Nothing)

					Case "ID_ItemFileAttach"
						mm.Form.DetailControl.DoAttachDoc(GlobalDeclarations.ProviderEnum.AnyFile)
					Case "ID_AttachJuris"
						mm.Form.DetailControl.DoAttachDoc(GlobalDeclarations.ProviderEnum.Juris)
					Case "ID_ViewDocJuris"
						mm.DocOperations.DocApplications(GlobalDeclarations.DocTypeEnum.Juris).ShowJuris(True)
					Case "ID_AttachURL"
						mm.Form.DetailControl.DoAttachDoc(GlobalDeclarations.ProviderEnum.URL)
					Case "ID_TextFind"
						mm.Form.DetailControl.EditorManager.DoFind()
					Case "ID_ShowLog"
						mm.Form.DetailControl.DoShowLog()
					Case "ID_ManageDocument"
						mm.Form.ListTabControl.DoShowDoc(False, Nothing)

					Case "ID_ViewOriginal"
						mm.Form.ActiveListControl.DoViewOriginal()
					Case "ID_ItemFileOpen"
						mm.Form.ActiveListControl.DoOpenAttachedDoc(False)
					Case "ID_ItemFilePrint"
						mm.Form.ActiveListControl.DoPrintAttachedDoc()
					Case "ID_Multilink"
						' ctl cannot be Nothing here, because ID_Multilink returned early above in
						' that case. The last argument is True only for a MemoryListControl whose
						' IsInbox is True.
						mm.DoShowAttachBox(ctl.GetCurrentDI, Nothing, False, False, TypeOf ctl Is manager.controls.MemoryListControl AndAlso CType(ctl, manager.controls.MemoryListControl).IsInbox)
					Case "ListExplorer"
						mm.Form.ActiveListControl.DoLocateInBrowser()
					Case "ID_ShowSharedItems"
						mm.Form.ListTabControl.DoShowSharedItemList(Nothing, Nothing, Nothing, False, Nothing)
					Case "ID_ShowSoftlinkTarget"
						' The type checks from here on do nothing when the active list control is
						' another type, or when there is none.
						If TypeOf ctl Is manager.controls.DbListControl Then
							CType(ctl, manager.controls.DbListControl).DoShowSoftlinkTarget()
						End If
					Case "ID_GotoThis"
						' A SiblingListControl is excluded even if it also passes the
						' DbListControl test.
						If TypeOf ctl Is manager.controls.DbListControl AndAlso Not TypeOf ctl Is manager.controls.SiblingListControl Then
							CType(ctl, manager.controls.DbListControl).DoLocate()
						End If
					Case "ID_ItemNew"
						If TypeOf ctl Is manager.controls.SiblingListControl Then
							CType(ctl, manager.controls.SiblingListControl).DoNewItem()
						End If
					Case "ID_ItemDelete"
						If TypeOf ctl Is manager.controls.DbListControl Then
							' DoDelete is called through the ListControl reference, and only when
							' the control is a DbListControl.
							ctl.DoDelete()
						End If
					Case "ListRemoveHistoryEntry"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoDeleteShortcuts()
						End If
					Case "ListTransportCopy"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoLinkFiles(False, True)
						End If
					Case "ID_FolderUp"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoFolderUp()
						End If
					Case "ListTransportMove"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoLinkFiles(True, True)
						End If
					Case "ID_PasteToShellFolder"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoPaste()
						End If
					Case "ListDocDelete"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoDelete()
						End If
					Case "ListAttach"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoLinkFiles(False, False)
						End If
					Case "ID_RenameDoc"
						mm.DoRename(True)
					Case "ID_MoveDoc"
						If TypeOf ctl Is manager.controls.MemoryListControl Then
							CType(ctl, manager.controls.MemoryListControl).DoMove()
						End If
					Case "ListMultilinkRemove"
						If TypeOf ctl Is DocListControl Then
							CType(ctl, DocListControl).DoRemoveNodes(False)
						End If
					Case "ListManageDocRemove"
						If TypeOf ctl Is DocListControl Then
							CType(ctl, DocListControl).DoRemoveNodes(True)
						End If
					Case "ID_ViewCurrentDoc"
						mm.Form.AttachUi.OpenFromHistory()
					Case "ID_Plugouts"
						mm.DoInstallPlugouts()
					Case "ID_OtherAppSettings"
						deployment.UserConfigForm.DoDialog(mm.Form)
					Case "ID_Options"
						mm.DoShowPropertiesForm()
					Case "ID_ManageServer"
						mm.ServerManager.DoManageServer()
					Case "ID_FileCompact"
						mm.ProjectFileManager.DoJetMaintenance()
					Case "ID_Feedback"
						mm.DoFeedback()
					Case "ID_ProgLicense"
						mm.LicensingManager.ShowProgramLicense(True)
					Case "ID_FileLicense"
						mm.LicensingManager.ShowStructureLicense(True)
					Case "ID_ManageUsers"
						mm.UserListForm.ActivateForm()
					Case "ID_Password"
						mm.DoSetPassword()
					Case "ID_ViewHelp"
						MainManager.DoShowHelp(mm.Form, "")
					Case "ID_ProgInfo"
						mm.DoShowProgInfo()
					Case "ID_CheckForUpdate"
						mm.DoCheckForUpdate()
					Case Else
						' A lowercase ID_ prefix can reach here through Select Case but fails
						' these case-sensitive StartsWith tests, so it does nothing.
						If cmd.StartsWith("ID_SendToItem") Then
							' The list control is not Nothing here, because ID_SendToItem commands
							' returned early above when there was none. The target comes from the
							' tool's Tag and the label from its caption.
							Me.Form.ActiveListControl.DoSendTo(CStr(Toolbars.Tools(cmd).Tag), Toolbars.Tools(cmd).CaptionResolved)
						ElseIf cmd.StartsWith("ID_MRU") Then
							' Only the last character is parsed: "ID_MRU3" gives 3, and "ID_MRU12"
							' gives 2. A non-digit throws and ends in the Catch.
							mm.DoOpenMRU(CShort(cmd.Substring(cmd.Length - 1)))
						ElseIf cmd.StartsWith("ID_Vw") Then
							' Removes the five-character "ID_Vw" prefix: "ID_VwNotes" gives
							' "Notes".
							stemp = cmd.Substring(5)
							Me.Form.ListTabControl.ToggleTabVisibility(stemp)
						ElseIf cmd.StartsWith("CB_") OrElse cmd.StartsWith("CC_") Then
							Me.DoCategoriesCommand(cmd)
						End If
				End Select
			End If
		Catch Exc As Exception
			' Catches errors from any dispatched command, including failed casts and parses above.
			StructureOperations.HandleDBException(Exc, mm)
		Finally
			[Lock].Deactivate()
		End Try
	End Sub

#End Region

#Region "Access via DefaultCategories"

	Protected Sub DoCategoriesCommand(ByVal cmd As String)
		Dim c As CategoriesClass.Category
		' Under Option Compare Text, "cb_0" also matches. This branch passes no category object to
		' DoAssignCategory.
		If cmd = "CB_0" Then
			c = Nothing
		ElseIf cmd.StartsWith("CB_") Then

			' "CB_5" parses to 5 and looks up built-in category 5. Text that is not a number, or
			' is out of Short range (above 32767), throws to the caller's Catch.
			c = AppMain.BuiltinCategories.ById(Short.Parse(cmd.Substring(3)))
		Else
			' Any command not starting with "CB_" lands here. DoQueuedCommand sends only "CC_"
			' commands, so "CC_Urgent" looks up the key "Urgent".
			c = mm.Categories.ByKey(cmd.Substring(3))
		End If

		mm.DoAssignCategory(c)
	End Sub

#End Region

#End Region

End Class
