Option Explicit On

Imports elvobex.lib
Imports elvobex.lib.Util
Imports ADODB

Namespace db
''' <summary>
''' Wraps the key/value rows of the Information table. The Parameter column is the key. Text lives
''' in Wert1 (GetValueT/SetValueT), Wert2 is used by GetValueM/SetValueM and the list helpers, and
''' numbers live in Wert3 (GetValueN/SetValueN). Setters that go through SetSignedValueT also
''' recompute DBSignature, so CheckSignature keeps matching after they change a value.
''' </summary>
Public Class Properties
    ''' <summary>
    ''' GetInfoSql and SetImage use this constant. ReadListProperty, PutListProperty and
    ''' CopyInfoTable write the table name "Information" literally in their SQL.
    ''' </summary>
    Protected Const TableNameInfo As String = "Information"
    ''' <summary>
    ''' The local table is keyed by VKey and keeps its value in StringValue. Only GetLocalValueT and
    ''' SetLocalValueT reach it.
    ''' </summary>
    Protected Const TableNameLocalInfo As String = "LocalInfo"

    Protected myTxtColor As Integer
    Protected myTxtBkColor As Integer
    Protected myTxtFontSize As Single
    Protected myTxtFontFamily As String

    Dim myInfoRS, myLocalInfoRS As ADODB.Recordset

    ''' <summary>
    ''' The database wrapper passed to the constructor. Every recordset, SQL string, transaction and
    ''' access check in this class goes through it.
    ''' </summary>
    Protected myDB As DbMain

    Public Property RootNode() As Integer
        Get
            ' GetValueN returns DBNull when the DBRoot row is missing. CInt cannot convert DBNull,
            ' so this getter needs the row to exist.
            Return CInt(GetValueN("DBRoot"))
        End Get
        Set(ByVal Wert As Integer)
            SetValueN("DBRoot", Wert)
        End Set
    End Property

    Public Property FeaturesSigned() As String
        Get
            ' DBFeatures2 is part of GetSignatureString, so the setter re-signs the database in
            ' the same transaction.
            Return (CStr2(GetValueT("DBFeatures2")))
        End Get
        Set(ByVal Wert As String)
            SetSignedValueT("DBFeatures2", Wert)
        End Set
    End Property
    Public Property FeaturesUnsigned() As String
        Get
            ' DBFeatures is not part of the signature string, so writing it with plain SetValueT
            ' leaves DBSignature as it is.
            Return (CStr2(GetValueT("DBFeatures")))
        End Get
        Set(ByVal Wert As String)
            SetValueT("DBFeatures", Wert)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return (CStr2(GetValueT("DBTitle")))
        End Get
        Set(ByVal Wert As String)
            ' Title is one of the signed fields, so it must go through SetSignedValueT or
            ' CheckSignature would fail afterwards.
            SetSignedValueT("DBTitle", Wert)
        End Set
    End Property

    Public Property Password() As String
        Get
            Return (CStr2(GetValueT("Password")))
        End Get
        Set(ByVal Wert As String)
            ' Password is part of the signature string too.
            SetSignedValueT("Password", Wert)
        End Set
    End Property

    Public Property DbVersion() As String
        Get
            Return CStr2(GetValueT("DBVersion"))
        End Get
        Set(ByVal Wert As String)
            ' DBVersion is written unsigned and is one of the rows CopyInfoTable skips.
            SetValueT("DBVersion", Wert)
        End Set
    End Property

    Public Property SqlServerProjectFolder() As String
        Get
            Return CStr2(GetValueT("SqlProjectFolder"))
        End Get
        Set(ByVal Wert As String)
            SetValueT("SqlProjectFolder", Wert)
        End Set
    End Property

    Public Property MinViewerVersion() As String
        Get
            Return CStr2(GetValueT("MinViewerVersion"))
        End Get
        Set(ByVal Wert As String)
            SetValueT("MinViewerVersion", Wert)
        End Set
    End Property

    Public Property CreatorVersion() As String
        Get
            Return CStr2(GetValueT("CreatorVersion"))
        End Get
        Set(ByVal Wert As String)
            SetValueT("CreatorVersion", Wert)
        End Set
    End Property

    Public Property Author() As String
        Get
            Return (CStr2(GetValueT("DBAuthor")))
        End Get
        Set(ByVal Wert As String)
            SetSignedValueT("DBAuthor", Wert)
        End Set
    End Property

    Public Property InboxFolderName() As String
        Get
            Dim s As String = (CStr2(GetValueT("InboxFolderName")))
            If (IsBlank(s)) Then
                ' An empty string is stored as " " by DBStr and turned back into "" by
                ' ExtractValue. So after InboxFolderName = "", the getter falls back to "Inbox"
                ' whenever IsBlank judges the value blank.
                s = "Inbox"
            End If
            Return s
        End Get
        Set(ByVal Wert As String)
            SetValueT("InboxFolderName", Wert)
        End Set
    End Property
    Public Property AutoFolderName() As String
        Get
            Dim s As String = (CStr2(GetValueT("AutoFolderName")))
            If (IsBlank(s)) Then
                ' Same fallback scheme, with "AutoArchiv" as the default when the stored name is
                ' blank or missing.
                s = "AutoArchiv"
            End If
            Return s
        End Get
        Set(ByVal Wert As String)
            SetValueT("AutoFolderName", Wert)
        End Set
    End Property

    Public Property ShowList() As Boolean
        Get
            Dim o As Object = GetValueN("ShowList")
            ' A missing row gives DBNull, so ShowList defaults to True until it is explicitly
            ' stored.
            If IsDBNull(o) Or o Is Nothing Then
                Return True
            Else
                Return CBool(o)
            End If
        End Get
        Set(ByVal Wert As Boolean)
            ' CInt(True) is -1 in VB, so True is stored as -1. CBool turns any nonzero Wert3 back
            ' into True.
            SetValueN("ShowList", CInt(Wert))
        End Set
    End Property

    Public Property CSS() As String
        Get
            Dim o As Object = GetValueM("CSS")
            ' A missing row or a NULL Wert2 yields Nothing, not an empty string.
            If IsDBNull(o) Then
                Return Nothing
            Else
                Return CStr(o)
            End If
        End Get
        Set(ByVal Wert As String)
            SetValueM("CSS", Wert)
        End Set
    End Property


    Public Property IsHyperlinkEnabled() As Boolean
        Get
            Dim o As Object = GetValueN("DBHyperlinksEnable")
            ' Unlike ShowList, a missing row here defaults to False.
            If IsDBNull(o) Then
                Return False
            Else
                Return CBool(o)
            End If
        End Get
        Set(ByVal Wert As Boolean)
            SetValueN("DBHyperlinksEnable", CInt(Wert))
        End Set
    End Property

    Public ReadOnly Property ProjectID() As String
        Get
            ' Reads the LicenseID row. GetSignatureString uses myDB.GetProjectID instead of this
            ' property.
            ProjectID = CStr2(GetValueT("LicenseID"))
        End Get
    End Property

    Public Sub ChangeStructureID(ByVal newID As String)
        ' LicenseID is written through the signed path, so DBSignature is recomputed alongside it.
        SetSignedValueT("LicenseID", newID)
    End Sub

    Public Property Signature() As Integer
        Get
            ' Uses CInt2 where RootNode uses CInt.
            Signature = CInt2(GetValueN("DBSignature"))
        End Get
        Set(ByVal Wert As Integer)
            SetValueN("DBSignature", Wert)
        End Set
    End Property
    ''' <summary>
    ''' Stores a file's bytes in the Binary column of the DBSplashScreen row and creates that row if
    ''' it is absent. With an empty path the row is still created or updated, but Binary is not
    ''' touched.
    ''' </summary>
    Public Sub SetImage(ByRef strImagePath As String)
        Dim rs As ADODB.Recordset
        rs = myDB.CreateGenericRS(True, False, False, False)
        On Error GoTo ErrHandler
        With rs
        .Open(myDB.StructureSQL("SELECT * FROM " & TableNameInfo & myDB.SqlTableHints(CursorType.Edit)))
        ' The filter leaves only the DBSplashScreen row visible, so BOF or EOF means the row does
        ' not exist yet.
        .Filter = "[Parameter] = 'DBSplashScreen'"
        If .BOF Or .EOF Then
            rs.AddNew()
            rs.Fields("Parameter").Value = "DBSplashScreen"
        End If
        If (strImagePath <> "") Then
            Dim intFile As Short
            intFile = CShort2(FreeFile())
            FileOpen(intFile, strImagePath, OpenMode.Binary)
            Dim Bytes() As Byte
            ' The array is sized to the file length. A 1024-byte file gives indices 0..1023, and
            ' FileGet fills the whole array.
            ReDim Bytes(CInt(FileLen(strImagePath)) - 1)
            FileGet(intFile, Bytes)
            FileClose(intFile)
            rs.Fields("Binary").AppendChunk((Bytes))
        End If
        rs.Update()
        End With
        ' The filter is cleared before Close, on both the success path and the error path.
        rs.Filter = FilterGroupEnum.adFilterNone
        rs.Close()
        Exit Sub
    ErrHandler:
        ' The exception is captured first, so the cleanup below cannot replace it before it is
        ' rethrown. CancelUpdate runs only when an AddNew or edit is still pending.
        Dim ex As Exception = Err.GetException()
        If rs.State <> ObjectStateEnum.adStateClosed Then
            If rs.EditMode <> EditModeEnum.adEditNone Then rs.CancelUpdate()
            rs.Filter = FilterGroupEnum.adFilterNone
            rs.Close()
        End If
        Throw ex
    End Sub

    Public Property FeatureWeb() As Boolean
        Get
            ' Each Feature property is one letter flag inside FeaturesSigned. Setting a flag
            ' appends the letter once; clearing it removes every occurrence. Every write goes
            ' through the FeaturesSigned setter and is therefore re-signed. For example, "WB" with
            ' FeatureDemo = True becomes "WBD".
            Return FeaturesSigned.Contains("W")
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' A single set reads FeaturesSigned from the database twice and then writes it
                ' once.
                If Not FeaturesSigned.Contains("W") Then FeaturesSigned &= "W"
            Else
                FeaturesSigned = FeaturesSigned.Replace("W", "")
            End If
        End Set
    End Property
    Public Property FeaturePretendHasLicense() As Boolean
        Get
            ' Same letter-flag scheme as FeatureWeb, using "U".
            Return FeaturesSigned.Contains("U")
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not FeaturesSigned.Contains("U") Then FeaturesSigned &= "U"
            Else
                FeaturesSigned = FeaturesSigned.Replace("U", "")
            End If
        End Set
    End Property
    Public Property FeatureLicense() As Boolean
        Get
            ' Same scheme, using "L".
            Return FeaturesSigned.Contains("L")
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not FeaturesSigned.Contains("L") Then FeaturesSigned &= "L"
            Else
                FeaturesSigned = FeaturesSigned.Replace("L", "")
            End If
        End Set
    End Property
    Public Property FeatureDemo() As Boolean
        Get
            ' Same scheme, using "D".
            Return FeaturesSigned.Contains("D")
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not FeaturesSigned.Contains("D") Then FeaturesSigned &= "D"
            Else
                FeaturesSigned = FeaturesSigned.Replace("D", "")
            End If
        End Set
    End Property
    Public Property FeatureBeta() As Boolean
        Get
            ' Same scheme, using "B".
            Return FeaturesSigned.Contains("B")
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not FeaturesSigned.Contains("B") Then FeaturesSigned &= "B"
            Else
                FeaturesSigned = FeaturesSigned.Replace("B", "")
            End If
        End Set
    End Property

    Friend Function HasUnlicensedFeatures() As Boolean
        Dim has As Boolean
        ' has starts as False, so the result is True only when the W flag is set and
        ' UserAccess.WebEnable is False.
        has = has Or (FeatureWeb And Not myDB.UserAccess.WebEnable)
        Return has
    End Function

    Protected Sub RevokeUnlicensedFeatures()
        ' Assigning FeatureWeb already re-signs through SetSignedValueT. SignDB then signs once
        ' more over the final state.
        If Not myDB.UserAccess.WebEnable Then FeatureWeb = False
        SignDB()
    End Sub

    Friend Function RequiresSignature() As Boolean
        ' Always returns True.
        Return True
    End Function

    ''' <summary>
    ''' Recomputes the digest over the same string mySignDB signs and compares it with the stored
    ''' DBSignature, reading inside a DB-layer transaction. On failure it rolls back and throws the
    ''' converted exception. On success the result is set before the commit.
    ''' </summary>
    Public Function CheckSignature() As Boolean
        myDB.TransactionDbLayerOnlyBegin(True)
        Try
            Dim s As String = GetSignatureString()
            ' The digest arguments must match those in mySignDB, otherwise every database would
            ' fail the check.
            Dim check As Integer = elvobex.manager.License.LicensingHelper.GetStringDigest(s, 31, 1)
            Dim sig As Integer = Signature
            CheckSignature = (sig = check)
        Catch ex As Exception
            myDB.TransactionDbLayerOnlyRollback(True)
            Throw myDB.ConvertException("CheckSignature", ex, Nothing)
        End Try
        myDB.TransactionDbLayerOnlyCommit(True)

    End Function

    ''' <summary>
    ''' Field order and the ":" separators decide the digest, so changing either invalidates every
    ''' stored signature. For example, ID "P1", Title "T", Author "A", empty Password and features
    ''' "W" give "P1:T:A::W".
    ''' </summary>
    Protected Function GetSignatureString() As String
        Return myDB.GetProjectID & ":" & Title & ":" & Author & ":" _
            & Password & ":" & FeaturesSigned
    End Function

    Protected Sub mySignDB()
        ' Opens no transaction of its own. Callers such as SignDB and SetSignedValueT wrap it, and
        ' it does nothing when the info table is not writable.
        If Not myDB.InfoTableWritable() Then Exit Sub
        Dim s As String = GetSignatureString()
        Signature = elvobex.manager.License.LicensingHelper.GetStringDigest(s, 31, 1)

    End Sub

    Public Sub SignDB()
        ' Returns quietly without signing when the info table is not writable.
        If Not myDB.InfoTableWritable() Then Exit Sub
        myDB.TransactionDbLayerOnlyBegin(True)
        Try
            mySignDB()
        Catch ex As Exception
            myDB.TransactionDbLayerOnlyRollback(True)
            Throw myDB.ConvertException("SignDB", ex, Nothing)
        End Try
        myDB.TransactionDbLayerOnlyCommit(True)
    End Sub

    Protected Sub SetSignedValueT(ByVal key As String, ByVal value As String)
        ' The value write and the re-sign share one transaction, so both commit or both roll back.
        ' If the table is not writable, the value is not stored at all and no error is raised.
        If Not myDB.InfoTableWritable() Then Exit Sub
        myDB.TransactionDbLayerOnlyBegin(True)
        Try
            Me.SetValueT(key, value)
            mySignDB()
        Catch ex As Exception
            myDB.TransactionDbLayerOnlyRollback(True)
            Throw myDB.ConvertException("SetSignedValueT", ex, Nothing)
        End Try
        myDB.TransactionDbLayerOnlyCommit(True)
    End Sub

    Protected Sub ReadListProperty(ByVal prop As String, ByVal list As List(Of String))
        ' The list is cleared first, so an empty prop or no matching rows leaves it empty.
        list.Clear()
        If (prop = "") Then Exit Sub
        Dim count As Integer
        Dim element As String
        Dim length As Integer
        Dim index As Integer
        Dim value As String
        Dim data As System.Array
        Dim rs As ADODB.Recordset = myDB.CreateGenericRS(False, True, True, False)

        With rs
        ' Matches every Parameter that starts with prop, with quotes in prop doubled. The values
        ' come from Wert2.
        .let_Source(myDB.StructureSQL("SELECT Parameter, Wert2 FROM Information" & myDB.SqlTableHints(CursorType.ReadOnly) & "WHERE Parameter LIKE '" & prop.Replace("'", "''") & "%';"))
        .Open()
        If .BOF And .EOF Then
            .Close()
            Exit Sub
        End If
        ' GetRows returns a 2-D array indexed by (field, row). Field 0 is Parameter and field 1 is
        ' Wert2.
        data = .GetRows()
        .Close()
        End With
        rs = Nothing

        System.GC.Collect()
        ' The row count sizes the array, so the numeric suffixes are expected to run from 0 to
        ' count-1. A suffix equal to or above the row count falls outside the array.
        length = data.GetLength(1)
        Dim values() As String = New String(length - 1) {}
        For index = data.GetLowerBound(1) To data.GetUpperBound(1)
            element = CStr2(data(0, index))
            If (element <> "") Then
                ' The suffix after prop is the list position. With prop "Path", the key "Path2"
                ' gives index 2, and a non-numeric suffix makes CInt throw.
                count = CInt(element.Substring(prop.Length))
            End If
            value = CStr2(data(1, index))
            values(count) = value
        Next
        ' Inserting at 0 into the cleared list makes the array the list's whole contents, in
        ' suffix order.
        list.InsertRange(0, values)

    End Sub

    'Returns the index of the inserted/existing item
    'or -1 if adding failed.
    Protected Function PutListProperty(ByVal prop As String, ByVal list As List(Of String), ByVal value As String) As Integer
        ' The cached list is checked first. Only on a miss is it reloaded from the database, in
        ' case another writer has already added the value.
        Dim index As Integer = list.IndexOf(value)
        If (index >= 0) Then Return index
        ReadListProperty(prop, list)
        index = list.IndexOf(value)
        If (index >= 0) Then Return index

        ' A read-only database yields -1 without attempting a write.
        If (myDB.Access.ReadOnly) Then Return -1
        'Insert all path members:
        Dim key As String = prop & CStr(list.Count)
        ' The new key is prop followed by the current count. A list of 3 entries writes "Path3",
        ' the next position under ReadListProperty's numbering.
        Dim rs As ADODB.Recordset = myDB.CreateGenericRS(True, False, True, False)
        With rs
        .let_Source(myDB.StructureSQL("SELECT * FROM Information" & myDB.SqlTableHints(CursorType.Edit) & "WHERE Parameter='" & key.Replace("'", "''") & "';"))
        .Open()
        ' A new row is added only when no row with that key exists. If the key already exists with
        ' a different value, the function returns -1.
        If (.BOF And .EOF) Then
            .AddNew()
            .Fields("Parameter").Value = key
            .Fields("Wert2").Value = value
            .Update()

            ' workaround for multiple index problem in deletes
            If .RecordCount > 1 Then
                Try
                    ' If more than one row is visible after the insert, the current row is
                    ' deleted, any error from that delete is ignored, and the function still
                    ' returns -1.
                    .Delete(AffectEnum.adAffectCurrent)
                Catch ex As Exception

                End Try
            Else
                .Close()
                rs = Nothing
                System.GC.Collect()
                ' The list is kept in step with the database, so the returned index equals the new
                ' row's suffix.
                list.Add(value)
                Return (list.Count - 1)
            End If
        End If
        .Close()
        End With
        rs = Nothing
        System.GC.Collect()
        Return -1
    End Function


    Protected Function GetValueN(ByRef WertName As String) As Object
        ' The N accessors read and write Wert3, the T accessors Wert1, and the M accessors Wert2,
        ' all keyed by Parameter.
        Return ExtractValue((False), "Parameter", WertName, "Wert3")
    End Function
    Protected Sub SetValueN(ByVal WertName As String, ByVal Wert As Object)
        InsertValue((False), "Parameter", WertName, "Wert3", (Wert))
    End Sub
    Protected Function GetValueT(ByRef WertName As String) As Object
        Return ExtractValue((False), "Parameter", WertName, "Wert1")
    End Function
    Protected Sub SetValueT(ByVal WertName As String, ByVal Wert As Object)
        ' DBStr turns "" into " " before storing, and ExtractValue maps " " back to "", so an
        ' empty string round-trips as "".
        InsertValue((False), "Parameter", WertName, "Wert1", DBStr(Wert))
    End Sub
    Protected Function GetValueM(ByRef WertName As String) As Object
        Return ExtractValue((False), "Parameter", WertName, "Wert2")
    End Function
    Protected Sub SetValueM(ByVal WertName As String, ByVal Wert As Object)
        InsertValue((False), "Parameter", WertName, "Wert2", DBStr(Wert))
    End Sub

    Public Function GetLocalValueT(ByRef Key As String) As Object
        ' The same helpers aimed at LocalInfo, keyed by VKey and using the StringValue column.
        Return ExtractValue((True), "VKey", Key, "StringValue")
    End Function

    Protected Sub SetLocalValueT(ByRef Key As String, ByRef Value As Object)
        InsertValue((True), "VKey", Key, "StringValue", DBStr(Value))
    End Sub

    Protected Function GetInfoSql(ByVal bLocal As Object, ByVal KeyColumnName As Object, ByVal key As Object) As String
        Dim sql, tableName As String
        tableName = TableNameInfo
        If (CBool(bLocal)) Then tableName = TableNameLocalInfo
        ' Only the key is quote-escaped; for example, it's becomes it''s. KeyColumnName is
        ' inserted as is, so it must be one of the column names used in this class.
        sql = String.Format("SELECT * FROM {0}" & myDB.SqlTableHints(CursorType.ReadOnly) & "WHERE {1} = '{2}'", tableName, KeyColumnName, CStr(key).Replace("'", "''"))
        If CBool(bLocal) Then
            sql = sql.Replace(TableNameInfo, TableNameLocalInfo)
        End If
        Return myDB.StructureSQL(sql)
    End Function

    ''' <summary>
    ''' Returns DBNull for a missing row, a NULL column, or any exception raised while reading.
    ''' Otherwise it returns the raw field value, with a single " " mapped back to "".
    ''' </summary>
    Protected Function ExtractValue(ByRef bLocal As Boolean, ByRef KeyColumnName As String, ByRef Key As String, ByRef ColumnName As String _
        ) As Object

        Dim ex As Exception
        Dim rs As ADODB.Recordset
        Dim sql As String
        sql = GetInfoSql(bLocal, KeyColumnName, Key)
        rs = myDB.CreateGenericRS(False, True, True, False)

        Try
            rs.LockType = ADODB.LockTypeEnum.adLockReadOnly
            rs.Open(sql)

            ' Check to ensure the record exists
            If rs.BOF And rs.EOF Then Return System.DBNull.Value
            rs.MoveFirst()
            Dim o As Object
            o = rs.Fields(ColumnName).Value
            If (IsDBNull(o)) Then Return System.DBNull.Value

            ' Equals only matches a string " ", so numeric values pass through unchanged.
            If (o.Equals(" ")) Then
                o = ""
            End If
            Return o
        Catch s As Exception
            ex = s
            Return System.DBNull.Value
        Finally
            ' Finally runs even after the early Returns, so the recordset is closed on every path.
            rs.Close()
            rs = Nothing
            System.GC.Collect()
        End Try

    End Function

    Protected Sub InsertValue(ByRef bLocal As Boolean, ByRef KeyColumnName As String, ByRef Key As String, ByRef ColumnName As String, ByRef Value As Object)
        ' On a server connection with no active structure (-1), the write is skipped without an
        ' error.
        If (myDB.IsServerConnection AndAlso myDB.SqlServerConnection.ActiveStructureId = -1) Then Exit Sub
        Dim rs As ADODB.Recordset
        Dim sql As String
        Dim iLen As Integer
        rs = myDB.CreateGenericRS(True, False, True, False)
        sql = GetInfoSql(bLocal, KeyColumnName, Key)

        Try
            ' Perform disconnected batch update
            rs.Open(sql)

            Dim i As Integer
            Dim count As Integer
            ' Duplicate rows for one key are collapsed. With 3 rows, rows 1 and 2 are deleted,
            ' MoveNext lands on row 3, and row 3 receives the value. With exactly 1 row, that row
            ' is updated in place.
            count = rs.RecordCount()

            If (count > 0) Then
                rs.MoveFirst()
            End If

            If (count > 1) Then
                For i = 1 To count - 1
                    rs.Delete(AffectEnum.adAffectCurrent)
                    rs.MoveNext()
                Next
            ElseIf (count = 0) Then
                ' A new row is added only for a non-DBNull value.
                If Not IsDBNull(Value) Then
                    rs.AddNew()
                    'key-value:
                    rs.Fields(KeyColumnName).Value = Key

                    ' Fill structure ID if applicable
                    If (myDB.IsServerConnection) Then
                        ' New rows on a server connection are tagged with the active structure ID.
                        rs.Fields("StructureID").Value = myDB.GetActiveStructureId()
                    End If
                End If
            End If

            'avoid errors and loss of data
            If (TypeOf (Value) Is String) Then
                ' Over-long strings are cut to the column's DefinedSize after a warning box. A
                ' 300-character value in a 255-character column stores its first 255 characters.
                iLen = rs.Fields(ColumnName).DefinedSize
                If (Len(Value) > iLen) Then
                    MsgBox2(myDB.AppWindow, languages.Languages.GetString(499, Len(Value), iLen), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, languages.Languages.GetString(500))
                    Value = Left(CStr(Value), iLen)
                End If
            End If

            'we can not use a reference to an abstract type here:
            'the compiler would use the datatype of the reference to
            'determine the method. Unfortunately rs.Fields(Wertname).Value
            'is always casted to a general database object which is always
            'treated as String

            rs.Fields(ColumnName).Value = Value
            rs.Update()

        Catch s As Exception
            Try
                ' Any pending edit or AddNew is cancelled before the original exception is
                ' rethrown, and errors during that cancel are ignored.
                If (rs.Status <> 0) Then rs.CancelUpdate()
            Catch t As Exception
            End Try
            Throw
        Finally
            rs.Close()
            rs = Nothing
            System.GC.Collect()
        End Try

    End Sub

    Protected Function DBStr(ByRef str_Renamed As Object) As Object
        ' Only an empty string changes, becoming " ". DBNull and other values are returned as
        ' given, and an error during the comparison also jumps to returning the input unchanged.
        On Error GoTo Out
        If Not IsDBNull(str_Renamed) Then
            If str_Renamed = "" Then
                Return (" ")
            End If
        End If
Out:
        Return (str_Renamed)
    End Function
    ''' <summary>
    ''' Copies every Information row from sourceDb into targetDb as new rows, except DBRoot,
    ''' DBVersion, MinViewerVersion and SqlProjectFolder. Rows already in the target are not checked
    ''' or replaced.
    ''' </summary>
    Public Shared Sub CopyInfoTable(ByVal sourceDb As DbMain, ByVal targetDb As DbMain)
        Dim rsIn, rsOut As ADODB.Recordset
        rsIn = sourceDb.CreateGenericRS(False, True, True, False)
        rsOut = targetDb.CreateGenericRS(True, True, True, False)
        Dim sql As String
        Dim structId As Integer

        sql = "SELECT * FROM Information "
        ' structId stays 0 when the target is not a server connection, and then StructureID is
        ' left unset on the copied rows.
        If (targetDb.IsServerConnection()) Then structId = targetDb.SqlServerConnection.ActiveStructureId
        rsIn.Open(sourceDb.StructureSQL(sql & sourceDb.SqlTableHints(CursorType.ReadOnly)))
        rsOut.Open(targetDb.StructureSQL(sql & targetDb.SqlTableHints(CursorType.Edit)))
        rsIn.MoveFirst()
        'very basic properties are skipped
        Dim lname As String
        While Not rsIn.EOF
            lname = CStr(rsIn.Fields("Parameter").Value)
            ' String.Compare is case-sensitive here, so only the exact spellings are skipped.
            If (String.Compare(lname, "DBRoot") <> 0 AndAlso _
                    String.Compare(lname, "DBVersion") <> 0 AndAlso _
                    String.Compare(lname, "MinViewerVersion") <> 0 AndAlso _
                    String.Compare(lname, "SqlProjectFolder") <> 0 _
                ) Then

                rsOut.AddNew()
                rsOut.Fields("Parameter").Value = lname
                rsOut.Fields("Wert1").Value = rsIn.Fields("Wert1").Value
                rsOut.Fields("Wert2").Value = rsIn.Fields("Wert2").Value
                rsOut.Fields("Wert3").Value = rsIn.Fields("Wert3").Value
                If (structId <> 0) Then
                    rsOut.Fields("StructureID").Value = structId
                End If
                rsOut.Update()
            End If
            rsIn.MoveNext()
        End While
        rsIn.Close()
        rsIn = Nothing
        rsOut.Close()
        rsOut = Nothing
    End Sub

    Public Sub New(ByVal new_DB As DbMain)
        ' Only stores the database. Every accessor above depends on it being a live DbMain.
        myDB = new_DB
    End Sub

End Class
End Namespace
