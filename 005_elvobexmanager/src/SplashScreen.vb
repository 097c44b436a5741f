' Shows a splash/about form placed from saved window options and filled with the installed version
' and license details. Load positions the form, sets the version text, then calls SetLicenseInfo.
' The license button calls SetLicenseInfo again after its dialog, so the labels pick up any
' change. ShowButtons must be set before Load, since it decides which buttons appear. The manager
' passed to the constructor may be Nothing, in which case license data is read directly through a
' helper.
Imports elvobex.lib
Friend NotInheritable Class SplashScreen

    Public ShowButtons As Boolean

    Protected Const WM_DDE_INITIATE As Integer = &H3E0

    Private mm As MainManager

    Private Sub SplashScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The saved position comes first, so that Screen.FromControl picks the monitor the form
        ' last appeared on.
        Me.Location = New Point(CInt(Options.FormLeft), CInt(Options.FormTop))

        Dim s As Screen = Screen.FromControl(Me)
        Dim rect As Rectangle = Rectangle.Intersect(s.WorkingArea, Me.Bounds)
        ' No overlap with that screen's working area means the saved spot is off-screen, so the
        ' form falls back to the centre of the primary screen.
        If rect.IsEmpty Then
            Me.Location = Screen.PrimaryScreen.WorkingArea.Location
            Me.CenterToScreen()
        Else
            Dim workingArea = s.WorkingArea
            ' Centres the form within the working area, e.g. left 0, width 1920 and form width 400
            ' gives Left = 0 + (1920 - 400) / 2 = 760.
            Me.Left = CInt(workingArea.Left + (workingArea.Width - Me.Width) / 2)
            Me.Top = CInt(workingArea.Top + (workingArea.Height - Me.Height) / 2)
        End If

        Dim installedVersion As System.Version = ManagerServices.GetOwnInstalledVersion()

        Version.Text = Languages.Languages.GetString("InstalledVersion") & ": " & ManagerServices.FormatVersion(installedVersion)

        SetLicenseInfo()

        If ShowButtons = False Then
            CloseButton.Visible = False
            LicenseButton.Visible = False
        Else
            ' The credits button is visible only if Shift is held down while the form loads.
            CredentialsButton.Visible = (Control.ModifierKeys And Keys.Shift) <> 0
            CloseButton.Text = Languages.Languages.GetString(156)
            LicenseButton.Text = Languages.Languages.GetString("BtnLicense")
        End If
    End Sub

    Private Sub SetLicenseInfo()
        ' The null-conditional call yields Nothing when no manager was given, which sends control
        ' into the fallback below.
        Dim LicData As elvobex.manager.License.LicenseData = mm?.LicensingManager.GetLicenseData(False)
        If LicData Is Nothing Then
            'caused when "edit skript" was started BEFORE start of norfemgr4.exe
            LicData = New elvobex.manager.License.LicenseData With {.LicenseID = "NF4:"}
            Dim LicensingHelper As New elvobex.manager.License.LicensingHelper("-"c)
            LicensingHelper.LoadLicense2(LicData)
        End If
        ' LicenseType is tested as a Boolean, so the owner and key are shown only when it converts
        ' to True; otherwise both labels are cleared.
        If LicData IsNot Nothing AndAlso LicData.LicenseType Then
            Dim sGueltigkeit As String
            ' Only limit types other than None and Deployed add a valid-till line; otherwise the
            ' last line stays empty.
            If LicData.GetLimitType() <> elvobex.manager.License.LicensingHelpModule.LicenseLimitType.None And LicData.GetLimitType() <> elvobex.manager.License.LicensingHelpModule.LicenseLimitType.Deployed Then
                sGueltigkeit = Languages.Languages.GetString("DlgLicWizValidTill", LicData.GetLimitDate())
            Else
                sGueltigkeit = ""
            End If
            ' The name parts are joined with spaces and trimmed, so a missing title or first name
            ' leaves no stray leading or trailing blank.
            Copyright.Text = Languages.Languages.GetString(144) & Environment.NewLine & LicData.LicenseOwner.Firma & Environment.NewLine & (LicData.LicenseOwner.Title & " " & LicData.LicenseOwner.Firstname & " " & LicData.LicenseOwner.Lastname).Trim & Environment.NewLine & sGueltigkeit
            License.Text = Languages.Languages.GetString(470) & ": " & elvobex.manager.License.LicensingHelper.LicTypeToString(LicData.LicenseType, False, False) & Environment.NewLine & Languages.Languages.GetString(137) & " " & LicData.LicenseKey
        Else
            Copyright.Text = ""
            License.Text = ""
        End If
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Public Sub New(Optional M As MainManager = Nothing)
        ' call the designer generated code
        InitializeComponent()
        ' The stored manager feeds SetLicenseInfo and the license button.
        mm = M
    End Sub

    Private Sub LicenseButton_Click(sender As Object, e As EventArgs) Handles LicenseButton.Click
        mm.LicensingManager.ShowProgramLicense(False)
        ' Rereads the license after the dialog closes, so the labels reflect any license the user
        ' just entered.
        SetLicenseInfo()
    End Sub

    Private Sub CredentialsButton_Click(sender As Object, e As EventArgs) Handles CredentialsButton.Click
        Dim s As String
        ' Builds the credits text line by line for a single information box.
        s &= "Elvobex Manager Development Team" + vbNewLine
        s &= vbNewLine
        s &= vbNewLine
        s &= "Concept: Prof. Dr. Peter Sample (Managing Director)" + vbNewLine
        s &= vbNewLine
        s &= "Lead Developer: Anna Beispiel" + vbNewLine
        s &= vbNewLine
        s &= "Project Advisor & Elvobex 1.0 Developer: Jonas Muster" + vbNewLine
        s &= vbNewLine
        s &= "SQL Server & Plugin Developer: Lukas Probe" + vbNewLine
        s &= vbNewLine
        s &= "Working Students: " + vbNewLine
        s &= "Tom Example" + vbNewLine
        s &= "Lea Demo" + vbNewLine
        s &= "Max Test" + vbNewLine
        s &= vbNewLine
        s &= "Graphic Design: Nina Entwurf" + vbNewLine
        s &= vbNewLine
        s &= "Manual Author: Eva Handbuch" + vbNewLine
        s &= "Lead Translator: Paul Translate" + vbNewLine
        s &= "Second Translator: Mia Sprache" + vbNewLine

        [lib].AppServices.MsgBox2(Me, s, MsgBoxStyle.Information, "Developer Credentials")
    End Sub

End Class
