' A modal dialog reports the outcome of a previous SQL Server connection attempt and lets the user
' edit the server name, or create a new database. The shared DoDialog builds the form, fills its
' message and option controls from the arguments, shows it modally, then hands the admin manager
' and the "as standard" choice back through ByRef parameters before disposing the form. The Load
' handler sets the texts and collapses the warning icon and details columns when they have nothing
' to show. Both OK and create-database store the edited name in mySoi before acting.
Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.languages.Languages
Imports elvobex.manager.Images

Friend Class SqlServerLoginForm
    Inherits Form

    Protected pr As Project
    Private mySoi As ServerManager.ServerOpenInfo
    Protected mySam As SqlAdminManager
    Protected myResult As SqlServerConnection.ConnectResultEnum
    Protected myEx As Exception

    Protected Sub New(ByVal pr As Project, ByVal soi As ServerManager.ServerOpenInfo)
        InitializeComponent()
        Me.mySoi = soi
        Me.pr = pr
    End Sub

    Public Shared Function DoDialog(ByVal owner As Form, ByVal pr As Project, ByVal soi As ServerManager.ServerOpenInfo,
            ByVal lastResult As SqlServerConnection.ConnectResultEnum, ByVal enableCreateDb As Boolean,
            ByVal showMakeStandard As Boolean, ByRef makeStandard As Boolean, ByRef sam As SqlAdminManager,
            Optional ByVal ex As Exception = Nothing) As DialogResult
        Dim f As New SqlServerLoginForm(pr, soi)
        ' The option stays set only when it is both requested and shown: True And False gives
        ' False, so a hidden checkbox always starts unchecked.
        makeStandard = makeStandard And showMakeStandard
        With f
            .lbMsg.Text = pr.ServerManager.GetStringForConnectionResult(lastResult, soi)
            .btnCreateNewDB.Visible = enableCreateDb
            .cboxAsStandard.Checked = makeStandard
            .cboxAsStandard.Visible = showMakeStandard
            .myEx = ex
            .myResult = lastResult
        End With
        Dim ret As DialogResult = AppServices.ShowModalDialog(owner, f)
        ' Copied back whatever the dialog result. It is Nothing unless database creation
        ' succeeded, because only btnCreateNewDB_Click assigns mySam.
        sam = f.mySam
        ' On cancel, makeStandard keeps the value computed above rather than the checkbox state.
        If ret = DialogResult.OK Then
            makeStandard = f.cboxAsStandard.Checked
        End If
        If Not f.IsDisposed Then
            f.Dispose()
        End If
        Return ret
    End Function

    Private Sub SqlServerLoginForm_Load(ByVal sender As Object, ByVal e As EventArgs) _
            Handles MyBase.Load
        WinFormUtils.InitTooltips(Me, "sqlog2_", ToolTipManager)
        InitializeGUI()
    End Sub

    Private Sub InitializeGUI()
        Text = GetString("Server: " & mySoi.Servername)
        Icon = IconElvobex
        lbServer.Text = GetString("SqlServerLoginLblServer")
        txtServer.Text = mySoi.Servername
        btnOK.Text = GetString(119)
        btnCancel.Text = GetString(120)
        btnDetails.Text = GetString("BtnDetail")
        cboxAsStandard.Text = GetString("SqlChooseServerCBoxAsStandard")
        btnCreateNewDB.Text = GetString("SqlServerLoginBtnCreateNew")
        DisplayResultValues()
    End Sub

    Protected Sub DisplayResultValues()
        ' These two results need no warning, so setting the first column's width to 0 collapses
        ' the icon space.
        If myResult = SqlServerConnection.ConnectResultEnum.startingUp_1 Or
                myResult = SqlServerConnection.ConnectResultEnum.SuccessOpen_0 Then
            'no further information to display
            PictureBox1.Visible = False
            TableLayoutPanel1.ColumnStyles(0).Width = 0
        Else
            ' The Using block disposes the temporary 16x16 icon once its bitmap copy is taken. The
            ' copy is then stretched to 24x24.
            Using warnIcon As New Icon(SystemIcons.Warning, 16, 16)
                PictureBox1.Image = warnIcon.ToBitmap
            End Using
            PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
            PictureBox1.Size = New Size(24, 24)
        End If

        ' With no exception there is nothing for the details button to show, so it and its column
        ' are hidden.
        If myEx Is Nothing Then
            btnDetails.Visible = False
            TableLayoutPanel1.ColumnStyles(2).Width = 0
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnOK.Click
        mySoi.Servername = txtServer.Text
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCreateNewDB_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnCreateNewDB.Click
        Dim pui As IProgressUI = pr.ProgressUI
        Dim ok As Boolean
        mySoi.Servername = txtServer.Text
        ' The name is copied first so that the admin connection and CreateDb use the edited
        ' server.
        Dim sam As SqlAdminManager = pr.ServerManager.GetAdminConnection(Me, mySoi, True,
            GetString("SqlServerMgrLblCreateNewDB"))
        If Not sam Is Nothing Then
            If pr.ServerManager.CreateDb(Me, sam, mySoi) Then
                ok = True
                mySam = sam
            Else
                ' On failed creation the connection is closed and discarded, and ok stays False.
                If sam.ConnectionOpen Then sam.CloseConnection()
                sam = Nothing
                GC.Collect()
            End If
        End If
        ' Setting DialogResult on a modal form closes it. When ok is False, the dialog stays open
        ' for another try.
        If ok Then
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub SqlServerLoginForm_Shown(ByVal sender As Object, ByVal e As EventArgs) _
            Handles Me.Shown
        txtServer.Focus()
    End Sub

    Private Sub btnDetails_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnDetails.Click
        AppServices.DebugDisplayException(Me, myEx, NormDebug, False, Nothing, False)
    End Sub
End Class
