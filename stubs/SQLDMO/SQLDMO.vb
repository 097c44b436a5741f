' Stand-in for SQL-DMO (SQL Server administration objects) over the server folder of the ADODB
' stand-in: a server is the folder named after it, a database is the file "<name>.sqlite" in it.
' Logins, users, role members and grants are recorded in the server's "master.sqlite"; there is no
' real authentication, so every connect succeeds and no login is a member of a server role.
Namespace SQLDMO

    Public Enum SQLDMO_GROWTH_TYPE
        SQLDMOGrowth_MB = 0
        SQLDMOGrowth_Percent = 1
    End Enum

    Public Enum SQLDMO_LOGIN_TYPE
        SQLDMOLogin_NTUser = 0
        SQLDMOLogin_NTGroup = 1
        SQLDMOLogin_Standard = 2
    End Enum

    Public Enum SQLDMO_PRIVILEGE_TYPE
        SQLDMOPriv_Select = 1
        SQLDMOPriv_Insert = 2
        SQLDMOPriv_Update = 4
        SQLDMOPriv_Delete = 8
    End Enum

    ''' <summary>The records of one server, in its master.sqlite.</summary>
    Friend Class Master
        Friend ReadOnly Folder As String
        Private ReadOnly mServer As String

        Friend Sub New(ByVal server As String)
            mServer = server
            Folder = Path.GetDirectoryName(ADODB.Engine.ServerDatabasePath(server, "master"))
        End Sub

        Friend Function Open(ByVal database As String) As ADODB.Connection
            Dim c As New ADODB.Connection With {.ConnectionString = "Provider=SQLOLEDB;Server=" & mServer & ";Database=" & database & ";"}
            c.Open()
            Return c
        End Function

        ''' <summary>Runs one statement with parameters on master; a query's first column comes back.</summary>
        Friend Function Run(ByVal statement As String, ParamArray args() As Object) As List(Of Object())
            Directory.CreateDirectory(Folder)
            If Not File.Exists(Path.Combine(Folder, "master.sqlite")) Then File.WriteAllBytes(Path.Combine(Folder, "master.sqlite"), New Byte() {})
            Dim c As ADODB.Connection = Open("master")
            Try
                c.NonQuery("CREATE TABLE IF NOT EXISTS Logins (Name TEXT COLLATE NOCASE, Type INTEGER);" &
                           "CREATE TABLE IF NOT EXISTS Users (Db TEXT COLLATE NOCASE, Name TEXT COLLATE NOCASE, Login TEXT);" &
                           "CREATE TABLE IF NOT EXISTS RoleMembers (Db TEXT COLLATE NOCASE, Role TEXT COLLATE NOCASE, Member TEXT COLLATE NOCASE);" &
                           "CREATE TABLE IF NOT EXISTS Grants (Db TEXT COLLATE NOCASE, TableName TEXT, Privilege INTEGER, Grantee TEXT COLLATE NOCASE)")
                Dim rows As New List(Of Object())
                Using reader As SqliteDataReader = c.Query(statement, args)
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        rows.Add(values)
                    End While
                End Using
                Return rows
            Finally
                c.Close()
            End Try
        End Function

        Friend Function Fail(ByVal text As String) As COMException
            Return New COMException("[SQL-DMO]" & text, &H80045510)
        End Function
    End Class

    Public Interface SQLServer
        Property LoginTimeout As Integer
        Property LoginSecure As Boolean
        ReadOnly Property Databases As Databases
        ReadOnly Property Logins As Logins
        ReadOnly Property Registry As Registry
        ReadOnly Property EnumVersionInfo As QueryResults
        ReadOnly Property EnumAccountInfo As QueryResults
        ReadOnly Property EnumNTDomainGroups As QueryResults
        Sub Connect(Optional ByVal ServerName As Object = Nothing, Optional ByVal Login As Object = Nothing, Optional ByVal Password As Object = Nothing)
        Sub DisConnect()
        Function ExecuteWithResults(ByVal Command As String) As QueryResults
    End Interface

    Public Class SQLServerClass
        Implements SQLServer
        Private mMaster As Master

        ''' <summary>
        ''' Both are kept but never read, so neither the timeout nor integrated security changes
        ''' what Connect does, unlike SQL-DMO.
        ''' </summary>
        Public Property LoginTimeout As Integer Implements SQLServer.LoginTimeout
        Public Property LoginSecure As Boolean Implements SQLServer.LoginSecure

        ''' <summary>Connects to the server folder, which is made when it is missing.</summary>
        Public Sub Connect(Optional ByVal ServerName As Object = Nothing, Optional ByVal Login As Object = Nothing, Optional ByVal Password As Object = Nothing) Implements SQLServer.Connect
            mMaster = New Master(CStr(ServerName))
            mMaster.Run("SELECT 1")
        End Sub

        Public Sub DisConnect() Implements SQLServer.DisConnect
            mMaster = Nothing
        End Sub

        Public ReadOnly Property Databases As Databases Implements SQLServer.Databases
            Get
                Return New Databases(mMaster)
            End Get
        End Property

        Public ReadOnly Property Logins As Logins Implements SQLServer.Logins
            Get
                Return New Logins(mMaster)
            End Get
        End Property

        Public ReadOnly Property Registry As Registry Implements SQLServer.Registry
            Get
                Return New Registry With {.SQLDataRoot = mMaster.Folder}
            End Get
        End Property

        ''' <summary>Rows of (index, name, internal value, text), as the server's version listing.</summary>
        Public ReadOnly Property EnumVersionInfo As QueryResults Implements SQLServer.EnumVersionInfo
            Get
                ' The values are fixed here, not read from the server as in SQL-DMO.
                Dim rows As New List(Of Object())
                Dim texts() As String = {"ProductName", "SQL Server stand-in", "ProductVersion", "9.00.5000.00", "Language", "English (United States)",
                    "Platform", Environment.OSVersion.Platform.ToString(), "Comments", "SQLite",
                    "CompanyName", "", "FileDescription", "SQL Server stand-in over SQLite", "FileVersion", "9.00.5000.00"}
                For i As Integer = 0 To texts.Length - 1 Step 2
                    rows.Add({i \ 2 + 1, texts(i), DBNull.Value, texts(i + 1)})
                Next
                Return New QueryResults(rows)
            End Get
        End Property

        Public ReadOnly Property EnumAccountInfo As QueryResults Implements SQLServer.EnumAccountInfo
            Get
                Return New QueryResults(mMaster.Run("SELECT Name, Type FROM Logins"))
            End Get
        End Property

        Public ReadOnly Property EnumNTDomainGroups As QueryResults Implements SQLServer.EnumNTDomainGroups
            Get
                ' Always empty, whereas SQL-DMO lists the groups of a Windows domain.
                Return New QueryResults(New List(Of Object()))
            End Get
        End Property

        Public Function ExecuteWithResults(ByVal Command As String) As QueryResults Implements SQLServer.ExecuteWithResults
            Dim c As ADODB.Connection = mMaster.Open("master")
            Try
                Dim rs As ADODB.Recordset = c.Execute(Command)
                Dim rows As New List(Of Object())
                Do While Not rs.EOF
                    Dim values(rs.Fields.Count - 1) As Object
                    For i As Integer = 0 To values.Length - 1
                        values(i) = rs.Fields(i).Value
                    Next
                    rows.Add(values)
                    rs.MoveNext()
                Loop
                Return New QueryResults(rows)
            Finally
                c.Close()
            End Try
        End Function
    End Class

    Public Class QueryResults
        Private ReadOnly mRows As List(Of Object())

        Friend Sub New(ByVal rows As List(Of Object()))
            mRows = rows
        End Sub

        Public ReadOnly Property Rows As Integer
            Get
                Return mRows.Count
            End Get
        End Property

        ''' <summary>Row and column count from 1.</summary>
        Public Function GetColumnString(ByVal Row As Integer, ByVal Column As Integer) As String
            Return Convert.ToString(mRows(Row - 1)(Column - 1))
        End Function
    End Class

    Public Class Registry
        Public Property SQLDataRoot As String
    End Class

    Public Class Databases
        Private ReadOnly mMaster As Master

        Friend Sub New(ByVal master As Master)
            mMaster = master
        End Sub

        ''' <summary>An existing database; an unknown name throws.</summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As Database
            Get
                If Not File.Exists(Path.Combine(mMaster.Folder, Index & ".sqlite")) Then Throw mMaster.Fail("Database '" & Index & "' does not exist.")
                Return New Database With {.Name = Index, .Server = mMaster}
            End Get
        End Property

        ''' <summary>
        ''' Only an empty file is made: the item's FileGroups and TransactionLog settings are not
        ''' read, where SQL-DMO creates the database with those files and sizes.
        ''' </summary>
        Public Sub Add(ByVal Item As Database)
            Dim file As String = Path.Combine(mMaster.Folder, Item.Name & ".sqlite")
            If IO.File.Exists(file) Then Throw mMaster.Fail("Database '" & Item.Name & "' already exists.")
            IO.File.WriteAllBytes(file, New Byte() {})
        End Sub
    End Class

    Public Class Database
        Friend Server As Master
        Private ReadOnly mFileGroups As New FileGroups()
        Private ReadOnly mLog As New TransactionLog()

        Public Property Name As String

        Public ReadOnly Property FileGroups As FileGroups
            Get
                Return mFileGroups
            End Get
        End Property

        Public ReadOnly Property TransactionLog As TransactionLog
            Get
                Return mLog
            End Get
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables With {.Database = Me}
            End Get
        End Property

        Public ReadOnly Property Users As Users
            Get
                Return New Users With {.Database = Me}
            End Get
        End Property

        Public ReadOnly Property DatabaseRoles As DatabaseRoles
            Get
                Return New DatabaseRoles With {.Database = Me}
            End Get
        End Property

        ''' <summary>Drops the database file with its users, role members and grants.</summary>
        Public Sub Remove()
            File.Delete(Path.Combine(Server.Folder, Name & ".sqlite"))
            For Each table As String In {"Users", "RoleMembers", "Grants"}
                Server.Run("DELETE FROM " & table & " WHERE Db = @p0", Name)
            Next
        End Sub
    End Class

    Public Class FileGroups
        ''' <summary>
        ''' Any name gives a new, empty FileGroup on each call; SQL-DMO gives the database's own
        ''' file group and throws on an unknown name.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As FileGroup
            Get
                Return New FileGroup()
            End Get
        End Property
    End Class

    ''' <summary>File placement means nothing to an SQLite file; the settings are only kept.</summary>
    Public Class FileGroup
        Public ReadOnly Property DBFiles As New DBFiles()
    End Class

    Public Class DBFiles
        Inherits List(Of DBFile)
    End Class

    Public Class DBFile
        Public Property Name As String
        Public Property PhysicalName As String
        Public Property PrimaryFile As Boolean
        Public Property Size As Integer
        Public Property FileGrowthType As SQLDMO_GROWTH_TYPE
        Public Property FileGrowth As Integer
    End Class

    Public Class TransactionLog
        Public ReadOnly Property LogFiles As New LogFiles()
    End Class

    Public Class LogFiles
        Inherits List(Of LogFile)
    End Class

    Public Class LogFile
        Public Property Name As String
        Public Property PhysicalName As String
        Public Property Size As Integer
    End Class

    Public Class Tables
        Friend Database As Database

        ''' <summary>A table of the database; an unknown name throws.</summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As Table
            Get
                Dim c As ADODB.Connection = Database.Server.Open(Database.Name)
                Try
                    Using reader As SqliteDataReader = c.Query("SELECT name FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", Index)
                        If Not reader.Read() Then Throw Database.Server.Fail("Table '" & Index & "' does not exist in database '" & Database.Name & "'.")
                    End Using
                Finally
                    c.Close()
                End Try
                Return New Table With {.Database = Database, .Name = Index}
            End Get
        End Property
    End Class

    Public Class Table
        Friend Database As Database
        Friend Name As String

        ''' <summary>
        ''' One row is stored, with GranteeNames as a single grantee and the privileges as one
        ''' number, and nothing is enforced on the table; SQL-DMO takes a multistring of grantees
        ''' and issues a real GRANT.
        ''' </summary>
        Public Sub Grant(ByVal Privileges As SQLDMO_PRIVILEGE_TYPE, ByVal GranteeNames As String)
            Database.Server.Run("INSERT INTO Grants (Db, TableName, Privilege, Grantee) VALUES (@p0, @p1, @p2, @p3)", Database.Name, Name, CInt(Privileges), GranteeNames)
        End Sub
    End Class

    Public Class Users
        Friend Database As Database

        Default Public ReadOnly Property Item(ByVal Index As String) As User
            Get
                Dim rows As List(Of Object()) = Database.Server.Run("SELECT Login FROM Users WHERE Db = @p0 AND Name = @p1", Database.Name, Index)
                If rows.Count = 0 Then Throw Database.Server.Fail("User '" & Index & "' does not exist in database '" & Database.Name & "'.")
                Return New User With {.Name = Index, .Login = Convert.ToString(rows(0)(0)), .Database = Database}
            End Get
        End Property

        ''' <summary>
        ''' The login is stored as given, with no check that such a login exists; SQL Server refuses
        ''' a user for an unknown login.
        ''' </summary>
        Public Sub Add(ByVal Item As User)
            If Database.Server.Run("SELECT 1 FROM Users WHERE Db = @p0 AND Name = @p1", Database.Name, Item.Name).Count > 0 Then Throw Database.Server.Fail("User '" & Item.Name & "' already exists.")
            Database.Server.Run("INSERT INTO Users (Db, Name, Login) VALUES (@p0, @p1, @p2)", Database.Name, Item.Name, Item.Login)
            Item.Database = Database
        End Sub

        Public Sub Remove(ByVal Index As String)
            Item(Index).Remove()
        End Sub
    End Class

    Public Class User
        Friend Database As Database
        Public Property Name As String
        Public Property Login As String

        ''' <summary>Drops the user with its role memberships and grants.</summary>
        Public Sub Remove()
            Database.Server.Run("DELETE FROM Users WHERE Db = @p0 AND Name = @p1", Database.Name, Name)
            Database.Server.Run("DELETE FROM RoleMembers WHERE Db = @p0 AND Member = @p1", Database.Name, Name)
            Database.Server.Run("DELETE FROM Grants WHERE Db = @p0 AND Grantee = @p1", Database.Name, Name)
        End Sub
    End Class

    Public Class DatabaseRoles
        Friend Database As Database

        ''' <summary>
        ''' Any name gives a role, with no check; SQL-DMO throws for a role the database does not
        ''' have.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As DatabaseRole
            Get
                Return New DatabaseRole With {.Database = Database, .Name = Index}
            End Get
        End Property
    End Class

    Public Class DatabaseRole
        Friend Database As Database
        Friend Name As String

        ''' <summary>
        ''' There is no check that the member is a user of the database; SQL Server refuses an
        ''' unknown member.
        ''' </summary>
        Public Sub AddMember(ByVal MemberName As String)
            Database.Server.Run("INSERT INTO RoleMembers (Db, Role, Member) VALUES (@p0, @p1, @p2)", Database.Name, Name, MemberName)
        End Sub
    End Class

    Public Class Logins
        Private ReadOnly mMaster As Master

        Friend Sub New(ByVal master As Master)
            mMaster = master
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As String) As Login
            Get
                Dim rows As List(Of Object()) = mMaster.Run("SELECT Name, Type FROM Logins WHERE Name = @p0", Index)
                If rows.Count = 0 Then Throw mMaster.Fail("Login '" & Index & "' does not exist.")
                Return New Login With {.Name = CStr(rows(0)(0)), .Type = CType(CInt(rows(0)(1)), SQLDMO_LOGIN_TYPE), .Server = mMaster}
            End Get
        End Property

        Public Sub Add(ByVal Item As Login)
            If mMaster.Run("SELECT 1 FROM Logins WHERE Name = @p0", Item.Name).Count > 0 Then Throw mMaster.Fail("Login '" & Item.Name & "' already exists.")
            mMaster.Run("INSERT INTO Logins (Name, Type) VALUES (@p0, @p1)", Item.Name, CInt(Item.Type))
            Item.Server = mMaster
        End Sub
    End Class

    Public Class Login
        Friend Server As Master
        Public Property Name As String
        Public Property Type As SQLDMO_LOGIN_TYPE

        ''' <summary>No login holds a server role here.</summary>
        Public Function IsMember(ByVal RoleName As String) As Boolean
            Return False
        End Function

        ''' <summary>Rows of (login, database, user, alias) for each database user of this login.</summary>
        Public ReadOnly Property EnumDatabaseMappings As QueryResults
            Get
                Return New QueryResults(Server.Run("SELECT Login, Db, Name, NULL FROM Users WHERE Login = @p0 COLLATE NOCASE", Name))
            End Get
        End Property

        Public Sub Remove()
            Server.Run("DELETE FROM Logins WHERE Name = @p0", Name)
        End Sub
    End Class

End Namespace
