' Imports a folder tree from the file system into a new project. InitImport asks for a folder and
' passes it to Import, which runs three steps: GetDocInfoList builds the document list,
' PrepareElvobexStructure creates a file or SQL Server project, and DoImportOperation runs an
' import structure operation. All steps share the main form's progress UI and check its cancel
' flag between stages. The shared field poi is set while the project is prepared, and InitImport
' later uses it to delete the project on failure or load it on success.
Imports elvobex.lib
Imports System.IO
Imports elvobex.manager.db
Imports ui = elvobex.manager.forms

#Region "diverse Exceptions"

Friend Class DocFolderException
    Inherits [lib].ex.UserInteractiveException
End Class

''' <summary>
''' Wraps another exception as the inner exception of a user interactive exception, passing an empty
''' message to the base class.
''' </summary>
Friend Class TransportFailureException
    Inherits [lib].ex.UserInteractiveException
    Public Sub New(ByVal innerException As Exception)
        MyBase.New("", innerException)
    End Sub
End Class

#End Region

''' <summary>
''' wandelt Dateisystem-Dokumente in Elvobex-Strukturdokumente und erzeugt daraus win Elvobex2-Projekt
''' </summary>
Friend Class FileSystem2Structure

#Region "declarations"
    ''' <summary>Hauptmanager, dem diese Klasse zugeordnet ist (kein Ref aufheben!)</summary>
    Private mm As MainManager
    Private currentDB As DbMain
    ''' <summary>
    ''' Progress UI of the main form, reused by every stage; each stage opens it with BeginUI and
    ''' closes it with EndUI on cancel.
    ''' </summary>
    Private progUI As IProgressUI
    ''' <summary>
    ''' Holds the open info of the project created by the last import; it is what InitImport deletes
    ''' or loads once Import has returned.
    ''' </summary>
    Private poi As ProjectManager.ProjectOpenInfo
#End Region

#Region "Construct./Destruct."
    Public Sub New(ByVal mainMngr As MainManager)
        mm = mainMngr
        ' The progress UI is fetched once here, so every later stage drives the same instance.
        progUI = mm.Form.ProgressUI
    End Sub
#End Region

    Public Sub InitImport()
        Dim success As Boolean
        ' Hiding the new-folder button limits the choice to existing folders; a cancelled dialog
        ' leaves success at False.
        Dim f As New FolderBrowserDialog
        Dim targetFolder As String
        Dim file As String
        Try
            'Ziel angeben lassen
            With f
                .Description = languages.Languages.GetString("FS2Struct_FolderDialog")
                .ShowNewFolderButton = False
                If .ShowDialog() = DialogResult.OK Then
                    targetFolder = f.SelectedPath
                    'Import durchführen
                    success = Import(targetFolder)
                End If
            End With

            ' Import returns False on an empty folder, on any cancel and on a failed
            ' operation. Poi is assigned only in PrepareElvobexStructure, so a project is
            ' deleted only once one has actually been created.
            If Not success AndAlso Not poi Is Nothing Then
                mm.GetManagerForPoi(poi).DeleteProject(poi)
            End If
        Catch ex As Exception
            ' The hourglass and progress UI are closed before the error dialog is shown; Finally
            ' closes them again on every path.
            AppServices.HourglassHide()
            progUI.EndUI()
            MsgAndExForm.DoDialog(mm.Form, ex, languages.Languages.GetString("FS2StructError"), languages.Languages.GetString("ErrorTitle"))
            If IO.File.Exists(file) Then
                Try
                    IO.File.Delete(file)
                Catch exDel As Exception
                    'ok
                End Try
            End If
        Finally
            AppServices.HourglassHide()
            progUI.EndUI()
            ' Pending window messages are processed before and after the forced collection.
            Application.DoEvents()
            GC.Collect()
            Application.DoEvents()
        End Try

        ' Loading runs outside the Try, so an error here is not reported through the import error
        ' dialog above.
        If success Then AppMain.Hub.LoadOrActivate(poi)
    End Sub

    ''' <summary>
    ''' Returns True only when the import operation reports success; every early exit returns False.
    ''' Finally disposes the project object even on success, because InitImport reopens the project
    ''' through poi.
    ''' </summary>
    Public Function Import(ByVal path As String) As Boolean
        Dim prt As Project
        Dim success As Boolean = False

        Try
            Dim dil As DocInfoList = GetDocInfoList(path)

            ' GetDocInfoList returns an empty list when cancelled before the folder entry is
            ' added, so zero covers both cancel and an empty result.
            If dil.Count <= 0 Then Return success
            If progUI.QueryCancel Then Return success

            'Struktur neu erzeugen
            progUI.EndUI()
            ' The progress UI is closed before this modal choice; the user's SQL Server access
            ' setting is passed so the dialog can offer the server option.
            Dim fos As FileOrServerEnum = forms.DlgOpenFileOrServer.DoDialog(AppMain.Hub.ActiveMainManager.Form, languages.Languages.GetString("FS2StructDlgCaption"), languages.Languages.GetString("FS2StructDlgText"), mm.UserAccess.SqlServer)
            If fos = FileOrServerEnum.Cancel Then Return success

            ' Nothing here means no project info was created or preparation threw.
            prt = PrepareElvobexStructure(path, fos)
            If prt Is Nothing Then Return success
            If progUI.QueryCancel Then Return success

            'Operation ausführen
            success = DoImportOperation(prt, dil)

            Return success

        Finally
            If Not prt Is Nothing Then prt.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds one DocInfoManager rooted at the chosen folder and resolves its files with a provider
    ''' that includes subfolders. It then turns the manager into a structure element named after the
    ''' folder, so the list holds at most this one entry.
    ''' </summary>
    Private Function GetDocInfoList(ByVal path As String) As DocInfoList
        Dim dil As New DocInfoList
        Dim dim1 As New DocInfoManager(mm)
        ' Paths are stored relative to StaticBaseFolder, which is the chosen folder.
        dim1.AbsolutePath = False
        dim1.StaticBaseFolder = path
        dim1.ProviderID = ProviderEnum.LocalFileWithSubsOrSearch
        dim1.DocPath = path

        'In Liste übertragen
        AppServices.HourglassShow()

        With progUI
            .SetTitle(languages.Languages.GetString("FS2SructProgressTitle"))
            .BeginUI(True)
            ' Progress runs on a scale of 30, starts at 5 and advances in steps of 3 or 1.
            .SetMaxProgress(30, False)
            .SetProgress(5)
        End With
        If progUI.QueryCancel Then
            progUI.EndUI()
            Return dil
        End If

        progUI.UpdateProgress(3)

        'Dokumente referenzieren
        mm.DocOperations.AutoArchiv.ResolveConnectedFiles(dim1, True, True, True, False, False)
        System.Windows.Forms.Application.DoEvents()
        progUI.UpdateProgress(3)
        ' Wraps the bar instead of overflowing: at 29, a step of 3 gives 32, which exceeds 30, so
        ' progress restarts at 0.
        If progUI.GetCurrentProgress > progUI.GetMaxProgress Then
            progUI.SetProgress(0)
        End If

        If progUI.QueryCancel Then
            progUI.EndUI()
            Return dil
        End If

        'ids vergeben
        dim1.SetListStructElem(False, True)
        ' The display name is the last folder segment, e.g. C:\Docs\Projects gives Projects.
        dim1.SpecialDisplayName = New DirectoryInfo(path).Name
        ' After resolving, the path is cleared and the provider set to neutral, so the entry no
        ' longer points at the local folder.
        dim1.DocPath = ""
        dim1.ProviderID = ProviderEnum.Neutral

        If progUI.QueryCancel Then
            progUI.EndUI()
            Return dil
        End If

        dil.Add(dim1)

        Return dil
    End Function

    ''' <summary>
    ''' Returns False on cancel, on an exception, or when the database does not enable tree
    ''' operations, since the function then ends without setting a value.
    ''' </summary>
    Private Function DoImportOperation(ByVal pr As Project, ByVal dil As DocInfoList) As Boolean
        Dim op As StructureOperation, success As Boolean
        Try
            'GUI aktualisieren
            pr.Gui.Refresh()
            AppMain.Hub.ActiveMainManager.Form.Refresh()
            System.Windows.Forms.Application.DoEvents()

            AppServices.HourglassShow()

            With progUI
                .SetTitle(languages.Languages.GetString("FS2SructProgressTitle"))
                .BeginUI(True)
                .SetMaxProgress(30, False)
                .SetProgress(5)
            End With
            If progUI.QueryCancel Then
                progUI.EndUI()
                Return False
            End If

            'entries in create db
            progUI.UpdateProgress(1)
            If progUI.GetCurrentProgress > progUI.GetMaxProgress Then
                progUI.SetProgress(0)
            End If

            progUI.SetInfo(languages.Languages.GetString("importCreatDBEntries"))
            If pr.Db.EnableTreeOps Then
                op = pr.StructureOperations.CreateOp(OperationTypeEnum.Import)
                op.OpType = OperationTypeEnum.Import
                ' The document list is fed to the operation as the source of new nodes.
                op.OpNewNodeDelegate = New StructureOperation.MemoryListProvider(dil, False)
                op.TransportMove = False
                op.OpUndoName = languages.Languages.GetString("importUndoName")
                op.OpWaitName = languages.Languages.GetString("importWaitName")
                op.CreateFertile = True
                op.CreateStructElem = True
                op.OverrideDiElemType = False
                op.SuppressTransport = True
                ' Nodes are created under the project's root node; with SuppressTransport and
                ' TransportMove off, only structure entries are made.
                op.TargetParentID = pr.Db.Properties.RootNode

                If progUI.QueryCancel Then
                    progUI.EndUI()
                    Return False
                End If

                'GUI aktualisieren
                pr.Gui.Refresh()
                AppMain.Hub.ActiveMainManager.Form.Refresh()
                System.Windows.Forms.Application.DoEvents()

                If progUI.QueryCancel Then
                    progUI.EndUI()
                    Return False
                End If

                'perform operation
                progUI.UpdateProgress(3)
                If progUI.GetCurrentProgress > progUI.GetMaxProgress Then progUI.SetProgress(0)

                success = op.PerformOperation()
                System.Windows.Forms.Application.DoEvents()

                progUI.UpdateProgress(3)
                If progUI.GetCurrentProgress > progUI.GetMaxProgress Then progUI.SetProgress(0)

                ' A cancel after PerformOperation returns False even if the operation succeeded,
                ' which makes InitImport delete the new project.
                If progUI.QueryCancel Then
                    progUI.EndUI()

                    Return False
                End If

                Return success
            End If
        Catch ex As Exception
            ' Database errors go to the shared handler for this project; the import then counts as
            ' failed.
            StructureOperations.HandleDBException(ex, pr)
            Return False
        End Try
    End Function

#Region "Elvobex-Struktur vorbereiten"

    ''' <summary>
    ''' erzeugt eine Elvobex2-Projektstruktur, in die die Dateien kommen;
    ''' verwendet das importierte dokument-Objekt zur Feststellung der Struktur
    ''' </summary>
    Private Function PrepareElvobexStructure(ByVal projectFolder As String, ByVal fileOrServer As FileOrServerEnum) As Project
        ' Creates an invisible project and picks the file or server manager to create the
        ' structure from a user-picked template. Returns the opened project, or Nothing when no
        ' project info is produced or an error occurs.
        Dim p As Project = AppMain.Hub.CreateInvisibleProject(mm.Form)
        Dim projMgr As ProjectManager

        Try
            If fileOrServer = FileOrServerEnum.File Then
                projMgr = p.ProjectFileManager
            ElseIf fileOrServer = FileOrServerEnum.SqlServer Then
                projMgr = p.ServerManager
            End If

            ' poi is assigned before OpenStructure, so if opening throws, InitImport still knows
            ' the project and can delete it.
            poi = projMgr.NewProject(projMgr.PickTemplate, languages.Languages.GetString("FS2Struct_Title"), projectFolder, True)
            If Not poi Is Nothing Then
                p.OpenStructure(poi)
            Else
                ' Without project info the invisible project is disposed and Nothing returned,
                ' which Import treats as a failure.
                If Not p Is Nothing Then
                    p.Dispose()
                    p = Nothing
                End If
            End If

            Return p
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, p)
            If Not p Is Nothing Then p.Dispose()
            Return Nothing
        End Try
    End Function

#End Region

End Class
