Option Compare Text
Imports elvobex.manager.wdg
Imports elvobex.manager.forms
Imports elvobex.lib.ex
Imports elvobex.manager.gui
Friend Class HubClass
	''' <summary>
	''' Referenzen auf alle erzeugten Instanzen
	''' MainManager der einzelnen Fenster
	''' </summary>
	''' <remarks></remarks>
	Protected MainManagers As New List(Of MainManager)
	Public ComObject As COM.NormApp
	Public HoverButton As New HoverButton
	Public Policies as PoliciesClass


	''' <summary>
	''' Aktives Fenster mit Fokus
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property ActiveMainManager() As MainManager
		Get
			Try
				' The list is kept in activation order, so the last entry is the active window; an
				' empty list raises and yields Nothing.
				Return MainManagers(MainManagers.Count - 1)
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
		Set(ByVal value As MainManager)
			If value Is Nothing Then Return
			If Not MainManagers.Contains(value) Then Return
			' Re-activating the active window would send a needless change notification.
			If ActiveMainManager Is value Then Return

			' Moving the manager to the end makes it the active one without changing the order of
			' the others.
			MainManagers.Remove(value)
			MainManagers.Add(value)

			StructureChangeNotify()
		End Set
	End Property

	Protected nextWindow As MainManager

	Public Sub SetTopWindow(ByVal mm As MainManager)
		nextWindow = mm
	End Sub

	Public ReadOnly Property ActiveStructure() As MainManager
		Get
			' Searches from the most recently active window, so the newest window with an opened
			' structure wins; one still opening (StartDB not finished) is not handed out.
			For i as integer = MainManagers.Count-1 to 0 step -1
				If MainManagers(i).FullStructureUiPresent Then Return MainManagers(i)
			Next
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property ProjectNames() As Dictionary(Of Integer, String)
		Get
			If MainManagers.Count <= 0 Then Return Nothing

			Dim mngr As MainManager
			Dim coll As New Dictionary(Of Integer, String)
			For i As Integer = MainManagers.Count - 1 To 0 Step -1
				mngr = MainManagers.Item(i)
				' Keys are list positions for the default indexer; they shift whenever a window is
				' activated or removed.
				If mngr.IsProjectLoaded Then coll.Add(i, mngr.GetTitle(True))
			Next
			Return coll
		End Get
	End Property

	Public Sub AddMRUItem(ByVal poi as ProjectManager.projectopeninfo,optional name As String = Nothing, Optional remove As Boolean = False)
		For Each MainMgr As MainManager In MainManagers
			MainMgr.AddMRUItemInternal(poi, name, remove)
		Next
	End Sub


	''' <summary>
	''' Retrieve the MainManager using a index
	''' </summary>
	''' <param name="index">Position in the main manager list</param>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public ReadOnly Property MainManager(ByVal index As Integer) As MainManager
		Get
			If MainManagers.Count > 0 Then
				Try : Return MainManagers(index)
				Catch ex As Exception : Return Nothing : End Try
			Else : Return Nothing : End If
		End Get
	End Property


	''' <summary>
	''' Neuen Namespace/Projekt im neuen Fenster aufmachen
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function StartNewWindow(Optional ByVal commandLine as string() = nothing) As MainManager
		Dim mm As New MainManager
		Dim nParams As new NormParams()
		Dim form As MainForm

		'Abfragen ob verschiedene Parameter übergeben wurden
		nParams.ParseCommandLine(commandLine)

		' A DDE start returns whatever the DDE server gives back and adds no window here; a
		' startup file goes to the active window only if one exists, otherwise a new window is
		' created.
		If Not String.IsNullOrEmpty(nParams.StartupDdeCommand) Then
			'Starten via DDE. Bedeutet mehrere Programme mit unterschiedlichen Projekten offen.
			mm = AppMain.DdeServer.ProcessDdeCommand(nParams.StartupDdeCommand)
			Return mm
		ElseIf Not String.IsNullOrEmpty(nParams.StartupFile) AndAlso Not Me.ActiveMainManager Is Nothing Then
			'Starten weil beim Starten des Programm eine Datei mitgegeben wurde
			Return Me.ActiveMainManager.OpenStructureFile(nParams.StartupFile, False, False, False, Nothing, True)

		End If

		'Neues Fenster setzen, und den Hauptmanager zur Liste zufügen
		MainManagers.Add(mm)
		' The manager must be in the list first, because the setter ignores managers it does not
		' contain.
		ActiveMainManager = mm
		mm.Params = nParams

		If Not mm.PreStart() Then
			'Exception ist bereits aufgetreten, und Fehlermeldung ist ausgegeben worden.
			MainManagers.Remove(mm)
			Return Nothing
		End If

		'Laden
		form = New MainForm(mm)
		form.Show()

		' Before the first Idle, startup is finished by StartAfterMessageLoop, so waiting here
		' would never end.
		While (Not mm.StartupComplete) AndAlso ThreadMessageLoopStarted
			Application.DoEvents()
		End While

		Return mm

	End Function

	''' <summary>
	''' Retrieve a instances of MainManagers with a project which is loaded
	''' </summary>
	''' <returns>Projectmanager which has the Poi given or Nothing</returns>
	''' <remarks></remarks>
	Public Function GetInstance(ByVal poi As ProjectManager.ProjectOpenInfo) As MainManager
		For Each msgr As MainManager In MainManagers
			If msgr.IsLoaded(poi) Then Return msgr
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Retrieve a instances of MainManagers without a project loaded
	''' </summary>
	''' <returns>Projectmanager which has no project loaded or a new MainManager</returns>
	''' <remarks></remarks>
	Public Function GetBlankInstance() As MainManager
		For Each msgr As MainManager In MainManagers
			If Not msgr.IsProjectLoaded Then Return msgr
		Next

		Return StartNewWindow()
	End Function

	''' <summary>
	''' Retrieve a instances of MainManagers without a project loaded
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function LoadOrActivate(ByVal poi As ProjectManager.ProjectOpenInfo) As MainManager
		Dim mngr As MainManager = GetInstance(poi)
		If mngr Is Nothing Then
			' A window without a project is reused before a new one is created.
			mngr = GetBlankInstance()

			If Not mngr Is Nothing Then
				mngr.OpenProject(poi, Nothing)

				' Returns Nothing when opening did not leave the database connection open.
				If Not mngr.db.ConnectionOpen Then Return Nothing
			Else
				Return Nothing
			End If
		End If

		mngr.Activate()
		Return mngr
	End Function

	''' <summary>
	''' Wird als Event vom MainManager aufgerufen, wenn sich das Fenster schliesst
	''' </summary>
	''' <remarks></remarks>
	Public Sub RemoveMainManager(ByVal mm As MainManager)
		' Managers from CreateInvisibleProject have no GUI and are never added to the list, so
		' they are skipped.
		If Not mm.HasGui Then Return
		' Keeps Idle from activating a window that is closing.
		If mm Is nextWindow Then nextWindow = Nothing

		MainManagers.Remove(mm)

		mm.Cleanup()
	End Sub

	Public Function IsMainManagerLeft() As Boolean
		Return MainManagers.Count > 0
	End Function

	Public Sub OnStructureClosed(ByVal mm As MainManager)
		If mm.HasGui Then StructureChangeNotify()
	End Sub
	Public Sub OnStructureOpened(ByVal mm As MainManager)
		If mm.HasGui Then StructureChangeNotify()
	End Sub
	Protected Sub StructureChangeNotify()
		ComObject.FireCurrentStructureChangedAsync(ActiveStructure)
		HoverButton.SetState()
	End Sub

	''' <summary>
	''' Startet die Anwendung neu (und lädt den letzten Space)
	''' </summary>
	''' <remarks></remarks>
	Public Sub RestartApp()
		Dim lastPoi As ProjectManager.ProjectOpenInfo
		Dim lastMainManager As MainManager = Me.ActiveMainManager

		' The new window is started first, so one window stays open while the others close.
		Dim newMainManager As MainManager = StartNewWindow()

		If (lastMainManager IsNot Nothing AndAlso lastMainManager.IsProjectLoaded) Then
			' The project is read now, before its window is closed.
			lastPoi = lastMainManager.CurrentPoi
		End If

		' Closes every window except the new one, oldest first. The loop stops as soon as an
		' attempt does not shrink the list; entries without a form are removed directly, and
		' errors are swallowed.
		While (MainManagers.Count > 1)
			Dim countBefore As Integer = MainManagers.Count
			Try
				If MainManagers(0) IsNot newMainManager Then
					If MainManagers(0).Form Is Nothing Then MainManagers.RemoveAt(0) Else MainManagers(0).Form.Close()
				Else
					If MainManagers(MainManagers.Count - 1).Form Is Nothing Then MainManagers.RemoveAt(MainManagers.Count - 1) Else MainManagers(MainManagers.Count - 1).Form.Close()
				End If
			Catch ex As Exception
			End Try
			If MainManagers.Count >= countBefore Then Exit While
		End While

		' The last project opens in the blank new window, through GetBlankInstance.
		If lastPoi IsNot Nothing Then AppMain.Hub.LoadOrActivate(lastPoi)
	End Sub

	''' <summary>
	''' Instanziert ein project, welches für uns kein GUI hat.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CreateInvisibleProject(Optional ByVal lendGui As MainForm = Nothing) As Project
		Dim mm As MainManager = New MainManager
		mm.Params = New NormParams
		Dim proj As Project = mm.Project

		' This manager is never added to the list, so it takes no part in activation, clipboard or
		' project lookups.
		If Not mm.PreStart() Then
			Return Nothing
		End If

		proj.LendGui(lendGui)
		mm.Start(False)

		If Not lendGui Is Nothing Then
			mm.db.SetAppWindow(lendGui, False)
			mm.db.SetProgressUI(lendGui.ProgressUI)
		End If

		Return proj
	End Function


	''' <summary>
	''' Facht ein neues Fenster, in dem das 'Teilprojekt' dargestellt wird.
	''' </summary>
	''' <param name="proj"></param>
	''' <remarks></remarks>
	Public Sub ShowProject(ByVal proj As Project, ByVal mm As MainManager)
		' The connection state is read before the project switches to its own GUI; StartDB runs
		' only if it was already open.
		Dim dblOpen As Boolean = proj.Db.ActiveConnection.ConnectionOpen
		MainManagers.Add(mm)
		Me.ActiveMainManager() = mm
		proj.UseYourOwnGuiNowLikeABigBoy()
		mm.PrepareSecondStart()
		Dim formular As New MainForm(mm)
		formular.Show()

		If dblOpen Then mm.StartDB()

		' Unlike StartNewWindow, this waits without checking whether the message loop has started.
		While Not mm.StartupComplete
			' Nur charmant sein
			Application.DoEvents()
		End While
	End Sub

	Public Function GetClipboardOwner() As MainManager
		If MainManagers.Count = 0 Then Return Nothing
		Dim i As Integer

		While i < MainManagers.Count
			Dim mm As MainManager = MainManagers(i)

			' Managers are checked oldest first; the first one whose internal node format is on
			' the system clipboard owns it.
			If Not mm Is Nothing AndAlso Not mm.Clipboard Is Nothing AndAlso Not mm.Clipboard.InternalNodesFormat Is Nothing AndAlso
			   Clipboard.ContainsData(mm.Clipboard.InternalNodesFormat) Then Return mm
			i += 1
		End While

		Return Nothing
	End Function

	Protected myActiveDragSource As MainManager

	Public Sub SetActiveDragSource(ByVal mm As MainManager)
		' Stays as set until it is set again; Nothing means the drag came from outside the
		' application.
		myActiveDragSource = mm
	End Sub

	''' <summary>
	''' Quelle des aktuellen Drag&Drop's.
	''' Kann Nothing sein, falls der Vorgang von Outlook
	''' oder von Dateiexplorer ausgelöst wurde
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ActiveDragSource() As MainManager
		Get
			Return myActiveDragSource
		End Get
	End Property

	Protected myThreadMessageLoopStarted As Boolean

	Public ReadOnly Property ThreadMessageLoopStarted() As Boolean
		Get
			Return myThreadMessageLoopStarted
		End Get
	End Property

	Public Sub Idle(ByVal sender As Object, ByVal e As EventArgs)
		' Mono raises Idle on every thread with a message loop (the progress window's too).
		If Threading.Thread.CurrentThread IsNot idleThread Then Return
		' Mono raises Idle in the loops of modal windows too (the licence assistant, a message box
		' while the first window is made): startup goes on once the active window is shown.
		If Not myThreadMessageLoopStarted AndAlso (ActiveMainManager Is Nothing OrElse ActiveMainManager.Form Is Nothing OrElse Not ActiveMainManager.Form.Visible) Then Return
		Try
			If Not myThreadMessageLoopStarted Then
				' The first Idle marks the message loop as running and finishes startup of the
				' active window; errors are swallowed.
				myThreadMessageLoopStarted = True

				Dim mm As MainManager = ActiveMainManager
				If mm Is Nothing Then Throw New ProgrammingError("Hub.Idle: No MainManager instance for initialization")
				mm.StartAfterMessageLoop()
			End If

			If Not nextWindow Is Nothing Then
				' A requested window becomes active only if its form really has focus; the request
				' is dropped either way.
				If nextWindow.Project.Gui Is Form.ActiveForm Then ActiveMainManager() = nextWindow
				nextWindow = Nothing
			End If
		Catch ex As Exception
		End Try
	End Sub

	Protected ReadOnly idleThread As Threading.Thread = Threading.Thread.CurrentThread

	Public Sub New()
		' Idle runs on every idle pass of the application thread for the lifetime of the hub.
		AddHandler Application.Idle, AddressOf Me.Idle
	End Sub
End Class
