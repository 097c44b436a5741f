Imports elvobex.lib
Imports elvobex.manager.controls
Imports elvobex.manager.db
Imports elvobex.manager.GlobalDeclarations

''' <summary>
''' Holds the record the user works on (the active list row) and tells the detail view and the
''' lists when it or the current tree node changes, when the data should be read again, and when
''' the record has an error. The editors ask it for the read and write locks; a write lock is
''' given back, with the changes written, when the record changes, when the data is persisted or
''' when the user has not edited for a while.
''' </summary>
Friend Class CurrentRecordManager
    Public Event CurrentRowChanged(ByVal rec As StructureRecord, ByVal itemGuid As GuidString, ByVal isChildRow As Boolean)
    Public Event CurrentNodeChanged(ByVal NodeID As Integer, ByVal forceRefresh As Boolean)
    Public Event PleaseRefreshData()
    Public Event RecordHasError(ByVal source As CurrentRecordManager, ByVal ex As System.Exception)

    Protected mm As MainManager
    Protected myRecord As StructureRecord

    ''' <summary>
    ''' How long a write lock is kept after the last edit.
    ''' </summary>
    Protected Const UnlockInterval As Integer = 60000
    Protected WithEvents UnlockTimer As New Timer

    ''' <summary>
    ''' The record of the active row; Nothing for none (a child row, no structure).
    ''' </summary>
    Public ReadOnly Property Record() As StructureRecord
        Get
            Return myRecord
        End Get
    End Property

    Public Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
                UnlockTimer.Interval = UnlockInterval
            Case NfEvent.EventTypeEnum.FinishDB
                PersistData()
                myRecord = Nothing
            Case NfEvent.EventTypeEnum.FinishApp
                UnlockTimer.Stop()
        End Select
    End Sub

    ''' <summary>
    ''' The tree's current node has changed: parentID is the node whose list is shown, nodeID the
    ''' node selected under it (0 for none). The pending changes are written first.
    ''' </summary>
    Public Sub FireCurrentNodeChanged(ByVal parentID As Integer, ByVal nodeID As Integer, ByVal forceRefresh As Boolean)
        PersistData()
        RaiseEvent CurrentNodeChanged(parentID, forceRefresh)
    End Sub

    ''' <summary>
    ''' The active list row has changed: rec is its record (Nothing for none), isChildRow a sub-row
    ''' that the detail view does not show. The changes of the record left are written first.
    ''' </summary>
    Public Sub FireCurrentRowChanged(ByVal rec As StructureRecord, ByVal itemGuid As GuidString, ByVal isChildRow As Boolean)
        If rec IsNot myRecord Then PersistData()
        myRecord = rec
        RaiseEvent CurrentRowChanged(rec, itemGuid, isChildRow)
    End Sub

    ''' <summary>
    ''' Asks the views to read the data of the current record again.
    ''' </summary>
    Public Sub FirePleaseRefreshData()
        RaiseEvent PleaseRefreshData()
    End Sub

    ''' <summary>
    ''' Takes the read lock of the current record (for reading its fields).
    ''' </summary>
    Public Sub LockForEditRead()
        If myRecord Is Nothing Then Return
        Try
            myRecord.TryLock(ReadWriteEnum.Read)
        Catch ex As Exception
            RaiseEvent RecordHasError(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the write lock of the current record for an edit by editor; undoName names the edit
    ''' in the undo list (Nothing: the usual name). An edit's lock keeps the old values (a lock
    ''' without edits, as the list takes on its active row, gives way to it), and unless a
    ''' transaction runs the edit's own is prepared, in which the record's update (whoever calls
    ''' it) makes the undo entry. False when the record cannot be locked (the user has been told
    ''' by the data layer) or is read-only.
    ''' </summary>
    Public Function LockForEditWrite(ByVal editor As Object, ByVal undoName As String) As Boolean
        If myRecord Is Nothing OrElse mm.UserAccess.ReadOnly Then Return False
        If myRecord.IsLockedForWrite AndAlso myRecord.Dirty Then
            RestartUnlockTimer()
            Return True
        End If
        Try
            If myRecord.IsLockedForWrite Then myRecord.CancelLock()
            If Not mm.db.IsTransactionRunning Then mm.db.PrepareTransaction(New UIActionInfo(If(undoName, mm.UndoActionName), Nothing))
            myRecord.TryLock(ReadWriteEnum.UndoableWrite)
        Catch ex As Exception
            RaiseEvent RecordHasError(Me, ex)
            Return False
        End Try
        RestartUnlockTimer()
        Return myRecord.IsLockedForWrite
    End Function

    ''' <summary>
    ''' The user is still editing: the write lock is kept for another interval.
    ''' </summary>
    Public Sub RestartUnlockTimer()
        UnlockTimer.Stop()
        UnlockTimer.Start()
    End Sub

    ''' <summary>
    ''' Writes the changes of the current record and gives its write lock back; a lock without
    ''' changes is only given back (no undo entry).
    ''' </summary>
    Public Sub PersistData()
        UnlockTimer.Stop()
        If myRecord Is Nothing OrElse Not myRecord.IsLockedForWrite Then Return
        Try
            myRecord.Update(False, False)
        Catch ex As Exception
            RaiseEvent RecordHasError(Me, ex)
        End Try
    End Sub

    Private Sub UnlockTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles UnlockTimer.Tick
        PersistData()
    End Sub
End Class
