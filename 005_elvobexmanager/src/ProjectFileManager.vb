Option Compare Text

Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.controls
Imports elvobex.manager.GlobalDeclarations
Imports elvobex.manager.languages

''' <summary>
''' The ProjectManager of structure files (.nf4): new from the template, open, save as, backup
''' and restore, compaction.
''' </summary>
Friend Class ProjectFileManager
    Inherits ProjectManager

#Region " Declarations "
    ''' <summary>
    ''' What OnFinishNew needs of the structure being finished: leave the template's nodes out, the
    ''' document folder it keeps (Nothing: the folder of its file), and for a copy (Save as) the
    ''' settings of the structure it was copied from.
    ''' </summary>
    Private myNoContent As Boolean
    Private myDocFolder As String
    Private mySourceOpts As ProjectOptions
#End Region

#Region " File menu "
    ''' <summary>
    ''' File > Open (readOnlyFlag: File > Open read-only, privileged: File > Open privileged): asks
    ''' for a structure file when filePath is Nothing and opens it in pr's window. Returns the
    ''' MainManager it opened in, Nothing when cancelled or failed.
    ''' </summary>
    Public Function DoOpen(ByVal readOnlyFlag As Boolean, ByVal filePath As String, Optional ByVal privileged As Boolean = False) As MainManager
        If Util.IsBlank(filePath) Then
            Dim ofd As New OpenFileDialog
            ofd.Title = GetString(291)
            ofd.Filter = StructureFileFilter() & "|" & GetString(369)
            ofd.InitialDirectory = GetDialogFolder()
            If AppServices.ShowModalDialog(pr.Gui, ofd) <> DialogResult.OK Then Return Nothing
            filePath = ofd.FileName
        End If
        Return pr.mm.OpenStructureFile(filePath, privileged, readOnlyFlag)
    End Function

    ''' <summary>
    ''' File > Save as for a structure file: asks for a new file name, copies the open structure
    ''' there and opens the copy.
    ''' </summary>
    Public Sub DoSaveAs()
        If Not pr.IsStructureLoaded OrElse pr.Db.ActiveJetConnection Is Nothing Then Return
        Dim source As String = pr.Db.DBFile
        Dim target As String = AskForNewFile(GetString(157).Replace("&", ""), Path.GetDirectoryName(source), Path.GetFileName(source))
        If target Is Nothing Then Return

        ' The copy is made from the closed file, and becomes a structure of its own: a new ID, the
        ' settings of its source, and the documents where they are.
        Dim sourcePoi As ProjectOpenInfo = pr.CurrentPoi.Clone()
        Dim sourceOpts As ProjectOptions = pr.StructOptions
        Dim docFolder As String = pr.DocOperations.DocFolder
        If Not pr.CloseStructure() Then Return

        mySourceOpts = sourceOpts
        myDocFolder = docFolder
        Dim foi As FileOpenInfo = CopyAsNewStructure(source, target)
        mySourceOpts = Nothing
        myDocFolder = Nothing
        pr.OpenStructure(If(foi, sourcePoi))
    End Sub

    ''' <summary>
    ''' Copies the structure file (closed) into the backup folder (Options.BackupFolder), keeping
    ''' the number of backups the options allow. Called after closing when ProjectOpts.AutoSave.
    ''' </summary>
    Public Sub DoBackup(ByVal dbFile As String)
        ' One backup for each file name: a new backup replaces the one before.
        Try
            Dim folder As String = GetBackupFolder()
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            File.Copy(dbFile, Path.Combine(folder, Path.GetFileName(dbFile)), True)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
        End Try
    End Sub

    ''' <summary>
    ''' File > Restore backup: asks for a backup in the backup folder and opens it.
    ''' </summary>
    Public Sub DoRestoreBackup()
        Dim title As String = GetString("FileRestoreBackup").Replace("&", "")
        Dim ofd As New OpenFileDialog
        ofd.Title = title
        ofd.Filter = StructureFileFilter()
        If Directory.Exists(GetBackupFolder()) Then ofd.InitialDirectory = GetBackupFolder()
        If AppServices.ShowModalDialog(pr.Gui, ofd) <> DialogResult.OK Then Return
        Dim backupFile As String = ofd.FileName

        ' The backup goes back to where its structure was used last (the recently used file of its
        ' name), or wherever the user puts it.
        Dim original As String = Path.Combine(Options.WorkingFolder, Path.GetFileName(backupFile))
        For Each entry As MRUManager.MruEntry In pr.mm.MRUManager.GetList()
            Dim foi As FileOpenInfo = TryCast(entry.Soi, FileOpenInfo)
            If foi IsNot Nothing AndAlso Path.GetFileName(foi.FilePath) = Path.GetFileName(backupFile) Then
                original = foi.FilePath
                Exit For
            End If
        Next
        Dim sfd As New SaveFileDialog
        sfd.Title = title
        sfd.Filter = StructureFileFilter()
        sfd.InitialDirectory = Path.GetDirectoryName(original)
        sfd.FileName = Path.GetFileName(original)
        If AppServices.ShowModalDialog(pr.Gui, sfd) <> DialogResult.OK Then Return
        Dim target As String = sfd.FileName
        If IsSamePath(target, backupFile) Then Return

        ' The structure is closed where it is open, and closing it may back it up over the chosen
        ' backup, so the backup is taken aside first.
        Dim restoreFile As String = Path.GetTempFileName()
        Try
            File.Copy(backupFile, restoreFile, True)
            Dim targetPoi As New FileOpenInfo
            targetPoi.FilePath = target
            Dim m As MainManager = AppMain.Hub.GetInstance(targetPoi)
            If m IsNot Nothing AndAlso Not m.CloseStructure() Then Return
            File.Copy(restoreFile, target, True)
            File.SetAttributes(target, FileAttributes.Normal)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
            Return
        Finally
            DeleteFailedFile(restoreFile)
        End Try
        pr.mm.OpenStructureFile(target)
    End Sub

    ''' <summary>
    ''' File > Open backup folder: shows the backup folder.
    ''' </summary>
    Public Sub DoOpenBackupFolder()
        Dim folder As String = GetBackupFolder()
        If Not Directory.Exists(folder) Then Return
        WinAPI.ShellExecute(If(pr.Gui Is Nothing, 0, pr.Gui.Handle.ToInt32), "explore", folder, Nothing, Nothing, WinAPI.SW_SHOWNORMAL)
    End Sub

    ''' <summary>
    ''' File > Compact: closes the open structure file, compacts it and opens it again.
    ''' </summary>
    Public Sub DoJetMaintenance()
        If Not pr.IsStructureLoaded OrElse pr.Db.ActiveJetConnection Is Nothing Then Return
        Dim poi As ProjectOpenInfo = pr.CurrentPoi.Clone()
        Dim dbFile As String = pr.Db.DBFile
        If Not pr.CloseStructure() Then Return

        ' JRO compacts the file into a temporary one, the tree information is rebuilt there, and it
        ' replaces the file; a failure has been shown and leaves the file as it was.
        With pr.ProgressUI
            .SetTitle(GetString(900))
            .BeginUI(False)
            .SetMaxProgress(1, True)
            .SetInfo(GetString(465))
            AppServices.HourglassShow()
            Try
                DBUtil.Compact(pr.Gui, dbFile, "", False, True)
            Finally
                .EndUI()
                AppServices.HourglassHide()
            End Try
        End With
        pr.OpenStructure(poi)
    End Sub
#End Region

#Region " Files and folders "
    ''' <summary>
    ''' The filter of the file dialogs for structure files.
    ''' </summary>
    Friend Shared Function StructureFileFilter() As String
        Return GetString(754) & " (*" & GlobalDefaultSuffix & ")|*" & GlobalDefaultSuffix
    End Function

    ''' <summary>
    ''' Whether both paths name the same file or folder.
    ''' </summary>
    Friend Shared Function IsSamePath(ByVal a As String, ByVal b As String) As Boolean
        If String.IsNullOrEmpty(a) OrElse String.IsNullOrEmpty(b) Then Return False
        Try
            Return Path.GetFullPath(a).TrimEnd(Path.DirectorySeparatorChar) = Path.GetFullPath(b).TrimEnd(Path.DirectorySeparatorChar)
        Catch ex As Exception
            Return a = b
        End Try
    End Function

    ''' <summary>
    ''' Backups go into the backup folder of the options, else into the temporary folder (where
    ''' MainManager takes files for backups too).
    ''' </summary>
    Public Function GetBackupFolder() As String
        If Options.UseBackupFolder Then Return Options.BackupFolder
        Return My.Computer.FileSystem.SpecialDirectories.Temp
    End Function

    ''' <summary>
    ''' Where the file dialogs start: the folder of the open structure file, else the working
    ''' folder.
    ''' </summary>
    Private Function GetDialogFolder() As String
        If pr.IsStructureLoaded AndAlso pr.Db.ActiveJetConnection IsNot Nothing Then Return Path.GetDirectoryName(pr.Db.DBFile)
        Return Options.WorkingFolder
    End Function

    ''' <summary>
    ''' Asks for the name of a new structure file; Nothing when cancelled, or when that file is
    ''' open in a window.
    ''' </summary>
    Private Function AskForNewFile(ByVal title As String, ByVal folder As String, ByVal fileName As String) As String
        Dim sfd As New SaveFileDialog
        sfd.Title = title
        sfd.Filter = StructureFileFilter()
        sfd.DefaultExt = GlobalDefaultSuffix.TrimStart("."c)
        sfd.AddExtension = True
        sfd.OverwritePrompt = True
        If Directory.Exists(folder) Then sfd.InitialDirectory = folder
        sfd.FileName = fileName
        If AppServices.ShowModalDialog(pr.Gui, sfd) <> DialogResult.OK Then Return Nothing

        Dim foi As New FileOpenInfo
        foi.FilePath = sfd.FileName
        If AppMain.Hub.GetInstance(foi) IsNot Nothing Then
            AppServices.MsgBox2(pr.Gui, GetString(433, foi.FilePath), MsgBoxStyle.Exclamation, Nothing)
            Return Nothing
        End If
        Return foi.FilePath
    End Function

    ''' <summary>
    ''' Copies source to target and finishes the copy as a new structure (OnFinishNew reads the
    ''' fields the caller set); Nothing when that failed, after the error was shown and the half
    ''' made file deleted.
    ''' </summary>
    Private Function CopyAsNewStructure(ByVal source As String, ByVal target As String) As FileOpenInfo
        Dim foi As New FileOpenInfo
        foi.FilePath = target
        Try
            File.Copy(source, target, True)
            File.SetAttributes(target, FileAttributes.Normal)
            FinishNew(foi, False, False)
            Return foi
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
            DeleteFailedFile(target)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes a file that was left half made; a file that cannot be deleted stays.
    ''' </summary>
    Private Sub DeleteFailedFile(ByVal filePath As String)
        Try
            If File.Exists(filePath) Then File.Delete(filePath)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " ProjectManager "
    Public Overrides Function PrepareOpen(ByVal poi As ProjectOpenInfo) As Boolean
        Dim foi As FileOpenInfo = poi
        If Util.IsBlank(foi.FilePath) Then Return False
        ' The full path, so that the same file is known as the same structure (windows, recently
        ' used list, last location).
        Try
            foi.FilePath = Path.GetFullPath(foi.FilePath)
        Catch ex As Exception
        End Try

        pr.ProgressUI.SetTitle(GetString("LoadStatusTitle"))
        pr.ProgressUI.SetMaxProgress(JetConnection.OPEN_STEPS + 3, True)
        Return True
    End Function

    ''' <summary>
    ''' Opens the file of poi (a FileOpenInfo) in pr.Db with its read-only and privileged flags.
    ''' </summary>
    Public Overrides Function Open(ByVal poi As ProjectOpenInfo) As Boolean
        MyBase.Open(poi)
        Dim foi As FileOpenInfo = poi
        If Not pr.Db.JetConnection.OpenStructureFile(foi.FilePath, Not pr.HasOwnGui, foi.ReadOnlyFlag, foi.Exclusive, foi.Privileged, pr.ProgressUI) Then Return False
        ' An older file has been converted into a new one, which is the structure from now on.
        foi.FilePath = pr.Db.DBFile
        Return True
    End Function

    ''' <summary>
    ''' The structure licence of a licensed structure (unless opened privileged, with the owner's
    ''' rights), the features of one that only pretends to have a licence, and the password.
    ''' </summary>
    Public Overrides Function FinishOpen(ByVal poi As ProjectOpenInfo, ByVal succeeded As Boolean) As Boolean
        If Not succeeded Then Return False
        With pr.Db.Properties
            If .FeatureLicense AndAlso Not pr.UserAccess.EditReadOnly Then
                If Not pr.mm.LicensingManager.CheckStructureLicense(pr.Db.GetProjectID(), .FeatureDemo) Then Return False
            ElseIf .FeaturePretendHasLicense Then
                pr.mm.LicensingManager.ClearStructureLicense(True)
            End If
        End With
        Return pr.mm.CheckPassword(Not pr.UserAccess.ReadOnly)
    End Function

    Public Overrides Function PrepareClose() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' A structure file left open by the failed open is closed again.
    ''' </summary>
    Public Overrides Sub AfterExceptionOccurred()
        Try
            If pr.Db.ConnectionOpen Then pr.Db.CloseStructure()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The file name of the open structure file, without its folder.
    ''' </summary>
    Public Overrides ReadOnly Property ProjectName() As String
        Get
            Return Path.GetFileNameWithoutExtension(pr.Db.DBFile)
        End Get
    End Property

    Public Overrides ReadOnly Property Connection() As IConnection
        Get
            Return pr.Db.JetConnection
        End Get
    End Property

    ''' <summary>
    ''' Asks for the new file's name (in the document folder projectFolder when given), copies the
    ''' template there and finishes it (FinishNew). Returns its FileOpenInfo, Nothing when
    ''' cancelled or failed.
    ''' </summary>
    Public Overrides Function NewProject(ByVal templatePath As String, _
                                        ByVal title As String, _
                                        Optional ByVal projectFolder As String = Nothing, _
                                        Optional ByVal noContent As Boolean = False) As ProjectOpenInfo
        If Util.IsBlank(title) Then title = GetString("SqlImportStructNewName")
        Dim folder As String = projectFolder
        If Util.IsBlank(folder) Then folder = Options.WorkingFolder

        Dim target As String = AskForNewFile(title, folder, title & GlobalDefaultSuffix)
        If target Is Nothing Then Return Nothing

        myNoContent = noContent
        myDocFolder = projectFolder
        Dim foi As FileOpenInfo = CopyAsNewStructure(templatePath, target)
        myNoContent = False
        myDocFolder = Nothing
        Return foi
    End Function

    Protected Overrides Sub OnFinishNew(ByVal db As DbMain, ByVal isServerImport As Boolean)
        If myNoContent Then db.ClearProject()

        If mySourceOpts Is Nothing Then
            ' A new structure shows its list as the options set it for new structures.
            db.Properties.ShowList = Not Options.HideListDefault
            db.ProjectOpts.ShowListView = db.Properties.ShowList
        Else
            With db.ProjectOpts
                .AutoSave = mySourceOpts.AutoSave
                .ShowListView = mySourceOpts.ShowListView
                .UseFileInboxFolder = mySourceOpts.UseFileInboxFolder
                .DocFolder = mySourceOpts.DocFolder
                .UseDocFolder = mySourceOpts.UseDocFolder
            End With
        End If

        ' The documents stay in the given folder when the file is put somewhere else.
        If Not Util.IsBlank(myDocFolder) AndAlso Not IsSamePath(myDocFolder, Path.GetDirectoryName(db.DBFile)) Then
            db.ProjectOpts.DocFolder = myDocFolder
            db.ProjectOpts.UseDocFolder = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes the structure file (after closing it where it is open).
    ''' </summary>
    Public Overrides Function DeleteProject(ByVal poi As ProjectOpenInfo) As Boolean
        Dim foi As FileOpenInfo = poi
        Try
            Dim m As MainManager = AppMain.Hub.GetInstance(poi)
            If m IsNot Nothing AndAlso Not m.CloseStructure() Then Return False
            If File.Exists(foi.FilePath) Then File.Delete(foi.FilePath)
            AppMain.Hub.AddMRUItem(poi, Nothing, True)
        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "File Open Info"
    ''' <summary>
    ''' A structure file to open: its path and the open flags. ToString (the recently used list's
    ''' form) is the path.
    ''' </summary>
    Public Class FileOpenInfo
        Inherits ProjectOpenInfo

        Public FilePath As String

        ''' <summary>
        ''' The open info of the path written by ToString; Nothing for a blank string.
        ''' </summary>
        Public Shared Function FromString(ByVal s As String) As FileOpenInfo
            If String.IsNullOrEmpty(s) Then Return Nothing
            Dim foi As New FileOpenInfo
            foi.FilePath = s
            Return foi
        End Function

        Public Overrides Function ToString() As String
            Return FilePath
        End Function

        Public Overrides Function Clone() As ProjectOpenInfo
            Return CType(MemberwiseClone(), FileOpenInfo)
        End Function

        ''' <summary>
        ''' The folder of the file; Nothing without a path.
        ''' </summary>
        Public Overrides Function GetLocationHint() As String
            If String.IsNullOrEmpty(FilePath) Then Return Nothing
            Return Path.GetDirectoryName(FilePath)
        End Function
    End Class
#End Region

End Class
