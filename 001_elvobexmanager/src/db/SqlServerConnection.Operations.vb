' Manages the lifetime of an ADO connection to a SQL Server database and the per-database
' housekeeping around it. PrepareConnection and OpenStructureServer store server, database and
' provider, then OpenConnection connects, probes write permissions and reads the server version,
' with getConnectionFailedResult classifying failures. Global settings are Information rows with
' StructureID 0, handled by getRootProperty and setRootProperty. PrepareBlankStructure builds a
' new structure from another DbMain's root node and item inside one transaction, and DeleteProject
' removes every row of the active structure. Recordsets come from CreateGenericRS, which binds
' them to AdoCon, so the connection must be open first.
Imports ADODB
Imports System.IO
Imports elvobex.lib

Namespace db
    Partial Public Class SqlServerConnection


        ''' <summary>
        ''' Server version text from SERVERPROPERTY('productversion'), filled by
        ''' FetchProductVersionInfo during OpenConnection and set to empty when that query yields no
        ''' row.
        ''' </summary>
        Protected mySqlServerVersion As String

        ''' <summary>
        ''' True when the provider name equals sqlncli ignoring case. It is recomputed on every
        ''' OpenConnection and passed to the transaction helpers, which then commit and restart the
        ''' server transaction under SNAPSHOT.
        ''' </summary>
        Protected ncli As Boolean


#Region " Properties "

        Public ReadOnly Property SqlServerVersion() As String
            Get
                Return mySqlServerVersion
            End Get
        End Property

#End Region


#Region "RecordSets für Datenbankzugriff öffnen"

        ''' <summary>
        ''' Opens rs on the Nodes row with this ID using the write table hint, so a locked row fails
        ''' at once instead of waiting. rs must already be configured, for example by
        ''' CreateGenericRS(True). MoveFirst raises an ADO error when no row matches, so a missing
        ''' ID reaches the caller as an exception.
        ''' </summary>
        Friend Sub FetchNodeForWrite(ByVal rs As Recordset, ByVal nodeId As Integer)
            Dim hint As String
            hint = myDB.SqlTableHints(GlobalDeclarations.CursorType.cursorWrite)
            rs.Open("SELECT * FROM Nodes " & hint & " WHERE ID = " & nodeId)
            rs.MoveFirst()
        End Sub

        ''' <summary>
        ''' Same pattern as FetchNodeForWrite, but selects the Items row by its GUID text placed
        ''' between single quotes.
        ''' </summary>
        Friend Sub FetchItemForWrite(ByVal rs As Recordset, ByVal itemGuid As String)
            Dim hint As String
            hint = myDB.SqlTableHints(GlobalDeclarations.CursorType.cursorWrite)
            rs.Open("SELECT * FROM Items " & hint & " WHERE GUID = '" & itemGuid & "'")
            rs.MoveFirst()
        End Sub

        ''' <summary>
        ''' Builds an unopened server-side keyset recordset on AdoCon; callers set Source or pass
        ''' SQL to Open. Read access gives adLockReadOnly. Write access inside a transaction gives
        ''' adLockOptimistic, which locks rows only on Update; outside a transaction it gives
        ''' adLockPessimistic, which locks a row as soon as it is edited. The keyset cursor keeps
        ''' RecordCount usable, and setRootProperty and IsProjectFolderUnique rely on that.
        ''' </summary>
        Protected Function CreateGenericRS(Optional ByVal forWriteAccess As Boolean = False, Optional ByVal forTransaction As Boolean = True) As Recordset _
            Implements IConnection.CreateGenericRS

            Dim rs As Recordset

            rs = New Recordset
            With rs
                .ActiveConnection = AdoCon
                If forWriteAccess = True Then
                    If forTransaction Then
                        .LockType = LockTypeEnum.adLockOptimistic
                    Else
                        .LockType = LockTypeEnum.adLockPessimistic
                    End If
                Else
                    .LockType = LockTypeEnum.adLockReadOnly
                End If
                .CursorType = CursorTypeEnum.adOpenKeyset

                'keep cursors alive on commit or rollback
                rs.Properties.Item("Preserve On Commit").Value = True
                rs.Properties.Item("Preserve On Abort").Value = True

                .CursorLocation = CursorLocationEnum.adUseServer
            End With

            Return rs
        End Function

#End Region


        Public Sub New(ByVal session As DbMain)
            myDB = session
        End Sub

#Region "Öffnen=========================================================="

#Region "Struktur-Server öffnen"

        ''' <summary>
        ''' Stores the connection parameters and the structure to open, registers this connection
        ''' with myDB, and leaves the actual opening to myDB.OpenProject. When that fails, the ADO
        ''' connection is closed and False is returned.
        ''' </summary>
        Public Function OpenStructureServer(ByVal server As String, ByVal DatabaseName As String, ByVal Provider As String, ByVal structureId As String, ByVal silentInternal As Boolean, Optional ByVal exclusive As Boolean = False, Optional ByVal progressUI As elvobex.lib.IProgressUI = Nothing) As Boolean
            '---Server-Verbindung einschalten---
            myServer = server
            myDatabaseName = DatabaseName
            myOleDbProvider = Provider
            If Not elvobex.lib.Util.IsBlank(OriginalParams.OleDbProvider) Then 'Wenn der Parameter übergeben wurde hat er jetzt klar Vorrang
                myOleDbProvider = OriginalParams.OleDbProvider
            End If
            myActiveStructureId = structureId
            myDB.SetProgressUI(progressUI)
            myDB.SetActiveConnection(Me)
            If Not myDB.OpenProject(exclusive, silentInternal) Then
                CloseConnection()
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Compares this program's version with the MinViewerVersion root property. When the
        ''' program is older, the user sees a message quoting both versions and Exit Function
        ''' returns the default False.
        ''' </summary>
        Public Function CheckVersion(ByRef wasClosed As Boolean) As Boolean Implements IConnection.CheckVersion

            Dim minVersion As String = MinViewerVersion
            Dim curVersion As String = ManagerServices.GetVersionString

            If elvobex.lib.Util.VerLessThan(curVersion, minVersion) Then
                AppServices.MsgBox2(myDB.AppWindow, languages.Languages.GetString(602, minVersion, curVersion), MsgBoxStyle.Exclamation, languages.Languages.GetString(603))
                Exit Function
            Else
                Return True
            End If

        End Function

#End Region

#Region "Kommare abbrechen"

        ''' <summary>
        ''' Releases nothing; the ADO connection stays open until CloseConnection.
        ''' </summary>
        Public Sub CloseStructure() Implements IConnection.CloseStructure
        End Sub

#End Region

        ''' <summary>
        ''' Opens a database without selecting a structure. It stores the parameters, including
        ''' whether missing tables count as failure, then calls OpenConnection. With
        ''' CheckTablesNoExistent False, a database without an Information table still opens.
        ''' </summary>
        Public Function PrepareConnection(ByVal ServerName As String, ByVal DatabaseName As String, ByVal Provider As String, Optional ByVal progressUI As elvobex.lib.IProgressUI = Nothing, Optional ByVal CheckTablesNoExistent As Boolean = True) As Boolean
            myServer = ServerName
            myDatabaseName = DatabaseName
            myOleDbProvider = Provider
            myCheckTablesNoExistent = CheckTablesNoExistent
            myDB.SetProgressUI(progressUI)
            Return OpenConnection()
        End Function

        ''' <summary>
        ''' Because of On Error Resume Next, a failing Close does not stop the rest. The flag is
        ''' still cleared and the reference dropped, so OpenConnection can connect again. When
        ''' myConnectionOpen is already False, nothing happens.
        ''' </summary>
        Public Sub CloseConnection() Implements IConnection.CloseConnection
            'Close the ADO connection
            On Error Resume Next
            If myConnectionOpen Then
                myConnection.Close()
                myConnectionOpen = False
                myConnection = Nothing
                GC.Collect()
            End If
        End Sub

        ''' <summary>
        ''' Builds and opens a new ADO connection from the stored provider, server and database.
        ''' Each call gives a separate session, and DebugIsSnapshotTxEnabled uses this for its
        ''' second connection. With Windows authentication the string reads, for example,
        ''' Provider=sqlncli;Server=SRV;Database=DB;Trusted_Connection=yes;DataTypeCompatibility=80;.
        ''' Errors from Open propagate to the caller.
        ''' </summary>
        Protected Function CreateAdoConnection() As Connection
            Dim con As Connection

            con = New Connection
            With con
                .ConnectionString = "Provider=" & myOleDbProvider & _
                    ";Server=" & myServer & ";Database=" & myDatabaseName & ";"

                If Options.SqlServerUseServerAuth Then
                    .ConnectionString &= "User ID=" & Options.SqlServerUser & ";Password=" & Options.SqlServerPsw & ";"
                Else
                    .ConnectionString &= "Trusted_Connection=yes;"
                End If

                .ConnectionString &= "DataTypeCompatibility=80;"

                'Window Handle mitschicken, damit bei den Popups (z. B. login) das active window stimmt.
                If Not myDB.AppWindow Is Nothing Then
                    .Properties("Window Handle").Value = myDB.AppWindow.Handle
                End If

                ' After Open, the session lock timeout is set to 0. Any statement that meets a
                ' lock then fails immediately instead of waiting, matching the NOWAIT write hint.
                .Open()

                'Vermutung: ADO versucht, standardmäßig das Transaction Lock Timeout auf einen anderen
                'Wert zu setzen (weiß der Teufel, welches und woher). Wenns fehlschlägt, schlägt das
                '.Open() fehl. Schalte es ab, indem wir das Lock Timeout auf das trivialste setzen, was
                'möglich ist: Gar nicht.
                .Execute("SET LOCK_TIMEOUT 0")

            End With
            Return con
        End Function

        ''' <summary>
        ''' Connects once: a call on an open connection returns True without reconnecting. The steps
        ''' are connect, register with myDB, check permissions, read the server version. A False
        ''' from either check closes the connection again and keeps whatever result code that check
        ''' left. Exceptions are classified by getConnectionFailedResult and kept in LastException.
        ''' </summary>
        Public Function OpenConnection() As Boolean Implements IConnection.OpenConnection
            'Open ADO Connection
            Dim myError As Exception
            ncli = myOleDbProvider.Equals("sqlncli", StringComparison.OrdinalIgnoreCase)

            ' The reset runs before the early return, so a call on an already open connection also
            ' clears a stale error.
            ResetResultValues()

            myDB.Progress(languages.Languages.GetString("LoadStatusConnectDB"))
            myDB.Progress(Nothing)
            If myConnectionOpen Then
                Return True
            End If

            If String.IsNullOrEmpty(myServer) Then
                myConnectionResult = ConnectResultEnum.ServerNotSpecified
                Return False
            End If

            Try
                myConnection = CreateAdoConnection()
                myDB.SetActiveConnection(Me)
                ' The flag is raised before the two checks, so on their failure it has to be
                ' cleared by hand below.
                myConnectionOpen = True

                If Not GetUserPermissions() Then
                    myConnection.Close()
                    myConnectionOpen = False
                    Return False
                End If

                If Not FetchProductVersionInfo() Then
                    myConnection.Close()
                    myConnectionOpen = False
                    Return False
                End If

                myConnectionResult = ConnectResultEnum.OK
                OpenConnection = True
            Catch myError
                myException = myError
                myConnectionResult = getConnectionFailedResult()
                OpenConnection = False
            End Try
        End Function

        ''' <summary>
        ''' Diagnoses a failed open through a separate SqlAdminManager connection to the server
        ''' alone, passing empty user and password arguments. If even that fails, its result is
        ''' passed on, except SqlDmoNotInstalled, which becomes Other. If it connects, a missing
        ''' database gives DbNonexistent. An existing database gives DbNoTables only when
        ''' myCheckTablesNoExistent is set and isDBBlank returns False; otherwise the result stays
        ''' Other. In this second path, Finally closes the admin connection even when the checks
        ''' throw.
        ''' </summary>
        Private Function getConnectionFailedResult() As ConnectResultEnum
            Dim con As SqlAdminManager
            Dim result As ConnectResultEnum = ConnectResultEnum.Other

            con = New SqlAdminManager(myDB.AppWindow)
            If Not con.OpenConnection(myServer, "", "", False) Then
                If con.LastConnectionResult = ConnectResultEnum.SqlDmoNotInstalled Then
                    result = ConnectResultEnum.Other
                Else
                    result = con.LastConnectionResult
                End If
                con = Nothing
                GC.Collect()
                Return result
            End If
            Try
                If Not con.isDBExistend(myDatabaseName) Then
                    'DB muss angelegt werden
                    result = ConnectResultEnum.DbNonexistent
                Else
                    If myCheckTablesNoExistent AndAlso Not con.isDBBlank(myDatabaseName) Then
                        result = ConnectResultEnum.DbNoTables
                    End If
                End If
            Catch ex As Exception
                result = ConnectResultEnum.Other
            Finally
                con.CloseConnection()
                con = Nothing
                GC.Collect()
            End Try

            Return result
        End Function

#End Region

        ''' <summary>
        ''' An empty result returns False and leaves myConnectionResult untouched. An exception sets
        ''' Other and keeps the exception. Finally closes the recordset whichever branch returns.
        ''' </summary>
        Private Function FetchProductVersionInfo() As Boolean 'Liest die Versionsnummer der aktuellen SQL Server-Version aus.

            Dim rs As Recordset

            rs = CreateGenericRS()
            Try
                rs.Source = "SELECT SERVERPROPERTY('productversion') Version"
                rs.Open()
                If rs.BOF And rs.EOF Then
                    mySqlServerVersion = ""
                    Return False
                End If
                rs.MoveFirst()
                mySqlServerVersion = CStr(rs.Fields.Item("Version").Value)
                Return True
            Catch ex As Exception
                myException = ex
                myConnectionResult = ConnectResultEnum.Other
                Return False
            Finally
                rs.Close()
                rs = Nothing
            End Try

        End Function

        Public Function FetchStructures(ByVal forWrite As Boolean) As StructureRecords
            Return New StructureRecords(Me, forWrite)
        End Function

        ''' <summary>
        ''' Runs after the connection is open. It verifies that ActiveStructureId has a row in
        ''' Structures and tells the user when it does not. When GlobalDeclarations.NormDebug is
        ''' set, it also runs the snapshot test and throws EnvironmentError if the database lacks
        ''' working SNAPSHOT isolation.
        ''' </summary>
        Public Function OpenProject() As Boolean Implements IConnection.OpenProject

            'check if structure exists
            Dim structRecords As New StructureRecords(Me, False)
            If Not structRecords.FindCurrentStructure Then
                AppServices.MsgBox2(myDB.AppWindow, elvobex.manager.languages.Languages.GetString("AlertSqlProjectDoesNotExist"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, elvobex.manager.languages.Languages.GetString("AlertSqlProjectDoesNotExistTitle"))
                Return False
            End If

            If GlobalDeclarations.NormDebug AndAlso Not DebugIsSnapshotTxEnabled() Then
                Throw New elvobex.lib.ex.EnvironmentError("Snapshot Transactions are not enabled")
            End If

            Return True

        End Function


        Public ReadOnly Property ReadOnlyMedium() As Boolean Implements IConnection.ReadOnlyMedium
            Get
                Return myReadOnlyMedium
            End Get

        End Property

        Public ReadOnly Property SupportsNativeSeek() As Boolean Implements IConnection.SupportsNativeSeek

            Get
                Return False
            End Get

        End Property

        ''' <summary>
        ''' Formats a value as an ODBC date escape, which the server reads the same way whatever its
        ''' language settings. A value whose time is midnight becomes {d 'yyyy-MM-dd'}; any other
        ''' time gives {ts 'yyyy-MM-dd HH:mm:ss'}. Input that IsDate rejects returns Nothing.
        ''' </summary>
        Friend Function SQLDate(ByVal varDate) As String Implements IConnection.SQLDate 'Erstellt ein SQL-date-Format mit folgenden Regeln:
            'Wenn es darauf ankommt, gilt das englische Datumsformat (MM/dd/yyyy), obwohl die MS-SQL-Server benutzerabhängig eingestellt ist
            'Wenn Zeit nicht relevant, also 0, wird sie gelöscht
            If IsDate(varDate) Then
                ' DateValue keeps only the date part, so equality means the time part is exactly
                ' 00:00:00. The backslashes below make - and : literal, so culture separators
                ' cannot replace them.
                If DateValue(CStr(varDate)) = varDate Then
                    Return "{d '" & Format(varDate, "yyyy\-MM\-dd") & "'}"
                Else
                    Return "{ts '" & Format(varDate, "yyyy\-MM\-dd HH\:mm\:ss") & "'}"
                End If
            End If
        End Function

        Public Function getRootFolder() As String
            Return getRootProperty("GlobalProjectFolderRoot")
        End Function

        Public Function setRootFolder(ByVal Folder As String) As Boolean
            Return setRootProperty("GlobalProjectFolderRoot", Folder)
        End Function

        ''' <summary>
        ''' Stored as the MinViewerVersion root property and read afresh on each CheckVersion call;
        ''' a missing row reads as an empty string.
        ''' </summary>
        Public Property MinViewerVersion() As String
            Get
                Return getRootProperty("MinViewerVersion")
            End Get
            Set(ByVal value As String)
                setRootProperty("MinViewerVersion", value)
            End Set
        End Property

        Public Function getDBVersion() As String
            Dim dbversion As String

            dbversion = getRootProperty("DBVersion")
            'Old data structure are equivalent to dbversion 4.00.0000
            If String.IsNullOrEmpty(dbversion) Then dbversion = "4.00.0000"
            Return dbversion

        End Function

        ''' <summary>
        ''' Fixed target schema version. setDBVersion writes into the same DBVersion row that
        ''' getDBVersion reads.
        ''' </summary>
        Public Function getLatestDBVersion() As String
            'Latest Version of the Database Structure for NormCAD 4.0
            Return "4.00.0162"
        End Function

        Public Function setDBVersion(ByVal dbVersion As String) As Boolean
            Return setRootProperty("DBVersion", dbVersion)
        End Function

        ''' <summary>
        ''' Upserts a global setting. Column Wert1 of the Information row with StructureID 0 and
        ''' this Parameter receives Value, and a row is added when none exists. Errors are shown via
        ''' DebugDisplayException and return False. The inner Finally closes the recordset, and the
        ''' outer handler covers failures while creating or opening it.
        ''' </summary>
        Private Function setRootProperty(ByVal Parameter As String, ByVal Value As String) As Boolean  'Standorte der lokalen Struktur-Projektdateien
            Dim rs As Recordset
            Dim field As String = "Parameter", hint As String

            setRootProperty = False

            hint = myDB.SqlTableHints(GlobalDeclarations.CursorType.cursorWrite)
            Try
                rs = CreateGenericRS(True)
                rs.Source = "SELECT * FROM Information " & hint & " WHERE StructureID=0 AND " & field & _
                    " = '" & Parameter & "'"
                rs.Open()
                Try
                    ' RecordCount works here because CreateGenericRS gives a keyset cursor. With 0
                    ' rows, AddNew moves to a new row, and only its Parameter is filled in before
                    ' Wert1.
                    If rs.RecordCount = 0 Then
                        rs.AddNew()
                        rs.Fields.Item(field).Value = Parameter
                    End If
                    rs.Fields.Item("Wert1").Value = Value
                    rs.Update()
                    Return True
                Catch ex As Exception
                    AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                    Return False
                Finally
                    rs.Close()
                    rs = Nothing
                    GC.Collect()
                End Try
            Catch ex As Exception
                AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                rs = Nothing
                GC.Collect()
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Returns Wert1 of the first Information row with StructureID 0 and this Parameter. It
        ''' returns an empty string when no such row exists or when any error occurs; errors are
        ''' also shown via DebugDisplayException.
        ''' </summary>
        Private Function getRootProperty(ByVal parameter As String) As String 'Liest Wert1 aus der Parametertabelle.
            Dim rs As Recordset
            Dim field As String = "Parameter", hint As String

            getRootProperty = ""
            hint = myDB.SqlTableHints(GlobalDeclarations.CursorType.cursorRead)
            Try
                rs = CreateGenericRS()
                rs.Source = "SELECT * FROM Information " & hint & " WHERE StructureID=0 AND " & field & _
                    " = '" & parameter & "'"
                rs.Open()
                Try
                    If rs.BOF And rs.EOF Then
                        Return ""
                    Else
                        rs.MoveFirst()
                        Return rs.Fields.Item("Wert1").Value
                    End If
                Catch ex As Exception
                    AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                    Return ""
                Finally
                    rs.Close()
                    rs = Nothing
                    GC.Collect()
                End Try
            Catch ex As Exception
                AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                rs = Nothing
                GC.Collect()
                Return ""
            End Try

        End Function

        ''' <summary>
        ''' Looks for Information rows named SqlProjectFolder in every structure, not only the
        ''' active one, whose Wert1 starts with the new folder, using LIKE 'folder%' with quotes
        ''' doubled. A stored C:\Proj\A therefore counts as a clash for C:\Proj. Errors are only
        ''' reported and leave the result True.
        ''' </summary>
        Private Function IsProjectFolderUnique(ByVal NewProjectFolder As String) As Boolean 'überprüft, ob der Projektordner innerhalb dieser Datenbank eindeutig ist
            Dim rs As Recordset, hint As String
            IsProjectFolderUnique = True

            hint = myDB.SqlTableHints(GlobalDeclarations.CursorType.cursorRead)
            Try
                rs = CreateGenericRS()
                rs.Source = "SELECT * FROM Information " & hint & " WHERE Parameter='SqlProjectFolder' AND " & "Wert1 LIKE '" & Replace(NewProjectFolder, "'", "''") & "%'"
                rs.Open()
                If rs.RecordCount > 0 Then IsProjectFolderUnique = False
            Catch ex As Exception
                AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
            Finally
                ' rs stays Nothing when CreateGenericRS throws and may still be closed when Open
                ' failed, hence both tests.
                If rs IsNot Nothing AndAlso rs.State <> ObjectStateEnum.adStateClosed Then rs.Close()
                rs = Nothing
                GC.Collect()
            End Try
        End Function

        ''' <summary>
        ''' A folder that is not unique is kept only when the user confirms with OK. The path is
        ''' then stored in myDB.Properties and the directory created if missing. Cancel, a failed
        ''' creation or an exception return False. The property is written before the directory
        ''' step, so a failed creation leaves it set.
        ''' </summary>
        Public Function setProjectFolder(ByVal NewProjectFolder As String) As Boolean
            Dim projFolder As DirectoryInfo
            Try
                If Not IsProjectFolderUnique(NewProjectFolder) Then
                    If MessageBoxForm.DoDialog(myDB.AppWindow, CStr(languages.Languages.GetString2("DlgProjectFolderNotUnique", False, False)), System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information, CStr(languages.Languages.GetString2("DlgProjectFolderNotUniqueTitle", False, False)), Options.RecallMultipleStructureFileWarning, System.Windows.Forms.DialogResult.OK, False) <> System.Windows.Forms.DialogResult.OK Then
                        Return False
                    End If
                End If

                myDB.Properties.SqlServerProjectFolder = NewProjectFolder
                projFolder = New System.IO.DirectoryInfo(NewProjectFolder)
                If Not projFolder.Exists Then
                    If Not elvobex.lib.Util.CreateFolder(NewProjectFolder) Then
                        Return False
                    End If
                End If
            Catch ex As Exception
                AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Text placed after the table name in queries: a single space for reads, and WITH (NOWAIT)
        ''' for writes, which makes a lock conflict raise an error at once instead of blocking.
        ''' </summary>
        Public Function SqlTableHints(ByVal cursorType As GlobalDeclarations.CursorType) As String Implements IConnection.SqlTableHints
            If cursorType = GlobalDeclarations.CursorType.cursorRead Then
                Return " "
            Else
                Return " WITH (NOWAIT) "
            End If
        End Function


        Protected Function ConvertError(ByVal adoError As ADODB.Error) As ADOError Implements IConnection.ConvertError

            Return SqlServerError.ConvertError(adoError)
        End Function

        ''' <summary>
        ''' Creates a new structure in this database from another open DbMain. One transaction
        ''' inserts the Structures row, stores the project folder, copies the source root node's
        ''' tree fields into a new Nodes row, and copies the source root item into a new Items row
        ''' with a fresh GUID. It then links node and item, records the node as RootNode and copies
        ''' the Information table. Any error rolls all of it back. The structure is opened only
        ''' after commit, and if that fails, DeleteProject removes it.
        ''' </summary>
        Public Function PrepareBlankStructure(ByVal server As String, ByVal Provider As String, ByVal dbname As String, ByVal dbfrom As DbMain, ByVal StructureName As String, ByVal StructureCategory As String, ByVal StructureProjectFolder As String, ByRef progressUI As elvobex.lib.IProgressUI) As Boolean

            myServer = server
            myDatabaseName = dbname
            myOleDbProvider = Provider
            myDB.SetProgressUI(progressUI)
            If Not OpenConnection() Then Return False
            myDB.SetActiveConnection(Me)

            Dim curToItem As Cursor, curFromItem As Cursor, curTo As Cursor, curFrom As Cursor
            Dim tx As Transaction
            Dim rootNode As StructureRecord

            'transaktion öffnen
            tx = myDB.PrepareTransaction("PrepareBlankStructure")
            'wegen aktiver Struktur von dbTo und dbFrom zur Zeit nicht parallel startbar
            Try
                tx.Begin()
                tx.OverrideLicenseCheck = True

                'in dbTo == CurrentDB: neue Struktur eintragen
                ActiveStructureId = FetchStructures(True).InsertNewStructure(StructureName, StructureCategory)
                ' InsertNewStructure returns 0 both for an existing name and for a failed insert,
                ' so 0 means no structure row exists to build on.
                If ActiveStructureId = 0 Then
                    tx.Rollback()
                    Return False
                End If

                'Projektordner eintragen
                If Not setProjectFolder(StructureProjectFolder) Then
                    tx.Rollback()
                    Return False
                End If

                'in dbFrom: Rootnode lesen und Daten merken
                curFrom = dbfrom.CreateCursor(GlobalDeclarations.DataFeaturesEnum.dbStructureRec, GlobalDeclarations.CursorType.cursorRead)
                curFrom.FetchNodesTable()

                curFrom.MoveToNodeID(dbfrom.Properties.RootNode)
                curFrom.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.cursorRead, True)
                rootNode = curFrom.StructureRec

                'Node in dbTo: in diese Struktur eintragen
                curTo = myDB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.dbStructureRec, GlobalDeclarations.CursorType.cursorWrite)
                curTo.FetchNodesTable()
                With curTo
                    .AddNewBlank()
                    'die nicht ganz neutralen Eigenschaften einer StructureRec übertragen:
                    .StructureRec.ParentID = rootNode.ParentID
                    .StructureRec.Pos = rootNode.Pos
                    .StructureRec.ListChildren = rootNode.ListChildren
                    .StructureRec.StructChildren = rootNode.StructChildren
                    .StructureRec.Fertile = rootNode.Fertile
                    .StructureRec.ListElem = rootNode.ListElem
                    .StructureRec.StructElem = rootNode.StructElem
                    'die anderen sind TeilDB-spezifisch:
                    .StructureRec.SetNodeReadOnly()
                    .StructureRec.NodeStructureID = ActiveStructureId
                End With

                'Item in dbFrom lesen
                curFromItem = dbfrom.CreateCursor(GlobalDeclarations.DataFeaturesEnum.dbStructureRec, GlobalDeclarations.CursorType.cursorRead)
                curFromItem.FetchItemsTable()

                'Item in dbTo einfügen
                curToItem = myDB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.dbStructureRec, GlobalDeclarations.CursorType.cursorWrite)
                curToItem.FetchItemsTable()
                curToItem.AddNewBlank()
                ' The new item gets a freshly generated GUID rather than the source's, and the new
                ' node points at it before the source item's data are copied in.
                curToItem.StructureRec.GUID = elvobex.lib.GuidString.FromGuid(System.Guid.NewGuid)
                curTo.StructureRec.ItemGUID = curToItem.StructureRec.GUID 'eigene ItemGuid im Struktur-Knoten vergeben
                curFromItem.MoveToGUID(rootNode.ItemGUID)
                curFromItem.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.cursorRead, True)
                ' ParentCount 1 matches the single new node that refers to this item, and
                ' ItemStructureID ties the item to the new structure.
                curFromItem.StructureRec.CopyTo(curToItem.StructureRec, False)
                curToItem.StructureRec.ParentCount = 1
                curToItem.StructureRec.ItemStructureID = ActiveStructureId
                curFromItem.StructureRec.ReadOnlyUnlock()
                ' The item row is written before the node row, so the node's ItemGUID refers to a
                ' stored item when the node is updated.
                curToItem.StructureRec.Update(False, False)
                curToItem.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.cursorRead, True) 'Dont allow change accidentally

                curTo.StructureRec.ItemGUID = curToItem.StructureRec.GUID
                curTo.StructureRec.Update(False, False)
                curToItem.StructureRec.ReadOnlyUnlock()

                'neuen Knoten als Root eintragen
                curTo.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.cursorRead, True)
                ' The new node's ID becomes this database's RootNode; the read lock is held only
                ' while the ID is taken.
                myDB.Properties.RootNode = curTo.StructureRec.NodeID
                curTo.StructureRec.ReadOnlyUnlock()

                curFrom.Close()
                curTo.Close()
                curFromItem.Close()
                curToItem.Close()
                curFrom = Nothing
                curTo = Nothing
                curFromItem = Nothing
                curToItem = Nothing

                Properties.CopyInfoTable(dbfrom, myDB)

                'entweder ALLE daten kommen durch oder GAR NICHTS - ladies gentlemen, bitte anschnallen, es geht los!
                tx.Commit()

            Catch ex As Exception
                ' Rollback discards every row written so far, and any cursor still open is closed;
                ' the error has already been shown to the user.
                AppServices.DebugDisplayException(myDB.AppWindow, ex, NormDebug, False, Nothing, True)
                tx.Rollback()
                If curFrom IsNot Nothing AndAlso curFrom.IsOpen Then curFrom.Close()
                If curTo IsNot Nothing AndAlso curTo.IsOpen Then curTo.Close()
                If curFromItem IsNot Nothing AndAlso curFromItem.IsOpen Then curFromItem.Close()
                If curToItem IsNot Nothing AndAlso curToItem.IsOpen Then curToItem.Close()
                Return False
            End Try

            ' This step runs outside the committed transaction, so a failure here needs
            ' DeleteProject to remove the new structure again.
            If Not myDB.OpenProject(False, False) Then
                DeleteProject()
                Return False
            End If

            Return True
        End Function


#Region "Delete Structures"

        ''' <summary>
        ''' Removes all data of ActiveStructureId in one transaction: Items, Nodes, Information
        ''' (filtered by StructureSQL, for example ...WITH (NOWAIT) WHERE StructureID = 5;) and
        ''' finally the Structures row. On success ActiveStructureId becomes -1 and True is
        ''' returned; an exception rolls back and returns False.
        ''' </summary>
        Public Function DeleteProject() As Boolean
            Dim hint As String

            hint = myDB.SqlTableHints(GlobalDeclarations.CursorType.cursorWrite)
            Dim tx As Transaction = myDB.PrepareTransaction("DeleteStructure")
            Try
                tx.Begin()
                tx.OverrideLicenseCheck = False
                'Alle Informationen löschen
                AdoCon.Execute("DELETE FROM Items " & hint & " WHERE ItemStructureID=" & ActiveStructureId)
                AdoCon.Execute("DELETE FROM Nodes " & hint & " WHERE NodeStructureID=" & ActiveStructureId)
                AdoCon.Execute(StructureSQL("DELETE FROM Information " & hint))
                'Als letzte die Hauptinformation löschen
                FetchStructures(True).DeleteStructure()

                tx.Commit()

                myActiveStructureId = -1
                DeleteProject = True

            Catch ex As Exception
                tx.Rollback()
            End Try

        End Function

#End Region

    End Class
End Namespace
