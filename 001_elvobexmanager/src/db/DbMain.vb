Option Explicit On

Imports JRO
Imports ADODB
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports elvobex.lib
Imports elvobex.lib.ex
Imports elvobex.manager.License

Namespace db

Public Class DbMain

	Protected myActiveConnection As IConnection
	Protected iRecursionCount As Short
	Protected Clipboard_ClipDB As DbMain
	Public DebugLastLockStack As String

	Friend Sub SetActiveConnection(ByVal con As IConnection)
		myActiveConnection = con
	End Sub

	Public ReadOnly Property StructureLicenseActivator() As IStructureLicenseActivator
		Get
			Return myStructureLicenseActivator
		End Get
	End Property

	' convenience
	Friend Function GetProgressUI() As IProgressUI
		' Never returns Nothing, so callers need no check.
		If ProgressUI Is Nothing Then Return New EmptyProgressUI
		Return ProgressUI
	End Function

	''' <summary>
	''' returns the number of items in the current structure
	''' </summary>
	Public Function GetItemCount() As Integer
		Return GetTableCount("Items")
	End Function

	''' <summary>
	''' returns the number of nodes in the current structure
	''' </summary>
	Public Function GetNodeCount() As Integer
		Return GetTableCount("Nodes")
	End Function

	Public Function SqlTableHints(Optional ByVal cursorType As GlobalDeclarations.CursorType = GlobalDeclarations.CursorType.cursorRead) As String
		Return ActiveConnection.SqlTableHints(cursorType)
	End Function

	''' <summary>
	''' Jet counts by fetching every row and reading RecordCount. SQL Server uses COUNT(*)
	''' restricted to the active structure through a per-table ID column. tableName is concatenated
	''' into the SQL, so only fixed table names may be passed.
	''' </summary>
	Protected Function GetTableCount(ByVal tableName As String) As Integer
		If TypeOf ActiveConnection Is JetConnection Then
			' Jet
			Dim cur As Cursor = CreateCursor(0, 0)
			' full sql is necessary because the cursor library does not like to work
			' with object definitions that do not start with "Structure"
			cur.FetchBySQL(StructureSQL("SELECT * FROM " & tableName), False, True, False)
			GetTableCount = cur.RecordCount
			cur.Close()
		Else
			' SqlServer
			Dim cur As Cursor = CreateCursor(0, 0)
			Dim tableField As String
			' Compared in lower case, so "Nodes" and "nodes" both select NodeStructureID.
			Select Case tableName.ToLower
				Case "nodes" : tableField = "NodeStructureID"
				Case "items" : tableField = "ItemStructureID"
				Case Else : tableField = "StructureID"
			End Select
			Dim sql As String = "SELECT COUNT(*) AS CountResult " & _
			"FROM " & tableName & " WHERE " & tableField & "=" & CType(SqlServerConnection.ActiveStructureId, String)
			cur.FetchBySQL(sql, False, True, False)
			' COUNT(*) always yields exactly one row, so MoveFirst always finds a record.
			cur.MoveFirst()
			GetTableCount = CInt(cur.Current.GetRS.Fields("CountResult").Value)
			cur.Close()
		End If
	End Function

	Public ReadOnly Property AdoCon() As ADODB.Connection
		Get
			' Returns Nothing when there is no active connection.
			If Not myActiveConnection Is Nothing Then
				Return myActiveConnection.AdoCon
			End If
			If NormDebug Then Stop
		End Get
	End Property

	''' <summary>
	''' Nothing unless the active connection is a Jet file.
	''' </summary>
	Public ReadOnly Property ActiveJetConnection() As JetConnection
		Get
			If ActiveConnection Is Nothing Then Return Nothing
			If Not ActiveConnection.IsServer Then Return CType(myActiveConnection, JetConnection)
		End Get
	End Property
	''' <summary>
	''' Nothing unless the active connection is a SQL Server connection.
	''' </summary>
	Public ReadOnly Property ActiveSqlServerConnection() As SqlServerConnection
		Get
			If ActiveConnection Is Nothing Then Return Nothing
			If ActiveConnection.IsServer Then Return CType(myActiveConnection, SqlServerConnection)
		End Get
	End Property
	Public ReadOnly Property ActiveConnection() As IConnection
		Get
			Return myActiveConnection
		End Get
	End Property

	Public ReadOnly JetConnection As JetConnection
	Public ReadOnly SqlServerConnection As SqlServerConnection

	''' <summary>
	''' Without native seek, the recordset is reused when it is already on a row whose field equals
	''' key. Otherwise it is reopened: keys that IsNumeric accepts query Nodes by ID, all others
	''' query Items by GUID. Errors in this path are swallowed, so callers must check for a record
	''' themselves.
	''' </summary>
	Friend Sub myInternalSeek(ByVal seek_rs As Recordset, ByVal [field] As String, ByVal key As Object, Optional ByVal lock_hint_override As String = Nothing)
		Try
			If ActiveConnection.SupportsNativeSeek Then
				seek_rs.Seek(key)
			Else
				Try
					With seek_rs
						Dim wasopen As Boolean = (.State <> ADODB.ObjectStateEnum.adStateClosed)
						Dim found As Boolean
						Try
							' Any failure while comparing counts as "not found", so the recordset
							' is reopened instead of the error being raised.
							found = (wasopen AndAlso Record.RsHasRecord(Me, seek_rs) AndAlso .Fields([field]).Value.Equals(key))
						Catch ex As Exception
							' do not Throw ConvertException(ex)
						End Try
						If Not found Then
							' The recordset is closed first because an open ADO recordset cannot
							' be opened again.
							If wasopen Then .Close()
							Dim lock_hint As String
							If lock_hint_override IsNot Nothing Then
								lock_hint = lock_hint_override
							Else
								lock_hint = SqlTableHints(CursorType.ReadWrite)
							End If
							If IsNumeric(key) Then
								' The lock hint is placed directly between the table name and
								' WHERE, so every hint string must carry its own leading and
								' trailing spaces.
								.Open("SELECT * FROM Nodes" & lock_hint & "WHERE ID = " & key)
							Else
								.Open("SELECT * FROM Items" & lock_hint & "WHERE GUID = '" & Replace(key & "", "'", "''") & "'")
							End If
						End If
					End With
				Catch ex As Exception
					' do not Throw ConvertException(ex)
				End Try
			End If
		Catch ex As Exception
			Throw ConvertException("InternalSeek", ex)
		End Try
	End Sub

	' Transactions

	Protected MyCurTrans As Transaction

	''' <summary>
	''' Only one running transaction is allowed. A prepared one that never started, or one that has
	''' finished, is simply replaced.
	''' </summary>
	Public Function PrepareTransaction(ByVal UIActionInfo As Object) As Transaction
		If (Not MyCurTrans Is Nothing) AndAlso MyCurTrans.Running Then
			Throw New ProgrammingError("DBClass.PrepareTransaction: Another transaction is still running!")
		End If
		MyCurTrans = New Transaction(Me, UIActionInfo)
		Return MyCurTrans
	End Function

	Public ReadOnly Property IsTransactionRunning() As Boolean
		Get
			If MyCurTrans Is Nothing OrElse Not MyCurTrans.Running Then Return False
			Return True
		End Get
	End Property
	''' <summary>
	''' Unlike IsTransactionRunning, this also returns a transaction that was prepared but not yet
	''' begun; it throws only when there is none or it has finished.
	''' </summary>
	Friend ReadOnly Property CurTrans() As Transaction
		Get
			If MyCurTrans Is Nothing OrElse MyCurTrans.IsFinished Then Throw New ProgrammingError("CurTrans: No valid transaction running!")
			Return MyCurTrans
		End Get
	End Property

	Protected myProjectOpts As ProjectOptions
	Public OptionOverride As Options
	Public ReadOnly Property ProjectOpts() As ProjectOptions
		Get
			Return myProjectOpts
		End Get
	End Property

	Public ReadOnly myUserList As UserList
	Public ReadOnly Property UserList() As UserList
		Get
			UserList = myUserList
		End Get
	End Property

	Protected myTreeModel As TreeModel
	Public ReadOnly Property TreeModel() As TreeModel
		Get
			TreeModel = myTreeModel
		End Get
	End Property

	Protected mySearch As Search
	Public ReadOnly Property Search() As Search
		Get
			Search = mySearch
		End Get
	End Property

	Protected myUndoRedo As UndoRedo
	Public ReadOnly Property UndoRedo() As UndoRedo
		Get
			Return myUndoRedo
		End Get
	End Property

	Friend myUtil As DBUtil
	Public ReadOnly Property Util() As DBUtil
		Get
			Return myUtil
		End Get
	End Property

	' Progress is a member of DbMain not of
	' Transaction as it is possible that different
	' Transactions have to test for the abort button
	' in different forms and may interrupt each other.

	Protected ProgressUI As IProgressUI
	Public Sub SetProgressUI(ByVal progressUI As IProgressUI)
		' Nothing is ignored and the current UI is kept.
		If progressUI Is Nothing Then Exit Sub
		Me.ProgressUI = progressUI
	End Sub
	Protected myProgress As Integer

	''' <summary>
	''' A newFeatures value of exactly 32768 selects defaultFeatures; every other value, including
	''' 0, is used as given.
	''' </summary>
	Public Shared Function GetDataFeatures(ByVal defaultFeatures As DataFeaturesEnum, ByVal newFeatures As DataFeaturesEnum) As DataFeaturesEnum
		If newFeatures = 32768 Then Return defaultFeatures
		Return newFeatures
	End Function

	''' <summary>
	''' The new ID is an upper-case GUID in braces, 38 characters long.
	''' </summary>
	Public Sub CreateID(Optional ByVal isNew As Boolean = False)
		Properties.ChangeStructureID(Guid.NewGuid.ToString("B").ToUpper)
		If Not isNew Then
			' project file does not necessarily exist
			' e.g. when ShowDbInfo() is called
			ProjectOpts.WriteOptions()
		End If
		ProjectOpts.SetID(GetProjectID)
		ProjectOpts.ReadOptions()
	End Sub

	Public Sub ChangeID(ByVal newStructureId As String)
		If String.IsNullOrEmpty(newStructureId) Then Throw New ProgrammingError("DbMain.ChangeID: No ID was given!")
		' The comparison ignores case, so the same ID in different case changes nothing and writes
		' no options.
		If newStructureId.Equals(Properties.ProjectID, StringComparison.OrdinalIgnoreCase) Then Exit Sub
		Properties.ChangeStructureID(newStructureId)
		ProjectOpts.WriteOptions()
		ProjectOpts.SetID(GetProjectID)
		ProjectOpts.ReadOptions()
	End Sub

	Public Function CreateCursor(Optional ByVal dataFeatures As DataFeaturesEnum = DataFeaturesEnum.None, Optional ByVal type As CursorType = CursorType.ReadOnly) As Cursor
		Return New Cursor(Me, dataFeatures, type)
	End Function

	Public Function StructureSQL(ByVal s As String) As String
		If Not ActiveSqlServerConnection Is Nothing Then
			Return ActiveSqlServerConnection.StructureSQL(s)
		End If
		Return s
	End Function

	''' <summary>
	''' Nothing for SQL Server connections.
	''' </summary>
	Public ReadOnly Property DBFile() As String
		Get
			If Not ActiveJetConnection Is Nothing Then
				Return ActiveJetConnection.FilePath
			End If
		End Get
	End Property

	Public ReadOnly Property DBLocation() As String
		Get
			If Not ActiveJetConnection Is Nothing Then
				Return DBFile
			End If
			If Not ActiveSqlServerConnection Is Nothing Then
				With ActiveSqlServerConnection
					Return languages.Languages.GetString("MruServer", .Server & ":" & .DatabaseName)
				End With
			End If
		End Get
	End Property

	''' <summary>
	''' Cursors and the log are closed before the connection, and the access flags are reset so the
	''' next open starts writable and unprivileged. Calling this twice is harmless.
	''' </summary>
	Public Sub CloseConnection()
		If Not Nodes Is Nothing Then Nodes.Close()
		Nodes = Nothing
		If Not Items Is Nothing Then Items.Close()
		Items = Nothing
		Log.CloseLog()
		If Not ActiveConnection Is Nothing Then ActiveConnection.CloseConnection()
		SetActiveConnection(Nothing)
		Access.ReadOnly = False
		Access.Privileged = False
	End Sub

	''' <summary>
	''' Requires an open connection. Log initialisation comes last, after both cursors exist.
	''' </summary>
	Public Sub InitConnection()
		Items = CreateCursor(0, CursorType.ReadWrite)
		Items.FetchItemsTable()
		Nodes = CreateCursor(0, CursorType.ReadWrite)
		Nodes.FetchNodesTable()
		Log.InitLog(Me)
	End Sub

	''' <summary>
	''' Each repair runs in its own transaction, which is committed only when the repair reports
	''' True. PrepareTransaction for the next step throws if an uncommitted one is still Running.
	''' Nothing runs on read-only access.
	''' </summary>
	Public Sub PerformIntegrityChecks()
		If Not Access.ReadOnly Then
			Dim trans As Transaction
			' One text update plus four plain steps: the progress value rises by 5.
			Me.Progress(languages.Languages.GetString("LoadStatusIntegrityCheck"))
			trans = PrepareTransaction("RestoreNodesWithoutItems")
			If Util.RestoreNodesWithoutItems(trans) Then trans.Commit()
			trans = PrepareTransaction("RestoreNodeOrphans")
			If Util.RestoreNodeOrphans(trans) Then trans.Commit()
			Progress()
			trans = PrepareTransaction("RestoreItemsWithoutNodes")
			If Util.RestoreItemsWithoutNodes(trans) Then trans.Commit()
			Progress()
			trans = PrepareTransaction("RestoreInvisibleNodes")
			If Util.RestoreInvisibleNodes(trans) Then trans.Commit()
			Progress()
			trans = PrepareTransaction("RestoreInfertileNodes")
			If Util.RestoreInfertileNodes(trans) Then trans.Commit()
			Progress()
		End If
	End Sub

	' SQL objects

	Public Nodes, Items, NewNodes As Cursor

	Protected ReadOnly myProperties As Properties
	Public ReadOnly Property Properties() As Properties
		Get
			Properties = myProperties
		End Get
	End Property

	Public ReadOnly LicenseManager As LicensingHelper

	Public Log As LogFile

#Region "Transaction dependent Db functions"

	''' <summary>
	''' The counting switch lets nested calls share one database transaction. Only the first Begin
	''' reaches the database, and only the call that brings the count back to zero commits or rolls
	''' back. An inner rollback therefore only lowers the count, and the outermost call decides the
	''' outcome. All of this is skipped while a Transaction is running, unless checkCurTrans is
	''' False.
	''' </summary>
	Friend Sub TransactionDbLayerOnlyBegin(Optional ByVal checkCurTrans As Boolean = True)
		' checkCurTrans = False makes sense if you want to avoid a Runtime Error in VB
		' in the case the runtime error is caught before the transaction ist
		' activer, otherwise the transaction wont be ended.
		If (Not checkCurTrans) OrElse (Not IsTransactionRunning) Then
			If Not DbLayerOnlyTransactions.Active Then
				ActiveConnection.BeginTrans()
			End If
			DbLayerOnlyTransactions.Activate()
		End If
	End Sub

	Friend Sub TransactionDbLayerOnlyCommit(Optional ByVal checkCurTrans As Boolean = True)
		If (Not checkCurTrans) OrElse (Not IsTransactionRunning) Then
			DbLayerOnlyTransactions.Deactivate()
			If Not DbLayerOnlyTransactions.Active Then
				ActiveConnection.CommitTrans()
			End If
		End If
	End Sub

	Public DbLayerOnlyTransactions As CountingSwitch

	Friend Sub TransactionDbLayerOnlyRollback(Optional ByVal checkCurTrans As Boolean = True)
		If (Not checkCurTrans) OrElse (Not IsTransactionRunning) Then
			DbLayerOnlyTransactions.Deactivate()
			If Not DbLayerOnlyTransactions.Active Then
				ActiveConnection.RollbackTrans()
			End If
		End If
	End Sub

	Public Function CloseStructure()
		' Win98: don't know which operation keeps the dbs open
		GC.Collect()

		UserList.UnlockDB()

		ActiveConnection.CloseStructure()

		If Not ActiveConnection Is Nothing Then CloseConnection()
		If Not myProjectOpts Is Nothing Then
			myProjectOpts.WriteOptions()
			myProjectOpts = Nothing
		End If
	End Function

	Public ReadOnly Property ReadOnlyMedium() As Boolean
		Get
			If Not ActiveConnection Is Nothing Then Return ActiveConnection.ReadOnlyMedium
		End Get
	End Property

	' if this is true, wrappers must never call each other
	Public ReadOnly Property SilentInternal() As Boolean
		Get
			Return mySilentInternal
		End Get
	End Property
	Protected mySilentInternal As Boolean

#End Region

#Region "Structure manipulation functions"
	' these functions are necessary in order to integrate functionality from
	' older versions of NF

	Friend Sub Progress(Optional ByVal s As String = Nothing)
		If Not s Is Nothing Then GetProgressUI().SetInfo(s)
		myProgress += 1
		GetProgressUI().SetProgress(myProgress)
	End Sub

	''' <summary>
	''' Jet projects are titled by their file name without extension.
	''' </summary>
	Public Function GetTitle() As String
		If Not ActiveSqlServerConnection Is Nothing Then
			GetTitle = ActiveSqlServerConnection.GetActiveStructureName
		Else
			GetTitle = Path.GetFileNameWithoutExtension(DBFile)
		End If
		Return Trim(GetTitle)
	End Function

	Public Function GetProjectID() As String
		' replication access in read-only mode
		GetProjectID = Properties.ProjectID
		' Jet projects without a stored ID fall back to the replica group ID.
		If String.IsNullOrEmpty(GetProjectID) AndAlso _
			Not ActiveJetConnection Is Nothing _
		Then Return ActiveJetConnection.ReplicaGroupID
	End Function

	Friend Function OpenProject(ByVal exclusive As Boolean, ByVal silentInternal As Boolean) As Boolean
		mySilentInternal = silentInternal
		Dim localProgressUI As IProgressUI = If(Me.ProgressUI Is Nothing, New EmptyProgressUI, Me.ProgressUI)
		myProgress = 0
		UserAccess.SetDbAccess(Access)
		If Not UserAccess.AllowOpenWrite Then Access.ReadOnly = True
		Dim isRO As Boolean = Access.ReadOnly

		Try

			Dim upgrade_failed, upgraded As Boolean
			' A pass that ends with upgrade_failed set reopens the connection and checks again.
			' upgraded is then True, so a successful later pass stamps the folder names and signs
			' the database. The loop repeats for as long as CheckVersion keeps reporting a failed
			' upgrade.
			Do

				If upgrade_failed Then upgraded = True
				upgrade_failed = False
				' Restored on every pass because ReadOnlyMedium may have forced read-only on the
				' previous pass.
				Access.ReadOnly = isRO

				If Not ActiveConnection.OpenConnection Then Return False

				' must be sure that Properties is read before connecting
				' NOTE DO NOT DO THIS BEFORE PROJECT ACCESS RIGHTS ARE CHECKED

				' must be accessible if a Db exists even in read-only access
				If ReadOnlyMedium Then Access.ReadOnly = True
				myProjectOpts = New ProjectOptions(GetProjectID, Properties.ShowList, OptionOverride)
				myProjectOpts.ReadOptions()

				If Not ActiveConnection.CheckVersion(upgrade_failed) Then
					CloseConnection()
					Return False
				End If

			Loop Until Not upgrade_failed

			' was upgraded

			If upgraded Then

				Properties.AutoFolderName = languages.Languages.GetString("AutoFolderName")
				Properties.InboxFolderName = languages.Languages.GetString("InboxFolderName")
				Properties.SignDB()

			End If

			upgraded = False

			' Progress is 5 here and 10 before InitStructure. InitStructure adds 3 and the
			' integrity checks add 5, giving 18, after which the value is forced to 20.
			myProgress = 5

			InitConnection()

			If Not (StructureLicenseActivator Is Nothing) AndAlso Not StructureLicenseActivator.CheckProjectLicense(Me.Access.Privileged) Then
				CloseConnection()
				Return False
			End If

			' init(open projectbase ...)
			If Not ActiveConnection.OpenProject() Then
				CloseConnection()
				Return False
			End If

			myProgress = 10

			'If exclusive=true then opens exclusiveley
			' and returns true if successful
			If Not InitStructure(exclusive) Then
				' From this point on, failures use CloseStructure instead of CloseConnection, so
				' the user-list lock taken in InitStructure is released as well.
				CloseStructure()
				Return False
			End If

			'check if beta must be written if beta version is present
			If Not silentInternal Then
				If Not Access.ReadOnly AndAlso _
						Properties.HasUnlicensedFeatures Then
					MsgBox2(AppWindow, _
					languages.Languages.GetString("DbOpenUnlicensedFeatures", _
					Properties.FeaturesSigned), _
					CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), _
					languages.Languages.GetString("DbOpenUnlicensedFeaturesTitle"))
					CloseStructure()
					Return False
				ElseIf Not (UserAccess.Lockout = AccessLevelEnum.AccessNone) AndAlso _
				Me.ActiveConnection.IsUnlicensedReadOnly() Then
					MsgBox2(AppWindow, languages.Languages.GetString("LicenseLockoutNotPossible"), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, languages.Languages.GetString("LicenseLockoutNotPossibleTitle"))
					CloseStructure()
					Return False
				ElseIf Me.Properties.RequiresSignature AndAlso Not Me.Properties.CheckSignature() Then
					MsgBox2(AppWindow, languages.Languages.GetString(638), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, languages.Languages.GetString(639))
					CloseStructure()
					Return False
				ElseIf IsBeta Then
					Me.Properties.FeatureBeta = True
				End If
			End If

			myProgress = 20

			Return True

		Catch ex As Exception
			' The exception is converted before the connection is closed, because ConvertException
			' reads the ADO Errors collection of the open connection. Closing first would lose
			' those errors and leave only the "connection was closed" note.
			Dim convertedEx As NfException = ConvertException("DbMain.OpenStructure", ex)
			Try
				If ConnectionOpen Then CloseConnection()
			Catch
			End Try
			Throw convertedEx
		End Try
	End Function

#End Region

#Region "Database helper functions"

	Public ReadOnly Property InfoTableWritable() As Boolean
		Get
			If ActiveConnection Is Nothing Then Return False
			Return ActiveConnection.InfoTableWritable()
		End Get
	End Property

	Public Function GetActiveStructureId() As Integer
		' Jet connections always report 0.
		If ActiveConnection Is SqlServerConnection Then Return ActiveSqlServerConnection.ActiveStructureId Else Return 0
	End Function

	' Open Table mit Zugriffsrechten

	Public Function InitStructure(ByVal exclusive As Boolean) As Boolean

		' currentaccesslevel
		Dim effectiveLevel As AccessLevelEnum = AccessLevelEnum.AccessWrite

		' set effective access level if we are readonly due to .NOM/.NNF medium
		If Access.ReadOnly Or Me.ReadOnlyMedium Then effectiveLevel = AccessLevelEnum.AccessRead

		' do we have to lock the db exklusively?
		If exclusive Then
			' An exclusive open succeeds only with a full write lock; any lower level aborts the
			' open.
			effectiveLevel = UserList.LockDB(AccessLevelEnum.AccessWrite, AccessLevelEnum.AccessWrite, AccessLevelEnum.AccessWrite)
			If effectiveLevel <> AccessLevelEnum.AccessWrite Then Return False
		Else
			' we have to downgrade if lockout level is set and make sure that
			' lockout does not prohibit us to be downgraded
			If Not SilentInternal And InfoTableWritable Then
				' LockDB may downgrade the level to honour lockout settings. 0 means another user
				' holds an exclusive lock.
				effectiveLevel = UserList.LockDB(effectiveLevel, UserAccess.Lockout, UserAccess.ReadOnlyLockout)
				' if lockdb returns 0 it means someone has exclusively locked the db
				If effectiveLevel = 0 Then Return False
				Access.SetLevel(effectiveLevel)
			End If
		End If

		Progress()

		' The tree, search, undo and utility objects are created only after locking succeeded, so
		' a refused open leaves none of them behind.
		myTreeModel = New TreeModel(Me)
		mySearch = New Search(Me)
		myUndoRedo = New UndoRedo(Me)
		myUtil = New DBUtil(Me)
		Progress()

		' enable acess to all tree functions
		EnableTreeOps = True

		' ensure default fields are existing and are consistent
		EnsureExistsAbstractRootItem()
		Progress()

		If Not SilentInternal Then
			PerformIntegrityChecks()
		End If

		Return True
	End Function

	Friend Function GetConnection() As Connection
		If ConnectionOpen Then Return AdoCon
	End Function

	Friend ReadOnly Access As DbAccess

	Public Shared IndexingService As ISManager = New ISManager

	Public ReadOnly Property ConnectionOpen() As Boolean
		Get
			If Not ActiveConnection Is Nothing Then
				Return ActiveConnection.ConnectionOpen
			End If
		End Get
	End Property

	''' <summary>
	''' Creates a recordset through the active connection.
	''' </summary>
	''' <param name="forWriteAccess"></param>
	''' <returns></returns>
	''' <remarks>
	''' IMPORTANT: Do NOT set Rs.Filter! Filter may reset position and/or
	''' explicit RecordIdentifier which would make it impossible
	''' to recover from DataRecycle. To work around this, use bookmarks,
	''' for example:
	''' Retrieve all records -> create collection of bookmarks -> set filter rs.Filter = criteria ->
	''' iterate through collection: rs.Bookmark = bookmark -> do processout process...
	'''	All functions sensitive to InsertPosition must therefore be revised as to guarantee
	''' that structured concurrency higher level algorithms are not compromised!
	''' A lot of work has to go into Search-ing and other functions which use SQL and somehow eventually
	''' try to step one record forward/backward.
	''' </remarks>
	Public Function CreateGenericRS(Optional ByVal forWriteAccess As Boolean = False, Optional ByVal forTransaction As Boolean = True, Optional ByVal forInfoTable As Boolean = False, Optional ByVal forLogTable As Boolean = False) As Recordset
		' Write access is reduced: info-table recordsets follow InfoTableWritable, all others
		' follow the medium. Without a connection the result is Nothing.
		If forInfoTable Then
			forWriteAccess = forWriteAccess And InfoTableWritable
		Else
			forWriteAccess = forWriteAccess And Not ReadOnlyMedium
		End If
		If Not ActiveConnection Is Nothing Then
			Return ActiveConnection.CreateGenericRS(forWriteAccess, forTransaction)
		End If
	End Function

	Public Enum DataActionType As Integer
		DoCopy = 0
	End Enum

	''' <summary>
	''' The replica type is read only for .nom files or when bAttr is set. The message appears when
	''' privileged mode lacks any of .nom, bAttr or master; when .nom lacks bAttr or master; or when
	''' bAttr lacks master. A plain file opened without bAttr and without privileged mode shows
	''' nothing.
	''' </summary>
	Public Sub CheckStructureTypeConsistency(ByRef path As String, ByRef bAttr As Boolean, ByRef privilegedMode As Boolean)
		'check if the extension of the opened db is .nom
		Dim bolFileNameNOM As Boolean = (LCase(Microsoft.VisualBasic.Right(path, 4)) = ".nom")
		Dim bolDBaseIsMaster As Boolean

		Dim ID As Replica = New Replica

		If bolFileNameNOM Or bAttr Then
			' this is sometimes erroneously taken for an
			' unresolved libray symbol
			ID.ActiveConnection = AdoCon.ConnectionString

			Dim type As ReplicaTypeEnum
			' A failure to read the replica type is not raised; type keeps its default value.
			On Error Resume Next
			type = ID.ReplicaType
			On Error GoTo 0
			' The replica object is dropped and finalizers are run so the COM object lets go of
			' the database now rather than at some later collection.
			ID = Nothing
			GC.Collect()
			GC.WaitForPendingFinalizers()

			If type = ReplicaTypeEnum.jrSyncTypeNone Then
				' no master nff found (read-only,no replication connection)
				bolDBaseIsMaster = False
			Else
				bolDBaseIsMaster = True
			End If
		End If

		Dim tmpWriteNoReplicaGroup As Boolean = True

		If privilegedMode Then
			If Not bolFileNameNOM Or Not bAttr Or Not bolDBaseIsMaster Then
				tmpWriteNoReplicaGroup = False
			End If
		End If

		If bolFileNameNOM Then
			If Not bAttr Or Not bolDBaseIsMaster Then
				tmpWriteNoReplicaGroup = False
			End If
		End If

		If bAttr Then
			If Not bolDBaseIsMaster Then
				tmpWriteNoReplicaGroup = False
			End If
		End If

		If Not tmpWriteNoReplicaGroup Then
			MsgBox2(myWindow, languages.Languages.GetString(970, CType(privilegedMode, String), CType(bolFileNameNOM, String), CType(bAttr, String), _
			CType(bolDBaseIsMaster, String)), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, languages.Languages.GetString(969))
		End If

	End Sub

	''' <summary>
	''' For SQL Server, DBFile is Nothing, GetDirectoryName returns Nothing, and Nothing &gt; "" is
	''' False. DocFolder then falls back to the project option.
	''' </summary>
	Public ReadOnly Property DocFolder() As String
		Get
			If Not ProjectOpts.UseDocFolder Then
				If DocFolderDB > "" Then
					Return DocFolderDB
				Else
					Return ProjectOpts.DocFolder
				End If
			Else
				Return ProjectOpts.DocFolder
			End If

		End Get
	End Property

	Private ReadOnly Property DocFolderDB() As String
		Get
			' Get the DBName
			Return Path.GetDirectoryName(Me.DBFile)
		End Get
	End Property

	Public Sub AddUndoListObject(ByVal trans As Transaction)
		Dim undoListObj As New UndoListObject(trans.UIActionInfo, trans.ActionList)
		If trans.AttachToRedoList Then
			RedoList.Add(undoListObj)
		Else
			UndoList.Add(undoListObj)
		End If
		' Any new action that is not itself an undo or redo empties the redo list. Listeners are
		' told only after both lists are updated.
		If Not trans.IsUndoRedoAction Then
			' remove Redo List
			While RedoList.Count > 0
				RedoList.RemoveAt(RedoList.Count - 1)
			End While
		End If
		RaiseEvent ActionPerformed(trans, undoListObj)
	End Sub

	Public Event ActionPerformed(ByVal trans As Transaction, ByVal undoObj As UndoListObject)
	Public Event CursorMoved(ByVal rec As Record)

	Friend Sub BeginTrans()
		Try
			ActiveConnection.BeginTrans()
		Catch ex As Exception
			Throw ConvertException("BeginTrans failed", ex)
		End Try
	End Sub

	Friend Sub RollbackTrans()
		ActiveConnection.RollbackTrans()
	End Sub

	Friend Sub CommitTrans()
		ActiveConnection.CommitTrans()
	End Sub

	Public Sub Execute(ByVal sql As String)
		AdoCon.Execute(sql)
	End Sub

	Public Function ConvertException(ByVal text As String, ByVal ex As Exception, Optional ByVal secondaryDb As DbMain = Nothing) As NfException
		If TypeOf ex Is NfException Then
			' An NfException is returned unchanged, with its stack trace added under a key with a
			' random suffix, for example "StackTrace 0.7055475". This keeps Data.Add from
			' rejecting a duplicate key when the same exception passes through here more than
			' once.
			ex.Data.Add("StackTrace " & Math.Abs(Rnd), ex.StackTrace)
			Return CType(ex, NfException)
		End If

		' The message becomes the original message, a blank line, and then the context in
		' parentheses.
		If Not ex Is Nothing Then text = ex.Message & ControlChars.NewLine & ControlChars.NewLine & "(" & text & ")"

		If Not TypeOf ex Is COMException Then
			Return New DBAccessException(text, ex)
		End If

		Dim connection As Connection = AdoCon
		Dim db As DbMain = Me

		' if given exception does not contain ADO error information
		' but the secondary Db clearly does provide it, choose the 
		' secondary one.
		If Not secondaryDb Is Nothing AndAlso (connection Is Nothing OrElse connection.Errors.Count <= 0) AndAlso Not secondaryDb Is Nothing AndAlso Not secondaryDb.AdoCon Is Nothing AndAlso secondaryDb.AdoCon.Errors.Count > 0 Then
			connection = secondaryDb.AdoCon
			db = Me
		End If

		If db.ActiveConnection Is JetConnection AndAlso CType(ex, COMException).ErrorCode = -2147418113 Then
			' Error happens only when ADODB methods are called, it can not be caught only with 
			' [On Error Go To Line]
			Return New CatastrophicAdoError(text, ex)
		End If

		Dim cadoex As ADODBException = New ADODBException("", CType(ex, COMException))

		If Not connection Is Nothing Then

			For Each ee As ADODB.Error In connection.Errors
				Try
					cadoex.Add(db.ActiveConnection.ConvertError(ee))
				Catch
				End Try
			Next

		Else
			' let cadoex contain special info about absense of adoconnection
			cadoex.Data.Add("AdoInfo", "DbMain.ConvertException: Connection was (already) closed when exception was parsed")
		End If

		' The order matters: an error that is both an overflow and a locking error is reported as
		' an overflow.
		If cadoex.IsOverflowError Then
			Return New TransactionOverflowException("", cadoex)
		ElseIf cadoex.IsLockingError Then
			Return New RecordLockedException("", cadoex)
		ElseIf cadoex.IsDeletedRecordError Then
			Return New RecordDeletedException("", ex)
		Else
			Return New DBAccessException(text, cadoex)
		End If

	End Function

	Friend Function SafeRetrieveValue(ByVal rs As Recordset, ByVal AdoFieldName As String) As Object
		Try
			If rs Is Nothing Then Throw New ProgrammingError("SafeRetrieveValue called with not recordset object!")
			Return rs.Fields(AdoFieldName).Value
		Catch ex As Exception
			Throw ConvertException("SafeRetrieveValue failed", ex)
		End Try
	End Function

	Friend Sub SafeSetValue(ByVal rs As Recordset, ByVal AdoFieldName As String, ByVal newValue As Object)
		Try
			rs.Fields(AdoFieldName).Value = newValue
		Catch ex As Exception
			Throw ConvertException("SafeSetValue failed", ex)
		End Try
	End Sub

	''' <summary>
	''' Returns DBNull for Nothing; otherwise quotes are doubled, so it's becomes 'it''s'.
	''' </summary>
	Public Shared Function MakeSQLStringConstant(ByVal s As String) As Object
		If s Is Nothing Then
			Return System.DBNull.Value
		End If
		s = Replace(s, "'", "''")
		Return "'" & s & "'"
	End Function

	Public Function GetCurrentLockCount() As Integer
		' this function always returns 0 for Sql-Server as locks are not actually
		' placed and SQL server protects against locking errors by restarting the
		' whole transaction. Thus, this function is not required here.
		' It serves two purposes:
		' 1. catch the chance to programmatically read the current lock count
		'    in any DBMS that has a fixed amount of locks in one transaction
		'		(the Jet4 logic is built on this assumption and will thus repair
		'		 Jet when exhausting locks).
		' 2. To inform the user about the current locks placed before the
		'    transaction fails with overflow (thus NOT preventing a -specified,
		'    risky transaction before it is performed, rather, enforcing the
		'    weakening of the transactions data features)
		Try
			' With no current transaction the exception is swallowed and 0 is returned.
			Return MyCurTrans.WriteLockCount
		Catch ex As Exception
		End Try
	End Function

	Public UserAccess As UserAccessClass

	Public UndoList, RedoList As System.Collections.Generic.List(Of UndoListObject)

	Public Sub ResetUndoList()
		UndoList = New System.Collections.Generic.List(Of UndoListObject)
		RedoList = New System.Collections.Generic.List(Of UndoListObject)
	End Sub

	Public EnableTreeOps As Boolean

	Public Sub EnsureExistsAbstractRootItem()
		If ReadOnlyMedium Then Exit Sub

		' The root node is read under a read-only lock that is released before trans.Begin. A
		' missing root node exits before anything has started, so there is nothing to roll back.
		Dim trans As Transaction = PrepareTransaction("DbClass.EnsureExistsAbstractRootItem")

		Nodes.Seek(Properties.RootNode)
		If Not Nodes.HasRecord Then Exit Sub

		Nodes.StructureRec.TryLock(0, True)
		Dim cntGuid As GuidString = Nodes.StructureRec.ItemGUID
		Nodes.StructureRec.ReadOnlyUnlock()

		trans.Begin()

		Dim gotItem As Boolean
		Try
			If Not cntGuid Is Nothing AndAlso Not cntGuid.Equals(ZeroGUID) Then
				Items.Seek(cntGuid.ToString("B"))
				If Items.HasRecord Then gotItem = True
			End If

			If Not gotItem Then
				' A missing or unresolvable item is replaced by a new item, and its GUID is
				' written back into the root node.
				cntGuid = Items.AddNewItem(1, Nothing)
				Nodes.StructureRec.TryLock(ReadWriteEnum.ReadWrite, False)
				Nodes.StructureRec.ItemGUID = cntGuid
				Nodes.StructureRec.Update(False, False)
				Items.Seek(cntGuid.ToString("B"))
			End If

			If Not Items.HasRecord Then
				' This should always work! Seek must fail only if ItemGUID is corrupted
				' and even then it should fail gracefully if Jet restored space
				trans.Rollback()
				Exit Sub
			End If

			Items.StructureRec.TryLock(ReadWriteEnum.ReadWrite, True)
			With Items.StructureRec
				' this is required to ensure read only field will always be read only, things can
				' get corrupted
				If Not .ReadOnlyFlag Then .SetReadOnly()
				' The read-only flag and title are enforced on every open. DocType is reset only
				' when the title had to be corrected.
				If .Title <> languages.Languages.GetString("AbstractRootItemName") Then
					.Title = languages.Languages.GetString("AbstractRootItemName")
					.DocType = DocTypeEnum.DocAbstract
				End If
			End With
			Items.StructureRec.Update(False, False)

			trans.Commit()

		Catch ex As Exception
			Throw ConvertException("DbMain.EnsureExistsAbstractRootItem", ex)
		Finally
			' Rolls back whatever is still running, both after an exception and after an early
			' exit.
			If trans.Running Then
				trans.Rollback()
			End If
		End Try
	End Sub

	Public Event RecordNotLockable(ByVal rec As StructureRecord, ByVal ex As Exception)
	Public Event RecordResynced(ByVal rec As StructureRecord)
	Public Event RecordLocked(ByVal rec As StructureRecord)
	Public Event RecordFieldChanged(ByVal rec As StructureRecord, ByVal field As String)
	Public Event RecordCancelled(ByVal rec As StructureRecord)
	Public Event RecordBeforeUpdate(ByVal rec As StructureRecord)
	Public Event RecordUpdated(ByVal rec As StructureRecord)

	''' <summary>
	''' Listeners get RecordUpdated only when the record's feature matrix contains
	''' FireUpdatedEventOnUpdate.
	''' </summary>
	Friend Sub FireRecordUpdated(ByVal rec As Record)
		' For the algorithm to work, it is imperative that FireRecordUpdated is the
		' Last event Fired in Update()
		If (rec.DataFeatureMatrix And DataFeaturesEnum.FireUpdatedEventOnUpdate) > 0 Then
			RaiseEvent RecordUpdated(rec)
		End If
	End Sub
	Friend Sub FireRecordFieldChanged(ByVal rec As Record, ByVal field As String)
		RaiseEvent RecordFieldChanged(rec, field)
	End Sub
	Friend Sub FireRecordLocked(ByVal rec As Record)
		RaiseEvent RecordLocked(rec)
	End Sub
	Friend Sub FireRecordBeforeUpdate(ByVal rec As Record)
		' For the algorithm to work, it is imperative that FireRecordBeforeUpdate is
		' fired just before the record is actually written to the database
		RaiseEvent RecordBeforeUpdate(rec)
	End Sub
	Friend Sub FireRecordCancelled(ByVal rec As Record)
		RaiseEvent RecordCancelled(rec)
	End Sub
	Friend Sub FireCursorMoved(ByVal rec As Record)
		RaiseEvent CursorMoved(rec)
	End Sub
	Friend Sub FireRecordNotLockable(ByVal rec As Record, ByVal ex As System.Exception)
		RaiseEvent RecordNotLockable(rec, ex)
	End Sub
	Friend Sub FireRecordResynced(ByVal rec As Record)
		RaiseEvent RecordResynced(rec)
	End Sub

#End Region

#Region "Custom DB Access functions"

	Public ReadOnly Property AppWindow() As Form
		Get
			Return myWindow
		End Get
	End Property
	Protected myWindow As Form

	''' <summary>
	''' Only Jet projects are cleared; for SQL Server this does nothing.
	''' </summary>
	Public Sub ClearProject()
		If Not ActiveSqlServerConnection Is Nothing Then
			Exit Sub
		End If

		Dim trans As Transaction = Nothing
		Try
			Dim lockHints As String = SqlTableHints(CursorType.ReadWrite)

			' These deletes run before the Transaction is prepared, so the rollback in the handler
			' does not undo them.
			AdoCon.Execute("DELETE FROM " & "Items" & lockHints & ";")
			AdoCon.Execute("DELETE FROM " & "Nodes" & lockHints & ";")

			' NOTE on Info/Log: find out if Jet core is choeckpointing.
			' If NOT, clear passivelog (and rename data folders?), otherwise, log may
			' contain actions that ActiveDBase is not affected from.
			AdoCon.Execute("DELETE FROM " & "TxtIndex" & lockHints & ";")
			AdoCon.Execute("DELETE FROM " & "Log" & lockHints & ";")

			trans = PrepareTransaction("DbClass.ClearDB")

			trans.Begin()

			' Add the root node

			Dim r1Node As Integer = Nodes.AddNewNode(0, ZeroGUID, True, False, True, False)
			Properties.RootNode = r1Node
			trans.Commit()

			EnsureExistsAbstractRootItem()

		Catch ex As Exception
			ex = ConvertException("DbMain.ClearDB", ex)
			If trans IsNot Nothing AndAlso trans.Running Then trans.Rollback()
			Throw ex
		End Try
	End Sub

	Public ReadOnly Property IsServerConnection() As Boolean
		Get
			Return ActiveConnection IsNot Nothing AndAlso ActiveConnection.IsServer
		End Get
	End Property

	Public ReadOnly Property IsFileConnection() As Boolean
		Get
			Return ActiveConnection IsNot Nothing AndAlso Not ActiveConnection.IsServer
		End Get
	End Property

#End Region

	Protected myStructureLicenseActivator As IStructureLicenseActivator

	Public Sub SetAppWindow(ByVal newAppWindow As Form, Optional ByVal allowNoGui As Boolean = False)
		myWindow = newAppWindow
		If myWindow Is Nothing And Not allowNoGui Then
			Throw New ProgrammingError("db.DbMain.New: appWindow is Nothing")
		End If
	End Sub

	''' <summary>
	''' The window is set last, so when it throws for a missing window, every member has already
	''' been created.
	''' </summary>
	Public Sub New(ByVal appWindow As Form, Optional ByVal allowNoGui As Boolean = False)
		Log = New LogFile
		myProperties = New Properties(Me)
		myUserList = New UserList(Me)
		JetConnection = New JetConnection(Me)
		SqlServerConnection = New SqlServerConnection(Me)
		LicenseManager = New LicensingHelper("-"c)
		Access = New DbAccess
		UndoList = New System.Collections.Generic.List(Of UndoListObject)
		RedoList = New System.Collections.Generic.List(Of UndoListObject)
		UserAccess = New UserAccessClass
		DbLayerOnlyTransactions = New CountingSwitch
		SetAppWindow(appWindow, allowNoGui)
	End Sub

	Public Sub SetStructureLicenseActivator(ByVal sla As IStructureLicenseActivator)
		myStructureLicenseActivator = sla
	End Sub

	' error handling and conversion

	Private ConvErrNo As Integer
	Private ConvErrDesc As String

End Class

End Namespace
