' Holds the shared state of SqlServerConnection, the IConnection implementation for SQL Server.
' That state is the ADO connection and its open flag, server, database and provider, the active
' structure ID, and the outcome of the last open attempt, all filled in by the other parts of the
' class. StructureSQL rewrites a statement so it only touches rows of the active structure.
' SqlServerError wraps an ADO error for display and lookup, and ConnectResultEnum lists the open
' outcomes under two sets of names.
Imports System.Text.RegularExpressions
Imports ADODB

Namespace db
    Partial Public Class SqlServerConnection
        Implements IConnection

        Public Const UseSnapshotTransactionIsolation As Boolean = True
        Public Const XactSnapshot As Integer = 16777216

        Protected myConnection As Connection
        ''' <summary>
        ''' Tracked apart from the ADO object, set by OpenConnection and cleared by CloseConnection
        ''' or failed checks; ConnectionOpen reports it.
        ''' </summary>
        Protected myConnectionOpen As Boolean
        ''' <summary>
        ''' Short, like the IDs StructureRecords returns; DeleteProject sets it to -1 after removing
        ''' a structure.
        ''' </summary>
        Protected myActiveStructureId As Short
        Protected myDB As DbMain
        Protected myServer As String
        Protected myDatabaseName As String
        Protected myOleDbProvider As String
        Protected myStructorID As String
        ''' <summary>
        ''' Outcome and exception of the last open attempt, cleared by ResetResultValues at the
        ''' start of every OpenConnection.
        ''' </summary>
        Protected myConnectionResult As ConnectResultEnum
        Protected myException As Exception
        Protected myReadOnlyMedium As Boolean
        ''' <summary>
        ''' When True, a missing Information table makes opening fail with DbNoTables;
        ''' PrepareConnection can turn it off.
        ''' </summary>
        Protected myCheckTablesNoExistent As Boolean = True

        Public Const OPEN_STEPS As Integer = 20

        Public ReadOnly Property LastConnectionResult() As ConnectResultEnum
            Get
                Return myConnectionResult
            End Get
        End Property

        Public ReadOnly Property LastException() As Exception
            Get
                Return myException
            End Get
        End Property

        Protected Sub ResetResultValues()
            myConnectionResult = ConnectResultEnum.OK
            myException = Nothing
        End Sub

        Public ReadOnly Property OleDbProvider() As String
            Get
                Return myOleDbProvider
            End Get
        End Property

        'Adds the condition on the active structure to the WHERE clause of a SQL statement
        Public Function StructureSQL(ByVal s As String) As String
            Dim result As String
            Dim clauseEnd As Integer, condStart As Integer
            Dim condition As String

            ' Trailing semicolons and spaces are stripped so the clause search works on the bare
            ' statement and the final ; is not doubled.
            s = s.TrimEnd(";"c, " "c)
            ' Without WHERE the filter is appended, or put before GROUP BY, HAVING or ORDER BY: "SELECT * FROM Nodes" with
            ' ActiveStructureId 5 becomes "SELECT * FROM Nodes WHERE StructureID = 5;". This is a
            ' plain substring test, so "where" inside a name or literal also counts.
            If Not s.ToLower.Contains("where") Then
                clauseEnd = s.ToLower.IndexOf("group by")
                If clauseEnd = -1 Then clauseEnd = s.ToLower.IndexOf("having")
                If clauseEnd = -1 Then clauseEnd = s.ToLower.IndexOf("order by")
                If clauseEnd = -1 Then clauseEnd = s.Length
                result = s.Substring(0, clauseEnd).TrimEnd & " WHERE StructureID = " & ActiveStructureId & " " & s.Substring(clauseEnd)
            Else
                ' With a WHERE, the condition up to GROUP BY, HAVING or ORDER BY is bracketed and
                ' ANDed with the filter. With ActiveStructureId 5, SELECT * FROM Nodes WHERE ID =
                ' 3 ORDER BY Pos becomes SELECT * FROM Nodes WHERE (ID = 3) AND (StructureID = 5)
                ' ORDER BY Pos;. Only the first where counts, and +5 skips its letters.
                condStart = s.ToLower.IndexOf("where") + 5
                condition = s.Substring(condStart)
                clauseEnd = condition.ToLower.IndexOf("group by")
                If clauseEnd = -1 Then
                    clauseEnd = condition.ToLower.IndexOf("having")
                End If
                If clauseEnd = -1 Then
                    clauseEnd = condition.ToLower.IndexOf("order by")
                End If
                If clauseEnd = -1 Then
                    clauseEnd = condition.Length
                End If
                condition = condition.Substring(0, clauseEnd)
                condition = "(" & condition.Trim & ")"
                condition = condition & " AND (StructureID = " & ActiveStructureId & ")"
                result = s.Substring(0, condStart) & " " & condition
                ' A trailing clause was found after the condition, so it is appended again;
                ' otherwise clauseEnd equals the condition length and nothing follows.
                If clauseEnd < s.Length - condStart Then
                    result = result & " " & s.Substring(condStart + clauseEnd)
                End If
            End If
            Return result.Trim & ";"
        End Function

        Public Property ActiveStructureId() As Short
            Get
                Return myActiveStructureId
            End Get
            Set(ByVal value As Short)
                myActiveStructureId = value
            End Set
        End Property

        ''' <summary>
        ''' Opens a fresh read-only StructureRecords each call and returns the active structure's
        ''' name, or Nothing when the structure has no row.
        ''' </summary>
        Public Function GetActiveStructureName() As String
            Dim structRecords As New StructureRecords(Me, False)
            If structRecords.FindCurrentStructure Then
                Return structRecords.getStructureName
            End If
            Return Nothing
        End Function

        Public Function GetActiveStructureCategory() As String
            Dim structRecords As New StructureRecords(Me, False)
            If structRecords.FindCurrentStructure Then
                Return structRecords.getCategory
            End If
            Return Nothing
        End Function

        Public ReadOnly Property AdoCon() As Connection Implements IConnection.AdoCon
            Get
                Return myConnection
            End Get
        End Property

        Public ReadOnly Property Server() As String
            Get
                Return myServer
            End Get
        End Property

        Public ReadOnly Property DatabaseName() As String
            Get
                Return myDatabaseName
            End Get
        End Property

        Public ReadOnly Property OpenSteps() As Integer Implements IConnection.OpenSteps
            Get
                Return OPEN_STEPS
            End Get
        End Property

        Public ReadOnly Property ConnectionOpen() As Boolean Implements IConnection.ConnectionOpen
            Get
                Return myConnectionOpen
            End Get
        End Property

        Public ReadOnly Property SupportsIdentityInsert() As Boolean Implements IConnection.SupportsIdentityInsert
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsServer() As Boolean Implements IConnection.IsServer
            Get
                Return True
            End Get
        End Property

        Public Class SqlServerError
            Inherits ADOError

            Protected myAdoError As ADODB.Error

            ''' <summary>
            ''' Key built from the server's native error number, for example native error 547 gives
            ''' sql547.
            ''' </summary>
            Public Overrides Function GetKey() As String
                Return "sql" & myAdoError.NativeError
            End Function

            Public Overrides Function ToString() As String

                Dim e As ADODB.Error, sb As New Text.StringBuilder

                e = myAdoError
                sb.Append("COM Error: " & e.Number & " (Hex " & e.Number.ToString("X") & ")" & vbCrLf)
                sb.Append("SQL Server Error: " & e.NativeError & " (Hex " & e.NativeError.ToString("X") & ")" & vbCrLf)
                sb.Append("Source: " & e.Source & vbCrLf)
                sb.Append("ODBC Error Code: " & e.SQLState & vbCrLf)
                sb.Append(e.Description)

                Return sb.ToString

            End Function

            ''' <summary>
            ''' Private, so instances come only from ConvertError, which always sets myAdoError.
            ''' </summary>
            Private Sub New()
            End Sub

            Public Shared Function ConvertError(ByVal aderr As ADODB.Error) As SqlServerError
                Dim e As New SqlServerError
                e.myAdoError = aderr
                Return e
            End Function

        End Class

        Public Enum ConnectResultEnum As Integer
            OK = 0
            ServerNotSpecified = 1
            ParseError = 2
            ServerNotReached = 3
            ServerOpenError = 4
            DbNonexistent = 5
            DbNoTables = 6
            DbVersionTooHigh = 7
            DbVersionTooLow = 8
            DbOpenError = 9
            SqlDmoNotInstalled = 10
            ''' <summary>
            ''' Catch-all result, also used by getConnectionFailedResult when a failure cannot be
            ''' classified.
            ''' </summary>
            Other = 255
            ' Names the callers use for the members above.
            SuccessOpen_0 = OK
            startingUp_1 = ServerNotSpecified
            SPECIFICATION = ServerNotSpecified
            PARSE = ParseError
            REACH = ServerNotReached
            OPEN = ServerOpenError
            NO_DATABASE = DbNonexistent
            NO_DATA_STRUCT = DbNoTables
            VERSION_HIGH = DbVersionTooHigh
            VERSION_LOW = DbVersionTooLow
            DATABASE_ERROR = DbOpenError
            SQL_DMO_NOT_INSTALLED = SqlDmoNotInstalled
        End Enum

    End Class

End Namespace
