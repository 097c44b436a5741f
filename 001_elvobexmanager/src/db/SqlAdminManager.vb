' Administers a SQL Server instance through the SQL-DMO COM library. It connects with Windows or
' SQL authentication, creates, upgrades and drops project databases, copies a structure into a new
' project, and manages database users and logins. OpenConnection must succeed first, because the
' database, user and login methods all work through the SQLServer object it stores, and Reconnect
' replays the credentials it saved. Structure-level work goes through a DbMain instance held in
' myDB while a call runs. Most failures come back as False, Nothing or 0, with details in
' LastResult, LastException and LastConnectionResult; CreateProject rethrows instead.
Imports SQLDMO
Imports elvobex.manager.languages
Imports elvobex.lib
Imports NormUtilsAD = elvobex.lib.AD.ADUtils
Imports ADODB
Imports AppEnvironment = elvobex.lib.DB.AppEnvironment
Imports System.Runtime.InteropServices
Imports System.Data.Common
Namespace db
Public Class SqlAdminManager

    Public Const NormReader As String = "NormReader"
    Public Const NormWriter As String = "NormWriter"

    ''' <summary>
    ''' Set to a new DbMain by each of CreateProject, CreateDB and ConvertDB, so no state carries
    ''' over from one of these calls to the next.
    ''' </summary>
    Private myDB As DbMain

    Private myWindow As Form
    ''' <summary>
    ''' Set by OpenConnection and cleared by CloseConnection; every SQL-DMO based method
    ''' dereferences it, so those methods need an open connection.
    ''' </summary>
    Private mySqlServer As SQLServer
    Private myConnectionOpen As Boolean
    ''' <summary>
    ''' Kept by OpenConnection along with the three fields below so that Reconnect can reopen the
    ''' same server with the same login.
    ''' </summary>
    Private myServerName As String
    Private myLoginUser As String
    Private myLoginPass As String
    Private mySqlAuthentication As Boolean

    ''' <summary>
    ''' Set to True only when CreateDB has already shown its own message box, so the caller can skip
    ''' showing a second one.
    ''' </summary>
    Private myCallerSuppressMessage As Boolean

    Private myResult As ResultEnum
    Private myException As Exception

    Private myProductName As String
    Private myProductVersion As String
    Private myProductFileDescription As String
    Private myProductFileVersion As String
    Private myProductEdition As String


    ''' <summary>
    ''' Written on every return path of OpenConnection, including the early validation failure.
    ''' </summary>
    Protected myConnectionResult As SqlServerConnection.ConnectResultEnum

    Enum ResultEnum
        OK
        ''' <summary>
        ''' CreateDB sets this member when DbMain cannot open the database it has just created or
        ''' found.
        ''' </summary>
        DbMainConnectionFailed
        ' Name the callers use for the member above.
        CREATEDB_WORKAROUND_1 = DbMainConnectionFailed
    End Enum

    Public ReadOnly Property LastException() As Exception
        Get
            Return myException
        End Get
    End Property

    Public ReadOnly Property ProductName As String
        Get
            Return myProductName
        End Get
    End Property
    Public ReadOnly Property ProductVersion As String
        Get
            Return myProductVersion
        End Get
    End Property
    Public ReadOnly Property ProductFileDescription As String
        Get
            Return myProductFileDescription
        End Get
    End Property
    Public ReadOnly Property ProductEdition As String
        Get
            Return myProductEdition
        End Get
    End Property
    Public ReadOnly Property ProductFileVersion As String
        Get
            Return myProductFileVersion
        End Get
    End Property
    Public ReadOnly Property LastResult() As ResultEnum
        Get
            Return myResult
        End Get
    End Property
    Public ReadOnly Property CallerSuppressMessage() As Boolean
        Get
            Return myCallerSuppressMessage
        End Get
    End Property
    Public ReadOnly Property LastConnectionResult() As SqlServerConnection.ConnectResultEnum
        Get
            Return myConnectionResult
        End Get
    End Property

    Public Sub New(ByVal appWindow As Form)
        myWindow = appWindow
    End Sub

    ''' <summary>
    ''' Both properties are declared without a type, so they return Object holding the stored String
    ''' and Boolean.
    ''' </summary>
    Public ReadOnly Property ServerName()
        Get
            Return myServerName
        End Get
    End Property
    Public ReadOnly Property ConnectionOpen()
        Get
            Return myConnectionOpen
        End Get
    End Property

    ''' <summary>
    ''' Reopens the server from the stored settings after CloseConnection. The Boolean from
    ''' OpenConnection is discarded, so callers read ConnectionOpen or LastConnectionResult
    ''' afterwards.
    ''' </summary>
    Public Sub Reconnect()
        Dim mySqlUser, mySqlServer, mySqlPass As String
        Dim sqlRights As Boolean
        mySqlServer = myServerName
        mySqlUser = myLoginUser
        mySqlPass = myLoginPass.ToString
        sqlRights = mySqlAuthentication

        CloseConnection()
        OpenConnection(mySqlServer, mySqlUser, mySqlPass, sqlRights)
    End Sub

    ''' <summary>
    ''' Checks the input, stores the credentials, creates a fresh SQLServer object, connects and
    ''' reads version data. A blank server always fails; a blank user fails only under SQL
    ''' authentication. For example ("srv", "", "", False) proceeds with a Windows login, while
    ''' ("srv", "", "", True) returns False with ServerNotSpecified.
    ''' </summary>
    Public Function OpenConnection(ByVal server As String, ByVal LoginUser As String, ByVal LoginPass As String, ByVal SqlAuthentication As Boolean) As Boolean

        If String.IsNullOrEmpty(server) OrElse (String.IsNullOrEmpty(LoginUser) And SqlAuthentication) Then
            myConnectionResult = SqlServerConnection.ConnectResultEnum.ServerNotSpecified
            Return False
        End If

        myServerName = server
        myLoginUser = LoginUser
        myLoginPass = LoginPass
        mySqlAuthentication = SqlAuthentication

        Try
            mySqlServer = New SQLServerClass
            ' The login timeout is given in seconds.
            mySqlServer.LoginTimeout = 10
            If (SqlAuthentication) Then
                mySqlServer.LoginSecure = False
                mySqlServer.Connect(myServerName, myLoginUser, myLoginPass)
            Else
                mySqlServer.LoginSecure = True
                mySqlServer.Connect(server)
            End If
            ' This call is inside the Try, so an error while reading version data after a
            ' successful Connect also returns False, and myConnectionOpen stays False.
            FetchProductVersionInfo()

        Catch exp As Exception
            If TypeOf exp Is System.Runtime.InteropServices.COMException Then
                Dim tmp_exp As System.Runtime.InteropServices.COMException = CType(exp, System.Runtime.InteropServices.COMException)
                ' These two COM error codes (the second only when its message contains "42000")
                ' are reported as SqlDmoNotInstalled. Every other exception is reported as
                ' ServerNotReached.
                If tmp_exp.ErrorCode = -2147221164 OrElse (tmp_exp.ErrorCode = -2147165949 AndAlso tmp_exp.Message.Contains("42000")) Then
                    myException = exp
                    myConnectionResult = SqlServerConnection.ConnectResultEnum.SqlDmoNotInstalled
                    Return False
                End If
            End If
            myException = exp
            myConnectionResult = SqlServerConnection.ConnectResultEnum.ServerNotReached
            Return False
        End Try
        myConnectionOpen = True
        myConnectionResult = SqlServerConnection.ConnectResultEnum.OK
        Return True
    End Function

    ''' <summary>
    ''' On Error Resume Next lets the flag and object still be cleared if DisConnect raises. When no
    ''' connection is open, nothing happens.
    ''' </summary>
    Public Sub CloseConnection()
        On Error Resume Next
        If myConnectionOpen Then
            mySqlServer.DisConnect()
            myConnectionOpen = False
            mySqlServer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the product fields from column 4 of rows 1, 2, 7 and 8 of EnumVersionInfo
    ''' (QueryResults indices start at 1). The edition comes from a one-cell SERVERPROPERTY query.
    ''' </summary>
    Private Sub FetchProductVersionInfo()
        Dim qryResults As QueryResults
        qryResults = mySqlServer.EnumVersionInfo
        myProductName = qryResults.GetColumnString(1, 4)
        myProductVersion = qryResults.GetColumnString(2, 4)
        myProductFileDescription = qryResults.GetColumnString(7, 4)
        myProductFileVersion = qryResults.GetColumnString(8, 4)

        qryResults = mySqlServer.ExecuteWithResults("SELECT SERVERPROPERTY ('edition')")
        myProductEdition = qryResults.GetColumnString(1, 1)
    End Sub

    ''' <summary>
    ''' Opens the source either as an SQL Server structure with the given ID or as a file, and
    ''' builds a blank target structure in dbname. Unless noContent is set, it copies every branch
    ''' below the source root into the target root in one transaction. It returns the new structure
    ''' ID, or 0 when the source will not open, the blank structure cannot be prepared, or the copy
    ''' reports failure.
    ''' </summary>
    Public Function CreateProject(ByVal server As String, _
                                  ByVal Provider As String, _
                                  ByVal dbname As String, ByVal FileName As String, _
                                  ByVal StructureName As String, ByVal StructureCategory As String, ByVal StructureProjectFolder As String, _
                                  ByRef progressUI As IProgressUI, _
                                  Optional ByVal fromSqlProject As Boolean = False, Optional ByVal fromSqlStructureID As Short = 0, Optional ByVal noContent As Boolean = False) As Short
        Dim sourceDB As New DbMain(myWindow, False)
        Dim nodelist As New NodeIdList
        Dim newStructureId As Short = 0
        Dim readOk As Boolean

        If fromSqlProject Then
            readOk = sourceDB.SqlServerConnection.OpenStructureServer(server, dbname, Provider, CStr(fromSqlStructureID), True, False, progressUI)
        Else
            readOk = sourceDB.JetConnection.OpenStructureFile(FileName, True, True, False, False, progressUI)
        End If

        If Not readOk Then
            sourceDB = Nothing
            ' Exit Function here returns the Short default, 0.
            Exit Function
        End If

        myDB = New DbMain(myWindow, False)

        If myDB.SqlServerConnection.PrepareBlankStructure(server, Provider, dbname, sourceDB, StructureName, StructureCategory, StructureProjectFolder, progressUI) Then
            Dim trans As Transaction = Nothing
            Try
                newStructureId = CShort(myDB.GetActiveStructureId)

                If Not noContent Then

                    'Import branches 
                    Dim tmpCursor As Cursor
                    Dim readNode As StructureRecord
                    tmpCursor = sourceDB.CreateCursor
                    ' Fills a cursor with the source nodes below the root; the loop below keeps
                    ' only their NodeIDs for DuplicateBranches.
                    tmpCursor.FetchChildren(sourceDB.Properties.RootNode, True, 0, False, False, False, False, False)

                    For Each readNode In tmpCursor
                        ' Each record is unlocked right after its NodeID is read, so the list
                        ' carries IDs only.
                        readNode.TryLock()
                        nodelist.Add(readNode.NodeID)
                        readNode.ReadOnlyUnlock()
                    Next

                    trans = myDB.PrepareTransaction("ImportBranches")
                    trans.OverrideLicenseCheck = True

                    trans.Begin()
                    ' If duplication returns False, the half-built project is dropped and the
                    ' result set to 0, so the caller sees the failure even though no exception was
                    ' raised.
                    If Not myDB.TreeModel.DuplicateBranches(trans, nodelist, myDB.Properties.RootNode, Nothing, Nothing, TreeModel.DuplicateModeEnum.DuplicateItem, sourceDB, False) Then
                        myDB.SqlServerConnection.DeleteProject()
                        newStructureId = 0
                    Else
                        trans.Commit()
                    End If
                End If


            Catch ex As Exception
                ' Rollback is attempted only while the transaction is still running. The new
                ' project is then deleted, both structures closed and the original exception rethrown.
                If Not trans Is Nothing AndAlso trans.Running Then
                    trans.Rollback()
                End If
                myDB.SqlServerConnection.DeleteProject()
                myDB.CloseStructure()
                myDB = Nothing
                sourceDB.CloseStructure()
                sourceDB = Nothing
                Throw
            End Try

            ' On the normal path the target is closed here. The source is closed below in both the
            ' success case and the case where the blank structure was not prepared.
            myDB.CloseStructure()
            myDB = Nothing
        End If
        sourceDB.CloseStructure()
        sourceDB = Nothing
        Return newStructureId
    End Function

    ''' <summary>
    ''' Clears the flags that CreateDB, AddUser, RemoveUser and GetLogin report through, so stale
    ''' values from an earlier call are not read as current.
    ''' </summary>
    Protected Sub ResetResultValues()
        myCallerSuppressMessage = False
        myResult = ResultEnum.OK
        myException = Nothing
    End Sub

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket so the name cannot end the
    ''' identifier early. For example, "my]db" becomes "[my]]db]".
    ''' </summary>
    Private Shared Function QuoteSqlName(ByVal name As String) As String
        Return "[" & Replace(name, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Creates the physical database through SQL-DMO if it is missing, then opens it through DbMain
    ''' to build the project structure. An existing database that already has a structure gets an
    ''' information box and returns False with CallerSuppressMessage set. An existing empty one is
    ''' used only if the user answers Yes. Returns True only when CreateDBStructure succeeds.
    ''' </summary>
    Public Function CreateDB(ByVal DatabaseName As String, ByVal Provider As String, ByRef progressUI As IProgressUI) As Boolean
        ' Create db
        Dim SqlDatabase1 As Database = Nothing
        Dim SqlDbFile As New DBFile
        Dim SqlLogFile As New SQLDMO.LogFile
        Dim DBexists As Boolean

        ResetResultValues()

        Try
            progressUI.UpdateProgress(1)
            Try
                ' A failed lookup is swallowed, which leaves SqlDatabase1 as Nothing; that is how
                ' a missing database is detected.
                SqlDatabase1 = mySqlServer.Databases.Item(DatabaseName)
            Catch
            End Try

            If Not SqlDatabase1 Is Nothing Then
                DBexists = True
            Else
                SqlDatabase1 = New Database
                SqlDatabase1.Name = DatabaseName

                SqlDbFile.Name = DatabaseName
                ' For example, DatabaseName "Proj" gives SQLDataRoot & "\DATA\Proj_Data.mdf", and
                ' the log below becomes "Proj_Log.ldf" with the logical name "ProjLog".
                SqlDbFile.PhysicalName = mySqlServer.Registry.SQLDataRoot + "\DATA\" + DatabaseName + "_Data.mdf"
                SqlDbFile.PrimaryFile = True
                ' The sizes are in megabytes: 4 MB of data growing in 1 MB steps, and a 2 MB log.
                SqlDbFile.Size = 4

                SqlDbFile.FileGrowthType = SQLDMO_GROWTH_TYPE.SQLDMOGrowth_MB
                SqlDbFile.FileGrowth = 1

                SqlDatabase1.FileGroups.Item("PRIMARY").DBFiles.Add(SqlDbFile)

                SqlLogFile.Name = DatabaseName + "Log"
                SqlLogFile.PhysicalName = mySqlServer.Registry.SQLDataRoot + "\DATA\" + DatabaseName + "_Log.ldf"

                SqlLogFile.Size = 2

                SqlDatabase1.TransactionLog.LogFiles.Add(SqlLogFile)
                mySqlServer.Databases.Add(SqlDatabase1)
                ' The SQL-DMO connection is closed and reopened with the stored credentials before
                ' the database is opened through DbMain below.
                Reconnect()
                SqlDbFile = Nothing
                SqlLogFile = Nothing
            End If
            SqlDatabase1 = Nothing
        Catch ex As Exception
            AppServices.DebugDisplayException(myWindow, ex, NormDebug, False)
            Return False
        End Try

        myDB = New DbMain(myWindow, False)
        If myDB.SqlServerConnection.PrepareConnection(myServerName, DatabaseName, Provider, progressUI, False) Then
            Try

                Dim StructureExists As Boolean = SqlDBTools.DbStructureExists(myDB)

                If DBexists Then
                    If StructureExists Then

                        AppServices.MsgBox2(myWindow, GetString("SqlServerCreateDbExists", myServerName, DatabaseName), MsgBoxStyle.Information, GetString("SqlServerMgrLblCreateNewDB"))
                        myCallerSuppressMessage = True
                        ' The jump lands on the label inside the Try, so Finally still closes the
                        ' connection. CreateDB stays False.
                        GoTo Exit_Function
                    End If
                End If

                If DBexists Then
                    If AppServices.MsgBox2(myWindow, GetString("SqlServerCreateEmptyDbExists", myServerName, DatabaseName), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GetString("SqlServerMgrLblCreateNewDB")) <> MsgBoxResult.Yes Then
                        ' Answering No returns False without setting CallerSuppressMessage.
                        GoTo Exit_Function
                    End If
                End If

                'Can isolation read committed snapshot?
                Dim SqlServerVersion As String = myDB.SqlServerConnection.SqlServerVersion

                ' Only a major version above 8 turns on snapshot isolation. The cut length is
                ' taken from the first dot in myProductVersion: with "9.00.1399" in both strings
                ' it is 1, giving "9", and 9 > 8.
                If Not String.IsNullOrEmpty(SqlServerVersion) AndAlso (CType(SqlServerVersion.Substring(0, myProductVersion.IndexOf(".")), Double) > 8) Then

                    myDB.AdoCon.Execute("ALTER DATABASE " & QuoteSqlName(DatabaseName) & " SET ALLOW_SNAPSHOT_ISOLATION ON")
                    myDB.AdoCon.Execute("ALTER DATABASE " & QuoteSqlName(DatabaseName) & " SET READ_COMMITTED_SNAPSHOT ON")
                End If

                ' The version stamps are written only after the structure is built. If
                ' CreateDBStructure returns False, CreateDB stays False and no version is stored.
                If SqlDBTools.CreateDBStructure(myDB) Then
                    Dim latestversion As String = myDB.SqlServerConnection.getLatestDBVersion
                    myDB.SqlServerConnection.setDBVersion(latestversion)

                    myDB.SqlServerConnection.MinViewerVersion = "4.00.0000"

                    CreateDB = True
                End If
Exit_Function:
            Finally
                myDB.SqlServerConnection.CloseConnection()
            End Try
        Else
            ' Lets the caller tell a failed DbMain connection apart from the other reasons
            ' CreateDB can return False.
            myResult = ResultEnum.DbMainConnectionFailed
            CreateDB = False
        End If

        myDB = Nothing
        GC.Collect()
    End Function
    ''' <summary>
    ''' Drops the database if the collection lookup finds it. If the lookup raises for an unknown
    ''' name, the Catch reports it and returns False.
    ''' </summary>
    Public Function DeleteDB(ByVal DatabaseName As String, ByRef progressUI As IProgressUI) As Boolean
        Try
            If Not mySqlServer.Databases.Item(DatabaseName) Is Nothing Then
                mySqlServer.Databases.Item(DatabaseName).Remove()
            End If
        Catch ex As Exception
            AppServices.DebugDisplayException(myWindow, ex, NormDebug, False)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the database through DbMain and runs SqlDBTools.ConvertDatabase with a progress UI and
    ''' hourglass shown. Finally closes the connection and hides both whatever happens, and an
    ''' exception leaves the result False. If PrepareConnection fails, it returns at once without
    ''' starting the UI.
    ''' </summary>
    Public Function ConvertDB(ByVal DatabaseName As String, ByVal Provider As String, ByVal progressUI As IProgressUI) As Boolean
        myDB = New DbMain(myWindow, False)
        Dim upgradeOk As Boolean = False

        If Not myDB.SqlServerConnection.PrepareConnection(myServerName, DatabaseName, Provider, progressUI, True) Then
            Return False
        End If

        progressUI.BeginUI(True)

        AppServices.HourglassShow()
        Try
            upgradeOk = SqlDBTools.ConvertDatabase(myDB, progressUI)

        Catch ex As Exception
            AppServices.DebugDisplayException(myWindow, ex, NormDebug, False)
        Finally
            myDB.SqlServerConnection.CloseConnection()
            myDB = Nothing
            GC.Collect()
            progressUI.EndUI()
            AppServices.HourglassHide()
        End Try

        Return upgradeOk
    End Function

    ''' <summary>
    ''' Returns True whenever the collection lookup does not raise.
    ''' </summary>
    Public Function isDBExistend(ByVal DatabaseName As String) As Boolean
        Dim sqlDatabase As Database
        Try
            sqlDatabase = mySqlServer.Databases.Item(DatabaseName)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the database contains a table named "Information". A failed table
    ''' lookup returns False; a failed database lookup falls through the empty Catch and returns the
    ''' Boolean default, False.
    ''' </summary>
    Public Function isDBBlank(ByVal DatabaseName As String) As Boolean
        Dim sqlDatabase As Database
        Try
            sqlDatabase = mySqlServer.Databases.Item(DatabaseName)
            Try
                Dim tblTest As Table
                tblTest = sqlDatabase.Tables.Item("Information")
                Return True
            Catch ex As Exception
                Return False
            Finally
                sqlDatabase = Nothing
            End Try
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Drops any user with this name first, ignoring errors, so adding again rebuilds the grants
    ''' from scratch. It then makes sure the login exists and is not a sysadmin, and creates the
    ''' user. It returns False when the database is missing, the login check fails or the user
    ''' cannot be added.
    ''' </summary>
    Public Function AddUser(ByVal user As String, ByVal userReadOnly As Boolean, ByVal login As String, ByVal DatabaseName As String, Optional ByVal LoginType As String = "WinNTGroup") As Boolean
        Dim ok As Boolean = True
        Dim database As Database
        Dim newUser As User
        ResetResultValues()

        Try
            database = mySqlServer.Databases.Item(DatabaseName)
        Catch ex As Exception
            myException = ex
            Return False
        End Try

        Try
            database.Users.Remove(user)
        Catch
        End Try

        If Not EnsureExistsLogin(login) Then
            Return False
        End If
        newUser = CreateUser(database, user, userReadOnly, login)
        Return (Not (newUser Is Nothing))
    End Function
    ''' <summary>
    ''' Searches column 1 of EnumAccountInfo for the login, ignoring case, and fetches its Login
    ''' object when found. Otherwise it adds a new Windows login. Either way, a login in the
    ''' sysadmin role yields False with an exception stored, even when the login was just added.
    ''' </summary>
    Protected Function EnsureExistsLogin(ByVal login As String) As Boolean
        Dim sqlLogin As Login = Nothing
        Try
            Dim qryResults As QueryResults
            Dim rows, i As Integer
            Dim val As String
            qryResults = mySqlServer.EnumAccountInfo
            rows = qryResults.Rows
            For i = 1 To rows
                val = qryResults.GetColumnString(i, 1)
                If String.Compare(login.ToUpper, val.ToUpper) = 0 Then
                    sqlLogin = mySqlServer.Logins.Item(login)
                    Exit For
                End If
            Next
        Catch exp As Exception
            myException = exp
            Return False
        End Try


        'Create the login if it does not exist yet.
        If sqlLogin Is Nothing Then
            sqlLogin = New Login
            sqlLogin.Name = login
            sqlLogin.Type = SQLDMO_LOGIN_TYPE.SQLDMOLogin_NTUser

            ' The text after the first backslash is matched against the server's domain groups to
            ' choose group or user type. "CORP\Editors" gives "Editors"; a name with no backslash
            ' is used whole, because IndexOf returns -1.
            Dim domain As String = login.Substring(login.IndexOf("\") + 1).Trim

            Dim qryResults As QueryResults
            Dim rows, i As Integer
            Dim val As String

            qryResults = mySqlServer.EnumNTDomainGroups
            rows = qryResults.Rows
            For i = 1 To rows
                val = qryResults.GetColumnString(i, 1)
                If String.Compare(domain.ToUpper, val.ToUpper) = 0 Then
                    sqlLogin.Type = SQLDMO_LOGIN_TYPE.SQLDMOLogin_NTGroup
                    Exit For
                End If
            Next

            mySqlServer.Logins.Add(sqlLogin)
        End If

        ' The exception is thrown and caught at once only so that myException holds a raised
        ' exception with this message.
        If sqlLogin.IsMember("sysadmin") Then
            Try
                Throw New Exception("Administrator can not be modified")
            Catch exp As Exception
                myException = exp
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Adds a user mapped to the login and puts it in db_datareader. A writer also joins
    ''' db_datawriter; a read-only user instead gets insert, update and delete on the Information
    ''' table only. A failed Add returns Nothing with the exception stored, but errors in the role
    ''' and grant steps reach the caller.
    ''' </summary>
    Protected Function CreateUser(ByVal SqlDatabase As Database, ByVal user As String, ByVal userReadOnly As Boolean, ByVal login As String) As User
        Dim usr As User
        Try
            usr = New User
            usr.Name = user
            usr.Login = login
            SqlDatabase.Users.Add(usr)
        Catch ex As Exception
            myException = ex
            Return Nothing
        End Try

        'Mit grant-functions hinzufügen
        Dim DBRole As DatabaseRole
        DBRole = SqlDatabase.DatabaseRoles.Item("db_datareader")
        DBRole.AddMember(user)
        If userReadOnly Then
            Dim tmpTable As Table
            tmpTable = SqlDatabase.Tables.Item("Information")
            tmpTable.Grant(SQLDMO_PRIVILEGE_TYPE.SQLDMOPriv_Insert, user)
            tmpTable.Grant(SQLDMO_PRIVILEGE_TYPE.SQLDMOPriv_Update, user)
            tmpTable.Grant(SQLDMO_PRIVILEGE_TYPE.SQLDMOPriv_Delete, user)
        Else
            DBRole = SqlDatabase.DatabaseRoles.Item("db_datawriter")
            DBRole.AddMember(user)
        End If
        Return usr
    End Function

    ''' <summary>
    ''' Returns False if the database is missing, and True if the user is already gone. When
    ''' removeLogin is set, the login is also dropped, with errors ignored, but only if it is not a
    ''' sysadmin and each of its database mappings names this database.
    ''' </summary>
    Public Function RemoveUser(ByVal user As String, ByVal removeLogin As Boolean, ByVal DatabaseName As String) As Boolean
        Dim bOK As Boolean = True
        Dim SqlDatabase As Database
        Dim SqlUser As User
        Dim qryResults As QueryResults
        Dim row, rows As Integer
        Dim val As String
        Dim ZbLogin As New Login
        Dim Singular As Boolean = True

        ResetResultValues()

        Try
            SqlDatabase = mySqlServer.Databases.Item(DatabaseName)
        Catch ex As Exception
            Return False
        End Try

        Try
            SqlUser = SqlDatabase.Users.Item(user)
        Catch ex As Exception
            Return True
        End Try

        If removeLogin Then
            Dim loginName As String = SqlUser.Login
            ZbLogin = mySqlServer.Logins.Item(loginName)
            If ZbLogin.IsMember("sysadmin") Then
                Singular = False
            End If

            qryResults = ZbLogin.EnumDatabaseMappings
            rows = qryResults.Rows

            For row = 1 To rows
                val = qryResults.GetColumnString(row, 2)
                ' The comparison is case-sensitive. A login mapped to both "ProjA" and "ProjB"
                ' finds "ProjB" while removing from "ProjA", so the login is kept.
                If String.Compare(val, DatabaseName) <> 0 Then
                    Singular = False
                    Exit For
                End If
            Next

            If Singular Then
                Try
                    mySqlServer.Logins.Item(loginName).Remove()
                Catch ex As Exception

                End Try

            End If
        End If

        Try
            SqlDatabase.Users.Item(user).Remove()
            bOK = True
        Catch exp As Exception
            myException = exp
            bOK = False
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' Returns Nothing when the database is missing or the user has no login name, "" when the user
    ''' does not exist, and the login name otherwise.
    ''' </summary>
    Public Function GetLogin(ByVal user As String, ByVal DatabaseName As String) As String
        ResetResultValues()
        Dim SqlDatabase As Database
        Dim SqlUser As User
        Dim loginName As String
        Try
            SqlDatabase = mySqlServer.Databases.Item(DatabaseName)
        Catch ex As Exception
            Return Nothing
        End Try

        Try
            SqlUser = SqlDatabase.Users.Item(user)

        Catch ex As Exception
            Return ""
        End Try

        loginName = SqlUser.Login
        If (String.IsNullOrEmpty(loginName)) Then
            Return Nothing
        Else
            Return loginName
        End If

    End Function


End Class
End Namespace
