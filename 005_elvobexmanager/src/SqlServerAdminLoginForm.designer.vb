<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SqlServerAdminLoginForm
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
        Me.components = New System.ComponentModel.Container
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lbDescr = New System.Windows.Forms.Label
        Me.txtLoginPass = New System.Windows.Forms.TextBox
        Me.txtLoginUser = New System.Windows.Forms.TextBox
        Me.lbLoginPass = New System.Windows.Forms.Label
        Me.lbLoginUser = New System.Windows.Forms.Label
        Me.cboxAuthentication = New System.Windows.Forms.ComboBox
        Me.lbAuthentication = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.lbServer = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.ToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbDescr)
        Me.GroupBox1.Controls.Add(Me.txtLoginPass)
        Me.GroupBox1.Controls.Add(Me.txtLoginUser)
        Me.GroupBox1.Controls.Add(Me.lbLoginPass)
        Me.GroupBox1.Controls.Add(Me.lbLoginUser)
        Me.GroupBox1.Controls.Add(Me.cboxAuthentication)
        Me.GroupBox1.Controls.Add(Me.lbAuthentication)
        Me.GroupBox1.Controls.Add(Me.txtServer)
        Me.GroupBox1.Controls.Add(Me.lbServer)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(466, 217)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lbDescr
        '
        Me.lbDescr.Location = New System.Drawing.Point(10, 29)
        Me.lbDescr.Name = "lbDescr"
        Me.lbDescr.Size = New System.Drawing.Size(416, 32)
        Me.lbDescr.TabIndex = 17
        Me.lbDescr.Text = "Geben Sie den Server und ein Administrator-Login an."
        '
        'txtLoginPass
        '
        Me.txtLoginPass.Location = New System.Drawing.Point(149, 180)
        Me.txtLoginPass.Name = "txtLoginPass"
        Me.txtLoginPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtLoginPass.Size = New System.Drawing.Size(300, 20)
        Me.txtLoginPass.TabIndex = 5
        '
        'txtLoginUser
        '
        Me.txtLoginUser.Location = New System.Drawing.Point(149, 154)
        Me.txtLoginUser.Name = "txtLoginUser"
        Me.txtLoginUser.Size = New System.Drawing.Size(300, 20)
        Me.txtLoginUser.TabIndex = 4
        '
        'lbLoginPass
        '
        Me.lbLoginPass.AutoSize = True
        Me.lbLoginPass.Location = New System.Drawing.Point(10, 183)
        Me.lbLoginPass.Name = "lbLoginPass"
        Me.lbLoginPass.Size = New System.Drawing.Size(57, 14)
        Me.lbLoginPass.TabIndex = 16
        Me.lbLoginPass.Text = "Password"
        '
        'lbLoginUser
        '
        Me.lbLoginUser.AutoSize = True
        Me.lbLoginUser.Location = New System.Drawing.Point(10, 157)
        Me.lbLoginUser.Name = "lbLoginUser"
        Me.lbLoginUser.Size = New System.Drawing.Size(33, 14)
        Me.lbLoginUser.TabIndex = 15
        Me.lbLoginUser.Text = "Login"
        '
        'cboxAuthentication
        '
        Me.cboxAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboxAuthentication.FormattingEnabled = True
        Me.cboxAuthentication.Items.AddRange(New Object() {"SQL Server Authentication", "Windows Authentication"})
        Me.cboxAuthentication.Location = New System.Drawing.Point(118, 117)
        Me.cboxAuthentication.Name = "cboxAuthentication"
        Me.cboxAuthentication.Size = New System.Drawing.Size(331, 22)
        Me.cboxAuthentication.TabIndex = 3
        '
        'lbAuthentication
        '
        Me.lbAuthentication.AutoSize = True
        Me.lbAuthentication.Location = New System.Drawing.Point(10, 120)
        Me.lbAuthentication.Name = "lbAuthentication"
        Me.lbAuthentication.Size = New System.Drawing.Size(76, 14)
        Me.lbAuthentication.TabIndex = 13
        Me.lbAuthentication.Text = "Authentication"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(118, 74)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(331, 20)
        Me.txtServer.TabIndex = 2
        '
        'lbServer
        '
        Me.lbServer.AutoSize = True
        Me.lbServer.Location = New System.Drawing.Point(10, 77)
        Me.lbServer.Name = "lbServer"
        Me.lbServer.Size = New System.Drawing.Size(40, 14)
        Me.lbServer.TabIndex = 0
        Me.lbServer.Text = "Server"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(386, 245)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(290, 245)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'ToolTipManager
        '
        Me.ToolTipManager.ContainingControl = Me
        '
        'SqlServerAdminLoginForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(488, 281)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SqlServerAdminLoginForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SqlServerAdminLoginForm"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtLoginPass As System.Windows.Forms.TextBox
    Friend WithEvents txtLoginUser As System.Windows.Forms.TextBox
    Friend WithEvents lbLoginPass As System.Windows.Forms.Label
    Friend WithEvents lbLoginUser As System.Windows.Forms.Label
    Friend WithEvents cboxAuthentication As System.Windows.Forms.ComboBox
    Friend WithEvents lbAuthentication As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents ToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents lbDescr As System.Windows.Forms.Label
End Class
