' Wraps one Jet database file opened through ADODB and JRO, keeping document-wide settings as
' keyed rows of the Information table and per-copy settings in LocalInfo, both reached through
' ExtractValue and InsertValue via the typed GetValue/SetValue helpers. Text display attributes
' are cached in fields by ResyncAttributes, and the property setters write them straight back to
' the Parameter rows. ConvertDatabase drives a file conversion. It checks that the file is
' writable and can be opened exclusively, copies it to the temp folder, and reopens the copy as a
' design master. It then hands the copy to a converter chosen by the stored version, compacts it
' and moves it to a .nf4 path. Connection and ConnectionOpen are state shared by every recordset
' helper, so OpenConnection must have succeeded before any value is read or written, and
' CloseConnection resets both.
Imports System.Runtime.InteropServices
Imports elvobex.[lib].ex
Imports elvobex.[lib]
Imports elvobex.manager.masterdb
Imports elvobex.manager.languages
Imports JRO
Imports ADODB


Public Class DbMain

    ''' <summary>
    ''' Set by ConvertDatabase to a label for the detected source version (V11, V12, V20, V25, V30,
    ''' V301 or V4Beta) just before the matching converter is called with Me.
    ''' </summary>
    Friend VersionTag As String
    Friend Privileged As Boolean ' Nutzer kann Autortools aufrufen, Inhalt editieren
    Friend ReadOnlyAccess As Boolean  ' File ist durch Eigenschaften oder File Rechte nur lesbar
    Friend ReadOnlyMedium As Boolean ' CD-ROM, Netzwerk
    Friend Replicable As Boolean ' Datenbankeigenschaft
	''' <summary>
	''' Path used in the connection string. ConvertDatabase points it at the temp copy during
	''' conversion and at the new .nf4 path at the end, and CloseDB clears it.
	''' </summary>
	Friend DBFile As String

    Friend ProgressUI As IProgressUI
    ''' <summary>
    ''' Parent database. Nothing marks the root, which GetMasterDB returns, and CloseDB closes this
    ''' chain upward.
    ''' </summary>
    Friend MasterDB As DbMain
    Friend MustUseUpdateStructure As Boolean
    Protected iRecursionCount As Short
    ''' <summary>
    ''' OpenConnection suppresses its failure message box when this object is itself the clipboard
    ''' database.
    ''' </summary>
    Protected Clipboard_ClipDB As DbMain ' Pointer auf DB, die die Struktur für die Clipboard Dateien enthält

    '
    ' Objekteigenschaften
    '================================================================================================================================================
    '

    Protected Progress As String

    ''' <summary>
    ''' Colors are OLE color integers, as the ToOle default for the background shows.
    ''' </summary>
    Protected myTxtColor, myTxtBkColor As Integer
    Protected myTxtFontSize As Single
    Protected myTxtFontFamily As String
    Protected myWindow As System.Windows.Forms.Form

    ' Eigene Dokument Attribute
    ' Lädt Default Werte aus Set
    Friend Function ResyncAttributes()

        ' Values come from the Wert1 or Wert3 column of the Parameter table. An empty family falls
        ' back to MS Sans Serif.
        myTxtFontFamily = CStr2(GetValueT("txtFontFamily"))
        If myTxtFontFamily = "" Then myTxtFontFamily = "MS Sans Serif"

        ' Val parses the leading number of the stored text, so "10.5" gives 10.5, while a missing
        ' or non-numeric value gives 0 and then the 8 point default.
        myTxtFontSize = CType(Val(CStr2(GetValueT("txtFontSize"))), Single)
        If myTxtFontSize = 0 Then myTxtFontSize = 8

        ' The text color has no fallback. A background of 0 is treated as unset and becomes white,
        ' so a stored 0 cannot be told apart from a missing row.
        myTxtColor = CInt2(GetValueN("txtColor"))
        myTxtBkColor = CInt2(GetValueN("txtBkColor"))
        If myTxtBkColor = 0 Then myTxtBkColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)
    End Function

    Friend Property TxtFontFamily() As String
        Get
            Return myTxtFontFamily
        End Get
        Set(ByVal Value As String)
            ' The cache field is updated first, so the getter returns the new value even though
            ' InsertValue swallows write errors.
            myTxtFontFamily = Value
            SetValueT("txtFontFamily", Value)
        End Set
    End Property

    Friend Property TxtFontSize() As Single
        Get
            Return myTxtFontSize
        End Get
        Set(ByVal Value As Single)
            myTxtFontSize = Value
            SetValueT("txtFontSize", CStr(Value))
        End Set
    End Property

    Friend Property TxtColor() As Integer
        Get
            Return myTxtColor
        End Get
        Set(ByVal Value As Integer)
            myTxtColor = Value
            SetValueN("txtColor", Value)
        End Set
    End Property

    Friend Property TxtBkColor() As Integer
        Get
            Return myTxtBkColor
        End Get
        Set(ByVal Value As Integer)
            myTxtBkColor = Value
            SetValueN("txtBkColor", Value)
        End Set
    End Property

    Friend Property Titel() As String
        Get
            Dim v As Object
            Dim s As String

            v = GetValueT("DBTitel")
            If IsDBNull(v) Then
                ' Without a DBTitel row the title is the file's base name, e.g. "book" for
                ' "C:\docs\book.nom". A stored empty title comes back as "" through ExtractValue
                ' and is not replaced.
                s = fso.GetBaseName(DBFile)
            Else
                s = Trim(CStr(v))
            End If

            Return s
        End Get
		Set(ByVal Value As String)
            SetValueT("DBTitel", Value)
        End Set
    End Property

    Friend Property Autor() As String
        Get
            Dim v As Object
            Dim s As String

            v = GetValueT("DBAuthor")
            ' A missing DBAuthor row gives an empty author rather than DBNull, which
            ' GetSignatureString relies on when it calls CStr.
            If IsDBNull(v) Then
                s = ""
            Else
                s = Trim(CStr(v))
            End If

            Return s
        End Get
        Set(ByVal Value As String)
            SetValueT("DBAuthor", Value)
        End Set
    End Property

    ' CSS für Prop von Package übernommen
    Public Property CSS() As String
        Get
            Dim s As Object

            s = GetValueM("CSS")

            ' Returns Nothing only when no CSS row exists. An empty stylesheet is stored as " " by
            ' DBStr and read back as "".
            If IsDBNull(s) Then
                Return Nothing
            Else
                Return CStr(s)
            End If
        End Get
        Set(ByVal cssDoc As String)
            SetValueM("CSS", cssDoc)
        End Set
    End Property

    ' Hilfsproperty für Objekte, die es noch in verschiedenen Größen gibt (Text und Tabellen)
    Public Property TxParagraphSpacing() As Double
        Get
            Dim txtParaDistance As Object

            ' Stored in the Wert3 column in tenths. Setting 1.25 stores CInt(12.5) = 12 (rounding
            ' to even) and reads back as 1.2, and a missing row reads as 0.
            txtParaDistance = GetValueN("txtParaDistance")
            If IsDBNull(txtParaDistance) Then
                Return 0
            Else
                Return CDbl(txtParaDistance) / 10
            End If
        End Get
        Set(ByVal val As Double)
            SetValueN("txtParaDistance", CInt(val * 10))
        End Set
    End Property

    '================================================================================================================================================
	'================================================================================================================================================
	'
	' Parameter- und Informationstabellen
	'
    Friend Function GetValueN(ByRef WertName As String) As Object
        ' The suffixes select the value column of a Parameter row: N uses Wert3, M uses Wert2, T
        ' uses Wert1. N values bypass DBStr, so they are stored unchanged.
        GetValueN = ExtractValue(False, "Parameter", WertName, "Wert3")
    End Function

    Friend Sub SetValueN(ByRef WertName As String, ByRef Wert As Object)
        InsertValue(False, "Parameter", WertName, "Wert3", Wert)
    End Sub

    Function GetValueM(ByRef WertName As String) As Object
        GetValueM = ExtractValue(False, "Parameter", WertName, "Wert2")
    End Function

    Sub SetValueM(ByVal WertName As String, ByVal Wert As Object)
        InsertValue(False, "Parameter", WertName, "Wert2", DBStr(Wert))
    End Sub

    Friend Function GetValueT(ByRef WertName As String) As Object
        GetValueT = ExtractValue(False, "Parameter", WertName, "Wert1")
    End Function

    Friend Sub SetValueT(ByRef WertName As String, ByRef Wert As Object)
        InsertValue(False, "Parameter", WertName, "Wert1", DBStr(Wert))
    End Sub

    Friend Function GetLocalValueT(ByRef Key As String) As Object
        ' Same mechanism against LocalInfo, keyed by VKey with the value in StringValue.
        GetLocalValueT = ExtractValue(True, "VKey", Key, "StringValue")
    End Function

    Friend Sub SetLocalValueT(ByRef Key As String, ByRef Value As Object)
        InsertValue(True, "VKey", Key, "StringValue", DBStr(Value))
    End Sub


    '
    ' Information Parameter
    '================================================================================================================================================
    '
    Private myInfoRS, myLocalInfoRS As ADODB.Recordset

    ''' <summary>
    ''' Any recordset from an earlier call is closed and dropped first, so each call opens a fresh
    ''' pessimistic keyset recordset over Information. A recordset handed out earlier must not be
    ''' used after the next call.
    ''' </summary>
    Friend Function GetInfoRS() As ADODB.Recordset

        ' Wenn noch ein RS da ist, freigeben, um opening twice Fehler zu vermeiden.
        ' Wenn dabei was schief geht (z.B. abgelauf) Fehler ignorieren
        ' Passiert vor allem bei Unterdatenbanken
        If Not (myInfoRS Is Nothing) Then
            ' State is a bit mask, and the And tests only its open bit.
            If myInfoRS.State And ADODB.ObjectStateEnum.adStateOpen Then
                myInfoRS.Close()
            End If
            myInfoRS = Nothing
        End If

        If myInfoRS Is Nothing Then
            myInfoRS = CreateGenericRS()
            myInfoRS.Source = "SELECT * FROM Information"
            myInfoRS.OPEN()
        Else
            Try
                myInfoRS.Requery()
            Catch ex As Exception
            End Try
        End If
        GetInfoRS = myInfoRS
    End Function

    ''' <summary>
    ''' Same close-and-reopen pattern for LocalInfo, except that here State is compared for equality
    ''' with the open state.
    ''' </summary>
    Friend Function GetLocalInfoRS() As ADODB.Recordset
        ' Wenn noch ein RS da ist, freigeben, um opening twice Fehler zu vermeiden
        If Not (myLocalInfoRS Is Nothing) Then
            If myLocalInfoRS.State = ADODB.ObjectStateEnum.adStateOpen Then
                myLocalInfoRS.Close()
            End If
            myLocalInfoRS = Nothing
        End If


        If myLocalInfoRS Is Nothing Then
            myLocalInfoRS = CreateGenericRS()
            myLocalInfoRS.Source = "SELECT * FROM LocalInfo"
            myLocalInfoRS.OPEN()
        Else
            myLocalInfoRS.Requery()
        End If
        GetLocalInfoRS = myLocalInfoRS
    End Function

    Protected Function ExtractValue(ByRef bLocal As Boolean, ByRef KeyColumnName As String, ByRef Key As String, ByRef ColumnName As String) As Object
        ' Holt einen Wert aus dem Info RS
        Dim rs As ADODB.Recordset

        On Error GoTo Error4

        If bLocal Then
            rs = GetLocalInfoRS()
        Else
            rs = GetInfoRS()
        End If

        ExtractValue = System.DBNull.Value

        On Error GoTo Error4
        ' The key is put between single quotes in the filter text. EOF and BOF both true means the
        ' filter matched nothing.
        rs.Filter = KeyColumnName & " = '" & Key & "'"
        If rs.EOF And rs.BOF Then
            Return System.DBNull.Value
        End If

        rs.MoveFirst()
        ExtractValue = rs.Fields(ColumnName).Value
        ' Reverses DBStr: a stored single space is returned as an empty string. A DBNull value is
        ' not equal to " " and passes through.
        If ExtractValue.Equals(" ") Then ExtractValue = ""

        Exit Function
Error4:
    End Function

    ''' <summary>
    ''' Writes a value for one key. If no row matches and the value is DBNull, nothing is written.
    ''' Otherwise a missing row is added with its key set. An existing row receives DBNull as a
    ''' plain null value.
    ''' </summary>
    Protected Sub InsertValue(ByRef bLocal As Boolean, ByRef KeyColumnName As String, ByRef Key As String, ByRef ColumnName As String, ByRef Value As Object)
        ' Hilfsroutine zum Schreiben EINES Wertes in die Info
        ' Nicht geeignet für Informationen, die durch _eine Column jeder Row selbst charakterisiert werden wie Trigger, PageAttr, RecAttr etc pp
        Dim rs As ADODB.Recordset
        Dim length As Integer
        Dim bStatusVerloren As Boolean

        If bLocal Then
            rs = GetLocalInfoRS()
        Else
            rs = GetInfoRS()
        End If

        On Error GoTo Error1

        rs.Filter = KeyColumnName & " = '" & Key & "'"
        If rs.RecordCount = 0 Then
            If IsDBNull(Value) Then
                Exit Sub
            Else
                rs.AddNew()
                rs.Fields(KeyColumnName).Value = Key
            End If
        End If
        ' While the filter matches more than one row, the current row is deleted and the cursor
        ' moves on.
        Do While rs.RecordCount > 1
            rs.Delete(ADODB.AffectEnum.adAffectCurrent)
            rs.MoveNext()
        Loop

        ' A string longer than the column's DefinedSize triggers a warning with both lengths and
        ' is cut to fit, e.g. 300 characters into a 255 character column keeps the first 255.
        If TypeName(Value) = "String" Then
            length = rs.Fields(ColumnName).DefinedSize
            If Len(Value) > length Then
                AppServices.MsgBox2(myWindow, GetString(499, Len(Value), length), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, GetString(500))
                Value = Left(Value, length)
            End If
        End If

        rs.Fields(ColumnName).Value = Value
        rs.Update()
        Exit Sub
' Resume leaves the handler. Then, with errors ignored, a pending edit is cancelled only while the
' record status is still adRecOK. The failure is not reported to the caller.
Error1:
        Resume Error1Cleanup
Error1Cleanup:
        On Error Resume Next
        bStatusVerloren = Not (rs.Status = ADODB.RecordStatusEnum.adRecOK)
        If Not bStatusVerloren Then rs.CancelUpdate()
        Exit Sub
    End Sub

    ''' <summary>
    ''' DBNull and non-empty values pass through unchanged. If the comparison with "" raises an
    ''' error, control jumps to ret and the input is returned as given.
    ''' </summary>
    Protected Function DBStr(ByRef str As Object) As Object
        ' Ersetzt Leerstrings in Parameterwerten mit " ", um angenomme 'S' values zu ermöglichen
        ' Wird entfernt, wenn JET fixed value semantics mit IMEX bekommt

        On Error GoTo ret
        If Not (IsDBNull(str)) Then
            If str = "" Then
                Return " "
            End If
        End If
ret:
        Return str
    End Function

    '
    ' Sonstige Eigenschaften
    '================================================================================================================================================
    '
    ' ID der Datenbankkopie (Guid)
    '
    '================================================================================================================================================
    '
    Friend ReadOnly Property LicenseID() As String
        Get
            Dim sLicenseID As String
            ' An empty or missing LicenseID falls back to ReplicaGroupID. This is the case after
            ' MarkiereAlsHerausgeber, which clears LicenseID.
            sLicenseID = CStr2(GetValueT("LicenseID"))
            If Len(sLicenseID) = 0 Then
                Return ReplicaGroupID
            Else
                Return sLicenseID
            End If
        End Get
    End Property

	Friend Sub CreateID()
		' Replaces any earlier LicenseID with a new Guid, so LicenseID stops falling back to the
		' replica group.
		SetValueT("LicenseID", System.Guid.NewGuid())
    End Sub

    '
    ' SetImage
    '================================================================================================================================================
    '
    Friend Sub SetImage(ByRef strImagePath As String)
        ' Wird von Conversion für die Bilder aus dem Doc aufgerufen
        ' Doc muß geöffnet sein
        Dim edited_rs As ADODB.Recordset
        Dim bytFileBytes() As Byte
        Dim iFreefile As Short

        ' A private recordset is used and closed here, so the shared Information recordset is not
        ' involved.
        edited_rs = CreateGenericRS()

        On Error GoTo End_tag
        With edited_rs
            .Open("SELECT * FROM Information")
            ' Finds the DBSplashScreen row or adds one. With an empty path, Update still runs, so
            ' the row exists without new image data.
            .Filter = "[Parameter] = " & "'DBSplashScreen'"
            If (.BOF Or .EOF) Then
                .AddNew()
                .Fields("Parameter").Value = "DBSplashScreen"
            End If

            ' Neues Bild einlesen
            If Not (strImagePath = "") Then
                iFreefile = FileSystem.FreeFile()
                FileOpen(iFreefile, strImagePath, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
                ' The byte array is sized to the file length, so a zero-length file gives
                ' ReDim(-1), an empty array.
                ReDim bytFileBytes(CInt(FileLen(strImagePath)) - 1)
                FileGet(iFreefile, bytFileBytes)
                FileClose(iFreefile)
                .Fields("Binary").AppendChunk(bytFileBytes)
            End If
            .Update()
        End With

' Reached on both success and error. The filter is reset, any pending edit is cancelled and the
' recordset is closed. Errors are not reported to the caller.
End_tag:
        edited_rs.Filter = ADODB.FilterGroupEnum.adFilterNone
        If edited_rs.State = ADODB.ObjectStateEnum.adStateOpen Then
            If edited_rs.EditMode <> ADODB.EditModeEnum.adEditNone Then edited_rs.CancelUpdate()
            edited_rs.Close()
        End If
    End Sub

    '
    ' Signatur
    '================================================================================================================================================
    '
    ' Signatur Berechnung nur für V4 / Hoffentlich V3 #Hack
    Protected Function GetSignatureString() As String
        ' Builds "LICENSEID:TITLE:AUTHOR:REPLICAGROUP:" followed by the password as stored. Every
        ' part except the password is trimmed and upper-cased, e.g. license "ab", title "Demo", no
        ' author, group "{x}" and no password give "AB:DEMO::{X}:". The title is read raw, so a
        ' missing title stays empty instead of becoming the file name.
        Dim strSignature As String
        Dim o As Object

        strSignature = UCase(Trim(LicenseID))

        o = GetValueT("DBTitel")
        If IsDBNull(o) Then o = ""
        strSignature = strSignature & ":" & UCase(Trim(CStr(o)))

        o = Me.Autor
        strSignature = strSignature & ":" & UCase(Trim(CStr(o)))

        strSignature = strSignature & ":" & UCase(Trim(ReplicaGroupID))

        strSignature = strSignature & ":"
        o = GetValueT("Password")
        If Not (IsDBNull(o)) Then
            strSignature = strSignature & o
        End If
        Return strSignature
    End Function

    '
    ' Create, Open und Close von ADODB.connections
    '================================================================================================================================================
    '
    Private ConvErrNo As Integer
    Private ConvErrDesc As String

    Friend Connection As ADODB.Connection
    ' Connection und ConnectionOpen werden im Moment noch direkt aufgerufen
    Friend ConnectionOpen As Boolean

    ''' <summary>
    ''' If a connection is already marked open, a warning is shown and a new Connection object still
    ''' replaces the reference. On failure it returns False and leaves ConnectionOpen as it was.
    ''' </summary>
    Protected Function OpenConnection(Optional ByRef Mode As ADODB.ConnectModeEnum = ADODB.ConnectModeEnum.adModeReadWrite) As Boolean
        ' Versucht eine Datenbank mit dem Modus Mode zu öffnen

        If ConnectionOpen Then AppServices.MsgBox2(myWindow, GetString(433, DBFile))

        Try
            ' Gesetzt wird Standard Jet-40-OLEDB Datenbank mit Passwort Feature
            Connection = New ADODB.Connection

            With Connection
                .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" _
                                  & "Jet OLEDB:Database Password=YOUR_DB_PASSWORD;" _
                                  & "Data Source=" & DBFile & ";"
                .CursorLocation = ADODB.CursorLocationEnum.adUseServer
                .Mode = Mode
                .Properties("Jet OLEDB:Database Locking Mode").Value = 1
                .Properties("Jet OLEDB:Global Bulk Transactions").Value = 2
                .OPEN()
                ' The ByRef Mode argument receives the mode the provider actually granted.
                Mode = .Mode

                ' Nachdem Datenbank geöffnet ist, wieder default für lock retry benutzen
                .Properties("Jet OLEDB:Lock Retry").Value = 0
                .Properties("Jet OLEDB:Lock Delay").Value = 0
                .Properties("Jet OLEDB:Flush Transaction Timeout").Value = 0
                .Properties("Jet OLEDB:Shared Async Delay").Value = 0

                ' Erzwingen flush to disk für update, update in recordset und end
                .Properties("Jet OLEDB:Implicit Commit Sync").Value = True

                ' immediate flush bei update, aber ohne delete und add new
                .Properties("Jet OLEDB:Transaction Commit Mode").Value = 1
            End With

            OpenConnection = True
            ConnectionOpen = True
        Catch ex As Exception
            OpenConnection = False

            ' The message shows the VB error number and description of the failure.
            If Not Clipboard_ClipDB Is Me Then AppServices.MsgBox2(myWindow, GetString(798, Err.Number & " - " & Err.Description), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, GetString(799))
        End Try
    End Function

    ''' <summary>
    ''' Reads GlobalDbid from the MSysRepInfo system table. If that table is empty, it asks a JRO
    ''' Replica on the same connection string for the DesignMasterID. An error opening the table
    ''' propagates to the caller.
    ''' </summary>
    Protected Function ExtractReplicaGroupID() As String
        Dim rs As ADODB.Recordset

        rs = New ADODB.Recordset
        rs.OPEN("SELECT GlobalDbid FROM MSysRepInfo", Connection, ADODB.CursorTypeEnum.adOpenDynamic)

        Dim Repl As New Replica

        If ((Not rs.BOF) And (Not rs.EOF)) Then
            ExtractReplicaGroupID = rs.Fields("GlobalDbid").Value
        Else
            Repl.ActiveConnection = Connection.ConnectionString
            ExtractReplicaGroupID = Repl.DesignMasterID
        End If

        rs.Close()
    End Function

    ''' <summary>
    ''' Returns the JRO replica id of this copy, read through a separate Replica object on the same
    ''' connection string.
    ''' </summary>
    Protected Function ExtractLocalReplicaID() As String
        Dim repl As New JRO.Replica

        repl.ActiveConnection = Connection.ConnectionString
        ExtractLocalReplicaID = repl.ReplicaId
    End Function

    ''' <summary>
    ''' Walks the MasterDB chain to the object whose MasterDB is Nothing. A cycle in the chain would
    ''' recurse without end.
    ''' </summary>
    Friend Function GetMasterDB() As DbMain

        ' Bestimmt Root DB

        If MasterDB Is Nothing Then
            Return Me
        End If

        Return MasterDB.GetMasterDB()

    End Function

    Friend Enum DataActionType
        DoCopy
    End Enum

    Friend ReplicaGroupID, LocalReplicaID As String

    Friend EnableTreeOps As Boolean


    '
    ' Release Management
    '================================================================================================================================================
    '

    Friend Function MarkiereAlsHerausgeber() As Boolean
        ' Flags the file as the authoring database and sets ReadOnly to -1 (Jet's True) on every
        ' row of the three tables. It then refreshes ReplicaGroupID and clears LicenseID, so
        ' LicenseID afterwards resolves to the replica group.
        SetValueT("AuthoringDB", "yes")

        Connection.Execute("UPDATE Inhaltsverzeichnis SET ReadOnly = -1;")
        Connection.Execute("UPDATE Items SET ReadOnly = -1;")
        Connection.Execute("UPDATE Nodes SET ReadOnly = -1;")
        ReplicaGroupID = ExtractReplicaGroupID()
        SetValueT("LicenseID", DBNull.Value)
    End Function

    Friend Function CloseDB()
        ' The parent chain is closed before this object's own file name and flags are reset.
        If Not (MasterDB Is Nothing) Then
            MasterDB.CloseDB()
        End If
        DBFile = ""
        Privileged = False
        Replicable = False

        CloseConnection()
    End Function

    Protected Sub CloseConnection()

        ' Acts only when ConnectionOpen is set and ignores errors. The forced collection and
        ' pending finalizers run right after the connection is dropped, before callers such as
        ' ConvertDatabase copy or move the file.
        On Error Resume Next
        If ConnectionOpen Then
            Connection.Close()
            ConnectionOpen = False
            Connection = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End If
    End Sub


    ''' <summary>
    ''' Non-replicable files are left alone. Otherwise this replica is made the design master with
    ''' errors ignored, and the connection is closed and reopened read-write. Any exclusive mode
    ''' requested earlier is not kept.
    ''' </summary>
    Protected Sub EnsureDesignMaster()
        Dim Repl As New JRO.Replica

        Repl.ActiveConnection = Connection.ConnectionString
        If Not (Repl.ReplicaType = JRO.ReplicaTypeEnum.jrRepTypeNotReplicable) Then
            On Error Resume Next
            Repl.DesignMasterID = Repl.ReplicaId
            On Error GoTo 0
            Repl = Nothing
            FinalizeObjects()
            CloseConnection()
            OpenConnection(ADODB.ConnectModeEnum.adModeReadWrite)
        End If
        Repl = Nothing
        FinalizeObjects()
    End Sub


    '
    ' Eine ganze Reihe von Service-functions, niederes Gewicht
    '================================================================================================================================================

    Friend Function CreateGenericRS() As ADODB.Recordset
        ' Returns an unopened recordset bound to the shared connection, with pessimistic locking
        ' and a keyset cursor. Callers set Source or pass SQL to Open.
        CreateGenericRS = New ADODB.Recordset
        With CreateGenericRS
            .ActiveConnection = Connection
            .LockType = ADODB.LockTypeEnum.adLockPessimistic
            .CursorType = ADODB.CursorTypeEnum.adOpenKeyset
        End With

        With CreateGenericRS
            ' Keeps the recordset usable after a transaction on the connection commits.
            .Properties("Preserve On Commit").Value = True
        End With
    End Function


    ''' <summary>
    ''' Opens the file for shared read-write access and closes it again. Any error, such as a
    ''' read-only attribute, a missing file or denied access, gives False.
    ''' </summary>
    Protected Function CheckWritable(ByVal FileName As String) As Boolean
        ' Versucht die DB zu öffnen und schließt sie gleich wieder
        ' Dabei sollte ein File access Error kommen, sonst nicht

        On Error GoTo Error1

        Dim filenum As Short
        filenum = FileSystem.FreeFile()
        FileSystem.FileOpen(filenum, FileName, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared)
        FileSystem.FileClose(filenum)
        Return True
Error1:
        Return False
    End Function

    Friend Sub CheckStructureTypeConsistency(ByRef path As String, ByRef bAttr As Boolean, ByRef bPrivileged As Boolean)
        ' Rechts, links muss konsistent sein
        ' Diese Routine bestimmt, wo es Probleme gibt, und meldet sie, weil hier noch kein Korrekturmechanismus gebaut ist.

        Dim bPrivConsistent As Boolean
        Dim bmyPrivileged, bmyAttr, bmyAttrConsistent As Boolean


        ' A path ending in ".nom", compared case-insensitively, counts as privileged.
        bmyPrivileged = (LCase(Right(path, 4)) = ".nom")

        bmyAttr = bAttr Or bmyPrivileged

        ' create consistency checks
        If bmyAttr Then
            ' The replica type is read only when attributes are claimed or the file is privileged.
            ' Otherwise bmyAttrConsistent keeps its default False.
            Dim repl As New JRO.Replica
            Dim ReplicaType As ReplicaTypeEnum

            repl.ActiveConnection = Connection.ConnectionString
            On Error Resume Next
            ReplicaType = repl.ReplicaType
            On Error GoTo 0
            If ReplicaType = ReplicaTypeEnum.jrRepTypeNotReplicable Then
                bmyAttrConsistent = False
            Else
                bmyAttrConsistent = True
            End If
        End If

        bPrivConsistent = True

        ' Worked case: for "x.nom" with bAttr False, bmyPrivileged is True but bAttr is False, so
        ' the check fails and the message is shown. For a non-replicable ".mdb" file with bAttr
        ' True, the third rule fails.
        If bPrivileged Then
            If Not ((bmyPrivileged) And (bAttr) And (bmyAttrConsistent)) Then
                bPrivConsistent = False
            End If
        End If

        If bmyPrivileged Then
            If Not ((bAttr) And (bmyAttrConsistent)) Then
                bPrivConsistent = False
            End If
        End If

        If bAttr Then
            If Not bmyAttrConsistent Then
                bPrivConsistent = False
            End If
        End If

        ' Nothing is corrected. The four flags are only reported to the user.
        If Not bPrivConsistent Then
            AppServices.MsgBox2(myWindow, GetString(970, CStr(bPrivileged), CStr(bmyPrivileged), CStr(bAttr), CStr(bmyAttrConsistent)), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, GetString(969))
        End If
    End Sub

    ' FilePath bei Rückgabe: Actual new path!
    Friend Function ConvertDatabase( _
            ByVal window As System.Windows.Forms.IWin32Window _
          , ByVal paramDBFile As String _
          , ByVal bSilentInternal As Boolean _
          , ByVal DocFolder As String) _
        As String
        ' The document folder is published globally for the converters before any other step.
        ConvLibrary.GlobalDocFolder = DocFolder
        DBFile = paramDBFile
        ' OldDBFile keeps the caller's path, because DBFile is redirected to the temp copy further
        ' down.
        Dim OldDBFile As String = DBFile

        myWindow = window
        ' This check runs before the Try, so the ProgrammingError reaches the caller uncaught.
        If window Is Nothing Then Throw New ProgrammingError("Conversion.DbMain.ConvertDatabase called without form to embed conversion controls!")

        Dim NewDBFile As String = Nothing
        Try

            ' Unless silent, the user must confirm with OK. Anything else raises
            ' ConversionCancelledException, which the handler below turns into a Nothing result.
            If Not bSilentInternal Then If AppServices.MsgBox2(myWindow, GetString(446), MsgBoxStyle.OkCancel, GetString(447)) <> MsgBoxResult.Ok Then Throw New ConversionCancelledException("Von Benutzer abgebrochen")

            If Not CheckWritable(DBFile) Then
                AppServices.MsgBox2(myWindow, "Conversion not possible: File is write protected", 0, GetString(811))
                Throw New ConversionCancelledException("")
            End If

            ' The last four characters are treated as the extension and replaced, e.g.
            ' "C:\d\book.nom" becomes "C:\d\book.nf4". A path shorter than five characters simply
            ' gets ".nf4" appended, and a file that is already .nf4 maps to itself.
            If Len(OldDBFile) < 5 Then
                NewDBFile = OldDBFile & ".nf4"
            Else
                NewDBFile = Left(OldDBFile, Len(OldDBFile) - 4) & ".nf4"
            End If

            ' Stops when a different file already holds the target name, compared
            ' case-insensitively. A target equal to the source is handled later by the backup
            ' rename.
            If fso.FileExists(NewDBFile) And (Not (NewDBFile.ToLower = OldDBFile.ToLower)) Then
                AppServices.MsgBox2(myWindow, GetString("AlertConvFileExists"), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, GetString(447))
                Throw New ConversionCancelledException("")
            End If

            Dim tmpPath As String = Nothing
            Dim tmpDBFile As String = Nothing
            Dim rs As ADODB.Recordset
            Dim Version As String


            tmpPath = fso.GetSpecialFolder(Scripting.SpecialFolderConst.TemporaryFolder).Path
            tmpDBFile = fso.GetFileName(DBFile)
            ' The working copy is "tmp" plus the file name, placed in the temp folder. A leftover
            ' copy from an earlier run is deleted.
            tmpDBFile = fso.BuildPath(tmpPath, "tmp" & tmpDBFile)
            If fso.FileExists(tmpDBFile) Then fso.DeleteFile(tmpDBFile, True)

            Progress = "Start"
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Progress = "Get exclusive connection to database"

            ' The exclusive open is only a test and is closed at once, so the copy is made only
            ' when no other user holds the file.
            CloseConnection()
            If Not OpenConnection(ADODB.ConnectModeEnum.adModeShareExclusive) Then
                AppServices.MsgBox2(myWindow, GetString(788), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, GetString(811))
                Throw New ConversionFailedException()
            End If
            CloseConnection()

            Progress = GetString(452)
            fso.CopyFile(DBFile, tmpDBFile, True)
            DBFile = tmpDBFile

            ' Opens the temp copy read-write. The return value is not checked here.
            OpenConnection()

            Progress = "Make database a design master"
            EnsureDesignMaster()

            ' Without a DBVersion parameter, the version is taken from the first row of VersionDT
            ' and compared as a string, e.g. "2001.15" is below "2001.2" and selects Convert20. An
            ' empty VersionDT selects Convert30 under the tag V25.
            Version = CStr2(GetValueT("DBVersion"))
            Dim bSuccess As Boolean = True
            If Len(Version) = 0 Then
                rs = CreateGenericRS()
                rs.OPEN("VersionDT", , , , ADODB.CommandTypeEnum.adCmdTableDirect)
                If rs.RecordCount > 0 Then
                    If rs.Fields("Version").Value < "2001.1" Then
                        rs.Close()
                        VersionTag = "V11"
                        bSuccess = Convert12.ConvertDatabase12(Me, OldDBFile)
                    ElseIf rs.Fields("Version").Value < "2001.2" Then
                        rs.Close()
                        VersionTag = "V12"
                        bSuccess = Convert20.ConvertDatabase20(Me, OldDBFile)
                    Else
                        rs.Close()
                        VersionTag = "V20"
                        bSuccess = Convert30.ConvertDatabase30(Me, OldDBFile)
                    End If
                Else
                    rs.Close()
                    VersionTag = "V25"
                    bSuccess = Convert30.ConvertDatabase30(Me, OldDBFile)
                End If
            ElseIf VerLessThan(Version, "3.0.0.61") Then
                VersionTag = "V30"
                bSuccess = Convert30.ConvertDatabase30(Me, OldDBFile)
            ElseIf VerLessThan(Version, "3.5") Then ' also 3.01
                VersionTag = "V301"
                bSuccess = Convert40.ConvertDatabase40(Me, OldDBFile)
            Else
                VersionTag = "V4Beta"
                bSuccess = Convert40.ConvertDatabase40(Me, OldDBFile)
            End If

            ' A converter returning False aborts here. The original file is untouched and DBFile
            ' still names the temp copy.
            If Not bSuccess Then Throw New ConversionFailedException()

            Progress = GetString(464)
            ' The connection is closed before Compact, which works on the file path.
            CloseConnection()

            Progress = GetString(465)
            ConvLibrary.Compact(myWindow, tmpDBFile, "", False)


            Progress = "Replacing old file"
            ' When source and target names match, the original is first moved to
            ' "<name>.ConversionBackup.<Version>.nf4" in the same folder, e.g.
            ' "book.ConversionBackup.3.0.nf4", replacing an older backup of that name.
            If OldDBFile.ToLower = NewDBFile.ToLower Then
                ' Wenn die neue datei gleich der alten ist, erstmal die alte zur Sicherheit umbenennen.
                Dim FallbackDBFile As String = Util.ConcatPaths(System.IO.Path.GetDirectoryName(OldDBFile), System.IO.Path.GetFileNameWithoutExtension(OldDBFile) & ".ConversionBackup." & Version & ".nf4")
                If System.IO.File.Exists(FallbackDBFile) Then System.IO.File.Delete(FallbackDBFile)
                System.IO.File.Move(OldDBFile, FallbackDBFile)
            End If

            ' Now the temporary file can take the filename place
            System.IO.File.Move(tmpDBFile, NewDBFile)
            DBFile = NewDBFile

            'end conversion
            If Convert40.FailedValuesByConverting > 0 Then
                AppServices.MsgBox2(myWindow, GetString("AlertConvTextFormatLosing", Convert40.FailedValuesByConverting, Convert40.AllConvertedRows) _
                                            , MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation _
                                            , GetString(447))
            End If

            Return DBFile
        Catch e As ConversionCancelledException
            If ConnectionOpen Then CloseConnection()
            Return Nothing
        Catch e As ConversionFailedException When Not DebugConv
            ' Interner Fehler während Conversion, wird nach oben durchgegeben.
            ' Die DB-Routinen haben die Fehlermeldung schon an die Oberfläche gegeben.
            If ConnectionOpen Then CloseConnection()
            Return Nothing
        Catch e As Exception When Not DebugConv
            AlertUser(myWindow, e, Progress)

            If ConnectionOpen Then CloseConnection()
            Return Nothing
        Finally
            ' The wait cursor set at the start is restored on every exit path of the Try.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Function


    Public ReadOnly Property Window() As System.Windows.Forms.Form
        Get
            ' Returns the form last passed to ConvertDatabase, which is used as the owner of this
            ' class's message boxes. It is Nothing before the first conversion.
            Return myWindow
        End Get
    End Property


End Class
