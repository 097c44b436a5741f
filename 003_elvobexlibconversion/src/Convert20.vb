' Second conversion stage with the same cancel, alert and chaining pattern as Convert12, ending in
' a call to ConvertDatabase30. It adds columns, replaces the text Type column in
' Verknuepfungsdaten with numeric TypNum codes, and then drops Type. It then walks every
' Verknuepfungsdaten row through an ADODB recordset to derive VTitel from VAnmerkung. Progress
' here is this module's own private field.
Imports elvobex.manager

Friend Module Convert20
    Public Function ConvertDatabase20(ByRef db As DbMain, ByRef DBName As String) As Boolean
        Try
            cv20(db, DBName)
            GC.Collect()

            Return ConvertDatabase30(db, DBName)
        Catch ex As ConversionCancelledException
            db.ProgressUI.EndUI()
            Throw
        Catch ex As Exception When DebugConv = False
            AlertUser(db.Window, ex, Progress)
        End Try
    End Function

    Private Progress As String
    Private Sub cv20(ByRef db As DbMain, ByRef DBName As String)
        Dim i As Integer
        Dim sTemp As String

        db.ProgressUI.BeginUI(True)
        db.ProgressUI.SetInfo(languages.Languages.GetString(2006))
        ' The maximum of 10 covers nine step updates plus the extra update inside the VTitel step.
        db.ProgressUI.SetMaxProgress(10, True)

        Progress = languages.Languages.GetString(453) ' Neue Spalte "NurLesen" 
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Each added NurLesen column is immediately set to 0 on every existing row, so none is
            ' left NULL.
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN NurLesen SHORT;")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET NurLesen = 0;")
            db.Connection.Execute("ALTER TABLE Strukturen ADD COLUMN NurLesen SHORT;")
            db.Connection.Execute("UPDATE Strukturen SET NurLesen = 0;")
            db.Connection.Execute("ALTER TABLE Inhaltsverzeichnis ADD COLUMN NurLesen SHORT;")
            db.Connection.Execute("UPDATE Inhaltsverzeichnis SET NurLesen = 0;")
        End If

        Progress = languages.Languages.GetString(454) ' Passwort
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE VersionDT ADD COLUMN Passwort TEXT(20);")
        End If

        Progress = languages.Languages.GetString(455) ' VerwML-Typ
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN TM_Typ INTEGER;")
        End If

        Progress = languages.Languages.GetString(457) ' neue Spalte "Type" -> "TypNum" 
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN TypNum INTEGER;")
        End If

        Progress = languages.Languages.GetString(458) ' übertrage Werte "Type" -> "TypNum"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 1 WHERE (([Type]=""Anmerkung""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 2 WHERE (([Type]=""Adobe Acrobat 4.0""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 3 WHERE (([Type]=""Word""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.Textmarke = [Pfad] & [Dateiname] WHERE (([Type]=""Struktur""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.Dateiname = ""-"" WHERE (([Type]=""Struktur""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.Pfad = ""-"" WHERE (([Type]=""Struktur""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 4 WHERE (([Type]=""Struktur""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 5 WHERE (([Type]=""RegDatei""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 6 WHERE (([Type]=""HTML""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 7 WHERE (([Type]=""Kein Verweis""));")
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 1024 WHERE (([Type]=""URL""));")
        End If

        Progress = languages.Languages.GetString(459) ' initialisiere Spalte "Type"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Rows whose Type matched none of the names above, including NULL Type, get 0, so
            ' TypNum has no NULLs before Type is dropped.
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TypNum = 0 WHERE (([TypNum] IS NULL));")
        End If

        Progress = languages.Languages.GetString(460) ' lösche Spalte "Type" aus Verknüpfungsdaten
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Must follow the TypNum mapping, which reads Type.
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten DROP COLUMN Type;")
        End If
        Progress = languages.Languages.GetString(461) ' erstelle Spalte "VTitel"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' The width of 200 matches the truncation to 200 characters in the loop below.
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN VTitel TEXT(200);")
        End If

        Progress = languages.Languages.GetString(462) '  erl. Daten für Spalte "VTitel"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            Dim rs As New ADODB.Recordset
            rs.CacheSize = 1000

            ' A dynamic cursor with optimistic locking lets each row's VTitel be written back via
            ' Update while iterating.
            rs.Open("SELECT * FROM Verknuepfungsdaten", db.Connection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Try
            ' On an empty table BOF and EOF are both True, so MoveFirst is skipped and the loop
            ' body never runs.
            If rs.BOF = False And rs.EOF = False Then rs.MoveFirst()

            ' This is the tenth progress unit; cancel is checked here once before the loop, not
            ' for each row.
            db.ProgressUI.UpdateProgress(1)
            If db.ProgressUI.QueryCancel Then
                Throw New ConversionCancelledException(Progress)
            End If

            Do While rs.EOF = False And rs.BOF = False
                If IsDBNull(rs.Fields("VAnmerkung").Value) Then
                    rs.Fields("VTitel").Value = DBNull.Value
                Else
                    sTemp = rs.Fields("VAnmerkung").Value
                    ' Truncating before the scan keeps the derived title within VTitel's 200
                    ' characters.
                    If Len(sTemp) > 200 Then sTemp = Left(sTemp, 200)
                    If sTemp = "-" Then
                        rs.Fields("VTitel").Value = DBNull.Value
                    Else
                        i = 1
                        ' Stops at the first CR or LF. Example: "Kap 1" & vbCrLf & "x" stops at
                        ' i=6, giving "Kap 1"; with no line break, i ends at Len+1 and the whole
                        ' string is kept; a leading CR gives "".
                        Do While i <= Len(sTemp) And Mid(sTemp, i, 1) <> vbCr And Mid(sTemp, i, 1) <> vbLf
                            i += 1
                        Loop
                        rs.Fields("VTitel").Value = Left(sTemp, i - 1)
                    End If
                End If
                ' Writes this row's edit before moving on, so only the current row can have a
                ' pending change.
                rs.Update()
                rs.MoveNext()
            Loop
            Finally
            ' If an exception interrupts the loop, any edit still pending is discarded before the
            ' recordset is closed.
            If rs.EditMode <> ADODB.EditModeEnum.adEditNone Then rs.CancelUpdate()
            rs.Close()
            End Try
            rs = Nothing
        End If

        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Closes this stage's UI before ConvertDatabase30 runs.
        db.ProgressUI.EndUI()
    End Sub
End Module
