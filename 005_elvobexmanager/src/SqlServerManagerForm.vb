Option Compare Text

Imports elvobex.lib
Imports elvobex.manager.db
Imports Microsoft.Win32
Imports System.ComponentModel

''' <summary>
''' Main manager form for sql connections.
''' </summary>
''' <remarks>Functionality:
''' <list type="bullet">
''' <item>DB schema of connected database can be upgraded (Admin only)</item>
''' <item>DB root folder can be set (Admin only) OK button</item>
''' <item>Can define users (Windows) for access: read and write(+create and schema access)(+admin?) Permissions are based on groups, so take **care** when removing access: It does reomve users even that should remain logged in, because they created own copies of groups</item>
''' <item>Can create and delete Elvobex databases 'as new project'</item>
''' </list></remarks>
Friend Class SqlServerManagerForm


    ''' <summary>
    ''' The <code>MainManager</code> that this form is opened for.
    ''' </summary>
    Private mm As MainManager

    Private mySoi As ServerManager.ServerOpenInfo
    Private mySam As db.SqlAdminManager
    Private myDB As db.DbMain


    Public Shared Function DoDialog(ByVal owner As Form, ByVal mm As MainManager, _
    ByVal soi As ServerManager.ServerOpenInfo) As System.Windows.Forms.DialogResult

        Dim sam As SqlAdminManager = Nothing
        ' create DB with flag that open unstructured db connection
        Dim db As DbMain = mm.ServerManager.GetConnection(owner, soi, False, True, True, True, sam)
        ' If no connection can be opened, the dialog is not shown and Cancel is returned.
        If db Is Nothing Then Return DialogResult.Cancel

        Dim sm As SqlServerManagerForm = New SqlServerManagerForm(mm, soi, db, sam)
        ' From here on the form owns the connections. The locals are cleared so that only the form
        ' refers to them.
        db = Nothing
        sam = Nothing


        Dim dlgResult As DialogResult
        Try
            dlgResult = AppServices.ShowModalDialog(owner, sm)
        Finally
            ' The Finally closes the connections even if the dialog throws. Disconnect clears its
            ' fields, so the second call from the Closed handler does nothing.
            sm.Disconnect()
            sm.Dispose()
            sm = Nothing
            GC.Collect()
        End Try

        Return dlgResult

    End Function



    ''' <summary>
    ''' A missing sam means the form opens in non-admin mode, where all management controls are
    ''' disabled.
    ''' </summary>
    Protected Sub New(ByVal mm As MainManager, ByVal soi As ServerManager.ServerOpenInfo, ByVal db As db.DbMain, Optional ByVal sam As db.SqlAdminManager = Nothing)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.mm = mm

        mySoi = soi
        myDB = db
        mySam = sam

    End Sub


    ''' <summary>
    ''' If the root folder could not be obtained from the database, asks user for root folder
    ''' </summary>
    Protected Function CheckRootFolder() As Boolean
        ' Without an open connection or admin rights the folder cannot be set, so closing is never
        ' blocked in that case.
        If myDB Is Nothing OrElse Not (myDB.ConnectionOpen) Then Return True
        If Not (ConnectedAdminFlag) Then Return True

        ' The check reads the folder stored in the database, not txtRootFolder, so a folder typed
        ' but not saved does not count. InitCommand calls SaveData first for this reason.
        Dim rf As String = myDB.SqlServerConnection.getRootFolder()
        If Util.IsBlank(rf) = True Then
            Dim tmp As MsgBoxResult = AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrDlgNoProjectFolder"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Nothing)
            ' Yes means the user accepts a missing project folder and the pending action or close
            ' goes ahead. No blocks it.
            If tmp = MsgBoxResult.Yes Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Private Sub SqlServerManagerForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' With OK, btnOK_Click has already saved the text box by the time the modal dialog closes,
        ' so this check sees the new value.
        If Not (CheckRootFolder()) Then
            e.Cancel = True
        End If
    End Sub

    Private Sub SqlServerManagerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WinFormUtils.InitTooltips(Me, "sqadm_", ToolTipManager)
        InitializeGUI()
        SetState()

    End Sub

    Private Sub InitializeGUI()
        Text = Languages.GetString("SqlServerMgrCaption")
        Icon = Images.IconElvobex
        lbServer.Text = Languages.GetString("SqlServerMgrLblServer")
        lbRootFolder.Text = Languages.GetString("SqlServerMgrLblRootFolder")
        lbCreateNewDB.Text = Languages.GetString("SqlServerMgrLblCreateNewDB")
        lbDeleteDB.Text = Languages.GetString("SqlServerMgrLblDeleteDB")
        boxDBManagement.Text = Languages.GetString("SqlServerMgrBoxDBText")
        btnRootFolderBrowse.Text = Languages.GetString(111)
        btnAdminLogin.Text = Languages.GetString("SqlServerMgrBtnAdminLogin")
        btnDeleteDB.Text = Languages.GetString("SqlServerMgrBtnDelete")
        btnCreateNewDB.Text = Languages.GetString("SqlServerMgrBtnCreate")
        btnHomeServer.Text = Languages.GetString("SqlOpenStructBtnHomeServer")
        lbSchemaLatestDescr.Text = Languages.GetString("SqlServerMgrSchemaLatest") & ":"
        lbSchemaExistingDescr.Text = Languages.GetString("SqlServerMgrSchemaExisting") & ":"
        cmdSchemaUpgrade.Text = Languages.GetString("BtnSchemaUpgrade")
        lbAccessInfo.Text = Languages.GetString("SqlServerMgrAccessInfo")
        lbReadAccess.Text = Languages.GetString("SqlServerMgrReadOnly")
        lbWriteAccess.Text = Languages.GetString("SqlServerMgrFullAccess")
        btnOK.Text = Languages.GetString(119)
        btnCancel.Text = Languages.GetString(120)
    End Sub

    Private Sub ChangeComponentsAvailability()

        Dim EditDBManagement As Boolean = ConnectedAdminFlag
        Dim EditRootFolder As Boolean = ConnectedAdminFlag
        With Me
            .btnDeleteDB.Enabled = EditDBManagement
            .btnOK.Visible = EditRootFolder
            .btnRootFolderBrowse.Enabled = EditRootFolder
            Me.EnableTextBox(.txtRootFolder, EditRootFolder)
        End With
    End Sub

    Protected Sub EnableTextBox(ByVal tb As TextBox, ByVal enable As Boolean)
        ' disable textbox fields
        tb.ReadOnly = Not (enable)
        If (enable) Then
            tb.BackColor = Color.FromKnownColor(KnownColor.Window)
        Else
            tb.BackColor = Color.FromKnownColor(KnownColor.Control)
        End If
    End Sub


    ''' <summary>
    ''' Whether the currently connected login has admin rights. If this is <c>False</c>, the fields are writeprotected and the db manger can not do changes, or it is in readonly mode.
    ''' </summary>
    Protected ReadOnly Property ConnectedAdminFlag()
        Get
            ' Admin mode requires an open admin connection, not merely an existing manager object.
            If Not mySam Is Nothing AndAlso mySam.ConnectionOpen Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Set text and tag of login info
    ''' </summary>
    ''' <param name="info">String with login name, <c>Nothing</c> if permission is unknown, blank string if no login is assigned</param>
    Protected Sub SetLoginInfo(ByVal txt As TextBox, ByVal btn As Button, ByVal info As String)
        ' The three cases are: Nothing means the permission could not be read, blank means no
        ' login is assigned, and any other value is the assigned login. Only the last case turns
        ' the button into Reset.
        If Util.IsBlank(info) Then
            btn.Text = Languages.GetString("SqlSpecify")
        Else
            btn.Text = Languages.GetString("BtnReset")
        End If
        If info Is Nothing Then
            txt.Text = "<" & Languages.GetString("SqlLoginNotDetectable") & ">"
        Else
            txt.Text = info
        End If
        ' Tag keeps the raw value, not the displayed text. DoAccessDialog uses it to decide
        ' between adding and removing a login.
        txt.Tag = info
    End Sub

    Protected Sub SetState()
        ' This database name must match the one in DoAccessDialog, or the logins shown would
        ' differ from those changed.
        Dim dbname As String = "Elvobex"

        txtRootFolder.Text = myDB.SqlServerConnection.getRootFolder
        txtServer.Text = mySoi.Servername
        lbSchemaLatest.Text = Me.myDB.SqlServerConnection.getLatestDBVersion
        lbSchemaExisting.Text = Me.myDB.SqlServerConnection.getDBVersion

        btnAdminLogin.Text = Languages.GetString("SqlServerMgrBtnAdminLogin")
        lblProductName.Text = ""
        lblFileVersion.Text = ""


        If ConnectedAdminFlag Then ' Admin logged in
            btnCancel.Text = Languages.GetString(120)
            SetLoginInfo(txtReadAccess, btnReadAccess, mySam.GetLogin("NormReader", dbname))
            SetLoginInfo(txtWriteAccess, btnWriteAccess, mySam.GetLogin("NormWriter", dbname))
            lblProductName.Text = mySam.ProductName & " - " & mySam.ProductEdition & ", Version: " & mySam.ProductVersion
            lblFileVersion.Text = "File Version: " & mySam.ProductFileDescription & ", " & mySam.ProductFileVersion
        Else
            btnCancel.Text = Languages.GetString(156)
        End If

        ' enable/disable textbox fields
        EnableTextBox(txtReadAccess, ConnectedAdminFlag)
        EnableTextBox(txtWriteAccess, ConnectedAdminFlag)
        ' enable/disable fields


        txtReadAccess.ReadOnly = True
        ' These two lines override the ReadOnly that EnableTextBox just set. Both boxes stay
        ' read-only in every mode, and the only lasting effect of those calls is the background
        ' color. Logins change only through the Specify/Reset buttons.
        txtWriteAccess.ReadOnly = True

        btnWriteAccess.Enabled = (Me.ConnectedAdminFlag)
        btnReadAccess.Enabled = (Me.ConnectedAdminFlag)

        ' Option Compare Text makes this a culture-aware string comparison, done character by
        ' character, not a numeric one. With equal-width parts such as "1.02.0003" < "1.02.0010"
        ' the result is True, so Upgrade is enabled only for an admin whose existing schema sorts
        ' below the latest.
        Me.cmdSchemaUpgrade.Enabled = Not ((Not Me.ConnectedAdminFlag) OrElse Not (Me.lbSchemaExisting.Text < Me.lbSchemaLatest.Text))

        ChangeComponentsAvailability()
    End Sub

    'Delete all data from form
    Private Sub ClearData()
        txtRootFolder.Text = ""
    End Sub

    Public Sub CancelDialog()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Disconnect()
        ' myDB is closed whenever it is present. mySam is closed only if still open. Both are set
        ' to Nothing, so repeated calls are harmless.
        If Not myDB Is Nothing Then
            myDB.SqlServerConnection.CloseConnection()
            myDB = Nothing
        End If
        If Not mySam Is Nothing Then
            If mySam.ConnectionOpen Then
                mySam.CloseConnection()
            End If
            mySam = Nothing
        End If
        'enable garbage collector (this is an important command and should allways be called if connection is closed or destroyed)
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Connects to a DB via serversettings and DB
    ''' </summary>
    ''' <param name="soi">Open Info to establish connection</param>
    Protected Function TryConnect(ByVal soi As ServerManager.ServerOpenInfo, ByVal tryAgainUi As Boolean, ByVal forceUi As Boolean) As Boolean
        Dim soi2 As ProjectManager.ProjectOpenInfo = soi.Clone()
        Dim sam As SqlAdminManager = Nothing
        ' create connection with flag that unstructured soi was opened
        Dim dbn As DbMain = mm.ServerManager.GetConnection(Me, soi2, forceUi, True, True, tryAgainUi, sam)
        If Not dbn Is Nothing Then
            ' Old connections are dropped only after the new one has opened, so a failed attempt
            ' leaves the current state untouched. Disconnect also clears mySam, so after a
            ' successful call admin mode rests on the admin manager returned with the new
            ' connection, unless the caller sets mySam again.
            Disconnect()
            myDB = dbn
            mySam = sam
            mySoi = soi2
            SetState()
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Connects to a DB via serversettings and DB
    ''' </summary>
    ''' <param name="soi">Open Info to establish connection</param>
    Protected Function TryConnectAdmin(ByVal soi As ServerManager.ServerOpenInfo) As Boolean
        Dim samg As db.SqlAdminManager = mm.ServerManager.GetAdminConnection(Me, soi, False, Nothing)

        ' create new server connection to manage database
        If Not samg Is Nothing Then
            ' TryConnect disconnects and replaces mySam, so samg must be assigned after it returns,
            ' not before.
            If Me.TryConnect(soi, False, False) Then
                ' no exceptions raised an all needed databases are existing
                If Not mySam Is Nothing AndAlso Not mySam Is samg AndAlso mySam.ConnectionOpen Then mySam.CloseConnection()
                mySam = samg
                SetState()
                Return True
            Else
                ' something wrong with database connection. Database mangement not possible. Free mySam.
                If samg.ConnectionOpen Then samg.CloseConnection()
                samg = Nothing
            End If
        End If
        SetState()


        'enable garbage collector (this is an important command and should allways be called if connection is closed or destroyed)
        GC.Collect()
        Return False
    End Function

    Private Sub btnCreateNewDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateNewDB.Click
        If Not InitCommand() Then Return

        ' disconnect all open Connections to Elvobex
        Disconnect()

        Dim soi2 As ProjectManager.ProjectOpenInfo = mySoi.Clone()

        ' create new server connection to the DB
        Dim samg As db.SqlAdminManager = mm.ServerManager.GetAdminConnection(Me, soi2, True, Languages.GetString("SqlServerMgrLblCreateNewDB"))

        ' create new server 
        If Not samg Is Nothing Then
            'Try to connect to DB after creating it
            If mm.ServerManager.CreateDb(Me, samg, soi2) AndAlso Me.TryConnect(soi2, False, False) Then
                If Not mySam Is Nothing AndAlso Not mySam Is samg AndAlso mySam.ConnectionOpen Then mySam.CloseConnection()
                mySam = samg
                SetState()
                Return
            End If

            ' something wrong with database connection. Database mangement not possible. Free mySam.
            If Not samg Is Nothing Then
                If samg.ConnectionOpen Then samg.CloseConnection()
                samg = Nothing
                'enable garbage collector (this is an important command and should allways be called if connection is closed or destroyed)
                GC.Collect()
            End If
        End If

        ' Try to connect to the previous database again
        If Not TryConnect(mySoi, False, False) Then
            ' connection not successfull => cancel form
            Me.CancelDialog()
        End If

    End Sub

    Private Sub btnDeleteDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDB.Click
        Dim ui As IProgressUI = mm.Form.ProgressUI

        If AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrDlgDelDBConfirm"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, Nothing) <> MsgBoxResult.Yes Then Return

        mySoi.Servername = Me.txtServer.Text

        ui.SetTitle(Languages.GetString("SqlServerMgrProgDelDBTitle"))
        ui.BeginUI(False)
        ui.SetMaxProgress(1, True)

        AppServices.HourglassShow()
        Dim success As Boolean

        ' The Finally ends the progress UI and hourglass even if DeleteDB throws. The exception
        ' then still propagates and the close/reconnect step below is skipped.
        Try
            ' Close current DB connection
            If Not myDB Is Nothing AndAlso myDB.SqlServerConnection.ConnectionOpen Then myDB.SqlServerConnection.CloseConnection()
            myDB = Nothing
            GC.Collect()
            mySam.Reconnect()

            ClearData()

            If mySam.DeleteDB(mySoi.DatabaseName, ui) Then
                success = True
                AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrDlgDelDBSuccess"), MsgBoxStyle.Information, Nothing)
            Else
                AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrDlgDelDBFailure"), MsgBoxStyle.Exclamation, Nothing)
            End If

        Finally
            ui.EndUI()
            AppServices.HourglassHide()
        End Try

        ' After a successful delete there is nothing to manage, so the form closes. On failure it
        ' reconnects, and cancels the dialog if that is not possible.
        If success Then
            Me.Close()
        Else
            Disconnect()

            ' Try to connect to new database
            If Not TryConnect(mySoi, False, False) Then
                ' connection not successfull => cancel form
                Me.CancelDialog()
            End If

        End If

    End Sub

    Private Sub btnRootFolderBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRootFolderBrowse.Click
        ' Open folder dialog
        Dim fd As New FolderBrowserDialog()
        Dim tmp As String
        If Me.txtRootFolder.Text <> "" Then
            tmp = Me.txtRootFolder.Text
        ElseIf mySoi.Servername = ".\SQLEXPRESS" Then 'Local database
            tmp = GlobalDeclarations.Options.DefaultWorkingFolder
        Else 'External database
            tmp = Util.ConcatPaths("C:\", GlobalDeclarations.Options.GlobalDefaultFolder)
        End If
        ' Only an existing folder can be chosen.
        fd.ShowNewFolderButton = False

        If tmp <> "" Then fd.SelectedPath = tmp

        If AppServices.ShowModalDialog(Me, fd) = Windows.Forms.DialogResult.OK Then
            txtRootFolder.Text = fd.SelectedPath
        End If
        fd = Nothing

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            AppServices.HourglassShow()
            Me.SaveData()
        Finally
            AppServices.HourglassHide()
        End Try
        ' Set here, not on the button: Mono closes a modal form as soon as its DialogResult is set,
        ' before the Click handler has saved.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Protected Sub SaveData()

        ' Only an admin writes the root folder. A failure is reported and swallowed, so
        ' InitCommand continues and CheckRootFolder then sees the folder still stored in the
        ' database.
        Try
            ' Status-Info abfragen
            If Me.ConnectedAdminFlag Then
                myDB.SqlServerConnection.setRootFolder(Me.txtRootFolder.Text)


            End If 'Me.ConnectedAdminFlag

        Catch ex As Exception

            StructureOperations.HandleDBException(ex, mm)
        End Try

    End Sub

    Private Sub SqlServerManagerForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.Disconnect()
    End Sub

    Private Sub btnAdminLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdminLogin.Click
        ' The clone is taken before InitCommand, so the login attempt uses the server info as it
        ' was when the button was clicked.
        Dim soi As ServerManager.ServerOpenInfo = DirectCast(mySoi.Clone, ServerManager.ServerOpenInfo)
        If Not InitCommand() Then Return
        Me.TryConnectAdmin(soi)
    End Sub


    Protected Function InitCommand() As Boolean
        SaveData()
        If Not CheckRootFolder() Then Return False
        Return True
    End Function

    Private Sub btnHomeServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHomeServer.Click
        If Not InitCommand() Then Return
        Me.TryConnect(mySoi, True, True)
    End Sub


    Protected Function AskLoginDelete(ByVal groupName As String, ByRef deleteLogin As Boolean) As Boolean

        Dim dialogResult As MsgBoxResult = AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrResetGroupAsk", groupName), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Languages.GetString("SqlServerMgrUsrGroupDlgTitle"))
        ' Yes removes the group and deletes its login, and No removes the group but keeps the
        ' login. Only Cancel returns False and aborts.
        deleteLogin = dialogResult = MsgBoxResult.Yes
        Return Not dialogResult = MsgBoxResult.Cancel
    End Function



    Private Sub DoAccessDialog(ByVal tb As TextBox, ByVal isReadOnly As Boolean)

        ' The Tag is set by SetLoginInfo. A blank value means a group is added, anything else
        ' means it is removed.
        Dim oldLogin As String = tb.Tag
        Dim success As Boolean
        Dim dbname As String = "Elvobex"

        Dim groupName As String
        Dim newfull As String ' new full name
        If isReadOnly Then
            groupName = "NormReader"
        Else
            groupName = "NormWriter"
        End If
        Try
            'if no login existing: Ask to specify one
            If Util.IsBlank(oldLogin) Then
                Dim name As String
                ' The Finally guarantees Deactivate even if InputBox throws.
                AppServices.ShowingGlobalModalWindowSwitch.Activate()
                Try
                    name = InputBox(Languages.GetString("SqlServerMgrUsrGroupDlg"), _
                        Languages.GetString("SqlServerMgrUsrGroupDlgTitle"))
                Finally
                    AppServices.ShowingGlobalModalWindowSwitch.Deactivate()
                End Try

                ' if no groupname could be obtained from the user return
                If Util.IsBlank(name) Then Return

                ' If login was entered in full domain notation, cut out domain
                newfull = Util.GetWindowsAccountFullName(name)
                ' If the account name cannot be resolved, the name is used exactly as typed.
                If Not Util.IsBlank(newfull) Then
                    name = newfull
                End If
                success = mySam.AddUser(groupName, isReadOnly, name, dbname, "WinNTGroup")
                GC.Collect()
                If success Then
                    AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrSetGroupSuccess", name), MsgBoxStyle.Information, Languages.GetString("SqlServerMgrUsrGroupDlgTitle"))
                    tb.Text = name
                Else
                    MsgAndExForm.DoDialog(Me, mySam.LastException, Languages.GetString("SqlServerMgrSetGroupFailure"), Nothing)
                End If
            Else  'Login is existing: Ask to remove or cancel
                Dim deleteLogin As Boolean

                If Not AskLoginDelete(oldLogin, deleteLogin) Then Return

                success = mySam.RemoveUser(groupName, deleteLogin, dbname)
                If success Then
                    AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrResetGroupSuccess", oldLogin), MsgBoxStyle.Information, Languages.GetString("SqlServerMgrUsrGroupDlgTitle"))
                    tb.Text = ""
                Else
                    MsgAndExForm.DoDialog(Me, mySam.LastException, Languages.GetString("SqlServerMgrSetGroupFailure"), Nothing)
                End If
            End If

        Catch ex As Exception

            AppServices.DebugDisplayException(Me, ex, GlobalDeclarations.NormDebug, False, Nothing, True)

        End Try

        ' SetState runs even after an exception and re-reads both logins from the server,
        ' replacing the text set above.
        Me.SetState()

    End Sub

    Private Sub btnReadAccess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadAccess.Click
        DoAccessDialog(txtReadAccess, True)
    End Sub

    Private Sub btnWriteAccess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteAccess.Click
        DoAccessDialog(txtWriteAccess, False)
    End Sub

    Private Sub cmdSchemaUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchemaUpgrade.Click

        ' Both versions are read before confirmation only to show them in the question.
        Dim oldVersion As String = Me.myDB.SqlServerConnection.getDBVersion
        Dim newVersion As String = Me.myDB.SqlServerConnection.getLatestDBVersion

        Dim ui As IProgressUI
        Dim success As Boolean

        If AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrUpgradeDlg", oldVersion, newVersion), MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, Languages.GetString("SqlServerMgrUpgradeDlgTitle")) <> MsgBoxResult.Yes Then
            Return
        End If

        ' MainManager availability
        ui = mm.Form.ProgressUI
        success = Me.mySam.ConvertDB(Me.mySoi.DatabaseName, Me.mySoi.OleDbProvider, ui)

        If success Then
            AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrUpgradeDlgSuccess"), MsgBoxStyle.Information, Languages.GetString("SqlServerMgrUpgradeDlgTitle"))
            SetState()
        Else
            AppServices.MsgBox2(Me, Languages.GetString("SqlServerMgrUpgradeDlgFailure"), MsgBoxStyle.Exclamation, Languages.GetString("SqlServerMgrUpgradeDlgTitle"))
        End If

        SetState()

    End Sub


End Class
