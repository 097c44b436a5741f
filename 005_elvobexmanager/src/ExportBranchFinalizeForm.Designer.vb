<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportBranchFinalizeForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DeleteBraches = New System.Windows.Forms.RadioButton()
        Me.NoAction = New System.Windows.Forms.RadioButton()
        Me.InfoLabel = New Infragistics.Win.Misc.UltraLabel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DeleteBraches
        '
        Me.DeleteBraches.AutoSize = True
        Me.DeleteBraches.Location = New System.Drawing.Point(36, 69)
        Me.DeleteBraches.Name = "DeleteBraches"
        Me.DeleteBraches.Size = New System.Drawing.Size(177, 18)
        Me.DeleteBraches.TabIndex = 0
        Me.DeleteBraches.Text = "Exportierte Teilstruktur löschen."
        Me.DeleteBraches.UseVisualStyleBackColor = True
        '
        'NoAction
        '
        Me.NoAction.AutoSize = True
        Me.NoAction.Checked = True
        Me.NoAction.Location = New System.Drawing.Point(36, 46)
        Me.NoAction.Name = "NoAction"
        Me.NoAction.Size = New System.Drawing.Size(151, 18)
        Me.NoAction.TabIndex = 2
        Me.NoAction.TabStop = True
        Me.NoAction.Text = "Keine Aktion durchführen."
        Me.NoAction.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        Me.InfoLabel.Location = New System.Drawing.Point(12, 13)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(291, 32)
        Me.InfoLabel.TabIndex = 3
        Me.InfoLabel.Text = "Die Teilstruktur wurde erfolgreich exportiert."
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(96, 114)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(123, 24)
        Me.OkButton.TabIndex = 5
        Me.OkButton.Text = "Fertigstellen"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'ExportBranchFinalizeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(305, 146)
        Me.ControlBox = False
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.NoAction)
        Me.Controls.Add(Me.DeleteBraches)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "ExportBranchFinalizeForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Elvobex Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DeleteBraches As System.Windows.Forms.RadioButton
    Friend WithEvents NoAction As System.Windows.Forms.RadioButton
    Friend WithEvents InfoLabel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
