' On the StartApp event this keeps the main manager and prunes the export folder. It first writes
' a localized notice file into the folder, then deletes each top-level file or subfolder whose
' last write time falls before the cut-off of ExportFolderKeepDays days back from today.
Option Strict

Imports System.IO

Imports elvobex.manager.controls

Friend Class Chores

    ''' <summary>
    ''' ExportFolderCleanup reads this field, so it must only run after HandleEvent has assigned it
    ''' on StartApp.
    ''' </summary>
    Protected mm As MainManager

    Public Sub HandleEvent(ByVal ev As controls.NfEvent)
        Select Case ev.Type

            Case controls.NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
                ExportFolderCleanup()
        End Select
    End Sub

    Sub ExportFolderCleanup()
        Dim fld As String = mm.DocOperations.ExportFolder
        If Not IO.Directory.Exists(fld) Then Return

        'write notice file
        Dim noticeName As String = languages.Languages.GetString("ExportInfoFileName") & ".txt"
        Dim noticeContent As String = languages.Languages.GetString("ExportInfoFileContent")
        ' If the notice file cannot be written, the whole cleanup is abandoned and nothing is
        ' deleted in that run.
        Try
            Using sw As StreamWriter = File.CreateText(Path.Combine(fld, noticeName))
                sw.WriteLine(noticeContent)
                sw.Close()
            End Using
        Catch
            Return
        End Try
        
        Dim interval As New TimeSpan(Options.ExportFolderKeepDays, 0, 0, 0)
        ' The cut-off counts from midnight today, not from the current time: with
        ' ExportFolderKeepDays = 7, on day D anything last written before the midnight that starts
        ' day D-7 is removed.
        Dim minTime As Date = Date.Today.Subtract(interval)

        For Each child As String In IO.Directory.GetFileSystemEntries(fld)
            If Directory.Exists(child) Then
                Dim di As New DirectoryInfo(child)
                If di.LastWriteTime < minTime Then
                    Try
                        ' This deletes the subfolder and all its contents, but only the folder's
                        ' own LastWriteTime is compared, not the times of the files inside it.
                        di.Delete(True)
                    Catch
                        'probably a sharing violation, hopefully it gets picked up at the next start
                    End Try
                End If
            Else
                Dim fi As New FileInfo(child)
                If fi.LastWriteTime < minTime Then
                    Try
                        fi.Delete()
                    Catch
                        'probably a sharing violation, hopefully it gets picked up at the next start
                    End Try
                End If
            End If
        Next
    End Sub
End Class
