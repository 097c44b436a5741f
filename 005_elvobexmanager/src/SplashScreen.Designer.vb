<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashScreen))
        Me.Version = New System.Windows.Forms.Label
        Me.Copyright = New System.Windows.Forms.Label
        Me.License = New System.Windows.Forms.Label
        Me.LicenseButton = New Infragistics.Win.Misc.UltraButton
        Me.CloseButton = New Infragistics.Win.Misc.UltraButton
        Me.CredentialsButton = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'Version
        '
        Me.Version.BackColor = System.Drawing.Color.Transparent
        Me.Version.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Version.ForeColor = System.Drawing.Color.White
        Me.Version.Location = New System.Drawing.Point(2, 240)
        Me.Version.Name = "Version"
        Me.Version.Size = New System.Drawing.Size(387, 22)
        Me.Version.TabIndex = 6
        Me.Version.Text = "{0}.{1:0}0.{2:0000}"
        '
        'Copyright
        '
        Me.Copyright.BackColor = System.Drawing.Color.Transparent
        Me.Copyright.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.Copyright.ForeColor = System.Drawing.Color.White
        Me.Copyright.Location = New System.Drawing.Point(2, 256)
        Me.Copyright.Name = "Copyright"
        Me.Copyright.Size = New System.Drawing.Size(387, 56)
        Me.Copyright.TabIndex = 7
        Me.Copyright.Text = "Lizenziert für:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Elvobex GmbH" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Ent" & _
            "wicklung"
        '
        'License
        '
        Me.License.BackColor = System.Drawing.Color.Transparent
        Me.License.Font = New System.Drawing.Font("Verdana", 8.0!)
        Me.License.ForeColor = System.Drawing.Color.White
        Me.License.Location = New System.Drawing.Point(2, 312)
        Me.License.Name = "License"
        Me.License.Size = New System.Drawing.Size(387, 27)
        Me.License.TabIndex = 8
        Me.License.Text = "Lizenz-Nr.: 00000" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lizenz-Schlüssel:  XXXXXX-XXXXX-XXXXX-XXXX" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LicenseButton
        '
        Me.LicenseButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonFlat
        Me.LicenseButton.Location = New System.Drawing.Point(411, 283)
        Me.LicenseButton.Name = "LicenseButton"
        Me.LicenseButton.Size = New System.Drawing.Size(75, 23)
        Me.LicenseButton.TabIndex = 10
        Me.LicenseButton.Text = "&Lizenz..."
        '
        'CloseButton
        '
        Me.CloseButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonFlat
        Me.CloseButton.Location = New System.Drawing.Point(411, 312)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 9
        Me.CloseButton.Text = "&Schließen"
        '
        'CredentialsButton
        '
        Me.CredentialsButton.ButtonStyle = Infragistics.Win.UIElementButtonStyle.ButtonFlat
        Me.CredentialsButton.Location = New System.Drawing.Point(322, 312)
        Me.CredentialsButton.Name = "CredentialsButton"
        Me.CredentialsButton.Size = New System.Drawing.Size(83, 23)
        Me.CredentialsButton.TabIndex = 11
        Me.CredentialsButton.Text = "&Credentials"
        Me.CredentialsButton.Visible = False
        '
        'SplashScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackgroundImage = My.Resources.Resources.startup_lightBlue
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(500, 350)
        Me.ControlBox = False
        Me.Controls.Add(Me.CredentialsButton)
        Me.Controls.Add(Me.Copyright)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.LicenseButton)
        Me.Controls.Add(Me.License)
        Me.Controls.Add(Me.Version)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Version As System.Windows.Forms.Label
    Friend WithEvents Copyright As System.Windows.Forms.Label
    Friend WithEvents License As System.Windows.Forms.Label
    Friend WithEvents LicenseButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents CloseButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents CredentialsButton As Infragistics.Win.Misc.UltraButton
End Class
