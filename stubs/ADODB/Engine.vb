' Stand-in for ADO (ADODB): the parts of the engine under the ADO objects. SQLite functions that
' give Jet's text semantics, the typing of column values, the folder that stands in for SQL Server,
' and the record locks between connections and processes.

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ADOX")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("JRO")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("SQLDMO")>

Namespace ADODB

    ''' <summary>Text comparison as Jet and a CI_AI server do it: case-insensitive, umlauts too.</summary>
    <SqliteFunction(Name:="JET", FuncType:=FunctionType.Collation)>
    Friend Class JetCollation
        Inherits SqliteFunction
        Public Overrides Function Compare(ByVal param1 As String, ByVal param2 As String) As Integer
            Return String.Compare(param1, param2, CultureInfo.InvariantCulture, CompareOptions.IgnoreCase Or CompareOptions.IgnoreNonSpace)
        End Function
    End Class

    ''' <summary>
    ''' LIKE with "%" and "_", and the character classes "[a-z]", "[!a-z]" and "[^a-z]" that Jet
    ''' and SQL Server accept ("[%]" is a literal "%"); case-insensitive beyond ASCII.
    ''' </summary>
    <SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetLike
        Inherits SqliteFunction
        Private Shared ReadOnly Patterns As New Dictionary(Of String, Regex)

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) OrElse IsDBNull(args(1)) OrElse args(0) Is Nothing OrElse args(1) Is Nothing Then Return DBNull.Value
            Dim pattern As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            Dim re As Regex = Nothing
            SyncLock Patterns
                If Not Patterns.TryGetValue(pattern, re) Then
                    re = New Regex(ToRegex(pattern), RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant Or RegexOptions.Singleline)
                    Patterns(pattern) = re
                End If
            End SyncLock
            Return If(re.IsMatch(Convert.ToString(args(1), CultureInfo.InvariantCulture)), 1, 0)
        End Function

        Private Shared Function ToRegex(ByVal pattern As String) As String
            Dim sb As New System.Text.StringBuilder("^")
            Dim i As Integer = 0
            While i < pattern.Length
                Dim c As Char = pattern(i)
                Dim close As Integer = If(c = "["c, pattern.IndexOf("]"c, i + 2), -1)
                If c = "%"c Then
                    sb.Append(".*")
                ElseIf c = "_"c Then
                    sb.Append(".")
                ElseIf close > 0 Then
                    Dim body As String = pattern.Substring(i + 1, close - i - 1)
                    Dim negate As Boolean = body.Length > 1 AndAlso (body(0) = "!"c OrElse body(0) = "^"c)
                    If negate Then body = body.Substring(1)
                    sb.Append(If(negate, "[^", "["))
                    For Each ch As Char In body
                        sb.Append(If(ch = "-"c, "-", Regex.Escape(ch.ToString()).Replace("]", "\]")))
                    Next
                    sb.Append("]")
                    i = close
                Else
                    sb.Append(Regex.Escape(c.ToString()))
                End If
                i += 1
            End While
            Return sb.Append("$").ToString()
        End Function
    End Class

    ''' <summary>Jet's Left$(text, n).</summary>
    <SqliteFunction(Name:="jet_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class JetLeft
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) OrElse args(0) Is Nothing Then Return DBNull.Value
            Dim s As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            Dim n As Integer = Convert.ToInt32(args(1))
            Return If(s.Length > n, s.Substring(0, n), s)
        End Function
    End Class

    ''' <summary>What a column holds, from its declared type.</summary>
    Friend Enum Kind
        Other
        Text
        Bool
        GuidText
        Int16
        Int32
        Int8
        Dbl
        Sgl
        Dat
        Binary
    End Enum

    Friend Module Engine

        ''' <summary>A new GUID in braces, upper case, as an SQL expression (column default).</summary>
        Friend Const NewGuidSql As String = "('{'||hex(randomblob(4))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(6))||'}')"

        Private mRegistered As Boolean

        Friend Sub Register()
            If mRegistered Then Return
            mRegistered = True
            SqliteFunction.RegisterFunction(GetType(JetCollation))
            SqliteFunction.RegisterFunction(GetType(JetLike))
            SqliteFunction.RegisterFunction(GetType(JetLeft))
        End Sub

        ''' <summary>
        ''' The folder that stands in for SQL Server: one sub-folder per server name, one file per
        ''' database. The setting is the environment variable ADODB_SERVER_FOLDER.
        ''' </summary>
        Friend Function ServerFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("ADODB_SERVER_FOLDER")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "sqlserver")
            Return folder
        End Function

        Friend Function ServerDatabasePath(ByVal server As String, ByVal database As String) As String
            Dim name As String = If(server, "").Trim()
            If name = "" OrElse name = "." OrElse name.Equals("(local)", StringComparison.OrdinalIgnoreCase) Then name = "local"
            For Each c As Char In Path.GetInvalidFileNameChars()
                name = name.Replace(c, "_"c)
            Next
            Return Path.Combine(Path.Combine(ServerFolder(), name), database & ".sqlite")
        End Function

        Friend Function KindOf(ByVal declared As String) As Kind
            Dim t As String = Regex.Replace(If(declared, "").ToUpperInvariant(), "[\[\]]|\(.*$", "").Trim()
            Select Case t
                Case "BIT", "YESNO", "BOOLEAN", "LOGICAL", "BOOL" : Return Kind.Bool
                Case "GUID", "UNIQUEIDENTIFIER" : Return Kind.GuidText
                Case "SHORT", "SMALLINT", "INTEGER2" : Return Kind.Int16
                Case "LONG", "INTEGER", "INT", "COUNTER", "AUTOINCREMENT", "INTEGER4" : Return Kind.Int32
                Case "BYTE", "TINYINT" : Return Kind.Int8
                Case "DOUBLE", "FLOAT", "NUMERIC", "REAL" : Return Kind.Dbl
                Case "SINGLE" : Return Kind.Sgl
                Case "DATETIME", "DATE", "TIME", "SMALLDATETIME" : Return Kind.Dat
                Case "OLEOBJECT", "LONGBINARY", "IMAGE", "BINARY", "VARBINARY", "BLOB", "GENERAL" : Return Kind.Binary
                Case "" : Return Kind.Other
            End Select
            If t.Contains("CHAR") OrElse t.Contains("TEXT") OrElse t = "MEMO" OrElse t = "NOTE" OrElse t = "STRING" Then Return Kind.Text
            Return Kind.Other
        End Function

        ''' <summary>The size in a declared type such as TEXT(200); memo and binary types are large.</summary>
        Friend Function SizeOf(ByVal declared As String) As Integer
            Dim m As Match = Regex.Match(If(declared, ""), "\(\s*(\d+)")
            If m.Success Then Return CInt(m.Groups(1).Value)
            Select Case KindOf(declared)
                Case Kind.Text : Return If(Regex.IsMatch(declared, "^\s*\[?(TEXT|VARCHAR|NVARCHAR|CHAR)\b", RegexOptions.IgnoreCase), 255, 1073741823)
                Case Kind.Bool, Kind.Int8 : Return 1
                Case Kind.Int16 : Return 2
                Case Kind.Int32, Kind.Sgl : Return 4
                Case Kind.GuidText : Return 16
                Case Else : Return 8
            End Select
        End Function

        ''' <summary>Text of a GUID as ADO gives it: braces, upper case.</summary>
        Friend Function GuidText(ByVal value As Object) As Object
            Dim g As Guid
            If TypeOf value Is Guid Then Return "{" & value.ToString().ToUpperInvariant() & "}"
            If TypeOf value Is Byte() AndAlso CType(value, Byte()).Length = 16 Then Return GuidText(New Guid(CType(value, Byte())))
            If TypeOf value Is String AndAlso Guid.TryParse(CStr(value), g) Then Return GuidText(g)
            Return value
        End Function

        ''' <summary>A value read from SQLite, or given by a caller, as ADO hands it out.</summary>
        Friend Function ToAdo(ByVal value As Object, ByVal k As Kind) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Select Case k
                Case Kind.Bool : Return Convert.ToBoolean(If(TypeOf value Is String, Val(value), value))
                Case Kind.GuidText : Return GuidText(value)
                Case Kind.Int16 : Return Convert.ToInt16(value, CultureInfo.InvariantCulture)
                Case Kind.Int32 : Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
                Case Kind.Int8 : Return Convert.ToByte(value, CultureInfo.InvariantCulture)
                Case Kind.Dbl : Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
                Case Kind.Sgl : Return Convert.ToSingle(value, CultureInfo.InvariantCulture)
                Case Kind.Dat
                    ' Dates are stored to the second: a date given keeps no more than a read gives.
                    Dim d As DateTime = If(TypeOf value Is String, DateTime.Parse(CStr(value), CultureInfo.InvariantCulture), Convert.ToDateTime(value))
                    Return d.AddTicks(-(d.Ticks Mod TimeSpan.TicksPerSecond))
                Case Kind.Text : Return If(TypeOf value Is Byte(), value, Convert.ToString(value, CultureInfo.InvariantCulture))
                Case Kind.Other
                    If TypeOf value Is Long AndAlso CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
            End Select
            Return value
        End Function

        ''' <summary>A value as it is stored: True as -1 (Jet) or 1 (server), dates as ISO text.</summary>
        Friend Function ToDb(ByVal value As Object, ByVal server As Boolean) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Boolean Then Return If(CBool(value), If(server, 1, -1), 0)
            If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf value Is Guid Then Return GuidText(value)
            If TypeOf value Is [Enum] Then Return Convert.ToInt32(value)
            Return value
        End Function

        ''' <summary>Reads one column of the current row, typed after its declared type.</summary>
        Friend Function ReadValue(ByVal reader As SqliteDataReader, ByVal i As Integer, ByVal k As Kind) As Object
            Dim v As Object
            Try
                v = reader.GetValue(i)
            Catch ex As FormatException
                v = DBNull.Value
            End Try
            Try
                Return ToAdo(v, k)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return v
            End Try
        End Function

        Friend Function Quote(ByVal name As String) As String
            Return "[" & name.Trim("["c, "]"c) & "]"
        End Function

    End Module

    ''' <summary>
    ''' The record locks and the exclusive opens of one database file in this process. Locks are
    ''' held per connection (session); other processes see them through byte-range locks on the
    ''' file "&lt;database&gt;.lck": byte 0 is taken by an exclusive open, one of the bytes 1-256 by
    ''' each process that has the file open, and a record lock takes a byte of its own above those.
    ''' </summary>
    Friend Class FileLocks
        Private Const Slots As Integer = 256
        Private Shared ReadOnly Files As New Dictionary(Of String, FileLocks)
        Private ReadOnly mPath As String
        Private ReadOnly mUsers As New List(Of Connection)
        Private ReadOnly mHeld As New Dictionary(Of String, Connection)
        Private mExclusive As Connection
        Private mStream As FileStream

        Private Sub New(ByVal path As String)
            mPath = path
        End Sub

        ''' <summary>Registers a connection on the file; Nothing when an exclusive open prevents it.</summary>
        Friend Shared Function Attach(ByVal path As String, ByVal conn As Connection, ByVal exclusive As Boolean) As FileLocks
            SyncLock Files
                Dim f As FileLocks = Nothing
                If Not Files.TryGetValue(path, f) Then f = New FileLocks(path)
                If f.mExclusive IsNot Nothing OrElse (exclusive AndAlso f.mUsers.Count > 0) Then Return Nothing
                If f.mUsers.Count = 0 AndAlso Not f.OpenStream(exclusive) Then Return Nothing
                f.mUsers.Add(conn)
                If exclusive Then f.mExclusive = conn
                Files(path) = f
                Return f
            End SyncLock
        End Function

        Private Function OpenStream(ByVal exclusive As Boolean) As Boolean
            Try
                mStream = New FileStream(mPath & ".lck", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite Or FileShare.Delete)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                mStream = Nothing
                Return True
            End Try
            If exclusive Then
                If TryRange(0, Slots + 1) Then Return True
            ElseIf TryRange(0, 1) Then
                mStream.Unlock(0, 1)
                For slot As Integer = 1 To Slots
                    If TryRange(slot, 1) Then Return True
                Next
            End If
            mStream.Dispose()
            mStream = Nothing
            Return False
        End Function

        Private Function TryRange(ByVal offset As Long, ByVal length As Long) As Boolean
            If mStream Is Nothing Then Return True
            Try
                mStream.Lock(offset, length)
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

        Friend Sub Detach(ByVal conn As Connection)
            SyncLock Files
                For Each key As String In New List(Of String)(mHeld.Keys)
                    If mHeld(key) Is conn Then Release(key, conn)
                Next
                mUsers.Remove(conn)
                If mExclusive Is conn Then mExclusive = Nothing
                If mUsers.Count > 0 Then Return
                Files.Remove(mPath)
                If mStream Is Nothing Then Return
                ' The lock file goes when no other process holds any byte of it.
                If TryRange(0, Integer.MaxValue) Then
                    Try
                        File.Delete(mPath & ".lck")
                    Catch ex As IOException
                    End Try
                End If
                mStream.Dispose()
                mStream = Nothing
            End SyncLock
        End Sub

        Private Shared Function Offset(ByVal key As String) As Long
            Dim h As UInteger = 2166136261UI
            For Each c As Char In key
                h = CUInt((CULng(h Xor AscW(c)) * 16777619UL) And &HFFFFFFFFUL)
            Next
            Return 1024L + (h And &H3FFFFFFFUI)
        End Function

        ''' <summary>Takes the lock of a record for a connection; False when another session holds it.</summary>
        Friend Function TryLock(ByVal key As String, ByVal conn As Connection) As Boolean
            SyncLock Files
                Dim owner As Connection = Nothing
                If mHeld.TryGetValue(key, owner) Then Return owner Is conn
                If Not TryRange(Offset(key), 1) Then Return False
                mHeld(key) = conn
                Return True
            End SyncLock
        End Function

        Friend Sub Release(ByVal key As String, ByVal conn As Connection)
            SyncLock Files
                Dim owner As Connection = Nothing
                If Not mHeld.TryGetValue(key, owner) OrElse owner IsNot conn Then Return
                mHeld.Remove(key)
                If mStream IsNot Nothing Then mStream.Unlock(Offset(key), 1)
            End SyncLock
        End Sub

        ''' <summary>True when a session other than conn holds the record; leaves no lock of its own behind.</summary>
        Friend Function Blocked(ByVal key As String, ByVal conn As Connection) As Boolean
            SyncLock Files
                Dim had As Boolean = mHeld.ContainsKey(key)
                If Not TryLock(key, conn) Then Return True
                If Not had Then Release(key, conn)
                Return False
            End SyncLock
        End Function

        Friend Shared Function Key(ByVal table As String, ByVal rowid As Long) As String
            Return table.Trim("["c, "]"c).ToLowerInvariant() & ":" & rowid
        End Function
    End Class

End Namespace
