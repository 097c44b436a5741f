' Shows a modal dialog that collects a server name, an authentication mode and credentials for an
' administrative login. DoDialog fills the form's fields from its arguments, shows the form, and
' copies the edited values back through the ByRef arguments only when the result is OK. Each
' change of the authentication combo re-enables the text boxes and resets the login to that mode's
' default.
Imports elvobex.manager.languages, elvobex.lib
Friend Class SqlServerAdminLoginForm
    Private mySoi As ServerManager.ServerOpenInfo
    Protected myLoginUser As String
    Protected myLoginPass As String
    Protected mySqlServerAuth As Boolean
    Protected myAllowChangeServer As Boolean
    ''' <summary>
    ''' The form is disposed before returning whatever the result, and on Cancel the ByRef arguments
    ''' keep their incoming values. A Nothing title leaves the caption empty, so InitializeGUI
    ''' substitutes the localized default.
    ''' </summary>
    Public Shared Function DoDialog(ByVal owner As System.Windows.Forms.Form, ByVal soi As ServerManager.ServerOpenInfo, ByVal allowChangeServer As Boolean, ByRef loginUser As String, ByRef loginPassw As String, ByRef sqlServerAuth As Boolean, Optional ByVal title As String = Nothing) As DialogResult
        Dim f As New SqlServerAdminLoginForm
        f.mySoi = soi
        f.myLoginUser = loginUser
        f.myLoginPass = loginPassw
        f.mySqlServerAuth = sqlServerAuth
        f.Text = title
        f.myAllowChangeServer = allowChangeServer
        Dim result As DialogResult = AppServices.ShowModalDialog(owner, f)
        If result = DialogResult.OK Then
            loginUser = f.myLoginUser
            loginPassw = f.myLoginPass
            sqlServerAuth = f.mySqlServerAuth
        End If
        If Not f.IsDisposed Then f.Dispose()
        Return result
    End Function

    Protected Sub New()
        InitializeComponent()
    End Sub

    Private Sub SqlServerAdminLoginForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WinFormUtils.InitTooltips(Me, "sqadml_", ToolTipManager)
        InitializeGUI()
    End Sub

    Private Sub InitializeGUI()
        If String.IsNullOrEmpty(Me.Text) Then
            Me.Text = Languages.GetString("SqlServerAdminCaption")
        End If
        Me.Icon = Images.IconElvobex

        lbServer.Text = Languages.GetString("SqlServerAdminLblServer")
        lbAuthentication.Text = Languages.GetString("SqlServerAdminLblAuth")
        lbLoginUser.Text = Languages.GetString("SqlServerAdminLblLogin")
        lbLoginPass.Text = Languages.GetString("SqlServerAdminLblPass")
        lbDescr.Text = Languages.GetString("SqlServerAdminLblDescr")
        txtServer.Text = mySoi.Servername
        With cboxAuthentication
            .Items.Clear()
            .Items.Add(Languages.GetString("SqlServerAdminCboxAuthSQL"))
            .Items.Add(Languages.GetString("SqlServerAdminCboxAuthWin"))
            ' Index 0 means SQL Server authentication and index 1 Windows authentication, and
            ' SqlServerAuth relies on the same order.
            .SelectedIndex = If(mySqlServerAuth, 0, 1)
        End With

        btnOK.Text = Languages.GetString(119)
        btnCancel.Text = Languages.GetString(120)

        ' These calls run even if the index assignment above raised no change event, so the
        ' enabled state and default login are always set.
        SetState()
        SetDefaultLoginForAuthenticationMethod()
        ' The defaults are written first, and the caller's login replaces them only for SQL Server
        ' authentication with a non-empty user.
        If mySqlServerAuth AndAlso Not String.IsNullOrEmpty(myLoginUser) Then
            txtLoginUser.Text = myLoginUser
            txtLoginPass.Text = myLoginPass
        End If
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The values are copied into fields because DoDialog reads them after the form has closed.
        mySqlServerAuth = SqlServerAuth
        mySoi.Servername = txtServer.Text
        myLoginUser = txtLoginUser.Text
        myLoginPass = txtLoginPass.Text

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Protected ReadOnly Property SqlServerAuth() As Boolean
        Get
            ' Any index except 1, including -1 when nothing is selected, counts as SQL Server
            ' authentication.
            Return Not cboxAuthentication.SelectedIndex = 1
        End Get
    End Property

    Protected Sub SetState()
        WinFormUtils.EnableTextBox(txtLoginUser, SqlServerAuth)
        WinFormUtils.EnableTextBox(txtLoginPass, SqlServerAuth)
        WinFormUtils.EnableTextBox(txtServer, myAllowChangeServer)
    End Sub
    Protected Sub SetDefaultLoginForAuthenticationMethod()
        If Not SqlServerAuth Then
            txtLoginUser.Text = System.Windows.Forms.SystemInformation.UserDomainName & "\" & System.Windows.Forms.SystemInformation.UserName
            txtLoginPass.Text = ""
        Else
            txtLoginUser.Text = "sa"
            txtLoginPass.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Switching the mode discards any typed credentials in favor of the new mode's defaults.
    ''' </summary>
    Private Sub cboxAuthentication_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxAuthentication.SelectedIndexChanged
        SetState()
        SetDefaultLoginForAuthenticationMethod()
    End Sub
End Class
