Option Compare Text

#Region "Namensraum-Importe"

Imports Infragistics.Win.UltraWinStatusBar


#End Region ' Namensraum-Importe

#Region "LicenseWizardForm"

''' <summary>
''' Lizenz-Assistent (als Frage, Basic, NF30, etc.)
''' </summary>
Friend Class LicenseAssistantForm

#Region "Variablen-Deklarationen"

    Private ProgLicense As Boolean

    Private WizRes As License.LicensingHelpModule.LicWizardResult = Nothing

#End Region ' Variablen-Deklarationen

#Region "Lizenzauswahl"

#Region "WizardResult"

    ''' <summary>
    ''' Enthält das Wizard-Ergebnis
    ''' </summary>
    Public ReadOnly Property WizardResult() As License.LicensingHelpModule.LicWizardMode
        Get
            Return WizRes
        End Get
    End Property

#End Region ' WizardResult

#Region "LoadStrings"

    ''' <summary>
    ''' Übersetzt das Dialogfeld
    ''' </summary>
    Private Sub LoadStrings()

        ' Dialogtitel setzen
        Me.Text = languages.Languages.GetString("DlgLicWizFormTitle")

        ' Anderen Label setzen
        Me.LicWiz_Notice1_Label.Text = languages.Languages.GetString("DlgLicWizMakeChoiceNotice")

        ' Mode-Buttons setzen
        Me.LicWiz_LicenseFileMode.Text = languages.Languages.GetString("DlgLicWizLicenseFileActivation")
        ' The Basic and Demo captions, the title and the second notice are set in SetMode because
        ' they depend on the licence. LoadStrings leaves them alone, so it does not overwrite
        ' them.
        Me.LicWiz_SNMode.Text = languages.Languages.GetString("DlgLicWizSNActivation")

        ' Next-Button setzen
        Me.Next_Button.Text = languages.Languages.GetString("DlgLicWizNextButton")

        ' Abbrechen-Button setzen
        Me.Cancel_Button.Text = languages.Languages.GetString(120)
    End Sub

#End Region ' LoadStrings

#Region "SetText"

    ''' <summary>
    ''' Setzt den Text des Labels
    ''' </summary>
    Public Sub SetMode(ByVal Lic As License.LicenseData, ByVal mm As MainManager)
        ' --------------------------------------------------
        ' Ist das Programm lizenziert?
        Me.ProgLicense = Lic.IsProgLicense

        LicWiz_DemoMode.Enabled = Lic.DemoLicenseManager.CanStartTimespan

        If Me.ProgLicense Then
            Me.LicWiz_Title_Label.Text = languages.Languages.GetString("DlgLicWizTitle")
            Me.LicWiz_Notice2_Label.Text = languages.Languages.GetString("DlgLicWizChooseBasicNotice")

            ' Alle Wahlmöglichkeiten anzeigen
            Me.LicWiz_BasicMode.Enabled = True
            Me.LicWiz_BasicMode.Text = languages.Languages.GetString("DlgLicWizNfBasic")
            Me.LicWiz_DemoMode.Text = languages.Languages.GetString("DlgLicWizNf30DaysDemo")
        Else
            ' Without a MainManager, the title keeps whatever text it already has.
            If Not mm Is Nothing Then Me.LicWiz_Title_Label.Text = mm.LicensingManager.GetObjectOfLicenseShort(Lic)
            Me.LicWiz_Notice2_Label.Text = languages.Languages.GetString("DlgLicWizChooseBasicNotice")

            ' Nur NF30-Demo und Upgrade auf lizenzierte Version
            Me.LicWiz_BasicMode.Enabled = False
            ' This relies on the line that sets Enabled from CanStartTimespan running first. Demo
            ' stays enabled only if both conditions hold.
            Me.LicWiz_DemoMode.Enabled = If(Me.LicWiz_DemoMode.Enabled AndAlso Lic.Enable30DaysDemo, True, False)
            Me.LicWiz_BasicMode.Text = languages.Languages.GetString("DlgLicWizFreeBasicVersonNotAvailable")
            Me.LicWiz_DemoMode.Text = languages.Languages.GetString("DlgLicWizNf30DaysStructDemo")
        End If
    End Sub

#End Region ' SetText

#Region "Events"

    ''' <summary>
    ''' Übersetzung und Icon
    ''' </summary>
    Private Sub LicenseAssistantForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Übernimmt die Übersetzung
        Me.LoadStrings()

        ' Übernimmt das Programm-Icon
        Me.Icon = Images.IconElvobex
    End Sub

    ''' <summary>
    ''' Setzt den Modus und schließt das Formular
    ''' </summary>
    Private Sub Next_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Next_Button.Click

        ' Select Case True runs only the first case whose radio button is checked, so the order
        ' below sets priority. If no button is checked, WizRes keeps its previous value.
        Dim Checked As Boolean = True

        ' Die ausgewählte Option auswerten
        Select Case Checked
            Case LicWiz_BasicMode.Checked : WizRes = License.LicensingHelpModule.LicWizardResult.BasicMode
            Case LicWiz_DemoMode.Checked : WizRes = License.LicensingHelpModule.LicWizardResult.DemoMode
            Case LicWiz_LicenseFileMode.Checked : WizRes = License.LicensingHelpModule.LicWizardResult.LicenseFileMode
            Case LicWiz_SNMode.Checked : WizRes = License.LicensingHelpModule.LicWizardResult.SNMode
        End Select

        ' Formular schließen
        Me.Close()
    End Sub

    ''' <summary>
    ''' Bricht die Auswahl ab
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        ' Cancel_Button has DialogResult Cancel, so the dialog closes without an explicit Close
        ' call.
        WizRes = License.LicensingHelpModule.LicWizardResult.NoneMode
    End Sub

#End Region ' Events

#Region "Form-Styles"

    Private Sub LicenseAssistantForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Die Dialogbox soll keinen Rahmen und keinen Text haben
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

        ' Wenn der "Basic-Modus" nicht mehr bedient werden kann,
        ' wird ersatzweise der Demo-Modus aktiviert
        If Me.LicWiz_BasicMode.Enabled = False AndAlso Me.LicWiz_BasicMode.Checked Then
            ' A checked but disabled Basic option would otherwise be returned by Next, although
            ' this licence does not allow it.
            LicWiz_DemoMode.Checked = True
            ' A failure to move focus is ignored, so the checked state set above still stands.
            Try
                LicWiz_DemoMode.Select()
            Catch ex As Exception

            End Try
        End If

        ' Wenn der "Demo-Modus" nicht mehr bedient werden kann,
        ' wird ersatzweise der Lizenzdatei-Modus aktiviert
        If Me.LicWiz_DemoMode.Enabled = False AndAlso Me.LicWiz_DemoMode.Checked Then
            LicWiz_LicenseFileMode.Checked = True
            Try
                LicWiz_LicenseFileMode.Select()
            Catch ex As Exception

            End Try
        End If
    End Sub

#End Region ' Form-Styles

#End Region ' Lizenzauswahl

End Class 'LicenseAssistantForm

#End Region ' LicenseWizardForm
