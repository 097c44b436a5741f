' Asks the user whether to open from a local file or from a server, and returns the choice as a
' FileOrServerEnum. DoDialog returns FILE without showing anything when no home server is
' configured or the server option is disabled. Otherwise it builds the form, sets caption and
' message, and shows it modally. It then returns the result field, which each button handler sets
' before closing the form.
Imports elvobex.manager.languages

Namespace forms
Friend Class DlgOpenFileOrServer

    Protected result As GlobalDeclarations.FileOrServerEnum
    Protected mm As MainManager


    Shared Function DoDialog(ByVal owner As Form, ByVal caption As String _
            , ByVal text As String, ByVal enableServer As Boolean) As GlobalDeclarations.FileOrServerEnum

        ' A blank home server leaves only the file choice, so no prompt is needed.
        If elvobex.lib.Util.IsBlank(GlobalDeclarations.Options.HomeServer) Then Return GlobalDeclarations.FileOrServerEnum.FILE
        If Not enableServer Then Return GlobalDeclarations.FileOrServerEnum.FILE

        Dim dlg As New DlgOpenFileOrServer
        dlg.Text = caption
        dlg.lbInfo.Text = text
        dlg.cmdServer.Enabled = enableServer
        elvobex.lib.AppServices.ShowModalDialog(owner, dlg)
        Return dlg.result
    End Function


    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub cmdFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdFile.Click

        result = GlobalDeclarations.FileOrServerEnum.FILE
        Me.Close()
    End Sub

    Private Sub cmdServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdServer.Click

        result = GlobalDeclarations.FileOrServerEnum.SERVER
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdCancel.Click

        result = GlobalDeclarations.FileOrServerEnum.CANCEL
        Me.Close()
    End Sub

    Private Sub DlgOpenFileOrServer_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load

        ' Button images are converted from icons and captions are localized each time the form
        ' loads.
        cmdFile.Image = Images.IconOpen.ToBitmap
        cmdServer.Image = Images.IconOpenFromServer.ToBitmap

        cmdCancel.Text = Languages.GetString(120)
        cmdServer.Text = Languages.GetString("BtnServer")
        cmdFile.Text = Languages.GetString("BtnFile")
    End Sub

End Class
End Namespace
