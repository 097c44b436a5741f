Option Compare Text

Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.controls
Imports elvobex.manager.GlobalDeclarations
Imports elvobex.manager.languages

''' <summary>
''' Opens, creates and closes the structures of one kind of location for a project (a
''' MainManager): ProjectFileManager for structure files, ServerManager for server structures.
''' MainManager.OpenProject runs PrepareOpen, Open, FinishOpen, CheckTarget and CheckMyLocation
''' in this order; CloseStructure runs PrepareClose.
''' </summary>
Friend MustInherit Class ProjectManager

    ''' <summary>
    ''' The project this manager works for; set on StartApp.
    ''' </summary>
    Protected pr As Project

    ''' <summary>
    ''' The name of the template structure file beside the program.
    ''' </summary>
    Public Const TemplateFileName As String = "Template.nf4"

#Region " NF Event handling "
    Public Overridable Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                pr = ev.MainManager.Project
        End Select
    End Sub
#End Region

#Region " Open and close "
    ''' <summary>
    ''' Before anything is closed: sets the progress title and steps. False cancels the open.
    ''' </summary>
    Public MustOverride Function PrepareOpen(ByVal poi As ProjectOpenInfo) As Boolean

    ''' <summary>
    ''' Opens the structure that poi names in pr.Db. False when it failed (the error has been
    ''' shown). The subclasses call it first and then open their connection.
    ''' </summary>
    Public Overridable Function Open(ByVal poi As ProjectOpenInfo) As Boolean
        ' The data layer reports its opening steps to this project's progress display.
        pr.Db.SetProgressUI(pr.ProgressUI)
        Return True
    End Function

    ''' <summary>
    ''' After Open succeeded and the COM object is made: the checks that need the open data
    ''' (password, licence). False closes the structure again.
    ''' </summary>
    Public MustOverride Function FinishOpen(ByVal poi As ProjectOpenInfo, ByVal succeeded As Boolean) As Boolean

    ''' <summary>
    ''' When a structure ID was asked for (a link, DDE), checks that the opened structure has it;
    ''' blank asks for none. False closes the structure again; the caller (DDE open) then looks for
    ''' the structure elsewhere (LookForAndOpenStructureById).
    ''' </summary>
    Public Function CheckTarget(ByVal structureUniqueName As String) As Boolean
        If String.IsNullOrEmpty(structureUniqueName) Then Return True
        Return String.Compare(pr.Db.GetProjectID(), structureUniqueName, True) = 0
    End Function

    ''' <summary>
    ''' Compares the structure's last known location (ProjectOpts.LastKnownLocation) with poi.
    ''' When the structure was moved or copied, asks the user (DlgStructureIdFileCopyWarning)
    ''' and sets movedOldLocation when the stored location has been taken care of. False closes
    ''' the structure again.
    ''' </summary>
    Public Function CheckMyLocation(ByVal poi As ProjectOpenInfo, ByRef movedOldLocation As Boolean) As Boolean
        movedOldLocation = False
        Dim lastEntry As MRUManager.MruEntry = MRUManager.MruEntry.FromString(pr.Db.ProjectOpts.LastKnownLocation)
        If lastEntry Is Nothing OrElse IsSameLocation(lastEntry.Soi, poi) Then Return True

        ' The structure was moved when its last location holds no file any more: the new location
        ' simply replaces the stored one. While the file is still there, this one is a copy.
        Dim lastFile As ProjectFileManager.FileOpenInfo = TryCast(lastEntry.Soi, ProjectFileManager.FileOpenInfo)
        If lastFile Is Nothing OrElse Not File.Exists(lastFile.FilePath) Then Return True

        ' A copy keeps the original's structure ID, so hyperlinks could reach either file. The user
        ' may give it an ID of its own; a temporary copy (dialog cancelled, or the warning switched
        ' off in the options) keeps the ID, and the original's location stays stored.
        Dim newId As String = Nothing
        If Not Options.RecallChangeStructureIdWarning Then
            newId = forms.DlgStructureIdFileCopyWarning.DoDialog(pr.Gui, lastFile.FilePath, poi.ToString(), pr.Db.GetProjectID(), Guid.NewGuid.ToString("B").ToUpper)
        End If
        If String.IsNullOrEmpty(newId) Then
            movedOldLocation = True
        Else
            pr.Db.ChangeID(newId)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Whether both open infos name the same file, or the same structure on the same server.
    ''' </summary>
    Private Shared Function IsSameLocation(ByVal a As ProjectOpenInfo, ByVal b As ProjectOpenInfo) As Boolean
        If TypeOf a Is ProjectFileManager.FileOpenInfo AndAlso TypeOf b Is ProjectFileManager.FileOpenInfo Then
            Return ProjectFileManager.IsSamePath(CType(a, ProjectFileManager.FileOpenInfo).FilePath, CType(b, ProjectFileManager.FileOpenInfo).FilePath)
        End If
        Dim sa As ServerManager.ServerOpenInfo = TryCast(a, ServerManager.ServerOpenInfo)
        Dim sb As ServerManager.ServerOpenInfo = TryCast(b, ServerManager.ServerOpenInfo)
        If sa Is Nothing OrElse sb Is Nothing Then Return False
        Return sa.Servername = sb.Servername AndAlso sa.DatabaseName = sb.DatabaseName AndAlso sa.StructId = sb.StructId
    End Function

    ''' <summary>
    ''' Whether the structure that poi names is the one open in pr.
    ''' </summary>
    Public Overridable Function IsLoaded(ByVal poi As ProjectOpenInfo) As Boolean
        If poi Is Nothing OrElse pr.CurrentPoi Is Nothing Then Return False
        If poi.GetType() IsNot pr.CurrentPoi.GetType() Then Return False
        Return String.Compare(poi.ToString(), pr.CurrentPoi.ToString(), True) = 0
    End Function

    ''' <summary>
    ''' Before the structure is closed. False keeps it open.
    ''' </summary>
    Public MustOverride Function PrepareClose() As Boolean

    ''' <summary>
    ''' After an exception while opening: cleans up what Open left.
    ''' </summary>
    Public MustOverride Sub AfterExceptionOccurred()

    ''' <summary>
    ''' The name of the open structure.
    ''' </summary>
    Public MustOverride ReadOnly Property ProjectName() As String

    ''' <summary>
    ''' The connection of the open structure in pr.Db.
    ''' </summary>
    Public MustOverride ReadOnly Property Connection() As IConnection

    ''' <summary>
    ''' File or Server.
    ''' </summary>
    Public Function GetProjectType() As ProjectType
        If TypeOf Me Is ServerManager Then Return ProjectType.Server
        Return ProjectType.File
    End Function
#End Region

#Region " New and delete "
    ''' <summary>
    ''' The template a new structure is made from: Template.nf4 beside the program. Nothing
    ''' (after a message) when it is missing.
    ''' </summary>
    Public Function PickTemplate() As String
        Dim templatePath As String = Path.Combine(AppServices.GetAppFolder(), TemplateFileName)
        If File.Exists(templatePath) Then Return templatePath
        AppServices.MsgBox2(If(pr Is Nothing, Nothing, pr.Gui), Languages.GetString("SqlImportStructDlgNoTmplFile"), MsgBoxStyle.Exclamation, Nothing)
        Return Nothing
    End Function

    ''' <summary>
    ''' Makes a new structure from the template with the given title (blank: a default title) and
    ''' document folder (Nothing: the default); noContent leaves the template's nodes out. Returns
    ''' its open info, or Nothing when cancelled or failed. The structure is not opened.
    ''' </summary>
    Public MustOverride Function NewProject(ByVal templatePath As String, _
                                            ByVal title As String, _
                                            Optional ByVal projectFolder As String = Nothing, _
                                            Optional ByVal noContent As Boolean = False) As ProjectOpenInfo

    ''' <summary>
    ''' Finishes a structure just made (NewProject, server import): opens it in an invisible
    ''' project, gives it its own structure ID and signature and calls OnFinishNew.
    ''' isServerImport: it was made by importing into the server.
    ''' </summary>
    Protected Sub FinishNew(ByVal poi As ProjectOpenInfo, ByVal isServerImport As Boolean, ByVal keepOpen As Boolean)
        ' keepOpen opens it in this project and leaves it open there.
        Dim p As Project = pr
        If Not keepOpen Then p = AppMain.Hub.CreateInvisibleProject(pr.Gui)
        If p Is Nothing Then Throw New elvobex.lib.ex.NfException(Languages.GetString("SqlImportStructDlgNewFailure"))
        Try
            Dim newPoi As ProjectOpenInfo = poi.Clone()
            newPoi.IsNew = True
            newPoi.ReadOnlyFlag = False
            newPoi.NewWindow = False
            newPoi.StructureUniqueName = Nothing
            If Not p.OpenStructure(newPoi) Then Throw New elvobex.lib.ex.NfException(Languages.GetString("SqlImportStructDlgNewFailure"))

            ' Every copy of the template, or of an imported structure, still has the ID of its
            ' source. isNew leaves the settings kept in the registry under that ID as they are.
            Dim db As DbMain = p.Db
            db.CreateID(True)
            OnFinishNew(db, isServerImport)

            ' Its first location, so that its first open does not take it for a copy.
            db.ProjectOpts.LastKnownLocation = New MRUManager.MruEntry(poi, db.GetTitle()).ToString()
            db.ProjectOpts.WriteOptions()
            db.Properties.SignDB()
        Finally
            If Not keepOpen Then p.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The subclass's part of FinishNew, with the new structure open in db.
    ''' </summary>
    Protected MustOverride Sub OnFinishNew(ByVal db As DbMain, ByVal isServerImport As Boolean)

    ''' <summary>
    ''' Deletes the structure that poi names (closing it first where it is open). False when it
    ''' failed.
    ''' </summary>
    Public MustOverride Function DeleteProject(ByVal poi As ProjectOpenInfo) As Boolean
#End Region

#Region " Structure IDs "
    ''' <summary>
    ''' The open info of the structure with the given structure ID, from the places the program
    ''' knows (open windows, recently used list); Nothing when none is known.
    ''' </summary>
    Public Shared Function PoiFromStructId(ByVal structId As String) As ProjectOpenInfo
        If String.IsNullOrEmpty(structId) Then Return Nothing

        Dim i As Integer
        Dim m As MainManager = AppMain.Hub(0)
        While m IsNot Nothing
            If m.IsProjectLoaded() AndAlso m.CurrentPoi IsNot Nothing AndAlso String.Compare(m.db.GetProjectID(), structId, True) = 0 Then
                Return m.CurrentPoi.Clone()
            End If
            i += 1
            m = AppMain.Hub(i)
        End While

        ' Where it was opened last, as kept in the registry under its structure ID.
        Dim opts As New ProjectOptions(structId, False)
        opts.ReadOptions()
        Dim entry As MRUManager.MruEntry = MRUManager.MruEntry.FromString(opts.LastKnownLocation)
        If entry Is Nothing Then Return Nothing
        Return entry.Soi
    End Function

    ''' <summary>
    ''' Looks for the structure with the given structure ID (locationHint: where it was last,
    ''' for the user) and opens it; Nothing when it was not found or the user cancelled.
    ''' </summary>
    Public Shared Function LookForAndOpenStructureById(ByVal structId As String, ByVal locationHint As String) As MainManager
        Dim owner As MainManager = AppMain.Hub.ActiveMainManager
        If owner Is Nothing Then Return Nothing

        Dim ofd As New OpenFileDialog
        ofd.Title = Languages.GetString(291)
        ofd.Filter = ProjectFileManager.StructureFileFilter()
        If Not String.IsNullOrEmpty(locationHint) AndAlso Directory.Exists(locationHint) Then ofd.InitialDirectory = locationHint
        If String.IsNullOrEmpty(locationHint) Then locationHint = Languages.GetString(897)

        ' Asks until the chosen file holds the structure (CheckTarget) or the user gives up.
        Do
            If AppServices.MsgBox2(owner.Form, Languages.GetString("AlertStructureNotFound", structId, locationHint), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, Languages.GetString("AlertSqlProjectDoesNotExistTitle")) <> MsgBoxResult.Ok Then Return Nothing
            If AppServices.ShowModalDialog(owner.Form, ofd) <> DialogResult.OK Then Return Nothing

            Dim foi As New ProjectFileManager.FileOpenInfo
            foi.FilePath = ofd.FileName
            foi.StructureUniqueName = structId
            Dim m As MainManager = AppMain.Hub.LoadOrActivate(foi)
            If m IsNot Nothing Then Return m
        Loop
    End Function
#End Region

#Region " Open Info "
    ''' <summary>
    ''' Where a structure is and how to open it: the base of ProjectFileManager.FileOpenInfo and
    ''' ServerManager.ServerOpenInfo. ToString gives the form kept in the recently used list.
    ''' </summary>
    Public MustInherit Class ProjectOpenInfo
        ''' <summary>
        ''' The structure has just been made.
        ''' </summary>
        Public IsNew As Boolean
        ''' <summary>
        ''' Open it read-only.
        ''' </summary>
        Public ReadOnlyFlag As Boolean
        ''' <summary>
        ''' Open it in a new window when the current one holds a structure.
        ''' </summary>
        Public NewWindow As Boolean
        ''' <summary>
        ''' Open it with the rights of its owner (password for editing, licence features).
        ''' </summary>
        Public Privileged As Boolean
        ''' <summary>
        ''' Open it for this connection only (to delete it).
        ''' </summary>
        Public Exclusive As Boolean
        ''' <summary>
        ''' The structure ID it must have; Nothing for any.
        ''' </summary>
        Public StructureUniqueName As String

        ''' <summary>
        ''' A copy to open another time.
        ''' </summary>
        Public MustOverride Function Clone() As ProjectOpenInfo

        ''' <summary>
        ''' Where the structure is, for the user (Nothing when unknown).
        ''' </summary>
        Public MustOverride Function GetLocationHint() As String
    End Class
#End Region

End Class
