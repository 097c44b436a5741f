' Registers and lists the users of a shared database through rows in the Information table whose
' Parameter is 'DBLock'. Each row stores in Wert1 a string "access;lockout;user;computer", where
' the first two fields are AccessLevelEnum values as integers. LockDB clears stale rows, reads the
' surviving ones to decide whether the requested access may be granted, and then inserts its own
' row through TryPlaceLock. That row stays open in tbLocks until UnlockDB deletes it.
' GetUserCount, GetUserListRS and GetList read the same rows for display.
Imports ADODB
Imports elvobex.lib
Imports elvobex.manager.languages
Namespace db
Public Class UserList
#Region "Constructor"
    ''' <summary>
    ''' One parsed DBLock row: the access level its holder was granted, the lockout level it imposes
    ''' on others, and the user and computer that placed it.
    ''' </summary>
    Public Class UserListItem
        Protected myUser As String
        Protected myComputer As String
        Protected myAccess As AccessLevelEnum
        Protected myLockout As AccessLevelEnum

        Public Property User() As String
            Get
                Return myUser
            End Get
            Set(ByVal Value As String)
                myUser = Value
            End Set
        End Property
        Public Property Computer() As String
            Get
                Return myComputer
            End Get
            Set(ByVal Value As String)
                myComputer = Value
            End Set
        End Property
        Public Property Access() As AccessLevelEnum
            Get
                Return myAccess
            End Get
            Set(ByVal Value As AccessLevelEnum)
                myAccess = Value
            End Set
        End Property
        Public Property Lockout() As AccessLevelEnum
            Get
                Return myLockout
            End Get
            Set(ByVal Value As AccessLevelEnum)
                myLockout = Value
            End Set
        End Property
        Public Overrides Function ToString() As String
            ' Tab-separated text with both enums written by their member names, in the same field
            ' order as the stored Wert1 string.
            Return User & ControlChars.Tab & Computer & ControlChars.Tab & Access.ToString & ControlChars.Tab & Lockout.ToString
        End Function
    End Class
    Public Sub New( _
     ByVal new_DB As DbMain)

        myDB = new_DB
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Database wrapper supplying connections, recordsets, SQL hints and the owner window for
    ''' message boxes; it must be set before any method runs.
    ''' </summary>
    Protected myDB As DbMain

    ''' <summary>
    ''' Holds this instance's own lock row from TryPlaceLock until UnlockDB, so it must stay open
    ''' while the lock is held.
    ''' </summary>
    Protected tbLocks As Recordset
    Protected rsReadLocks As Recordset
    Protected rsReadLockCount As Recordset
    ''' <summary>
    ''' True only between a successful LockDB and the next UnlockDB.
    ''' </summary>
    Protected myDBLocked As Boolean
    ''' <summary>
    ''' ID of the own lock row as text, or "0" while unlocked; Requery compares row IDs against it.
    ''' </summary>
    Protected LockID As String

#Region "Property GetProperties"
    Public ReadOnly Property DBLocked() As Boolean
        Get
            Return (myDBLocked)
        End Get
    End Property
#End Region
#Region "Property SetProperties"
#End Region
#End Region


#Region "Methods"

#Region "GUI accessing"
    ''' <summary>
    ''' Returns an open read-only recordset of all DBLock rows; the caller must close it.
    ''' </summary>
    Public Function GetUserListRS( _
    ) As Recordset
        Dim tbLocks As Recordset

        '--- holen eines User-Control-Recordset  (Read Only)
        tbLocks = myDB.CreateGenericRS
        tbLocks.Source = myDB.StructureSQL("SELECT * " _
         & "FROM Information " _
         & myDB.SqlTableHints(CursorType.ctReadOnly) _
         & " WHERE Parameter = 'DBLock'")
        tbLocks.Open()

        GetUserListRS = tbLocks
    End Function


    Public Function GetUserCount() As Integer

        ' A cached recordset that was closed elsewhere is dropped so that it gets rebuilt below.
        If Not rsReadLockCount Is Nothing Then
            If rsReadLockCount.State <> ObjectStateEnum.adStateOpen Then
                rsReadLockCount = Nothing
            End If
        End If

        If rsReadLockCount Is Nothing Then
            rsReadLockCount = myDB.CreateGenericRS
            rsReadLockCount.Source = myDB.StructureSQL("SELECT COUNT(*) as UserCount " _
             & "FROM Information " _
             & myDB.SqlTableHints(CursorType.ctReadOnly) _
             & " WHERE Parameter = 'DBLock'")
            rsReadLockCount.LockType = LockTypeEnum.adLockReadOnly
            rsReadLockCount.Open()
        Else
            ' The open recordset is reused and only re-executed, so repeated polling does not
            ' build a new query each time.
            rsReadLockCount.Requery()
        End If
        ' If the count cannot be read, the error is ignored and the function returns the Integer
        ' default of 0.
        On Error Resume Next
        Return CInt(rsReadLockCount.Fields("UserCount").Value)
    End Function

#End Region

    ''' <summary>
    ''' Reopens rs on the single Information row with the given ID using updatable hints and makes
    ''' it the current record. TryPlaceLock uses this on servers so that tbLocks stays positioned on
    ''' the lock row it just inserted.
    ''' </summary>
    Protected Sub FetchRecForWrite( _
     ByVal rs As Recordset, _
     ByVal recId As Integer)

        'patch for MS-Sequel greed for locks (btw, Jet 4.0 SP3 acts the same)
        rs.Open( _
         "SELECT * FROM Information" _
         & myDB.SqlTableHints(CursorType.ctUpdatable) _
         & "WHERE ID = " & CStr(recId))
        rs.MoveFirst()
    End Sub


    Public Function LockDB( _
      ByVal access As AccessLevelEnum, _
      ByVal lockout As AccessLevelEnum, _
      ByVal readOnlyLockout As AccessLevelEnum) As AccessLevelEnum

        Dim rs As Recordset
        Dim i As Integer
        Dim newLockID As Integer
        Dim myAccess As AccessLevelEnum
        Dim myLockout As AccessLevelEnum
        Dim recUser As String
        Dim recComputer As String
        Dim exclUser As String
        Dim exclComputer As String
        Dim msgInfo() As String
        Dim readAccessCount As Integer
        Dim writeAccessCount As Integer
        Dim exclLockouts As Boolean
        Dim victimIDs As List(Of Integer)
        Dim recDubious As Boolean

        ' Resets state first, so any early refusal below leaves the instance reported as unlocked.
        myDBLocked = False
        LockID = CStr(0&)
        rs = myDB.CreateGenericRS
        rs.Source = myDB.StructureSQL("SELECT * " _
         & "FROM Information" _
         & myDB.SqlTableHints(CursorType.ctReadOnly) _
         & "WHERE [Parameter] = 'DBLock'")
        rs.Open()

        ''' victimIDs will hold the Ids of Lock records that can be deleted
        victimIDs = New List(Of Integer)
        If Not (rs.BOF And rs.EOF) Then rs.MoveFirst() '' Somehow EOF becomes true without any record...
        Try
            Do While Not rs.EOF
                victimIDs.Add(CInt(rs.Fields("ID").Value))
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try

        ' Tries to delete every DBLock row found and swallows failures. Only rows whose DELETE
        ' failed are still there for the second read to count.
        For Each i In victimIDs
            Try
                myDB.Execute("DELETE FROM Information" _
                  & myDB.SqlTableHints(CursorType.ctUpdatable) _
                   & "WHERE ID = " & CStr(i))
            Catch
            End Try
        Next

        ' Re-reads the surviving DBLock rows. Their access levels are tallied, and their lockouts
        ' can refuse or restrict this request.
        rs.Open(myDB.StructureSQL( _
         "SELECT * FROM Information" _
         & myDB.SqlTableHints(CursorType.ctReadOnly) _
         & "WHERE Parameter = 'DBLock'"))

        If Not rs.EOF Or Not rs.BOF Then
            rs.MoveFirst()
            Do
                '--- Berechtigungsprüfung
                'Nachsehen, ob bereits exkl. gesperrt ist
                msgInfo = Strings.Split(rs.Fields("Wert1").Value, ";")
                recUser = msgInfo(2)
                recComputer = msgInfo(3)
                myAccess = CType( _
                 Integer.Parse(msgInfo(0)), AccessLevelEnum)
                myLockout = CType( _
                 Integer.Parse(msgInfo(1)), AccessLevelEnum)

                If myAccess = AccessLevelEnum.adLockRead Then
                    readAccessCount += 1
                End If
                If myAccess = AccessLevelEnum.adLockWrite Then
                    writeAccessCount += 1
                End If

                '--- Zugriffsverweigerung
                If myLockout = AccessLevelEnum.adLockRead Then
                    ' A surviving row with a read lockout refuses everyone at once. The recordset
                    ' is closed before returning.
                    MsgBox2(myDB.AppWindow, _
                     Languages.GetString( _
                      1197, recUser, recComputer), _
                       MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, _
                        Languages.GetString(1198))
                    rs.Close()
                    Return AccessLevelEnum.adLockNone
                End If

                ' A write lockout only remembers the last such holder. It does not refuse here,
                ' but it affects a write request below.
                If myLockout = AccessLevelEnum.adLockWrite Then
                    exclLockouts = True
                    exclUser = recUser
                    exclComputer = recComputer
                End If

                rs.MoveNext()
            Loop Until rs.EOF
        End If
        rs.Close()

        ' Example: one surviving row holds write access with a write lockout, so writeAccessCount
        ' is 1 and exclLockouts is True. A write request is downgraded to read, and lockout
        ' becomes readOnlyLockout. If that is adLockRead, the read-lockout test refuses because 1
        ' > 0. If it is adLockWrite, the write-lockout test refuses because 1 > 0. Otherwise the
        ' request proceeds with read access and a warning naming the exclusive holder.
        If exclLockouts And access = AccessLevelEnum.adLockWrite Then
            recDubious = True
            access = AccessLevelEnum.adLockRead
        End If

        ' anmeldung mit lesekonfliktbehaftetem zugriffsrechten bedeutet lesezugriff, nur lesen ohne sperrung
        If access = AccessLevelEnum.adLockRead Then
            lockout = readOnlyLockout
        End If

        '--- Zugriffsverweigerung wegen Konflikt (in Bezug auf angeforderte Zugriffsrechte)
        If lockout = AccessLevelEnum.adLockRead AndAlso readAccessCount + writeAccessCount > 0 Then
            MsgBox2(myDB.AppWindow, _
             Languages.GetString( _
              "DlgLockStructureTryLockoutFailure", readAccessCount + writeAccessCount), _
               MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, _
                Languages.GetString( _
                 "DlgLockStructureTryLockoutFailureTitle"))
            Return AccessLevelEnum.adLockNone
        End If
        If lockout = AccessLevelEnum.adLockWrite AndAlso writeAccessCount > 0 Then
            MsgBox2(myDB.AppWindow, _
             Languages.GetString( _
              884, writeAccessCount), _
               MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, _
                Languages.GetString(883))
            Return AccessLevelEnum.adLockNone
        End If

        ' The warning is shown only once no refusal applies, just before the lock row is placed.
        If recDubious Then
            MsgBox2(myDB.AppWindow, _
             Languages.GetString( _
              882, exclUser, exclComputer), _
               MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, _
                Languages.GetString(883))
        End If
        '--- Benutzersperrung auf die (neue) Informationstabelle eintragen
        '    mehrere Versuche, um Write-lock richtig zu implementieren
        If myDB.InfoTableWritable Then
            ' The first two attempts return 0 on failure and are retried. The third passes
            ' suppressException False, so its exception propagates to the caller of LockDB.
            Dim myTrials As Integer = 3
            Dim trial As Integer
            For trial = 1 To myTrials
                newLockID = TryPlaceLock(access, lockout, trial < myTrials)
                If newLockID <> 0 Then
                    LockID = CStr(newLockID)
                    myDBLocked = True
                    Return access
                End If
            Next
        End If
        Return AccessLevelEnum.adLockNone
    End Function

    ''' <summary>
    ''' Inserts this instance's DBLock row into tbLocks and returns the new row ID. It returns 0
    ''' only when an error is caught with suppressException True.
    ''' </summary>
    Protected Function TryPlaceLock( _
      ByVal access As AccessLevelEnum, _
      ByVal lockout As AccessLevelEnum, _
      ByVal suppressException As Boolean) As Integer

        Dim lockID As Integer

        Try
            tbLocks = myDB.CreateGenericRS(True, False)
            ' The filter matches no rows, so the open recordset serves only for AddNew.
            tbLocks.Open( _
             "SELECT * FROM Information" _
             & myDB.SqlTableHints(CursorType.ctUpdatable) _
             & " WHERE ID IS NULL")
            tbLocks.AddNew()

            tbLocks.Fields("Parameter").Value = "DBLock"
            ' StructureID is filled only when the active connection is not the Jet connection.
            If Not myDB.ActiveConnection Is myDB.JetConnection Then
                tbLocks.Fields("StructureID").Value = myDB.GetActiveStructureId
            End If

            tbLocks.Fields("Wert1").Value = _
             CStr(CInt(access)) & ";" & CStr(CInt(lockout)) _
             & ";" & SystemInformation.UserName _
             & ";" & SystemInformation.ComputerName

            tbLocks.Update()

            ' The ID is read back after Update, because it is assigned only once the row is
            ' stored.
            lockID = CInt(tbLocks.Fields("id").Value)
            If myDB.ActiveConnection.IsServer Then
                tbLocks.Close()
                FetchRecForWrite(tbLocks, lockID)
            Else
                ' Assigning the field to itself puts the current row back into edit mode. That
                ' leaves a pending edit, which UnlockDB later cancels before deleting the row.
                tbLocks.Fields("Parameter").Value = tbLocks.Fields("Parameter").Value
            End If
            Return lockID
        Catch When suppressException
            Try
                tbLocks.Close()
            Catch ex As Exception
            End Try
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Deletes the own lock row held in tbLocks and returns to the unlocked state. Each ADO step
    ''' may fail without stopping the ones after it, and nothing happens when no lock is held.
    ''' </summary>
    Public Sub UnlockDB()
        '--- Löschen des Informationstabelleneintrages
        If myDBLocked Then
            On Error Resume Next
            tbLocks.CancelUpdate()
            tbLocks.Delete()
            tbLocks.Close()
            On Error GoTo 0

            LockID = CStr(0&)
            tbLocks = Nothing
            GC.Collect()
            myDBLocked = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Re-executes rs and walks it from the start. It tries to delete each row whose ID differs
    ''' from LockID. A row that cannot be deleted has its pending change cancelled and is skipped,
    ''' so the loop still advances.
    ''' </summary>
    Protected Sub Requery(ByVal rs As Recordset)
        rs.Requery()
        Try
            rs.MoveFirst()
        Catch ex As Exception
        End Try

        Do While Not rs.EOF
            Try
                If rs.Fields("ID").Value <> LockID Then
                    rs.Delete()
                Else
                    rs.MoveNext()
                End If
            Catch
                rs.CancelUpdate()
                rs.MoveNext()
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' Builds UserListItem objects from the DBLock rows and returns them as a List(Of
    ''' UserListItem). Wert1 is parsed with the same field order as in LockDB.
    ''' </summary>
    Public Function GetList() As IList
        Dim msgInfo() As String
        Dim List As List(Of UserListItem)
        Dim ListItem As UserListItem

        List = New List(Of UserListItem)
        Dim rs As Recordset = GetUserListRS()
        Requery(rs)
        On Error Resume Next
        rs.MoveFirst()
        On Error GoTo 0
        Do While Not rs.EOF
            If rs.Fields("Parameter").Value = "DBLock" Then
                msgInfo = Strings.Split(rs.Fields("Wert1").Value, ";")
                ListItem = New UserListItem
                ListItem.Access = CType( _
                 Integer.Parse(msgInfo(0)), AccessLevelEnum)
                ListItem.Lockout = CType( _
                 Integer.Parse(msgInfo(1)), AccessLevelEnum)
                ListItem.User = msgInfo(2)
                ListItem.Computer = msgInfo(3)
                List.Add(ListItem)
                rs.MoveNext()
            End If
        Loop
        rs.Close()
        Return List
    End Function

End Class
End Namespace
