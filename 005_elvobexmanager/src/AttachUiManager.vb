' Keeps the recent-document history, the current document, per-document-type default target types
' and a history of attach targets, and raises events so the UI can refresh after each change.
' HandleEvent wires it to the main manager at app start, creates the target history at DB start
' and writes the defaults back to the options at app finish. Async reloads use a generation
' protocol: RegisterAsyncDataSource hands out a number, IndicateAsyncWaiting makes DocHistory
' return an empty list, and NotifyAsyncDataComplete with the newest number ends the wait and
' reselects the current document. Changing the target type files the current target history under
' the previous document's path and type, then loads the history stored for the current document.
' Shared helpers derive the provider and document type from a path. Option Compare Text makes =
' and <> string comparisons in this file ignore case.
Option Compare Text
Option Explicit On

Imports System.Diagnostics
Imports elvobex.lib
Imports elvobex.manager.apps
Imports System.IO
Imports System.Threading

Friend Class AttachUiManager
	' where attachment is happening from dms to targetapps, important kernel stuff in here!

	Protected mm As elvobex.manager.MainManager
	Protected DocOps As DocOperations

	Public Event UpdateRecentDocs()
	Public Event UpdateRecentDocSelection()
	Public Event CurrentDocChanged(ByVal origin As Object)
	Public Event CurrentTargetTypeChanged(ByVal origin As Object)
	Public Event CurrentTargetChanged(ByVal origin As Object)
	Public Event TargetHistoryChanged()

	''' <summary>
	''' The flag is set before the event is raised, so listeners that read DocHistory during
	''' UpdateRecentDocs get an empty list instead of the list being reloaded; True is stored in the
	''' Integer as -1 and read back through CBool.
	''' </summary>
	Public Sub IndicateAsyncWaiting()
		Thread.VolatileWrite(DocListAsyncWaiting, True)
		FireUpdateRecentDocs()
	End Sub

	' Geaenderte Arbeitsdokumente ---------------------
	Protected myDocHistory As New DocInfoList

	Protected myCurrentDoc As DocInfoManager
	''' <summary>
	''' The getter never returns Nothing because it creates an empty DocInfoManager on demand. The
	''' setter raises UpdateRecentDocSelection; AddRecentDocInUI writes myCurrentDoc directly in
	''' nonGui mode to skip that event.
	''' </summary>
	Public Property CurrentDoc() As DocInfoManager
		Get
			If myCurrentDoc Is Nothing Then
				myCurrentDoc = New DocInfoManager(mm)
			End If
			Return myCurrentDoc
		End Get
		Set(ByVal Value As DocInfoManager)
			myCurrentDoc = Value
			RaiseEvent UpdateRecentDocSelection()
		End Set
	End Property


	' Kann asynchron erfolgen, z.B. als DB-Callback
	Public Sub NotifyAsyncDataComplete(ByVal generation As Integer, ByVal success As Boolean)
		' A completion from an older generation is ignored: after two registrations (1, then 2), a
		' callback for 1 returns here and the waiting flag stays set until 2 reports.
		If DocListGeneration <> generation Then Exit Sub
		Thread.VolatileWrite(DocListAsyncWaiting, False)
		Try
			' The current document is replaced by the result of looking it up in the reloaded
			' history; if that gives no usable document, the newest history entry is chosen below.
			CurrentDoc = CType(DocInfoList.IsDocInList(DocHistory, CurrentDoc), DocInfoManager)
			FireUpdateRecentDocs()
			If CurrentDoc Is Nothing OrElse CurrentDoc.ProviderID = ProviderEnum.noprovider Then
				If DocHistory.Count > 0 Then
					' The last entry is the newest, because AddRecentDocInUI appends with Add.
					CurrentDoc = CType(DocHistory(DocHistory.Count - 1), DocInfoManager)
				End If
			End If
		Catch e As Exception
		End Try
	End Sub

	''' <summary>
	''' Interlocked.Increment returns the new value, so each caller on any thread gets a distinct,
	''' rising generation; the first call returns 1.
	''' </summary>
	<NonGuiThread()> Public Function RegisterAsyncDataSource() As Integer
		Return Interlocked.Increment(DocListGeneration)
	End Function

	Protected DocListGeneration As Integer
	Protected DocListAsyncWaiting As Integer

	Protected myDocList As DocInfoList

	''' <summary>
	''' While waiting, every read returns a new empty list, so an Add or Remove made through this
	''' property during that time is not kept.
	''' </summary>
	Public Property DocHistory() As DocInfoList
		Get
			If CBool(Thread.VolatileRead(DocListAsyncWaiting)) Then
				Return New DocInfoList
			Else
				Return myDocHistory
			End If
		End Get
		Set(ByVal Value As DocInfoList)
			myDocHistory = Value
		End Set
	End Property

	Public CurrentApp As IApplication

	Protected MyDefaultTargetTypes As Hashtable ' docType, targetType
	Protected LastDoc As DocInfoManager
	Protected MyCurrentTargetHistory As ArrayList ' holds latest targets
	''' <summary>
	''' Shared by all instances; keys are the document path, a colon and the target type as an
	''' integer, built in ExchangeTargetHistory.
	''' </summary>
	Protected Shared TargetHistories As New Hashtable ' Key "docpath:targettype"


	''' <summary>
	''' StartApp must come before StartDB, because StartDB uses mm and DocOps, which StartApp
	''' assigns; FinishDB does nothing.
	''' </summary>
	Friend Sub HandleEvent(ByVal ev As controls.NfEvent)
		Select Case ev.Type
			Case controls.NfEvent.EventTypeEnum.StartApp
				mm = ev.MainManager
				DocOps = mm.DocOperations
				DefaultTargetTypes = GlobalDeclarations.Options.DefaultTargetTypes
			Case controls.NfEvent.EventTypeEnum.StartDB
				LastDoc = New DocInfoManager(mm)
				CurrentApp = DocOps.DefaultApp
				MyCurrentTargetHistory = New ArrayList
				FireTargetTypeChanged(Me)
			Case controls.NfEvent.EventTypeEnum.FinishDB
			Case controls.NfEvent.EventTypeEnum.FinishApp
				GlobalDeclarations.Options.DefaultTargetTypes = DefaultTargetTypes
		End Select
	End Sub

	Friend Sub FireUpdateRecentDocs()
		RaiseEvent UpdateRecentDocs()
	End Sub

	''' <summary>
	''' DataValue holds the DocInfoManager itself, so a selected item maps straight back to its
	''' document. An empty display text breaks into an attached debugger. The icon comes from
	''' SpecialIcon when it is an icon, otherwise it is generated.
	''' </summary>
	Public Shared Function DItoVLI(ByVal di As DocInfoManager) As Infragistics.Win.ValueListItem
		DItoVLI = New Infragistics.Win.ValueListItem
		DItoVLI.DisplayText = di.ToString()
		If DItoVLI.DisplayText = "" AndAlso Debugger.IsAttached Then
			Debugger.Break()
		End If
		DItoVLI.DataValue = di
		If Not di.SpecialIcon Is Nothing AndAlso di.SpecialIcon.DataType = ImageUnion.TypeSelector.Icon Then
			DItoVLI.Appearance.Image = di.SpecialIcon.Image
		Else
			DItoVLI.Appearance.Image = di.CreateIcon().GetImage(IconStruct.IconFlavourEnum.Normal)
		End If
		' Any non-localfile provider, or a localfile with IsRemoteSource, takes this branch; other
		' local files keep the default background unless AbsolutePath is set.
		If di.ProviderID <> ProviderEnum.localfile OrElse di.IsRemoteSource Then
			' Dokumente in der Datenbank
			DItoVLI.Appearance.BackColor = System.Drawing.Color.FromArgb(183, 211, 228)
			DItoVLI.Appearance.BackColor = System.Drawing.Color.FromArgb(207, 231, 249) ' bleich
		ElseIf di.AbsolutePath Then
			' Dokumente als Datei
			DItoVLI.Appearance.BackColor = System.Drawing.Color.FromArgb(236, 225, 255)
		End If
		Return DItoVLI
	End Function

	''' <summary>
	''' The dialog starts in LinkFolder only if it lies under the project's DocFolder (a prefix
	''' check, ignoring case). Example: with DocFolder "D:\Docs", "d:\docs\sub" is kept and "E:\x"
	''' is reset. Cancelling changes nothing.
	''' </summary>
	Public Sub DoManualChooseDoc()
		If Options.LinkFolder = "" Then
			Options.LinkFolder = mm.ProjectOpts.DocFolder
		ElseIf LCase(Left(Options.LinkFolder, Len(mm.ProjectOpts.DocFolder))) <> LCase(mm.ProjectOpts.DocFolder) Then
			Options.LinkFolder = mm.ProjectOpts.DocFolder
		End If
		mm.Form.ofd.InitialDirectory = Options.LinkFolder
		mm.Form.ofd.Title = languages.Languages.GetString(787)
		mm.Form.ofd.Filter = languages.Languages.GetString(369)
		Dim res As DialogResult = AppServices.ShowModalDialog(mm.Form, mm.Form.ofd)
		If Not res = DialogResult.OK Then
			Exit Sub
		End If
		DocOps.DocListManager.AddToRecentDocs(DocInfoManager.FromFsPath(mm, mm.Form.ofd.FileName, True, Nothing), False)
	End Sub

	''' <summary>
	''' A blank path is ignored. Otherwise the document replaces any duplicate, goes to the end of
	''' the history and becomes current.
	''' </summary>
	Friend Sub EnsureFileSystemDocInList(ByVal path As String, ByVal refreshUI As Boolean)
		If path = "" Then Exit Sub
		Dim di As DocInfoManager = DocInfoManager.FromFsPath(mm, path, True, Nothing)
		di.NormalizeBasePath()
		AddRecentDocInUI(di, False, False, refreshUI)
	End Sub

	Friend Sub RemoveRecentDocInUI(ByVal di As DocInfoManager)
		If di Is Nothing Then
			Exit Sub
		End If
		Try
			For Each di2check As DocInfoManager In DocHistory
				' Only the first entry with the same path (ignoring case) and the same provider is
				' removed. Exit For right after Remove stops the For Each before it can continue
				' over the changed collection.
				If di2check.DocPath.ToLower.Equals(di.DocPath.ToLower()) AndAlso di2check.ProviderID = di.ProviderID Then
					DocHistory.Remove(di2check)
					Exit For
				End If
			Next
		Catch e As Exception
			Exit Sub
		End Try
		FireUpdateRecentDocs()
	End Sub

	''' <summary>
	''' nonGui forces append, so no duplicate is removed, no UpdateRecentDocs is raised and the
	''' current document is set without the selection event. A Nothing argument becomes an empty
	''' document.
	''' </summary>
	<NonGuiThread()> Friend Sub AddRecentDocInUI(ByVal di As DocInfoManager, Optional ByVal append As Boolean = False, Optional ByVal nonGui As Boolean = False, Optional ByVal refreshUi As Boolean = True)
		If nonGui Then
			append = True
		End If
		If di Is Nothing Then
			di = New DocInfoManager(mm)
		End If
		Try
			If Not append Then
				' Alten Recent-Doc-Eintrag wegloeschen (falls es schon einen gibt)
				Dim cmpDi As DocInfoManager
				' A local file from a remote source is compared through CreateSourceClone(True),
				' so it matches a history entry by the clone's path and provider rather than its
				' own.
				If di.ProviderID = ProviderEnum.localfile AndAlso di.IsRemoteSource Then
					cmpDi = CType(di.CreateSourceClone(True), DocInfoManager)
				Else
					cmpDi = di
				End If
				Dim di2check As DocInfoManager
				For Each di2check In DocHistory
					Dim cmpDi2Check As DocInfoManager
					If di2check.ProviderID = ProviderEnum.localfile AndAlso di2check.IsRemoteSource Then
						cmpDi2Check = CType(di2check.CreateSourceClone(True), DocInfoManager)
					Else
						cmpDi2Check = di2check
					End If
					If String.Compare(cmpDi.DocPath, cmpDi2Check.DocPath, True) = 0 AndAlso cmpDi2Check.ProviderID = cmpDi.ProviderID Then
						DocHistory.Remove(di2check)
						' Leaving the loop right after Remove keeps the For Each from continuing
						' over the changed list; only the first match is removed.
						Exit For
					End If
				Next
			End If
		Catch e As Exception
		End Try

		DocHistory.Add(di)
		If nonGui Then
			myCurrentDoc = di
		Else
			CurrentDoc = di
		End If
		If Not append And refreshUi Then
			FireUpdateRecentDocs()
		End If
	End Sub

	Public Sub OpenFromHistory()
		If DocHistory.Count = 0 Then
			Exit Sub
		End If
		' A local .pdf opens in the PDF viewer when AppAcrobat reports a viewer path; everything
		' else goes through DocOps.OpenDoc.
		If Not Util.IsBlank(AppAcrobat.GetPdfViewerPath()) AndAlso CurrentDoc.DocPath.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) AndAlso CurrentDoc.ProviderID = ProviderEnum.localfile Then
			AppAcrobat.LaunchPdfViewer(CurrentDoc.DocPath)
		Else
			DocOps.OpenDoc(CurrentDoc, True)
		End If
	End Sub

	Public Sub AttachFromHistory(ByVal inTree As Boolean)
		If DocHistory.Count = 0 Then Exit Sub
		' The attach gets a clone of the current document, not the history entry itself.
		DocOps.AttachDoc(CType(CurrentDoc.CreateClone(False), DocInfoManager), inTree)
	End Sub

	Public ReadOnly Property CurrentTargetHistory() As ArrayList
		Get
			Return MyCurrentTargetHistory
		End Get
	End Property

	''' <summary>
	''' NotSet is ignored. LastDoc is snapshotted with the old type and target before the change, so
	''' ExchangeTargetHistory files the current history under the old key. The new type also becomes
	''' the default for this document type.
	''' </summary>
	Public Sub SetCurTargetType(ByVal origin As Object, ByVal newType As TargetTypeEnum)
		If newType = TargetTypeEnum.NotSet Then
			Exit Sub
		End If
		LastDoc = CType(CurrentDoc.CreateClone(False), DocInfoManager)
		LastDoc.TargetType = CurrentDoc.TargetType
		LastDoc.Target = CurrentDoc.Target
		CurrentDoc.TargetType = newType
		DefaultTargetType(CurrentApp, CurrentDoc.DocType) = newType
		FireTargetTypeChanged(origin)
	End Sub

	''' <summary>
	''' The history is exchanged before the events, so listeners see the list for the new type. The
	''' target is then cleared, and with an empty target FireTargetChanged raises only
	''' CurrentTargetChanged.
	''' </summary>
	Protected Sub FireTargetTypeChanged(ByVal origin As Object)
		ExchangeTargetHistory()
		RaiseEvent TargetHistoryChanged()
		RaiseEvent CurrentTargetTypeChanged(origin)
		CurrentDoc.Target = ""
		FireTargetChanged(Me)
	End Sub

	''' <summary>
	''' Moves the target to the end of the history: the search runs from newest to oldest, the first
	''' case-insensitive match is removed, and the target is appended. Example: [a, b, c] with "A"
	''' becomes [b, c, A]. A blank target leaves the history unchanged.
	''' </summary>
	Protected Sub FireTargetChanged(ByVal origin As Object)
		Dim target As String = CurrentDoc.Target
		If target Is Nothing Then target = ""
		If target.Trim <> "" Then
			If Not MyCurrentTargetHistory Is Nothing AndAlso MyCurrentTargetHistory.Count > 0 Then
				Dim c As Integer = MyCurrentTargetHistory.Count - 1
				For i As Integer = c To 0 Step -1
					Dim entry As String = CStr(MyCurrentTargetHistory(i))
					If String.Compare(entry, target, True) = 0 Then
						MyCurrentTargetHistory.RemoveAt(i)
						Exit For
					End If
				Next
			End If
			If MyCurrentTargetHistory Is Nothing Then MyCurrentTargetHistory = New ArrayList
			MyCurrentTargetHistory.Add(target)
			RaiseEvent TargetHistoryChanged()
		End If
		RaiseEvent CurrentTargetChanged(origin)
	End Sub

	''' <summary>
	''' Serialized as "docType~targetType" pairs joined by ";", for example "3~2;5~1"; the order
	''' follows Hashtable enumeration. When parsing, malformed pairs, NotSet values and repeated doc
	''' types (Add throws) are skipped, and a blank string gives an empty table.
	''' </summary>
	Public Property DefaultTargetTypes() As String
		Get
			Dim de As DictionaryEntry
			Dim result As String = ""
			For Each de In MyDefaultTargetTypes
				result &= de.Key & "~" & de.Value & ";"
			Next
			If result.Length > 0 Then
				result = result.TrimEnd(";"c)
			End If
			Return result
		End Get
		Set(ByVal Value As String)
			MyDefaultTargetTypes = New Hashtable
			If Value = "" Then
				Exit Property
			End If
			Dim entries() As String = Split(Value, ";")
			Dim keyvals() As String
			For Each keyval As String In entries
				keyvals = Split(keyval, "~")
				Try
					' Leerwert wird ALLE app-typen einschliessen!
					If CInt(keyvals(1)) <> TargetTypeEnum.NotSet Then
						MyDefaultTargetTypes.Add(CInt(keyvals(0)), CInt(keyvals(1)))
					End If
				Catch e As Exception
				End Try
			Next
		End Set
	End Property

	''' <summary>
	''' When no history is stored under the current key, the Hashtable returns Nothing and
	''' MyCurrentTargetHistory becomes Nothing; FireTargetChanged creates a new list when the next
	''' target is added.
	''' </summary>
	Protected Sub ExchangeTargetHistory()
		Dim key As String
		If LastDoc.DocPath <> "" Then
			key = LastDoc.DocPath & ":" & CStr(CInt(LastDoc.TargetType))
			TargetHistories(key) = MyCurrentTargetHistory
		End If
		If CurrentDoc.DocPath <> "" Then
			key = CurrentDoc.DocPath & ":" & CStr(CInt(CurrentDoc.TargetType))
			MyCurrentTargetHistory = New ArrayList
			Try
				MyCurrentTargetHistory = CType(TargetHistories(key), ArrayList)
			Catch e As Exception
			End Try
		Else
			MyCurrentTargetHistory = New ArrayList
		End If
	End Sub


	''' <summary>
	''' A lookup that fails or yields NotSet falls back to the first target type the given app
	''' reports. The setter ignores app, so defaults are kept per document type only.
	''' </summary>
	Default Public Property DefaultTargetType(ByVal app As manager.apps.IApplication, ByVal docType As DocTypeEnum) As TargetTypeEnum
		Get
			Dim result As TargetTypeEnum
			Try
				result = CType(MyDefaultTargetTypes(CInt(docType)), TargetTypeEnum)
			Catch e As Exception
			End Try
			If result = TargetTypeEnum.NotSet AndAlso Not app Is Nothing Then
				Dim targs() As Integer = app.GetTargetTypes()
				If Not targs Is Nothing AndAlso targs.Length > 0 Then
					result = CType(targs(targs.GetLowerBound(0)), TargetTypeEnum)
				End If
			End If
			Return result
		End Get
		Set(ByVal Value As TargetTypeEnum)
			MyDefaultTargetTypes(CInt(docType)) = Value
		End Set
	End Property


	' -------- statics -------
	<NonGuiThread()> Protected Shared Function GetProviderForDocType(ByVal doctype As DocTypeEnum) As ProviderEnum
		' Every document type not listed below maps to localfile.
		GetProviderForDocType = ProviderEnum.localfile
		Select Case doctype
			Case DocTypeEnum.nodoc
				GetProviderForDocType = ProviderEnum.noprovider
			Case DocTypeEnum.zip
				GetProviderForDocType = ProviderEnum.zip
			Case DocTypeEnum.zipfile
				GetProviderForDocType = ProviderEnum.zipentry
			Case DocTypeEnum.fm
				GetProviderForDocType = ProviderEnum.url
		End Select
	End Function

	<NonGuiThread()> Public Shared Sub DetectProviderType(ByRef provider As ProviderEnum, ByRef path As String, ByVal docType As DocTypeEnum)
		Select Case docType
			Case DocTypeEnum.url, DocTypeEnum.file, DocTypeEnum.nodoc
				If Util.IsBlank(path) Then
					provider = ProviderEnum.noprovider
				Else
					If path.IndexOf(":", 2) >= 0 Then
						'url
						provider = ProviderEnum.url
					Else
						provider = ProviderEnum.localfile
					End If
				End If
			Case Else
				provider = GetProviderForDocType(docType)
		End Select
	End Sub

	''' <summary>
	''' Checks run in order: blank path, url provider, existing directory (folder), then the first
	''' application in DocApplications that supports the path. If none matches, DocType stays as it
	''' was.
	''' </summary>
	<NonGuiThread()> Public Shared Sub DetectDocType(ByVal di As DocInfoManager, ByVal docOps As DocOperations)
		If di.DocPath = "" Then
			di.ProviderID = manager.ProviderEnum.noprovider
			di.DocType = DocTypeEnum.nodoc
			Exit Sub
		End If
		If di.ProviderID = ProviderEnum.url Then
			di.DocType = DocTypeEnum.url
			Exit Sub
		End If
		Dim fi As New DirectoryInfo(di.DocPath)
		If fi.Exists Then
			di.DocType = DocTypeEnum.folder
			Exit Sub
		End If
		Dim app As manager.apps.IApplication
		Dim de As DictionaryEntry
		For Each de In docOps.DocApplications
			app = CType(de.Value, manager.apps.IApplication)
			If app.IsDocSupported(di.DocPath) Then
				If TypeOf app Is AppOutlook Then
					di.DocType = DocTypeEnum.outlook_message
				Else
					di.DocType = CType(de.Key, DocTypeEnum)
				End If
				Exit For
			End If
		Next
	End Sub

	''' <summary>
	''' Matches the signature of NotifyAsyncDataComplete, so that method can be passed as the
	''' completion callback.
	''' </summary>
	Public Delegate Sub NotifyAsyncDataDelegate(ByVal generation As Integer, ByVal success As Boolean)
End Class
