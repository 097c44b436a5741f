' Stand-in for ADO (ADODB): Connection, its Properties and its Errors, over SQLite through
' Mono.Data.Sqlite. "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=<file>" opens that file as an
' SQLite database (an empty file is an empty database). The SQL Server providers (SQLOLEDB,
' sqlncli) open the file "<Database>.sqlite" in the folder named after "Server" under the server
' folder (see Engine.ServerFolder); there is no authentication. Failures throw a COMException and
' fill Errors with the numbers the provider gives: the DAO number in SQLState for Jet, the native
' SQL Server number for the server.
Namespace ADODB

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object

        Public ReadOnly Property Type As Integer
            Get
                Return CInt(Microsoft.VisualBasic.VarType(Value))
            End Get
        End Property

        ''' <summary>Readable and writable (adPropRead Or adPropWrite).</summary>
        Public ReadOnly Property Attributes As Integer
            Get
                ' Every property reports 1536 here, whatever it is, where ADO reports the
                ' attributes that the provider gives each property.
                Return 1536
            End Get
        End Property
    End Class

    ''' <summary>A property bag; a property that is asked for and missing is added.</summary>
    Public Class Properties
        Implements IEnumerable
        Private ReadOnly mItems As New List(Of [Property])

        Default Public ReadOnly Property Item(ByVal Index As Object) As [Property]
            Get
                ' An integer index out of range throws the list's ArgumentOutOfRangeException
                ' here, not the COM error that ADO raises.
                If TypeOf Index Is Integer Then Return mItems(CInt(Index))
                For Each p As [Property] In mItems
                    If String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return p
                Next
                Dim added As New [Property] With {.Name = CStr(Index)}
                mItems.Add(added)
                Return added
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Class [Error]
        Public Property Number As Integer
        Public Property NativeError As Integer
        Public Property SQLState As String
        Public Property Description As String
        Public Property Source As String
    End Class

    ''' <summary>
    ''' Has no Clear or Refresh method, unlike ADO's Errors collection; Connection empties the list
    ''' itself in Open, Execute and Fail.
    ''' </summary>
    Public Class Errors
        Implements IEnumerable
        Friend ReadOnly List As New List(Of [Error])

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As [Error]
            Get
                Return List(Index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Connection
        Private ReadOnly mProperties As New Properties()
        Private ReadOnly mErrors As New Errors()
        Private mMode As ConnectModeEnum
        Friend Db As SqliteConnection
        Friend IsServer As Boolean
        Friend FilePath As String
        Friend Locks As FileLocks
        Friend Level As Integer
        ''' <summary>How many statements that may change data have run (see Recordset.GetValue).</summary>
        Friend Writes As Integer
        ''' <summary>Columns and base tables of the queries run, by the shape of their text.</summary>
        Friend ReadOnly Shapes As New Dictionary(Of String, RowStore)

        Public Property ConnectionString As String = ""
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property IsolationLevel As IsolationLevelEnum = IsolationLevelEnum.adXactReadCommitted

        ''' <summary>The mode asked for; after Open, the mode granted.</summary>
        Public Property Mode As ConnectModeEnum
            Get
                Return mMode
            End Get
            Set(ByVal value As ConnectModeEnum)
                mMode = value
                mProperties("Mode").Value = value
            End Set
        End Property

        Public ReadOnly Property Properties As Properties
            Get
                Return mProperties
            End Get
        End Property

        Public ReadOnly Property Errors As Errors
            Get
                Return mErrors
            End Get
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return If(Db Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        ''' <summary>
        ''' Takes no arguments, unlike ADO's Open with its optional connection string, user,
        ''' password and options, so ConnectionString and Mode must be set before the call.
        ''' </summary>
        Public Sub Open()
            Engine.Register()
            mErrors.List.Clear()
            If Db IsNot Nothing Then Throw Fail(3705, 3705, "Operation is not allowed when the object is open.")
            Dim parts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each pair As String In ConnectionString.Split(";"c)
                Dim eq As Integer = pair.IndexOf("="c)
                If eq > 0 Then parts(pair.Substring(0, eq).Trim()) = pair.Substring(eq + 1).Trim()
            Next
            Dim provider As String = Nothing
            parts.TryGetValue("Provider", provider)
            IsServer = provider IsNot Nothing AndAlso Regex.IsMatch(provider, "^(SQLOLEDB|sqlncli)", RegexOptions.IgnoreCase)
            If IsServer Then
                Dim server As String = Nothing, database As String = Nothing
                parts.TryGetValue("Server", server)
                If Not parts.TryGetValue("Database", database) Then parts.TryGetValue("Initial Catalog", database)
                FilePath = ServerDatabasePath(server, database)
                If Not File.Exists(FilePath) Then Throw Fail(3024, 4060, "Cannot open database """ & database & """ requested by the login. The login failed.")
            Else
                parts.TryGetValue("Data Source", FilePath)
                If String.IsNullOrEmpty(FilePath) OrElse Not File.Exists(FilePath) Then Throw Fail(3024, 4060, "Could not find file '" & FilePath & "'.")
            End If
            FilePath = Path.GetFullPath(FilePath)

            Dim writable As Boolean = (File.GetAttributes(FilePath) And FileAttributes.ReadOnly) = 0
            If writable Then
                Try
                    Using probe As New FileStream(FilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    End Using
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    writable = False
                End Try
            End If
            Dim access As ConnectModeEnum = mMode And ConnectModeEnum.adModeReadWrite
            If (access And ConnectModeEnum.adModeWrite) <> 0 AndAlso Not writable Then Throw Fail(3051, 3906, "The file '" & FilePath & "' is read-only or cannot be opened for writing.")
            If access = 0 Then access = If(writable, ConnectModeEnum.adModeReadWrite, ConnectModeEnum.adModeRead)
            Dim exclusive As Boolean = (mMode And ConnectModeEnum.adModeShareExclusive) = ConnectModeEnum.adModeShareExclusive

            Locks = FileLocks.Attach(FilePath, Me, exclusive)
            If Locks Is Nothing Then Throw Fail(3045, 4060, "Could not use '" & FilePath & "'; file already in use.")
            Try
                Db = New SqliteConnection("Data Source=" & FilePath & ";Default Timeout=2" & If(access = ConnectModeEnum.adModeRead, ";Read Only=True", ""))
                Db.Open()
            Catch ex As Exception
                Db = Nothing
                Locks.Detach(Me)
                Locks = Nothing
                Throw Fail(ex)
            End Try
            Mode = (mMode And Not ConnectModeEnum.adModeReadWrite) Or access
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Throw Fail(3704, 3704, "Operation is not allowed when the object is closed.")
            Db.Dispose()
            Db = Nothing
            Level = 0
            Locks.Detach(Me)
            Locks = Nothing
        End Sub

        ''' <summary>Runs a command; a SELECT comes back as an open read-only Recordset.</summary>
        Public Function Execute(ByVal CommandText As String) As Recordset
            mErrors.List.Clear()
            If Db Is Nothing Then Throw Fail(3704, 3704, "Operation is not allowed when the object is closed.")
            If Regex.IsMatch(CommandText, "^\s*SELECT\b", RegexOptions.IgnoreCase) Then
                Dim rs As New Recordset()
                rs.Open(CommandText, Me)
                Return rs
            End If
            For Each statement As String In Sql.Translate(CommandText, IsServer, Level)
                Run(statement)
            Next
            ' A statement that is not a SELECT gives Nothing here, where ADO's Execute gives a
            ' closed Recordset; the RecordsAffected and Options arguments of ADO's Execute are not
            ' offered at all.
            Return Nothing
        End Function

        ''' <summary>
        ''' Runs one translated statement. UPDATE and DELETE fail on rows another session has locked;
        ''' DROP INDEX finds the index by its Jet name; DROP COLUMN rebuilds the table where SQLite
        ''' can't drop the column in place.
        ''' </summary>
        Friend Sub Run(ByVal statement As String)
            If Regex.IsMatch(statement, "^\s*(CREATE|ALTER|DROP)\b", RegexOptions.IgnoreCase) Then Shapes.Clear()
            Try
                Dim m As Match = Regex.Match(statement, "^DELETE\s+FROM\s+(\[[^\]]+\]|\w+)\s*(WHERE\s+.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If Not m.Success Then m = Regex.Match(statement, "^UPDATE\s+(\[[^\]]+\]|\w+)\s+SET\s+(?:(?!\bFROM\b).)*?(WHERE\s+.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If m.Success Then
                    Using reader As SqliteDataReader = Query("SELECT rowid FROM " & m.Groups(1).Value & " " & m.Groups(2).Value)
                        While reader.Read()
                            If Locks.Blocked(FileLocks.Key(m.Groups(1).Value, reader.GetInt64(0)), Me) Then Throw LockedError()
                        End While
                    End Using
                End If
                m = Regex.Match(statement, "^DROP\s+INDEX\s+(\[[^\]]+\]|\w+)\s+ON\s+(\[[^\]]+\]|\w+)\s*$", RegexOptions.IgnoreCase)
                If m.Success Then
                    Dim index As String = FindIndex(m.Groups(2).Value, m.Groups(1).Value)
                    If index Is Nothing Then Throw Fail(3375, 3703, "Table '" & m.Groups(2).Value & "' has no index named '" & m.Groups(1).Value & "'.")
                    statement = "DROP INDEX " & Quote(index)
                End If
                m = Regex.Match(statement, "^ALTER\s+TABLE\s+(\[[^\]]+\]|\w+)\s+DROP\s+(?:COLUMN\s+)?(\[[^\]]+\]|\w+)\s*$", RegexOptions.IgnoreCase)
                Try
                    NonQuery(statement)
                Catch ex As SqliteException When m.Success
                    Dim column As String = m.Groups(2).Value.Trim("["c, "]"c)
                    RebuildTable(m.Groups(1).Value, Function(defs) defs.FindAll(Function(d) Not (Defines(d, column) OrElse Regex.IsMatch(d, "^\s*(CONSTRAINT|PRIMARY|UNIQUE)\b.*\b" & Regex.Escape(column) & "\b", RegexOptions.IgnoreCase))))
                End Try
            Catch ex As SqliteException
                Throw Fail(ex, statement)
            End Try
        End Sub

        Friend Sub NonQuery(ByVal statement As String, ParamArray args() As Object)
            Writes += 1
            Using cmd As SqliteCommand = Command(statement, args)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function Query(ByVal statement As String, ParamArray args() As Object) As SqliteDataReader
            Return Command(statement, args).ExecuteReader()
        End Function

        Friend Function Command(ByVal statement As String, ByVal args() As Object) As SqliteCommand
            Dim cmd As SqliteCommand = Db.CreateCommand()
            cmd.CommandText = statement
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, ToDb(args(i), IsServer)))
            Next
            Return cmd
        End Function

        ''' <summary>The SQLite name of a table's index given by its Jet name, or Nothing.</summary>
        Friend Function FindIndex(ByVal table As String, ByVal jetName As String) As String
            jetName = jetName.Trim("["c, "]"c)
            Using reader As SqliteDataReader = Query("SELECT name FROM pragma_index_list(@p0)", table.Trim("["c, "]"c))
                While reader.Read()
                    Dim name As String = reader.GetString(0)
                    If name.Equals(jetName, StringComparison.OrdinalIgnoreCase) OrElse name.StartsWith(jetName & "$", StringComparison.OrdinalIgnoreCase) Then Return name
                End While
            End Using
            Return Nothing
        End Function

        ''' <summary>
        ''' Recreates a table with the column and constraint definitions that change() leaves of its
        ''' CREATE TABLE statement, keeping the rows of the columns that remain, and the indexes that
        ''' still fit.
        ''' </summary>
        Friend Sub RebuildTable(ByVal table As String, ByVal change As Func(Of List(Of String), List(Of String)))
            table = table.Trim("["c, "]"c)
            Shapes.Clear()
            Dim createSql As String = Nothing
            Dim indexes As New List(Of String)
            Using reader As SqliteDataReader = Query("SELECT type, sql FROM sqlite_master WHERE tbl_name = @p0 AND sql IS NOT NULL", table)
                While reader.Read()
                    If reader.GetString(0) = "table" Then createSql = reader.GetString(1) Else indexes.Add(reader.GetString(1))
                End While
            End Using
            Dim open As Integer = createSql.IndexOf("("c)
            Dim defs As List(Of String) = change(Sql.SplitTopLevel(createSql.Substring(open + 1, createSql.LastIndexOf(")"c) - open - 1)))
            Dim columns As New List(Of String)
            Using reader As SqliteDataReader = Query("SELECT name FROM pragma_table_info(@p0)", table)
                While reader.Read()
                    Dim name As String = reader.GetString(0)
                    If defs.Exists(Function(d) Defines(d, name)) Then columns.Add(Quote(name))
                End While
            End Using
            Dim list As String = String.Join(", ", columns)
            NonQuery("SAVEPOINT rebuild")
            Try
                NonQuery("CREATE TABLE [" & table & "$new] (" & String.Join(", ", defs) & ")")
                NonQuery("INSERT INTO [" & table & "$new] (" & list & ") SELECT " & list & " FROM [" & table & "]")
                NonQuery("DROP TABLE [" & table & "]")
                NonQuery("ALTER TABLE [" & table & "$new] RENAME TO [" & table & "]")
                For Each index As String In indexes
                    Try
                        NonQuery(index)
                    Catch ex As SqliteException
                    End Try
                Next
                NonQuery("RELEASE rebuild")
            Catch ex As SqliteException
                NonQuery("ROLLBACK TO rebuild")
                NonQuery("RELEASE rebuild")
                Throw Fail(ex)
            End Try
        End Sub

        ''' <summary>True when a column definition of CREATE TABLE defines the named column.</summary>
        Friend Shared Function Defines(ByVal definition As String, ByVal column As String) As Boolean
            Return Regex.IsMatch(definition, "^\s*[\[""`]?" & Regex.Escape(column) & "[\]""`]?(\s|$)", RegexOptions.IgnoreCase)
        End Function

        Public Function BeginTrans() As Integer
            Try
                NonQuery(If(Level = 0, "BEGIN", "SAVEPOINT s" & (Level + 1)))
            Catch ex As SqliteException
                Throw Fail(ex)
            End Try
            Level += 1
            Return Level
        End Function

        Public Sub CommitTrans()
            If Level = 0 Then Throw Fail(3034, 3902, "You tried to commit or rollback a transaction without first beginning a transaction.")
            Try
                NonQuery(If(Level = 1, "COMMIT", "RELEASE s" & Level))
            Catch ex As SqliteException
                Throw Fail(ex)
            End Try
            Level -= 1
        End Sub

        Public Sub RollbackTrans()
            If Level = 0 Then Throw Fail(3034, 3903, "You tried to commit or rollback a transaction without first beginning a transaction.")
            Try
                NonQuery(If(Level = 1, "ROLLBACK", "ROLLBACK TO s" & Level & "; RELEASE s" & Level))
            Catch ex As SqliteException
                Throw Fail(ex)
            End Try
            Level -= 1
        End Sub

        ''' <summary>Fills Errors with one error and returns the COMException to throw.</summary>
        Friend Function Fail(ByVal jet As Integer, ByVal server As Integer, ByVal description As String) As COMException
            mErrors.List.Clear()
            mErrors.List.Add(New [Error] With {
                .Number = &H80004005, .Description = description,
                .NativeError = If(IsServer, server, jet),
                .SQLState = If(IsServer, If(server = 1222, "HYT00", "42000"), CStr(jet)),
                .Source = If(IsServer, "SQL Server stand-in", "Jet stand-in")})
            Return New COMException(description, &H80004005)
        End Function

        Friend Function LockedError() As COMException
            Return Fail(3260, 1222, "Could not update; currently locked by another session on this machine.")
        End Function

        ''' <summary>The COMException for a failure of SQLite; other exceptions pass unchanged.</summary>
        Friend Function Fail(ByVal ex As Exception, Optional ByVal statement As String = Nothing) As Exception
            Dim s As SqliteException = TryCast(ex, SqliteException)
            If s Is Nothing Then Return ex
            Dim text As String = s.Message.Replace(vbLf, " ") & If(statement Is Nothing, "", " (" & statement & ")")
            Select Case CInt(s.ErrorCode)
                Case 5, 6 : Return Fail(3218, 1222, "Could not update; currently locked. " & text)
                Case 8 : Return Fail(3027, 3906, "Cannot update. Database or object is read-only. " & text)
                Case 19
                    If text.Contains("UNIQUE") OrElse text.Contains("PRIMARY KEY") Then Return Fail(3022, 2627, "The changes were not successful because they would create duplicate values in the index or primary key. " & text)
                    If text.Contains("NOT NULL") Then Return Fail(3314, 515, "A field requires a value. " & text)
            End Select
            If text.Contains("no such table") Then Return Fail(3078, 208, "The table could not be found. " & text)
            Return Fail(3000, 50000, text)
        End Function

    End Class

End Namespace
