Option Compare Text

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Collections
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Text
Imports Infragistics.Win.UltraWinTree
Imports System.IO
Imports elvobex.manager.AppMain
Imports elvobex.lib.Util
Imports elvobex.manager.COM
Imports elvobex.manager.db
Imports elvobex.lib
Imports elvobex.lib.WinAPI
Imports elvobex.lib.ex
Imports elvobex.manager.deployment
Imports System.Threading
Imports elvobex.manager.apps
Imports elvobex.manager.StructureOperations
Imports elvobex.manager.GlobalDeclarations
Imports elvobex.manager.License
Imports elvobex.manager.languages
Imports elvobex.manager.forms
Imports elvobex.manager.NFLibrary
Imports elvobex.manager.DocInfoManager

''' <summary>
''' Controls one application window and the structure opened in it.
''' </summary>
Partial Friend Class MainManager
	Public Form As MainForm
	Public WithEvents db As DbMain
	Public colIcons As ImagesCollection
	Public Clipboard As New ClipboardClass
	Public Menus As New MenuManager
	Public StructureOperations As New StructureOperations
	Public Chores As New Chores
	Public DocOperations As New DocOperations
	Public WithEvents ActiveStructureControl As controls.StructureControl
	Public Heartbeat As New Heartbeat
	Public MRUManager As New MRUManager
	Public Project As New Project(Me)
	Public ProjectFileManager As New ProjectFileManager
	Public ServerManager As New ServerManager
	Public UserAccess As New UserAccessClass()
	Public UserListForm As New UserListForm
	Public HoverButtonForm As New HoverButtonForm

	Public ProjectOpts As ProjectOptions

	' Event manager classes
	Public ReadOnly CurrentRecordManager As New CurrentRecordManager
	Public ReadOnly LicensingManager As New LicensingManager
	Public ReadOnly SearchEngineInit As New SearchEngineManager()

	' The current project to be saved in the MRU list and the Norm-DDE protocol
	Public CurrentPoi As ProjectManager.ProjectOpenInfo

	' Events sent from the Structure Manager to the Structure Control
	Public Event UpdateCutNodes()
	Public Event ResetCutNodes(ByVal cutNodeIDs As NodeIdList)
	Public Event UiCommandCompleted(ByVal isUndo As Boolean, ByVal context As UIContextEnum)
	Public Event UiCommandInitialize(ByVal context As UIContextEnum)

	Public AttachForm As AttachForm

	Public DocListSync As New MultithreadResource(3)
	Public UndoActionName As String = Languages.GetString("ActUndo")
	Public Categories As New CategoriesClass

	Protected ComStructureHandle As UInteger
	Protected myComObject As COM.Structure

	Private myFullStructureUiPresent As Boolean
	Private myStartupComplete As Boolean
	Protected HidingAttachBox As Boolean

	Public AppRunning As Boolean = True
	Public Params As NormParams
	Protected myTitle As String
	Protected myHasGui As Boolean

	Public IsShuttingDownInstance As Boolean

	Public Sub Cleanup()
		IsShuttingDownInstance = True
	End Sub

	Public Sub PrepareSecondStart()
		myStartupComplete = False
	End Sub

	Public ReadOnly Property HasGui() As Boolean
		Get
			Return myHasGui
		End Get
	End Property

	Public ReadOnly Property ComObject() As COM.Structure
		Get
			Return myComObject
		End Get
	End Property

	' Haust' a Problem, nimm' ProgressUI!
	Protected ReadOnly Property ProgressUI() As IProgressUI
		Get
			Return Project.Gui.ProgressUI
		End Get
	End Property

	Public ReadOnly Property FullStructureUiPresent() As Boolean
		Get
			Return myFullStructureUiPresent
		End Get
	End Property

	Public ReadOnly Property StartupComplete() As Boolean
		Get
			Return myStartupComplete
		End Get
	End Property

	''' <summary>
	''' Read new config values and initialize some things.
	''' </summary>
	Public Sub FireConfigChangeEvent(ByVal ChangedProps As OptionsForm.ChangedProperties)
		FireEvent(controls.NfEvent.EventTypeEnum.ConfigChange, Nothing, ChangedProps)
	End Sub

	''' <summary>
	'''   Some ->initialization and startup config.
	''' </summary>
	''' <returns> True if valid license was found </returns>
	Public Function PreStart() As Boolean
		LicensingManager.SetMainManager(Me)

		If Params.ChangeSettingsOnly Then
			If Params.SetLicense Then LicensingManager.LicenseSilentRegistring(Params.LicenseFile)
			Return False
		End If

		Dim validLicense As Boolean = LicensingManager.CheckProgramLicense()

		If validLicense Then
			Options.ChangeOptionsByUserAccess(UserAccess)
		End If

		Return validLicense

	End Function

	''' <summary>
	'''   Gets the text to use for title bars or informational messages.
	'''   Structures on a server get a DB tag.
	''' </summary>
	''' <param name="withDbTag">Adds the DB tag for server connections</param>
	Public Function GetTitle(Optional ByVal withDbTag As Boolean = True)
		If Not IsProjectLoaded() Then Return Nothing

		Dim myTitle As String
		If withDbTag AndAlso db.ActiveConnection Is db.ActiveSqlServerConnection Then
			myTitle = Languages.GetString("MruDb", Me.myTitle)
		Else
			myTitle = Me.myTitle
		End If

		If GlobalDeclarations.NormDebug AndAlso db.ActiveConnection.IsServer Then
			myTitle &= " - OLEDB: " & db.ActiveSqlServerConnection.OleDbProvider
		End If

		Return myTitle
	End Function

	''' <summary>
	'''   Tell this instance to start operation
	''' </summary>
	''' <remarks>
	'''   This method is mostly dummy; the instance does little more
	'''   than being there. However, it fires the "Start" event on
	'''   gui components like menus or various docking views.
	''' </remarks>
	Public Sub Start(ByVal bWithGui As Boolean)
		Static AlreadyStarted As Boolean

		If AlreadyStarted Then Return

		If bWithGui Then AlreadyStarted = True

		myHasGui = bWithGui
		If Me.HasGui Then
			Me.ActiveStructureControl = Me.Form.ExplorerTabControl.StructureControl
			Me.Form.pnBackground.BringToFront()
		End If

		db = New DbMain(Form, Not HasGui)
		If HasGui Then db.SetProgressUI(ProgressUI)

		db.UserAccess = UserAccess

		If HasGui Then Me.Form.StartProgressUI()

		' Actually start up components
		FireEvent(controls.NfEvent.EventTypeEnum.StartApp)

		' Add Toolbar Tools and Menu for CommandBehaviors
		If Me.HasGui Then
			Me.Menus.EnableTools({EnableReasonEnum.StructurePresent, EnableReasonEnum.DocInfoPresent, EnableReasonEnum.ClipEmpty, EnableReasonEnum.Undo}, False)
		End If

		If AppMain.Hub.ThreadMessageLoopStarted Then StartAfterMessageLoop()

	End Sub

	Public Sub StartAfterMessageLoop()

		If Not Util.IsBlank(Params.StartupFile) Then
			OpenStructureFile(Params.StartupFile)
		ElseIf Params.StartupDdeCommand > "" Then
			AppMain.DdeServer.ProcessDdeCommand(Params.StartupDdeCommand)
		End If

		myStartupComplete = True

		If HasGui Then Menus.WorkCommandQ()

	End Sub

	Public Function IsLoaded(ByVal poi As ProjectManager.ProjectOpenInfo) As Boolean
		If ActiveStructureManager Is Nothing Then Return False
		If Not FullStructureUiPresent Then Return False

		Return ActiveStructureManager.IsLoaded(poi)
	End Function

	' Used by COM Open for keeping a reference to a Structure object during the opening process
	Friend Sub PresetComObject(ByVal newComObject As COM.Structure)
		myComObject = newComObject
	End Sub

	''' <summary>
	'''	 Open (or create) a elvobex structure file
	''' </summary>
	''' <param name="dbFile">Name of Database file, file name not validated. May be empty to create new file</param>
	''' <returns> True if open was successful </returns>
	Public Function OpenStructureFile(ByVal dbFile As String, Optional ByVal privileged As Boolean = False, Optional ByRef readOnlyFlag As Boolean = False, Optional ByVal isNew As Boolean = False, Optional ByVal structureId As String = Nothing, Optional ByVal newWindow As Boolean = False) As MainManager

		Dim newPoi As New ProjectFileManager.FileOpenInfo
		newPoi.FilePath = dbFile
		newPoi.Privileged = privileged
		newPoi.ReadOnlyFlag = readOnlyFlag
		newPoi.IsNew = isNew
		newPoi.StructureUniqueName = structureId
		newPoi.NewWindow = newWindow

		Return OpenProject(newPoi)

	End Function

	Public Function GetManagerForPoi(ByVal poi As ProjectManager.ProjectOpenInfo) As ProjectManager

		If TypeOf (poi) Is ProjectFileManager.FileOpenInfo Then
			Return ProjectFileManager
		ElseIf TypeOf (poi) Is ServerManager.ServerOpenInfo Then
			Return ServerManager
		End If

	End Function

	Public Function OpenProject(ByVal poi As ProjectManager.ProjectOpenInfo, Optional ByVal newComObject As COM.Structure = Nothing) As MainManager
		Dim CurrentManager As ProjectManager = GetManagerForPoi(poi)

		' With a pressed Shift-Key we want to open a new window
		Dim openNewWindow As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
		poi.NewWindow = poi.NewWindow Or openNewWindow

		If Not CurrentManager.PrepareOpen(poi) Then Return Nothing

		' If the struture is already opened, activate the window and show it and return.
		If HasGui Then
			Dim openedmgr As MainManager = AppMain.Hub.GetInstance(poi)
			If openedmgr IsNot Nothing Then
				openedmgr.Activate()
				Return openedmgr
			End If
		End If

		' If we are instructed to open into a new window, do this as early as possible:
		' Fork and return.
		If poi.NewWindow Then
			poi.NewWindow = False
			If IsProjectLoaded() Then	' the current window already contains a structure
				Dim NewManager As MainManager = AppMain.Hub.StartNewWindow(Nothing)
				If NewManager IsNot Nothing Then
					Return NewManager.OpenProject(poi, newComObject)
				Else
					Return Nothing
				End If
			End If
		End If

		AppServices.HourglassShow()
		ProgressUI.BeginUI(False)
		Try
			ProgressUI.SetInfo(Languages.GetString("LoadStatusClose"))

			' Save & close current structure if any
			If Not CloseStructure() Then Return Nothing

			If Not CurrentManager.Open(poi) Then Return Nothing ' if false, the error has already been handled

			' Opening succeeded === the file is readable and functional SQL Server or Jet

			If newComObject IsNot Nothing Then
				myComObject = newComObject
			Else
				' Create a new COM object
				myComObject = New COM.Structure(Me)
			End If

			ProgressUI.SetInfo(Languages.GetString("LoadStatusPrepareUI"))
			ProgressUI.SetProgress(19)

			ProjectOpts = db.ProjectOpts

			If Not CurrentManager.FinishOpen(poi, True) Then
				db.CloseStructure()
				Return Nothing
			End If

			If Not CurrentManager.CheckTarget(poi.StructureUniqueName) Then
				db.CloseStructure()
				Return Nothing
			End If

			Dim movedOldLocation As Boolean
			If Not poi.IsNew And Not UserAccess.ReadOnly Then
				If Not CurrentManager.CheckMyLocation(poi, movedOldLocation) Then
					db.CloseStructure()
					Return Nothing
				End If
			End If

			CurrentPoi = poi

			If HasGui Then AppMain.Hub.AddMRUItem(poi, db.GetTitle(), False)

			' A structure opened as new gets its first location from FinishNew, which opens it while it
			' still has its source's ID.
			If Not movedOldLocation And Not poi.IsNew Then
				ProjectOpts.LastKnownLocation = New MRUManager.MruEntry(poi, db.GetTitle).ToString
				ProjectOpts.WriteOptions()
			End If

			ProgressUI.SetProgress(20)

			If HasGui Then
				Menus.EnableTools({EnableReasonEnum.DocInfoPresent, EnableReasonEnum.ClipEmpty, EnableReasonEnum.StructurePresent}, True)
				Menus.EnableTools(EnableReasonEnum.Undo, False)
				Menus.EnableTools(EnableReasonEnum.JetConnection, Not db.ActiveJetConnection Is Nothing)
				Menus.EnableTools(EnableReasonEnum.SqlServerConnection, Not db.ActiveSqlServerConnection Is Nothing)
			End If

			ProgressUI.SetProgress(21)
			If HasGui Then AppServices.WindowLock()
			Try
				' Everything's ready; notifies the components...
				StartDB()
			Finally
				If HasGui Then AppServices.WindowUnlock()
			End Try

			' We're done!
			Return Me

		Catch CatastrophicEx As CatastrophicAdoError
			Form.MsgBox2(Languages.GetString("LoadStatusCatastrophicErr"), MsgBoxStyle.Exclamation, Nothing)
		Catch ex As Exception
			StructureOperations.HandleDBException(ex, Me)
			CurrentManager.AfterExceptionOccurred()
			Return Nothing
		Finally
			AppServices.HourglassHide()
			ProgressUI.EndUI()
		End Try
		Return Nothing
	End Function

	Public Function IsProjectLoaded()
		Return (db IsNot Nothing AndAlso db.ProjectOpts IsNot Nothing AndAlso db.ConnectionOpen)
	End Function

	' Returns the ProjectManager object for the given connection
	Public ReadOnly Property ActiveStructureManager() As ProjectManager
		Get
			If Not IsProjectLoaded() Then Return Nothing

			If db.ActiveJetConnection IsNot Nothing Then
				Return ProjectFileManager
			ElseIf db.ActiveSqlServerConnection IsNot Nothing Then
				Return ServerManager
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Close the current structure if any.
	''' </summary>
	''' <returns> False if the user cancels the save or the current structure cannot be closed, true else. </returns>
	Public Function CloseStructure() As Boolean
		Dim rVal As Boolean = True
		Dim autoDbFile As String
		Dim CurrentManager As ProjectManager = ActiveStructureManager

		If Not db.ConnectionOpen Then Return rVal

		' Trigger a persist event
		If HasGui Then DoPersistData()

		If Not ActiveStructureManager.PrepareClose() Then Return False

		myFullStructureUiPresent = False

		' Then release stuff
		If HasGui Then AppServices.WindowLock()

		If HasGui Then DisableDbCommands()
		If HasGui Then Form.pnBackground.BringToFront()

		' Shutdown all dependent objects
		FireEvent(controls.NfEvent.EventTypeEnum.FinishDB)

		' Remember the structure file for the automatic backup
		If ProjectOpts.AutoSave And Not UserAccess.ReadOnly Then
			autoDbFile = db.DBFile
		End If

		' Clean up
		db.CloseStructure()

		If HasGui AndAlso Not String.IsNullOrEmpty(autoDbFile) AndAlso Not IsBackup(autoDbFile) Then
			ProjectFileManager.DoBackup(autoDbFile)
		End If

		' Free license
		LicensingManager.ClearStructureLicense(False)

		myComObject = Nothing
		CurrentPoi = Nothing
		ProjectOpts = Nothing

		If HasGui Then Form.SetCaption()
		If HasGui Then Menus.ExpandMenu(False)

		If HasGui Then AppServices.WindowUnlock()

		AppMain.Hub.OnStructureClosed(Me)

		Return rVal
	End Function

	' Notifies all components this MainManager instance holds that the structure is loaded
	Public Sub StartDB()
		myTitle = db.GetTitle()

		FireEvent(controls.NfEvent.EventTypeEnum.StartDB)

		' Ensure our undo stack gets reset
		db.ResetUndoList()
		If HasGui Then Form.AdaptUndoUI()

		' Load menu things
		If HasGui Then Menus.ExpandMenu(True)

		If HasGui Then CurrentRecordManager.FireCurrentNodeChanged(CType(ActiveStructureControl(False), Integer), 0, False)
		If HasGui Then Form.pnBackground.SendToBack()
		myFullStructureUiPresent = True

		AppMain.Hub.OnStructureOpened(Me)

	End Sub

	' Terminates this component instance
	Public Function FinishAppUI() As Boolean

		If Not db Is Nothing AndAlso db.ConnectionOpen Then
			If Not CloseStructure() Then Return False
		End If

		FireEvent(controls.NfEvent.EventTypeEnum.FinishApp)

		' When FinishAppUI() is called, the form cannot be visible.
		AppMain.Hub.RemoveMainManager(Me)

		IsShuttingDownInstance = True
		If Not AppMain.Hub.IsMainManagerLeft Then
			ShutdownProcedure()
			End
		End If

		Return True
	End Function

	Public Sub DoFileProperties()

		Dim oldLoc As String = DocOperations.DocFolder

		Forms.StructurePropertiesForm.DoDialog(Form, db, Not UserAccess.ReadOnly)
		myTitle = db.GetTitle

		DocOperations.DetermineDocFolder()

		' Notify the components only if the document folder has changed
		If String.Compare(DocOperations.DocFolder, oldLoc) <> 0 Then
			FireConfigChangeEvent(OptionsForm.ChangedProperties.ProjectFolderChange)
		End If

	End Sub

	Public Sub DoFeedback()
		Try
			AllowSetForegroundWindow(-1)

			Dim strCmd As String = Nothing
			Dim strFile As String = "mailto:feedback@elvobex.example?subject=" & Languages.GetString("MsgFeedbackSubject") & "&body=" & Languages.GetString("MsgFeedbackBody")
			Dim strParams As String = Nothing
			Dim strDir As String = Nothing

			ShellExecute(0, strCmd, strFile, strParams, strDir, 10)
		Catch
			Project.Gui.MsgBox2(Languages.GetString("MsgMailDepFailed"), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, Languages.GetString("MsgFeedbackSubject"))
		End Try
	End Sub

	Public Sub DoClose()
		CloseStructure()
	End Sub

	Public Sub DoRename(Optional ByVal ForProjectFolderListControl As Boolean = False)

		If Not ForProjectFolderListControl Then

			If IsFocusOnTree() Then
				ActiveStructureControl.DoRename()
			ElseIf IsFocusOnList() Then
				Dim ListC As controls.ListControl = Form.ActiveListControl
				If ListC Is Nothing Then Return
				If Not ListC.DoRename Then ActiveStructureControl.DoRename()
			End If

		Else

			If IsFocusOnList() Then
				Dim ListC As controls.ListControl = Form.ActiveListControl
				If ListC Is Nothing Then Return
				If TypeOf ListC Is controls.MemoryListControl Then
					Dim mListC As controls.MemoryListControl = CType(ListC, controls.MemoryListControl)
					If mListC.ListType = controls.MemoryListControl.ListEnum.Explorer Then mListC.DoRename()
				End If
			End If

		End If

	End Sub

	Public Sub DoPaste()
		If IsFocusOnList AndAlso TypeOf Form.ListTabControl.GetActiveList Is controls.SiblingListControl Then
			ActiveStructureControl.DoPaste(OperationTypeEnum.MoveOrCopyStructure, False, False, False)
		ElseIf IsFocusOnList AndAlso TypeOf Form.ActiveListControl Is controls.MemoryListControl AndAlso (CType(Form.ActiveListControl, controls.MemoryListControl)).IsFolder Then
			' Hier kein Onkel fragen! -> Im MemoryList
			CType(Form.ActiveListControl, controls.MemoryListControl).DoPaste()
		ElseIf IsFocusOnTree() Then
			ActiveStructureControl.DoPaste(OperationTypeEnum.MoveOrCopyStructure, False, False, False)
		ElseIf IsFocusOnEditor() Then
			Form.DetailControl.EditorManager.DoPaste()
		Else
			DisableAndSendHotkey("ID_PASTE", "^v")
		End If

	End Sub

	Public Sub DoUndo(ByVal redo As Boolean)
		If Not redo Then
			DisableAndSendHotkey("ID_UNDO", "^z")
		Else
			DisableAndSendHotkey("ID_REDO", "^y")
		End If
	End Sub

	Public Function IsFocusOnList() As Boolean

		If Not Form.ContainsFocus OrElse Not Form.ListTabControl.ContainsFocus OrElse Form.ActiveListControl Is Nothing OrElse Form.ActiveListControl.IsEditing Then Return False
		Return True

	End Function

	Public Function IsFocusOnTree() As Boolean

		Dim isActive As Boolean = Form.ContainsFocus
		Dim textBoxEditLabel As Boolean = Not ActiveStructureControl.IsEditing
		Dim isActiveTree = Form.ExplorerTabControl.ContainsFocus And Form.ExplorerTabControl.ActiveControl Is ActiveStructureControl

		Return isActive AndAlso textBoxEditLabel AndAlso isActiveTree

	End Function

	Public Function IsAttachBoxVisible() As Boolean
		Return AttachForm IsNot Nothing AndAlso AttachForm.Visible
	End Function

	Public Function IsFocusOnEditor() As Boolean

		If Not Form.ContainsFocus OrElse Not Me.Form.DetailControl.Editor.ContainsFocus Then Return False
		Return True

	End Function

	Public Sub DisableAndSendHotkey(ByVal toolID As String, ByVal hotKey As String)
		Form.ToolBars.Tools(toolID).SharedProps.Enabled = False
		Support.SendKeys(hotKey, True)
		Form.ToolBars.Tools(toolID).SharedProps.Enabled = True
	End Sub

	Public Sub DoSelectAll()

		If IsFocusOnList() Then
			Form.ActiveListControl.DoSelectAll()
		ElseIf IsFocusOnTree() Then
			ActiveStructureControl.DoSelectAll()
		Else
			DisableAndSendHotkey("ID_SELECTALL", "^a")
		End If

	End Sub

	Public Sub DoCopy(ByVal cut As Boolean)

		If IsFocusOnList() AndAlso (Not cut OrElse Not TypeOf (Form.ListTabControl.GetActiveList) Is controls.MemoryListControl) Then
			Form.ActiveListControl.DoCopy(cut)
		ElseIf IsFocusOnTree() AndAlso Not ActiveStructureControl.IsEditing Then
			ActiveStructureControl.DoCopy(cut)
		Else
			If cut Then
				DisableAndSendHotkey("ID_CUT", "^x")
			Else
				DisableAndSendHotkey("ID_COPY", "^c")
			End If
		End If

	End Sub

	Public Sub DoAssignCategory(ByVal cat As CategoriesClass.Category)
		Categories.TransferIcon(cat)
		ActiveStructureControl.DoAssignCategory(cat)
	End Sub

	Public Sub HandleEventFirst(ByVal ev As controls.NfEvent)
		Select Case ev.Type
			Case controls.NfEvent.EventTypeEnum.StartApp
				Options.Validate()
				If Not Util.IsBlank(Params.OleDbProvider) Then ServerManager.ServerOpenInfo.DefaultOleDbProvider = Params.OleDbProvider
				db.OptionOverride = AppMain.Hub.Policies.OptionOverride

			Case controls.NfEvent.EventTypeEnum.StartDB
				ProjectOpts.Validate()

				' Make sure we set the docfolder to the current structure's or User settings
				DocOperations.DetermineDocFolder()

			Case controls.NfEvent.EventTypeEnum.ConfigChange
				' DB file... not here!
				Options.Validate()
				If db.ConnectionOpen Then ProjectOpts.Validate()

				' Determine the document folder again if the custom docs folder setting has been changed
				If ev.ConfigChanges.CurStructure_UseCustomDocsFolder_Changed Then
					DocOperations.DetermineDocFolder()
				End If

				' Main Form alerts user if LanguageOptionsChanged.
				If ev.ConfigChanges.LanguageOptions_Changed Then
					Form.MsgBox2(Languages.GetString("RestartRequired"), MsgBoxStyle.Information, Nothing)
				End If

		End Select

		' Reinitialize Categories object when a structure is loaded or the icon folder has changed
		If ev.Type = controls.NfEvent.EventTypeEnum.StartDB OrElse _
				(ev.Type = controls.NfEvent.EventTypeEnum.ConfigChange AndAlso ev.ConfigChanges.IconFolderPath_Changed) Then
			If db.ConnectionOpen = True Then
				Categories = New CategoriesClass
				Categories.InitCustomCategories(Options.TypeIconFolder, Util.ConcatPaths(DocOperations.DocFolder, "_Icons"))
				If HasGui Then Menus.PopulateCategoriesMenu()
			End If
		End If

	End Sub

	Public Sub HandleEventLast(ByVal ev As controls.NfEvent)
		Select Case ev.Type

			Case controls.NfEvent.EventTypeEnum.StartApp
				If HasGui Then DisableDbCommands()

			Case controls.NfEvent.EventTypeEnum.StartDB
				If HasGui Then Form.ListTabControl.SetTabVisibilityFromOptions()

			Case controls.NfEvent.EventTypeEnum.FinishDB
				DocOperations.ResetDocFolder()

			Case controls.NfEvent.EventTypeEnum.FinishApp
				Options.WriteOptions(True)
		End Select
	End Sub

	Protected Sub DisableDbCommands()
		Menus.EnableTools({EnableReasonEnum.DocInfoPresent, EnableReasonEnum.ClipEmpty, EnableReasonEnum.StructurePresent}, False)
		Menus.EnableTools(EnableReasonEnum.Undo, True)
		Menus.EnableTools(EnableReasonEnum.JetConnection, False)
		Menus.EnableTools(EnableReasonEnum.SqlServerConnection, False)
	End Sub

	Protected Function FireEvent(ByVal type As controls.NfEvent.EventTypeEnum, Optional ByVal Param As Object = Nothing, Optional ByVal configChanges As OptionsForm.ChangedProperties = Nothing) As Boolean
		Dim ev As New controls.NfEvent(type, Me, Param, configChanges)
		Dim Ticks As Long = GetTickCount
		If HasGui Then Menus.Lock.Activate()
		Try
			' This structure is required to sort event multicast
			' use this somewhere if needed
			HandleEventFirst(ev)
			TakeTime(Ticks, type & " HandleEventFirst")

			LicensingManager.HandleEvent(ev)
			TakeTime(Ticks, type & " DdeServer")
			If HasGui Then MRUManager.HandleEvent(ev)
			TakeTime(Ticks, type & " MRUManager")
			If HasGui Then Form.HandleEvent(ev)
			TakeTime(Ticks, type & " Form")
			If HasGui Then Menus.HandleEvent(ev)
			TakeTime(Ticks, type & " Menus")
			If HasGui Then Form.ListTabControl.HandleEvent(ev)
			TakeTime(Ticks, type & " ListTabControl")
			If HasGui Then Form.DetailControl.HandleEvent(ev)
			TakeTime(Ticks, type & " DetailControl")
			If HasGui Then Form.ExplorerTabControl.HandleEvent(ev)
			TakeTime(Ticks, type & " ExplorerTabControl")

			DocOperations.HandleEvent(ev)
			TakeTime(Ticks, type & " DocOperations")
			TakeTime(Ticks, type & " AppBarForm")
			StructureOperations.HandleEvent(ev)
			TakeTime(Ticks, type & " StructureOperations")
			If Not ev.ConfigChanges Is Nothing AndAlso ev.ConfigChanges.ElvobexDesktopButtonVisible_Changed AndAlso HasGui Then AppMain.Hub.HoverButton.HandleEvent(ev)
			TakeTime(Ticks, type & " HoverButton")
			If HasGui Then HoverButtonForm.HandleEvent(ev)
			TakeTime(Ticks, type & " HoverButtonForm")
			If HasGui Then Clipboard.HandleEvent(ev)
			TakeTime(Ticks, type & " Clipboard")
			If HasGui Then Heartbeat.HandleEvent(ev)
			TakeTime(Ticks, type & " Heartbeat")
			If HasGui Then CurrentRecordManager.HandleEvent(ev)
			If HasGui Then Chores.HandleEvent(ev)
			TakeTime(Ticks, type & " Chores")

			If HasGui AndAlso AttachForm IsNot Nothing Then AttachForm.HandleEvent(ev)
			TakeTime(Ticks, type & " AttachForm")
			If HasGui Then SearchEngineInit.HandleEvent(ev)

			ProjectFileManager.HandleEvent(ev)
			ServerManager.HandleEvent(ev)

			If HasGui Then UserListForm.HandleEvent(ev)

			Project.HandleEvent(ev)

			' This structure is required to sort event multicast
			' use this somewhere if needed
			HandleEventLast(ev)
			TakeTime(Ticks, type & " HandleLastEvent")
		Finally
			If HasGui Then Menus.Lock.Deactivate()
		End Try
	End Function

	Public Sub FireDDECommand(ByVal broadcast As Boolean, ByVal cmd As String, Optional ByVal instanceID As Integer = 0, Optional ByVal fileName As String = "", Optional ByVal structureID As String = "", Optional ByVal nodeID As Integer = 0, Optional ByVal itemGUID As GuidString = Nothing)
		Dim DDECmd As String = "norm:"
		DDECmd &= "cmd=" & cmd & ";"
		If instanceID <> 0 Then DDECmd &= "inst=" & instanceID & ";"
		If fileName <> "" Then DDECmd &= "file=" & fileName & ";"
		If structureID <> "" Then DDECmd &= "struct=" & structureID & ";"
		If nodeID <> 0 Then DDECmd &= "node=" & nodeID & ";"
		If itemGUID IsNot Nothing Then DDECmd &= "item=" & itemGUID.ToString("B") & ";"
	End Sub

	Public Sub FireResetCutNodes(ByVal cutNodeIDs As NodeIdList)
		RaiseEvent ResetCutNodes(cutNodeIDs)
	End Sub

	Public Sub FireUpdateCutNodes()
		RaiseEvent UpdateCutNodes()
	End Sub

	Public Sub AddMRUItemInternal(ByVal poi As ProjectManager.ProjectOpenInfo, Optional ByVal name As String = Nothing, Optional ByVal remove As Boolean = False)

		MRUManager.AddToMRU(poi, name, remove)
		Form.RefreshMRU()

	End Sub

	Public Sub DoOpenMRU(ByVal i As Short)
		Dim entry As MRUManager.MruEntry = MRUManager.GetList()(i - 1)
		Form.Refresh()
		OpenProject(entry.Soi)
	End Sub

	Public Sub DoExtractEmailAttachments()
		Dim mgr As New apps.AppOutlook
		mgr.ExtractEmailAttachments(Me, db)
	End Sub

	Public Sub DoHideAttachBox()
		HidingAttachBox = True
		If AttachForm IsNot Nothing AndAlso AttachForm IsNot Nothing AndAlso AttachForm.Visible Then AttachForm.Visible = False
	End Sub

	''' <summary>
	'''   Show the attach box and set its target
	''' </summary>
	''' <param name="di">The DocInfo to set as target, if this parameter is nothing, the current doc is loaded</param>
	''' <param name="filter">The filter to apply to the node list</param>
	''' <param name="deleteFileOnClose">Sets Recent Doc to delete </param>
	''' <param name="showInTree">Forces the attach box to show in tree, not in list, </param>
	''' <param name="isMove">Move instead of Copy</param>
	Public Sub DoShowAttachBox(ByVal di As DocInfoManager, ByVal filter As String, ByVal deleteFileOnClose As Boolean, ByVal showInTree As Boolean, ByVal isMove As Boolean)
		If Not UserAccess.AddReference Then Return

		If isMove And Not (Control.ModifierKeys And Keys.Shift) = 0 Then isMove = False

		HidingAttachBox = False
		If Not db.ConnectionOpen Then Return
		If di IsNot Nothing Then
			If di.ProviderID = ProviderEnum.Unknown Then GoTo SkipProviderTest
			If di.DocType = DocTypeEnum.AppBar Then Return
		End If

SkipProviderTest:
		Dim forceInit As Boolean
		If AttachForm Is Nothing Then
			AttachForm = New AttachForm()

			AttachForm.HandleEvent(New controls.NfEvent(controls.NfEvent.EventTypeEnum.StartApp, Me, Nothing, Nothing))
			AttachForm.HandleEvent(New controls.NfEvent(controls.NfEvent.EventTypeEnum.StartDB, Me, Nothing, Nothing))
			forceInit = True
		End If

		AttachForm.AttachControl.SetFilter(filter)

		' If the attach form cannot make it's Visible property true
		' because this function hides it we have to pretend that we
		' are visible.

		If HidingAttachBox Then Return
		If Not AttachForm.Visible Then
			AttachForm.Show()
		End If

		' This is also needed here because the user may have opened
		' and closed docs in the meantime.
		If HidingAttachBox Then
			AttachForm.Hide()
			Return
		Else
			If forceInit Then
				AttachForm.InitForm()
				AttachForm.AttachControl.RefreshCurrentDoc()
			Else
				AttachForm.RefreshTree()
			End If
		End If

		' If the AttachForm is already open, this must be done explicitly
		AttachForm.StructureControl.PerformCheckedNodeListCleanup()
		AttachForm.RefreshNodeList()

		If di Is Nothing Then
			' If no docInfo is passed
			di = New DocInfoManager(Me)
		Else
			' If we have been given a DocInfo, its DocInfoGuid should already be
			' set. We clone it and set it as current, no matter if it's in the
			' Recent DocsList or not.
			Dim sdi As DocInfoManager = CType(di.createClone(False), DocInfoManager)
			sdi.TargetType = TargetTypeEnum.None
			sdi.Target = ""
			DocOperations.DocListManager.AddToRecentDocs(sdi, deleteFileOnClose)
			DocOperations.DocListManager.AttachUiManager.CurrentDoc = sdi
		End If

		AttachForm.SetTarget(di, deleteFileOnClose, isMove)

		If HidingAttachBox Then
			AttachForm.Hide()
		Else
			AttachForm.Activate()
			Util.bringToFront(AttachForm.Handle)
		End If
	End Sub

	' Activate the given window on the user's desktop
	Public Sub Activate()
		If Not Form.Focused Then
			Form.Activate()
			Util.bringToFront(Form.Handle)
		End If
	End Sub

	Public Sub FireUiCommandCompleted(ByVal context As UIContextEnum, Optional ByVal isUndo As Boolean = False)
		RaiseEvent UiCommandCompleted(isUndo, context)
	End Sub

	''' <summary>
	'''	 This event should be fired right before the commmand is actually executed,
	'''	 so the forms or the treeview must not be changed by this procedure!
	''' </summary>
	''' <param name="context">What the user wants to do</param>
	Public Sub FireUiCommandInitialize(ByVal context As UIContextEnum)
		RaiseEvent UiCommandInitialize(context)
	End Sub

	''' <summary>
	'''	 Alert the user when an asynchronous event changes the record the user had opened for edit
	''' </summary>
	''' <remarks>
	'''	 Due to lack of better things to do, just uses a MsgBox synchronously.
	''' </remarks>
	Public Sub AlertUserRecordResynced()
		Form.MsgBox2(Languages.GetString("MsgRecordChangedExt"), MsgBoxStyle.Exclamation, Languages.GetString("MsgRecordChangedExtTitle"))
	End Sub

	' Shows a message box when a record is resynced
	Private Sub DB_RecordResynced(ByVal rec As db.StructureRecord) Handles db.RecordResynced
		AlertUserRecordResynced()
	End Sub

	''' <summary>
	'''	 Alert the user when the record the user wants to edit cannot be locked
	''' </summary>
	''' <remarks>
	'''	 Due to lack of better things to do, just uses a MsgBox synchronously.
	''' </remarks>
	Public Sub AlertUserRecordNotLockable(ByVal lockEx As Exception)
		Dim Ado As ADODBException = TryCast(lockEx.InnerException, ADODBException)
		If Ado IsNot Nothing AndAlso Ado.IsDisplayRecommended AndAlso Ado.InnerException IsNot Nothing Then
			Form.MsgBox2(Ado.InnerException.Message, MsgBoxStyle.Exclamation, Languages.GetString("MsgRecordLockFailedTitle"))
		Else
			Form.MsgBox2(Languages.GetString("MsgRecordLockFailed"), MsgBoxStyle.Exclamation, Languages.GetString("MsgRecordLockFailedTitle"))
		End If
	End Sub

	' Shows a message box when a record is not lockable
	Private Sub DB_RecordNotLockable(ByVal rec As db.StructureRecord, ByVal lockEx As Exception) Handles db.RecordNotLockable
		AlertUserRecordNotLockable(lockEx)
	End Sub

	' Names the newest action in the undo tools, also for an edit of a record that no command completes
	Private Sub DB_ActionPerformed(ByVal trans As db.Transaction, ByVal undoObj As db.UndoListObject) Handles db.ActionPerformed
		If HasGui Then Form.AdaptUndoUI()
	End Sub

	Public Shared Sub DoShowHelp(ByVal frm As Form, ByVal activeCommandKey As String)
		Dim HelpFile As String
		Dim HelpContext As String

		If activeCommandKey <> "" Then
			Try
				HelpContext = AppMain.HelpContextMapping.GetString(activeCommandKey)
			Catch
			End Try
		End If

		If Not Options Is Nothing Then
			HelpFile = Options.GlobalHelpFileName
		End If

		If HelpFile Is Nothing Then HelpFile = "NormMgr4_" & GetInstalledUiCultureName.Substring(0, 2) & ".chm"

		' Mono's Help.ShowHelp does nothing: the help file beside the program opens through the
		' shell, at its start (HelpContext, the topic, needs HTML Help).
		If ShellExecute(0, "open", ConcatPaths(AppServices.GetAppFolder, HelpFile), Nothing, Nothing, 10) <= 32 Then
			AppServices.MsgBox2(frm, Languages.GetString("frmExport_FileNotFound"), MsgBoxStyle.Exclamation, HelpFile)
		End If
	End Sub

	Public Sub DoCheckForUpdate()
		Dim strCmd As String = "open"
		Dim strFile As String = "http://elvobex.example/manager/update/checkversion.php?version=" & ManagerServices.FormatVersion(ManagerServices.GetOwnInstalledVersion) & "&langid=" & Hex(Integer.Parse(Options.LangID, Globalization.NumberStyles.HexNumber) And &H3FF)
		Dim strParams As String = Nothing
		Dim strDir As String = Nothing

		ShellExecute(Form.Handle.ToInt32, strCmd, strFile, strParams, strDir, 10)
	End Sub

	Public Sub DoShowProgInfo()
		Dim info As New SplashScreen(Me)
		info.ShowButtons = True

		AppServices.ShowModalDialog(Form, info)
	End Sub

	Public Sub DoShowPropertiesForm()
		Dim info As New OptionsForm(Me)

		AppServices.ShowModalDialog(Form, info)
	End Sub

	Public Sub DoQuit()
		Form.Close()
	End Sub

	<NonGuiThread()> _
	Public Sub NotifyMultithreadTimeout()
	End Sub

	Protected Sub ActiveStructureControl_CurrentNodeChanged(ByVal sender As Object, ByVal ParentID As Integer, ByVal NodeID As Integer, ByVal forceRefresh As Boolean) Handles ActiveStructureControl.CurrentNodeChanged
		If Not FullStructureUiPresent Then Return

		CurrentRecordManager.FireCurrentNodeChanged(ParentID, NodeID, forceRefresh)

	End Sub

	Protected Sub ActiveStructureControl_PleasePersistData(ByVal sender As Object) Handles ActiveStructureControl.PleasePersistData
		DoPersistData()
	End Sub

	''' <summary>
	'''	 Persist the data of the current record
	''' </summary>
	Public Sub DoPersistData()
		CurrentRecordManager.PersistData()
	End Sub

	Public Sub DoInstallPlugouts()
		PluginDeployerMain.DoDeploymentUi(Form, False)
	End Sub

	''' <summary>
	'''	 Go to StructureId and NodeId and select the first list entry
	''' </summary>
	Public Sub PerformInternalOpenHyperlink(ByVal hi As HyperlinkInfo)
		Try
			If hi.StructureID <> "" AndAlso String.Compare(hi.StructureID, db.GetProjectID, True) <> 0 Then
				Throw New ProgrammingError("InternalOpenHyperlink: The structure ID does not match the current structure's ID")
			End If

			If db.TreeModel.CheckNodeExists(hi.NodeID, hi.ItemGUID) Then
				Dim tree As controls.StructureControl = ActiveStructureControl
				Dim parentID As Integer = db.TreeModel.GetStructureAncestor(hi.NodeID)

				Try
					Form.DisableNavigationHistory(True)
					tree.SelectNode(CType(parentID, String), False, True, Nothing)
				Finally
					Form.DisableNavigationHistory(False)
				End Try

				tree = Nothing
				Dim sibList As controls.SiblingListControl = Form.ListTabControl.SiblingListControl
				sibList.SelectById(hi.NodeID, Nothing, 0)
				sibList = Nothing
			Else
				Form.MsgBox2(Languages.GetString2("ErrInboundHyperlink", True, False), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, Languages.GetString2("ErrInboundHyperlinkTitle", False, False))
			End If
		Catch e As Exception
			StructureOperations.HandleDBException(e, Me)
		End Try
	End Sub

	Public Function AppTitle() As String
		Return GetMainCaption(Me, True)
	End Function

	Private Function IsBackup(ByVal structFile As String) As Boolean
		If structFile Is Nothing Then Return False
		Dim dirname As String = Path.GetDirectoryName(structFile)
		If dirname.Equals(SpecialDirectories.Temp) Or dirname.Equals(Options.BackupFolder) Then Return True
		Return False
	End Function

	Public Function ReadyForComCommand() As Boolean
		Return FullStructureUiPresent And Not Menus.Lock.Active
	End Function

	' Displays the runtime application styling editor dialog
	' for applying styles to the application.
	Public Sub DoAppStyling()
		If AppMain.UsingAppStyling Then
			Dim appStyle As New Infragistics.Win.AppStyling.Runtime.AppStylistRuntime
			appStyle.ShowRuntimeApplicationStylingEditor(Form, "Elvobex Manager Visual Styles")
		End If
	End Sub

	''' <summary>
	'''	 Show a Dialog for setting the database password
	''' </summary>
	''' <remarks>
	'''	 Calls PasswordForm.DoDialog if the structure may be changed by the user.
	''' </remarks>
	Public Sub DoSetPassword()
		If Not IsProjectLoaded() Then Return
		If UserAccess.ReadOnly Then Return
		If db.Properties.FeatureLicense And Not CurrentPoi.Privileged Then Return
		PasswordForm.DoDialog(Me, CurrentPoi.Privileged)
	End Sub

	''' <summary>
	''' Ensures that the current user is authenticated for the document database.
	''' May display a login window.
	'''
	''' </summary>
	''' <param name="bPrivileged">
	'''	 If true, asks for the password needed when opening for write.
	'''	Otherwise asks for the password needed to open read-only.
	''' </param>
	''' <returns> False if the password dialog is canceled, true if the user is allowed to operate on the document layer. </returns>
	Public Function CheckPassword(ByVal bPrivileged As Boolean) As Boolean
		Dim PasswordDigest As String = db.Properties.Password
		If String.IsNullOrEmpty(PasswordDigest) Then Return True

		Dim txt As String
		If bPrivileged Then
			txt = Languages.GetString("PasswordRW")	' Password for Editing
		Else
			txt = Languages.GetString("PasswordRO")	' Password for Reading
		End If

		' Windows Dialog is modal...
		Dim response As String
		Do
			AppServices.showingGlobalModalWindowSwitch.Activate()
			Try
				response = InputBox(txt, Languages.GetString("LoadStatusTitle"))
			Finally
				AppServices.showingGlobalModalWindowSwitch.Deactivate()
			End Try

			If String.IsNullOrEmpty(response) Then
				Return False	' Canceled
			End If

			If LicensingHelper.GetStringDigest(response, 31, 1) = CType(PasswordDigest, Double) Then Exit Do
		Loop

		Return True
	End Function

	Public Sub EnsureListVisible1()
		If Not Form.ShowList Then DoShowList(False)
	End Sub

	Public Sub DoShowList(ByVal toggle As Boolean)

		If Not IsProjectLoaded() Then Return
		If Not toggle Then
			ProjectOpts.ShowListView = True
		Else
			ProjectOpts.ShowListView = Not ProjectOpts.ShowListView
		End If

		If Not ProjectOpts.ShowListView Then DoPersistData()
		Form.ShowList = ProjectOpts.ShowListView

	End Sub

	Public Function GetCategoryIcon(ByVal CategoryIcon As ImageUnion, Optional ByRef categoryText As String = Nothing) As IconStruct
		If CategoryIcon Is Nothing Then Return Nothing

		If CategoryIcon.DataType = ImageUnion.TypeSelector.Unknown Then Return Nothing

		If CategoryIcon.DataType = ImageUnion.TypeSelector.ManagerDefined Then

			Return New IconStruct(CategoryIcon.Image)

		ElseIf CategoryIcon.DataType = ImageUnion.TypeSelector.Builtin Then

			Dim iconId As Short = CategoryIcon.ImageId
			If iconId < 1 Then Return Nothing

			Dim category As CategoriesClass.Category
			If BuiltinCategories.ById.Length > iconId Then
				category = BuiltinCategories.ById(iconId)
				If category IsNot Nothing Then
					categoryText = category.DisplayName
					Return category.Icon
				End If
			End If
			categoryText = Languages.GetString("Unknown")

		ElseIf CategoryIcon.DataType = ImageUnion.TypeSelector.UserDefined Then
			Dim category As CategoriesClass.Category
			categoryText = CategoryIcon.ImageName
			If Categories.ByKey.ContainsKey(CategoryIcon.ImageName) Then
				category = Categories.ByKey(CategoryIcon.ImageName)
				If category IsNot Nothing Then
					Return category.Icon
				End If
			End If

		End If
	End Function

	Public Sub DoCategoriesOptions()
		If Form.MsgBox2(Languages.GetString("DlgCategoriesOptions"), MsgBoxStyle.OkCancel + MsgBoxStyle.Information, Languages.GetString("DlgCategoriesOptionsTitle")) = MsgBoxResult.Ok Then
			DoShowPropertiesForm()
		End If
	End Sub
End Class
