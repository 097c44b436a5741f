' Upgrades an older document database to the 3.x layout and then hands it to ConvertDatabase40 for
' the next stage. ConvertDatabase30 drives cv30, which works through a fixed sequence of progress
' steps. These steps alter tables through ADOX, rewrite rows through ADO and SQL, set replication
' flags through JRO, and check for cancellation before each one. The path helpers share module
' state: InitPathMode and TryFindFor set DokOrdnerKonvertierbar and MatchStr, and ConvertRelative,
' Unspecified2Rel, PatchPath and StripAbsolutePath read them, so InitPathMode has to run first.
' PathMode is read from the database on every access, so writing "PathMode" changes how later path
' calls behave.
Option Explicit On

Imports ADOX
Imports ADODB
Imports elvobex.manager.languages

Module Convert30

    ''' <summary>
    ''' Label of the step in progress; it becomes the message of ConversionCancelledException when
    ''' the user cancels, and ConvertRelative reuses the last label set by cv30.
    ''' </summary>
    Private Progress As String
    ''' <summary>
    ''' Whether the old document folder could be matched to GlobalDocFolder; while False, PatchPath
    ''' returns GlobalDocPathWrong, and StripAbsolutePath does the same for any non-empty input,
    ''' instead of a converted path.
    ''' </summary>
    Private DokOrdnerKonvertierbar As Boolean
    ''' <summary>
    ''' Leading part of the stored absolute paths that TryFindFor found to be replaceable by
    ''' GlobalDocFolder; it stays empty when nothing is found, and an empty value makes
    ''' Unspecified2Rel return every path unchanged.
    ''' </summary>
    Private MatchStr As String

    ''' <summary>
    ''' Decoded form of the "PathMode" database value, as produced by the PathMode property.
    ''' </summary>
    Private Enum PathModeType As Integer
        pmRelative = 0
        pmAbsolute = 1
        pmUnspecified = 2
    End Enum

    ''' <summary>
    ''' The result comes only from ConvertDatabase40, because cv30 reports failure by raising. On
    ''' cancellation the progress UI is closed here, since cv30 calls EndUI only when it reaches its
    ''' end, and the exception is then rethrown to the caller.
    ''' </summary>
    Public Function ConvertDatabase30(ByRef db As DbMain, ByRef DBName As String) As Boolean
        Try
            cv30(db.Window, db, DBName)
            GC.Collect() ' to free previous COM references (e.g. in the elvobex.Importer object)

            Return ConvertDatabase40(db, DBName)
        Catch e As ConversionCancelledException
            db.ProgressUI.EndUI()
            Throw ' Let this go up to the main frame
        End Try
    End Function

    ''' <summary>
    ''' Each step sets Progress, ticks the progress bar once and checks for cancellation. The full
    ''' path has 13 UpdateProgress(1) calls, which matches SetMaxProgress(13). Steps wrapped in On
    ''' Error Resume Next tolerate objects that already exist or are already gone; the other steps
    ''' raise on failure and abort the conversion.
    ''' </summary>
    Private Sub cv30(ByVal window As System.Windows.Forms.IWin32Window, ByRef db As DbMain, ByRef DBName As String)

        Dim tabInfos As Catalog
        Dim f As Column

        Dim ifieldHit, ifieldWort, ifieldRefID As Column
        Dim iIndex As Index

        Dim strVersion As String

        Dim tabVersion As Recordset
        Dim tabTableOfCont As Table

        tabInfos = New Catalog

        f = New Column

        tabInfos.ActiveConnection = db.Connection

        db.ProgressUI.BeginUI(True)
        db.ProgressUI.SetInfo(Languages.GetString(2005))
        db.ProgressUI.SetMaxProgress(13, True)

        strVersion = CStr2(db.GetValueT("DBVersion"))

        If strVersion > "" Then
            If VerLessThan(strVersion, "3.0.0.60") Then GoTo SynchronizeTitles
            If VerLessThan(strVersion, "3.0.0.61") Then GoTo CleanupDatabase
        End If

        Progress = "Update pre-2.0.2.26 authoring info"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' Only the current (first) VersionDT record is read. A Version value of seven or more
        ' characters whose seventh character is "K" marks the database as an authoring database
        ' and stores a digest of its Passwort field.
        tabVersion = db.CreateGenericRS()
        tabVersion.Open("VersionDT", , , , CommandTypeEnum.adCmdTableDirect)

        If tabVersion.RecordCount > 0 Then
            strVersion = CStr(tabVersion.Fields.Item("Version").Value)
            If Len(strVersion) > 6 Then
                If Mid(strVersion, 7, 1) = "K" Then
                    db.SetValueT("AuthoringDB", "yes")
                    db.SetValueT("Password", GetStringDigest(CStr2(tabVersion.Fields.Item("Passwort")), 31, 1))
                End If
            End If
        End If
        tabVersion.Close()

        Progress = "Create local info table"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        'Nur temporär Lokaltabelle anlegen, weil sonst konvertierte LicenseIDs verloren gehen (LicenseID=hostname+tempdir+DBFileName)
        On Error Resume Next
        ' Errors are discarded, so a database that already has LocalInfo goes on converting.
        db.Connection.Execute("CREATE TABLE LocalInfo (VKey TEXT(255), StringValue TEXT(255), MemoValue MEMO, NumValue INTEGER, OLEValue OLEOBJECT);")
        On Error GoTo 0

        Progress = "Add BLOB field to info table"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        On Error Resume Next
        ' The Information table gains a nullable binary column; an existing Binary column makes
        ' Append fail, and that failure is discarded.
        f.Name = "Binary"
        f.Type = ADOX.DataTypeEnum.adLongVarBinary
        f.Attributes = ColumnAttributesEnum.adColNullable
        tabTableOfCont = tabInfos.Tables.Item("Information")
        tabTableOfCont.Columns.Append(f, ADOX.DataTypeEnum.adVarWChar, 0)
        On Error GoTo 0

        tabTableOfCont = tabInfos.Tables.Item("Verknuepfungsdaten")

        Progress = "Remove Farbe field"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        On Error Resume Next
        ' A missing Farbe column raises an error, which On Error Resume Next discards.
        tabTableOfCont.Columns.Delete("Farbe")
        On Error GoTo 0

        tabTableOfCont = tabInfos.Tables.Item("Strukturen")

        Progress = "Append HasChildren field"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        f = New Column
        f.Name = "HasChildren"
        f.Type = ADOX.DataTypeEnum.adBoolean
        ' Unlike the column steps above, this append is not guarded, so a Strukturen table that
        ' already has HasChildren makes the conversion raise here.
        tabTableOfCont.Columns.Append(f, ADOX.DataTypeEnum.adVarWChar, 0)

        Dim scrRootStruct As Recordset


        scrRootStruct = New Recordset

        With scrRootStruct
            .ActiveConnection = db.Connection
            .CursorType = CursorTypeEnum.adOpenDynamic
            .LockType = LockTypeEnum.adLockPessimistic
            .Open("SELECT * FROM Strukturen")

            ' The new root gets ParentID -1 so that the following UPDATE, which moves every former
            ' top-level node (ParentID 0) under it, does not also make the root its own child.
            ' Only after that is the root's ParentID set to 0.
            .AddNew()

            .Fields.Item("Name").Value = "Root"
            .Fields.Item("ParentID").Value = -1
            .Update()

            ' The ID assigned on Update is stored as DBRoot and used as the new parent of the
            ' former top-level nodes.
            db.SetValueN("DBRoot", .Fields.Item("ID"))

            db.Connection.Execute("UPDATE Strukturen SET ParentID = " & .Fields.Item("ID").Value & " WHERE ParentID = 0")
            db.Connection.Execute("UPDATE Strukturen SET ParentID = 0 WHERE ParentID = -1")

            ' The recordset is still positioned on the root row, so the recursive pass starts
            ' there and writes HasChildren for every node reachable from the root.
            CreateHasChildren(scrRootStruct)

            .Close()
        End With

        Progress = "Create Table for Index"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        tabTableOfCont = Nothing

        On Error Resume Next
        tabTableOfCont = tabInfos.Tables.Item("TxtIndex")
        On Error GoTo 0

        ' An existing TxtIndex table is kept as it is, and column and index creation is skipped.
        If Not (tabTableOfCont Is Nothing) Then GoTo RemoveDispatch

        tabTableOfCont = New Table
        tabTableOfCont.Name = "TxtIndex"

        tabInfos.Tables.Append(tabTableOfCont)

        ' Keyword and SubTopic hold up to 100 characters and RefID is an integer. All three accept
        ' Null, and both indexes below allow Null keys.
        ifieldHit = New Column
        ifieldHit.Name = "Keyword"
        ifieldHit.Type = ADOX.DataTypeEnum.adVarWChar
        ifieldHit.DefinedSize = 100
        ifieldHit.Attributes = ColumnAttributesEnum.adColNullable

        tabTableOfCont.Columns.Append(ifieldHit, ADOX.DataTypeEnum.adVarWChar)

        ifieldWort = New Column
        ifieldWort.Name = "SubTopic"
        ifieldWort.Type = ADOX.DataTypeEnum.adVarWChar
        ifieldWort.DefinedSize = 100
        ifieldWort.Attributes = ColumnAttributesEnum.adColNullable

        tabTableOfCont.Columns.Append(ifieldWort, ADOX.DataTypeEnum.adVarWChar)

        ifieldRefID = New Column
        ifieldRefID.Name = "RefID"
        ifieldRefID.Type = ADOX.DataTypeEnum.adInteger
        ifieldRefID.Attributes = ColumnAttributesEnum.adColNullable

        tabTableOfCont.Columns.Append(ifieldRefID, ADOX.DataTypeEnum.adVarWChar)

        iIndex = New Index
        iIndex.Columns.Append("Keyword")
        iIndex.Name = "Keyword"
        iIndex.IndexNulls = AllowNullsEnum.adIndexNullsAllow
        tabTableOfCont.Indexes.Append(iIndex)

        iIndex = New Index
        iIndex.Columns.Append("RefID")
        iIndex.Name = "RefID"
        iIndex.IndexNulls = AllowNullsEnum.adIndexNullsAllow
        tabTableOfCont.Indexes.Append(iIndex)

RemoveDispatch:

        Progress = "Delete VersionDT Record"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' All VersionDT rows are removed, so a later run of the authoring step finds no record and
        ' changes nothing.
        db.Connection.Execute("DELETE * FROM VersionDT;")

        Dim oReplica As JRO.Replica

        Progress = "Set replicability flag on new tables"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        oReplica = New JRO.Replica
        ' The replica object works on the same database, reached through the connection string.
        oReplica.ActiveConnection = db.Connection.ConnectionString

        On Error Resume Next

        ' LocalInfo is kept out of replication; a failure here is ignored.
        oReplica.SetObjectReplicability("LocalInfo", "Tables", "False")

        On Error GoTo 0

        ' TxtIndex takes part in replication; a failure here raises.
        oReplica.SetObjectReplicability("TxtIndex", "Tables", "True")

        Progress = "Drop Table of Contents"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' This is only a warning, and the conversion continues whatever the user answers.
        If ContainsMultipleStructures(db) = True Then
            AppServices.MsgBox2(CType(window, System.Windows.Forms.Form), Languages.GetString(293) & vbLf & vbCr & vbLf & vbCr & Languages.GetString(501), MsgBoxStyle.Exclamation, Languages.GetString(811))
        End If

        'Letzes Conversionstadium von der 2.x.x Version

        Progress = "Convert relative file paths"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' Any PathMode other than "Relative", including no value at all, goes through path
        ' conversion. Refusing at either prompt raises error 5000 with message 777, which aborts
        ' cv30 before the remaining steps.
        If CStr2(db.GetValueT("PathMode")) <> "Relative" Then 'Es sind absolute Dokumentpfade oder es ist noch nirgens eine Ablageweise für Dokumente festgelegt
            'Versuchen OldDocPath zu ermitteln und nach aktuellem Pfad zu konvertieren (IF_Link_Path, relative name nur , SO_LinkPath, Path, Filename wenn pinfotype ,Item= Structure item oder document mit altem Verweis)
            InitPathMode(db)
            If DokOrdnerKonvertierbar = False Then
                If AppServices.MsgBox2(CType(window, System.Windows.Forms.Form), Languages.GetString(776), MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, Languages.GetString(811)) <> MsgBoxResult.Yes Then
                    Err.Raise(5000, "", Languages.GetString(777))
                End If
            End If

            ' ConvertRelative returns False when the user declines to confirm the old document
            ' folder.
            If ConvertRelative(db.Window, db, DBName) = False Then
                Err.Raise(5000, "", Languages.GetString(777))
            End If
        End If

        Progress = "Create ID"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' An ID is created only when no LicenseID is stored yet, so a database that already has
        ' one keeps it.
        If Len(CStr2(db.GetValueT("LicenseID"))) = 0 Then
            db.CreateID()
        End If

SynchronizeTitles:
        Progress = "Synchronize empty Info/Title fields"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' Copies the parent node's Name into VTitel for links whose VTitel is Null, or is empty
        ' with TopListFlag 1000. Each link is paired with its node through
        ' Verknuepfungsdaten.ParentID = Strukturen.ID.
        db.Connection.Execute( _
            "UPDATE Verknuepfungsdaten " & _
                    "RIGHT JOIN Strukturen ON Verknuepfungsdaten.ParentID = Strukturen.ID " & _
                    "SET Verknuepfungsdaten.VTitel = [Name]" & _
                "WHERE (((Verknuepfungsdaten.TopListFlag)=1000) AND ((Verknuepfungsdaten.VTitel)='')) OR (((Verknuepfungsdaten.VTitel) Is Null));")


CleanupDatabase:
        Progress = "Replace empty node names by Null"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        'Teil 1: Beim Einspielen von DEK-Daten wird I.d.R. ein miese Hack angewandt, der empty Nodenames als "-" darstellt. Diesen
        'müssen wir hier entfernen, um weicher zu sein.

        db.Connection.Execute("UPDATE Strukturen SET Name = NULL WHERE Name='-'")

        If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)

        ' This is reached only on normal completion; cancellations and errors leave closing the UI
        ' to the caller.
        db.ProgressUI.EndUI()
    End Sub


    ''' <summary>
    ''' Depth-first: each child row is passed back in as the parent of the next level, so every
    ''' descendant gets its own HasChildren value and Update before its parent does. Example: a root
    ''' with children A and B, where A has child C, gives C and B False, and A and the root True.
    ''' The parent recordset has to be positioned on an updatable row that has an ID.
    ''' </summary>
    Private Sub CreateHasChildren(ByRef tabParent As Recordset)
        Dim iChildren As Int16

        Dim tabChild As Recordset
        tabChild = New Recordset

        With tabChild
            .ActiveConnection = tabParent.ActiveConnection
            .CursorType = CursorTypeEnum.adOpenDynamic
            .LockType = LockTypeEnum.adLockPessimistic

            .Open("SELECT * FROM Strukturen WHERE ParentID = " & tabParent.Fields.Item("ID").Value)

            ' The loop runs while the child recordset has a current row, so an empty result leaves
            ' iChildren at 0 and sets HasChildren to False.
            Do While Not .EOF And Not .BOF
                iChildren += 1S

                CreateHasChildren(tabChild)

                .MoveNext()
            Loop

            If iChildren = 0 Then
                tabParent.Fields.Item("HasChildren").Value = False
            Else
                tabParent.Fields.Item("HasChildren").Value = True
            End If
        End With

        tabChild.Close()

        tabParent.Update()
    End Sub


    ''' <summary>
    ''' Counts the Inhaltsverzeichnis entries of Type 2. The result starts as True and becomes False
    ''' only when the count is 0 or 1.
    ''' </summary>
    Private Function ContainsMultipleStructures(ByRef db As DbMain) As Boolean
        Dim tabTopLevel As Recordset
        tabTopLevel = New Recordset

        ContainsMultipleStructures = True

        tabTopLevel = db.CreateGenericRS()

        With tabTopLevel
            .Open("SELECT COUNT(*) AS NumStrukt FROM Inhaltsverzeichnis WHERE Type = 2;")

            .MoveFirst()
            If .Fields.Item("NumStrukt").Value <= 1 Then ContainsMultipleStructures = False

            .Close()
        End With
    End Function



    'false bedeutet misslungene Umwandlung wegen nicht konvertierbarem Registry-Wert (DokOrdner)
    Private Function ConvertRelative(ByVal window As System.Windows.Forms.IWin32Window, ByRef db As DbMain, ByRef DBName As String) As Boolean
        ' Makes two passes over the Verknuepfungsdaten rows whose Pfad and Dateiname are not "-"
        ' and whose TypNum is below 1024. The first pass looks for a Pfad that MatchStr does not
        ' cover and, if it finds one, asks the user to confirm the old folder; the second pass
        ' rewrites every Pfad through Unspecified2Rel. The function returns True when there are no
        ' rows or the rewrite ran, and keeps the default False when the user answers No.
        Dim bEsGibtEinenDokOrdner As Boolean 'Wird verwendet, um zu sehen, ob es überhaupt nötig ist, dass Anwender OldDocFolder bestätigen muss
        Dim strPath As String
        Dim tabVerw As Recordset

        tabVerw = New Recordset
        'Das Laufwerk und die Extension nicht updaten, sonst startet der Updater
        tabVerw.Open("SELECT * FROM Verknuepfungsdaten WHERE (NOT Pfad = ""-"") AND (NOT Dateiname = ""-"") AND NOT (TypNum >= 1024 )", db.Connection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If tabVerw.EOF Or tabVerw.BOF Then
            ConvertRelative = True
            tabVerw.Close()
            Exit Function
        End If

        tabVerw.MoveFirst()
        bEsGibtEinenDokOrdner = True
        Do While Not tabVerw.EOF And bEsGibtEinenDokOrdner
            'Feldinstanz nötig (im eigentlichen record nicht mehr setzbar)
            With tabVerw.Fields.Item("Pfad")
                ' Example with MatchStr "D:\Docs": "d:\docs\sub" gives "\sub", while "E:\x" gives
                ' "*", which ends the scan and keeps "E:\x" in strPath for the prompt.
                If Unspecified2Rel(.Value) = "*" Then
                    bEsGibtEinenDokOrdner = False
                    strPath = CStr(tabVerw.Fields.Item("Pfad").Value)
                End If
            End With

            tabVerw.MoveNext()

            If db.ProgressUI.QueryCancel Then Throw New ConversionCancelledException(Progress)
        Loop

        If bEsGibtEinenDokOrdner = False Then
            If AppServices.MsgBox2(CType(window, System.Windows.Forms.Form), Languages.GetString(643, OldDocFolder(db), strPath, GlobalDocFolder), MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, Languages.GetString(644)) = MsgBoxResult.Yes Then
                bEsGibtEinenDokOrdner = True
            End If
        End If

        ' The rewrite walks from the last row back to the first. Any Pfad that does not start with
        ' MatchStr is stored as "*".
        If bEsGibtEinenDokOrdner = True Then
            tabVerw.MoveLast()

            'Bewirkt, dass ADO so viele DS im Cache komplett auffüllt, wie bei 'Up' benötigt werden (sonst segfault)
            Do While tabVerw.BOF = False
                'Feldinstanz nötig (im eigentlichen record nicht mehr setzbar)
                tabVerw.Update("Pfad", Unspecified2Rel(tabVerw.Fields.Item("Pfad").Value))

                tabVerw.MovePrevious()
            Loop

            ' Once this is stored, later PathMode reads return pmRelative, which changes how
            ' GetGlobalPath and GetLocalPath treat paths.
            db.SetValueT("PathMode", "Relative")
            ConvertRelative = True
        End If

        tabVerw.Close()
    End Function


    ''' <summary>
    ''' Resets the shared state and searches for the old document folder only when PathMode is
    ''' missing or not recognised. When no sample path exists, the database is marked Relative
    ''' directly and MatchStr stays empty. A stored Relative or Absolute value also leaves MatchStr
    ''' empty, so Unspecified2Rel later keeps those paths whole.
    ''' </summary>
    Private Function InitPathMode(ByRef db As DbMain)
        DokOrdnerKonvertierbar = True

        MatchStr = ""

        Select Case PathMode(db)

            Case PathModeType.pmUnspecified
                Dim strFilePath As String
                strFilePath = FindPathSample(db)

                If strFilePath = "" Then
                    'Ablageweise war immmer relativ ohne Zwischenstop
                    db.SetValueT("PathMode", "Relative")
                Else
                    TryFindDocPathRelative(strFilePath, db)
                End If

            Case PathModeType.pmRelative

            Case PathModeType.pmAbsolute
        End Select
    End Function


    'Wird aufgerufen, um einen physikalischen Dokumentpfad aus LocalPath zu extrahieren
    'Wird nur bei absolutem absolutem Pfad gebraucht (vor 17.2.96 wurde ganzer Pfad gespeichert,
    'daher "wegnehmen" falls GlobalDocPath bekannt" ist. Bei Updatevorgang muss relativer
    'Pfad gespeichert werden)
    Private Function GetGlobalPath(ByRef LocalPath As String, ByRef db As DbMain) As String
        ' Turns a physical path into its stored form according to PathMode. Unspecified swaps the
        ' MatchStr prefix for GlobalDocFolder, relative strips GlobalDocFolder and then one
        ' leading backslash, and absolute keeps the path. Example: with GlobalDocFolder "C:\Docs",
        ' relative mode turns "C:\Docs\a.doc" into "\a.doc" and then into "a.doc".
        Dim strPath As String

        Select Case PathMode(db)
            Case PathModeType.pmUnspecified
                strPath = PatchPath(LocalPath, GlobalDocFolder, MatchStr)
            Case PathModeType.pmRelative
                strPath = StripAbsolutePath(LocalPath, False, db)
            Case PathModeType.pmAbsolute
                strPath = LocalPath
        End Select

        If strPath > "" And PathMode(db) = PathModeType.pmRelative Then
            If Left(strPath, 1) = "\" Then
                GetGlobalPath = Right(strPath, Len(strPath) - 1)
            Else
                GetGlobalPath = strPath
            End If
        Else
            GetGlobalPath = strPath
        End If
    End Function


    ''' <summary>
    ''' Removes the folder prefix, compared without regard to case, first from the path as given and
    ''' then from the UNC forms that GetUNCPath returns for both. bGlobal selects MatchStr instead
    ''' of GlobalDocFolder as that prefix. An empty input returns Nothing, an unconvertible folder
    ''' returns GlobalDocPathWrong, and a path outside the folder returns GlobalDocPathBeyond.
    ''' </summary>
    Private Function StripAbsolutePath(ByRef OriginalPath As String, ByRef bGlobal As Boolean, ByRef db As DbMain) As String
        If OriginalPath = "" Then Exit Function

        'Konvertiert "C:\Document\X.doc" in "X.doc" bzw "\\host" in "Z" (wenn Z:="\\host" existiert)
        Dim strGlobalDocFolder As String

        If bGlobal Then
            strGlobalDocFolder = MatchStr
        Else
            strGlobalDocFolder = GlobalDocFolder
        End If

        If DokOrdnerKonvertierbar = False Then
            StripAbsolutePath = GlobalDocPathWrong
            Exit Function
        End If

        'Dateipfad: HardDisk
        If Len(strGlobalDocFolder) <= Len(OriginalPath) Then
            If UCase(strGlobalDocFolder) = UCase(Left(OriginalPath, Len(strGlobalDocFolder))) Then
                StripAbsolutePath = Right(OriginalPath, Len(OriginalPath) - Len(strGlobalDocFolder))
                Exit Function
            End If
        End If

        'Dateipfad: Network (Versuchen UNC-Pfad zu konvertieren)
        Dim strDocFolder, strPath As String

        strDocFolder = GetUNCPath(strGlobalDocFolder)

        ' The length is used as a truth value, so an empty UNC result skips the network
        ' comparison.
        If Len(strDocFolder) Then
            strPath = GetUNCPath(OriginalPath)

            If Len(strPath) Then
                If Len(strDocFolder) <= Len(strPath) Then
                    If UCase(strDocFolder) = UCase(Left(strPath, Len(strDocFolder))) Then
                        StripAbsolutePath = Right(strPath, Len(strPath) - Len(strDocFolder))
                        Exit Function
                    End If
                End If
            End If
        End If

        StripAbsolutePath = GlobalDocPathBeyond
    End Function


    ''' <summary>
    ''' Reverses GetGlobalPath. A relative stored path gets a leading backslash and is joined to
    ''' GlobalDocFolder; an unspecified one has its MatchStr prefix replaced by GlobalDocFolder; an
    ''' absolute one is returned as stored. OriginalPath is ByVal, so the added backslash does not
    ''' reach the caller.
    ''' </summary>
    Private Function GetLocalPath(ByVal OriginalPath As String, ByRef db As DbMain) As String
        'Falls wir absolute Pfade haben, wird OriginalPath sowohl in der Database und als Physikalischer Pfad (\\host\dir\end.doc) zurückgegeben

        If PathMode(db) = PathModeType.pmRelative Then 'Nur in der v3.00 implementiert
            OriginalPath = "\" & OriginalPath
        End If

        Select Case PathMode(db)
            Case PathModeType.pmUnspecified
                GetLocalPath = PatchPath(OriginalPath, MatchStr, GlobalDocFolder)
            Case PathModeType.pmRelative
                GetLocalPath = fso.BuildPath(GlobalDocFolder, OriginalPath)
            Case PathModeType.pmAbsolute
                GetLocalPath = OriginalPath
        End Select
    End Function


    ''' <summary>
    ''' Strips MatchStr from the front of the path, compared without regard to case. Input shorter
    ''' than MatchStr, or starting differently, yields "*", and an empty MatchStr returns the input
    ''' unchanged.
    ''' </summary>
    Private Function Unspecified2Rel(ByRef strUnsp As String) As String
        'Wenn sich unter 'localPath die Ziellite befindet, wird '\x' zurückgegeben
        ' von einem wegschneibbaren HeadString ausgegangen werden. Falls dem so ist, "<" vorn anhängen

        If Len(MatchStr) <= Len(strUnsp) Then
            If UCase(MatchStr) = UCase(Left(strUnsp, Len(MatchStr))) Then
                Unspecified2Rel = Right(strUnsp, Len(strUnsp) - Len(MatchStr))
            Else
                Unspecified2Rel = "*"
            End If
        Else
            Unspecified2Rel = "*"
        End If
    End Function


    'wird dann durchgeführt, wenn ein absoluter Pfad voliegt
    Private Function TryFindDocPathRelative(ByRef FilePath As String, ByRef db As DbMain) As Boolean
        TryFindDocPathRelative = False


        ' The flag is set True first because TryFindFor calls PatchPath, which returns
        ' GlobalDocPathWrong without comparing anything while the flag is False. On failure the
        ' user sees message 489, and the flag stays False for later path calls.
        DokOrdnerKonvertierbar = True
        DokOrdnerKonvertierbar = TryFindFor(GlobalDocFolder, FilePath)

        If DokOrdnerKonvertierbar = False Then
            AppServices.MsgBox2(CType(db.Window, System.Windows.Forms.Form), Languages.GetString(489), MsgBoxStyle.OkOnly, Nothing)
        End If


        TryFindDocPathRelative = DokOrdnerKonvertierbar
    End Function

    Private ReadOnly Property OldDocFolder(ByVal db As DbMain) As String
        Get
            ' MatchStr counts as the old folder only while no valid PathMode is stored; otherwise
            ' the folder is reported as empty.
            If PathMode(db) = PathModeType.pmUnspecified Then
                OldDocFolder = MatchStr
            Else
                OldDocFolder = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Null, or any value other than exactly "Relative" or "Absolute", counts as unspecified.
    ''' </summary>
    Private ReadOnly Property PathMode(ByVal db As DbMain) As PathModeType
        Get
            Dim sPathMode As Object
            sPathMode = db.GetValueT("PathMode")

            If IsDBNull(sPathMode) Then
                PathMode = PathModeType.pmUnspecified
            ElseIf sPathMode = "Relative" Then
                PathMode = PathModeType.pmRelative
            ElseIf sPathMode = "Absolute" Then
                PathMode = PathModeType.pmAbsolute
            Else
                PathMode = PathModeType.pmUnspecified
            End If
        End Get
    End Property


    ''' <summary>
    ''' The Filter is applied after opening, so only rows with TypNum below 256 are considered. The
    ''' first of these rows supplies Pfad and Dateiname, which are joined with fso.BuildPath; "" is
    ''' returned when no row qualifies.
    ''' </summary>
    Private Function FindPathSample(ByRef db As DbMain) As String
        Dim strSQL As String
        Dim tabMatchString As Recordset

        tabMatchString = New Recordset

        strSQL = "SELECT Dateiname,Pfad,TypNum FROM Verknuepfungsdaten WHERE (not Dateiname Is Null) AND (not Pfad Is Null) AND (Dateiname <> ""-"") AND (Pfad <> ""-"");"

        tabMatchString.Open(strSQL, db.Connection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        tabMatchString.Filter = "TypNum < " & 256

        FindPathSample = ""
        If Not tabMatchString.EOF And Not tabMatchString.BOF Then
            FindPathSample = fso.BuildPath(CStr(tabMatchString.Fields.Item("Pfad").Value), CStr(tabMatchString.Fields.Item("Dateiname").Value))
        End If

        tabMatchString.Close()
        tabMatchString = Nothing
    End Function


    ''' <summary>
    ''' Replaces a leading MatchString with DokOrdner, compared as text without regard to case.
    ''' Replace starts at position 1 and replaces once, so only the prefix changes. Example:
    ''' "U:\Docs\a.doc" with "U:\Docs" and "C:\Files" gives "C:\Files\a.doc"; a path that does not
    ''' start with the prefix gives GlobalDocPathBeyond.
    ''' </summary>
    Private Function PatchPath(ByRef path As String, ByRef MatchString As Object, ByRef DokOrdner As Object) As String
        If DokOrdnerKonvertierbar = False Then
            PatchPath = GlobalDocPathWrong
            Exit Function
        End If

        Dim strLeft As String
        strLeft = Left(path, Len(MatchString))

        If StrComp(strLeft, CStr(MatchString), CompareMethod.Text) = 0 Then
            PatchPath = Replace(path, CStr(MatchString), CStr(DokOrdner), 1, 1, CompareMethod.Text)
        Else
            PatchPath = GlobalDocPathBeyond
        End If
    End Function


    ''' <summary>
    ''' Tries prefixes of FilePath from the drive name down to its parent folder, one folder deeper
    ''' each time. The first prefix whose replacement by DokOrdner names an existing file becomes
    ''' MatchStr. Example: "U:\A\B\x.doc" tries "U:", "U:\A" and "U:\A\B", which check DokOrdner
    ''' &amp; "\A\B\x.doc", DokOrdner &amp; "\B\x.doc" and DokOrdner &amp; "\x.doc". A path without
    ''' a drive name returns False before any test.
    ''' </summary>
    Private Function TryFindFor(ByRef DokOrdner As String, ByRef FilePath As String) As Boolean
        Dim intPos As Int16
        Dim strHead, strParentFolder As String

        TryFindFor = False

        strParentFolder = fso.GetParentFolderName(FilePath)
        strHead = fso.GetDriveName(FilePath)
        ' Der Pfad "U:\" bewirkt, das cscrfso.GetDriveName ein "U:" zurückgibt, was nicht stimmt

        If strHead = "" Then Exit Function

        Do While Len(strHead) <= Len(strParentFolder)
            If Dir(PatchPath(FilePath, strHead, DokOrdner), FileAttribute.Normal) > "" Then
                MatchStr = strHead
                TryFindFor = True
                Exit Do
            End If

            ' The loop ends once the parent folder itself has been tried.
            If Len(strHead) = Len(strParentFolder) Then Exit Do

            ' The search starts at Len(strHead)+2, which skips the backslash that directly follows
            ' the current prefix. When no further backslash exists, the whole parent folder
            ' becomes the final candidate.
            intPos = CShort(InStr(Len(strHead) + 2, strParentFolder, "\", CompareMethod.Text))
            If intPos = 0 Then intPos = CShort(Len(strParentFolder) + 1)

            strHead = Left(strParentFolder, intPos - 1)
        Loop
    End Function
End Module
