Imports elvobex.lib
Imports elvobex.manager.languages
Imports elvobex.manager.License

''' <summary>
''' Sets the structure's password (File > Password): the new password twice; an empty one takes
''' the password away. The structure keeps only the password's digest, which MainManager's
''' CheckPassword compares when the structure is opened.
''' </summary>
Friend Class PasswordForm
    Inherits Form

    Private PasswordLabel As New Label
    Private PasswordBox As New TextBox
    Private RepeatLabel As New Label
    Private RepeatBox As New TextBox
    Private WithEvents OKButton As New Button
    Private CancelBtn As New Button

    Public Sub New(ByVal privileged As Boolean)
        MyBase.New()
        If privileged Then Text = Languages.GetString("PasswordRW") Else Text = Languages.GetString("PasswordRO")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(330, 105)

        PasswordLabel.SetBounds(10, 13, 120, 20)
        PasswordLabel.Text = Languages.GetString(923)
        PasswordBox.SetBounds(135, 10, 185, 22)
        PasswordBox.UseSystemPasswordChar = True
        RepeatLabel.SetBounds(10, 43, 120, 20)
        RepeatLabel.Text = Languages.GetString("PasswordRepeat")
        RepeatBox.SetBounds(135, 40, 185, 22)
        RepeatBox.UseSystemPasswordChar = True
        OKButton.SetBounds(160, 72, 75, 25)
        OKButton.Text = Languages.GetString(119)
        CancelBtn.SetBounds(245, 72, 75, 25)
        CancelBtn.Text = Languages.GetString(120)
        CancelBtn.DialogResult = DialogResult.Cancel
        AcceptButton = OKButton
        CancelButton = CancelBtn
        Controls.AddRange(New Control() {PasswordLabel, PasswordBox, RepeatLabel, RepeatBox, OKButton, CancelBtn})
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        If PasswordBox.Text <> RepeatBox.Text Then
            AppServices.MsgBox2(Me, Languages.GetString("PasswordMismatch"), MsgBoxStyle.Exclamation, Text)
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Asks for the new password of the open structure and stores its digest (none for an empty
    ''' password).
    ''' </summary>
    Public Shared Sub DoDialog(ByVal mm As MainManager, ByVal privileged As Boolean)
        Dim f As New PasswordForm(privileged)
        If AppServices.ShowModalDialog(mm.Form, f) <> DialogResult.OK Then Return
        If f.PasswordBox.Text = "" Then
            mm.db.Properties.Password = ""
        Else
            mm.db.Properties.Password = CStr(LicensingHelper.GetStringDigest(f.PasswordBox.Text, 31, 1))
        End If
    End Sub
End Class
