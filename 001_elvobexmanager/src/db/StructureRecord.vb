' Wraps the current row of an ADODB cursor over item and node data, exposing its columns as typed
' properties and adding locking, undo capture and log entries on top of the base Record. A plain
' record reads and writes one recordset. A combo record reads from the node recordset it was
' given. While it is write-locked, it sends item writes to a second recordset on the Items table,
' sought to the node's ItemGUID. TryLock points RS at that item recordset for the base lock and
' then back at the node recordset; Update and CancelLock repeat the switch, so they act on the row
' TryLock locked. The three-argument SetRS must run before the properties are used, because it
' fills ReadRS, WriteRS, the field list and the item/node flags that later choose the copy, log
' and undo variants.
Option Explicit On 

Imports NfLib = elvobex.lib
Imports Ex = elvobex.lib.ex
Imports Util = elvobex.lib.Util
Imports elvobex.lib.Util
Imports elvobex.manager.DB
Imports elvobex.manager.gd
Imports elvobex.manager.DB.Transaction
Imports DBM = elvobex.manager.DB.Transaction
Imports ADODB
Imports File = elvobex.lib.File
Imports elvobex.manager.db.Queries

Namespace db

''' <summary>
''' Node properties read and write through NodeRS and item properties through ItemRS; in a non-combo
''' record both name the same recordset, so every property lands on the one row.
''' </summary>
Public Class StructureRecord
    Inherits Record

    '-- the server's Items.Path column is nvarchar(400) (SqlDBTools.CreateDBStructure)
    Public Const ServerMaxPathLength As Integer = 400
    '-- ReadRS holds the nodes (or the whole row), WriteRS the items a combo writes to
    Protected ReadRS, WriteRS As Recordset
    ''' <summary>
    ''' MyHasItems and MyHasNodes come from SetRS and say which tables the row covers; they choose
    ''' the CopyTo branch, the log entry and ReadOnlyCombined. myIsComboInWriteMode is set only by
    ''' TryLock, and it is cleared when a write lock fails or, without native seek, by ResetLock.
    ''' </summary>
    Protected MyHasItems, MyHasNodes, myIsComboInWriteMode As Boolean
    ''' <summary>
    ''' Set on every CreateUndoAction run that gets past its early exits, even when the action is
    ''' not queued in the transaction.
    ''' </summary>
    Protected myLastUndoAction As UndoRedo.UndoAction
    '-- what DeactivateCombo saved to restore the combo later
    Protected ComboDeactivated As Recordset
    Protected ComboDataFeaturesSaved As GlobalDeclarations.DataFeaturesEnum
    Protected ComboCursorTypeSaved As GlobalDeclarations.CursorType
    '-- the item GUID a new node was created for, logged by CreateLogEntry
    Friend ItemContextGuid As NfLib.GuidString

    '--------------------------------------------------------------------------------
    ' read-only Interface
    '--------------------------------------------------------------------------------

#Region "read-only Interface"
    Public Function GetIsCombo() As Boolean
        Return IsCombo
    End Function

    Protected ReadOnly Property NodeRS() As Recordset
        Get
            ' Node columns always come from ReadRS, also in combo write mode, because a combo's
            ' ReadRS holds the node row.
            Return ReadRS
        End Get
    End Property

    ''' <summary>
    ''' In combo write mode, item columns go to WriteRS, the Items row sought for the node;
    ''' otherwise they go to ReadRS. A non-combo record sets both fields to the same recordset, so
    ''' the choice only matters for combos.
    ''' </summary>
    Public ReadOnly Property ItemRS() As Recordset
        Get
            If IsComboInWriteMode Then
                Return WriteRS
            Else
                Return ReadRS
            End If
        End Get
    End Property

    Protected ReadOnly Property IsCombo() As Boolean
        Get
            ' The combo role depends on the cursor type alone, so DeactivateCombo turns it off
            ' here by changing the cursor type.
            Return (MyCursor.Type = GlobalDeclarations.CursorType.ComboCursor)
        End Get
    End Property

    Protected ReadOnly Property IsComboInWriteMode() As Boolean
        Get
            Return myIsComboInWriteMode
        End Get
    End Property

    Friend ReadOnly Property LastUndoAction() As UndoRedo.UndoAction
        Get
            Return myLastUndoAction
        End Get
    End Property

    Public Function GetHasItems() As Boolean
        Return MyHasItems
    End Function

    Public Function GetHasNodes() As Boolean
        Return MyHasNodes
    End Function

    ''' <summary>
    ''' A record of its own on a clone of this record's cursor, on the same row and locked for
    ''' read, so reading it leaves this record's lock and position alone.
    ''' </summary>
    Public ReadOnly Property LockedCopy() As StructureRecord
        Get
            Dim copy As StructureRecord = MyCursor.CreateClone(GlobalDeclarations.DataFeaturesEnum.None, True).StructureRec
            copy.TryLock(GlobalDeclarations.ReadWriteEnum.Read, True)
            Return copy
        End Get
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            ' Tests RS, which the constructor sets through the base SetRS, and not ReadRS or
            ' WriteRS, which stay Nothing until the three-argument SetRS runs.
            Return Not RS Is Nothing
        End Get
    End Property

#End Region   ' read-only Interface

    '--------------------------------------------------------------------------------
    ' read-write Interface
    '--------------------------------------------------------------------------------

#Region "read-write Interface"
    Friend Overloads Sub SetRS(ByVal rs As Recordset)
        ' Callers must use the overload with the node and item flags; this one throws, so a record
        ' is never left without its flags and recordset pair.
        Throw New Exception("Für die Klasse StructureRecord muss die Methode SetRS mit zusätzlichen Parametern aufgerufen werden!")
    End Sub

    Friend Overloads Sub SetRS(ByVal rs As Recordset, _
        ByVal hasNodes As Boolean, _
        ByVal hasItems As Boolean)
        ' The base class stores rs as RS before the read/write split below.
        MyBase.SetRS(rs)
        MyHasItems = hasItems
        MyHasNodes = hasNodes

        '-- eine Item-Only RS wird für eine ComboRecord zur Read-RS
        If IsCombo Then
            ' For a combo, the given recordset becomes the read side; writes go to the separate
            ' Items recordset opened below.
            ReadRS = rs
            Try
                WriteRS = DB.CreateGenericRS(True, False, False, False)
                ' With native seek, the Items table is opened directly on its guid index, so a
                ' later seek by GUID can use it. Otherwise a query is opened with the
                ' search-cursor table hints; its comparison with NULL matches no row, so the
                ' recordset starts empty but carries the Items columns.
                If DB.ActiveConnection.SupportsNativeSeek Then
                    WriteRS.Open("Items", Options:=CommandTypeEnum.adCmdTableDirect)
                    WriteRS.Index = "guid"
                Else
                    Dim sqlTableHint As String = DB.SqlTableHints(GlobalDeclarations.CursorType.SearchCursor)
                    WriteRS.Open("SELECT * FROM Items " & sqlTableHint & " WHERE GUID = NULL;")
                End If

                '-- Eine Combo verwendet ReadRS und WriteRS, um eine Verbindung
                '   zwischen dem Nodes- und Itemes-Recordset herzustellen.
                '   Daher wird der FieldList die Spalte ItemGUID hinzugefügt:
                Dim fld As Field
                ' Every column of the read recordset not already in FieldList is added, so names
                ' already present are skipped and none are duplicated.
                For Each fld In rs.Fields
                    If Not FieldList.Contains(fld.Name) Then FieldList.Add(fld.Name)
                Next
            Catch ex As Exception
                ' Any failure while creating or opening the write recordset is converted to the
                ' database exception type with this context text.
                Throw DB.ConvertException("SetRS failed", ex, Nothing)
            End Try
        Else
            ' Outside a combo, reads and writes share one recordset, so ItemRS and NodeRS are the
            ' same.
            ReadRS = rs
            WriteRS = rs
        End If

        '-- Die Keywords werden per subsql generiert!
        If hasItems Then FieldList.Add("Keywords")
    End Sub

#End Region   ' read-write Interface

    '-- Hilfsmodule für Transfer.CreateItem()
    Public Sub CopyTo(ByVal targetRec As StructureRecord, _
        Optional ByVal CopyItemGUID As Boolean = False)
        InitAccess(False)
        ' An item-bearing source copies only item columns and a node-only source only node
        ' columns. A source with both flags takes the item branch, so its node columns are not
        ' copied.
        If MyHasItems Then
            targetRec.ParentCount = ParentCount
            targetRec.Target = Target
            targetRec.TargetType = TargetType
            Dim myDocType As GlobalDeclarations.DocTypeEnum = DocType
            Dim myPath As String = Path
            ' DocType is set before Priority is copied further down. Setting Folder also writes
            ' SortPriority strongTop, and the later Priority copy replaces that with the source's
            ' value.
            targetRec.DocType = myDocType
            targetRec.Path = myPath

            '-- Server hat für Path eine Obergrenze:
            If myDocType And GlobalDeclarations.DocTypeEnum.Link Then
                ' DocType is tested as a bit flag, so any type with the Link bit set qualifies. On
                ' a server target, a longer path is written again with only its last 400
                ' characters; a 450-character path keeps characters 50 to 449, so the end of the
                ' path with the file name survives.
                If targetRec.DB.IsServerConnection AndAlso _
                   myPath.Length > ServerMaxPathLength Then
                    targetRec.Path = myPath.Substring(myPath.Length - ServerMaxPathLength)
                End If
            End If
            targetRec.RefDate = RefDate

            '-- Die alten DBs unterstützen keine Plain-Texte mehr,
            '   daher müssen diese nach HTML konvertiert werden:
            If TextFormat = GlobalDeclarations.TextFormatEnum.PlainText Then
                targetRec.TextFormat = GlobalDeclarations.TextFormatEnum.HTML
                targetRec.Note = Util.PlainText2HTML(Note)
            Else
                targetRec.TextFormat = TextFormat
                targetRec.Note = Note
            End If
            targetRec.Title = Title
            targetRec.Priority = Priority
            targetRec.Provider = Provider
            targetRec.SourceProvider = SourceProvider
            targetRec.SourcePath = SourcePath
            ' The item GUID is copied only on request; otherwise the target keeps the GUID it
            ' already holds.
            If CopyItemGUID Then
                targetRec.GUID = GUID
            End If

            targetRec.Icon = Icon
            targetRec.SetReadOnly()
        ElseIf MyHasNodes Then
            targetRec.NodeID = NodeID
            targetRec.ParentID = ParentID
            targetRec.Pos = Pos
            ' The node read-only flag is copied straight into the target's mybReadOnly member
            ' rather than through SetNodeReadOnly.
            targetRec.mybReadOnly = NodeReadOnlyFlag
            targetRec.ItemGUID = ItemGUID
            targetRec.Fertile = Fertile
            targetRec.ListChildren = ListChildren
            targetRec.StructChildren = StructChildren
            targetRec.StructElem = StructElem
            targetRec.ListElem = ListElem
        End If
    End Sub

    '--------------------------------------------------------------------------------
    ' Overrides 
    '--------------------------------------------------------------------------------

    Public Overrides Sub Delete(Optional ByVal dummy As Boolean = False, Optional ByVal BlockLog As Boolean = False)
        Try
            ' The undo snapshot takes the current values as the old state, so an undo can bring
            ' the row back; it is made before the row is removed, while its values can still be
            ' read.
            If CBool(DB.CurTrans.CreateUndoObjectFlag) Then CreateUndoAction(False, True, False)

            ' BlockLog suppresses logging. Otherwise the action passed depends on whether the
            ' record has items, and CreateLogEntry decides which entry, if any, is written.
            If Not BlockLog Then
                If Not MyHasItems Then
                    CreateLogEntry(LogFile.LogModeEnum.Write, LogFile.LogActionEnum.DeleteNodeAlone)
                Else
                    CreateLogEntry(LogFile.LogModeEnum.Write, LogFile.LogActionEnum.DeleteRecord)
                End If
            End If

        Catch ex As DBAccessException 'conversion for DBAccessException is already done, just reThrow
            Throw
        End Try

        Try
            ' If the delete fails, the pending edit is cancelled and the converted exception is
            ' raised, and the lock is not reset. ResetLock runs only after a successful delete.
            RS.Delete()
        Catch ex As Exception
            RS.CancelUpdate()
            Throw DB.ConvertException("StructureRecord.Delete", ex, Nothing)
        End Try

        ResetLock()
    End Sub

    ''' <summary>
    ''' Fills the action's NewValues from the current row. LockedForRead is forced to True for the
    ''' read and restored in Finally, even if loading throws.
    ''' </summary>
    Public Sub AddNewValuesToUndoAction(ByVal action As UndoRedo.UndoAction)
        Dim trans As Transaction = DB.CurTrans

        Dim LockStatus As Boolean = LockedForRead
        LockedForRead = True
        Try
            LoadValueDictionary(action.NewValues)
        Finally
            LockedForRead = LockStatus
        End Try
    End Sub

    ''' <summary>
    ''' Builds an undo action from the saved old values, this record, or both, depending on the
    ''' three flags. It does nothing on read-only access or when the transaction does not ask for
    ''' undo objects.
    ''' </summary>
    Public Overrides Sub CreateUndoAction(ByVal oldAsOld As Boolean, ByVal currentAsOld As Boolean, ByVal currentAsNew As Boolean)
        Dim Rec As StructureRecord
        Dim oldValues As System.Collections.IDictionary
        Dim trans As Transaction = DB.CurTrans

        If DB.Access.ReadOnly Then Exit Sub
        If Not trans.CreateUndoObjectFlag Then Exit Sub


        ' oldAsOld needs the state captured earlier; a missing snapshot raises a ProgrammingError
        ' instead of producing an incomplete action.
        If oldAsOld Then
            oldValues = MyOldValues
            If MyOldValues Is Nothing Then
                Throw New Ex.ProgrammingError("Undo object creation was attempted though no undo state was saved in TryLock")
            End If
        End If
        ' The record itself is passed when its current values are to serve as the old state or the
        ' new state.
        If currentAsNew Or currentAsOld Then
            Rec = Me
        End If

        ' When both old and new state would be used but nothing has changed, the record is left
        ' out, so the action carries only the old values.
        If oldAsOld And currentAsNew And Not MyDirty Then
            Rec = Nothing
        End If

        ' The previous lock status is saved and put back in Finally, so a failing UndoAction
        ' constructor does not leave the record marked as read-locked.
        Dim LockStatus As Boolean = LockedForRead
        Try
            LockedForRead = True
            Dim action As New UndoRedo.UndoAction(trans.UndoActionInfoFlag, Rec, oldValues, currentAsOld, MyHasItems, MyHasNodes)
            ' Records without the createUndoEntries feature still get an action in
            ' myLastUndoAction, but it is not added to the transaction's list.
            If Me.DataFeature(DataFeaturesEnum.createUndoEntries) Then            '--- show not appear in undo log file, if marked as not recordable
                trans.ActionList.Add(action)
            End If
            myLastUndoAction = action
        Catch ex As DBAccessException 'conversion for DBAccessException is already done, just reThrow
            Throw
        Finally
            LockedForRead = LockStatus
        End Try
    End Sub

    ''' <summary>
    ''' The Mode parameter is not used, and Action only separates the two delete cases on a dirty
    ''' row; every entry written takes its mode and action from the record's state. New rows log
    ''' NewRecord, dirty rows log edit or delete entries, and other rows log a read entry. Nothing
    ''' is logged on a read-only medium.
    ''' </summary>
    Public Overrides Sub CreateLogEntry(ByVal Mode As LogFile.LogModeEnum, ByVal Action As LogFile.LogActionEnum)
        If DB.ReadOnlyMedium Then Exit Sub
        Try
            ' For a new row, the key depends on the tables: item GUID with NodeID when both are
            ' present, item GUID with 0 for items only. A node-only row uses ItemContextGuid and
            ' logs nothing when no context GUID was set.
            If IsRecordNew Then
                If MyHasItems And MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Write, _
                                       LogFile.LogActionEnum.NewRecord, _
                                       GUID, NodeID)
                ElseIf MyHasItems And Not MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Write, _
                                       LogFile.LogActionEnum.NewRecord, _
                                       GUID, 0)
                ElseIf MyHasNodes AndAlso Not ItemContextGuid Is Nothing _
                AndAlso Not ItemContextGuid.Equals(GlobalDeclarations.ZeroGUID) Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Write, _
                                       LogFile.LogActionEnum.NewRecord, _
                                       ItemContextGuid, NodeID)
                    ' The context GUID is cleared after one use, so a later log call on the same
                    ' node does not repeat the NewRecord entry.
                    ItemContextGuid = Nothing
                End If
            ElseIf MyDirty Then
                If Action = LogFile.LogActionEnum.DeleteRecord Then
                    If Not MyHasItems And MyHasNodes Then
                        DB.Log.AddLogEntry(DB, _
                                            LogFile.LogModeEnum.Write, _
                                            LogFile.LogActionEnum.DeleteRecord, _
                                            ItemGUID, ParentID)
                    End If
                ElseIf Action = LogFile.LogActionEnum.DeleteNodeAlone Then
                    If Not MyHasItems And MyHasNodes Then
                        DB.Log.AddLogEntry(DB, _
                                            LogFile.LogModeEnum.Write, _
                                            LogFile.LogActionEnum.DeleteNodeAlone, _
                                            ItemGUID, ParentID)
                    End If
                ElseIf MyHasItems And MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Write, _
                                       LogFile.LogActionEnum.EditRecord, _
                                       GUID, NodeID)
                ElseIf MyHasItems And Not MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Write, _
                                       LogFile.LogActionEnum.EditRecord, _
                                       GUID, 0)
                End If
            Else
                ' An unchanged existing row logs a read entry keyed by item GUID, and by NodeID
                ' when nodes are present. A node-only row uses its ItemGUID with NodeID.
                If MyHasItems And MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Read, _
                                       LogFile.LogActionEnum.ReadRecord, _
                                       GUID, NodeID)
                ElseIf MyHasItems And Not MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Read, _
                                       LogFile.LogActionEnum.ReadRecord, _
                                       GUID, 0)
                ElseIf Not MyHasItems And MyHasNodes Then
                    DB.Log.AddLogEntry(DB, _
                                       LogFile.LogModeEnum.Read, _
                                       LogFile.LogActionEnum.ReadRecord, _
                                       ItemGUID, NodeID)
                End If
            End If
        Catch ex As DBAccessException 'conversion for DBAccessException is already done, just reThrow
            Throw
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    ' own Method Section
    '--------------------------------------------------------------------------------

    Public Sub New(ByVal rs As Recordset, _
                     ByVal cursor As Cursor, _
                     ByVal db As DbMain, _
                     ByVal dataFeatures As GlobalDeclarations.DataFeaturesEnum)
        ' Only the base SetRS runs here; ReadRS, WriteRS and the item/node flags stay unset until
        ' the three-argument SetRS is called.
        MyBase.New(db, dataFeatures)
        MyBase.SetRS(rs)
        MyCursor = cursor   '-- neue Cursor-Property von Record
    End Sub

    ''' <summary>
    ''' Runs under a lock on the instance. Without native seek, combo write mode ends and WriteRS is
    ''' closed here. With native seek, both are left as they are until the next TryLock sets the
    ''' flag again.
    ''' </summary>
    Protected Overrides Sub ResetLock(Optional ByVal onlyRevertToReadLock As Boolean = False)
        SyncLock Me
            MyBase.ResetLock(onlyRevertToReadLock)
            If IsComboInWriteMode Then
                If Not DB.ActiveConnection.SupportsNativeSeek Then
                    myIsComboInWriteMode = False
                    WriteRS.Close()
                End If
            End If
        End SyncLock
    End Sub

    Friend Overrides Sub LoadValueDictionary(ByRef dict As System.Collections.IDictionary)
        MyBase.LoadValueDictionary(dict)
    End Sub

#Region "Value Methods for read/write"
    '--------------------------------------------------------------------------------
    ' Value Methods for read/write
    '--------------------------------------------------------------------------------

    Default Public Overrides Property FieldValue(ByVal key As String) As Object
        Get
            ' Keys are compared in lower case, so callers may use any casing, and an unknown key
            ' yields Nothing. Some keys map to differently named properties: id to NodeID, text to
            ' Note, sortpriority to Priority, readonly to ReadOnlyFlag.
            Select Case key.ToLower
                Case "provider"
                    Return Provider
                Case "sourceprovider"
                    Return SourceProvider
                Case "doctype"
                    Return DocType
                Case "filename"
                    Return FileName
                Case "guid"
                    Return GUID
                Case "listchildren"
                    Return ListChildren
                Case "structchildren"
                    Return StructChildren
                Case "icon"
                    Return Icon
                Case "itemguid"
                    Return ItemGUID
                Case "log"
                    Return Log
                Case "id"
                    Return NodeID
                Case "textformat"
                    Return TextFormat
                Case "text"
                    Return Note
                Case "title"
                    Return Title
                Case "parentcount"
                    Return ParentCount
                Case "parentid"
                    Return ParentID
                Case "path"
                    Return Path
                Case "sourcepath"
                    Return SourcePath
                Case "pos"
                    Return Pos
                Case "fertile"
                    Return Fertile
                Case "listelem"
                    Return ListElem
                Case "structelem"
                    Return StructElem
                Case "sortpriority"
                    Return Priority
                Case "readonly"
                    Return ReadOnlyFlag
                Case "nodereadonly"
                    Return NodeReadOnlyFlag
                Case "refdate"
                    Return RefDate
                Case "targettype"
                    Return TargetType
                Case "target"
                    Return Target
                Case Else
                    Return Nothing
            End Select
        End Get
        Set(ByVal value As Object)
            ' Values go through the same properties, so their rules apply. Setting pos on a combo
            ' throws a ProgrammingError, and setting textformat to PlainText also throws.
            Select Case key.ToLower
                Case "provider"
                    Provider = CType(value, GlobalDeclarations.ProviderEnum)
                Case "sourceprovider"
                    SourceProvider = CType(value, GlobalDeclarations.ProviderEnum)
                Case "doctype"
                    DocType = CType(value, GlobalDeclarations.DocTypeEnum)
                ' filename and log are derived, read-only values, so setting them does nothing.
                Case "filename"
                Case "guid"
                    GUID = CType(value, NfLib.GuidString)
                Case "listchildren"
                    ListChildren = CType(value, Integer)
                Case "structchildren"
                    StructChildren = CType(value, Integer)
                Case "icon"
                    Icon = CType(value, ImageUnion)
                Case "itemguid"
                    ItemGUID = CType(value, NfLib.GuidString)
                Case "log"
                Case "id"
                    NodeID = CType(value, Integer)
                Case "textformat"
                    TextFormat = CType(value, GlobalDeclarations.TextFormatEnum)
                Case "text"
                    Note = CStr(value)
                Case "title"
                    Title = CStr(value)
                Case "parentcount"
                    ParentCount = CType(value, Integer)
                Case "parentid"
                    ParentID = CType(value, Integer)
                Case "path"
                    Path = CStr(value)
                Case "sourcepath"
                    SourcePath = CStr(value)
                Case "pos"
                    Pos = CType(value, Integer)
                Case "fertile"
                    Fertile = CType(value, Boolean)
                Case "listelem"
                    ListElem = CType(value, Boolean)
                Case "structelem"
                    StructElem = CType(value, Boolean)
                Case "sortpriority"
                    Priority = CType(value, Integer)
                Case "readonly"
                    ' For readonly and nodereadonly the passed value is not used; the key only
                    ' calls the matching setter method.
                    SetReadOnly()
                Case "nodereadonly"
                    SetNodeReadOnly()
                Case "refdate"
                    ' RefDate takes the raw value and leaves the Date, empty and DBNull handling
                    ' to its setter.
                    RefDate = value
                Case "targettype"
                    TargetType = CType(value, GlobalDeclarations.TargetTypeEnum)
                Case "target"
                    Target = CStr(value)
                    '-- alte Feldnamen:
                Case "Provider2", "Guid2", "Title2", "Path2", "NodeID2", "ItemStructureID", "NodeStructureID"
                    '                             ignorieren!
                Case Else
            End Select
        End Set
    End Property

    '--------------------------------------------------------------------------------
    ' special properties section
    '--------------------------------------------------------------------------------

    Protected Sub SwitchToItemRS(Optional ByVal positionCursor As Boolean = True)
        '-- positioniere ItemRS auf aktuelle Combo-Position (nur tätig, wenn keine Nativ-seeks):
        RS = ItemRS
        ' RS is pointed at ItemRS even when positionCursor is False, so callers must set it back
        ' to NodeRS, as TryLock, Update and CancelLock do in Finally.
        If positionCursor Then
            Try
                ' A node row that is gone raises RecordDeletedException, which the catch below
                ' handles the same way as a deleted item.
                If Not RsHasRecord(DB, NodeRS) Then
                    Throw New RecordDeletedException(Nothing, Nothing)
                End If
                ' The node's ItemGUID is read as text and sought in the GUID column of ItemRS;
                ' this ties the node row to its item row.
                Dim guidText As String = Util.CStr2(NodeRS.Fields("ItemGUID").Value)
                MyCursor.InternalSeek(ItemRS, "GUID", guidText)
            Catch ex1 As Exception
                Dim ex2 As Exception = DB.ConvertException("Seek failed in Combo Record", ex1, Nothing)
                ' After any failure the exception is converted once. For a deletion, ItemRS is
                ' moved one row before the first, and any error from that move is swallowed, so
                ' the caller always sees the converted exception.
                If TypeOf ex2 Is RecordDeletedException Then
                    '-- if deleted, move to beforeFirst like in a normal delete operation:
                    Try
                        ItemRS.Move(-1, CType(ADODB.BookmarkEnum.adBookmarkFirst, Object))
                    Catch
                    End Try
                End If
                Throw ex2
            End Try
        End If
    End Sub

    '-- lock für Items und Nodes getrennt:
    Public Overrides Sub TryLock(Optional ByVal readWrite As GlobalDeclarations.ReadWriteEnum = GlobalDeclarations.ReadWriteEnum.Read, Optional ByVal BlockReadLog As Boolean = False)
        ' For a combo, the mode is decided again on every call: write and temporary locks turn
        ' write mode on, and any other lock turns it off.
        If IsCombo Then
            myIsComboInWriteMode = (readWrite = GlobalDeclarations.ReadWriteEnum.write Or _
                                    readWrite = GlobalDeclarations.ReadWriteEnum.temporary)
        End If
        ' In write mode, the item row is sought and locked through ItemRS. RS is set back to
        ' NodeRS in Finally whether or not the lock succeeded.
        If IsComboInWriteMode Then
            Try
                SwitchToItemRS()
                MyBase.TryLock(readWrite, BlockReadLog)
            Finally
                RS = NodeRS
                ' If the record did not end up write-locked, write mode is dropped so that ItemRS
                ' and HasRecord fall back to the read side.
                If Not IsLockedForWrite() Then
                    '-- Lock auf Item-RS oder auf Node-RS fehlgeschlagen
                    myIsComboInWriteMode = False
                End If
            End Try
        Else
            MyBase.TryLock(readWrite, BlockReadLog)
        End If
    End Sub

    Public Overrides Function HasRecord() As Boolean
        ' A failed seek on the cursor means there is no record, whatever the recordsets hold. In
        ' combo write mode the item row decides, so a node whose item was not found counts as
        ' empty.
        If MyCursor.SeekStateNotFound Then Return False
        If IsComboInWriteMode Then Return RsHasRecord(DB, WriteRS)
        Return MyBase.HasRecord()
    End Function

    Public Overrides Sub Update(Optional ByVal blockLog As Boolean = False, Optional ByVal forceUpdate As Boolean = False)
        ' Update does nothing unless the record is locked and positioned on a row; CancelLock uses
        ' the same guard.
        If Not (LockedForRead Or LockedForWrite) Then Exit Sub
        If Not HasRecord() Then Exit Sub    '-- Combo compat.

        '-- if writeLock on Combo with net connection, add new structure ID:
        If IsRecordNew AndAlso DB.ActiveConnection.IsServer Then
            If MyHasItems OrElse IsCombo Then
                '-- IsCombo: wir kommen aus EditLibRecord, und wollen den Item wegschreiben!
                ItemStructureID = DB.ActiveSqlServerConnection.ActiveStructureId
            Else
                NodeStructureID = DB.ActiveSqlServerConnection.ActiveStructureId
            End If
        End If

        If IsComboInWriteMode Then
            Try
                ' SwitchToItemRS is called without seeking and relies on the item position that
                ' TryLock set.
                SwitchToItemRS(False)
                MyBase.Update(blockLog, forceUpdate)
            Finally
                RS = NodeRS
                '-- Combo ist bused on a complete Access-ADODB Rs (all fields from Items + StructureNodes)
                '   so the resync must resync ALL colums from Access
                If DB.IsServerConnection Then
                    RS.Resync(AffectEnum.adAffectCurrent, ResyncEnum.adResyncAllValues)
                End If
            End Try
        Else
            MyBase.Update(blockLog, forceUpdate)
        End If
    End Sub

    Public Overrides Sub CancelLock()
        If Not (LockedForRead Or LockedForWrite) Then Exit Sub
        If Not HasRecord() Then Exit Sub    '-- Combo compat.

        If IsComboInWriteMode Then
            Try
                ' Unlike Update, CancelLock seeks the item row again before cancelling.
                SwitchToItemRS()
                MyBase.CancelLock()
            Finally
                RS = NodeRS
            End Try
        Else
            MyBase.CancelLock()
        End If
    End Sub

#End Region


    '--------------------------------------------------------------------------------
    ' special properties section
    '--------------------------------------------------------------------------------

#Region "Specific Properties for read/write"
    '----------- nfFile Nodes --------------

    Public Property NodeStructureID() As Integer
        Get
            Return ReadNumber(NodeRS, "NodeStructureID")
        End Get
        Set(ByVal Value As Integer)
            ' Node columns cannot be written in a combo. Each node setter throws a
            ' ProgrammingError there, even in write mode, because only item columns are redirected
            ' to WriteRS.
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "NodeStructureID", Value)
        End Set
    End Property

    ''' <summary>
    ''' Returns False when the row is a list element, a structure element or read-only and the user
    ''' lacks the matching right. A read-only list element needs both EditList and EditReadOnly.
    ''' OverrideLicenseCheck skips every check. With lock set, a read lock is held for the checks
    ''' and released in Finally, also on the early returns.
    ''' </summary>
    Public Function CheckEditAccess(ByVal trans As Transaction, ByVal lock As Boolean) As Boolean
        If trans.OverrideLicenseCheck Then Return True

        If lock Then TryLock(GlobalDeclarations.ReadWriteEnum.read, True)
        Try
            If ListElem And Not DB.UserAccess.EditList Then Return False
            If StructElem And Not DB.UserAccess.EditStructure Then Return False
            If ReadOnlyCombined And Not DB.UserAccess.EditReadOnly Then Return False
        Finally
            If lock Then ReadOnlyUnlock()
        End Try
        Return True
    End Function

    Friend Property ItemGUID() As NfLib.GuidString
        Get
            Return ReadGUID(NodeRS, "ItemGUID")
        End Get
        Set(ByVal value As NfLib.GuidString)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            ' The GUID is stored as text in braced "B" format, the same form the GUID setter
            ' writes.
            WriteString(NodeRS, "ItemGUID", value.ToString("B"), -1)
        End Set
    End Property

    Public Property Pos() As Integer
        Get
            Return ReadNumber(NodeRS, "pos")
        End Get
        Set(ByVal Value As Integer)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "pos", Value)
        End Set
    End Property

    Public Property Fertile() As Boolean
        Get
            ' Flag columns are read as numbers, so any nonzero value counts as True; the same
            ' holds for ListElem, StructElem and the read-only flags.
            Return ReadNumber(NodeRS, "Fertile") <> 0
        End Get
        Set(ByVal Value As Boolean)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "Fertile", Value)
        End Set
    End Property

    Public Property ListElem() As Boolean
        Get
            Return ReadNumber(NodeRS, "listelem") <> 0
        End Get
        Set(ByVal Value As Boolean)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "listelem", Value)
        End Set
    End Property

    Public Property StructElem() As Boolean
        Get
            Return ReadNumber(NodeRS, "structelem") <> 0
        End Get
        Set(ByVal Value As Boolean)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "structelem", Value)
        End Set
    End Property

    Public Property StructChildren() As Integer
        Get
            Return ReadNumber(NodeRS, "structchildren")
        End Get
        Set(ByVal Value As Integer)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "structchildren", Value)
        End Set
    End Property

    Public Property ListChildren() As Integer
        Get
            Return ReadNumber(NodeRS, "listchildren")
        End Get
        Set(ByVal Value As Integer)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "listchildren", Value)
        End Set
    End Property

    Public Property NodeID() As Integer
        Get
            Return ReadNumber(NodeRS, "id")
        End Get
        Set(ByVal Value As Integer)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "id", Value)
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            Return ReadNumber(NodeRS, "parentid")
        End Get
        Set(ByVal Value As Integer)
            If IsCombo Then Throw New Ex.ProgrammingError("Cannot write to node in ComboRecord!")
            WriteValue(NodeRS, "parentid", Value)
        End Set
    End Property

    '--------------- Items --------------------

    Public Overloads Property ItemStructureID() As Integer
        Get
            Return ReadNumber(ItemRS, "ItemStructureID")
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the other item setters, this one refuses a combo outside write mode, so in a
            ' combo the id can only go to the Items row that TryLock sought.
            If IsCombo AndAlso Not IsComboInWriteMode Then Throw New Ex.ProgrammingError("Cannot write to Item in ComboRecord!")
            WriteValue(ItemRS, "ItemStructureID", Value)
        End Set
    End Property

    Public Overloads Property GUID() As NfLib.GuidString
        Get
            Return ReadGUID(ItemRS, "guid")
        End Get
        Set(ByVal Value As NfLib.GuidString)
            ' There is no combo check here, so outside write mode the value is written to ReadRS.
            WriteValue(ItemRS, "guid", Value.ToString("B"))
        End Set
    End Property


    Public Property ParentCount() As Integer
        Get
            Return ReadNumber(ItemRS, "parentcount")
        End Get
        Set(ByVal value As Integer)
            WriteValue(ItemRS, "parentcount", value)
        End Set
    End Property

    Public Sub DeactivateCombo(ByVal deactivate As Boolean)
        ' Exits when the request already matches the state, e.g. deactivate True on a record that
        ' is not a combo, or False on one that still is.
        If deactivate = Not IsCombo Then Exit Sub
        If deactivate Then
            '-- deactivate Combo:
            Update()
            ComboDeactivated = WriteRS
            ComboDataFeaturesSaved = DataFeatureMatrix
            ComboCursorTypeSaved = MyCursor.Type
            DataFeatureMatrix = GlobalDeclarations.DataFeaturesEnum.NullFeature
            MyCursor.InternalChangeType(GlobalDeclarations.CursorType.SearchCursor)
            WriteRS = ReadRS
        Else
            ' Reactivation works only after a deactivation has saved the state; the saved
            ' recordset is restored and the slot is cleared, so a second call does nothing.
            If Not ComboDeactivated Is Nothing Then
                '-- activate Combo:
                MyCursor.InternalChangeType(ComboCursorTypeSaved)
                WriteRS = ComboDeactivated
                ComboDeactivated = Nothing
                DataFeatureMatrix = ComboDataFeaturesSaved
            End If
        End If
    End Sub

    Public Property Provider() As GlobalDeclarations.ProviderEnum
        Get
            Dim pd As GlobalDeclarations.ProviderEnum = CType(ReadNumber(ItemRS, "Provider"), GlobalDeclarations.ProviderEnum)
            ' Local2 is reported as Local on read, while the setter stores whatever value it is
            ' given.
            If pd = GlobalDeclarations.ProviderEnum.Local2 Then pd = GlobalDeclarations.ProviderEnum.Local
            Return pd
        End Get
        Set(ByVal Value As GlobalDeclarations.ProviderEnum)
            WriteValue(ItemRS, "Provider", Value)
        End Set
    End Property

    '"Provider" : Data source that the physical note is located in.
    '             A physical note in Elvobex-Database A was copied into
    '             the Elvobex-Database C via the Elvobex-Database B.
    '             The ParentID information of this note with A as
    '             Provider can be found in B with provider A

    '"SourceProvider" : Data source where the physical note was created originally.
    '             A physical note in Elvobex-Database A was copied into
    '             the Elvobex-Database C via the Elvobex-Database B.
    '             The ParentID information of this note with A as SourceProvider can
    '             only be found in C or higher with Provider=A.
    '             In B this ParentID does not exist.
    '             That is why unique identification over GUID or Title is
    '             only possible is C or higher.
    '             In database A the planned capacity fields
    '             "Provider2", "GUID2", "NodeID2", "Title2", "Path2" will
    '             contain the original NOde.
    '             In mixed field "Target" can name a specific other node within
    '             the target database C.
    '             Direct access to object in database A is not being planned

    Public Overloads Property SourceProvider() As GlobalDeclarations.ProviderEnum
        Get
            Dim pd As GlobalDeclarations.ProviderEnum = CType(ReadNumber(ItemRS, "SourceProvider"), GlobalDeclarations.ProviderEnum)
            If pd = GlobalDeclarations.ProviderEnum.Local2 Then pd = GlobalDeclarations.ProviderEnum.Local
            Return pd
        End Get
        Set(ByVal Value As GlobalDeclarations.ProviderEnum)
            WriteValue(ItemRS, "SourceProvider", Value)
        End Set
    End Property

    Public Overloads Property DocType() As GlobalDeclarations.DocTypeEnum
        Get
            Return CType(ReadNumber(ItemRS, "DocType"), GlobalDeclarations.DocTypeEnum)
        End Get
        Set(ByVal Value As GlobalDeclarations.DocTypeEnum)
            ' A Folder type also gets SortPriority strongTop, written before DocType.
            If Value = GlobalDeclarations.DocTypeEnum.Folder Then WriteValue(ItemRS, "SortPriority", GlobalDeclarations.nfItemPrioEnum.strongTop)
            WriteValue(ItemRS, "DocType", Value)
        End Set
    End Property

    Public Overloads Property Title() As String
        Get
            Return ReadString(ItemRS, "title")
        End Get
        Set(ByVal Value As String)
            ' Title is written with a length argument of 200; Target uses 250.
            WriteString(ItemRS, "title", Value, 200)
        End Set
    End Property

    Public Property Note() As String
        Get
            Return ReadString(ItemRS, "Text")
        End Get
        Set(ByVal Value As String)
            WriteString(ItemRS, "Text", Value, -1)
        End Set
    End Property

    Public Property Path() As String
        Get
            Return ReadString(ItemRS, "Path")
        End Get
        Set(ByVal Value As String)
            ' The length argument passed to WriteString is ServerMaxPathLength on a server
            ' connection and -1 otherwise.
            Dim len As Integer = -1
            If DB.ActiveConnection.IsServer Then len = ServerMaxPathLength
            WriteString(ItemRS, "Path", Value, len)
        End Set
    End Property

    Public Property SourcePath() As String
        Get
            Return ReadString(ItemRS, "SourcePath")
        End Get
        Set(ByVal Value As String)
            WriteString(ItemRS, "SourcePath", Value, -1)
        End Set
    End Property

    Public Property Target() As String
        Get
            Return ReadString(ItemRS, "Target")
        End Get
        Set(ByVal Value As String)
            WriteString(ItemRS, "Target", Value, 250)
        End Set
    End Property

    Public Property Priority() As Integer
        Get
            Return ReadNumber(ItemRS, "SortPriority")
        End Get
        Set(ByVal Value As Integer)
            WriteValue(ItemRS, "SortPriority", Value)
        End Set
    End Property

    Public Property TextFormat() As GlobalDeclarations.TextFormatEnum
        Get
            Return CType(ReadNumber(ItemRS, "TextFormat"), GlobalDeclarations.TextFormatEnum)
        End Get
        Set(ByVal Value As GlobalDeclarations.TextFormatEnum)
            ' Stored PlainText values can still be read; only writing the value is refused, which
            ' is why CopyTo converts such notes.
            If Value = GlobalDeclarations.TextFormatEnum.PlainText Then _
              Throw New Ex.ProgrammingError("PlainText is no longer allowed as TextFormat!!")
            WriteValue(ItemRS, "TextFormat", Value)
        End Set
    End Property

    Public Property RefDate() As Object
        Get
            Return ReadDate(ItemRS, "RefDate")
        End Get
        Set(ByVal value As Object)
            Dim refDateValue As Date
            Dim RefDateNull As Object
            '-- value can be Date, be empty or be DBNull.Value. Else jet converts all
            '   empty strings to (0:00:00) 30.12.1899 which is text in Windows
            '   "30.12.1899 0:00:00" colored light red in Access
            If IsDate(value) Then
                Try
                    refDateValue = CDate(value)
                Catch
                End Try

                '-- RefDate = DBNull if RefDate = 0
                If refDateValue = System.DateTime.MinValue Then
                    WriteValue(ItemRS, "RefDate", DBNull.Value)
                Else
                    WriteValue(ItemRS, "RefDate", refDateValue)
                End If
            ElseIf value Is Nothing OrElse Trim(value.ToString) = "" Then
                WriteValue(ItemRS, "RefDate", DBNull.Value)
            Else
                '  value contains a string. Try a DTNull cast
                Try
                    ' If CDate throws, RefDateNull stays Nothing and nothing is written, so the
                    ' field keeps its earlier value.
                    RefDateNull = CDate(value)
                Catch
                End Try
                If Not RefDateNull Is Nothing Then WriteValue(ItemRS, "RefDate", RefDateNull)
            End If
        End Set
    End Property

    Public Overloads Property TargetType() As GlobalDeclarations.TargetTypeEnum
        Get
            Return CType(ReadNumber(ItemRS, "TargetType"), GlobalDeclarations.TargetTypeEnum)
        End Get
        Set(ByVal Value As GlobalDeclarations.TargetTypeEnum)
            ' A Folder target type is not written, so the column keeps its earlier value.
            If Not Value = GlobalDeclarations.TargetTypeEnum.Folder Then WriteValue(ItemRS, "TargetType", Value)
        End Set
    End Property

    Public Overloads Property Icon() As ImageUnion
        Get
            ' A null field gives an empty ImageUnion; otherwise the bytes are decoded with
            ' FromBinary. Errors are converted with the getter's name as context.
            InitAccess(False)
            Try
                Dim value As Object = ItemRS.Fields("Icon").Value
                If Not value Is Nothing AndAlso Not IsDBNull(value) Then
                    Return ImageUnion.FromBinary(CType(value, Byte()))
                Else
                    Return New ImageUnion()
                End If
            Catch ex As Exception
                Throw DB.ConvertException("get_Icon failed", ex, Nothing)
            End Try
        End Get
        Set(ByVal value As ImageUnion)
            InitAccess(True)
            Try
                ' The field is cleared first and the image is then appended as one binary chunk,
                ' so Nothing or an Empty image leaves the field null. FieldUpdate is called after
                ' the direct field writes, outside the Try.
                ItemRS.Fields("icon").Value = Nothing
                If Not value Is Nothing AndAlso Not value.DataType = ImageUnion.TypeSelector.Empty Then _
                    ItemRS.Fields("Icon").AppendChunk(value.ToBinary())
            Catch ex As Exception
                Throw DB.ConvertException("put_Icon failed", ex, Nothing)
            End Try
            FieldUpdate("Icon")
        End Set
    End Property

    Public Sub SetReadOnly()
        WriteValue(ItemRS, "readonly", False)
    End Sub

    Public ReadOnly Property ReadOnlyFlag() As Boolean
        Get
            Return ReadNumber(ItemRS, "readonly") <> 0
        End Get
    End Property

    Public Sub SetNodeReadOnly()
        WriteValue(NodeRS, "nodereadonly", False)
    End Sub

    Public ReadOnly Property NodeReadOnlyFlag() As Boolean
        Get
            Return ReadNumber(NodeRS, "nodereadonly") <> 0
        End Get
    End Property

#Region "ComboRecord for common read access for Nodes and structure OR Items with structure"

    '-- modul for printing Tables.

    Protected ReadOnly Property FileName() As String
        Get
            ' Gives only the last segment of Path; e.g. C:\a\b.txt gives b.txt.
            Return System.IO.Path.GetFileName(Path)
        End Get
    End Property

    Public ReadOnly Property ReadOnlyCombined() As Boolean
        Get
            ' Each flag counts only when the record covers its table, so a node-only record
            ' ignores the item flag and an item-only record ignores the node flag.
            If MyHasItems AndAlso ReadOnlyFlag Then Return True
            If MyHasNodes AndAlso NodeReadOnlyFlag Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property Log() As Object
        Get
            ' Reads every Log row whose GUID matches this item's braced GUID and returns the
            ' two-dimensional array from GetRows; with no rows the property returns Nothing.
            InitAccess(False)
            Try
                Dim logRs As Recordset
                logRs = DB.CreateGenericRS(False, True, False, True)
                logRs.Open("SELECT * FROM Log WHERE GUID = '" & GUID.ToString("B") & "'")
                If logRs.EOF AndAlso logRs.BOF Then
                    ' empty recordset
                Else
                    Log = logRs.GetRows()
                End If
                logRs.Close()
            Catch ex As Exception
                Throw DB.ConvertException("get_Log failed", ex, Nothing)
            End Try
        End Get
    End Property

    Public ReadOnly Property HasChildNodes() As Boolean
        Get
            ' Adds list and structure children; e.g. 0 list and 2 structure children gives True.
            Return (ListChildren + StructChildren) > 0
        End Get
    End Property

    '-- NfFileView:

    '-- Document Target:
    Public ReadOnly Property GUID2() As NfLib.GuidString
        Get
            ' The properties ending in 2 read a second set of item columns through ItemRS, the
            ' same way as their plain counterparts; they have no setters, and FieldValue does not
            ' expose them.
            Return ReadGUID(ItemRS, "Guid2")
        End Get
    End Property

    Public ReadOnly Property Title2() As String
        Get
            Return ReadString(ItemRS, "Title2")
        End Get
    End Property

    Public ReadOnly Property NodeID2() As String
        Get
            Return CStr(ReadNumber(ItemRS, "NodeID2"))
        End Get
    End Property

    Public ReadOnly Property DocPath2() As String
        Get
            Return ReadString(ItemRS, "Path2")
        End Get
    End Property

    Public ReadOnly Property SourcePath2() As String
        Get
            Return ReadString(ItemRS, "SourcePath2")
        End Get
    End Property

    Public ReadOnly Property TargetType2() As GlobalDeclarations.TargetTypeEnum
        Get
            Return CType(ReadNumber(ItemRS, "TargetType2"), GlobalDeclarations.TargetTypeEnum)
        End Get
    End Property

    Public ReadOnly Property Target2() As String
        Get
            Return ReadString(ItemRS, "Target2")
        End Get
    End Property

    '-- folder target:
    Public ReadOnly Property Provider2() As GlobalDeclarations.ProviderEnum
        Get
            Dim pd As GlobalDeclarations.ProviderEnum = CType(ReadNumber(ItemRS, "Provider2"), GlobalDeclarations.ProviderEnum)
            If pd = GlobalDeclarations.ProviderEnum.Local2 Then pd = GlobalDeclarations.ProviderEnum.Local
            ' The result is returned by assigning to the property name, after Local2 is mapped to
            ' Local as in Provider.
            Provider2 = pd
        End Get
    End Property

    Public ReadOnly Property SourceProvider2() As GlobalDeclarations.ProviderEnum
        Get
            Dim pd As GlobalDeclarations.ProviderEnum = CType(ReadNumber(ItemRS, "SourceProvider2"), GlobalDeclarations.ProviderEnum)
            If pd = GlobalDeclarations.ProviderEnum.Local2 Then pd = GlobalDeclarations.ProviderEnum.Local
            SourceProvider2 = pd
        End Get
    End Property

    '------- Document and DocumentTargets
    Public ReadOnly Property DocType2() As GlobalDeclarations.DocTypeEnum
        Get
            Return CType(ReadNumber(ItemRS, "DocType2"), GlobalDeclarations.DocTypeEnum)
        End Get
    End Property

    '------- Folder Targets (and their children)

    Public ReadOnly Property ListElem2() As Boolean
        Get
            ' As with ListElem, any nonzero value counts as True.
            Return ReadNumber(ItemRS, "ListElem2") <> 0
        End Get
    End Property

    Public ReadOnly Property StructElem2() As Boolean
        Get
            Return ReadNumber(ItemRS, "StructElem2") <> 0
        End Get
    End Property

    Public ReadOnly Property ListChildren2() As Integer
        Get
            Return ReadNumber(ItemRS, "ListChildren2")
        End Get
    End Property

    Public ReadOnly Property StructChildren2() As Integer
        Get
            Return ReadNumber(ItemRS, "StructChildren2")
        End Get
    End Property

    Public ReadOnly Property HasChildNodes2() As Boolean
        Get
            ' Same sum as HasChildNodes, taken over the second set of child counts.
            Return (ListChildren2 + StructChildren2) > 0
        End Get
    End Property

#End Region

#End Region
End Class
End Namespace
