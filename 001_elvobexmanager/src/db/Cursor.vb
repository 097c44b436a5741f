Imports System.Text

Imports elvobex.lib
Imports elvobex.lib.ex
Imports elvobex.lib.ISManager
Imports elvobex.manager.DB.UndoRedo

Namespace db

Partial Public Class Cursor
	Implements System.Collections.IEnumerable
	Implements System.Collections.IEnumerator

    Protected RS As ADODB.Recordset
    Protected DB As DbMain
    Protected Record As StructureRecord   'the row the cursor stands on



	Friend DataFeatureMatrix As DataFeaturesEnum

    Friend myIsTable As Boolean ' false = open/create query, true = open recordset on table
    Protected myIsSimulatedTable As Boolean   ' What follows can only be true if IsServer is TRUE.
    ' myIsSimulatedTable: Simulated tables are forced to 'query based' recordsets instead
    ' of table based recordsets because of firewalled ports so we cannot use native seek.
    ' Instead we use a table hint that forces NOLOCK settings and enables READPAST. If there is an update on this
    ' record, seek will return Record.NOT_FOUND_LOCKED instead of waiting (which could lead to deadlocks or at least waste of time).
    ' Queries using the simulated mode should never decide if a record was found if it has been read with a query
    ' using the NO_WAIT hint because the readpast hint will otherwise falsely return FALSE on this record without telling us
    ' that reading failed because of updating.
    ' Note: Queries opened on tables (e.g. seek hits)  with ReadOnly=True are always in the
    ' simba mode (simulated table) NEVER in native mode (True native tables).

    Friend FixedSortString As String
    Friend MyIndexedField As String 'Feldname wenn Query direkt auf eine tabelle geöffnet wurde
    Protected MySortString As String
    Protected SortStringApplied As Boolean = True

    Protected DefaultSortString As String

    Protected myIsUpdatableQuery As Boolean = True  'is not always true since 3.5 (e.g. csg vw based queries)
    Protected mySeekStateNotFound As Boolean
    ReadOnly Property SeekStateNotFound() As Boolean 'wird auf true gesetzt wenn ein Seek, Requery(), FetchXXX() stattgefunden hat. Entweder das Dokument (record) nicht existiert oder es nicht gelockt werden konnte
        Get
            Return Me.mySeekStateNotFound
        End Get
    End Property  'should be called mySeekStateDocNotFound now, since it includes record-not-found too

    Protected mySeekStateRecordLocked As Boolean
    ReadOnly Property SeekStateRecordLocked() As Boolean 'wird auf true gesetzt wenn ein Seek, Requery(), FetchXXX() stattgefunden hat. Entweder das Dokument (record) nicht existiert oder es nicht gelockt werden konnte
        Get
            Return Me.mySeekStateRecordLocked
        End Get
    End Property  

    Friend Sub ResetSeekState()
        Me.mySeekStateNotFound = False
        Me.mySeekStateRecordLocked = False
    End Sub
    Protected mySeekStateRecReadOnly As Boolean 'True if the found record was a recordset in readonly (SIMBA) mode. If so: Seek should be final, i.e. no more other calls after computing increases performance

    Protected myType As GlobalDeclarations.CursorType
    ReadOnly Property Type() As CursorType
        Get
            Return Me.myType
        End Get
    End Property

    Property SortString() As String
        Get
            Return Me.MySortString
        End Get
        Set(ByVal Value As String)
            If Me.myIsTable Then Throw New ProgrammingError("Tried to set SortString on a table instead of a query")
            Me.MySortString = Value
            ' The next Requery sees this flag and refetches through FetchBySQL instead of calling
            ' RS.Requery.
            Me.SortStringApplied = False
        End Set
    End Property

    Public ReadOnly Property IsUpdatableQuery() As Boolean 'siehe bei myIsUpdatableQuery =ITTest\cursor\Test_IsUpdatableQuery.vb für tests
        Get
            ' Static cursors are never updatable, whatever myIsUpdatableQuery says.
            Return Me.myIsUpdatableQuery AndAlso Not (Me.Type = CursorType.ctStatic)
        End Get
    End Property

    Friend Sub InternalChangeType(ByVal newType As CursorType)
        Me.myType = newType
    End Sub

    ReadOnly Property IsSimulatedTable() As Boolean
        Get
            Return Me.myIsSimulatedTable
        End Get
    End Property

    ReadOnly Property CanUseIndex() As Boolean
        Get
            CanUseIndex = myIsTable
        End Get
    End Property

    Public Function RecordCount() As Integer
        ' A simulated table holds only the last seek result, so no table count is available.
        If IsSimulatedTable Then Return -1
        Return RS.RecordCount
    End Function

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Record
        End Get
    End Property

    Friend ReadOnly Property LastUndoAction() As UndoAction
        Get
            Try
                ' Yields Nothing when the record is not a StructureRecord or the call fails,
                ' because the exception is swallowed.
                Return StructureRec.LastUndoAction()
            Catch ex As System.Exception
            End Try
        End Get
    End Property

    '###############################################################################
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' Table cursors hold one seeked row, so stepping through them is refused.
        If Me.myIsTable Then Throw New ProgrammingError("Cursor.MoveNext: MoveNext called for table recordset - use FetchAllXxxx methods instead of FetchXxxTable!")
        Try
            Record.Update()
            RS.MoveNext()
            ' Returns False at EOF and on any error, yet the moved event still fires below.
            If Not RS.EOF Then MoveNext = True
        Catch
        End Try
        Record.FireCursorMoved()
    End Function

	'###############################################################################
	'   Gehe zur Zeile <num>.
	Public Function MoveToRow(ByVal num As Integer, ByVal suppressUpdate As Boolean) As Object
		If suppressUpdate Then
			' With suppressUpdate, pending edits are discarded by RS.CancelUpdate before this
			' exception is thrown.
			If Not RS.EOF AndAlso Not RS.BOF AndAlso RS.EditMode <> ADODB.EditModeEnum.adEditNone Then
				RS.CancelUpdate()
				Throw New System.Exception("Update suppressed in MoveToRow even though changes were made.")
			End If
			Record.CancelLock()
		Else
			Record.Update()
		End If
		RS.MoveFirst()
		' Move is relative to the first row, so num 0 stays on the first row.
		RS.Move(num)
		Record.FireCursorMoved()
	End Function

    '###############################################################################
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset    'added Try Catch in 3.5 to fix missing error handling
        ' On an empty recordset MoveFirst throws. The error is swallowed and the position is left
        ' as it is.
        Try
            Record.Update()
            RS.MoveFirst()
            ' This leaves the cursor on BOF, so the first MoveNext of a For Each lands on the
            ' first row.
            RS.MovePrevious()	'ADODB does not allow to store the BeforeFirst record!
        Catch
        End Try
    End Sub

    '###############################################################################
    ' Support for For Each .. Next construct
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Reset()
        Return Me
    End Function

    '###############################################################################
    Public Function GetDB() As DbMain
        Return DB
    End Function

    '###############################################################################
    ' Erzeugt aus einem Record eine StructureRecord und gibt diesen zurück
    ' wenn der Record kein StructureRecord ist return Nothing (vorsicht NULL = C!)
    ' In anderen Sprachen (VB6, C++) gibt es Object Refs, im .NET sind Instanzen referenced,
    ' deshalb sind spezielle Methoden nötig um "runter zu casten".
    Public ReadOnly Property StructureRec() As StructureRecord
        Get
            If TypeOf Record Is StructureRecord Then Return Record
            Return Nothing
        End Get
    End Property

    '###############################################################################
    'return whether cursor has any records found after the last query
    Public Function IsEmpty() As Boolean
        ' BOF and EOF are both true only for a recordset with no rows.
        Return (RS.BOF And RS.EOF)
    End Function

	Public Sub Requery()

        Record.Update()
        ' A changed SortString cannot be applied by RS.Requery. The query is rebuilt from
        ' RS.Source, and FetchBySQL replaces its ORDER BY.
        If Me.SortStringApplied = False Then
            'Erzeugt SortStringApplied -> Vorsicht: Bei FetchBySQL wird die SortString als pm bei FixedSortString angehängt!
            FetchBySQL(CStr(Me.RS.Source), Me.StructureRec.GetHasNodes, Me.StructureRec.GetHasItems)
        Else
            Me.RS.Requery()
        End If
        Record.FireCursorMoved()
    End Sub

    '###############################################################################
    ' Den ersten Record selektieren (resets seek state)
    Public Sub MoveFirst()
        ' This moves whenever the recordset is not empty. On an empty recordset it does nothing.
        If Not (Me.RS.EOF AndAlso Me.RS.BOF) Then
            Record.Update()
            RS.MoveFirst()
            Record.FireCursorMoved()
        End If
    End Sub

    '###############################################################################
    ' Den Letzten Record selektieren (resets seek state)
    Public Sub MoveLast()
        Record.Update()
        RS.MoveLast()
        Record.FireCursorMoved()
    End Sub

    '###############################################################################
    'Vorherigen Record aktivieren (resets seek state)
    Public Sub MovePrevious()
        If Me.myIsTable Then Throw New ProgrammingError("Cursor.MovePrevious: MovePrevious called for table recordset - use FetchAllXxxx methods instead of FetchXxxTable!")
        Record.Update()
        RS.MovePrevious()
        Record.FireCursorMoved()
    End Sub

    '###############################################################################
    'Returns true if there are rows in the table which we can select
    Public Function HasRecord() As Boolean
        ' This is also False when rows exist but the cursor stands on BOF or EOF.
        If RS.EOF OrElse RS.BOF Then Return False
        Return True
    End Function

    '###############################################################################
    ' Go to the record with the specified GUID
    Public Sub MoveToGUID(ByVal New_GUID As GuidString)
        Record.Update()
        If myIsTable Then
            InternalSeek(RS, Me.MyIndexedField, New_GUID.ToString("B"))
        Else
            RS.MoveFirst()
            RS.Find("GUID = '" & New_GUID.ToString("B") & "'")
        End If
        Record.FireCursorMoved()
    End Sub

    '###############################################################################
    'Performs a seek on the recordset seek_rs.
    Friend Sub InternalSeek(ByVal seek_rs As ADODB.Recordset, ByVal field As String, ByVal key As Object)
        ResetSeekState()
        ' A read-only NOLOCK retry from the previous seek leaves seek_rs open in that mode, so it
        ' is closed before the normal seek runs again.
        If mySeekStateRecReadOnly = True Then seek_rs.Close()
        DB.myInternalSeek(seek_rs, field, key)
        mySeekStateRecReadOnly = False
        'now check, if we have an empty recordset
        If Not elvobex.manager.db.Record.RsHasRecord(Me.DB, seek_rs) Then
            If Not Me.DB.ActiveConnection.SupportsNativeSeek AndAlso Me.DB.ActiveConnection.IsServer Then
                DB.myInternalSeek(seek_rs, field, key, " WITH (NOLOCK) ")
                mySeekStateRecReadOnly = True
                ' A row seen only through NOLOCK counts as locked. It returns before
                ' mySeekStateNotFound is set, so the two states are never both true.
                If elvobex.manager.db.Record.RsHasRecord(Me.DB, seek_rs) Then Me.mySeekStateRecordLocked = True : Exit Sub
            End If
            Me.mySeekStateNotFound = True
        End If
    End Sub

    '###############################################################################
    Friend Sub AddNew()
        ResetSeekState()
        ' StructureRec must not be Nothing here: a non-structure record fails on this line.
        If Me.StructureRec.GetIsCombo Then Throw New ProgrammingError("Cursor.AddNew called for ComboRecord")
        ' A simulated table's recordset holds the last seek result. It is reopened on the table so
        ' the new row goes into a fresh Items or Nodes query.
        If Me.IsSimulatedTable Then
            If Me.StructureRec.GetHasItems Then
                Me.FetchItemsTable()
            ElseIf Me.StructureRec.GetHasNodes Then
                Me.FetchNodesTable()
            End If
        End If
        Me.RS.AddNew()
    End Sub

    '###############################################################################
    ' Go to the record with the specified NodeID
    Public Sub MoveToNodeID(ByVal NodeID As Integer)
        Record.Update()
        If myIsTable Then
            InternalSeek(RS, Me.MyIndexedField, NodeID)
        Else
            RS.MoveFirst()
            RS.Find("ID =" & NodeID)
        End If
        Record.FireCursorMoved()
    End Sub

    '###############################################################################
    'Für FetchXxxTable()
    'Performs a seek on the recordset Record.RS.
    'CanUseIndex müssen vom generierten Code geprüft werden
    Friend Sub Seek(ByVal key As Object)
        If myIsTable = False Then Throw New ProgrammingError("Cursor.Seek wurde verwendet, obwohl der Cursor keine Indexfunktion unterstützt (CanUseIndex)")

        Me.Record.Update()
        If TypeOf key Is GuidString Then
            ' GuidString keys are passed in their "B" string form, as MoveToGUID and
            ' FetchSharedNodes also use.
            Me.InternalSeek(Me.RS, MyIndexedField, DirectCast(key, GuidString).ToString("B"))
        Else
            Me.InternalSeek(Me.RS, MyIndexedField, key)
        End If


        Me.Record.FireCursorMoved()
    End Sub 'Seek

    '###############################################################################
    'MaskSearchStringForJETSQL(searchStr As String) As String
    'Returns a given search string with masked special characters as needed for Jet SQL % performs a 'zero or more characters' wildcard search, _ performs a 'single character' wildcard search, [ ] is the character list and range comparison operator
    Public Shared Function MaskSearchStringForJETSQL(ByVal searchStr As String) As String
        If searchStr = Nothing OrElse searchStr.Length = 0 OrElse String.IsNullOrEmpty(searchStr) Then
            Return ""
        Else
            Dim Cpos As Integer
            Dim Cpos1 As Integer
            Dim Cpos2 As Integer
            Cpos1 = searchStr.IndexOf("[", 0) 'return the position (0 ... .length-1) or -1 if nothing found
            Cpos2 = searchStr.IndexOf("]", 0) 'return the position (0 ... .length-1) or -1 if nothing found
            If Cpos1 > -1 And Cpos2 > -1 Then 'Both chars were found
                'replace them, but not the [ of already masked ones [] [_] [^]
                Cpos = 0
                While Cpos1 > -1 Or Cpos2 > -1
                    ' And binds tighter than Or here, so this reads (Cpos1 < Cpos2 And Cpos1 > -1)
                    ' Or Cpos2 <= -1. A "[" is masked when it comes first, or when no "]" is left
                    ' after Cpos.
                    If Cpos1 < Cpos2 And Cpos1 > -1 Or Cpos2 <= -1 Then 'the [ comes before the ] or a single close bracket
                        If Cpos1 > 0 Then
                            searchStr = searchStr.Substring(0, Cpos1) & "[[]" & searchStr.Substring(Cpos1 + 1, searchStr.Length - Cpos1 - 1)
                        Else
                            searchStr = "[[]" & searchStr.Substring(Cpos1 + 1, searchStr.Length - Cpos1 - 1)
                        End If
                        ' The search restarts after the inserted "[[]". The "]" that this
                        ' insertion adds is therefore never found and masked a second time.
                        ' Example: "a[b]c" becomes "a[[]b]c" here, then "a[[]b[]]c" on the next
                        ' pass.
                        Cpos = Cpos1 + 3
                    Else 'the ] comes beore the [ or a single [
                        If Cpos2 > 0 Then
                            searchStr = searchStr.Substring(0, Cpos2) & "[]]" & searchStr.Substring(Cpos2 + 1, searchStr.Length - Cpos2 - 1)
                        Else
                            searchStr = "[]]" & searchStr.Substring(Cpos2 + 1, searchStr.Length - Cpos2 - 1)
                        End If
                        Cpos = Cpos2 + 3
                    End If
                    ' IndexOf throws when the start index is past the end of the string. Cpos
                    ' equal to Length is allowed and simply returns -1.
                    If Cpos > searchStr.Length Then Exit While
                    Cpos1 = searchStr.IndexOf("[", Cpos)
                    Cpos2 = searchStr.IndexOf("]", Cpos)
                End While
            ElseIf Cpos1 > -1 Then 'Only [ was found
                searchStr = searchStr.Replace("[", "[[]") 'replace them
            ElseIf Cpos2 > -1 Then 'Only ] was found
                searchStr = searchStr.Replace("]", "[]]") 'replace them
            End If
            ' The quote, %, _ and ^ replacements run after the bracket pass. The brackets they add
            ' are not masked again, and the result can go straight into a quoted LIKE literal.
            searchStr = searchStr.Replace("'", "''") 'double the ' to mask them
            searchStr = searchStr.Replace("%", "[%]") 'mask % eg. 'blocknr 100 - 150%' if someone forget the closing % '100 - 150' will be searched.
            searchStr = searchStr.Replace("_", "[_]") 'mask _
            searchStr = searchStr.Replace("^", "[^]") 'mask ^
            Return searchStr
        End If
    End Function

    Public Function RecOK() As Boolean
        Dim rsValue As Object
        RecOK = False
        If RS Is Nothing Then Exit Function
        On Error GoTo L0
        rsValue = RS.Fields("ReadOnly").Value() 'microsoft silent reading definiert offenbar einige typen (ähnlich MBFunc) als noncircular (garantierte änderungsfrei), das geht so auf realtab kaputt
        RecOK = True
L0:
    End Function 'RecOK

    '###############################################################################
	Friend Sub AddNewBlank()
		' Bit 1 of DataFeatureMatrix must be clear. The message ties it to move events.
		If (CInt(Me.DataFeatureMatrix) And 1) > 0 Then Throw New ProgrammingError("You cannot call AddNewBlank if move events are activated")
		Record.Update()
		Me.AddNew()
		Try
		Catch Ex As System.Exception
			Throw DB.ConvertException("AddNewBlank", Ex)
		End Try
		Record.IsRecordNew = True
		Record.TryLock(ReadWriteEnum.Write, False)
	End Sub 'AddNewBlank

    ' Erzeugt einen neuen Node
    ' Spider kann Nodes mit Fertile anlegen (Primary Component)->sollte aber nicht eingebaut werden wegen Prüfungen.
    Public Function AddNewNode(ByVal parentID As Integer, ByVal itemGUID As GuidString, ByVal fertile As Boolean, ByVal listElem As Boolean, ByVal structElem As Boolean, Optional ByVal floating As Boolean = False) As Integer
        Me.Record.Update()
        Me.AddNew()
        Me.Record.IsRecordNew = True
        With Me.Record
            .TryLock(ReadWriteEnum.WriteDeadLock, False)
            .ParentID = parentID
            .ItemGUID = itemGUID
            .Fertile = fertile
            .StructElem = structElem
            .ListElem = listElem
            .StructChildren = Nothing
            .ListChildren = Nothing

            .SetNodeReadOnly()

            Me.Record.ItemContextGuid = itemGUID
            .Update()

            ' NodeID is known only after the first Update, so a floating node can point ParentID
            ' at itself only from here on.
            If floating Then
                .TryLock(ReadWriteEnum.Read, False)
                .ParentID = .NodeID
            End If
            .TryLock(ReadWriteEnum.Read, False)

            AddNewNode = .NodeID
        End With 'Record
        Me.Record.FireCursorMoved()
    End Function 'AddNewNode

    ' Erzeugt ein neues Item
    Public Function AddNewItem(Optional ByVal parentCount As Integer = Nothing, Optional ByVal newGUID As GuidString = Nothing) As GuidString
        Me.Record.Update()
        Me.AddNew()
        Me.Record.IsRecordNew = True
        With Me.Record
            .TryLock(ReadWriteEnum.Write, False)
            ' Without newGUID the record keeps the GUID it gets on its own.
            If Not newGUID Is Nothing Then .GUID = newGUID ' Import!
            .Path = ""
            .Target = ""
            .Provider = Nothing
            .SourceProvider = Nothing
            .SourcePath = ""
            .DocType = DocTypeEnum.UNKNOWN_DOCTYPE
            .ParentCount = parentCount
            .TextFormat = Nothing
            .SetReadOnly()
            .Update()
            ' NodeID and GUID are read after the Update and relock, so they come from the saved
            ' row.
            .TryLock(ReadWriteEnum.Read, True) 'true für itemIsrecordNew
            AddNewItem = .GUID
            .ReadOnlyUnlock() 'necessary since AfterLock only has been called
        End With 'Record

        Me.Record.FireCursorMoved()
    End Function 'AddNewItem

    '###############################################################################
    ' Indexer to access the state of a feature flag in this cursor
    Default Public ReadOnly Property DataFeature(ByVal feature As DataFeaturesEnum) As Object
        Get
            ' Returns a boxed Boolean: True when any bit of feature is set in the matrix.
            If (Me.DataFeatureMatrix And feature) = 0 Then Return False
            Return True
        End Get
    End Property 'DataFeature

    '###############################################################################
    Friend Sub New(ByVal database As DbMain, ByVal dataFeatures As DataFeaturesEnum, ByVal cursorKind As GlobalDeclarations.CursorType)
        MyBase.New()
        Me.myType = cursorKind
        ' ctDefault is reserved to mean "keep the current type" in CreateClone, so a cursor itself
        ' may never have it.
        If Me.myType = CursorType.ctDefault Then Throw New ProgrammingError("Cursor.New: CursorType.Default is not a valid parameter!")

        Me.DB = database
        Record = New StructureRecord(Nothing, Me, database, dataFeatures)
    End Sub 'New

    '###############################################################################
    ' Wenn bufferType=bLoadBufferFromDB sollte bookmark=0 gesetzt werden wenn Daten wie
    ' z.B. Feldnamen geändert werden: Problem ist bisher das Updates bei editieren
    ' falsche Positionen haben (AAdd7A). Aber auch ohne Move Events sollte davon ausgegangen werden,
    ' dass der Datenbestand verändert werden kann und somit alle Bookmarks ungültig sind.

    Public Sub MoveBookmark(ByVal bookmark As Integer)
        Record.Update()
        RS.Bookmark = bookmark
        Record.FireCursorMoved()
    End Sub

    Public Function GetBookmark() As Integer
        Return RS.Bookmark
    End Function

    Public Function CreateClone(Optional ByVal dataFeatures As DataFeaturesEnum = DataFeaturesEnum.InheritFeatures _
                                    , Optional ByVal keepRecord As Boolean = False _
                                    , Optional ByVal newType As GlobalDeclarations.CursorType = CursorType.ctDefault) As Cursor
        If newType = CursorType.ctDefault Then newType = Me.myType
        Dim clone As New Cursor(DB, DbMain.GetDataFeatures(Me.DataFeatureMatrix, dataFeatures), newType)
        Dim tmp As ADODB.Recordset
        Dim lockType As ADODB.LockTypeEnum
        If Me.myType <> newType Then
            ' When the type changes, a throwaway recordset of the new kind supplies the lock type
            ' for the clone.
            tmp = DB.CreateGenericRS(newType <> CursorType.ctStatic, newType = CursorType.ctDynamic, False, False)
            lockType = tmp.LockType
        Else
            lockType = RS.LockType
        End If

        Try
            clone.RS = RS.Clone(lockType)
            ' The position is copied only from a valid row, because BOF and EOF have no bookmark.
            If keepRecord AndAlso RS.EOF = False AndAlso RS.BOF = False Then
                clone.RS.Bookmark = RS.Bookmark
            End If
        Catch ex As System.Exception
            Throw DB.ConvertException("CreateClone failed", ex)
        End Try
        clone.myIsTable = Me.myIsTable
        clone.MyIndexedField = Me.MyIndexedField

        clone.Record.SetRS(clone.RS, Me.Record.GetHasNodes, Me.Record.GetHasItems)
        Return clone
    End Function 'createCursorClone

    '###############################################################################
    'Tipp: Nach diesem call kann hinter das "Case New.." ein Haltepunkt gesetzt werden
    Public Sub DebugPrintCols(Optional ByVal debugRS As ADODB.Recordset = Nothing)
        Dim i As Integer

        If debugRS Is Nothing Then debugRS = Me.RS
        For i = 0 To debugRS.Fields.Count - 1
            System.Diagnostics.Debug.Print("<" & (debugRS.Fields(i).Name) & ">")
        Next i
    End Sub

    Public Sub DebugPrintRows(Optional ByVal debugRS As ADODB.Recordset = Nothing, Optional ByVal colName As String = "title")
        If debugRS Is Nothing Then debugRS = Me.RS
        If Not (debugRS.EOF AndAlso debugRS.BOF) Then
            debugRS.MoveFirst()
            While Not debugRS.EOF
                System.Diagnostics.Debug.Print("<" & (debugRS.Fields(colName).Value) & ">")
                debugRS.MoveNext()
            End While
            debugRS.MoveFirst()
        End If
    End Sub


    '###############################################################################
    ' Registers a cursor for the GCTracker
    'seit 27.7.2012 obsolete
    Public Sub DebugRegisterForGCTracker()

    End Sub


    '###############################################################################
    'Returns whether this cursor stores an open recordset.
    'Conversion in VB6 was
    ' "(Not (MyRS Is Nothing)) And (MyRS.State = adStateOpen)"
    'this is not full compliant with VB.Net, since it returns an integer value in VB6,
    'but a boolean value in VB.Net. This has no negative impact and could be fixed
    'easily using a CBool conversion.
    ReadOnly Property IsOpen() As Object
        Get
            Return ((Not (Me.RS Is Nothing)) AndAlso (Me.RS.State = ADODB.ObjectStateEnum.adStateOpen))
        End Get
    End Property

    '###############################################################################
    'Closes the cursor.
    Public Sub Close()
        Me.RS.Close()
    End Sub

    '###############################################################################
    'Returns an array of all values in the given list of fields
    'This function acts as a "lightweight", flexible read-only recordset.
    'Some values may not be accessible through fields which can easily be converted
    'to usable types, e.g. access to Images requires explicit coding.
    'Nor can we access the global fields (item, node) with this construct since
    'the GetRows function only allows to access fields of one recordset.
    'For most other field types, it is a much faster way than other DB access techniques.
    Friend Function GetRows(ByVal fields As Object) As Array
        Record.Update()
        RS.MoveFirst()
        ' ADO leaves the cursor after the last fetched row, normally at EOF, once GetRows returns.
        GetRows = RS.GetRows(,, fields)
        Record.FireCursorMoved()
    End Function

    '###############################################################################
    'Returns the list of ids of the current cursor in the _current_ sorting order!
    Friend Function GetNodeIds() As NodeIdList
        Dim ids As Array
        Dim nids As NodeIdList
        Dim i As Integer

        ids = GetRows("id")
        nids = New NodeIdList
        For i = 0 To ids.Length - 1
            nids.Add(Util.CInt2(ids(0, i)))
        Next i
        Return nids
    End Function

    '###############################################################################
    ' 3.5
    ' EasyFix in 3.5: 5.11.2004
    ' added IsUpdatableQuery (3.5) und mySeekStateRecordLocked (3.2b6), cleared seek state, always closes RS if open now (3.0)
    Protected Sub InitFetch(Optional ByVal bReadOnly As Boolean = False)
        myIsTable = False
        myIsUpdatableQuery = True
        myIsSimulatedTable = False
        SortStringApplied = True

        If Not RS Is Nothing Then
            ' State is a bit mask. Bit 1 is the open state, so this also matches an open recordset
            ' that is still busy.
            If (RS.State And 1) <> 0 Then
                ' Pending edits are written before the recordset is closed and replaced.
                Record.Update()
                RS.Close()
            End If
            RS = Nothing
        End If


        RS = DB.CreateGenericRS(Me.Type = CursorType.ctDynamic And Not bReadOnly, Me.Type = CursorType.ctDynamic, False, False)
    End Sub 'InitFetch

    '###############################################################################
    Public Sub FetchAllItems()
        InitFetch()
        Dim hint As String
        Dim SQL As String
        hint = Me.DB.SqlTableHints(Me.myType)
        SQL = "SELECT * FROM Items" & hint
        If Me.DB.ActiveConnection.IsServer Then
            ' On a server, only items of the active structure are fetched.
            SQL &= " WHERE ItemStructureID = " & DB.SqlServerConnection.ActiveStructureId
        End If

        RS.Open(SQL)
        FixedSortString = ""

        Record.SetRS(RS, False, True)
        Reset()
    End Sub

    '###############################################################################
    Public Sub FetchAllNodes()
        InitFetch()
        Dim hint As String
        Dim SQL As String
        hint = Me.DB.SqlTableHints(Me.myType)
        SQL = "SELECT * FROM Nodes" & hint
        If Me.DB.ActiveConnection.IsServer Then
            SQL &= " WHERE NodeStructureID = " & DB.SqlServerConnection.ActiveStructureId
        End If

        RS.Open(SQL)
        FixedSortString = ""

        Record.SetRS(RS, True, False)
        Reset()
    End Sub

    '###############################################################################
    ' 3.5
    Public Sub FetchItemsTable()

        InitFetch()
        Dim hint As String
        If Me.DB.ActiveSqlServerConnection IsNot Nothing Then
            hint = Me.DB.SqlTableHints(Me.myType)
            ' On a server no direct table open is used. The query returns the Items columns, and
            ' rows are reached later through InternalSeek.
            RS.Open("SELECT * FROM Items" & hint & "WHERE GUID = NULL;")
            Me.myIsSimulatedTable = True
        Else
            RS.Open("Items", Options:=ADODB.CommandTypeEnum.adCmdTableDirect)
            ' Native seek needs an index. Without it, InternalSeek takes the query path.
            If Me.DB.ActiveConnection.SupportsNativeSeek Then RS.Index = "guid"
        End If
        myIsTable = True
        MyIndexedField = "GUID"
        FixedSortString = ""

        Record.SetRS(RS, False, True)
        Reset()
    End Sub

    '###############################################################################
    ' 3.5
    Public Sub FetchNodesTable()
        Me.InitFetch()
        Dim hint As String
        If Me.DB.IsServerConnection Then
            hint = Me.DB.SqlTableHints(Me.myType)
            Me.RS.Open("SELECT * FROM Nodes" & hint & "WHERE ID = NULL;")
            Me.myIsSimulatedTable = True
        Else
            Me.RS.Open("Nodes", Options:=ADODB.CommandTypeEnum.adCmdTableDirect)
            If Me.DB.ActiveConnection.SupportsNativeSeek Then Me.RS.Index = "PrimaryKey"
        End If
        myIsTable = True
        MyIndexedField = "ID"
        FixedSortString = ""

        Record.SetRS(Me.RS, True, False)
        Reset()
    End Sub

    '###############################################################################
    'Make a cursor on a single node with the given nodeID and an item.
    Public Sub FetchNodeWithItem(ByVal nodeID As Integer)
        Dim strSQL As String
        Dim hint As String

        FixedSortString = ""
        hint = DB.SqlTableHints(Me.myType)
        strSQL = "SELECT Nodes.*, Items.* FROM Items" & hint & "INNER JOIN Nodes " & hint & " ON Items.GUID = Nodes.ItemGUID WHERE Nodes.ID = " & nodeID
        FetchBySQL(strSQL, True, True)
        MoveFirst()
    End Sub

    '###############################################################################
    'Make a cursor on the nodes sharing the same item.
    'Nodes are returned with their children counts and their types, their parents with all values,
    ' i.e. Nodes.* and Items.* are returned.
    Public Sub FetchSharedNodes(ByVal itemGuid As GuidString)
        Dim strSQL As String
        Dim idstr As String
        Dim hint As String

        FixedSortString = ""
        hint = Me.DB.SqlTableHints(Me.myType)
        If DB.ActiveConnection.IsServer Then idstr = " AND Items_1.ItemStructureID = " & DB.ActiveSqlServerConnection.ActiveStructureId
        strSQL = "SELECT Nodes_1.ID AS NodeID2, " & "ITEMS_1.GUID AS GUID2, " &
        "Items_1.Title as Title2, Items_1.Path as Path2, Items_1.SourcePath as SourcePath2" &
        ", Items_1.Target as Target2, Items_1.TargetType as TargetType2, Items_1.Provider as Provider2, Items_1.SourceProvider as SourceProvider2" &
        ", Items_1.DocType as DocType2" &
        ", Nodes_1.StructElem as StructElem2, Nodes_1.ListElem as ListElem2, Nodes_1.StructChildren AS StructChildren2, Nodes_1.ListChildren as ListChildren2" &
        ", Items_1.GUID as [GUID], Nodes.*, Items.* " &
        "FROM Items " & hint & " " &
        "INNER JOIN ((Nodes AS Nodes_1 " & hint & " INNER JOIN Items AS Items_1 " & hint & " ON Nodes_1.ItemGUID = Items_1.GUID) " & _
        "INNER JOIN Nodes " & hint & " ON Nodes_1.ParentID = Nodes.ID) " & _
        "ON Items.GUID = Nodes.ItemGUID " & _
        "WHERE Items_1.GUID = '" & itemGuid.ToString("B") & "'" & _
        idstr


        FetchBySQL(strSQL, True, True)
    End Sub 'FetchSharedNodes

	Public Sub FetchDocItems(ByVal provider As ProviderEnum, ByVal path As String)
		Dim strSQL As String
		Dim idstr As String
        Dim hint As String

        FixedSortString = ""
        hint = Me.DB.SqlTableHints(Me.myType)
        If DB.ActiveConnection.IsServer Then idstr = " AND Items_1.ItemStructureID = " & DB.ActiveSqlServerConnection.ActiveStructureId
		strSQL = "SELECT Nodes_1.ID AS NodeID2, " & "ITEMS_1.GUID AS GUID2, " &
		"Items_1.Title as Title2, Items_1.Path as Path2, Items_1.SourcePath as SourcePath2" &
		", Items_1.Target as Target2, Items_1.TargetType as TargetType2, Items_1.Provider as Provider2, Items_1.SourceProvider as SourceProvider2" &
		", Items_1.DocType as DocType2" &
		", Nodes_1.StructElem as StructElem2, Nodes_1.ListElem as ListElem2, Nodes_1.StructChildren AS StructChildren2, Nodes_1.ListChildren as ListChildren2" &
		", Items_1.GUID as [GUID], Nodes.*, Items.* " &
        "FROM Items" & hint &
        "INNER JOIN ((Nodes AS Nodes_1" & hint & _
		"INNER JOIN Items AS Items_1 " & hint & " ON Nodes_1.ItemGUID = Items_1.GUID) " & _
		"INNER JOIN Nodes " & hint & " ON Nodes_1.ParentID = Nodes.ID) " & _
		"ON Items.GUID = Nodes.ItemGUID " & _
		"WHERE (((Items_1.Provider)=" & provider & ") AND ((Items_1.Path)=" & DbMain.MakeSQLStringConstant(path) & "))" & _
		idstr

		FetchBySQL(strSQL, True, True)
    End Sub

    '###############################################################################
    'NodeIDList is enumerable collection, the for construct can be used
    Public Function FetchNodeList(ByVal nodeIDs As System.Collections.IEnumerable)
        Dim sb As New System.Text.StringBuilder
        Dim id As Integer
        Dim hint As String

        FixedSortString = ""
        hint = Me.DB.SqlTableHints(Me.myType)
        sb.Append("SELECT * FROM Nodes" & hint & "WHERE (ID=")
        For Each id In nodeIDs
            sb.Append(id & ") OR (ID=")
        Next
        ' Remove the last " OR (ID="
        sb.Remove(sb.Length - 8, 8)

        FetchBySQL(sb.ToString, True, False)
    End Function

    '###############################################################################
    'in the master implementation, this code was not in a function but a subroutine nodeisvisible is a function in master implementation so we need a new function changeSortOrder which returns the new sortstring to make this function implementation compatible to master implementation (90% equal code)
    Protected Shared Function ChangeSortOrder(ByVal origSQL As String, ByVal newSortStr As String) As String
        Dim s As String

        ' Everything from the first " ORDER BY" onward is cut, including a trailing ";", and the
        ' returned text is the upper-cased query. Example: "select * from Nodes order by Pos;"
        ' with "Title ASC" gives "SELECT * FROM NODES ORDER BY Title ASC".
        ChangeSortOrder = Split(origSQL.ToUpper, " ORDER BY")(0)
        If newSortStr = "" Then
            ' An empty sort string still drops any ORDER BY the query had.
            Exit Function
        End If
        s = Trim(ChangeSortOrder)
        If s IsNot Nothing AndAlso s.EndsWith(";") Then s = s.TrimEnd(";"c) 'MySQL sorts an empty sort clause " ORDER BY ;" as if ORDER BY Nodes.POS ASC, whereas Jet sorts as if MySortString was none existant. So we must remove the ; before appending the order by text, then append and finalize the query again with ;
        s &= " ORDER BY "
        s &= newSortStr
        ChangeSortOrder = s
    End Function

    '###############################################################################
    '  API für direkte benutzung wie in VB6
    '  EasyFix in 3.5: 5.11.2004
    Public Sub FetchBySQL(ByVal sql As String, ByVal hasNodes As Boolean, ByVal hasItems As Boolean, Optional ByVal bReadOnly As Boolean = False)
        Dim tmp As String

        ' InitFetch sets SortStringApplied back to True, so a pending SortString counts as applied
        ' once this fetch has run.
        InitFetch(bReadOnly) ' macht alle bis auf FIXED Strings
        If SortString > "" Then
            ' FixedSortString parts end in ", ", so the trailing separator is trimmed when nothing
            ' follows. Example: "StructElem DESC, " alone becomes "StructElem DESC".
            tmp = ChangeSortOrder(sql, (FixedSortString & SortString).TrimEnd(","c, " "c))
        Else
            tmp = ChangeSortOrder(sql, (FixedSortString & Me.DefaultSortString).TrimEnd(","c, " "c))
        End If
        Try
            ' If the re-sorted query fails to open, the unsorted SQL is opened instead and the
            ' user sort is cleared, so later fetches do not retry it.
            RS.Open(tmp)
        Catch ex As System.Exception
            RS.Open(sql)
            MySortString = ""
        End Try
        myIsTable = False
        Record.SetRS(RS, hasNodes, hasItems)
        Reset()
    End Sub 'FetchBySQL

    '#############################################################################################################
	'   VB6
	' "Gegeben sei ein Dokument oder Kategorie, das/die in der Klassenvariablen Node_ID abgelegt ist. Ist das
	'  Kind auch eine Kategorie, wird ein Cursor auf alle Kinder geöffnet."
	'  EasyFix in 4.0: 4.April.2007
	'recordset muß sortiert sein.
    Public Sub FetchChildren(ByVal nodeID As Integer, Optional ByVal sorted As Boolean = False _
                                 , Optional ByVal fromPos As Double = Nothing _
                                 , Optional ByVal structureOnly As Boolean = False _
                                 , Optional ByVal noStructure As Boolean = False _
                                 , Optional ByVal withParent As Boolean = False _
                                 , Optional ByVal withoutItems As Boolean = False _
                                 , Optional ByVal structElemsFirst As Boolean = False)
        Dim strSQL As String
        Dim orParentCondition As String
        Dim posS As String
        Dim hint As String
        Dim oneCond As String

        If withParent Then
            If DB.IsServerConnection Then
                ' The parent sorts as -1 and its children as 0, so with ascending order the parent
                ' comes first.
                Me.FixedSortString = "case when Nodes.ID = " & nodeID & " then -1 else 0 END ASC, "
            Else
                Me.FixedSortString = "iif(Nodes.ID = " & nodeID & ",-1,0) ASC, "
            End If
            orParentCondition = " OR Nodes.ID = " & nodeID
        Else
            Me.FixedSortString = ""
            orParentCondition = ""
        End If
        If structElemsFirst Then
            If DB.IsServerConnection Then
                ' SQL Server stores true as 1 and Jet as -1, so the sort direction differs to put
                ' structure elements first on both.
                Me.FixedSortString &= "StructElem DESC, "
            Else ' IsClientConnection
                Me.FixedSortString &= "StructElem ASC, "
            End If
        End If
        hint = Me.DB.SqlTableHints(Me.myType)
        If withoutItems Then
            strSQL = "SELECT * FROM Nodes" & hint & "WHERE (ParentID = " & nodeID
        Else
            strSQL = "SELECT Nodes.*, Items.* FROM Items" & hint & "INNER JOIN Nodes" & hint & "ON Items.GUID = Nodes.ItemGUID" & _
            " WHERE (Nodes.ParentID = " & nodeID
        End If


        If sorted Then
            ' Optional Double Nothing is 0, so fromPos 0 adds no position filter. It is only
            ' applied when sorted is set.
            If fromPos <> Nothing Then posS = " AND Pos >= " & fromPos
            If withoutItems Then
                Me.DefaultSortString = "Nodes.Pos ASC"
            Else
                Me.DefaultSortString = "Items.ReadOnly ASC, Nodes.Pos ASC"
            End If
        End If
        If (TypeOf Me.DB.ActiveConnection Is SqlServerConnection) Then
            ' Same true value difference as for the sort: 1 on SQL Server, -1 on Jet.
            oneCond = "1"
        Else
            oneCond = "-1"
        End If
        If structureOnly Then
            strSQL &= " AND (StructElem = " & oneCond & ")"
        End If
        If noStructure Then
            strSQL &= " AND (ListElem = " & oneCond & ")"
        End If
        strSQL &= ")" & orParentCondition
        If sorted Then
            strSQL &= posS & " ORDER BY "
            strSQL &= DefaultSortString
        End If

        FetchBySQL(strSQL, True, Not withoutItems)
    End Sub

    '############################ Suche #################################################################################
    '   VB6
    '   Findet alle Nodes die eine Übereinstimmung mit den Suchkriterien aufweisen und speichert sie
    '   in dieser Klasse.
    '   Dokumente werden bei MSIndex durch die Suchindizierung des MSIndex-Servers gefunden. Nodes derer MyItem auf das
    '   Dokument verweist, werden gefunden.
    '   SearchStr1 = Die Sucheigenschaft die gesucht wird. findet Übereinstimmung mit dem Parameter Option,
    '       er wird je nach Precision übergeben und hält nur Groß- und Kleinbuchstaben und Leerzeichen
    '   Option = BEGINSWITH, CONTAINS, EXACTNAME
    '       legt die Art der gewünschten Übereinstimmung fest
    '       BEGINSWITH = Das Wort soll mit dem SearchStr1 beginnen
    '       CONTAINS = das Wort soll das Wort SearchStr1 enthalten
    '       EXACTMATCH = Das Suchwort soll exakt mit SearchStr1 übereinstimmen
    '   Findet sich das Wort mehrmals in der Eigenschaft, also im Text eines Dokuments,
    '   wird der Node des Dokuments oder die Nodes auf das Dokument verweisen mehrmals gefunden.
    Public Sub PerformSearch(ByVal searchStr As String, ByVal howFind As nfSearchOptEnum _
        , ByVal matchCase As Boolean _
        , ByVal wholeWords As Boolean _
        , ByVal findIn As nfSearchInOptEnum _
        , ByVal DocsLocation As String _
        , Optional ByVal nodeIDs As NodeIdList = Nothing _
        , Optional ByVal searchRefList As Boolean = True _
        , Optional ByVal searchDateRange As Search.SearchDateRange = Nothing)
        Dim sWord(0) As String
        Dim jetReg As Boolean
        Dim tmp As Short
        Dim wordIndex As Short
        Dim tmpIndex As Short
        Dim arrendLimit As Short
        Dim corrSearchStr As String = String.Copy(searchStr)
        Dim docPaths As String

        'In this code we need the following cases:
        '   find in structsearch and search separately
        ' search in structure data and document content
        ' or search only in documnents.

        If howFind = nfSearchOptEnum.matchExact Then
            ' An exact match keeps the whole string as one word, with no splitting and no wildcard
            ' conversion.
            sWord(0) = searchStr
        Else
            'arrangeSearchstrings
            tmp = 0
            arrendLimit = corrSearchStr.Length - 1
            ' This splits on spaces outside quotes, keeps quoted text as one word, turns a doubled
            ' quote inside quotes into one quote, and turns * into %. Example: foo "bar baz" q*
            ' gives {"foo", "bar baz", "q%"}.
            For tmpIndex = tmp To arrendLimit
                If corrSearchStr.Substring(tmpIndex, 1) = " " And Not jetReg Then
                    ' A new word starts only when a non-space follows, so runs of spaces and a
                    ' trailing space create no extra empty words.
                    If tmpIndex < arrendLimit AndAlso corrSearchStr.Substring(tmpIndex + 1, 1) <> " " Then
                        wordIndex = wordIndex + 1
                        ReDim Preserve sWord(wordIndex)
                    End If
                ElseIf corrSearchStr.Substring(tmpIndex, 1) = """" And Not jetReg Then
                    jetReg = True
                ElseIf corrSearchStr.Substring(tmpIndex, 1) = """" AndAlso jetReg AndAlso tmpIndex < arrendLimit AndAlso corrSearchStr.Substring(tmpIndex + 1, 1) = """" Then
                    sWord(wordIndex) &= """" 'doppeltes Anführungszeichen innerhalb von Anführungszeichen
                    ' Advancing the loop variable skips the second quote of the pair.
                    tmpIndex = tmpIndex + 1
                ElseIf corrSearchStr.Substring(tmpIndex, 1) = """" And jetReg Then
                    jetReg = False
                ElseIf corrSearchStr.Substring(tmpIndex, 1) = "*" Then 'wildcards are handled by msindex an daccess.
                    sWord(wordIndex) &= "%"
                Else
                    sWord(wordIndex) &= corrSearchStr.Substring(tmpIndex, 1)
                End If
            Next tmpIndex
        End If

        If findIn = nfSearchInOptEnum.searchStructureData Then 'Strukturdaten in Datenbank zuerst
            SearchInStructureData(sWord, howFind, wholeWords, nodeIDs, , searchRefList, searchDateRange)
        ElseIf findIn = nfSearchInOptEnum.searchDocumentData Then 'Dokumentdaten zuerst
            If SearchInDocuments(sWord, howFind, DocsLocation, docPaths, SearchEngineTypeEnum.SearchEngineDefault) Then
                SearchInStructureData2(nodeIDs, docPaths)
            Else
                SearchInStructureData2(Nothing, Nothing)
            End If
        Else 'Struktur und Dokumentedaten gleichzeitig
            If SearchInDocuments(sWord, howFind, DocsLocation, docPaths, SearchEngineTypeEnum.SearchEngineDefault) Then
                SearchInStructureData(sWord, howFind, wholeWords, nodeIDs, docPaths, searchRefList, searchDateRange)
            Else
                SearchInStructureData(sWord, howFind, wholeWords, nodeIDs, , searchRefList, searchDateRange)
            End If

        End If
    End Sub 'PerformSearch


    '###############################################################################
    '	Durchsucht Datenbank nach den angegebenen Kriterien und holt die Nodes die
    '   die Suche ergeben. Kategorien und Dokumente
    '   Wird keine Übereinstimmung gefunden ist Nothing.Pos0=Nothing.
    'Argumente:
    '   Stellt sicher dass keine Mehrfacheinträge bei mehrfacher Übereinstimmung im selben node
    '   gefunden werden.
    '   ByRef sWords() As String = Das Feld der Suchstrings die in precision und uri verwendet wird. Aufbereiteter SearchStr
    '   Option = BEGINSWITH, CONTAINS, EXACTNAME, EXACTURI
    Private Sub SearchInStructureData(ByRef sWord() As String, ByVal howFind As nfSearchOptEnum _
                                          , ByVal wholeWords As Boolean _
                                          , Optional ByVal nodeIDs As NodeIdList = Nothing _
                                          , Optional ByVal docPaths As String = Nothing _
                                          , Optional ByVal searchRefList As Boolean = True _
                                          , Optional ByVal searchDateRange As Search.SearchDateRange = Nothing)

        Dim word1 As Boolean
        Dim strPre As String
        Dim tmp As Short
        Dim bl As String
        Dim str As String
        Dim strFROM As String
        Dim strWHERE As String
        Dim hint As String

        hint = Me.DB.SqlTableHints(Me.myType)
        strFROM = "SELECT Nodes.*, Items.* FROM Items" & hint & "INNER JOIN Nodes" & hint & "ON Items.GUID = Nodes.ItemGUID "
        strWHERE = "WHERE "
        If Me.DB.ActiveConnection.IsServer Then
            strWHERE &= "Items.ItemStructureID = " & Me.DB.ActiveSqlServerConnection.ActiveStructureId & " AND "
        End If
        If howFind = nfSearchOptEnum.matchAny Then
            strPre = " OR "
        Else
            strPre = "AND "
        End If
        If wholeWords = True Then
            bl = "[!a-z]"
        Else
            bl = ""
        End If
        word1 = True
        strWHERE = strWHERE & " (((" 'Title und Text
        ' Empty entries are skipped, for example sWord(0) when the search string starts with a
        ' space. They add no clause and no operator.
        For tmp = LBound(sWord) To UBound(sWord)
            If sWord(tmp) > "" Then
                If word1 = False Then strWHERE = strWHERE & strPre Else word1 = False
                strWHERE = strWHERE & " ("
                ' Without wholeWords, bl is empty and this is a plain contains match. With
                ' wholeWords the pattern for "cat" is '%[!a-z]cat[!a-z]%', which only matches a
                ' word in the middle of the text.
                AddWhere(strWHERE, sWord(tmp), "%" & bl, bl & "%")
                If wholeWords Then 'zusatzpruefung, dass oberer treffer tatsächlich ganzes wort ist
                    ' These three patterns cover a word at the end, a word at the start, and a
                    ' field that holds only the word, where no non-letter bounds it on that side.
                    AddWhere(strWHERE, sWord(tmp), "%" & bl, "")
                    AddWhere(strWHERE, sWord(tmp), "", bl & "%")
                    AddWhere(strWHERE, sWord(tmp), "", "")
                End If

                ' Every AddWhere call leaves a trailing "OR ". Cutting three characters removes it
                ' and keeps the space.
                strWHERE = Left(strWHERE, Len(strWHERE) - 3)
                strWHERE = strWHERE & ") "
            End If
        Next tmp
        strWHERE = strWHERE & ")" 'Title und Text
        If docPaths IsNot Nothing Then
            ' The document paths are ORed inside the criterion group. Node ID, reference-list and
            ' date filters added below still apply to document hits.
            strWHERE &= " OR ( Items.Path IN " & docPaths & " ) "
        End If
        strWHERE &= ")" 'Kriterium
        If Not nodeIDs Is Nothing AndAlso nodeIDs.Count > 0 Then
            strWHERE = strWHERE & " AND "
            AddNodeIDSet(strWHERE, nodeIDs)
        End If
        If Not searchRefList Then
            strWHERE &= " AND ( Nodes.ListElem = 0 ) "
        End If
        If searchDateRange IsNot Nothing Then
            strWHERE &= " AND ( Items.RefDate BETWEEN " & DB.ActiveConnection.SQLDate(searchDateRange.FromDate) & " AND " & DB.ActiveConnection.SQLDate(searchDateRange.ToDate) & " ) "
        End If
        ' The final ")" closes the first of the three "(" opened above. The other two are closed
        ' by the title/text and criterion brackets.
        str = strFROM & " " & strWHERE & " ) ;"
        FetchBySQL(str, True, True)
    End Sub 'SearchInStructureData

    '#############################################################################################################
    '   VB6
    '   Durchsucht Datenbank nach den angegebenen Kriterien und holt die Nodes die
    '   die Suche ergeben, deren Dokumente bereits durch den Suchdienst gefunden wurden
    '   Wird keine Übereinstimmung gefunden ist Nothing.Pos0=Nothing.
    'Argumente:
    '   SetOfPaths = Der Satz der Dokumente Pfade die in SearchInDocuments ermittelt werden.
    '   Eigentlicher Search der auf Basis der gefundenen Dokumentpfade Nodes findet die auch Kriterien erfüllen.
    Private Sub SearchInStructureData2( _
                                      Optional ByVal nodeIDs As NodeIdList = Nothing _
                                      , Optional ByVal docPaths As String = Nothing)

        Dim hint As String
        Dim strFROM, strWHERE As String

        hint = Me.DB.SqlTableHints(Me.myType)
        strFROM = "SELECT Nodes.*, Items.* FROM Items " & hint & " INNER JOIN Nodes " & hint & " ON Items.GUID = Nodes.ItemGUID "
        strWHERE = "WHERE"
        ' When both document paths and node IDs are given, the node ID set restricts the result
        ' and the structure ID filter is not added.
        If (docPaths IsNot Nothing) AndAlso Not nodeIDs Is Nothing AndAlso nodeIDs.Count > 0 Then
            AddNodeIDSet(strWHERE, nodeIDs)
            strWHERE &= "AND "
        ElseIf Me.DB.ActiveConnection.IsServer Then
            strWHERE &= " Items.ItemStructureID = " & Me.DB.ActiveSqlServerConnection.ActiveStructureId & " AND "
        End If
        If docPaths IsNot Nothing Then
            FetchBySQL(strFROM & " " & strWHERE & " ( Items.Path IN " & docPaths & " );", True, True)
        Else
            'cursor soll nichts finden
            FetchBySQL(strFROM & " " & strWHERE & " ( Items.Target = 'abcdsdkjfljslkfsklkdjkj' );", True, True)
        End If

    End Sub

    '###############################################################################
    ' VB6:
    '   Durchsucht alle Dokumente nach der Angabe der Suchideen z.B. "a" "et" "ein" treffende
	'   werden in den Cursor übertragen.
	'   Wird keine Übereinstimmung gefunden ist Nothing.Pos0=Nothing.
	'Argumente:
	'   sWord() = Das Feld der Suchstrings die in precision und uri verwendet wird. Aufbereiteter SearchStr
	Private Function SearchInDocuments(ByRef sWord() As String _
									, ByVal howFind As nfSearchOptEnum _
									, ByVal docsLocation As String _
									, ByRef setOfPaths As String _
                                    , Optional ByVal searchEngine As SearchEngineTypeEnum = SearchEngineTypeEnum.SearchEngineDefault) As Boolean
        Dim selectedSearchEngine As SearchEngineTypeEnum
        If searchEngine = SearchEngineTypeEnum.SearchEngineDefault Then
            selectedSearchEngine = Options.SearchEngine
        Else
            ' Any explicit engine is used as given. Only the default engine reads the Options
            ' setting.
            selectedSearchEngine = CType(searchEngine, SearchEngineTypeEnum)
        End If
        ' Any engine other than MS, including none, ends with the function's default return value
        ' False.
        If selectedSearchEngine = SearchEngineTypeEnum.SearchEngineMS Then
            If SearchInDocumentsWithMSIndex(sWord, howFind, docsLocation, setOfPaths) Then Return True
        ElseIf selectedSearchEngine <> SearchEngineTypeEnum.SearchEngineNone Then
            Return False
        End If
    End Function

    Protected Function MaskMSIndex(ByVal s As String) As String
        ' Each word is wrapped in double quotes with inner quotes doubled. Example: ab"c becomes
        ' "ab""c".
        Return """" & s.Replace("""", """""") & """"
    End Function

    Private Function SearchInDocumentsWithMSIndex(ByRef sWordParam() As String _
                        , ByVal howFind As nfSearchOptEnum _
                        , ByVal DocsLocation As String _
                        , ByRef SetOfPaths As String) As Boolean

        Dim added As Boolean
        Dim searchRS As Object
        Dim strSearch As String
        Dim tmp As Integer
        Dim strName As String

		Dim sWord(UBound(sWordParam)) As String

        ' tmp starts at its default 0, so every word is masked.
        For tmp = tmp To UBound(sWordParam)
            sWord(tmp) = MaskMSIndex(sWordParam(tmp))
        Next tmp
		SetOfPaths = Nothing

		'SearchStr erzeugen
        strSearch = ""

        If howFind = nfSearchOptEnum.matchExact Then
            'in this case there is exactly one searchword containing a path!
            strSearch = "@All " & sWord(LBound(sWord))

        ElseIf howFind = nfSearchOptEnum.matchAny Then
            'Suchbefehl
            strSearch = "$All " & String.Join(" | $All ", sWord)

        Else 'nfSearchOptEnum.matchAll
            'Suchbefehl
            strSearch = "$All " & String.Join(" & $All ", sWord)

        End If


        'Datenindexdienst
        added = False

        added = DbMain.IndexingService.DoQuery(strSearch, DocsLocation, searchRS)
        Try

        ' A failed query shows a message and returns the default False, with SetOfPaths left
        ' Nothing.
        If Not added Then
            AppServices.MsgBox2(DB.AppWindow, languages.Languages.GetString("NoDocSearchTipText3"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' No hits also return False, so callers fall back to a search without document paths.
        If searchRS.EOF Then
            Exit Function

        End If

		SetOfPaths = "( "
		strName = ""
        Dim pmh As New PathMappingHelper()
        While Not searchRS.EOF
            strName = pmh.TranslateToPath(searchRS("Path").Value)

            Try
                ' Only the first case-insensitive occurrence of DocsLocation plus the path separator is removed.
                ' If it is absent, IndexOf gives -1, Remove throws, and the path is kept as
                ' returned. The rest is matched as the structure keeps a relative path, with "\".
                strName = strName.Remove(strName.IndexOf(DocsLocation & IO.Path.DirectorySeparatorChar, StringComparison.CurrentCultureIgnoreCase), DocsLocation.Length + 1).Replace(IO.Path.DirectorySeparatorChar, "\"c)
			Catch ex As System.Exception
            End Try
            strName = strName.Replace("'", "''")
            SetOfPaths = SetOfPaths & "'" & strName & "', "
            searchRS.MoveNext()
        End While
        ' Removes the comma after the last entry. Example: two hits give "( 'a.doc', 'b.doc' )",
        ' ready for an SQL IN clause.
        SetOfPaths = SetOfPaths.Remove(SetOfPaths.LastIndexOf(","), 1)
        SetOfPaths = SetOfPaths & ")"


        Return True
        Finally
            If searchRS IsNot Nothing AndAlso (searchRS.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then searchRS.Close()
        End Try
    End Function

    Private Sub AddWhere(ByRef strWHERE As String, ByRef MatchString As String, ByRef bl1 As String, ByRef bl2 As String)
        Dim quotedMatch As String = If(MatchString, "").Replace("'", "''")
        strWHERE = strWHERE & "Items.Title LIKE '" & bl1 & quotedMatch & bl2 & "' OR "
        strWHERE = strWHERE & "Items.Text LIKE '" & bl1 & quotedMatch & bl2 & "' OR "
    End Sub

    Private Sub AddNodeIDSet(ByRef strWHERE As String, ByVal nodeIDs As NodeIdList)
        If Not nodeIDs Is Nothing AndAlso nodeIDs.Count > 0 Then
            ' Example: IDs {3, 7} give "( Nodes.ID IN (3, 7)) ". An empty or Nothing list appends
            ' nothing, so callers check the count before adding " AND ".
            strWHERE = strWHERE & "( Nodes.ID IN ("
            Dim lastIndex As Integer
            lastIndex = nodeIDs.Count - 1
            For i As Integer = 0 To lastIndex
                Dim nid As Integer = nodeIDs.Item(i)
                strWHERE = strWHERE & nid.ToString()
                If i <> lastIndex Then
                    strWHERE = strWHERE & ", "
                Else
                    strWHERE = strWHERE & ")) "
                End If
            Next i
        End If
    End Sub

End Class 'Cursor
End Namespace
