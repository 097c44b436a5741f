' Probes what the current login may do and runs ADO transactions under SNAPSHOT isolation.
' GetUserPermissions, called from OpenConnection, tries test inserts inside a transaction that is
' always rolled back and sets myReadOnlyMedium and myInfoTableWritable from the outcome.
' BeginTrans, CommitTrans and RollbackTrans delegate to shared helpers that take the connection as
' a parameter, so DebugIsSnapshotTxEnabled can use them on a second connection. The debug
' functions read session values and check that a snapshot transaction really sees stable data.
Imports ADODB
Imports elvobex.lib


Namespace db
    Partial Public Class SqlServerConnection

        ''' <summary>
        ''' Cleared only when the Information table cannot be opened while tables are required;
        ''' IsUnlicensedReadOnly returns its negation.
        ''' </summary>
        Protected myInfoTableWritable As Boolean

        ''' <summary>
        ''' Returns False when the connection should not be used: no Information table while tables
        ''' are required (DbNoTables), or an error in the probe transaction (Other). A failed test
        ''' insert does not return False; it only sets myReadOnlyMedium.
        ''' </summary>
        Private Function GetUserPermissions() As Boolean

            Dim rs As Recordset

            myReadOnlyMedium = False
            myInfoTableWritable = True

            rs = CreateGenericRS(True)
            Try
                ' adCmdTableDirect opens the whole table by name; any failure is taken to mean the
                ' tables are missing.
                rs.Open("Information", , , , CommandTypeEnum.adCmdTableDirect)
            Catch ex As Exception
                rs = Nothing
                If myCheckTablesNoExistent Then
                    myConnectionResult = ConnectResultEnum.DbNoTables
                    myInfoTableWritable = False
                    myReadOnlyMedium = True
                    Return False
                Else
                    myReadOnlyMedium = False
                    Return True
                End If
            End Try

            Dim tx As Transaction = myDB.PrepareTransaction("Check Permissions")
            Try
                tx.Begin()

                Try
                    ' An empty row appended to Information tests insert permission; the rollback
                    ' in Finally removes it again.
                    rs.AddNew()
                    rs.Update()
                Catch exr As Exception
                    myReadOnlyMedium = True

                    Try
                        rs.CancelUpdate()
                    Catch

                    End Try
                End Try

                If Not myReadOnlyMedium Then
                    'Hat er eine Insert-Berechtigung?
                    rs.Close()
                    Try
                        rs.Open("Nodes", , , , CommandTypeEnum.adCmdTableDirect)
                        rs.AddNew()
                        Dim RandomGen As New Random()
                        ' A random ID makes a clash with an existing node unlikely; a clash would
                        ' fail the Update and count as missing insert permission.
                        Dim RootKnotenID As Integer = RandomGen.Next(Integer.MinValue, Integer.MaxValue)

                        rs.Fields.Item("id").Value = RootKnotenID
                        rs.Fields.Item("Fertile").Value = 0
                        rs.Fields.Item("Fertile").Value = 0
                        rs.Fields.Item("ListChildren").Value = 0
                        rs.Fields.Item("StructChildren").Value = 0
                        rs.Fields.Item("StructElem").Value = 0
                        rs.Fields.Item("ListElem").Value = 0
                        rs.Fields.Item("NodeStructureID").Value = 0
                        rs.Update()

                    Catch e As Exception
                        If NormDebug Then AppServices.MsgBox2(Nothing, e.ToString, MsgBoxStyle.OkOnly, Nothing)
                        myReadOnlyMedium = True
                        Try
                            rs.CancelUpdate()
                        Catch

                        End Try
                    End Try

                End If

            Catch exa As Exception
                If NormDebug Then AppServices.MsgBox2(Nothing, exa.ToString, MsgBoxStyle.OkOnly, Nothing)
                myException = exa
                myConnectionResult = ConnectResultEnum.Other
                Return False
            Finally
                ' Rollback runs on every path after Begin, so neither test row is ever kept.
                If rs.State <> ObjectStateEnum.adStateClosed Then rs.Close()
                rs = Nothing
                tx.Rollback()
            End Try

            Return True

        End Function


        ''' <summary>
        ''' Begins an ADO transaction and then switches it to SNAPSHOT isolation with T-SQL. The
        ''' helper is shared and takes the connection as an argument, so it works on connections
        ''' other than AdoCon.
        ''' </summary>
        Protected Shared Sub myBeginTrans(ByVal AdoCon As ADODB.Connection, ByVal myOleDbProvider As String, ByVal ncli As Boolean)
            AdoCon.BeginTrans()
            If ncli Then
                'Das Commit wird noetig wenn BeginTrans beim Nutzen des Native Clients aufgerufen wird.
                AdoCon.Execute("COMMIT TRANSACTION; SET TRANSACTION ISOLATION LEVEL SNAPSHOT; BEGIN TRANSACTION")
            Else
                AdoCon.Execute("SET TRANSACTION ISOLATION LEVEL SNAPSHOT;")
            End If
        End Sub

        ''' <summary>
        ''' After the transaction ends, the ADO isolation property is reset to read committed, which
        ''' takes effect on the next BeginTrans on this connection.
        ''' </summary>
        Protected Shared Sub myRollbackTrans(ByVal AdoCon As ADODB.Connection, ByVal myOleDbProvider As String, ByVal ncli As Boolean)
            AdoCon.RollbackTrans()
            AdoCon.IsolationLevel = IsolationLevelEnum.adXactReadCommitted
        End Sub

        ''' <summary>
        ''' Same reset of the isolation property as in myRollbackTrans, here after a commit.
        ''' </summary>
        Protected Shared Sub myCommitTrans(ByVal AdoCon As ADODB.Connection, ByVal myOleDbProvider As String, ByVal ncli As Boolean)
            AdoCon.CommitTrans()
            AdoCon.IsolationLevel = IsolationLevelEnum.adXactReadCommitted
        End Sub

        ''' <summary>
        ''' Startet eine Datenbasisunabhängige Transaktion, setzt das Isolation level.
        ''' </summary>
        Public Sub BeginTrans() Implements IConnection.BeginTrans
            myBeginTrans(AdoCon, myOleDbProvider, ncli)
        End Sub

        Public Sub CommitTrans() Implements IConnection.CommitTrans
            myCommitTrans(AdoCon, myOleDbProvider, ncli)
        End Sub

        ''' <summary>
        ''' Rollbacked eine Datenbasisunabhängige Transaktion, setzt das Isolation level.
        ''' </summary>
        Public Sub RollbackTrans() Implements IConnection.RollbackTrans
            myRollbackTrans(AdoCon, myOleDbProvider, ncli)
        End Sub


        'Returns the Lock timeout (in ms)
        Public Function DebugGetLockTimeout() As String

            Dim rs As Recordset
            Dim val As String

            rs = myDB.CreateGenericRS(False, True, False, False)
            ' On connections from CreateAdoConnection this should read 0, because that function
            ' sets LOCK_TIMEOUT 0.
            rs.Open("SELECT @@lock_timeout;")
            val = rs.Fields.Item(0).Value
            rs.Close()

            Return val

        End Function

        Public Function DebugGetTxNestingLevel() As String

            Dim rs As Recordset
            Dim val As String

            rs = myDB.CreateGenericRS(False, True, False, False)
            ' @@TRANCOUNT counts the open server transactions of this session; 0 means none.
            rs.Open("SELECT @@trancount;")
            val = rs.Fields.Item(0).Value
            rs.Close()

            Return val

        End Function

        ''' <summary>
        ''' Überprüft, ob die Datenbank SNAPSHOT-Transaktionen inhaltlich richtig unterstützt.
        ''' </summary>
        Public Function DebugIsSnapshotTxEnabled() As Boolean

            ' A node with ParentID 100 is committed, and a snapshot transaction on a second
            ' connection reads it. The main connection then changes ParentID to 200 and commits,
            ' and the snapshot reads the row again. Under working SNAPSHOT isolation the second
            ' read still shows 100 and True is returned; 200 returns False, and any other value
            ' throws. Both returning paths delete the test row.
            Dim snapshotCon As Connection, clo As Cursor
            Dim rs As Recordset
            Dim testid As Integer, parentid As Integer

            'Open a dedicated connection for my snapshot check
            snapshotCon = CreateAdoConnection()

            myDB.PrepareTransaction("hurz!").Begin()

            'write a new node record
            clo = myDB.Nodes.CreateClone(GlobalDeclarations.DataFeaturesEnum.dbNodesOnly, False, GlobalDeclarations.CursorType.cursorNoLookup)
            clo.FetchAllNodes()
            ' The first argument is read back below as ParentID, and the check against 100
            ' confirms it arrived.
            testid = clo.AddNewNode(100, elvobex.lib.GuidString.CreateGuid, False, False, False, False)
            myDB.CurTrans.Commit() 'committing this record/tx is the user's responsibility - 
            'but we do it here anyway, since we do not want our testdata to live longer than necessary.

            myBeginTrans(snapshotCon, myOleDbProvider, ncli)

            'reads the written parent id
            rs = CreateGenericRS()
            rs.ActiveConnection = snapshotCon
            Try
                ' If this read fails, the snapshot transaction is rolled back, both the second
                ' connection and the clone are closed, the test row is deleted, and False is
                ' returned.
                rs.Open("SELECT * FROM Nodes WHERE ID = " & testid)
            Catch exs As Exception
                Try
                    myRollbackTrans(snapshotCon, myOleDbProvider, ncli)
                Catch

                End Try
                snapshotCon.Close()
                clo.Close()
                myDB.Execute("DELETE FROM Nodes WHERE ID = " & testid) 'dispose the junk record
                Return False
            End Try
            rs.MoveFirst()
            parentid = rs.Fields.Item("ParentID").Value
            If parentid <> 100 Then Throw New elvobex.lib.ex.ProgrammingError("Something does not add up.")
            rs.Close()

            'write a different parent id, commit and dispose this tx.
            myDB.PrepareTransaction("hurz2!").Begin()
            clo.MoveToNodeID(testid)
            With clo.StructureRec
                .TryLock(GlobalDeclarations.ReadWriteEnum.cursorWrite, False)
                .ParentID = 200
                .Update(False, False)
            End With
            myDB.CurTrans.Commit()

            'confirm the earlier read sees unchanged data.
            rs.Open("SELECT * FROM Nodes WHERE ID = " & testid)
            rs.MoveFirst()
            parentid = rs.Fields.Item("ParentID").Value
            rs.Close()

            'end this tx, dispose the connection.
            myCommitTrans(snapshotCon, myOleDbProvider, ncli)
            snapshotCon.Close()
            clo.Close()

            myDB.Execute("DELETE FROM Nodes WHERE ID = " & testid) 'dispose the junk record

            If parentid = 100 Then
                Return True
            ElseIf parentid = 200 Then
                Return False
            Else
                Throw New elvobex.lib.ex.ProgrammingError("DebugIsSnapshotTxEnabled read an inconsistent value (" & parentid & ")")
            End If

        End Function

        Public ReadOnly Property InfoTableWritable() As Boolean Implements IConnection.InfoTableWritable

            Get
                Return myInfoTableWritable
            End Get
        End Property

        Public Function IsUnlicensedReadOnly() As Boolean Implements IConnection.IsUnlicensedReadOnly

            Return Not InfoTableWritable

        End Function
    End Class
End Namespace
