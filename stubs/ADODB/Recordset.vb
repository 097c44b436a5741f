' Stand-in for ADO (ADODB): Recordset, Fields and Field over SQLite. Every cursor behaves as a
' keyset: Open reads all rows with the row ids of their base tables, so positions, RecordCount and
' bookmarks are stable; Clone shares the rows. Writes go back to the base tables, also through
' joins. As in a keyset cursor, what the connection has changed since a row was read shows at the
' row's next read (it is read anew). A pessimistic recordset locks a row when its first field is
' written (the row is read anew then) and frees it at Update or CancelUpdate; other sessions then
' fail with "locked".

Namespace ADODB

    Friend Class Column
        Friend Name As String
        Friend Table As Integer = -1
        Friend Base As String
        Friend Kind As Kind
        Friend Size As Integer
    End Class

    Friend Class BaseTable
        Friend Name As String
        Friend [Alias] As String
        Friend RowIdOrdinal As Integer = -1
        Friend KeyColumn As Integer = -1
    End Class

    Friend Class Row
        Friend Values() As Object
        Friend Ids() As Long?
        Friend Deleted As Boolean
        ''' <summary>The connection's Writes when the row was read.</summary>
        Friend Read As Integer
    End Class

    ''' <summary>The rows of one Open, shared by the recordset and its clones.</summary>
    Friend Class RowStore
        Friend Columns As New List(Of Column)
        Friend Tables As New List(Of BaseTable)
        Friend Ordinals As New List(Of Integer)
        Friend ReadOnly Rows As New List(Of Row)
    End Class

    Public Interface _Recordset
        ReadOnly Property AbsolutePosition As Integer
        ReadOnly Property BOF As Boolean
        ReadOnly Property EOF As Boolean
        ReadOnly Property Fields As Fields
        ReadOnly Property State As Integer
        ReadOnly Property Status As Integer
        Sub CancelUpdate()
        Sub Update(Optional ByVal Fields As Object = Nothing, Optional ByVal Values As Object = Nothing)
    End Interface

    Public Class Field
        Implements IConvertible
        Private ReadOnly mRs As Recordset
        Private ReadOnly mIndex As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal index As Integer)
            mRs = rs
            mIndex = index
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mRs.Store.Columns(mIndex).Name
            End Get
        End Property

        Public ReadOnly Property DefinedSize As Integer
            Get
                Return mRs.Store.Columns(mIndex).Size
            End Get
        End Property

        Public Property Value As Object
            Get
                Return mRs.GetValue(mIndex)
            End Get
            Set(ByVal v As Object)
                mRs.SetValue(mIndex, v)
            End Set
        End Property

        ''' <summary>Appends bytes to a binary field (an empty or Null field starts anew).</summary>
        Public Sub AppendChunk(ByVal Data As Object)
            ' In ADO, the first AppendChunk after a field is edited overwrites its data, and only
            ' later calls add to it; this stub always appends to bytes already there. A string
            ' chunk for a long text field replaces the value rather than being appended.
            Dim old As Byte() = TryCast(Value, Byte())
            Dim add As Byte() = TryCast(Data, Byte())
            If old Is Nothing OrElse add Is Nothing Then
                Value = Data
            Else
                Dim joined(old.Length + add.Length - 1) As Byte
                old.CopyTo(joined, 0)
                add.CopyTo(joined, old.Length)
                Value = joined
            End If
        End Sub

        ' A field converts as its value does, so CStr(rs.Fields("x")) works as in COM.
        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Convert.GetTypeCode(Value)
        End Function
        Public Function ToBoolean(p As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(Value, p)
        End Function
        Public Function ToByte(p As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Value, p)
        End Function
        Public Function ToChar(p As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(Value, p)
        End Function
        Public Function ToDateTime(p As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(Value, p)
        End Function
        Public Function ToDecimal(p As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convert.ToDecimal(Value, p)
        End Function
        Public Function ToDouble(p As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convert.ToDouble(Value, p)
        End Function
        Public Function ToInt16(p As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Value, p)
        End Function
        Public Function ToInt32(p As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(Value, p)
        End Function
        Public Function ToInt64(p As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(Value, p)
        End Function
        Public Function ToSByte(p As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Value, p)
        End Function
        Public Function ToSingle(p As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convert.ToSingle(Value, p)
        End Function
        Public Overloads Function ToString(p As IFormatProvider) As String Implements IConvertible.ToString
            Return Convert.ToString(Value, p)
        End Function
        Public Function ToType(t As Type, p As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(Value, t, p)
        End Function
        Public Function ToUInt16(p As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Value, p)
        End Function
        Public Function ToUInt32(p As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Value, p)
        End Function
        Public Function ToUInt64(p As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Value, p)
        End Function
    End Class

    Public Class Fields
        Implements IEnumerable
        Private ReadOnly mRs As Recordset
        Private ReadOnly mList As New List(Of Field)

        Friend Sub New(ByVal rs As Recordset)
            mRs = rs
            For i As Integer = 0 To rs.Store.Columns.Count - 1
                mList.Add(New Field(rs, i))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        ''' <summary>A field by position or by name (any case; of equal names the first).</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    For Each f As Field In mList
                        If String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return f
                    Next
                ElseIf Index IsNot Nothing AndAlso CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count Then
                    Return mList(CInt(Index))
                End If
                Throw mRs.Fail(3265, 3265, "Item cannot be found in the collection corresponding to the requested name or ordinal.")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class Recordset
        Implements _Recordset

        Private mConn As Connection
        Private mSource As String
        Private mDirect As String
        Private mFields As Fields
        Private mView As List(Of Row)
        Private mFilter As Object = FilterGroupEnum.adFilterNone
        Private mPos As Integer
        Private mEdit As EditModeEnum
        Private mNew As Row
        Private mBuffer As Dictionary(Of Integer, Object)
        Private ReadOnly mHeld As New List(Of String)
        Private mScroll As String
        Private ReadOnly mProperties As New Properties()
        Friend Store As RowStore

        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property CacheSize As Integer = 1
        Public Property Index As String

        Public Property ActiveConnection As Connection
            Get
                Return mConn
            End Get
            Set(ByVal value As Connection)
                mConn = value
            End Set
        End Property

        Public Property Source As String
            Get
                Return mSource
            End Get
            Set(ByVal value As String)
                mSource = value
            End Set
        End Property

        Public Sub let_Source(ByVal value As String)
            mSource = value
        End Sub

        Public ReadOnly Property Properties As Properties
            Get
                Return mProperties
            End Get
        End Property

        Public ReadOnly Property State As Integer Implements _Recordset.State
            Get
                ' Closing the connection closes its recordsets.
                If Store Is Nothing OrElse (mConn IsNot Nothing AndAlso mConn.State = ObjectStateEnum.adStateClosed) Then Return ObjectStateEnum.adStateClosed
                Return ObjectStateEnum.adStateOpen
            End Get
        End Property

        Public ReadOnly Property Fields As Fields Implements _Recordset.Fields
            Get
                Return mFields
            End Get
        End Property

        Public ReadOnly Property EditMode As EditModeEnum
            Get
                Return mEdit
            End Get
        End Property

        Friend Function Fail(ByVal jet As Integer, ByVal server As Integer, ByVal text As String) As COMException
            If mConn Is Nothing Then Return New COMException(text, &H80004005)
            Return mConn.Fail(jet, server, text)
        End Function

        Private Function NoRecord() As COMException
            Return Fail(3021, 3021, "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
        End Function

        '----------------------------------------------------------------------------------------
        ' Open, Close, Requery, Clone

        ''' <summary>
        ''' Opens a query, or a whole table when Options is adCmdTableDirect (the rows then come in
        ''' table order, and Seek finds rows by the index named in Index).
        ''' </summary>
        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing,
                        Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified,
                        Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified,
                        Optional ByVal Options As Integer = -1)
            If Source IsNot Nothing Then mSource = CStr(Source)
            If ActiveConnection IsNot Nothing Then mConn = CType(ActiveConnection, Connection)
            If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
            If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
            If Store IsNot Nothing Then Throw Fail(3705, 3705, "Operation is not allowed when the object is open.")
            If mConn Is Nothing OrElse mConn.Db Is Nothing Then Throw New COMException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.", &H800A0E7D)
            mDirect = If(Options = CommandTypeEnum.adCmdTableDirect OrElse Not Regex.IsMatch(mSource, "\s"), mSource.Trim().Trim("["c, "]"c), Nothing)
            Attach(Load(), Nothing)
        End Sub

        Private Sub Attach(ByVal rows As RowStore, ByVal view As List(Of Row))
            Store = rows
            mFields = New Fields(Me)
            mView = view
            mEdit = EditModeEnum.adEditNone
            mPos = NextLive(-1)
            Hold()
        End Sub

        Public Sub Close()
            If Store Is Nothing Then Throw Fail(3704, 3704, "Operation is not allowed when the object is closed.")
            ' ADO raises an error when Close is called while an edit is in progress; this stub
            ' quietly drops the pending edit or new row, along with its locks.
            DropEdit()
            mPos = -1
            Hold()
            Store = Nothing
            mView = Nothing
            mFilter = FilterGroupEnum.adFilterNone
        End Sub

        Public Sub Requery()
            DropEdit()
            Attach(Load(), Nothing)
            If Not IsNoFilter(mFilter) Then Filter = mFilter
        End Sub

        Public Function Clone(Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified) As Recordset
            ' ADO's Clone takes only adLockUnspecified or adLockReadOnly as LockType; this stub
            ' accepts any lock type and gives it to the copy, so a clone can be written through
            ' too.
            Dim copy As New Recordset() With {.mConn = mConn, .mSource = mSource, .mDirect = mDirect, .CursorType = CursorType, .Index = Index,
                                              .LockType = If(LockType = LockTypeEnum.adLockUnspecified, Me.LockType, LockType)}
            copy.Attach(Store, Nothing)
            Return copy
        End Function

        ''' <summary>Runs the query and reads all rows, with the row id of each base table.</summary>
        Private Function Load() As RowStore
            Dim text As String
            If mDirect IsNot Nothing Then
                text = "SELECT * FROM " & Quote(mDirect)
            Else
                Dim statements As List(Of String) = Sql.Translate(mSource, mConn.IsServer, mConn.Level)
                If statements.Count = 0 Then Throw Fail(3000, 50000, "The command text is not a query.")
                text = statements(0)
            End If
            ' The columns and base tables of a query depend only on its shape, not on its values.
            Dim shape As String = Regex.Replace(text, "'[^']*'|\b\d+(\.\d+)?\b", "?")
            Dim known As RowStore = Nothing
            mConn.Shapes.TryGetValue(shape, known)
            Dim store As New RowStore()
            Dim refs As New List(Of String())
            Dim from As Match = Regex.Match(text, "\bFROM\s+(.+?)(?:\s+(?:WHERE|ORDER\s+BY|GROUP\s+BY)\b.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If from.Success Then
                For Each m As Match In Regex.Matches(from.Groups(1).Value, "(?:^|,|\bJOIN\b)\s*(\[[^\]]+\]|\w+)(?:\s+AS\s+(\[[^\]]+\]|\w+))?", RegexOptions.IgnoreCase)
                    refs.Add({m.Groups(1).Value.Trim("["c, "]"c), If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(1).Value)})
                Next
            End If
            Dim reader As SqliteDataReader = Nothing
            Dim inject As Boolean = If(known Is Nothing, Not Regex.IsMatch(text, "^\s*SELECT\s+(DISTINCT\b|.*\b(COUNT|SUM|MIN|MAX|AVG)\s*\()", RegexOptions.IgnoreCase Or RegexOptions.Singleline),
                                       known.Tables.Exists(Function(t) t.RowIdOrdinal >= 0))
            If refs.Count > 0 AndAlso inject Then
                Dim ids As New List(Of String)
                For k As Integer = 0 To refs.Count - 1
                    ids.Add(refs(k)(1) & ".rowid AS [__rid" & k & "]")
                Next
                Try
                    reader = mConn.Query(Regex.Replace(text, "^\s*SELECT\s", "SELECT " & String.Join(", ", ids) & ", ", RegexOptions.IgnoreCase))
                    If known Is Nothing Then
                        For Each r As String() In refs
                            store.Tables.Add(New BaseTable With {.Name = r(0), .Alias = r(1).Trim("["c, "]"c)})
                        Next
                    End If
                Catch ex As SqliteException
                    reader = Nothing
                End Try
            End If
            Try
                If reader Is Nothing Then reader = mConn.Query(text)
                Using reader
                    If known IsNot Nothing Then
                        store.Columns = known.Columns
                        store.Tables = known.Tables
                        store.Ordinals = known.Ordinals
                    Else
                        Describe(reader, store, text)
                        mConn.Shapes(shape) = New RowStore With {.Columns = store.Columns, .Tables = store.Tables, .Ordinals = store.Ordinals}
                    End If
                    While reader.Read()
                        Dim row As New Row With {.Values = New Object(store.Ordinals.Count - 1) {}, .Ids = New Long?(store.Tables.Count - 1) {}, .Read = mConn.Writes}
                        For c As Integer = 0 To store.Ordinals.Count - 1
                            row.Values(c) = ReadValue(reader, store.Ordinals(c), store.Columns(c).Kind)
                        Next
                        For t As Integer = 0 To store.Tables.Count - 1
                            If store.Tables(t).RowIdOrdinal >= 0 AndAlso Not reader.IsDBNull(store.Tables(t).RowIdOrdinal) Then row.Ids(t) = reader.GetInt64(store.Tables(t).RowIdOrdinal)
                        Next
                        store.Rows.Add(row)
                    End While
                End Using
            Catch ex As SqliteException
                Throw mConn.Fail(ex, text)
            End Try
            Return store
        End Function

        ''' <summary>Reads the columns of a result: name, type, and the base table and column.</summary>
        Private Sub Describe(ByVal reader As SqliteDataReader, ByVal store As RowStore, ByVal text As String)
            Dim schema As System.Data.DataTable = Nothing
            Try
                schema = reader.GetSchemaTable()
            Catch ex As Exception
            End Try
            For i As Integer = 0 To reader.FieldCount - 1
                Dim name As String = reader.GetName(i)
                If name.StartsWith("__rid") Then
                    store.Tables(CInt(name.Substring(5))).RowIdOrdinal = i
                    Continue For
                End If
                Dim col As New Column With {.Name = name, .Kind = KindOf(reader.GetDataTypeName(i)), .Size = SizeOf(reader.GetDataTypeName(i))}
                If schema IsNot Nothing AndAlso Not IsDBNull(schema.Rows(i)("BaseTableName")) AndAlso CStr(schema.Rows(i)("BaseTableName")) <> "" Then
                    col.Base = CStr(schema.Rows(i)("BaseColumnName"))
                    col.Table = TableOf(store, CStr(schema.Rows(i)("BaseTableName")))
                End If
                store.Columns.Add(col)
                store.Ordinals.Add(i)
            Next
            ' The schema names a column's table, not the alias it was read through: a column that the
            ' select list reads through an alias of a table joined twice (Nodes_1.ID AS NodeID2) is of
            ' that alias's row. The list's items before the first * are the first columns.
            Dim c As Integer = 0
            For Each item As String In Regex.Match(text, "^\s*SELECT\s+(.*?)\s+FROM\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value.Split(","c)
                If item.Contains("*") OrElse c >= store.Columns.Count Then Exit For
                Dim m As Match = Regex.Match(item, "^\s*(\[[^\]]+\]|\w+)\.(\[[^\]]+\]|\w+)")
                Dim col As Column = store.Columns(c)
                Dim t As Integer = store.Tables.FindIndex(Function(b) m.Success AndAlso b.Alias.Equals(m.Groups(1).Value.Trim("["c, "]"c), StringComparison.OrdinalIgnoreCase))
                If t >= 0 AndAlso col.Table >= 0 AndAlso store.Tables(t).Name.Equals(store.Tables(col.Table).Name, StringComparison.OrdinalIgnoreCase) AndAlso
                        m.Groups(2).Value.Trim("["c, "]"c).Equals(col.Base, StringComparison.OrdinalIgnoreCase) Then col.Table = t
                c += 1
            Next
            For t As Integer = 0 To store.Tables.Count - 1
                If store.Tables(t).RowIdOrdinal < 0 Then store.Tables(t).KeyColumn = KeyColumn(store, t)
            Next
        End Sub

        ''' <summary>The base table of a column; of a table joined twice, the one not renamed.</summary>
        Private Shared Function TableOf(ByVal store As RowStore, ByVal name As String) As Integer
            Dim found As Integer = -1
            For t As Integer = 0 To store.Tables.Count - 1
                If Not store.Tables(t).Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then Continue For
                If found < 0 OrElse store.Tables(t).Alias.Equals(name, StringComparison.OrdinalIgnoreCase) Then found = t
            Next
            If found >= 0 Then Return found
            store.Tables.Add(New BaseTable With {.Name = name, .Alias = name})
            Return store.Tables.Count - 1
        End Function

        ''' <summary>A column of the result that is the primary or a unique key of base table t.</summary>
        Private Function KeyColumn(ByVal store As RowStore, ByVal t As Integer) As Integer
            Dim keys As New List(Of String)
            Using reader As SqliteDataReader = mConn.Query("SELECT name FROM pragma_table_info(@p0) WHERE pk > 0 UNION ALL " &
                    "SELECT ii.name FROM pragma_index_list(@p0) il, pragma_index_info(il.name) ii WHERE il.""unique"" = 1", store.Tables(t).Name)
                While reader.Read()
                    keys.Add(reader.GetString(0))
                End While
            End Using
            For c As Integer = 0 To store.Columns.Count - 1
                If store.Columns(c).Table = t AndAlso keys.Exists(Function(k) k.Equals(store.Columns(c).Base, StringComparison.OrdinalIgnoreCase)) Then Return c
            Next
            Return -1
        End Function

        '----------------------------------------------------------------------------------------
        ' Position

        Private ReadOnly Property Rows As List(Of Row)
            Get
                Return If(mView, Store.Rows)
            End Get
        End Property

        Private Function NextLive(ByVal from As Integer) As Integer
            Dim i As Integer = from + 1
            While i < Rows.Count AndAlso Rows(i).Deleted
                i += 1
            End While
            Return i
        End Function

        Private Function PreviousLive(ByVal from As Integer) As Integer
            Dim i As Integer = from - 1
            While i >= 0 AndAlso Rows(i).Deleted
                i -= 1
            End While
            Return i
        End Function

        Public ReadOnly Property RecordCount As Integer
            Get
                ' The count of live rows is returned whatever the cursor type; ADO returns -1 here
                ' for a forward-only cursor.
                Return Rows.FindAll(Function(r) Not r.Deleted).Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean Implements _Recordset.BOF
            Get
                Return mEdit <> EditModeEnum.adEditAdd AndAlso (mPos < 0 OrElse RecordCount = 0)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean Implements _Recordset.EOF
            Get
                Return mEdit <> EditModeEnum.adEditAdd AndAlso (mPos >= Rows.Count OrElse RecordCount = 0)
            End Get
        End Property

        Public ReadOnly Property AbsolutePosition As Integer Implements _Recordset.AbsolutePosition
            Get
                If BOF Then Return -2
                If EOF Then Return -3
                Return Rows.GetRange(0, mPos + 1).FindAll(Function(r) Not r.Deleted).Count
            End Get
        End Property

        Public ReadOnly Property Status As Integer Implements _Recordset.Status
            Get
                If mPos >= 0 AndAlso mPos < Rows.Count AndAlso Rows(mPos).Deleted Then Return RecordStatusEnum.adRecDeleted
                Return RecordStatusEnum.adRecOK
            End Get
        End Property

        ''' <summary>Moving saves a pending edit first, as ADO does.</summary>
        Private Sub Leave()
            If mEdit <> EditModeEnum.adEditNone Then Update()
        End Sub

        Public Sub MoveFirst()
            Leave()
            If RecordCount = 0 Then Throw NoRecord()
            mPos = NextLive(-1)
            Hold()
        End Sub

        Public Sub MoveLast()
            Leave()
            If RecordCount = 0 Then Throw NoRecord()
            mPos = PreviousLive(Rows.Count)
            Hold()
        End Sub

        Public Sub MoveNext()
            Leave()
            If EOF Then Throw NoRecord()
            mPos = NextLive(mPos)
            Hold()
        End Sub

        Public Sub MovePrevious()
            Leave()
            If BOF Then Throw NoRecord()
            mPos = PreviousLive(mPos)
            Hold()
        End Sub

        ''' <summary>Moves over NumRecords live rows from the current row, or from the first or last.</summary>
        Public Sub Move(ByVal NumRecords As Integer, Optional ByVal Start As Object = Nothing)
            Leave()
            ' ADO takes any bookmark as Start; this stub acts only on adBookmarkFirst and
            ' adBookmarkLast and otherwise counts from the current row, so a bookmark of 1 or 2 is
            ' read as one of those constants.
            If Start IsNot Nothing AndAlso CInt(Start) = BookmarkEnum.adBookmarkFirst Then mPos = NextLive(-1)
            If Start IsNot Nothing AndAlso CInt(Start) = BookmarkEnum.adBookmarkLast Then mPos = PreviousLive(Rows.Count)
            For n As Integer = 1 To Math.Abs(NumRecords)
                If NumRecords > 0 AndAlso mPos < Rows.Count Then mPos = NextLive(mPos)
                If NumRecords < 0 AndAlso mPos >= 0 Then mPos = PreviousLive(mPos)
            Next
            Hold()
        End Sub

        ''' <summary>The position of the current row among all rows read, from 1.</summary>
        Public Property Bookmark As Object
            Get
                Return Store.Rows.IndexOf(CurrentRow()) + 1
            End Get
            Set(ByVal value As Object)
                Leave()
                ' A number outside 1 to the count of rows read raises the list's own
                ' ArgumentOutOfRangeException here, not ADO's error 3159.
                Dim i As Integer = Rows.IndexOf(Store.Rows(CInt(value) - 1))
                If i < 0 Then Throw Fail(3159, 3159, "Not a valid bookmark.")
                mPos = i
                Hold()
            End Set
        End Property

        Private Function CurrentRow() As Row
            If mEdit = EditModeEnum.adEditAdd Then Return mNew
            If mPos < 0 OrElse mPos >= Rows.Count Then Throw NoRecord()
            If Rows(mPos).Deleted Then Throw Fail(3167, 3167, "Record is deleted.")
            Return Rows(mPos)
        End Function

        '----------------------------------------------------------------------------------------
        ' Find, Filter, Seek

        ''' <summary>A test of one "field op value" criterion, as Find and Filter take it.</summary>
        Private Function Criterion(ByVal text As String) As Predicate(Of Row)
            ' Everything after the operator is taken as one value, so clauses joined by AND or OR,
            ' which ADO's Filter accepts, are not split apart.
            Dim m As Match = Regex.Match(text, "^\s*\[?([\w ]+?)\]?\s*(<>|<=|>=|=|<|>|\bLIKE\b)\s*(.*?)\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw Fail(3001, 3001, "Arguments are of the wrong type, are out of acceptable range, or are in conflict with one another.")
            Dim c As Integer = Store.Columns.FindIndex(Function(col) col.Name.Equals(m.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
            If c < 0 Then Throw Fail(3265, 3265, "Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Dim op As String = m.Groups(2).Value.ToUpperInvariant()
            Dim literal As String = m.Groups(3).Value
            Dim wanted As Object = If(literal.StartsWith("'"), literal.Substring(1, Math.Max(0, literal.Length - 2)).Replace("''", "'"), CObj(literal.Trim("#"c)))
            Return Function(r As Row)
                       Dim v As Object = r.Values(c)
                       If IsDBNull(v) Then Return False
                       If op = "LIKE" Then Return CInt(New JetLike().Invoke({wanted, v})) = 1
                       Dim d As Integer
                       If TypeOf v Is String OrElse TypeOf v Is Boolean Then
                           d = String.Compare(Convert.ToString(v, CultureInfo.InvariantCulture), CStr(wanted), StringComparison.OrdinalIgnoreCase)
                           If TypeOf v Is Boolean Then d = If(CBool(v) = CBool(Val(wanted) <> 0 OrElse CStr(wanted).ToUpperInvariant() = "TRUE"), 0, 1)
                       ElseIf TypeOf v Is DateTime Then
                           d = CDate(v).CompareTo(DateTime.Parse(CStr(wanted), CultureInfo.InvariantCulture))
                       Else
                           d = Convert.ToDouble(v, CultureInfo.InvariantCulture).CompareTo(Double.Parse(CStr(wanted), CultureInfo.InvariantCulture))
                       End If
                       Select Case op
                           Case "=" : Return d = 0
                           Case "<>" : Return d <> 0
                           Case "<" : Return d < 0
                           Case ">" : Return d > 0
                           Case "<=" : Return d <= 0
                           Case Else : Return d >= 0
                       End Select
                   End Function
        End Function

        ''' <summary>Moves forward from the current row to the first row that matches; else to EOF.</summary>
        Public Sub Find(ByVal Criteria As String)
            Leave()
            Dim test As Predicate(Of Row) = Criterion(Criteria)
            If mPos < 0 Then mPos = NextLive(-1)
            While mPos < Rows.Count AndAlso (Rows(mPos).Deleted OrElse Not test(Rows(mPos)))
                mPos += 1
            End While
            Hold()
        End Sub

        Private Shared Function IsNoFilter(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") OrElse (Not TypeOf value Is String AndAlso CInt(value) = FilterGroupEnum.adFilterNone)
        End Function

        ''' <summary>Shows only the rows that match a criterion; adFilterNone or "" shows all again.</summary>
        Public Property Filter As Object
            Get
                Return mFilter
            End Get
            Set(ByVal value As Object)
                Leave()
                mFilter = value
                ' ADO also takes an array of bookmarks or a FilterGroupEnum constant other than
                ' adFilterNone; this stub treats any such value as criterion text.
                mView = If(IsNoFilter(value), Nothing, Store.Rows.FindAll(Criterion(CStr(value))))
                mPos = NextLive(-1)
                Hold()
            End Set
        End Property

        ''' <summary>
        ''' Finds the row whose key in the index named by Index equals KeyValues, reading it anew
        ''' from the table (rows added since Open are found too); else moves to EOF.
        ''' </summary>
        Public Sub Seek(ByVal KeyValues As Object, Optional ByVal SeekOption As SeekEnum = SeekEnum.adSeekFirstEQ)
            ' SeekOption is ignored, so every seek acts as adSeekFirstEQ, unlike ADO's other seek
            ' options. Only the index's first column is compared, with KeyValues used as one value
            ' rather than ADO's array of key parts.
            Leave()
            If mDirect Is Nothing Then Throw Fail(3251, 3251, "Current provider does not support the necessary interface for Index functionality.")
            If TypeOf KeyValues Is Field Then KeyValues = CType(KeyValues, Field).Value
            Dim column As String = IndexColumn()
            mPos = Rows.Count
            Dim found As Long? = Nothing
            Using reader As SqliteDataReader = mConn.Query("SELECT rowid FROM " & Quote(mDirect) & " WHERE " & Quote(column) & " = @p0 ORDER BY rowid LIMIT 1", KeyValues)
                If reader.Read() Then found = reader.GetInt64(0)
            End Using
            If Not found.HasValue Then Return
            Dim row As Row = Store.Rows.Find(Function(r) Not r.Deleted AndAlso r.Ids(0).HasValue AndAlso r.Ids(0).Value = found.Value)
            If row Is Nothing Then
                row = New Row With {.Values = New Object(Store.Columns.Count - 1) {}, .Ids = {found}}
                Store.Rows.Add(row)
                If mView IsNot Nothing Then mView.Add(row)
            End If
            Reread(row)
            mPos = Rows.IndexOf(row)
            Hold()
        End Sub

        ''' <summary>The column of the index named in Index: a named index, the primary key, or a column.</summary>
        Private Function IndexColumn() As String
            Dim name As String = If(Index, "PrimaryKey")
            Dim sqliteName As String = mConn.FindIndex(mDirect, name)
            Dim query As String = If(sqliteName IsNot Nothing, "SELECT name FROM pragma_index_info(@p0)", "SELECT name FROM pragma_table_info(@p1) WHERE pk > 0 OR lower(name) = lower(@p2)")
            Using reader As SqliteDataReader = mConn.Query(query, sqliteName, mDirect, name)
                If reader.Read() Then Return reader.GetString(0)
            End Using
            Throw Fail(3800, 3800, "'" & name & "' is not an index in this table.")
        End Function

        '----------------------------------------------------------------------------------------
        ' Values and edits

        Friend Function GetValue(ByVal c As Integer) As Object
            Dim row As Row = CurrentRow()
            If mBuffer IsNot Nothing AndAlso mBuffer.ContainsKey(c) Then Return mBuffer(c)
            If mEdit = EditModeEnum.adEditNone AndAlso row.Read < mConn.Writes AndAlso mConn.Db IsNot Nothing Then Reread(row)
            Return row.Values(c)
        End Function

        Friend Sub SetValue(ByVal c As Integer, ByVal value As Object)
            If TypeOf value Is Field Then value = CType(value, Field).Value
            Dim col As Column = Store.Columns(c)
            If LockType = LockTypeEnum.adLockReadOnly Then Throw Fail(3027, 3027, "Cannot update. Database or object is read-only.")
            If col.Table < 0 Then Throw Fail(3164, 3164, "Field cannot be updated.")
            If mEdit = EditModeEnum.adEditNone Then
                Dim row As Row = CurrentRow()
                LockRow(row, col.Table)
                Try
                    Reread(row)
                Catch
                    DropLocks()
                    Throw
                End Try
                mBuffer = New Dictionary(Of Integer, Object)
                mEdit = EditModeEnum.adEditInProgress
            ElseIf mEdit = EditModeEnum.adEditInProgress Then
                LockRow(CurrentRow(), col.Table)
            End If
            Try
                mBuffer(c) = ToAdo(value, col.Kind)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Throw Fail(3421, 8114, "Data type conversion error.")
            End Try
        End Sub

        ''' <summary>The row id of row in base table t; looked up by its key when the query gave none.</summary>
        Private Function RowId(ByVal row As Row, ByVal t As Integer) As Long?
            Dim key As Integer = Store.Tables(t).KeyColumn
            If Not row.Ids(t).HasValue AndAlso key >= 0 AndAlso Not IsDBNull(row.Values(key)) Then
                Using reader As SqliteDataReader = mConn.Query("SELECT rowid FROM " & Quote(Store.Tables(t).Name) & " WHERE " & Quote(Store.Columns(key).Base) & " = @p0", row.Values(key))
                    If reader.Read() Then row.Ids(t) = reader.GetInt64(0)
                End Using
            End If
            Return row.Ids(t)
        End Function

        Private Sub LockRow(ByVal row As Row, ByVal t As Integer)
            If LockType <> LockTypeEnum.adLockPessimistic OrElse mEdit = EditModeEnum.adEditAdd Then Return
            Dim id As Long? = RowId(row, t)
            If Not id.HasValue Then Throw Fail(3027, 3027, "Cannot update. The row of table " & Store.Tables(t).Name & " can't be found.")
            Dim key As String = FileLocks.Key(Store.Tables(t).Name, id.Value)
            If mHeld.Contains(key) Then Return
            If Not mConn.Locks.TryLock(key, mConn) Then Throw mConn.LockedError()
            mHeld.Add(key)
        End Sub

        Private Sub DropLocks()
            For Each key As String In mHeld
                If mConn.Locks IsNot Nothing AndAlso key <> mScroll Then mConn.Locks.Release(key, mConn)
            Next
            mHeld.Clear()
        End Sub

        ''' <summary>
        ''' On the server flavour a pessimistic recordset holds the lock of the row it is on, as SQL
        ''' Server's scroll locks do, until it moves off the row or closes (the session list keeps a
        ''' user's row so); a row that another session holds can't be fetched this way.
        ''' </summary>
        Private Sub Hold()
            If mConn Is Nothing OrElse Not mConn.IsServer OrElse LockType <> LockTypeEnum.adLockPessimistic Then Return
            Dim key As String = Nothing
            If mPos >= 0 AndAlso mPos < Rows.Count AndAlso Not Rows(mPos).Deleted AndAlso Store.Tables.Count > 0 Then
                Dim id As Long? = RowId(Rows(mPos), 0)
                If id.HasValue Then key = FileLocks.Key(Store.Tables(0).Name, id.Value)
            End If
            If key = mScroll Then Return
            If mScroll IsNot Nothing AndAlso Not mHeld.Contains(mScroll) AndAlso mConn.Locks IsNot Nothing Then mConn.Locks.Release(mScroll, mConn)
            mScroll = Nothing
            If key Is Nothing Then Return
            If Not mConn.Locks.TryLock(key, mConn) Then Throw mConn.LockedError()
            mScroll = key
        End Sub

        Private Sub DropEdit()
            If mEdit = EditModeEnum.adEditAdd Then mPos = Math.Min(mPos, Rows.Count)
            mEdit = EditModeEnum.adEditNone
            mBuffer = Nothing
            mNew = Nothing
            DropLocks()
        End Sub

        ''' <summary>Reads the row's values anew from its base tables; a row gone is marked deleted.</summary>
        Private Sub Reread(ByVal row As Row)
            For t As Integer = 0 To Store.Tables.Count - 1
                Dim id As Long? = RowId(row, t)
                If Not id.HasValue Then Continue For
                Dim cols As List(Of Integer) = Enumerable.Range(0, Store.Columns.Count).Where(Function(c) Store.Columns(c).Table = t).ToList()
                If cols.Count = 0 Then Continue For
                Dim names As String = String.Join(", ", cols.Select(Function(c) Quote(Store.Columns(c).Base)))
                Using reader As SqliteDataReader = mConn.Query("SELECT " & names & " FROM " & Quote(Store.Tables(t).Name) & " WHERE rowid = @p0", id.Value)
                    If Not reader.Read() Then
                        row.Deleted = True
                        Throw Fail(3167, 3167, "Record is deleted.")
                    End If
                    For k As Integer = 0 To cols.Count - 1
                        row.Values(cols(k)) = ReadValue(reader, k, Store.Columns(cols(k)).Kind)
                    Next
                End Using
            Next
            row.Read = mConn.Writes
        End Sub

        Public Sub Resync(Optional ByVal AffectRecords As AffectEnum = AffectEnum.adAffectCurrent, Optional ByVal ResyncValues As ResyncEnum = ResyncEnum.adResyncAllValues)
            ' Both arguments are ignored and only the current row is read again; ADO's Resync
            ' defaults to adAffectAll.
            Reread(CurrentRow())
        End Sub

        ''' <summary>Starts a new row; it is current until Update stores it or CancelUpdate drops it.</summary>
        Public Sub AddNew()
            Leave()
            If LockType = LockTypeEnum.adLockReadOnly Then Throw Fail(3027, 3027, "Cannot update. Database or object is read-only.")
            mNew = New Row With {.Values = Enumerable.Repeat(Of Object)(DBNull.Value, Store.Columns.Count).ToArray(), .Ids = New Long?(Store.Tables.Count - 1) {}}
            mBuffer = New Dictionary(Of Integer, Object)
            mEdit = EditModeEnum.adEditAdd
        End Sub

        ''' <summary>Writes the pending edit or new row to the base tables; a new row stays current.</summary>
        Public Sub Update(Optional ByVal Fields As Object = Nothing, Optional ByVal Values As Object = Nothing) Implements _Recordset.Update
            ' Fields is taken as a single name or position; ADO also accepts arrays of fields and
            ' values here, which this stub does not split.
            If Fields IsNot Nothing Then mFields(Fields).Value = Values
            If mEdit = EditModeEnum.adEditNone Then Return
            Dim row As Row = CurrentRow()
            Try
                For t As Integer = 0 To Store.Tables.Count - 1
                    Dim changed As List(Of Integer) = mBuffer.Keys.Where(Function(c) Store.Columns(c).Table = t).ToList()
                    Dim table As String = Quote(Store.Tables(t).Name)
                    Dim args As Object() = changed.Select(Function(c) mBuffer(c)).ToArray()
                    If mEdit = EditModeEnum.adEditAdd Then
                        If changed.Count = 0 AndAlso (t > 0 OrElse mBuffer.Count > 0) Then Continue For
                        mConn.NonQuery("INSERT INTO " & table & If(changed.Count = 0, " DEFAULT VALUES", " (" & String.Join(", ", changed.Select(Function(c) Quote(Store.Columns(c).Base))) &
                                       ") VALUES (" & String.Join(", ", changed.Select(Function(c, k) "@p" & k)) & ")"), args)
                        Using reader As SqliteDataReader = mConn.Query("SELECT last_insert_rowid()")
                            reader.Read()
                            row.Ids(t) = reader.GetInt64(0)
                        End Using
                    ElseIf changed.Count > 0 Then
                        Dim id As Long? = RowId(row, t)
                        If Not id.HasValue Then Throw Fail(3027, 3027, "Cannot update. The row of table " & Store.Tables(t).Name & " can't be found.")
                        Dim key As String = FileLocks.Key(Store.Tables(t).Name, id.Value)
                        If Not mHeld.Contains(key) AndAlso mConn.Locks.Blocked(key, mConn) Then Throw mConn.LockedError()
                        mConn.NonQuery("UPDATE " & table & " SET " & String.Join(", ", changed.Select(Function(c, k) Quote(Store.Columns(c).Base) & " = @p" & k)) &
                                       " WHERE rowid = @p" & changed.Count, args.Concat({CObj(id.Value)}).ToArray())
                    End If
                Next
            Catch ex As SqliteException
                Throw mConn.Fail(ex)
            End Try
            For Each c As Integer In mBuffer.Keys
                row.Values(c) = mBuffer(c)
            Next
            If mEdit = EditModeEnum.adEditAdd Then
                Store.Rows.Add(row)
                If mView IsNot Nothing Then mView.Add(row)
                mPos = Rows.IndexOf(row)
                mBuffer = Nothing
                mEdit = EditModeEnum.adEditNone
                Reread(row)
            End If
            DropEdit()
        End Sub

        Public Sub CancelUpdate() Implements _Recordset.CancelUpdate
            DropEdit()
        End Sub

        ''' <summary>
        ''' Deletes the current row from its base table (of a join, the table of the first field);
        ''' the row stays current, reads as deleted, and moves skip it.
        ''' </summary>
        Public Sub Delete(Optional ByVal AffectRecords As AffectEnum = AffectEnum.adAffectCurrent)
            If LockType = LockTypeEnum.adLockReadOnly Then Throw Fail(3027, 3027, "Cannot update. Database or object is read-only.")
            DropEdit()
            Dim row As Row = CurrentRow()
            Dim t As Integer = If(Store.Columns(0).Table >= 0, Store.Columns(0).Table, 0)
            Dim id As Long? = RowId(row, t)
            If Not id.HasValue Then Throw Fail(3027, 3027, "Cannot delete. The row can't be found.")
            If mConn.Locks.Blocked(FileLocks.Key(Store.Tables(t).Name, id.Value), mConn) Then Throw mConn.LockedError()
            Try
                mConn.NonQuery("DELETE FROM " & Quote(Store.Tables(t).Name) & " WHERE rowid = @p0", id.Value)
            Catch ex As SqliteException
                Throw mConn.Fail(ex)
            End Try
            row.Deleted = True
        End Sub

        ''' <summary>
        ''' The rows from the current one on as an array (field, row), of all fields or of the ones
        ''' named; the recordset is then at EOF.
        ''' </summary>
        Public Function GetRows(Optional ByVal Rows As Integer = -1, Optional ByVal Start As Object = Nothing, Optional ByVal Fields As Object = Nothing) As Object
            ' Start is ignored and reading begins at the current row, where ADO begins at the
            ' given bookmark. At EOF this stub returns an empty array instead of raising ADO's
            ' error 3021. A field name that is not found is stored as -1 and fails with an array
            ' index error once a row is read, not with 3265.
            Leave()
            Dim cols As New List(Of Integer)
            If Fields Is Nothing Then
                cols.AddRange(Enumerable.Range(0, Store.Columns.Count))
            Else
                For Each f As Object In If(TypeOf Fields Is String, {Fields}, CType(Fields, IEnumerable))
                    cols.Add(Store.Columns.IndexOf(Store.Columns.Find(Function(c) c.Name.Equals(CStr(f), StringComparison.OrdinalIgnoreCase))))
                Next
            End If
            Dim taken As New List(Of Row)
            If mPos < 0 Then mPos = NextLive(-1)
            While mPos < Me.Rows.Count AndAlso (Rows < 0 OrElse taken.Count < Rows)
                taken.Add(Me.Rows(mPos))
                mPos = NextLive(mPos)
            End While
            Dim result(cols.Count - 1, taken.Count - 1) As Object
            For r As Integer = 0 To taken.Count - 1
                For c As Integer = 0 To cols.Count - 1
                    result(c, r) = taken(r).Values(cols(c))
                Next
            Next
            Return result
        End Function

    End Class

End Namespace
