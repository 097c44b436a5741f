' Upgrades a database by running a fixed sequence of SQL schema and data changes on db.Connection,
' then passes the same db and name to ConvertDatabase20, so the later conversion stages run in
' turn. Each of the nine steps first advances the progress UI by one unit and checks QueryCancel.
' On cancel it raises ConversionCancelledException carrying the current step text, and
' ConvertDatabase12 ends the UI and rethrows it. The module-level Progress string names the step
' last begun, so the alert for any other caught exception can report which step failed.
Imports elvobex.manager

Friend Module Convert12
    ''' <summary>
    ''' Set to the localized step text before each step's cancel check, so both the cancel exception
    ''' and AlertUser report the step in progress.
    ''' </summary>
    Private Progress As String

    ''' <summary>
    ''' If a general exception is caught, the function reaches End Function without a Return and so
    ''' yields False; otherwise it returns ConvertDatabase20's result.
    ''' </summary>
    Public Function ConvertDatabase12(ByRef db As DbMain, ByRef DBName As String) As Boolean
        Try
            cv12(db, DBName)
            GC.Collect()

            Return ConvertDatabase20(db, DBName)
        Catch ex As ConversionCancelledException
            db.ProgressUI.EndUI()
            Throw
        Catch ex As Exception When DebugConv = False
            ' Only the cancel path calls EndUI; here the progress UI is left as it was when the
            ' failing step threw.
            AlertUser(db.Window, ex, Progress)
        End Try
    End Function

    Private Sub cv12(ByRef db As DbMain, ByRef DBName As String)
        db.ProgressUI.BeginUI(True)
        db.ProgressUI.SetInfo(languages.Languages.GetString(2007))
        ' The maximum of 9 matches the nine UpdateProgress(1) calls below.
        db.ProgressUI.SetMaxProgress(9, True)

        Progress = languages.Languages.GetString(436) ' erstelle neue Spalte "Title" -> Top-Liste-Flag
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN TopListFlag INTEGER;")
        End If

        Progress = languages.Languages.GetString(437) ' erstelle neue Spalte "Title" -> VMemo
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN VAnmerkung MEMO;")
        End If

        Progress = languages.Languages.GetString(438) ' neue Spalte "Title" -> Datum
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE Verknuepfungsdaten ADD COLUMN Datum DATE;")
        End If

        Progress = languages.Languages.GetString(439) ' erstelle Daten für Spalte "Title"
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Example: Dateiname "a.doc" with Textmarke "K1" gives "a.doc, K1", while Textmarke
            ' "-" gives just "a.doc".
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.VAnmerkung = [Dateiname] & IIf([Textmarke]=""-"","""","", "" & [Textmarke]);")
        End If

        Progress = languages.Languages.GetString(440) ' Kopiere Strukturen Anm -> Verkn.daten
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Copies each Strukturen.Anmerkung into a new row linked by ParentID = Strukturen.ID,
            ' with TopListFlag 1000 and "-" placeholders. This must run before the column is
            ' dropped at the last step.
            db.Connection.Execute("INSERT INTO Verknuepfungsdaten ( ParentID,  VAnmerkung, TopListFlag, Dateiname, Textmarke, Type, Pfad ) SELECT Strukturen.ID,  Strukturen.Anmerkung AS Ausdr0, 1000 AS Ausdr1, ""-"" AS Ausdr2, ""-"" AS Ausdr3, ""Anmerkung"" AS Ausdr4, ""-"" AS Ausdr5 FROM Strukturen;")
        End If

        Progress = languages.Languages.GetString(441) ' Setze TopListFlag für spezielle Einträge: Editierbare Strukturen
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TopListFlag = 100 WHERE (((Verknuepfungsdaten.Type) Like ""Struktur""));")
        End If

        Progress = languages.Languages.GetString(442) ' Setze TopListFlag für spezielle Einträge: Andere Strukturen
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Struktur rows keep 100 from the previous step, and the Anmerkung rows inserted above
            ' keep 1000, because both types are excluded here.
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.TopListFlag = 0 WHERE (((Verknuepfungsdaten.Type) Not Like ""Struktur"" And (Verknuepfungsdaten.Type) Not Like ""Anmerkung""));")
        End If

        Progress = languages.Languages.GetString(443) ' Entferne Placeholder Eig.name aus Anmerkungen
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            ' Example: a copied Anmerkung of "-", or Dateiname "-" with Textmarke "-" from the
            ' earlier step, becomes NULL.
            db.Connection.Execute("UPDATE Verknuepfungsdaten SET Verknuepfungsdaten.VAnmerkung = NULL WHERE (((Verknuepfungsdaten.VAnmerkung)=""-""));")
        End If

        Progress = languages.Languages.GetString(444) ' Entferne Strukturen.Anmerkung
        db.ProgressUI.UpdateProgress(1)
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        Else
            db.Connection.Execute("ALTER TABLE Strukturen DROP COLUMN Anmerkung;")
        End If

        ' Checked once more after the drop, so a late cancel still throws even though every SQL
        ' step has already executed.
        If db.ProgressUI.QueryCancel Then
            Throw New ConversionCancelledException(Progress)
        End If

        ' Closes this stage's UI before ConvertDatabase20 opens its own with BeginUI.
        db.ProgressUI.EndUI()
    End Sub
End Module
