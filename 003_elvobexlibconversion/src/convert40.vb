Imports elvobex.manager

Public Module Convert40

    ''' <summary>
    ''' Name of the step now running. It is passed to AlertUser and to every
    ''' ConversionCancelledException, so a failure or cancel names the step that was reached.
    ''' </summary>
    Dim Progress As String

    ''' <summary>
    ''' Returns True once cv40 completes. On a cancel it ends the progress UI and rethrows, so the
    ''' caller sees the cancellation. Any other exception, while ConvLibrary.DebugConv is off, ends
    ''' the UI, alerts the user with the current Progress text and returns False. While DebugConv is
    ''' on, the When filter fails and the exception passes through unchanged.
    ''' </summary>
    Public Function ConvertDatabase40(ByRef db As DbMain, ByRef DBName As String) As Boolean
        Try
            ' These are public module fields that keep their values between calls, and
            ' ConvertTextFormats only adds to them, so each conversion starts them at zero.
            FailedValuesByConverting = 0
            AllConvertedRows = 0
            ' Cleared so that this database is first tried with the browser paste again, even if
            ' an earlier conversion switched it off.
            VistaProblemOccurred = False

            'Function to convert 3.50 to 4.0 Pilot7
            'This includes: TextMarkers, Commons and References Table transformation in tree.

            cv40(db, DBName)

            System.GC.Collect()

            Return True

        Catch ex As ConversionCancelledException
            ' cv40 calls EndUI only on its normal path, so the UI it opened is closed here before
            ' the cancellation is rethrown.
            db.ProgressUI.EndUI()
            Throw

        Catch ex As Exception When Not ConvLibrary.DebugConv
            db.ProgressUI.EndUI()
            AlertUser(db.Window, ex, Progress)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Runs the conversion steps in a fixed order on db.Connection. Table and column renames go
    ''' through the ADOX catalog; all other schema and data changes are SQL sent to the same
    ''' connection. Later steps rely on names set by earlier ones (Items, Nodes, Pos, DocType, GUID,
    ''' ItemGUID), so steps cannot be reordered freely. The GoTo labels All40, TextStyleOK and RTMOK
    ''' are entry points for databases that already passed part of the conversion.
    ''' </summary>
    Private Sub cv40(ByRef db As DbMain, ByRef DBName As String)
        db.ProgressUI.BeginUI(True)

        db.ProgressUI.SetInfo(languages.Languages.GetString(2004))

        Dim cat As New ADOX.Catalog
        Dim col As New ADOX.Column
        Dim colCopy As ADOX.Column
        Dim tab As ADOX.Table

        ' The catalog shares the connection, so its renames act on the same database that the
        ' Execute calls change.
        cat.ActiveConnection = db.Connection

        Dim FromVer As String : FromVer = CStr2(db.GetValueT("DBVersion"))

        'No old version should be used here. This check is just for security reasons
        If FromVer > "" Then
            If VerLessThan(FromVer, "3.5.0.1") Then
                db.ProgressUI.SetMaxProgress(47, True)
            ElseIf VerLessThan(FromVer, "4.0.0.0") Then
                db.ProgressUI.SetMaxProgress(9, True)
                GoTo All40
            ElseIf VerLessThan(FromVer, "4.0.0.102") Then
                db.ProgressUI.SetMaxProgress(4, True)
                GoTo TextStyleOK
            ElseIf VerLessThan(FromVer, "4.0.0.162") Then
                db.ProgressUI.SetMaxProgress(2, True)
                GoTo RTMOK
            Else : Throw New Exception("Die Datenbank hat eine nicht konvertierbare Version!")
            End If
        End If

        Progress = "Remove unused tables"
        db.ProgressUI.UpdateProgress(1)

        ' These DROPs have no On Error Resume Next, so a database missing any of these tables
        ' stops here, and ConvertDatabase40 reports "Remove unused tables".
        db.Connection.Execute("DROP TABLE VersionDT")
        db.Connection.Execute("DROP TABLE Pruefungspunkte")
        db.Connection.Execute("DROP TABLE Faelle")
        db.Connection.Execute("DROP TABLE Inhaltsverzeichnis")

        Progress = "Rename References Table"
        db.ProgressUI.UpdateProgress(1)

        ' The same check follows every progress step. Cancellation is only seen between steps, so
        ' a step that has started runs to its end before the cancel takes effect.
        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' The table is renamed through the catalog; every later SQL statement and recordset
        ' addresses it as Items.
        tab = cat.Tables("Verknuepfungsdaten")
        tab.Name = "Items"

        Progress = "Remove TOC field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        'Update 3.0: Multi Parents
        On Error Resume Next
        ' The index has to go before its column can be dropped on the next line. Resume Next lets
        ' the step continue when no such index exists.
        db.Connection.Execute("DROP INDEX StrukturverzeichnisID ON Items")
        On Error GoTo 0

        db.Connection.Execute("ALTER TABLE Items DROP COLUMN StrukturverzeichnisID")

        ' Rows flagged with TopListFlag 1000 get type 1. Type 1 is the type that the node-name
        ' copy below and StartFillItemID treat as the item belonging to a node.
        db.Connection.Execute("UPDATE Items SET TypNum = 1 WHERE TopListFlag = 1000")

        Progress = "Append format field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' The column is created NOT NULL, and the UPDATE then sets 0 in every existing row.
        db.Connection.Execute("ALTER TABLE Items ADD COLUMN TextFormat SHORT NOT NULL;")
        db.Connection.Execute("UPDATE Items SET TextFormat = 0;")

        Progress = "Copy node name to list table"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' For type-1 items whose title differs from their node's name, the name is put in front of
        ' the title and the result is cut to 200 characters. Example: node "Contracts" with title
        ' "2019" becomes "Contracts - 2019". Titles equal to the name stay as they are. This has
        ' to run before the next step drops Strukturen.Name.
        db.Connection.Execute("UPDATE Items INNER JOIN Strukturen ON Items.ParentID = Strukturen.ID SET Items.VTitel = left$([Name] & ' - ' & [VTitel],200) WHERE (((Items.VTitel)<>[Name]) AND TypNum = 1);")

        Progress = "Remove node name field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        db.Connection.Execute("ALTER TABLE Strukturen DROP COLUMN Name")

        Progress = "Rename Node Table"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' From here on, SQL and RebuildBranch use the names Nodes, Pos and ReadOnly. The ReadOnly
        ' column is renamed again to NodeReadOnly in the TextStyleOK step.
        tab = cat.Tables("Strukturen")
        tab.Name = "Nodes"

        col = tab.Columns("OrderID")
        col.Name = "Pos"

        col = tab.Columns("NurLesen")
        col.Name = "ReadOnly"

        Progress = "Remove TOC ID field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        'Update 3.0: Multi Parents
        On Error Resume Next
        ' Both indexes are removed before the StrukturverzeichnisID column is dropped; either may
        ' be absent, so errors are ignored.
        db.Connection.Execute("DROP INDEX OwnerID ON Nodes")
        db.Connection.Execute("DROP INDEX StrukturverzeichnisID ON Nodes")
        On Error GoTo 0

        db.Connection.Execute("ALTER TABLE Nodes DROP COLUMN StrukturverzeichnisID")

        'Update 3.0: Multi Parents
        On Error Resume Next
        ' Items' primary key is removed here, ahead of the "Create item index" step, which makes
        ' GUID the primary index. A table can hold only one primary index.
        db.Connection.Execute("ALTER TABLE Items DROP CONSTRAINT PrimaryKey")
        On Error GoTo 0

        Progress = "Rename reference fields"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' A fresh catalog is bound before Items columns are read again, because the SQL DDL of the
        ' previous steps has changed that table.
        cat = New ADOX.Catalog
        cat.ActiveConnection = db.Connection

        tab = cat.Tables("Items")

        ' The old numeric ID survives as OldID. Its index keeps the name ID, which UpdateTxtIndex
        ' seeks on; the index and the column are dropped only after the TxtIndex links are
        ' rewritten.
        col = tab.Columns("ID")
        col.Name = "OldID"

        col = tab.Columns("VAnmerkung")
        col.Name = "Text"

        col = tab.Columns("VTitel")
        col.Name = "Title"

        col = tab.Columns("TypNum")
        col.Name = "DocType"

        col = tab.Columns("TM_Typ")
        col.Name = "TargetType"

        col = tab.Columns("NurLesen")
        col.Name = "ReadOnly"

        col = tab.Columns("Datum")
        col.Name = "RefDate"

        col = tab.Columns("Textmarke")
        col.Name = "Target"

        col = tab.Columns("Pfad")
        col.Name = "Path"

        col = tab.Columns("TopListFlag")
        col.Name = "SortPriority"

        Progress = "Create item GUID field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' colCopy has to be Nothing before the lookup below, because a failed lookup leaves the
        ' variable unchanged and Nothing is what selects the create branch.
        colCopy = Nothing

        GC.Collect()

        'Update 3.0: Multi Parents

        'In older version of the 4.0-Dev converter the autogenerated GUID will created in the
        'Field S_GUID. This may occure a error while convert database so will be check if field exists.
        On Error Resume Next
        colCopy = tab.Columns("s_GUID")
        On Error GoTo 0

        If colCopy Is Nothing Then
            colCopy = New ADOX.Column
            colCopy.ParentCatalog = cat
            colCopy.Name = "GUID"
            colCopy.Type = ADOX.DataTypeEnum.adGUID
            colCopy.Properties("Jet OLEDB:AutoGenerate").Value = True
            tab.Columns.Append(colCopy, ADOX.DataTypeEnum.adVarWChar)
        Else
            colCopy.Name = "GUID"
        End If

        Progress = "Create item index"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' GUID becomes the key of Items; Nodes.ItemGUID and TxtIndex.ItemGUID are filled with
        ' these values later.
        db.Connection.Execute("CREATE INDEX [GUID] ON Items ([GUID]) WITH PRIMARY")

        Progress = "Add ParentCount field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        db.Connection.Execute("ALTER TABLE Items ADD COLUMN ParentCount SHORT NOT NULL")
        db.Connection.Execute("UPDATE Items SET ParentCount = 1")

        Progress = "Remove ParentID index from items"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        On Error Resume Next
        ' Only the index is dropped. The ParentID column is still read by StartFillItemID and
        ' AddItemsAsNodes, and it is removed at the end only for non-replicable databases.
        db.Connection.Execute("DROP INDEX ParentID ON Items")
        On Error GoTo 0

        Progress = "Normalize Doc Types"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Null types become 0, so the mod, comparisons and provider mapping below always have a
        ' value to work on.
        db.Connection.Execute("UPDATE Items SET DocType = 0 WHERE DocType Is Null")

        Progress = "Merge file name and path field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' The "-" placeholders become Null first, so the merge below treats them as empty.
        db.Connection.Execute("UPDATE Items SET Dateiname = Null WHERE Dateiname = '-'")
        db.Connection.Execute("UPDATE Items SET Path = Null WHERE Path = '-'")
        ' A file name with no path moves into Path and is cleared. This keeps the next statement
        ' from appending it a second time.
        db.Connection.Execute("UPDATE Items SET Path = [Dateiname], Dateiname = Null WHERE (Path = '' OR Path Is Null) AND (Dateiname <> '' AND NOT Dateiname Is Null)")
        ' Path and file name are joined, except for types 256 and above and type 7, which keep
        ' only their path. Example: Path "C:\docs\" and Dateiname "a.doc" give "C:\docs\a.doc".
        db.Connection.Execute("UPDATE Items SET Items.Path = [Path] & [Dateiname] WHERE NOT ([Dateiname]) Is Null AND NOT Dateiname = '' AND DocType < 256 AND DocType <> 7")
        db.Connection.Execute("ALTER TABLE Items DROP COLUMN Dateiname")

        Progress = "Convert 'Path' in MEMO-Field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Changing the type takes four steps: the old column is renamed to free the name Path, a
        ' MEMO column Path is added, the values are copied over, and the copy is dropped.
        tab.Columns("Path").Name = "PathKopie"
        db.Connection.Execute("ALTER TABLE Items ADD COLUMN Path MEMO")
        db.Connection.Execute("UPDATE Items SET Path = PathKopie")
        db.Connection.Execute("ALTER TABLE Items DROP COLUMN PathKopie")

        col = New ADOX.Column
        col.ParentCatalog = cat
        col.Name = "Icon"
        col.Type = ADOX.DataTypeEnum.adLongVarBinary
        col.DefinedSize = 1200
        col.Attributes = ADOX.ColumnAttributesEnum.adColNullable
        tab.Columns.Append(col, ADOX.DataTypeEnum.adVarWChar)

        On Error Resume Next
        db.Connection.Execute("ALTER TABLE Items DROP COLUMN Farbe")
        On Error GoTo 0

        Progress = "Remove DocMask"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Keeps only the remainder below 2048, e.g. 2049 becomes 1, while 1024 stays 1024.
        db.Connection.Execute("UPDATE Items SET Items.DocType = (Items.DocType mod 2048)")
        db.Connection.Execute("UPDATE Items SET TargetType = 1 WHERE TargetType = 3")

        Progress = "Normalize empty strings"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Placeholder targets become Null, so the next step fills them by type like any other
        ' missing target.
        db.Connection.Execute("UPDATE Items SET Items.Target = Null WHERE Items.Target = '-'")

        Progress = "Normalize target types"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Each rule touches only rows whose TargetType is still Null, so the first matching rule
        ' wins. The final catch-all sets 0 on whatever is left.
        db.Connection.Execute("UPDATE Items SET TargetType = 1 WHERE DocType = 2 AND ([TargetType]) Is Null") 'html -> outlook
        db.Connection.Execute("UPDATE Items SET TargetType = 2 WHERE DocType = 3 AND ([TargetType]) Is Null") 'internet -> mailto
        db.Connection.Execute("UPDATE Items SET TargetType = 5 WHERE DocType = 1024 AND ([TargetType]) Is Null") 'outlook -> pop3-id
        db.Connection.Execute("UPDATE Items SET TargetType = 7 WHERE DocType = 512 AND ([TargetType]) Is Null") 'oe -> pop3-id
        db.Connection.Execute("UPDATE Items SET TargetType = 6 WHERE DocType = 4 AND ([TargetType]) Is Null") 'excel -> seite
        db.Connection.Execute("UPDATE Items SET TargetType = 9 WHERE DocType = 256 AND ([TargetType]) Is Null") 'document -> bookmark
        db.Connection.Execute("UPDATE Items SET TargetType = 0 WHERE ([TargetType]) Is Null") 'others -> none

        Progress = "Resetting node type if doc path missing"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Items with no path, other than types 1 and 512, become type 7 with no target.
        ' AddItemsAsNodes later turns type 7 into type 1 and gives those rows SortPriority 1000.
        db.Connection.Execute("UPDATE Items SET DocType = 7, TargetType = 0 WHERE DocType <> 1 AND DocType <> 512 AND ((Items.Path Is Null) OR (Items.Path = ''))")

        Progress = "Create Table 'Log'"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        Dim tblLog As New ADOX.Table

        cat.ActiveConnection = db.Connection

        tblLog.Name = "Log"
        cat.Tables.Append(tblLog)
        tblLog.Columns.Append("Date", 7)            'Date
        tblLog.Columns.Append("Action", 2)          'Integer
        tblLog.Columns.Append("Mode", 2)            'Integer
        tblLog.Columns.Append("User", 202, 30)      'String
        tblLog.Columns.Append("NodeID", 3)          'Long
        tblLog.Columns.Append("GUID", 72)           'GUID

        Progress = "Drop columns 'Anmerkung'"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        On Error Resume Next
        db.Connection.Execute("ALTER TABLE Nodes DROP COLUMN Anmerkung")
        On Error GoTo 0

        Progress = "Create Item ID field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Filled by FillItemID with the GUID of the node's type-1 item. AddItemsAsNodes also reads
        ' this column to decide which nodes to expand.
        db.Connection.Execute("ALTER TABLE Nodes ADD COLUMN ItemGUID GUID NOT NULL")

        Progress = "Create new ID field for TxtIndex"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Filled by UpdateTxtIndex from each row's RefID, before RefID is dropped.
        db.Connection.Execute("ALTER TABLE TxtIndex ADD COLUMN [ItemGUID] GUID NOT NULL")

        Progress = "Create new indexes for structure"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Supports the Nodes-to-Items join in the "Remove items with no nodes" step.
        db.Connection.Execute("CREATE INDEX ItemGUID ON Nodes (ItemGUID)")

        Progress = "Append 'Fertile' field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Every node that exists now is marked True; the list nodes added by AddItemsAsNodes get
        ' False. RebuildBranch counts children by this flag.
        db.Connection.Execute("ALTER TABLE Nodes ADD COLUMN [Fertile] BIT")
        db.Connection.Execute("UPDATE Nodes SET Fertile = True")

        Progress = "Append 'ListChildren' field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        db.Connection.Execute("ALTER TABLE Nodes ADD COLUMN [ListChildren] SHORT NOT NULL")
        db.Connection.Execute("UPDATE Nodes SET ListChildren = 0")

        Progress = "Append 'StructChildren' field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        db.Connection.Execute("ALTER TABLE Nodes ADD COLUMN [StructChildren] SHORT NOT NULL")
        db.Connection.Execute("UPDATE Nodes SET StructChildren = 0")

        ' Needs the Fertile, ListChildren, StructChildren and ItemGUID columns added above,
        ' because AddItemsAsNodes writes all of them into the new rows.
        StartFillItemID(db)

        Progress = "Rebuilding tree"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Renumbers Pos and recounts children a second time after StartFillItemID; the Boolean
        ' result is not used.
        DoRebuildTree(db)

        Progress = "Remove old structure indexes"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        On Error Resume Next
        ' The old indexes are dropped before the columns they cover; any index that is missing is
        ' ignored.
        db.Connection.Execute("DROP INDEX RefID ON TxtIndex")
        db.Connection.Execute("DROP INDEX [ID] ON Items")
        db.Connection.Execute("DROP INDEX OrderID ON Nodes")
        On Error GoTo 0

        Progress = "Remove old ID fields"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' OldID and RefID have been used up by UpdateTxtIndex, so they can go now.
        db.Connection.Execute("ALTER TABLE Items DROP COLUMN OldID")
        db.Connection.Execute("ALTER TABLE TxtIndex DROP COLUMN RefID")

        If Not db.Replicable Then
            db.Connection.Execute("ALTER TABLE Items DROP COLUMN ParentID")
        End If

        tab = Nothing

        GC.Collect()

        Progress = "Change AutoIncrement for Nodes to Random"
        db.ProgressUI.UpdateProgress(1)

        ' tab was released above, so the Nodes table is looked up again from the same catalog.
        tab = cat.Tables("Nodes")

        col = tab.Columns("ID")
        col.Properties("Default").Value = "GenUniqueID()"
        col.Properties.Refresh()

        'Provider
        Progress = "Create Provider Field"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Every item starts with provider 1 and is then reassigned by type. Type 1024 becomes type
        ' 6 only after its provider has been set to 2, because that provider statement selects
        ' rows by the old type. Example: DocType 1024 ends as Provider 2, DocType 6.
        db.Connection.Execute("ALTER TABLE Items ADD COLUMN Provider SHORT NOT NULL;")
        db.Connection.Execute("UPDATE Items SET Provider = 1;")

        db.Connection.Execute("UPDATE Items SET Provider = 0 WHERE DocType = 1;")
        db.Connection.Execute("UPDATE Items SET Provider = 2 WHERE DocType = 1024;")
        db.Connection.Execute("UPDATE Items SET Provider = 3 WHERE DocType = 128;")
        db.Connection.Execute("UPDATE Items SET Provider = 4 WHERE DocType = 512;")
        db.Connection.Execute("UPDATE Items SET Provider = 5 WHERE DocType = 256;")
        db.Connection.Execute("Update Items SET DocType = 6 WHERE DocType = 1024;")

        'Mark Structure Elements
        Progress = "Mark structure elements"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' At this point Fertile still separates the original nodes (True) from the list nodes
        ' added by AddItemsAsNodes (False). That split is copied into StructElem and ListElem
        ' before the last step sets every Fertile to True.
        db.Connection.Execute("ALTER TABLE Nodes ADD COLUMN [StructElem] BIT NOT NULL;")
        db.Connection.Execute("ALTER TABLE Nodes ADD COLUMN [ListElem] BIT NOT NULL;")
        db.Connection.Execute("UPDATE Nodes SET [StructElem] = [Fertile], [ListElem] = NOT [Fertile];")

        Progress = "Drop column 'HasChildren'"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' HasChildren was still written by AddItemsAsNodes, so it can only be dropped after that
        ' has run.
        db.Connection.Execute("ALTER TABLE Nodes DROP COLUMN HasChildren")

        Progress = "Remove items with no nodes"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Deletes every item that no Nodes row references through ItemGUID.
        db.Connection.Execute("DELETE Items.* FROM Nodes RIGHT JOIN Items ON Nodes.ItemGUID = Items.GUID WHERE Nodes.ItemGUID Is Null;")

        Progress = "Mark all nodes as fertile"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        db.Connection.Execute("UPDATE Nodes SET [Fertile] = TRUE")

All40:

        Progress = "Set Structure text styles"
        ' ConvertTextStyle sets db.CSS and mStyle, and both are read by ConvertTextFormats, so
        ' this call has to come first.
        ConvertTextStyle(db, Progress)

        Progress = "Convert RTF or plain-text to HTML"
        ConvertTextFormats(db, Progress)

        ' A single update of 5 covers both text conversion steps.
        db.ProgressUI.UpdateProgress(5)
        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

TextStyleOK:
        Progress = "Rename Readonly Field"
        ' Uses the catalog bound at the start of cv40, which is also the one a jump to this label
        ' has.
        cat.Tables("Nodes").Columns("ReadOnly").Name = "NodeReadOnly"
        db.ProgressUI.UpdateProgress(1)

        ' Only the progress label; the version values are written after RTMOK, so every entry path
        ' writes them.
        Progress = "Update version number"
        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

RTMOK:
        Progress = "Create Source Text Field"
        db.Connection.Execute("ALTER TABLE Items ADD COLUMN SourcePath MEMO")
        db.ProgressUI.UpdateProgress(1)

        Progress = "Create Source Provider Field"
        ' The DEFAULT covers new rows, and the UPDATE sets 0 in the rows that already exist.
        db.Connection.Execute("ALTER TABLE Items ADD COLUMN SourceProvider SHORT NOT NULL DEFAULT 0")
        db.Connection.Execute("UPDATE Items SET SourceProvider = 0;")

        db.ProgressUI.UpdateProgress(1)

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Written only after every step on the chosen path has run, so a conversion that stops
        ' earlier leaves the previous DBVersion in place.
        db.SetValueT("DBVersion", "4.0.0.162")
        db.SetValueT("MinViewerVersion", "4.0.0.162")

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

        'End UI
        db.ProgressUI.EndUI()

    End Sub

    ''' <summary>
    ''' Built by ConvertTextStyle and read by ConvertRtf2Html, which applies its font family and
    ''' size to each pasted text.
    ''' </summary>
    Private mStyle As Style
    ''' <summary>
    ''' Maps a colour's ARGB integer to a KnownColor name; filled by InitKnowColorsDic.
    ''' </summary>
    Private KnownColorsDic As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Turns the database's stored text settings into a Style and stores its stylesheet text in
    ''' db.CSS. Font size and paragraph spacing are taken only when greater than zero. Colours are
    ''' taken only when non-zero and equal to the ARGB value of a named colour; anything else keeps
    ''' the Style's own value.
    ''' </summary>
    Private Sub ConvertTextStyle(ByRef db As DbMain, ByVal progressText As String)

        InitKnowColorsDic()
        ' Loads the stored font and colours into the properties read below.
        db.ResyncAttributes()

        mStyle = New Style

        'base font style
        If Not IsDBNull(db.TxtFontSize) And db.TxtFontSize > 0 Then
            ' The stored point size is converted by Style.PointToHtmlFontSize before it is
            ' assigned.
            mStyle.FontSize = Style.PointToHtmlFontSize(db.TxtFontSize)
        End If

        If Not db.TxtFontFamily Is Nothing And Not IsDBNull(db.TxtFontFamily) Then
            mStyle.FontFamily = db.TxtFontFamily
        End If

        'base text style
        If Not IsDBNull(db.TxtColor) And Not db.TxtColor = 0 Then
            ' A colour is matched on its exact integer value; a value with no entry in
            ' KnownColorsDic leaves the Style's own colour.
            If KnownColorsDic.ContainsKey(db.TxtColor) Then
                mStyle.Color = System.Drawing.Color.FromName(KnownColorsDic.Item(db.TxtColor))
            End If
        End If

        If Not IsDBNull(db.TxtBkColor) And Not db.TxtBkColor = 0 Then
            If KnownColorsDic.ContainsKey(db.TxtBkColor) Then
                mStyle.BackGroundColor = System.Drawing.Color.FromName(KnownColorsDic.Item(db.TxtBkColor))
            End If
        End If

        'base paragraph style

        If Not IsDBNull(db.TxParagraphSpacing) And db.TxParagraphSpacing > 0 Then
            ' The spacing is copied as the stored number, with no unit conversion.
            mStyle.MarginBottom = CInt(db.TxParagraphSpacing)
        End If

        ' ConvertTextFormats writes this text to a temporary file, and the browser page links to
        ' that file.
        Dim s As String = Style.GetStyleSheetString(mStyle)

        db.CSS = s

    End Sub

    ''' <summary>
    ''' Fills KnownColorsDic from every KnownColor name. System colours are skipped, and when two
    ''' names share an ARGB value, such as Aqua and Cyan, only the first one GetNames returns is
    ''' kept.
    ''' </summary>
    Private Sub InitKnowColorsDic()
        Dim names() As String = System.[Enum].GetNames(GetType(System.Drawing.KnownColor))
        Dim c As System.Drawing.Color 'the color struct wich should be added to the dic


        KnownColorsDic = New Dictionary(Of Integer, String)
        For Each name As String In names
            c = System.Drawing.Color.FromName(name)
            'do not add a new System color with the same RGB 
            If Not c.IsSystemColor Then
                If Not KnownColorsDic.ContainsKey(c.ToArgb) Then
                    KnownColorsDic.Add(c.ToArgb, c.Name)

                End If
            End If
        Next

    End Sub

    'Convert RTF or plain text to HTML
    Public FailedValuesByConverting As Integer = 0
    ''' <summary>
    ''' AllConvertedRows counts every Items row visited, including rows whose Text is Null.
    ''' FailedValuesByConverting counts rows where the HTML conversion gave nothing while the text
    ''' itself was not blank.
    ''' </summary>
    Public AllConvertedRows As Integer = 0


    ''' <summary>
    ''' Rewrites every Items.Text as HTML. Each value goes through ConvertRtf2Html and
    ''' HtmlPasteHelper.PrepareHtml. When that yields nothing, the text is read through a
    ''' RichTextBox and turned into HTML by Util.PlainText2HTML. The conversion works through the
    ''' clipboard, so its contents are saved first and put back at the end.
    ''' </summary>
    Private Sub ConvertTextFormats(ByRef db As DbMain, ByVal progressText As String)
        Dim previousClip As System.Windows.Forms.DataObject
        Dim ui As IProgressUI = db.ProgressUI
        Dim rs As ADODB.Recordset = db.CreateGenericRS
        ' The table is opened directly and values are assigned to Fields. No Update call follows;
        ' ADO saves the pending row edits as the cursor moves on with MoveNext.
        rs.Open("Items", , , , ADODB.CommandTypeEnum.adCmdTableDirect)

        previousClip = System.Windows.Forms.Clipboard.GetDataObject

        Dim t As System.Windows.Forms.RichTextBox = New System.Windows.Forms.RichTextBox

        ' The stylesheet is written to a fixed temporary file, and every browser page created by
        ' ConvertRtf2Html links to it.
        Dim CSSpath As String = FileIO.SpecialDirectories.Temp & "\cnvtmpstl.css"
        Using FWriter As New System.IO.StreamWriter(CSSpath)
            FWriter.Write(db.CSS)
            FWriter.Close()
        End Using

        Try
            ' MoveFirst is called only when the recordset has rows; an empty table skips the loop.
            If Not (rs.EOF And rs.BOF) Then rs.MoveFirst()
            Do Until rs.EOF Or rs.BOF
                Dim RTFText As String
                If Not IsDBNull(rs.Fields("Text").Value) Then
                    Trace.WriteLine("Converting: " & CStr2(rs.Fields("Title").Value))

                    RTFText = CStr(rs.Fields("Text").Value)
                    Dim NewText As String = ""


                    ' Once VistaProblemOccurred is set, every later row skips the browser, keeps
                    ' NewText empty and takes the plain-text path below.
                    If Not VistaProblemOccurred Then
                        NewText = HtmlPasteHelper.PrepareHtml(ConvertRtf2Html(RTFText, CSSpath))

                        If VistaProblemOccurred Then
                            ' OK keeps the conversion going with plain text for the remaining
                            ' rows; any other answer cancels the whole conversion.
                            If AppServices.MsgBox2(db.Window, languages.Languages.GetString("AlertUacConversionBug"), _
                                        MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, languages.Languages.GetString("AlertUacConversionBugTitle")) <> MsgBoxResult.Ok Then
                                Throw New ConversionCancelledException(languages.Languages.GetString("AlertUacConversionBug"))
                            End If
                        End If
                    End If

                    ' Fallback path. Example: the browser returns "" for "{\rtf1 Hello}"; the
                    ' RichTextBox yields "Hello", the failure count goes up, and the HTML built
                    ' from "Hello" is stored. Blank text is not counted as a failure.
                    If Not RTFText = Nothing And (NewText = Nothing Or NewText = "") Then
                        t.Rtf = RTFText
                        Dim strTmp As String = t.Text
                        If Not Util.IsBlank(strTmp) Then
                            FailedValuesByConverting += 1
                            'to ensure, that fields which could be translated are not considered
                        End If
                        rs.Fields("Text").Value = Util.PlainText2HTML(strTmp)

                    Else
                        rs.Fields("Text").Value = NewText
                    End If
                End If

                ' Cancel is checked after each row, so a long table can be stopped part-way.
                AllConvertedRows += 1
                If Not ui Is Nothing Then
                    If ui.QueryCancel Then
                        Throw New ConversionCancelledException("Convert RTF or plain-text to HTML")
                    End If
                End If

                rs.MoveNext()
            Loop

            Trace.WriteLine("manager.convert40.rtfhtml.failed.fields - " + FailedValuesByConverting.ToString)
        Finally
            ' Errors while closing are swallowed so that an exception from the loop is the one
            ' that propagates.
            Try
                rs.Close()
            Catch ex As Exception

            End Try
        End Try
        ' An empty clipboard reads as Nothing under Mono, and there is nothing to put back then.
        If previousClip IsNot Nothing Then System.Windows.Forms.Clipboard.SetDataObject(previousClip)

    End Sub

    ''' <summary>
    ''' Runs the tree phase. FillItemID copies each node's type-1 item GUID into ItemGUID.
    ''' AddItemsAsNodes then adds a list node for every other item under its former parent. After
    ''' that, UpdateTxtIndex relinks text index rows to item GUIDs and DoRebuildTree renumbers
    ''' positions and counts children. The loops at the start and end spin until the connection
    ''' reports open.
    ''' </summary>
    Private Sub StartFillItemID(ByRef db As DbMain)
        Dim tabNodes, tabNodes2 As New ADODB.Recordset
        Dim tabItemsNodeInfo As New ADODB.Recordset
        Dim tabData As ADODB.Recordset
        Dim val As Object

        Do While db.Connection.State <> ADODB.ObjectStateEnum.adStateOpen
        Loop

        Progress = "Set new item IDs"

        ' A keyset cursor lets FillItemID search this set again from MoveFirst for every node.
        With tabItemsNodeInfo
            .ActiveConnection = db.Connection
            .CursorType = ADODB.CursorTypeEnum.adOpenKeyset
            .LockType = ADODB.LockTypeEnum.adLockReadOnly
            .Open("SELECT * FROM Items WHERE DocType = 1")
        End With

        ' Only nodes below the DBRoot node are visited, recursively; nodes outside that subtree
        ' are never linked.
        With tabNodes
            .ActiveConnection = db.Connection
            .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
            .LockType = ADODB.LockTypeEnum.adLockPessimistic

            val = db.GetValueN("DBRoot")
            .Open("SELECT * FROM Nodes WHERE ParentID = " & CInt2(val))
        End With

        FillItemID(db, tabNodes, tabItemsNodeInfo)

        Progress = "Add items as nodes"

        ' tabNodes2 is not opened here. AddItemsAsNodes receives it as tabItemsRef and opens it on
        ' Items for each node. tabData, an open recordset on all Nodes, is passed as rsNodes2 and
        ' receives the new list nodes.
        With tabNodes2
            .ActiveConnection = db.Connection
            .CursorType = ADODB.CursorTypeEnum.adOpenKeyset
            .LockType = ADODB.LockTypeEnum.adLockPessimistic
        End With

        ' FillItemID left tabNodes at EOF, so it is reopened on the root's children for the second
        ' pass.
        tabNodes.Close()

        val = db.GetValueN("DBRoot")
        tabNodes.Open("SELECT * FROM Nodes WHERE ParentID = " & CInt2(val))

        tabData = db.CreateGenericRS()
        tabData.Open("SELECT * FROM Nodes")
        AddItemsAsNodes(db, tabNodes, tabNodes2, tabData)

        Progress = "Update IDs in TxtIndex"
        ' Has to run while Items still has OldID with its ID index and TxtIndex still has RefID.
        UpdateTxtIndex(db)

        ' Recounts children now that the list nodes exist, and renumbers Pos so the new nodes
        ' follow the existing ones.
        DoRebuildTree(db)

        tabNodes.Close()
        tabItemsNodeInfo.Close()

        Do While db.Connection.State <> ADODB.ObjectStateEnum.adStateOpen
        Loop

    End Sub

    ''' <summary>
    ''' Depth-first walk over the nodes in tabNodes. For each node it looks up the first type-1 item
    ''' whose ParentID is the node's ID, stores that item's GUID in the node's ItemGUID, and then
    ''' recurses into the node's children through a recordset opened for that node. Example: node 12
    ''' with a type-1 item of GUID g gets ItemGUID g; further type-1 items under node 12 are not
    ''' used. Recursion depth equals tree depth.
    ''' </summary>
    Private Sub FillItemID(ByVal db As DbMain, ByRef tabNodes As ADODB.Recordset, ByRef tabItemsNodeInfo As ADODB.Recordset)

        Dim tab As New ADODB.Recordset

        With tabNodes
            Do Until .EOF Or .BOF

                ' Find searches forward from the current row, so the search is restarted from the
                ' first row for every node.
                tabItemsNodeInfo.MoveFirst()
                tabItemsNodeInfo.Find("ParentID=" & CLng(tabNodes.Fields("ID").Value))
                If Not tabItemsNodeInfo.EOF Then
                    tabNodes.Fields("ItemGUID").Value = tabItemsNodeInfo.Fields("GUID").Value
                    tabNodes.Update()
                End If

                With tab
                    .ActiveConnection = tabNodes.ActiveConnection
                    .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
                    .LockType = ADODB.LockTypeEnum.adLockPessimistic
                    .Open("SELECT * FROM Nodes WHERE ParentID = " & CLng(tabNodes.Fields("ID").Value))
                End With

                FillItemID(db, tab, tabItemsNodeInfo)

                tab.Close()

                .MoveNext()
            Loop
            If db.ProgressUI.QueryCancel() Then
                Throw New ConversionCancelledException(Progress)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Depth-first walk that first handles a node's children and then the node's own items. Each
    ''' item that is not type 1 gets a new Nodes row under the same parent, with Fertile False, no
    ''' children and Pos Integer.MaxValue; the item's ParentID is then set to 0. The link from then
    ''' on runs only through Nodes.ItemGUID. The query's ORDER BY decides the order in which the new
    ''' rows are added.
    ''' </summary>
    Private Sub AddItemsAsNodes(ByVal db As DbMain, ByRef tabNodes As ADODB.Recordset, ByRef tabItemsRef As ADODB.Recordset, ByRef rsNodes2 As ADODB.Recordset)

        Dim tab As New ADODB.Recordset
        Dim ofs As Integer
        Dim ST As String


        Dim filename As String
        Dim ex As Exception

        With tabNodes
            Do Until .EOF Or .BOF

                ' A node without ItemGUID is skipped along with its whole subtree: neither its
                ' items nor its children's items are added.
                If IsDBNull(tabNodes.Fields("ItemGUID").Value) = True Then
                    GoTo NextNode
                End If

                With tab
                    .ActiveConnection = tabNodes.ActiveConnection
                    .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
                    .LockType = ADODB.LockTypeEnum.adLockPessimistic
                    .Open("SELECT * FROM Nodes WHERE ParentID = " & CLng(tabNodes.Fields("ID").Value))
                End With

                AddItemsAsNodes(db, tab, tabItemsRef, rsNodes2)

                tab.Close()

                tabItemsRef.Open("SELECT * FROM Items WHERE (NOT DocType = 1) AND ParentID = " & CLng(tabNodes.Fields("ID").Value) & " ORDER BY SortPriority DESC, ReadOnly ASC, RefDate ASC, Title ASC, DocType ASC, Path ASC, Target ASC")

                ' The keyset cursor reports a row count, so a node with no such items skips the
                ' inner loop and keeps its HasChildren value.
                If tabItemsRef.RecordCount > 0 Then

                    tabItemsRef.MoveFirst()
                    Do Until tabItemsRef.EOF

                        rsNodes2.AddNew()
                        rsNodes2.Fields("ItemGUID").Value = tabItemsRef.Fields("GUID").Value
                        rsNodes2.Fields("ReadOnly").Value = tabItemsRef.Fields("ReadOnly").Value
                        rsNodes2.Fields("HasChildren").Value = False
                        rsNodes2.Fields("Fertile").Value = False
                        rsNodes2.Fields("ListChildren").Value = 0
                        rsNodes2.Fields("StructChildren").Value = 0
                        rsNodes2.Fields("Pos").Value = Integer.MaxValue
                        rsNodes2.Fields("ParentID").Value = tabItemsRef.Fields("ParentID").Value

                        ' A blank title is replaced by the result of fso.GetFileName on Path. If
                        ' that gives nothing, the Path text itself is used, and with no path at
                        ' all a localized text is used. Example: Path "C:\docs\report.doc" gives
                        ' "report.doc".
                        If Trim(CStr2(tabItemsRef.Fields("Title").Value)) = "" Then

                            ST = CStr2(tabItemsRef.Fields("Path").Value)

                            If ST = "" Then
                                ST = languages.Languages.GetString("ConvertNoTitleDoc")
                            Else
                                Try
                                    filename = fso.GetFileName(ST)
                                Catch ex
                                'Perhaps path is not valid so do nothing
                                End Try

                                If Not filename = "" Then
                                    ST = filename
                                End If
                            End If

                            tabItemsRef.Fields("Title").Value = ST
                        End If

                        ' Type 7 items become type 1 with SortPriority 1000. Their Pos starts at
                        ' 1073741823.5 and grows by 10 for each one, so RebuildBranch's ORDER BY
                        ' Pos puts them after lower positions and before the Integer.MaxValue
                        ' rows. ofs starts at 0 in each call.
                        If CInt2(tabItemsRef.Fields("DocType").Value) = 7 Then
                            tabItemsRef.Fields("DocType").Value = 1

                            rsNodes2.Fields("pos").Value = 1073741823.5 + ofs
                            ofs = ofs + 10

                            tabItemsRef.Fields("SortPriority").Value = 1000
                        End If

                        rsNodes2.Update()
                        tabItemsRef.Fields("ParentID").Value = 0
                        tabItemsRef.MoveNext()
                    Loop
                    ' Written without an Update call; ADO saves it when MoveNext moves the node
                    ' cursor on.
                    tabNodes.Fields("HasChildren").Value = True


                End If

                tabItemsRef.Close()

NextNode:
                .MoveNext()
            Loop
            If db.ProgressUI.QueryCancel() Then
                Throw New ConversionCancelledException(Progress)
            End If
        End With

    End Sub

    ''' <summary>
    ''' For each TxtIndex row with a RefID, seeks the Items row whose index ID matches it and copies
    ''' that row's GUID into ItemGUID. Seek works here because both tables are opened directly and
    ''' Items has Index set. When no row matches, reading GUID raises an error that Resume Next
    ''' skips, so ItemGUID keeps its current value.
    ''' </summary>
    Private Sub UpdateTxtIndex(ByRef db As DbMain)
        Dim rs, rs2 As ADODB.Recordset

        rs = db.CreateGenericRS()
        rs.Open("TxtIndex", , , , ADODB.CommandTypeEnum.adCmdTableDirect)

        rs2 = db.CreateGenericRS()
        rs2.Open("Items", , , , ADODB.CommandTypeEnum.adCmdTableDirect)
        rs2.Index = "ID"

        Do Until rs.EOF Or rs.BOF

            If Not IsDBNull(rs.Fields("RefID").Value) Then
                rs2.Seek(rs.Fields("RefID"), ADODB.SeekEnum.adSeekFirstEQ)
                'Corrupted indexes make error in replace string
                On Error Resume Next
                rs.Fields("ItemGUID").Value = rs2.Fields("GUID").Value
                On Error GoTo 0
            End If

            rs.MoveNext()
        Loop

        rs.Close()
        rs2.Close()
    End Sub

    Private Function DoRebuildTree(ByRef db As DbMain) As Boolean
        On Error GoTo ErrMain

        Dim tabNodes As New ADODB.Recordset
        Dim tab As ADODB.Recordset

        With tabNodes
            tab = tabNodes
            .ActiveConnection = db.Connection
            .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
            .LockType = ADODB.LockTypeEnum.adLockPessimistic

            RebuildBranch(db, tab, CInt2(db.GetValueN("DBRoot")))

            .Close()
        End With

        Return True

ErrMain:
        Return False
    End Function

    ''' <summary>
    ''' Opens the children of the parent ordered by Pos and renumbers them 10, 20, 30 in that order.
    ''' It counts Fertile children as structure and the rest as list, recurses with each child as
    ''' the new parent, and finally writes both counts to the parent's row. With new_parentID 0 the
    ''' parent's own ID is read from tabParent. Example: children at Pos 5, 7 and 2147483647 with
    ''' Fertile True, True, False become 10, 20, 30, and the parent gets StructChildren 2 and
    ''' ListChildren 1.
    ''' </summary>
    Private Sub RebuildBranch(ByVal db As DbMain, ByVal tabParent As ADODB.Recordset, _
                                Optional ByVal new_parentID As Long = 0)

        Dim tab As New ADODB.Recordset
        Dim tmppos As Integer
        Dim nList As Integer
        Dim nStruct As Integer

        Dim oldParentID As Long

        If new_parentID = 0 Then
            oldParentID = tabParent.Fields("ID").Value
        Else
            oldParentID = new_parentID
        End If

        With tab
            .ActiveConnection = tabParent.ActiveConnection
            .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
            .LockType = ADODB.LockTypeEnum.adLockPessimistic
            .Open("SELECT * FROM Nodes WHERE ParentID = " & oldParentID & " ORDER BY Pos")
        End With

        Do Until tab.EOF Or tab.BOF
            tmppos = tmppos + 10
            ' Pos is set before the recursive call, so the child's Update inside that call saves
            ' the new Pos together with its counts.
            tab.Fields("Pos").Value = tmppos
            If tab.Fields("Fertile").Value = True Then
                nStruct = nStruct + 1
            Else
                nList = nList + 1
            End If
            RebuildBranch(db, tab)
            tab.MoveNext()
        Loop

        If (tabParent.State And ADODB.ObjectStateEnum.adStateOpen) > 0 Then
            tabParent.Fields("StructChildren").Value = nStruct
            tabParent.Fields("ListChildren").Value = nList
        End If

        If (tabParent.State And ADODB.ObjectStateEnum.adStateOpen) > 0 Then
            tabParent.Update()
        End If

        tab.Close()

        If db.ProgressUI.QueryCancel() Then
            Throw New ConversionCancelledException(Progress)
        End If

    End Sub
#Region " Converting RTF to HTML "

    ''' <summary>
    ''' Passed to HtmlPasteHelper.PerformWbPaste on every paste. Once it is True, ConvertTextFormats
    ''' stops using the browser for the remaining rows, and ConvertDatabase40 clears it for the next
    ''' database.
    ''' </summary>
    Public VistaProblemOccurred As Boolean

    'this method inits the browser with the correct stylesheet
    Private Sub InitBrowser(ByVal wb As System.Windows.Forms.WebBrowser, ByVal StyleSheetPath As String)

        ' With navigation and drops disabled, the page stays as written. It is loaded once,
        ' switched to edit mode, and then loaded again with the same content.
        wb.AllowNavigation = False
        wb.AllowWebBrowserDrop = False

        wb.DocumentText = _
                    "<html><head><meta http-equiv=""content-type"" content=""text/html; charset=UTF-8"">" & _
                  "<link rel= StyleSheet href= """ & StyleSheetPath & """></head>" & _
                  "<body><p>&nbsp;</p></body></html>"

        ' Without a browser engine (as under Mono) there is no document to switch to edit mode.
        If wb.Document IsNot Nothing Then wb.Document.ExecCommand("EditMode", False, Nothing)


        wb.DocumentText = _
                  "<html><head><meta http-equiv=""content-type"" content=""text/html; charset=UTF-8"">" & _
                  "<link rel= StyleSheet href= """ & StyleSheetPath & """></head>" & _
                  "<body><p>&nbsp;</p></body></html>"

    End Sub

    'this method converts RTF to HTML in the WebBrowser object
    Private Function ConvertRtf2Html(ByVal rtf As String, ByVal StyleSheetPath As String) As String
        ' Uses a new browser for each call, disposed when the Using block ends. The text is placed
        ' on the clipboard, pasted into the editable page, and given mStyle's font family and
        ' size; the body's inner HTML is returned. The page links the stylesheet file written by
        ' ConvertTextFormats. mStyle has to be set by ConvertTextStyle before this runs.
        Using WebBr As New System.Windows.Forms.WebBrowser
            InitBrowser(WebBr, StyleSheetPath)
            ' Without a browser engine nothing can be pasted: "" makes the caller take the note's
            ' plain text instead.
            If WebBr.Document Is Nothing Then Return ""

            ' Text starting with "{\rtf" in any letter case goes on the clipboard as RTF; anything
            ' else goes on as Unicode text and is pasted as plain text.
            If rtf.StartsWith("{\rtf", StringComparison.OrdinalIgnoreCase) Then
                Windows.Forms.Clipboard.SetData(Windows.Forms.DataFormats.Rtf, rtf)
            Else
                Windows.Forms.Clipboard.SetData(Windows.Forms.DataFormats.UnicodeText, rtf)
            End If

            ' A single pass of message processing, with no waiting loop. A page that has not
            ' finished loading after it makes the function return "".
            System.Windows.Forms.Application.DoEvents()

            ' If the page is not loaded yet, nothing is pasted and "" makes the caller take the
            ' note's plain text, not the placeholder paragraph from InitBrowser.
            If WebBr.ReadyState = Windows.Forms.WebBrowserReadyState.Complete Then

                HtmlPasteHelper.PerformWbPaste(WebBr, VistaProblemOccurred)

                WebBr.Document.ExecCommand("SelectAll", False, Nothing)
                ' Everything is selected first, so the database's base font family and size
                ' replace whatever fonts the pasted text carried.
                WebBr.Document.ExecCommand("FontName", False, mStyle.FontFamily)
                WebBr.Document.ExecCommand("FontSize", False, mStyle.FontSize)
                ' The caller passes this markup through HtmlPasteHelper.PrepareHtml before storing
                ' it.
                Return WebBr.Document.Body.InnerHtml
            End If
            Return ""
        End Using

    End Function

#End Region

End Module
