Option Compare Text
Imports elvobex.lib
Imports elvobex.lib.Util
Imports elvobex.manager.lib
Imports elvobex.manager.db
Imports Infragistics.Win.UltraWinToolbars
Imports LanguageMgr = elvobex.manager.languages.Languages
Partial Class MainForm
	Inherits System.Windows.Forms.Form

#Region " Back image initialization "
	Public WithEvents ToolBars As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
	Friend WithEvents StatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
	Friend WithEvents InboxControlStyler As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
	Friend WithEvents pnMain As System.Windows.Forms.Panel
	Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
	Friend WithEvents ExplorerTabControl As elvobex.manager.controls.ExplorerTabControl
	Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
	Friend WithEvents _MainForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _MainForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _MainForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _MainForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents pnBackground As System.Windows.Forms.Panel
  ' Namen fuer Toolbars
  Public Shared TreeBarKey As String = "TreeBar"
  Public Shared SiblingListBarKey As String = "SiblingListBar"
  Public Shared InboxBarKey As String = "InboxBar"
  Public Shared ExplorerBarKey As String = "FolderExplorerBar"
  Public Shared ExtMruBarKey As String = "ExtMruBar"
  Public Shared IntMruBarKey As String = "IntMruBar"
  Public Shared MultilinkBarKey As String = "MultilinkBar"
  Public Shared ManageDocBarKey As String = "ManageDocBar"
  Public Shared DetailDocBarKey As String = "DetailDocBar"
  Public Shared DetailNoDocBarKey As String = "DetailNoDocBar"
  Public Shared SearchListBarKey As String = "SearchListBar"
  Public Shared MainBarKey As String = "MainBar"
  Public Shared MenuBarKey As String = "MenuBar"
  Public Shared ReadOnly ActiveTabColor As System.Drawing.Color
  Public Shared ReadOnly FocusedTabColor As System.Drawing.Color

#End Region

	Friend WithEvents Manager As MainManager
	Friend WithEvents db As elvobex.manager.db.DbMain
	Protected Friend WithEvents AttachUi As AttachUiManager
	Friend WithEvents ListTabControl As controls.ListTabControl
	Friend WithEvents DetailControl As controls.DetailControlClass
	Friend WithEvents ModalityManager As ModalityManagerClass
	''' <summary>
	''' The same object is handed out as ProgressUI and passed to the ProgressIndicatorForm made in
	''' StartProgressUIThread.
	''' </summary>
	Private ProgressMonitor As New elvobex.lib.ProgressMonitor

	Public ReadOnly Property ProgressUI As elvobex.lib.IProgressUI
		Get
			Return ProgressMonitor
		End Get
	End Property

	''' <summary>
	''' Disables nest as a counter. Two DisableNavigationHistory(True) calls and one
	''' DisableNavigationHistory(False) leave the count at 1, so the history is still off. Each True
	''' must be matched by a False, or RecordUIState stays silent.
	''' </summary>
	Public ReadOnly Property NavigationHistoryDisabled() As Boolean
		Get
			Return myDisableNavigationHistoryCount > 0
		End Get
	End Property

	Public Sub DisableNavigationHistory(ByVal disable As Boolean)
		If disable Then
			myDisableNavigationHistoryCount += 1
		Else
			myDisableNavigationHistoryCount -= 1
		End If
	End Sub

	''' <summary>
	''' Sets mm.Form before anything else runs on the manager, so code that reads it later
	''' (Heartbeat's watchers use mm.Form as their SynchronizingObject) gets this window. Me.New()
	''' has already run InitializeComponent and built the panes. Manager is still Nothing during
	''' that protected constructor, so that constructor must not use it.
	''' </summary>
	Public Sub New(ByVal mm As MainManager)
		Me.New()
		mm.Form = Me
		Me.Manager = mm
	End Sub

	''' <summary>
	''' The thread only waits for Shown (ProgressUIMayStart) and then invokes onto this window's
	''' thread to make ProgressForm. After that it ends.
	''' </summary>
	Public Sub StartProgressUi()
		ProgressUIThread = New Threading.Thread(AddressOf StartProgressUIThread)
		ProgressUIThread.Name = "ProgressUI"
		ProgressUIThread.Start()
	End Sub

	''' <summary>
	''' Reached through ProgressForm.Invoke at FinishApp, so it runs on the thread that owns
	''' ProgressForm. ExitThread is called only if that is ProgressUIThread. AppRunning is cleared
	''' last: while it is still True, the FinishApp handler rethrows a failed Invoke.
	''' </summary>
	<NonGuiThreadAttribute()> _
Public Sub EndProgressUIThread()
		ProgressForm.Close()
		If Threading.Thread.CurrentThread Is ProgressUIThread Then Application.ExitThread()
		If Me.Manager IsNot Nothing Then Manager.AppRunning = False
	End Sub

	''' <summary>
	''' Only the outer bounds are applied here. The splitter percentages wait for StartDB. The list
	''' and detail controls are built in code and fill the two panels of SplitContainer2.
	''' </summary>
	Protected Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		If OriginalParams.SuppressAppStyles Then
			ToolBars.Ribbon.Visible = False
			ToolBars.Style = ToolbarStyle.OfficeXP
		End If
		AllContainingPanel = pnMain
		SetFormBoundsFromOptions(True, False)
		ListTabControl = New controls.ListTabControl
		DetailControl = New controls.DetailControlClass

		ListTabControl.Dock = DockStyle.Fill
		ListTabControl.Location = New System.Drawing.Point(0, 0)
		ListTabControl.Name = "ListTabControl"
		ListTabControl.Size = New System.Drawing.Size(448, 192)
		ListTabControl.TabIndex = 0
		DetailControl.Dock = DockStyle.Fill
		DetailControl.Location = New System.Drawing.Point(0, 0)
		DetailControl.Name = "DetailControl"
		DetailControl.Record = Nothing
		DetailControl.Size = New System.Drawing.Size(448, 200)
		DetailControl.TabIndex = 0
		DetailControl.TargetTypeField = 0
		SplitContainer2.Panel1.Controls.Add(ListTabControl)
		SplitContainer2.Panel2.Controls.Add(DetailControl)
	End Sub

	Private myShowList As Boolean = True
	Private myDetailPaneVisible As Boolean = True
	''' <summary>
	''' Hiding stores the list height in MyListTabPaneHeight and drops Panel2MinSize to 0 so the
	''' splitter can reach the bottom. Showing restores the stored height. DoEvents lets the queued
	''' layout run while DetailControl.IgnoreResize is still set. The Detail tools are switched only
	''' when the detail pane is not covered.
	''' </summary>
	Public Property ShowDetailView() As Boolean
		Get
			Return MyDetailPaneVisible
		End Get
		Set(ByVal value As Boolean)
			If value = MyDetailPaneVisible Then Exit Property
			If Not DetailControl.IsCovered Then Manager.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.Detail, value)
			MyDetailPaneVisible = value

			DetailControl.IgnoreResize = True
			Me.SuspendLayout()
			Try
				If MyDetailPaneVisible Then
					SplitContainer2.SplitterDistance = MyListTabPaneHeight
				Else : MyListTabPaneHeight = SplitContainer2.SplitterDistance
					SplitContainer2.Panel2MinSize = 0
					SplitContainer2.SplitterDistance = SplitContainer2.Height
				End If
				Application.DoEvents()
			Finally
				Me.ResumeLayout()
				DetailControl.IgnoreResize = False
			End Try
		End Set
	End Property

	''' <summary>
	''' Can be Nothing, which SwitchPane and RecordUIState test for.
	''' </summary>
	Public ReadOnly Property ActiveListControl() As controls.ListControl
		Get
			Dim result As controls.ListControl
			result = ListTabControl.GetActiveList
			Return result
		End Get
	End Property

	Friend ReadOnly Property MainManager() As MainManager
		Get
			Return Manager
		End Get
	End Property

	''' <summary>
	''' Fills the tools ID_MRU1 to ID_MRU5 and hides those past the list's end. With 3 entries, 1 to
	''' 3 are shown and 4 and 5 are hidden.
	''' </summary>
	Public Sub RefreshMRU()
		Dim i As Integer
		Dim mru As List(Of MRUManager.MruEntry)
		mru = Manager.MRUManager.GetList

		' File paths under this prefix are shown relative to it. With prefix "C:\Docs" and path
		' "C:\Docs\Proj\x.db", the caption is "Proj\x.db". The length test ensures something
		' remains after the cut.
		Dim careAboutPrefix = Options.WorkingFolder
		If careAboutPrefix = "" Then careAboutPrefix = ConcatPaths(ShellFolders.GetShellFolder(5, False), Options.GlobalDefaultFolder)
		careAboutPrefix = NormalizePath(careAboutPrefix)
		careAboutPrefix = careAboutPrefix.TrimEnd("\"c)
		For i = 1 To 5
			If i >= mru.Count + 1 Then
				ToolBars.Tools("ID_MRU" & i).SharedProps.Visible = False
			Else
				Dim entry = mru(i - 1)
				Dim displayPath As String
				Dim hoverPath As String
				Dim moi = TryCast(entry.Soi, ProjectFileManager.FileOpenInfo)
				If moi IsNot Nothing Then
					displayPath = moi.FilePath
					If displayPath.Length > careAboutPrefix.Length AndAlso displayPath.StartsWith(careAboutPrefix & "\", StringComparison.OrdinalIgnoreCase) Then
						displayPath = displayPath.Remove(0, careAboutPrefix.Length + 1)
					End If
					hoverPath = moi.FilePath
				Else : Dim soi2 = TryCast(entry.Soi, ServerManager.ServerOpenInfo)
					displayPath = LanguageMgr.GetString("MruDb", entry.Name)
					hoverPath = LanguageMgr.GetString("MruServer", soi2.Servername)
				End If
				' The text is cut to 43 characters, then gets "&n " as its access key. A read-only
				' tag wins over the privileged one.
				displayPath = AbbreviateCenter(displayPath, 43)

				displayPath = "&" & i & " " & displayPath
				If entry.Soi.ReadOnlyFlag Then
					displayPath &= " [" & LanguageMgr.GetString(671) & "]"
				ElseIf entry.Soi.Privileged Then
					displayPath &= " [" & LanguageMgr.GetString(971) & "]"
				End If
				With CType(ToolBars.Tools("ID_MRU" & i).SharedProps, Infragistics.Win.UltraWinToolbars.SharedProps)
					.ToolTipTitle = LanguageMgr.GetString("MruTooltipTitle")
					.ToolTipText = hoverPath
					.Visible = True
					.Caption = displayPath
				End With
			End If
		Next
	End Sub

	Private myTreeVisible As Boolean
	''' <summary>
	''' Setting True makes the explorer's structure control active even when the tree is already
	''' visible, because that step comes before the early exit. Hiding keeps the current width in
	''' LastSplitterDistance, removes ExplorerTabControl from pnMain and collapses the splitter to
	''' 0. Showing restores that width.
	''' </summary>
	Public Property TreeVisible() As Boolean
		Get
			TreeVisible = myTreeVisible
		End Get
		Set(ByVal value As Boolean)
			If value Then Me.MainManager.ActiveStructureControl = ExplorerTabControl.StructureControl
			If value = myTreeVisible Then Exit Property
			myTreeVisible = value
			If SplitContainer1.SplitterDistance > 0 Then LastSplitterDistance = SplitContainer1.SplitterDistance
			If myTreeVisible Then
				pnMain.SuspendLayout()
				SplitContainer1.SplitterDistance = LastSplitterDistance
				pnMain.Controls.Add(ExplorerTabControl)
				pnMain.ResumeLayout()
			Else
				pnMain.SuspendLayout()
				pnMain.Controls.Remove(ExplorerTabControl)
				SplitContainer1.SplitterDistance = 0
				pnMain.ResumeLayout()
			End If
		End Set
	End Property

	''' <summary>
	''' EndToolbarsUpdate(True) runs in Finally, so the begun update is always closed.
	''' </summary>
	Public Sub InitToolbars()
		Manager.Menus.BeginToolbarsUpdate()
		Try
		Finally
			Manager.Menus.EndToolbarsUpdate(True)
		End Try
	End Sub

	''' <summary>
	''' Runs before the base raises Shown, which sets ProgressUIMayStart, so the progress window
	''' starts after the window has been placed.
	''' </summary>
	Protected Overrides Sub OnShown(ByVal e As EventArgs)
		OffscreenCheck()
		MyBase.OnShown(e)
	End Sub

	''' <summary>
	''' Starts with a space for appending to the caption. It gives " db/structure" when the
	''' structure is licensed and " db" otherwise.
	''' </summary>
	Protected Function LicenseInfo() As String
		Dim dbMode = Manager.LicensingManager.GetLicenseTypeString(False)
		If Manager.UserAccess.IsLicensedStructure Then
			Dim structureMode = Manager.LicensingManager.GetLicenseTypeString(True)
			Return " " & dbMode & "/" & structureMode
		Else : Return " " & dbMode
		End If
	End Function

	Public Sub SetCaption()
		If Manager.db.ConnectionOpen Then
			Dim dbName As String = Manager.GetTitle(True)
			If Manager.UserAccess.ReadOnly Then dbName &= " (" & LanguageMgr.GetString(671) & ")"
			Me.Text = dbName & " - " & Manager.AppTitle & LicenseInfo()
		Else
			Me.Text = Manager.AppTitle & LicenseInfo()
		End If
		UpdateUserCount()
	End Sub

	''' <summary>
	''' Cuts the caption at its first "[" before appending the count, so repeated calls replace the
	''' tag instead of stacking it. Going from 3 users to 2, "X - App [3 …]" becomes "X - App [2
	''' …]". With one user or none, the tag is dropped. Text is assigned only when it differs.
	''' Failures go to HandleDBException.
	''' </summary>
	Public Sub UpdateUserCount()
		Try
			If Me.Text = "" Then Exit Sub
			Dim tokens() As String = Split(Me.Text, "[")
			Dim nova As String = Trim(tokens(0))
			Dim users As Integer
			If Manager.db.ConnectionOpen Then
				users = db.UserList.GetUserCount
			Else : users = 0
			End If
			If users > 1 Then
				nova &= " [" & users & " " & LanguageMgr.GetString(879) & "]"
			End If
			If nova <> Me.Text Then Me.Text = nova
		Catch e As Exception
			StructureOperations.HandleDBException(e, Manager)
		End Try
	End Sub

	''' <summary>
	''' At StartApp, myTreeVisible is set on the field, so the setter's pane moves and
	''' active-control change don't run. StartDB applies the splitter percentages once the panes
	''' have sizes. It snaps the list height before MyListTabPaneHeight records it for
	''' ShowDetailView. It also gives each structure fresh Back and Forward stacks.
	''' </summary>
	Public Sub HandleEvent(ByVal ev As controls.NfEvent)
		Select Case ev.Type
			Case elvobex.manager.controls.NfEvent.EventTypeEnum.StartApp
				ModalityManager = New ModalityManagerClass(Me)
				ModalityManager.Initialize()
				If Not AppMain.UsingAppStyling Then
					ActiveTabAppearance.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Info)
					ActiveTabAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
					FocusedTabAppearance.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Info)
					FocusedTabAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
				End If
				AttachUi = Manager.DocOperations.DocListManager.AttachUiManager
				Me.Icon = Images.IconElvobex
				SetCaption()
				myTreeVisible = True
				RefreshMRU()
			Case elvobex.manager.controls.NfEvent.EventTypeEnum.StartDB
				TreeVisible = Options.InternalTreeVisible
				Me.db = Manager.db
				SetFormBoundsFromOptions(False, True)
				NavigationHistory1 = New Stack(Of UIStateInfo)
				NavigationHistory2 = New Stack(Of UIStateInfo)
				CurrentUiState = Nothing
				SetNavigationHistoryState()
				AdjustSplitterModulus()
				MyListTabPaneHeight = SplitContainer2.SplitterDistance
				SetCaption()
				ShowList = Manager.ProjectOpts.ShowListView

			Case elvobex.manager.controls.NfEvent.EventTypeEnum.FinishDB
				Options.InternalTreeVisible = TreeVisible
				WriteFormBoundsToOptions()
			' The progress form lives on another message loop, so it is closed through its own
			' Invoke. A failure counts only while the application is still running.
			Case elvobex.manager.controls.NfEvent.EventTypeEnum.FinishApp
				WriteFormBoundsToOptions()
				Try
					ProgressForm.Invoke(New ParameterlessDelegate(AddressOf EndProgressUIThread))
				Catch ee As Exception
					If Manager IsNot Nothing AndAlso Manager.AppRunning Then Throw
				End Try
				ProgressUIThread = Nothing
				System.GC.Collect()
				ModalityManager.Finish()
				ModalityManager = Nothing
		End Select
	End Sub

	''' <summary>
	''' A window whose bounds touch no part of its screen's working area (for example, a position
	''' saved on a monitor no longer present) is moved to the top left of the primary screen's
	''' working area.
	''' </summary>
	Protected Sub OffscreenCheck()
		Dim currentScreen = Screen.FromControl(Me)
		Dim intersection = Rectangle.Intersect(currentScreen.WorkingArea, Me.Bounds)
		If intersection.IsEmpty Then
			Me.Location = Screen.PrimaryScreen.WorkingArea.Location
		End If
	End Sub

	''' <summary>
	''' Sizes are client sizes, matching what WriteFormBoundsToOptions stores. Splitters come from
	''' percentages: a width of 1003 at 25 gives 250.75, which rounds to 251. The Try blocks drop a
	''' distance that SplitterDistance rejects, such as one outside its limits when the window is
	''' too small.
	''' </summary>
	Protected Sub SetFormBoundsFromOptions(ByVal outerBounds As Boolean, ByVal splitterBounds As Boolean)
		If outerBounds Then
			Me.Location = New Point(Options.FormLeft, Options.FormTop)
			Me.ClientSize = New Size(Options.FormWidth, Options.FormHeight)
			If Options.FormMaximized Then
				Me.WindowState = FormWindowState.Maximized
			Else : Me.WindowState = FormWindowState.Normal
			End If
		End If
		If splitterBounds Then
			Try
				SplitContainer1.SplitterDistance = SplitContainer1.ClientRectangle.Width * Options.LeftPaneWidthPercent / 100
			Catch : End Try
			Try
				SplitContainer2.SplitterDistance = SplitContainer2.ClientRectangle.Height * Options.TopPaneHeightPercent / 100
			Catch : End Try
		End If
	End Sub

End Class
