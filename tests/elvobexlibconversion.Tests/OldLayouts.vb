''' <summary>
''' Structure files in the layouts older versions wrote, as the converters of part 003 read them.
''' Each holds the node "Letters" with its child "Smith", a note on each, and a web link listed
''' under "Letters".
''' </summary>
Friend Module OldLayouts

    ''' <summary>
    ''' The version markers of the layouts, oldest first: the VersionDT date of a file before 3.0,
    ''' then the DBVersion of a later one.
    ''' </summary>
    Friend ReadOnly Markers As String() = {"1999.1", "2001.1", "2001.2", "3.0.0.59", "3.5.0.1", "4.0.0.100", "4.0.0.150"}

    ''' <summary>
    ''' Opens the file through the Jet 4.0 OLE DB provider; the caller closes the connection.
    ''' </summary>
    Friend Function Open(ByVal path As String) As ADODB.Connection
        Dim c As New ADODB.Connection With {.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path}
        c.Open()
        Return c
    End Function

    ''' <summary>Writes the file of the layout that marker names.</summary>
    Friend Sub Create(ByVal path As String, ByVal marker As String)
        ' Indexes 0 to 3 use the tables before 3.5, and 4 to 6 those from 3.5 on. A marker not in
        ' the list gives -1, and so the oldest tables.
        Dim v As Integer = Array.IndexOf(Markers, marker)
        ' Any earlier file at path is cut to zero bytes before the statements run on it.
        File.WriteAllBytes(path, New Byte() {})
        Dim c As ADODB.Connection = Open(path)
        ' The statements run in list order, so each table exists before rows go into it.
        For Each s As String In If(v < 4, Before35(v, marker), From35(v, marker))
            c.Execute(s)
        Next
        c.Close()
    End Sub

    ''' <summary>The tables Strukturen and Verknuepfungsdaten, as the layouts 1.1 to 3.0 hold them.</summary>
    Private Function Before35(ByVal v As Integer, ByVal marker As String) As List(Of String)
        ' v12, v20 and v30 are true from index 1, 2 and 3 on. Each column or row that belongs to a
        ' later layout is added only when its flag is set.
        Dim v12 As Boolean = v >= 1, v20 As Boolean = v >= 2, v30 As Boolean = v >= 3
        ' Names the trailing columns of each link insert: TypNum, NurLesen and TopListFlag from
        ' index 2; Type and TopListFlag at index 1; Type alone at index 0.
        Dim note As String = If(v20, "TypNum, NurLesen, TopListFlag", If(v12, "Type, TopListFlag", "Type"))
        Dim sql As New List(Of String) From {
            "CREATE TABLE VersionDT (Version TEXT(20)" & If(v20, ", Passwort TEXT(20)", "") & ")",
            "CREATE TABLE Information (ID COUNTER, Parameter TEXT(255), Wert1 TEXT(255), Wert2 MEMO, Wert3 INTEGER" & If(v30, ", [Binary] LONGBINARY", "") & ")",
            "CREATE TABLE Inhaltsverzeichnis (ID COUNTER, Name TEXT(255), Type INTEGER" & If(v20, ", NurLesen SHORT", "") & ")",
            "CREATE TABLE Pruefungspunkte (ID COUNTER)",
            "CREATE TABLE Faelle (ID COUNTER)",
            "INSERT INTO Information (Parameter, Wert3) VALUES ('txtColor', -65536)",
            "CREATE TABLE Strukturen (ID COUNTER, Name TEXT(255), ParentID INTEGER, OrderID DOUBLE, StrukturverzeichnisID INTEGER" &
                If(v12, "", ", Anmerkung MEMO") & If(v20, ", NurLesen SHORT", "") & If(v30, ", HasChildren BIT", "") & ")",
            "CREATE TABLE Verknuepfungsdaten (ID COUNTER, ParentID INTEGER, StrukturverzeichnisID INTEGER, Dateiname TEXT(255), Pfad TEXT(255), Textmarke TEXT(255)" &
                If(v30, "", ", Farbe INTEGER") & If(v20, ", TypNum INTEGER, TM_Typ INTEGER, NurLesen SHORT, VTitel TEXT(200)", ", Type TEXT(50)") &
                If(v12, ", TopListFlag INTEGER, VAnmerkung MEMO, Datum DATETIME", "") & ")",
            "INSERT INTO Strukturen (ID, Name, ParentID, OrderID, StrukturverzeichnisID) VALUES (2, 'Letters', " & If(v30, 1, 0) & ", 1, 1)",
            "INSERT INTO Strukturen (ID, Name, ParentID, OrderID, StrukturverzeichnisID) VALUES (3, 'Smith', 2, 1, 1)",
            "INSERT INTO Verknuepfungsdaten (ID, ParentID, StrukturverzeichnisID, Dateiname, Pfad, Textmarke, " & note & ") VALUES (7, 2, 1, '-', 'http://example.org/', '-', " &
                If(v20, "1024, 0, 0", If(v12, "'URL', 0", "'URL'")) & ")"}
        ' From index 1 the notes are rows of Verknuepfungsdaten under their nodes. At index 0 they
        ' sit in the Anmerkung column of Strukturen.
        If v12 Then
            For Each n As String() In {({"2", "Letters to customers"}), ({"3", "Smith and Sons"})}
                ' The note ID is the node id with 0 appended, so node 2 gets note 20 with ParentID
                ' 2, and node 3 gets note 30.
                sql.Add("INSERT INTO Verknuepfungsdaten (ID, ParentID, StrukturverzeichnisID, Dateiname, Pfad, Textmarke, VAnmerkung, " & note & ") VALUES (" & n(0) & "0, " & n(0) &
                        ", 1, '-', '-', '-', '" & n(1) & "', " & If(v20, "1, 0, 1000", "'Anmerkung', 1000") & ")")
            Next
            ' Copies each row's note into VTitel; the link row, which has no note, gets none.
            If v20 Then sql.Add("UPDATE Verknuepfungsdaten SET VTitel = VAnmerkung")
        Else
            sql.Add("UPDATE Strukturen SET Anmerkung = 'Letters to customers' WHERE ID = 2")
            sql.Add("UPDATE Strukturen SET Anmerkung = 'Smith and Sons' WHERE ID = 3")
        End If
        ' From index 2, every node gets an explicit NurLesen of 0.
        If v20 Then sql.Add("UPDATE Strukturen SET NurLesen = 0")
        ' Only the 3.0 layout has a Root node 1, which the Letters insert above uses as parent. It
        ' also has a keyword index whose entry points at RefID 20, and its marker stored as
        ' DBVersion. The older layouts keep the marker in VersionDT.
        If v30 Then
            sql.AddRange({"INSERT INTO Strukturen (ID, Name, ParentID, OrderID, StrukturverzeichnisID) VALUES (1, 'Root', 0, 1, 1)",
                          "CREATE TABLE TxtIndex (Keyword TEXT(100), SubTopic TEXT(100), RefID INTEGER)",
                          "INSERT INTO TxtIndex (Keyword, RefID) VALUES ('customers', 20)",
                          "CREATE TABLE LocalInfo (VKey TEXT(255), StringValue TEXT(255), MemoValue MEMO, NumValue INTEGER, OLEValue OLEOBJECT)",
                          "INSERT INTO Information (Parameter, Wert1) VALUES ('DBVersion', '" & marker & "')",
                          "INSERT INTO Information (Parameter, Wert3) VALUES ('DBRoot', 1)",
                          "INSERT INTO Information (Parameter, Wert1) VALUES ('PathMode', 'Relative')",
                          "INSERT INTO Information (Parameter, Wert1) VALUES ('LicenseID', '{0D6E3A52-3E64-4C55-9E4A-6B9B31F2A001}')"})
        Else
            sql.Add("INSERT INTO VersionDT (Version) VALUES ('" & marker & "')")
        End If
        Return sql
    End Function

    ''' <summary>The tables Nodes and Items, as the layouts 3.5 to 4.0 hold them.</summary>
    Private Function From35(ByVal v As Integer, ByVal marker As String) As List(Of String)
        ' The node's read-only column is named NodeReadOnly only from index 6; indexes 4 and 5
        ' call it ReadOnly.
        Dim readOnlyName As String = If(v >= 6, "NodeReadOnly", "ReadOnly")
        ' Before 4.0 the notes were RTF or plain text; from 4.0 on they are HTML.
        Dim letters As String = If(v >= 5, "<p>Letters to customers</p>", "{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0 Letters to customers\par}")
        Dim smith As String = If(v >= 5, "<p>Smith and Sons</p>", "Smith and Sons")
        Dim sql As New List(Of String) From {
            "CREATE TABLE Information (ID COUNTER, Parameter TEXT(255), Wert1 TEXT(255), Wert2 MEMO, Wert3 INTEGER, [Binary] LONGBINARY)",
            "CREATE TABLE LocalInfo (VKey TEXT(255), StringValue TEXT(255), MemoValue MEMO, NumValue INTEGER, OLEValue OLEOBJECT)",
            "CREATE TABLE [Log] ([Date] DATETIME, Action SHORT, Mode SHORT, [User] TEXT(30), NodeID INTEGER, GUID GUID)",
            "CREATE TABLE TxtIndex (Keyword TEXT(100), SubTopic TEXT(100), ItemGUID GUID NOT NULL)",
            "CREATE TABLE Nodes (ID COUNTER, ParentID INTEGER, Pos DOUBLE, " & readOnlyName & " SHORT, ItemGUID GUID NOT NULL, Fertile BIT, " &
                "ListChildren SHORT NOT NULL, StructChildren SHORT NOT NULL, StructElem BIT NOT NULL, ListElem BIT NOT NULL)",
            "CREATE TABLE Items (GUID GUID, Title TEXT(200), [Text] MEMO, Path MEMO, Target TEXT(255), TargetType INTEGER, DocType INTEGER, SortPriority INTEGER, " &
                "ReadOnly SHORT, RefDate DATETIME, TextFormat SHORT NOT NULL, ParentCount SHORT NOT NULL, Icon LONGBINARY, Provider SHORT NOT NULL)",
            "INSERT INTO Information (Parameter, Wert1) VALUES ('DBVersion', '" & marker & "')",
            "INSERT INTO Information (Parameter, Wert3) VALUES ('DBRoot', 1)",
            "INSERT INTO Information (Parameter, Wert3) VALUES ('txtColor', -65536)"}
        ' Each row gives node id, parent id, position, item number, StructElem, ListElem, title,
        ' text, path, DocType and Provider. The last row is the web link, a list element under
        ' Letters.
        Dim rows As String()() = {({"1", "0", "10", "1", "-1", "0", "Root", "NULL", "NULL", "1", "0"}),
                                  ({"2", "1", "10", "2", "-1", "0", "Letters", "'" & letters & "'", "NULL", "1", "0"}),
                                  ({"3", "2", "10", "3", "-1", "0", "Smith", "'" & smith & "'", "NULL", "1", "0"}),
                                  ({"4", "2", "20", "4", "0", "-1", "Example", "NULL", "'http://example.org/'", "6", "2"})}
        For Each r As String() In rows
            ' The item number becomes the last digit of a fixed GUID, so item 3 gets the GUID
            ' ending 000000000003, shared by the node and its item.
            Dim guid As String = "'{6F1C2B3A-0000-4000-8000-00000000000" & r(3) & "}'"
            ' Each node is written with read-only 0, Fertile True and no children counted.
            sql.Add("INSERT INTO Nodes (ID, ParentID, Pos, " & readOnlyName & ", ItemGUID, Fertile, ListChildren, StructChildren, StructElem, ListElem) VALUES (" &
                    r(0) & ", " & r(1) & ", " & r(2) & ", 0, " & guid & ", True, 0, 0, " & r(4) & ", " & r(5) & ")")
            ' r(7) and r(8) already carry their quotes, or are NULL, so they go into the statement
            ' as they are.
            sql.Add("INSERT INTO Items (GUID, Title, [Text], Path, TargetType, DocType, SortPriority, ReadOnly, TextFormat, ParentCount, Provider) VALUES (" &
                    guid & ", '" & r(6) & "', " & r(7) & ", " & r(8) & ", 0, " & r(9) & ", 0, 0, 0, 1, " & r(10) & ")")
        Next
        Return sql
    End Function

End Module
