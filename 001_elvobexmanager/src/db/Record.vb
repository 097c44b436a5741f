' Wraps one row of an ADODB Recordset, which the record owns, as an abstract base class that
' exposes the row's fields as a dictionary keyed by lowercased field name. It also keeps a
' per-record read/write lock held by a single thread. Callers lock with TryLock before touching
' fields; most of the typed read and write helpers check the lock flags through InitAccess. Update
' commits pending changes through the Recordset, triggers undo and log hooks, and then releases
' the lock, while CancelLock discards the pending edit instead. Events are forwarded to DbMain
' only when the matching bit is set in the data feature matrix. A snapshot of field values taken
' at lock time lets TryLock notice that the row changed and report a resync.
Option Explicit On 

Imports elvobex.lib
Imports elvobex.lib.ex
Imports System.Threading
Imports System.Collections.Specialized

Namespace db

    ''' <summary>
    ''' Subclasses supply FieldValue and Delete. Every dictionary read or write goes through
    ''' FieldValue with a lowercased key, so key lookup is case-insensitive because SetRS stores
    ''' FieldList names in lower case.
    ''' </summary>
    Public MustInherit Class Record : Implements IDictionary

        ' Members

        Protected LockedForRead As Boolean             'Record is locked for read or read/write
        ''' <summary>
        ''' Set only after every check in the write branch of TryLock has passed; Update clears it
        ''' briefly while RecordUpdated handlers run.
        ''' </summary>
        Protected LockedForWrite As Boolean            'WRITE-Locked. Not set if locked for write
        ''' <summary>
        ''' While this is non-null, TryLock from any other thread throws; the owning thread may call
        ''' TryLock again. A full ResetLock clears it.
        ''' </summary>
        Protected LockingThread As Thread
        ''' <summary>
        ''' When True, Update writes even if nothing is dirty, and it may take the manual id path
        ''' for new rows.
        ''' </summary>
        Friend IsRecordNew As Boolean               'Only to be used between Cursor and Record!
        ''' <summary>
        ''' Set by InitAccess(True) on every write helper call. Cleared by Update, ResetLock and
        ''' ResetDirty. Together with forceUpdate and IsRecordNew, it decides whether Update writes
        ''' or cancels.
        ''' </summary>
        Protected myDirty As Boolean
        ''' <summary>
        ''' Source of temporary ids for new rows when the connection cannot insert identity values.
        ''' </summary>
        Protected myRandom As System.Random = New System.Random()
        Protected RS As ADODB.Recordset             'a Record owns its own Recordset
        Protected DB As DbMain
        ''' <summary>
        ''' Checked only by the write branch of TryLock, which throws ReadOnlyException before any
        ''' database lock is attempted.
        ''' </summary>
        Protected mybReadOnly As Boolean            'never write on a readonly rs!
        ''' <summary>
        ''' Bit flags; each Fire helper tests exactly one bit with And and fires only when the
        ''' result is non-zero.
        ''' </summary>
        Friend DataFeatureMatrix As GlobalDeclarations.DataFeaturesEnum
        ''' <summary>
        ''' Snapshot of field values keyed by lowercased name, filled by ReadWithRestore,
        ''' WriteImmediate or a resync. TestForResync compares against it, and whether it exists
        ''' steers the undo flag in Update and how far CancelLock releases the lock.
        ''' </summary>
        Friend MyOldValues As IDictionary
        ''' <summary>
        ''' Holds field names in Recordset order; the enumerator and Count index into this list, so
        ''' it must be set through SetRS before any dictionary member is used.
        ''' </summary>
        Friend FieldList As ArrayList            'cached List of Field Names
        Protected MyCursor As Cursor
        ''' <summary>
        ''' Active only while BeforeUpdate handlers run, so that a nested Update called from a
        ''' handler returns immediately instead of committing midway.
        ''' </summary>
        Protected myCollectingDataBeforeUpdate As CountingSwitch = New CountingSwitch()

        ' Properties

        Public MustOverride Sub Delete(Optional ByVal NodeAlone As Boolean = False, Optional ByVal BlockLog As Boolean = False)

        Public MustOverride Property FieldValue(ByVal key As String) As Object

        Public ReadOnly Property DataFeatures() As GlobalDeclarations.DataFeaturesEnum
            Get
                Return DataFeatureMatrix
            End Get
        End Property

        Public ReadOnly Property Dirty() As Boolean
            Get
                Return myDirty
            End Get
        End Property

        Public ReadOnly Property Cursor() As Cursor
            Get
                Return Me.MyCursor
            End Get
        End Property

        ''' <summary>
        ''' The Fire helpers gate events by feature bit: DBEvents for field change, lock,
        ''' before-update and cancel, Cursor for cursor moves, and Sync for not-lockable and resync.
        ''' </summary>
        Protected Sub FireFieldChanged(ByVal field As String)
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.DBEvents) > 0 Then
                Me.DB.FireRecordFieldChanged(Me, field)
            End If
        End Sub

        Protected Sub FireRecordLocked()
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.DBEvents) > 0 Then
                Me.DB.FireRecordLocked(Me)
            End If
        End Sub

        ''' <summary>
        ''' The Finally guarantees the switch is turned off even if a handler throws; otherwise
        ''' every later Update on this record would be skipped by its early exit.
        ''' </summary>
        Protected Sub FireRecordBeforeUpdate()
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.DBEvents) > 0 Then
                myCollectingDataBeforeUpdate.Activate()
                Try
                    Me.DB.FireRecordBeforeUpdate(Me)
                Finally
                    myCollectingDataBeforeUpdate.Deactivate()
                End Try
            End If
        End Sub

        Protected Sub FireRecordCancelled()
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.DBEvents) > 0 Then
                Me.DB.FireRecordCancelled(Me)
            End If
        End Sub

        Friend Sub FireCursorMoved()
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.Cursor) > 0 Then
                Me.DB.FireCursorMoved(Me)
            End If
        End Sub

        Friend Sub FireNotLockable(ByVal ex As Exception)
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.Sync) > 0 Then
                Me.DB.FireRecordNotLockable(Me, ex)
            End If
        End Sub

        Friend Sub FireResynced()
            If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.Sync) > 0 Then
                Me.DB.FireRecordResynced(Me)
            End If
        End Sub

        ''' <summary>
        ''' Raises only the cursor-moved event, so that listeners pick up the current row once after
        ''' being attached.
        ''' </summary>
        Public Sub InitListeners()
            'no booleans, so no loops because of missing pre-testing
            Me.FireCursorMoved()
        End Sub

        ''' <summary>
        ''' Rebuilds FieldList from scratch. With a Nothing recordset the list stays empty, so Count
        ''' is 0, Contains is False and enumeration yields nothing.
        ''' </summary>
        Friend Sub SetRS(ByVal rs As ADODB.Recordset)
            Me.RS = rs
            FieldList = New ArrayList
            If Not rs Is Nothing Then
                For Each fld As ADODB.Field In CType(rs, ADODB._Recordset).Fields
                    Me.FieldList.Add(fld.Name.ToLower)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A cursor seek that found nothing wins over the Recordset state; otherwise the shared
        ''' check decides. MyCursor must already be set.
        ''' </summary>
        Public Overridable Function HasRecord() As Boolean
            If Me.MyCursor.SeekStateNotFound Then
                Return False
            End If
            Return RsHasRecord(Me.DB, Me.RS)
        End Function

        ''' <summary>
        ''' Checks in order: no recordset, closed, at EOF or BOF, then for server connections the
        ''' deleted status bits, and for other connections whether the first field can be read at
        ''' all. A failed read of that field means no record. Any other error is passed through
        ''' db.ConvertException and rethrown.
        ''' </summary>
        Public Shared Function RsHasRecord(ByVal db As DbMain, ByVal rs As ADODB.Recordset) As Boolean
            Try
                If rs Is Nothing Then
                    Return False
                End If
                If CType(rs, ADODB._Recordset).State = ADODB.ObjectStateEnum.adStateClosed Then Return False
                ' Or does not short-circuit, so both EOF and BOF are read before the result is
                ' decided.
                If CType(rs, ADODB._Recordset).EOF Or CType(rs, ADODB._Recordset).BOF Then
                    Return False
                End If
                If db.IsServerConnection Then
                    ' The status is a bit mask, so a row flagged with either deleted bit counts as
                    ' having no record.
                    If (CType(rs, ADODB._Recordset).Status And (ADODB.RecordStatusEnum.adRecDeleted Or ADODB.RecordStatusEnum.adRecDBDeleted)) <> 0 Then
                        Return False
                    End If
                Else
                    Try
                        Dim dummy As Object = CType(rs, ADODB._Recordset).Fields(0).Value
                    Catch ex As Exception
                        Return False
                    End Try
                End If
                Return True
            Catch ex As Exception
                Throw db.ConvertException("HasRecord failed", ex, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' True only when a field named "ReadOnly" can be read from the current row. A Nothing
        ''' recordset leaves through Exit Function with the default False.
        ''' </summary>
        Public Function RecOK() As Boolean
            Dim res As Boolean
            res = False
            If RS Is Nothing Then Exit Function
            Try
                Dim dummy As Object = CType(RS, ADODB._Recordset).Fields("ReadOnly").Value
                res = True
            Catch ex As Exception
                'ok, continue
            End Try
            Return res
        End Function

        '''<summary>Creates a new Record object instance</summary>
        Public Sub New(ByVal _db As DbMain, ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum)
            DB = _db
            DataFeatureMatrix = dataFeatures
        End Sub

        ''' <summary>
        ''' A full reset releases everything, including the snapshot and the new/dirty state. With
        ''' onlyRevertToReadLock it drops only the write flag, so the thread keeps its read lock and
        ''' snapshot; the resync path and CancelLock rely on this.
        ''' </summary>
        Protected Overridable Sub ResetLock(Optional ByVal onlyRevertToReadLock As Boolean = False)
            SyncLock Me
                If Not onlyRevertToReadLock Then
                    LockedForRead = False
                    LockingThread = Nothing
                    MyOldValues = Nothing
                    IsRecordNew = False
                    myDirty = False
                End If
                LockedForWrite = False
            End SyncLock
        End Sub

        ''' <summary>
        ''' The read branch just marks the lock, optionally takes a snapshot, logs and counts a read
        ''' lock. The write branch forces a database edit, checks for a conflicting lock or changed
        ''' values, fires the matching events, and only then sets both flags. Both branches are
        ''' no-ops if the requested level is already held.
        ''' </summary>
        Public Overridable Sub TryLock(Optional ByVal readWrite As GlobalDeclarations.ReadWriteEnum = GlobalDeclarations.ReadWriteEnum.Read, Optional ByVal BlockReadLog As Boolean = False)
            Dim NotLockable As Boolean
            Dim LockException As Exception
            Dim NeedResync As Boolean
            ' Read and ReadWithRestore are read requests; only WriteBeforeUpdate and
            ' WriteImmediate ask for a write lock.
            Dim writeIntention As Boolean = ((readWrite = GlobalDeclarations.ReadWriteEnum.WriteBeforeUpdate) Or (readWrite = GlobalDeclarations.ReadWriteEnum.WriteImmediate))
            If writeIntention AndAlso Not Me.Cursor.IsUpdatableQuery Then
                Throw New ProgrammingError("Record.TryLock called for write on non-updatable cursor!")
            End If
            If writeIntention AndAlso (Me.Cursor.Type = GlobalDeclarations.CursorType.Transactional) AndAlso Not Me.DB.IsTransactionRunning Then
                Throw New ProgrammingError("Record.TryLock called for a transactional cursor without a running transaction!")
            End If
            SyncLock Me
                ' Or evaluates both sides. The lock may be taken again by its own thread but never
                ' by a second one.
                If Not ((Me.LockingThread Is Nothing) Or (Me.LockingThread Is System.Threading.Thread.CurrentThread)) Then
                    Throw New Exception("Two different threads tried to lock the same record!")
                End If
            End SyncLock
            ' A record that is only read-locked falls through here when write is requested, so the
            ' same call upgrades it.
            If writeIntention Then
                If Me.LockedForWrite Then Exit Sub
            Else
                If Me.LockedForRead Then Exit Sub
            End If
            ' Checked before any flag changes, so a missing row leaves the lock state untouched.
            If Not Me.HasRecord Then Throw New NoCurrentRecordException()
            If Not writeIntention Then
                SyncLock Me
                    Me.LockedForRead = True
                    Me.LockingThread = System.Threading.Thread.CurrentThread
                    ' LoadValueDictionary takes its argument ByRef, so MyOldValues is replaced by
                    ' a new snapshot of the current values.
                    If readWrite = GlobalDeclarations.ReadWriteEnum.ReadWithRestore Then
                        Me.LoadValueDictionary(Me.MyOldValues)
                    End If
                    Try
                        If Not BlockReadLog Then
                            Me.CreateLogEntry(LogFile.LogModeEnum.Read, LogFile.LogActionEnum.ReadRecord)
                        End If
                    Catch ex As DBAccessException
                        'nop. we just need the thread info
                        Throw
                    End Try
                    ' Each successful read lock taken during a transaction is counted once on that
                    ' transaction.
                    If Me.DB.IsTransactionRunning Then Me.DB.CurTrans.IncReadLockCount()
                End SyncLock
            Else
                If Me.mybReadOnly Then
                    Throw New ex.ReadOnlyException
                End If
                Try
                    If Me.Cursor.SeekStateRecordLocked Then
                        Throw New RecordLockedException
                    End If
                    If (Me.MyCursor.Type = GlobalDeclarations.CursorType.Transactional) OrElse Me.DB.IsFileConnection Then
                        ' Assigning field 1 to itself starts an edit on the row, which is how the
                        ' database lock is taken for transactional cursors and file connections; a
                        ' lock conflict surfaces as an exception here.
                        CType(RS, ADODB._Recordset).Fields(1).Value = CType(RS, ADODB._Recordset).Fields(1).Value
                    End If
                Catch e As Exception
                    NotLockable = True
                    If Not TypeOf e Is RecordLockedException Then
                        e = Me.DB.ConvertException("TryLock failed", e, Nothing)
                    End If
                    If Not TypeOf e Is RecordLockedException Then
                        Throw e
                    Else
                        LockException = e
                    End If
                End Try
                ' WriteImmediate needs a snapshot for undo; an existing one from an earlier
                ' ReadWithRestore is kept.
                If (readWrite = GlobalDeclarations.ReadWriteEnum.WriteImmediate) AndAlso (MyOldValues Is Nothing) Then
                    LoadInternalValueDictionary()
                End If
                ' Only a record that was already read-locked can have changed underneath. Without
                ' a snapshot, every lookup in TestForResync throws inside its Try and is
                ' swallowed, so no resync is reported.
                If LockedForRead Then
                    NeedResync = TestForResync(MyOldValues)
                End If
                ' Both events fire before either exception, so listeners see a resync even when
                ' the lock also failed.
                If NotLockable Then
                    FireNotLockable(LockException)
                End If
                If NeedResync Then
                    FireResynced()
                End If
                If NotLockable Then
                    Throw New RecordLockedException
                End If
                ' The pending edit is discarded and the snapshot refreshed to the new values. The
                ' record drops back to a read lock only, and the exception tells the caller the
                ' values it read are stale.
                If NeedResync Then
                    CType(RS, ADODB._Recordset).CancelUpdate()
                    LoadInternalValueDictionary()
                    ResetLock(True)
                    Throw New RecordResynchedException()
                End If
                ' Flags are set only after all checks pass, so a throw anywhere above never leaves
                ' a half-set write lock.
                SyncLock Me
                    Me.LockedForWrite = True
                    Me.LockedForRead = True
                    Me.LockingThread = System.Threading.Thread.CurrentThread
                    If Me.DB.IsTransactionRunning Then Me.DB.CurTrans.IncWriteLockCount()
                End SyncLock
                Me.DB.DebugLastLockStack = Environment.StackTrace
                Me.FireRecordLocked()
            End If
        End Sub

        ''' <summary>
        ''' The ADO AbsolutePosition is 1-based on a row and negative when the position is unknown,
        ''' BOF or EOF.
        ''' </summary>
        Public ReadOnly Property RowIndex() As Integer
            Get
                Return CType(RS, ADODB._Recordset).AbsolutePosition
            End Get
        End Property

        Friend Function GetRS() As ADODB.Recordset
            Return Me.RS
        End Function

        ''' <summary>
        ''' Returns True at the first field whose current value does not Equal the snapshot value. A
        ''' key missing from a ListDictionary yields Nothing, which also counts as a change; a field
        ''' whose current value is Nothing throws and is skipped. Example: snapshot name "A",
        ''' current "B", result True. With no mismatch, the function falls off the end and returns
        ''' the default False.
        ''' </summary>
        Protected Overridable Function TestForResync(ByVal dict As IDictionary) As Boolean
            For Each entry As DictionaryEntry In Me
                Try
                    If Not entry.Value.Equals(dict.Item(entry.Key)) Then
                        Return True
                    End If
                Catch
                    'nop, nix matched
                End Try
            Next
        End Function

        Public Function GetDB() As DbMain
            Return Me.DB
        End Function

        ''' <summary>
        ''' Errors from CancelUpdate are ignored so the lock is always reset. A write-locked record
        ''' with a snapshot falls back to a read lock; every other case is released fully.
        ''' </summary>
        Public Overridable Sub CancelLock()
            Dim locked As Boolean = Me.IsLockedForWrite
            If Me.IsLockedForWrite Then
                Try
                    CType(RS, ADODB._Recordset).CancelUpdate()
                Catch e As Exception
                End Try
                Me.FireRecordCancelled()
            End If
            Me.ResetLock(locked AndAlso (Not MyOldValues Is Nothing))
        End Sub

        ''' <summary>
        ''' Enumerates Me, so each value is fetched through FieldValue in FieldList order, and any
        ''' failure is converted by DB.
        ''' </summary>
        Friend Overridable Sub LoadValueDictionary(ByRef dict As IDictionary)
            dict = New Specialized.ListDictionary()
            Try
                For Each entry As DictionaryEntry In Me
                    dict.Add(entry.Key, entry.Value)
                Next
            Catch e As Exception
                Throw Me.DB.ConvertException("LoadValueDictionary failed", e, Nothing)
            End Try
        End Sub
        
        ''' <summary>
        ''' LockedForRead is raised so the InitAccess check in the read helpers passes while the
        ''' snapshot is taken; the Finally restores the caller's state even on error.
        ''' </summary>
        Protected Friend Sub LoadInternalValueDictionary()
            Dim oldState As Boolean = Me.LockedForRead
            Me.LockedForRead = True
            Try
                LoadValueDictionary(Me.MyOldValues)
            Finally
                Me.LockedForRead = oldState
            End Try
        End Sub

        ''' <summary>
        ''' Writes each snapshot value back through Item. The "parentcount" key and keys not present
        ''' in FieldList are skipped, so a snapshot taken from a different row shape does not throw.
        ''' </summary>
        Friend Overridable Sub RestoreFromDictionary(ByVal dict As IDictionary)
            If Not LockedForWrite Then Throw New ProgrammingError("RestoreAdoValues was called for a non-locked record")
            For Each entry As DictionaryEntry In dict
                If entry.Key <> "parentcount" AndAlso Me.Contains(entry.Key) Then
                    Me.Item(entry.Key) = entry.Value
                End If
            Next
        End Sub

        ''' <summary>
        ''' A non-zero Recordset state converts to True. A closed Recordset has state 0, so the
        ''' function returns the default False.
        ''' </summary>
        Public Function ExtendedOK() As Boolean
            If CType(Me.RS, ADODB._Recordset).State Then
                Return True
            End If
        End Function

        ''' <summary>
        ''' Empty hook; TryLock calls it for reads unless blocked, and Update calls it for writes
        ''' unless blocked.
        ''' </summary>
        Public Overridable Sub CreateLogEntry(ByVal Mode As LogFile.LogModeEnum, ByVal Action As LogFile.LogActionEnum)
        End Sub

        ''' <summary>
        ''' Empty hook called by Update after a successful write, with oldAsOld True when a snapshot
        ''' exists.
        ''' </summary>
        Public Overridable Sub CreateUndoAction(ByVal oldAsOld As Boolean, ByVal currentAsOld As Boolean, ByVal currentAsNew As Boolean)
        End Sub

        Friend Sub ResetDirty()
            Me.myDirty = False
        End Sub

        ''' <summary>
        ''' True if any bit of feature is set in the matrix, so a combined flag value answers True
        ''' when any one of its bits is active.
        ''' </summary>
        Default Public ReadOnly Property DataFeature(ByVal feature As GlobalDeclarations.DataFeaturesEnum) As Object
            Get
                ' returns false if the feature is inactive, else it returns true
                If (Me.DataFeatureMatrix And feature) = 0 Then Return False Else Return True
            End Get
        End Property

        ''' <summary>
        ''' Commits only while this record holds a lock and has a current row. It writes when the
        ''' record is dirty, forced or new, and otherwise cancels an open edit; it then fully
        ''' releases the lock. When an exception escapes, ResetLock is not reached and the lock
        ''' stays held.
        ''' </summary>
        Public Overridable Sub Update(Optional ByVal blockLog As Boolean = False, Optional ByVal forceUpdate As Boolean = False)
            If Me.myCollectingDataBeforeUpdate.Active Then
                'ignore update (we're getting data before an update takes place which
                'did not yet get prevended by TryLock from parent)
                Exit Sub
            End If
            If Not (Me.LockedForRead Or Me.LockedForWrite) Then
                Exit Sub
            End If
            ' Each of these three early exits leaves the lock held, so the caller still has to
            ' release it.
            If Not Me.HasRecord Then Exit Sub
            Me.FireRecordBeforeUpdate()
            Try
                If Me.myDirty Or forceUpdate Or Me.IsRecordNew Then
                    ' A forced update on a clean transactional record first starts an edit so the
                    ' database lock is taken before Update.
                    If Not Me.myDirty AndAlso (Me.MyCursor.Type = GlobalDeclarations.CursorType.Transactional) Then
                        'enforce lock in db (only for transactional cursors)
                        CType(RS, ADODB._Recordset).Fields(1).Value = CType(RS, ADODB._Recordset).Fields(1).Value
                    End If
                    Dim didCreateRecordWithoutID As Boolean
                    ' For new rows on connections without identity insert, when the structure has
                    ' nodes, an id is set by hand. An id reading as 0 gets a random value, and a
                    ' duplicate-index error resets it to 0 so the loop draws another. Example: 0
                    ' becomes 734, the insert collides, 0 again, a new value is drawn, the insert
                    ' succeeds.
                    If Me.IsRecordNew AndAlso Not (Me.DB.ActiveConnection.SupportsIdentityInsert) AndAlso Me.Cursor.StructureRec.GetHasNodes Then
                        'actually update the record and get the id. must do this manually.
                        Dim inLoop As Boolean = True
                        While inLoop
                            inLoop = False
                            Try
                                'ensure that id runs are recognized by SqlServer hack
                                If Util.CInt2(CType(RS, ADODB._Recordset).Fields("id").Value) = 0 Then
                                    ' Random.Next excludes its upper bound, so Integer.MaxValue
                                    ' itself is never chosen.
                                    CType(RS, ADODB._Recordset).Fields("id").Value = Me.myRandom.Next(Integer.MinValue, Integer.MaxValue)
                                End If

                                CType(RS, ADODB._Recordset).Update()
                            Catch e As Exception
                                Dim ne As Exception = Me.DB.ConvertException("Record.Update", e, Nothing)
                                Dim ae As ADODBException = TryCast(ne.InnerException, ADODBException)
                                If Not ae Is Nothing AndAlso ae.IsIndexInsertError Then
                                    inLoop = True
                                    CType(RS, ADODB._Recordset).Fields("id").Value = 0
                                Else
                                    Throw ne
                                End If
                            End Try
                        End While
                        didCreateRecordWithoutID = True
                    End If
                    If Not didCreateRecordWithoutID Then
                        CType(RS, ADODB._Recordset).Update()
                    End If
                    ' With undo objects enabled and a snapshot present, the transaction's action
                    ' is marked Change unless it is already Promote, CreateBranch, Move or
                    ' DeleteBranch. Those structural modes are never overwritten by a plain edit.
                    If Me.DB.CurTrans.CreateUndoObjectFlag And (Not Me.MyOldValues Is Nothing) And (Me.DB.CurTrans.UndoActionInfoFlag <> elvobex.manager.DB.UndoRedo.UndoActionModeEnum.Promote) And (Me.DB.CurTrans.UndoActionInfoFlag <> elvobex.manager.DB.UndoRedo.UndoActionModeEnum.CreateBranch) And (Me.DB.CurTrans.UndoActionInfoFlag <> elvobex.manager.DB.UndoRedo.UndoActionModeEnum.Move) And (Me.DB.CurTrans.UndoActionInfoFlag <> elvobex.manager.DB.UndoRedo.UndoActionModeEnum.DeleteBranch) Then
                        Me.DB.CurTrans.UndoActionInfoFlag = elvobex.manager.DB.UndoRedo.UndoActionModeEnum.Change
                    End If
                    Me.CreateUndoAction(Not Me.MyOldValues Is Nothing, False, True)
                    If Not blockLog Then
                        Me.CreateLogEntry(LogFile.LogModeEnum.Write, LogFile.LogActionEnum.EditRecord)
                    End If
                    Me.myDirty = False
                    ' Handlers of RecordUpdated see the record as not write-locked. The Finally
                    ' restores the flag, so if a handler throws, the record remains write-locked
                    ' as the exception leaves Update.
                    If (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.UpdateEvents) > 0 Then
                        Me.LockedForWrite = False
                        Try
                            Me.DB.FireRecordUpdated(Me)
                        Finally
                            Me.LockedForWrite = True
                        End Try
                    End If
                    If Me.CreateUndoListObjOnUpdate Then Me.DB.AddUndoListObject(Me.DB.CurTrans)
                ElseIf Me.LockedForWrite Then
                    'nothing really changed. just uplock a few cases
                    CType(RS, ADODB._Recordset).CancelUpdate()
                End If
                ResetLock()
            Catch e As DBAccessException
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Gates the undo-list entry that Update adds after a successful write.
        ''' </summary>
        Public ReadOnly Property CreateUndoListObjOnUpdate() As Boolean
            Get
                Return (Me.DataFeatureMatrix And GlobalDeclarations.DataFeaturesEnum.UndoRedo) > 0
            End Get
        End Property

        Public Function IsLockedForWrite() As Boolean
            Return Me.LockedForWrite
        End Function

        Public Function IsLockedForRead() As Boolean
            Return Me.LockedForRead
        End Function

        ''' <summary>
        ''' Releases a pure read lock only; a write-locked record has to go through Update or
        ''' CancelLock.
        ''' </summary>
        Public Sub ReadOnlyUnlock()
            If Not Me.LockedForWrite Then Me.ResetLock()
        End Sub

        ''' <summary>
        ''' Guards every write helper and most read helpers. A write marks the record dirty even if
        ''' the value is unchanged, which makes the next Update commit.
        ''' </summary>
        Protected Sub InitAccess(Optional ByVal writeAccess As Boolean = False)
            If writeAccess Then
                If Not Me.LockedForWrite Then Throw New ProgrammingError("Record not locked!")
                Me.myDirty = True
            Else
                If Not Me.LockedForRead Then Throw New ProgrammingError("Record not locked!")
            End If
        End Sub

        Protected Sub FieldUpdate(ByVal FieldName As String)
            Me.FireFieldChanged(FieldName)
        End Sub

        Protected Sub WriteValue(ByVal rs As ADODB.Recordset, ByVal AdoFieldName As String, ByVal newValue As Object)
            InitAccess(True)
            Me.DB.SafeSetValue(rs, AdoFieldName, newValue)
            FieldUpdate(AdoFieldName)
        End Sub

        ''' <summary>
        ''' Nothing is treated as "". A non-negative MaxLength truncates, and an empty string is
        ''' stored as DBNull. Example: MaxLength 3 with "abcdef" stores "abc". With MaxLength 0 and
        ''' "x", the truncated "" goes through the first branch and is stored as an empty string,
        ''' not DBNull.
        ''' </summary>
        Protected Sub WriteString(ByVal rs As ADODB.Recordset, ByVal AdoFieldName As String, ByVal newValue As String, Optional ByVal MaxLength As Integer = -1)
            InitAccess(True)
            If newValue Is Nothing Then newValue = ""
            If (MaxLength >= 0) AndAlso (newValue.Length > MaxLength) Then
                Me.DB.SafeSetValue(rs, AdoFieldName, Left(newValue, MaxLength))
            ElseIf newValue = "" Then
                Me.DB.SafeSetValue(rs, AdoFieldName, DBNull.Value)
            Else
                Me.DB.SafeSetValue(rs, AdoFieldName, newValue)
            End If
            Me.FieldUpdate(AdoFieldName)
        End Sub

        ''' <summary>
        ''' Nothing and DBNull both read as ""; other non-string values are converted with ToString.
        ''' </summary>
        Protected Function ReadString(ByVal rs As ADODB.Recordset, ByVal AdoFieldName As String) As String
            InitAccess()
            Dim val As Object = Me.DB.SafeRetrieveValue(rs, AdoFieldName)
            If TypeOf val Is String Then Return CStr(val)
            If val Is Nothing Then
                Return ""
            End If
            If IsDBNull(val) Then Return "" Else Return val.ToString
        End Function

        ''' <summary>
        ''' Returns a boxed DateTime, or Nothing for DBNull and any other type, so callers must test
        ''' before unboxing.
        ''' </summary>
        Protected Function ReadDate(ByVal rs As ADODB.Recordset, ByVal AdoFieldName As String) As Object
            InitAccess()
            Dim val As Object = Me.DB.SafeRetrieveValue(rs, AdoFieldName)
            If TypeOf val Is DateTime Then Return val
            Return Nothing
        End Function

        ''' <summary>
        ''' DBNull, Nothing, overflow and unconvertible values all give 0. A fractional value is
        ''' rounded to even by CType, so 2.5 gives 2 and 3.5 gives 4.
        ''' </summary>
        Protected Function ReadNumber(ByVal rs As ADODB.Recordset, ByVal AdoFieldName As String) As Integer
            InitAccess()
            Dim val As Object = Me.DB.SafeRetrieveValue(rs, AdoFieldName)
            If Not IsDBNull(val) Then
                Try
                    Return CType(val, Integer)
                Catch e As Exception
                    Return 0
                End Try
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Unlike the other readers, this one skips InitAccess and works without a lock. DBNull or
        ''' a value that fails to parse gives ZeroGUID.
        ''' </summary>
        Protected Function ReadGUID(ByVal rs As ADODB.Recordset, ByVal AdoFieldName As String) As GuidString
            Dim val As Object = Me.DB.SafeRetrieveValue(rs, AdoFieldName)
            If IsDBNull(val) Then Return ZeroGUID
            Try
                Return New GuidString(CStr(val))
            Catch e As Exception
                Return ZeroGUID
            End Try
        End Function

        ''' <summary>
        ''' The key set is fixed by the Recordset's fields, so Add, Clear and Remove all throw.
        ''' </summary>
        Public Sub Add(ByVal key As Object, ByVal value As Object) Implements IDictionary.Add
            Throw New NotSupportedException()
        End Sub

        Public Sub Clear() Implements IDictionary.Clear
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' The key is lowercased to match FieldList; a Nothing key throws NullReferenceException.
        ''' </summary>
        Public Function Contains(ByVal key As Object) As Boolean Implements IDictionary.Contains
            Return Me.FieldList.Contains(key.ToString.ToLower)
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements IDictionary.CopyTo
            Throw New System.NotImplementedException
        End Sub

        Public ReadOnly Property Count() As Integer Implements IDictionary.Count
            Get
                Return Me.FieldList.Count
            End Get
        End Property

        ''' <summary>
        ''' Walks FieldList by index. Value and Current re-read the field through FieldValue on
        ''' every access rather than caching it. With ReturnEntry set, each item is a
        ''' DictionaryEntry; otherwise it is the value alone.
        ''' </summary>
        Public Class FieldEnumerator : Implements System.Collections.IDictionaryEnumerator

            Protected Outer As Record
            Protected pos As Integer = -1
            Protected ReturnEntry As Boolean

            Friend Sub New(ByVal outer As Record, ByVal returnEntry As Boolean)
                Me.Outer = outer
                Me.ReturnEntry = returnEntry
            End Sub

            Public ReadOnly Property Entry() As System.Collections.DictionaryEntry Implements System.Collections.IDictionaryEnumerator.Entry
                Get
                    Return New System.Collections.DictionaryEntry(Key, Value)
                End Get
            End Property

            Public ReadOnly Property Key() As Object Implements System.Collections.IDictionaryEnumerator.Key
                Get
                    Return Me.Outer.FieldList.Item(pos)
                End Get
            End Property

            Public ReadOnly Property Value() As Object Implements System.Collections.IDictionaryEnumerator.Value
                Get
                    Return Me.Outer.FieldValue(CStr(Me.Outer.FieldList.Item(pos)))
                End Get
            End Property

            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    If Me.ReturnEntry Then Return Me.Entry Else Return Me.Value
                End Get
            End Property

            ''' <summary>
            ''' Example with 3 fields: pos goes -1, 0, 1, 2, and the next call returns False. An
            ''' empty list returns False at once, since -1 &gt;= -1.
            ''' </summary>
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                If Me.pos >= Me.Outer.FieldList.Count - 1 Then
                    Return False
                End If
                Me.pos += 1
                Return True
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                Me.pos = -1
            End Sub
        End Class

        ''' <summary>
        ''' For Each over a Record uses this public GetEnumerator, so loops such as those in
        ''' TestForResync and LoadValueDictionary receive DictionaryEntry items.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IDictionaryEnumerator Implements IDictionary.GetEnumerator
            Return New FieldEnumerator(Me, True)
        End Function

        ''' <summary>
        ''' Reached only through the IEnumerable interface, for example the cast in Values; it
        ''' yields bare field values.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New FieldEnumerator(Me, False)
        End Function

        ''' <summary>
        ''' Fixed size but not read-only: values can be set through Item, while the keys never
        ''' change.
        ''' </summary>
        Public ReadOnly Property IsFixedSize() As Boolean Implements IDictionary.IsFixedSize
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IDictionary.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements IDictionary.IsSynchronized
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Both directions lowercase the key before calling FieldValue.
        ''' </summary>
        Public Property Item(ByVal key As System.Object) As System.Object Implements IDictionary.Item
            Get
                Return Me.FieldValue(key.ToString.ToLower)
            End Get
            Set(ByVal Value As System.Object)
                Me.FieldValue(key.ToString.ToLower) = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns a copy as an array, so later SetRS calls do not change a Keys result already
        ''' handed out.
        ''' </summary>
        Public ReadOnly Property Keys() As System.Collections.ICollection Implements IDictionary.Keys
            Get
                Return Me.FieldList.ToArray()
            End Get
        End Property

        Public Sub Remove(ByVal key As Object) Implements IDictionary.Remove
            Throw New NotSupportedException()
        End Sub

        Public ReadOnly Property SyncRoot() As System.Object Implements IDictionary.SyncRoot
            Get
                Throw New System.NotImplementedException
            End Get
        End Property

        ''' <summary>
        ''' The cast to IEnumerable selects GetEnumerator1, which yields values instead of entries.
        ''' The result is a copied array, read once per field at the time of the call.
        ''' </summary>
        Public ReadOnly Property Values() As System.Collections.ICollection Implements IDictionary.Values
            Get
                Dim Res As ArrayList = New ArrayList
                Dim obj As Object
                For Each obj In CType(Me, System.Collections.IEnumerable)
                    Res.Add(obj)
                Next
                Return Res.ToArray
            End Get
        End Property

    End Class

End Namespace
