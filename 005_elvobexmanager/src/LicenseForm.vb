' A Windows Forms dialog for entering or reviewing a license key and its owner, which re-checks
' the key on each edit and writes accepted values back to a license record. SetData loads the
' fields from a record, and each change to the key, company or name fields reruns CheckLicense.
' CheckLicense keeps the last successful check in tmpLic, fills the derived fields and sets
' whether OK is enabled. The OK handler copies tmpLic's key data and the trimmed owner fields into
' LicData, which LicenseInfo returns.
Option Compare Text

Imports elvobex.manager.License
Imports elvobex.manager.License.LicensingHelper
Imports elvobex.manager.License.LicensingHelpModule
Friend Class LicenseForm
    ''' <summary>
    ''' Record given to SetData; the OK handler writes into it.
    ''' </summary>
    Dim LicData As LicenseData
    ''' <summary>
    ''' Result of the last key check; it is reset before each check, so it is non-Nothing only when
    ''' the current key passed.
    ''' </summary>
    Dim tmpLic As LicenseData

    Public ReadOnly Property LicenseInfo()
        Get
            Return LicData
        End Get
    End Property

    Public Sub SetData(ByVal Lic As LicenseData, ByVal mm As MainManager)
        ' Cleared so that OK cannot apply a check result left from an earlier record.
        tmpLic = Nothing
        If Not Lic Is Nothing Then
            LicData = Lic
            If Not mm Is Nothing Then
                LicenseNotice1_Label.Text = mm.LicensingManager(Lic)
            End If
            LicenseKey_Edit.Text = Lic.LicenseKey
            ' Owner names load only when the company is not the localized test-license marker.
            ' Under Option Compare Text this comparison ignores case.
            If Lic.LicenseOwner.Firma <> languages.Languages.GetString("DlgLicWizTestLicense") Then
                Firma_Edit.Text = Lic.LicenseOwner.Firma
                Lastname_Edit.Text = Lic.LicenseOwner.Lastname
                Firstname_Edit.Text = Lic.LicenseOwner.Firstname
            End If
            Title_Edit.Text = Lic.LicenseOwner.Title
            txtPrefix.Text = Lic.LicenseID
            ' A time-limited license shows its type and enables OK before the check. The
            ' CheckLicense call below can then overwrite both.
            If Lic.IsTimeLimitLicense Then
                LicenseType_Edit.Text = LicensingHelper.LicTypeToString(Lic.LicenseType, False, False)
                Ok_Button.Enabled = True
            End If
            CheckLicense()
        Else
            LicenseKey_Edit.Text = ""
            Firma_Edit.Text = ""
            Lastname_Edit.Text = ""
            Firstname_Edit.Text = ""
            Title_Edit.Text = ""
        End If
    End Sub

    Private Sub LoadStrings()
        LicenseNotice2_Label.Text = languages.Languages.GetString(129)
        LicenseNotice3_Label.Text = languages.Languages.GetString(130)
        LicenseKey_Label.Text = languages.Languages.GetString(137)
        Firma_Label.Text = languages.Languages.GetString(131)
        Surname_Label.Text = languages.Languages.GetString(132)
        Firstname_Label.Text = languages.Languages.GetString(133)
        Title_Label.Text = languages.Languages.GetString(134)
        LicenseNo_Label.Text = languages.Languages.GetString(135)
        LicenseType_Label.Text = languages.Languages.GetString(136)
        LicenseUsingLimit_Label.Text = languages.Languages.GetString(145)
        Ok_Button.Text = languages.Languages.GetString("frmExport_btnOK")
        Cancel_Button.Text = languages.Languages.GetString(120)
    End Sub

    Private Sub LicenseForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = Images.IconElvobex
        ' Given the form's background so the read-only prefix blends in.
        txtPrefix.BackColor = Me.BackColor
        LoadStrings()
    End Sub

    Protected Sub CheckLicense()
        tmpLic = Nothing
        ' A blank key skips CheckLicenseKey. Otherwise the key is checked against LicData's ID and
        ' the current owner names, and the fields below read tmpLic after a True result.
        If LicenseKey_Edit.Text.Trim <> "" AndAlso _
            CheckLicenseKey(LicenseKey_Edit.Text, LicData.LicenseID, tmpLic, _
            Firma_Edit.Text, Lastname_Edit.Text, Firstname_Edit.Text) Then
            LicenseNo_Edit.Text = tmpLic.LicenseNo
            LicenseType_Edit.Text = LicensingHelper.LicTypeToString(tmpLic.LicenseType, False, False)
            ' Uses And, so all three tests run. A period is shown only for a limit type other than
            ' None or the no-time-limit one, and only when a period exists.
            If Not tmpLic.GetLimitType = LicenseLimitType.None And _
                Not tmpLic.GetLimitType = LicenseLimitType.IsNoTimeLimitLicense And _
                Not tmpLic.GetLimitPeriod Is Nothing Then
                LicenseUsingLimit_Edit.Text = tmpLic.GetLimitPeriod.ToString
            Else
                LicenseUsingLimit_Edit.Text = ""
            End If
            ' A valid key also needs a non-blank company or last name. For example, a blank
            ' company with last name "Smith" enables OK.
            If Not elvobex.lib.Util.IsBlank(Firma_Edit.Text) OrElse _
               Not elvobex.lib.Util.IsBlank(Lastname_Edit.Text) Then
                Ok_Button.Enabled = True
            Else
                Ok_Button.Enabled = False
            End If
        Else
            ' A blank or rejected key clears every derived field and blocks OK.
            LicenseNo_Edit.Text = ""
            LicenseUsingLimit_Edit.Text = ""
            LicenseType_Edit.Text = ""
            Ok_Button.Enabled = False
        End If
    End Sub

    Private Sub LicenseKey_Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LicenseKey_Edit.ValueChanged
        CheckLicense()
    End Sub

    Private Sub Ok_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok_Button.Click
        ' Key data is copied only after a successful check, while the owner fields are always
        ' written.
        If Not tmpLic Is Nothing Then
            LicData.LicenseKey = tmpLic.LicenseKey
            LicData.LicenseNo = tmpLic.LicenseNo
            LicData.LicenseType = tmpLic.LicenseType
            LicData.LicenseLimit = tmpLic.LicenseLimit
        End If
        LicData.LicenseOwner.Firma = Firma_Edit.Text.Trim
        LicData.LicenseOwner.Firstname = Firstname_Edit.Text.Trim
        LicData.LicenseOwner.Lastname = Lastname_Edit.Text.Trim
        LicData.LicenseOwner.Title = Title_Edit.Text.Trim
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

    End Sub

    ''' <summary>
    ''' The key is validated against the owner names, so name edits rerun the check.
    ''' </summary>
    Private Sub Lastname_Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Lastname_Edit.ValueChanged
        CheckLicense()
    End Sub

    Private Sub Firstname_Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Firstname_Edit.ValueChanged
        CheckLicense()
    End Sub

    Private Sub Firma_Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Firma_Edit.ValueChanged
        CheckLicense()
    End Sub

    Private Sub LicenseForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The border is removed only after the form is first displayed.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
    End Sub

End Class
