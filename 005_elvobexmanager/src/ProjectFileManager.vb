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

#Region " File menu "
    ''' <summary>
    ''' File > Open (readOnlyFlag: File > Open read-only): asks for a structure file when filePath
    ''' is Nothing and opens it in pr's window. Returns the MainManager it opened in, Nothing when
    ''' cancelled or failed.
    ''' </summary>
    Public Function DoOpen(ByVal readOnlyFlag As Boolean, ByVal filePath As String) As MainManager
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' File > Save as for a structure file: asks for a new file name, copies the open structure
    ''' there and opens the copy.
    ''' </summary>
    Public Sub DoSaveAs()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Copies the structure file (closed) into the backup folder (Options.BackupFolder), keeping
    ''' the number of backups the options allow. Called after closing when ProjectOpts.AutoSave.
    ''' </summary>
    Public Sub DoBackup(ByVal dbFile As String)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' File > Restore backup: asks for a backup in the backup folder and opens it.
    ''' </summary>
    Public Sub DoRestoreBackup()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' File > Open backup folder: shows the backup folder.
    ''' </summary>
    Public Sub DoOpenBackupFolder()
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' File > Compact: closes the open structure file, compacts it and opens it again.
    ''' </summary>
    Public Sub DoJetMaintenance()
        Throw New NotImplementedException()
    End Sub
#End Region

#Region " ProjectManager "
    Public Overrides Function PrepareOpen(ByVal poi As ProjectOpenInfo) As Boolean
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Opens the file of poi (a FileOpenInfo) in pr.Db with its read-only and privileged flags.
    ''' </summary>
    Public Overrides Function Open(ByVal poi As ProjectOpenInfo) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Overrides Function FinishOpen(ByVal poi As ProjectOpenInfo, ByVal succeeded As Boolean) As Boolean
        Throw New NotImplementedException()
    End Function

    Public Overrides Function PrepareClose() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Overrides Sub AfterExceptionOccurred()
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
    End Function

    Protected Overrides Sub OnFinishNew(ByVal db As DbMain, ByVal isServerImport As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Deletes the structure file (after closing it where it is open).
    ''' </summary>
    Public Overrides Function DeleteProject(ByVal poi As ProjectOpenInfo) As Boolean
        Throw New NotImplementedException()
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
