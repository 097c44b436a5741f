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
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Looks for the structure with the given structure ID (locationHint: where it was last,
    ''' for the user) and opens it; Nothing when it was not found or the user cancelled.
    ''' </summary>
    Public Shared Function LookForAndOpenStructureById(ByVal structId As String, ByVal locationHint As String) As MainManager
        Throw New NotImplementedException()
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
