' Shows one checkbox and one state label for each of four plugin deployers and lets the user
' switch their configuration on or off. OnLoad fills the texts and calls SetState, which asks each
' deployer in PluginDeployerMain.Deployers for its state. OK either hands the work to an elevated
' copy of the program and closes, or saves every checkbox into its deployer, applies the
' configuration once, and then closes or refreshes. The flag runningInInstaller is set in the
' constructor before OnLoad runs, and it is read by LoadStrings, IsElevationRequired and the OK
' handler.
Option Compare Text
Imports elvobex.manager.languages
Namespace deployment
Partial Friend Class PluginDeployForm
    Inherits Form

    Protected Deployer As PluginDeployerMain ' gibt die Klasse, die die Deployment-Informationen aller Plugins bereithält.
    Protected runningInInstaller As Boolean ' Diese Formularinstanz wird aus dem Installer heraus geöffnet.

    ''' <summary>
    ''' closeOnOK also marks installer mode: the form is not centered, elevation is never requested,
    ''' and OK closes the form instead of refreshing it.
    ''' </summary>
    Public Sub New(ByVal owner As Form, ByVal deployer As PluginDeployerMain, ByVal closeOnOK As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Owner = owner
        If Not closeOnOK Then
            Me.CenterToParent()
        End If
        Me.Deployer = deployer
        Me.runningInInstaller = closeOnOK

    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' When elevation is needed, nothing is saved in this process; the elevated process does
        ' the saving and this form closes.
        If IsElevationRequired() Then
            PerformElevation()
            Return
        End If

        ' Every deployer is saved in this pass, even after one whose SaveConfig returns False.
        Dim allSaved As Boolean = True
        For Each pd As PluginDeployerBase In PluginDeployerMain.Deployers
            ' For example, if the deployers return True, False, True, allSaved ends as False and
            ' the admin hint is shown once.
            allSaved = Me.SaveConfig(pd) And allSaved
        Next

        ' The configuration is applied once, after all deployers are saved, whether or not every
        ' save succeeded.
        Me.Deployer.DoApplyConfiguration()

        If Not allSaved Then
            elvobex.lib.AppServices.MsgBox2(Me, languages.Languages.GetString("LabelPluginAdminInfo"), MsgBoxStyle.Exclamation, Me.Text)
        End If

        If Me.runningInInstaller Then
            Me.Close()
        Else
            ' Reloads the checkboxes and labels so that they show the configuration just applied.
            SetState()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Only this button sets a DialogResult; the OK path closes or refreshes without one.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Protected Sub LoadStrings()
        Me.lbHeaderActivate.Text = languages.Languages.GetString("LabelPluginActivate")
        Me.lbHeaderDescr.Text = languages.Languages.GetString("LabelPluginDescr")
        Me.lbHeaderState.Text = languages.Languages.GetString("LabelPluginState")
        Me.lbAdminInfo.Text = languages.Languages.GetString("LabelPluginAdminInfo")
        Me.Text = languages.Languages.GetString("FormPluginDeployer")
        If Me.runningInInstaller Then
            Cancel_Button.Text = languages.Languages.GetString(Lang.CmdCancel)
            OK_Button.Text = languages.Languages.GetString(Lang.CmdNext)
        Else
            ' Outside the installer, the OK caption depends on whether saving needs admin rights.
            If IsElevationRequired() Then
                OK_Button.Text = languages.Languages.GetString("CmdChange")
            Else
                OK_Button.Text = languages.Languages.GetString(Lang.Ändern)
            End If
            Cancel_Button.Text = languages.Languages.GetString(Lang.Abbrechen)
        End If
    End Sub
    Protected Sub PerformElevation()
        ' The elevated copy is started with /PLUGINDEPLOY and this form stays hidden until it
        ' exits. Any exception from starting or waiting is swallowed, so the form closes in every
        ' case.
        Dim startInfo As ProcessStartInfo = elvobex.lib.AppServices.GetStartInfoForElevation(Me.Parent)
        startInfo.Arguments = "/PLUGINDEPLOY"
        Me.Visible = False
        Try
            Using p As Process = Process.Start(startInfo)
                p.WaitForExit()
            End Using
        Catch ex As Exception

        End Try
        Me.Close()
    End Sub
    ' Wenn das Setzen von Einstellungen nur mit Adminrechten machbar ist,
    ' gibt diese Funktion True zurück.
    Protected Function IsElevationRequired() As Boolean
        ' Static locals in an instance method keep their values per form instance, so the OS and
        ' role check runs at most once per form. The installer check comes first and is never
        ' cached.
        Static isChecked As Boolean
        Static elevationRequired As Boolean

        If Me.runningInInstaller Then
            Return False
        End If
        If isChecked Then
            Return elevationRequired
        End If

        Dim vs As OperatingSystem = Environment.OSVersion
        ' On systems that are not NT, or whose major version is below 6, elevationRequired keeps
        ' its default of False.
        If vs.Platform = PlatformID.Win32NT AndAlso vs.Version.Major >= 6 Then
            ' Erhöhte Rechte (UAC-Prompt) werden erst ab Windows Vista benötigt.
            elevationRequired = Not My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator)
        End If
        vs = Nothing

        isChecked = True
        Return elevationRequired
    End Function
    Protected Function SaveConfig(ByVal pd As PluginDeployerBase) As Boolean
        Dim cb As CheckBox
        Dim result As Boolean

        cb = Me.GetCheckBoxForPlugin(pd)
        ' The deployer gets the checkbox's Checked value and reports whether it stored the
        ' setting.
        result = pd.SetConfigState(cb.Checked)
        Return result
    End Function
    ' gibt für eine Deployer-Klasse die zugehörige CheckBox zurück
    Protected Function GetCheckBoxForPlugin(ByVal pd As PluginDeployerBase) As CheckBox
        ' Deployers are matched by reference against the four shared instances on
        ' PluginDeployerMain.
        If pd Is PluginDeployerMain.AcrobatDeployer Then
            Return Me.cbAcrobat
        ElseIf pd Is PluginDeployerMain.OfficeDeployer Then
            Return Me.cbMsOffice

        ElseIf pd Is PluginDeployerMain.IeDeployer Then
            Return Me.cbIE

        ElseIf pd Is PluginDeployerMain.ShellDeployer Then
            Return Me.cbShell

        End If
        Return Nothing
    End Function
    Protected Function GetStateLabelForPlugin(ByVal pd As PluginDeployerBase) As Label
        If pd Is PluginDeployerMain.AcrobatDeployer Then
            Return Me.lbStateAcrobat

        ElseIf pd Is PluginDeployerMain.OfficeDeployer Then
            Return Me.lbStateMsOffice

        ElseIf pd Is PluginDeployerMain.IeDeployer Then
            Return Me.lbStateIE

        ElseIf pd Is PluginDeployerMain.ShellDeployer Then
            Return Me.lbStateShell

        End If
        Return Nothing
    End Function
    Protected Sub SetState()
        ' The four title labels are fixed; then each deployer in Deployers fills its own checkbox
        ' and state label through SetPluginState.
        Me.lbAcrobat.Text = PluginDeployerMain.AcrobatDeployer.GetTitle()
        Me.lbMsOffice.Text = PluginDeployerMain.OfficeDeployer.GetTitle()
        Me.lbIE.Text = PluginDeployerMain.IeDeployer.GetTitle()
        Me.lbShell.Text = PluginDeployerMain.ShellDeployer.GetTitle()
        PluginDeployerMain.Deployers.ForEach(AddressOf Me.SetPluginState)
    End Sub
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.LoadStrings()
        Me.SetState()

        If IsElevationRequired() Then
            ' Marks the OK button with the UAC shield when saving will need elevation.
            elvobex.lib.WinAPI.SetVistaUacButton(OK_Button)
        End If
    End Sub

    Public Sub SetPluginState(ByVal pd As PluginDeployerBase)
        Dim isActive As Boolean
        Dim isConfigurable As Boolean
        Dim state As Object
        Dim configAllowed As Boolean
        Dim configDefault As Boolean
        Dim configEnabled As Boolean
        Dim cb As CheckBox
        Dim lb As Label
        Dim text As String

        lb = Me.GetStateLabelForPlugin(pd)
        cb = Me.GetCheckBoxForPlugin(pd)

        ' The deployer fills isConfigurable, isActive and text through ByRef arguments.
        pd.GetPluginState(isConfigurable, isActive, text)
        configAllowed = pd.GetConfigState(configDefault, configEnabled)

        state = (Not isConfigurable And isActive)

        lb.Text = text
        ' The colour reflects only isConfigurable: green when true, dark red otherwise.
        If isConfigurable Then
            lb.ForeColor = System.Drawing.Color.Green
        Else
            lb.ForeColor = System.Drawing.Color.DarkRed
        End If
        ' When configuration is not allowed, the checkbox is disabled and shown as indeterminate.
        If Not configAllowed Then
            cb.ThreeState = True
            cb.Enabled = False
            cb.CheckState = CheckState.Indeterminate
        Else
            ' ThreeState is reset because a refresh through SetState can find a checkbox that was
            ' left indeterminate earlier.
            cb.ThreeState = False
            cb.Checked = configDefault
            cb.Enabled = configEnabled
        End If
    End Sub


End Class
End Namespace
