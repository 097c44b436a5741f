' Manages projects stored in the "Elvobex" database on a SQL Server, building on ProjectManager.
' GetHomeSoi builds open info for the server in Options.HomeServer, and the open, new, import,
' export and delete paths start from it. GetConnection and GetAdminConnection try to connect and
' show login dialogs in a loop until they connect or the user cancels. NewProject first reads the
' server's root folder through GetConnection, then hands over to ImportStructure. DeleteProject
' sets IsDeletingProject on a hidden project's manager so that its PrepareOpen shows the delete
' title. ServerOpenInfo holds the connection details and turns them into a "*"-separated string
' and back.
Option Compare Text

Imports elvobex.manager.db
Imports elvobex.manager.languages
Imports elvobex.manager.controls
Imports elvobex.lib

Friend Class ServerManager
    Inherits ProjectManager

#Region " Declarations "
    ''' <summary>
    ''' DeleteProject sets this to True on the hidden project's manager before opening it and clears
    ''' it in a Finally; PrepareOpen reads it to choose the progress title.
    ''' </summary>
    Protected IsDeletingProject As Boolean

#End Region

#Region " NF Event handling "
    ''' <summary>
    ''' The base class does all event work; every branch here is empty, so no event type gets any
    ''' extra server handling.
    ''' </summary>
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
            Case NfEvent.EventTypeEnum.StartDB
            Case NfEvent.EventTypeEnum.FinishDB
            Case NfEvent.EventTypeEnum.FinishApp
        End Select
    End Sub
#End Region

#Region " General SQL "
    ''' <summary>
    ''' Opens the server management dialog on the home server's Elvobex database.
    ''' </summary>
    Public Sub DoManageServer()
        SqlServerManagerForm.DoDialog(pr.Gui, pr.Gui.MainManager, GetHomeSoi())
    End Sub

    ''' <summary>
    ''' Builds open info for the fixed Elvobex database on the server stored in
    ''' Options.HomeServer.
    ''' </summary>
    Public Function GetHomeSoi() As ServerOpenInfo
        ' The flags describe an existing, writable structure opened in the current window.
        Dim soi As New ServerOpenInfo
        soi.IsNew = False
        soi.ReadOnlyFlag = False
        soi.NewWindow = False

        soi.Servername = Options.HomeServer
        soi.DatabaseName = "Elvobex"
        Return soi

    End Function

    ''' <summary>
    ''' When the dialog returns Cancel no Return is reached, so the function returns Nothing;
    ''' otherwise the same soi object the dialog was given is passed to OpenProject.
    ''' </summary>
    Public Function DoOpen(Optional ByVal structureId As String = Nothing) As MainManager
        Dim soi As ServerOpenInfo = GetHomeSoi()
        soi.StructureUniqueName = structureId
        If SqlOpenStructureForm.DoDialog(pr.Gui.MainManager, soi) <> DialogResult.Cancel Then
            Return pr.Gui.MainManager.OpenProject(soi, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Always returns True; it only sets up the progress display, whose range is 23 in both the
    ''' delete and the load case.
    ''' </summary>
    Public Overrides Function PrepareOpen(ByVal poi As ProjectOpenInfo) As Boolean
        If IsDeletingProject Then
            pr.ProgressUI.SetTitle(GetString("SqlDeleteProjectTitle"))
        Else
            pr.ProgressUI.SetTitle(GetString("LoadStatusTitle"))
        End If
        pr.ProgressUI.SetMaxProgress(23, True)
        Return True
    End Function

    ''' <summary>
    ''' Calls the base Open first, then returns False with no message if the user lacks SqlServer
    ''' access.
    ''' </summary>
    Public Overrides Function Open(ByVal poi As ProjectOpenInfo) As Boolean
        MyBase.Open(poi)
        If Not pr.UserAccess.SqlServer Then Return False

        ' The implicit narrowing from ProjectOpenInfo throws InvalidCastException if poi is not a
        ' ServerOpenInfo.
        Dim soi As ServerOpenInfo = poi
        If pr.Db.SqlServerConnection.OpenStructureServer(soi.Servername, soi.DatabaseName, soi.OleDbProvider, soi.StructId, Not pr.HasOwnGui, poi.Exclusive, pr.Gui.ProgressUI) Then
            Return True
        Else
            ' On failure the error dialog shows a localized reason built from the connection's
            ' last result; the function then reaches End Function and returns False.
            MsgAndExForm.DoDialog(pr.Gui, pr.Db.SqlServerConnection.LastException, GetStringForConnectionResult(pr.Db.SqlServerConnection.LastConnectionResult, soi), GetString("AlertServerOpenFailed"))
        End If
    End Function

    ''' <summary>
    ''' Returns True whatever the value of succeeded.
    ''' </summary>
    Public Overrides Function FinishOpen(ByVal poi As ProjectOpenInfo, ByVal succeeded As Boolean) As Boolean
        Dim soi As ServerOpenInfo = poi
        Return True
    End Function

    ''' <summary>
    ''' Read from the active connection rather than from any stored open info, so it reflects the
    ''' structure that is actually open.
    ''' </summary>
    Public Overrides ReadOnly Property ProjectName() As String
        Get
            Return pr.Db.SqlServerConnection.GetActiveStructureName()
        End Get
    End Property

    Public ReadOnly Property StructureID() As String
        Get
            Return pr.Db.SqlServerConnection.ActiveStructureId
        End Get
    End Property


#End Region

#Region "SQL Database"
    ''' <summary>
    ''' Always allows closing, because this manager holds no state of its own that needs releasing
    ''' first.
    ''' </summary>
    Public Overrides Function PrepareClose() As Boolean
        Return True
    End Function

    Public Overrides Sub AfterExceptionOccurred()
        'not demanded
    End Sub

#End Region

#Region " SQL ConnectionString - sqlConnection "
    ''' <summary>
    ''' Turns a connection result into a localized message. Any value not listed, such as a result
    ''' added later, gets the generic "SqlConnectResultOther" text.
    ''' </summary>
    Public Function GetStringForConnectionResult(ByVal result As SqlServerConnection.ConnectResultEnum, ByVal soi As ServerOpenInfo) As String
        Select Case result
            Case SqlServerConnection.ConnectResultEnum.SPECIFICATION
                Return GetString("SqlConnectResultSpec")
            Case SqlServerConnection.ConnectResultEnum.PARSE
                Return GetString("SqlConnectResultParse")
            Case SqlServerConnection.ConnectResultEnum.REACH
                Return GetString("SqlConnectResultReach")
            Case SqlServerConnection.ConnectResultEnum.OPEN
                Return GetString("SqlConnectResultOpen")
            Case SqlServerConnection.ConnectResultEnum.NO_DATABASE
                Return GetString("SqlConnectResultNoDb")
            Case SqlServerConnection.ConnectResultEnum.DATABASE_ERROR
                Return GetString("SqlConnectResultDbError")
            Case SqlServerConnection.ConnectResultEnum.NO_DATA_STRUCT
                Return GetString("SqlConnectResultNoDataStruct")
            Case SqlServerConnection.ConnectResultEnum.VERSION_HIGH
                Return GetString("SqlConnectResultVersionHigh")
            Case SqlServerConnection.ConnectResultEnum.VERSION_LOW
                Return GetString("SqlConnectResultVersionLow")
            Case SqlServerConnection.ConnectResultEnum.SQL_DMO_NOT_INSTALLED
                Return GetString("AlertSqlDmoNotInstalled")
            Case Else
                Return GetString("SqlConnectResultOther")
        End Select
    End Function

    ''' <summary>
    ''' Loops until a connection succeeds or the user cancels. Each attempt runs PrepareConnection
    ''' under a two-step progress display. After a failure it stores the result and exception and,
    ''' if tryAgainUi allows, shows the login dialog, which can change soi. The returned DbMain
    ''' stays open and belongs to the caller; sam is ByRef, so an admin manager the dialog creates
    ''' goes back to the caller. Any exception is shown and Nothing is returned.
    ''' </summary>
    Public Function GetConnection(ByVal owner As Form, ByVal soi As ServerOpenInfo, ByVal forceDialog As Boolean, ByVal forAdmin As Boolean, ByVal enableCreateDb As Boolean, ByVal tryAgainUi As Boolean, ByRef sam As SqlAdminManager) As DbMain
        Dim ProgressUI As IProgressUI = pr.ProgressUI

        Dim db As New DbMain(owner, False)
        Dim returnCode As SqlServerConnection.ConnectResultEnum
        Dim ex As Exception
        ' Starts False. Once it becomes True it stays True through the Or at the loop's end, so
        ' the server is saved as HomeServer only after a dialog was shown for an empty server
        ' name.
        Dim firstTime As Boolean
        Dim success As Boolean
        Try
            While True
                ' With forceDialog True, as NewProject passes, the first round skips connecting
                ' and opens the dialog with a SPECIFICATION result. If HomeServer is empty,
                ' firstTime becomes True, and the next round connects to the server the user typed
                ' and stores it.
                If Not forceDialog Then
                    ProgressUI.SetTitle(GetString("SqlLoginProgressTitle"))
                    ProgressUI.SetMaxProgress(2, True)
                    ProgressUI.BeginUI(False)
                    AppServices.HourglassShow()
                    Try
                        If db.SqlServerConnection.PrepareConnection(soi.Servername, soi.DatabaseName, soi.OleDbProvider, ProgressUI, True) Then
                            If firstTime Then
                                Options.HomeServer = soi.Servername
                                Options.WriteOptions(True)
                            End If
                            success = True
                            ' The inner Finally still ends the progress UI, and the outer Finally
                            ' sees success True and leaves db open.
                            Return db
                        End If
                        returnCode = db.SqlServerConnection.LastConnectionResult
                        ex = db.SqlServerConnection.LastException
                        If Not tryAgainUi Then
                            Return Nothing
                        End If
                    Finally
                        ProgressUI.EndUI()
                        AppServices.HourglassHide()
                    End Try
                Else
                    returnCode = SqlServerConnection.ConnectResultEnum.SPECIFICATION
                    ' Cleared so that the next round of the loop really tries to connect.
                    forceDialog = False
                End If

                ' An admin manager left from an earlier round is closed and dropped before the
                ' dialog, which may provide a new one through the ByRef sam.
                If Not sam Is Nothing AndAlso sam.ConnectionOpen Then
                    sam.CloseConnection()
                End If
                sam = Nothing
                GC.Collect()
                firstTime = firstTime Or (String.IsNullOrEmpty(soi.Servername) And Not forAdmin)
                If SqlServerLoginForm.DoDialog(owner, pr, soi, returnCode, enableCreateDb, Not forAdmin, firstTime, sam, ex) = DialogResult.Cancel Then
                    Return Nothing
                End If
            End While
        Catch ex2 As Exception
            MsgAndExForm.DoDialog(owner, ex2, Nothing, Nothing)
        Finally
            ' Covers every exit other than a successful Return: cancel, tryAgainUi being False,
            ' and exceptions. db is closed there so that no half-open connection is left behind.
            If Not success Then
                If db.ConnectionOpen Then db.CloseStructure()
                db = Nothing
                GC.Collect()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The first try uses integrated security with empty credentials. Each later try uses whatever
    ''' userName, passWord and integrSecurity hold after the login dialog returns. Only Cancel ends
    ''' the loop without a connection, and then Nothing is returned.
    ''' </summary>
    Public Function GetAdminConnection(ByVal owner As Form, ByVal soi As ServerOpenInfo, ByVal allowChangeServer As Boolean, Optional ByVal title As String = Nothing) As SqlAdminManager
        Dim userName As String
        Dim passWord As String
        Dim result As SqlServerConnection.ConnectResultEnum
        Dim integrSecurity As Boolean
        integrSecurity = True
        Dim mgr As New SqlAdminManager(pr.Gui)
        While True
            If (mgr.OpenConnection(soi.Servername, userName, passWord, integrSecurity)) Then
                Return mgr
            End If
            result = mgr.LastConnectionResult
            ' A SPECIFICATION result goes straight to the login dialog with no error message; any
            ' other failure is shown first.
            If result <> SqlServerConnection.ConnectResultEnum.SPECIFICATION Then
                MsgAndExForm.DoDialog(owner, mgr.LastException, GetStringForConnectionResult(result, soi), Nothing)
            End If

            If SqlServerAdminLoginForm.DoDialog(owner, soi, allowChangeServer, userName, passWord, integrSecurity, title) = DialogResult.Cancel Then
                mgr = Nothing
                GC.Collect()
                Return Nothing
            End If
        End While
    End Function

    ''' <summary>
    ''' Creates soi.DatabaseName through the admin manager under a one-step progress display. An
    ''' exception is shown in debug form and leaves success False. Unless the admin manager
    ''' suppresses messages, the user then sees success, a special failure text for the
    ''' CREATEDB_WORKAROUND_1 result, or a general failure text.
    ''' </summary>
    Public Function CreateDb(ByVal owner As Form, ByVal sam As SqlAdminManager, ByVal soi As ServerOpenInfo) As Boolean
        Dim ProgressUI As IProgressUI = pr.ProgressUI
        Dim success As Boolean

        ' create db
        With ProgressUI
            .SetTitle(GetString("SqlServerMgrProgCrDBTitle"))
            .BeginUI(False)
            .SetMaxProgress(1, True)
            AppServices.HourglassShow()
            Try
                success = sam.CreateDB(soi.DatabaseName, soi.OleDbProvider, ProgressUI)
            Catch ex As Exception
                AppServices.DebugDisplayException(owner, ex, NormDebug, False, Nothing, True)
            Finally
                .EndUI()
                AppServices.HourglassHide()
            End Try
        End With

        ' display message
        If Not sam.CallerSuppressMessage Then
            If success Then
                AppServices.MsgBox2(owner, _
                                    GetString("SqlServerMgrDlgCrDBSuccess"), MsgBoxStyle.Information, _
                                    GetString("SqlServerMgrProgCrDBTitle"))
            Else
                If sam.LastResult = SqlAdminManager.ResultEnum.CREATEDB_WORKAROUND_1 Then
                    AppServices.MsgBox2(owner, _
                                    GetString("SqlServerMgrDlgCrDBFailure2"), MsgBoxStyle.Exclamation, _
                                    GetString("SqlServerMgrProgCrDBTitle"))
                Else
                    AppServices.MsgBox2(owner, _
                                    GetString("SqlServerMgrDlgCrDBFailure"), MsgBoxStyle.Exclamation, _
                                    GetString("SqlServerMgrProgCrDBTitle"))
                End If
            End If
        End If
        Return success
    End Function
#End Region

#Region " SQL Import to Server from File"

    ''' <summary>
    ''' Exposes the project's SQL Server connection as the generic IConnection that the base manager
    ''' works with.
    ''' </summary>
    Public Overrides ReadOnly Property Connection() As IConnection
        Get
            Return pr.Db.SqlServerConnection
        End Get
    End Property

    ''' <summary>
    ''' Shows the import dialog first; Cancel returns False before anything is created on the
    ''' server. soi is ByRef, so the caller gets the new StructId. A StructId of 0 after creation,
    ''' whether from a failed CreateProject or an exception, counts as failure and shows the
    ''' new-project or import failure message depending on isNew. An Int16 parameter left as Nothing
    ''' arrives as 0.
    ''' </summary>
    Public Function ImportStructure(ByVal owner As Form, _
                                    ByRef soi As ServerOpenInfo, _
                                    ByVal title As String, _
                                    ByVal templatePath As String, _
                                    ByVal StructureCategory As String, _
                                    ByVal GlobalProjectRootFolder As String, _
                                    Optional ByVal isNew As Boolean = False, _
                                    Optional ByVal fixedProjectFolder As String = Nothing, _
                                    Optional ByVal StructureName As String = Nothing, _
                                   Optional ByVal fromSqlProject As Boolean = False, _
                                   Optional ByVal fromSqlStructureID As Int16 = Nothing, _
                                   Optional ByVal fromSqlStructureName As String = Nothing, _
                                   Optional ByVal noContent As Boolean = False) As Boolean


        Dim ProgressUI As IProgressUI = pr.ProgressUI
        Dim projectFolder As String = fixedProjectFolder

        Dim res As DialogResult = SqlImportStructureForm.DoDialog(owner, soi, title, _
                                                                  GlobalProjectRootFolder, _
                                                                  templatePath, _
                                                                  StructureName, StructureCategory, projectFolder, _
                                                                  isNew, fromSqlProject, fromSqlStructureName)

        If res = DialogResult.Cancel Then Return False

        Dim Sam As New SqlAdminManager(pr.Gui)

        ' create structure
        With ProgressUI
            .SetTitle(GetString("SqlServerMgrProgCrDBTitle"))
            .BeginUI(False)
            .SetMaxProgress(1, True)
            AppServices.HourglassShow()
            Try
                ' CreateProject returns the new structure's id, and 0 means no structure was made.
                soi.StructId = Sam.CreateProject(soi.Servername, soi.OleDbProvider, soi.DatabaseName, templatePath, _
                                                 StructureName, StructureCategory, projectFolder, ProgressUI, fromSqlProject, fromSqlStructureID, noContent)
                If soi.StructId <> 0 Then
                    ' Runs only for a nonzero id and inside the Try, so an exception from
                    ' FinishNew is also only shown in debug form.
                    FinishNew(soi, True, False)
                End If
            Catch ex As Exception
                AppServices.DebugDisplayException(owner, ex, NormDebug, False, Nothing, True)
            Finally
                .EndUI()
                AppServices.HourglassHide()
            End Try
        End With

        If soi.StructId = 0 Then
            If isNew Then
                AppServices.MsgBox2(owner, _
                                    GetString("SqlImportStructDlgNewFailure"), MsgBoxStyle.Exclamation, Nothing)
            Else
                AppServices.MsgBox2(owner, _
                                    GetString("SqlImportStructDlgImpFailure"), MsgBoxStyle.Exclamation, Nothing)
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens the server structure in one hidden project and a new local file, made from
    ''' PickTemplate in the server project's document folder, in another. It empties the file's
    ''' Nodes and Items tables, copies both tables from the server, copies the root node setting and
    ''' returns the file path. A cancel or any failure returns Nothing. The Finally closes and
    ''' disposes both hidden projects on every path.
    ''' </summary>
    Public Function ExportSqlStructToFile(ByVal soi As ServerOpenInfo, ByVal title As String) As String

        Dim SqlProj As Project = Nothing
        Dim SqliteProj As Project = Nothing

        Try

            SqlProj = AppMain.Hub.CreateInvisibleProject(pr.Gui)
            SqliteProj = AppMain.Hub.CreateInvisibleProject(pr.mm.Form)

            Dim docFolder As String = Nothing

            ' If the server structure does not open, no local file is created and Nothing is
            ' returned.
            If SqlProj.OpenStructure(soi) Then

                docFolder = SqlProj.DocOperations.DocFolder

            Else
                Return Nothing
            End If

            Dim source As DbMain = SqlProj.Db
            ' If no new file project is created the function returns Nothing; the server project
            ' is still closed in the Finally.
            Dim soi2 As ProjectFileManager.FileOpenInfo = SqliteProj.ProjectFileManager.NewProject(pr.mm.ServerManager.PickTemplate(), title, docFolder, True)

            If Not soi2 Is Nothing Then
                SqliteProj.OpenStructure(soi2)
            Else

                Return Nothing

            End If

            Dim target As DbMain = SqliteProj.Db
            ' The server's nodes and items, its root included, take the place of the new file's empty root.
            target.AdoCon.Execute("DELETE FROM Items;")
            target.AdoCon.Execute("DELETE FROM Nodes;")

            Dim scursor As Cursor = source.CreateCursor(DataFeaturesEnum.searchByIndex, CursorType.dynaCursor)
            Dim tcursor As Cursor = target.CreateCursor(DataFeaturesEnum.searchByIndex, CursorType.smallCursor)

            ' Copies through a dynamic cursor on the server side and a small cursor on the file
            ' side, reporting progress on the project's progress UI.
            DBUtil.CopyNodesAndItemsTables(scursor, tcursor, pr.ProgressUI)
            ' A cancel during the copy leaves a partly filled file. The path is read first, the
            ' file is closed, then deleted. Delete errors are swallowed, so an undeletable file
            ' stays on disk.
            If pr.ProgressUI.QueryCancel() Then
                Dim failedFile As String = SqliteProj.Db.DBFile
                If Not SqliteProj.Db Is Nothing AndAlso SqliteProj.Db.ConnectionOpen Then
                    SqliteProj.CloseStructure()
                End If
                Try
                    If IO.File.Exists(failedFile) Then
                        IO.File.Delete(failedFile)
                    End If
                Catch ex As Exception
                End Try
                Return Nothing
            End If

            ' The file's own root rows were deleted, so the root node setting is taken from the
            ' server database.
            SqliteProj.Db.Properties.RootNode = SqlProj.Db.Properties.RootNode

            Return SqliteProj.Db.DBFile

        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
            Return Nothing
        Finally
            If Not SqliteProj.Db Is Nothing AndAlso SqliteProj.Db.ConnectionOpen Then
                SqliteProj.CloseStructure()
            End If
            SqliteProj.Dispose()
            SqliteProj = Nothing
            If Not SqlProj.Db Is Nothing AndAlso SqlProj.Db.ConnectionOpen Then
                SqlProj.CloseStructure()
            End If
            SqlProj.Dispose()
            SqlProj = Nothing
        End Try
    End Function

#End Region

#Region " Delete Project "

    ''' <summary>
    ''' Closes any open window on this project, then opens it exclusively in a hidden project with
    ''' IsDeletingProject set and deletes it through that connection. If the open fails nothing is
    ''' deleted, yet True is still returned. Only an exception returns False, after
    ''' HandleDBException.
    ''' </summary>
    Public Overrides Function DeleteProject(ByVal poi As ProjectOpenInfo) As Boolean
        Dim soi As ServerOpenInfo = poi
        Dim Db As New DbMain(pr.Gui, True)
        Try
            Dim m As MainManager = AppMain.Hub.GetInstance(poi)
            'Close GUI of the project if it is open
            If (Not m Is Nothing) Then
                m.CloseStructure()
                m = Nothing
            End If

            Dim p As Project = AppMain.Hub.CreateInvisibleProject(pr.Gui)
            Try
                p.ServerManager.IsDeletingProject = True
                ' This changes the caller's poi, which keeps Exclusive set to True after the call.
                poi.Exclusive = True
                If p.OpenStructure(poi) Then
                    p.Db.SqlServerConnection.DeleteProject()
                End If
            Finally
                p.ServerManager.IsDeletingProject = False
                p.Dispose()
            End Try

        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
            Return False
        End Try

        Return True
    End Function

#End Region
    ''' <summary>
    ''' A blank title gets the default new-structure caption. The login dialog is always shown, the
    ''' connection is used only to read the server's root folder, and ImportStructure then creates
    ''' the structure with isNew True. Returns the filled ServerOpenInfo, or Nothing on cancel or
    ''' failure.
    ''' </summary>
    Public Overrides Function NewProject(ByVal templatePath As String, _
                                        ByVal title As String, _
                                        Optional ByVal projectFolder As String = Nothing, _
                                        Optional ByVal noContent As Boolean = False) As ProjectOpenInfo

        If Util.IsBlank(title) Then
            title = GetString("SqlImportStructCaptionNew")
        End If

        Dim Soi As ServerOpenInfo = GetHomeSoi()

        Soi.Servername = Options.HomeServer

        ' forceDialog is True, so the login dialog opens before any connect attempt, and
        ' tryAgainUi True lets the user retry after a failure.
        Dim Db As DbMain = pr.ServerManager.GetConnection(pr.Gui, Soi, True, _
                                                                False, False, True, Nothing)
        If Db Is Nothing Then Return Nothing

        Dim rootFolder As String
        ' The connection is closed even if reading the root folder throws; the root folder is the
        ' only thing this connection is used for.
        Try
            rootFolder = Db.SqlServerConnection.getRootFolder()
        Finally
            If Db.ConnectionOpen Then Db.CloseStructure()
        End Try

        If ImportStructure(pr.Gui, Soi, _
                           title, _
                           templatePath, _
                           Nothing, rootFolder, _
                           True, _
                           projectFolder, Nothing, False, 0, Nothing, noContent) Then
            ' ImportStructure has already called FinishNew with True as its second argument; this
            ' second call passes False.
            FinishNew(Soi, False, False)
            Return Soi
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Empty, so finishing a new server project needs no extra work on the database.
    ''' </summary>
    Protected Overrides Sub OnFinishNew(ByVal db As DbMain, ByVal isServerImport As Boolean)
    End Sub

#Region "Server Open Info"
    ''' <summary>
    ''' Open info for a server structure. Only the fields written by ToString survive Clone, so
    ''' Username, Password and any other base fields are dropped from a copy.
    ''' </summary>
    Public Class ServerOpenInfo
        Inherits ProjectOpenInfo

        Public Servername As String
        Public DatabaseName As String
        Public Username As String
        Public Password As String
        Public StructId As Short
        Public OleDbProvider As String

        ''' <summary>
        ''' Shared and read in the constructor, so changing it affects only instances created
        ''' afterwards.
        ''' </summary>
        Public Shared DefaultOleDbProvider As String = "SQLOLEDB"

        Public Sub New()
            OleDbProvider = DefaultOleDbProvider

        End Sub

        ''' <summary>
        ''' Parses the "*"-separated form written by ToString: provider, server, database,
        ''' StructId, ReadOnlyFlag, Privileged. For example "SQLOLEDB*srv*Elvobex*5*False*True"
        ''' gives StructId 5. Missing trailing fields keep their defaults and extra fields are
        ''' ignored. Non-numeric or non-boolean text in fields 3 to 5 throws on conversion.
        ''' </summary>
        Public Shared Shadows Function FromString(ByVal s As String) As ServerOpenInfo
            Dim soi As New ServerOpenInfo
            Dim a() As String = Split(s, "*")
            For i As Integer = LBound(a) To UBound(a)
                With soi
                    Select Case i
                        Case 0
                            .OleDbProvider = a(i)
                        Case 1
                            .Servername = a(i)
                        Case 2
                            .DatabaseName = a(i)
                        Case 3
                            ' StructId is a Short, so numeric text outside -32768 to 32767
                            ' overflows on conversion.
                            .StructId = a(i)
                        Case 4
                            .ReadOnlyFlag = a(i)
                        Case 5
                            .Privileged = a(i)
                    End Select
                End With
            Next
            Return soi

        End Function

        ''' <summary>
        ''' Fields are joined with "*", so a server or database name that contains "*" shifts the
        ''' fields when parsed back. A Nothing field becomes an empty part: an open info with no
        ''' server gives "SQLOLEDB**Elvobex*0*False*False", which parses back with Servername set to
        ''' the empty string.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim d As Char = "*"c
            Return OleDbProvider & d & Servername & d & _
                   DatabaseName & d & _
                   StructId & d & _
                   ReadOnlyFlag & d & _
                   Privileged
        End Function
        ''' <summary>
        ''' Copies by writing the object to its string form and parsing it back, so it keeps exactly
        ''' the six fields of that format.
        ''' </summary>
        Public Overrides Function Clone() As ProjectOpenInfo
            Return FromString(ToString)
        End Function

        ''' <summary>
        ''' An empty or Nothing server name gives no hint; otherwise the hint is the localized
        ''' "DbServer" label followed by the name.
        ''' </summary>
        Public Overrides Function GetLocationHint() As String
            If String.IsNullOrEmpty(Servername) Then Return Nothing

            Return GetString("DbServer") & ": " & Servername
        End Function

    End Class
#End Region

End Class
