Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgTransferTargetExists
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
        Me.lbInfo1 = New System.Windows.Forms.Label()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdCancelAll = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.lbSave = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.IconBox = New System.Windows.Forms.PictureBox()
        Me.lbTargetWarning2 = New System.Windows.Forms.Label()
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbInfo1
        '
        Me.lbInfo1.Location = New System.Drawing.Point(120, 21)
        Me.lbInfo1.Name = "lbInfo1"
        Me.lbInfo1.Size = New System.Drawing.Size(333, 36)
        Me.lbInfo1.TabIndex = 0
        Me.lbInfo1.Text = "Ein Dokument dieses Namens ist im Dokumentenordner bereits vorhanden."
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(65, 94)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(185, 24)
        Me.cmdOpen.TabIndex = 1
        Me.cmdOpen.Text = "Vorhandenes Dokument öffnen"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(66, 289)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(108, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdCancelAll
        '
        Me.cmdCancelAll.Location = New System.Drawing.Point(180, 289)
        Me.cmdCancelAll.Name = "cmdCancelAll"
        Me.cmdCancelAll.Size = New System.Drawing.Size(108, 24)
        Me.cmdCancelAll.TabIndex = 5
        Me.cmdCancelAll.Text = "Alle abbrechen"
        Me.cmdCancelAll.UseVisualStyleBackColor = True
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(65, 192)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(249, 20)
        Me.txtFileName.TabIndex = 2
        Me.txtFileName.Text = "Dokument1.doc"
        '
        'lbSave
        '
        Me.lbSave.AutoSize = True
        Me.lbSave.Location = New System.Drawing.Point(62, 158)
        Me.lbSave.Name = "lbSave"
        Me.lbSave.Size = New System.Drawing.Size(323, 14)
        Me.lbSave.TabIndex = 4
        Me.lbSave.Text = "Sie können das Dokument unter einem anderen Namen speichern:"
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(320, 190)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(108, 24)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.Text = "Speichern"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'IconBox
        '
        Me.IconBox.Location = New System.Drawing.Point(65, 21)
        Me.IconBox.Name = "IconBox"
        Me.IconBox.Size = New System.Drawing.Size(49, 48)
        Me.IconBox.TabIndex = 7
        Me.IconBox.TabStop = False
        '
        'lbTargetWarning2
        '
        Me.lbTargetWarning2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTargetWarning2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lbTargetWarning2.Location = New System.Drawing.Point(63, 227)
        Me.lbTargetWarning2.Name = "lbTargetWarning2"
        Me.lbTargetWarning2.Size = New System.Drawing.Size(390, 47)
        Me.lbTargetWarning2.TabIndex = 8
        Me.lbTargetWarning2.Text = "HINWEIS: Sie sollten den Vorgang abbrechen und das Dokument zuerst in den Dokume" & _
            "ntenordner kopieren (siehe Extras|Optionen)."
        Me.lbTargetWarning2.Visible = False
        '
        'DlgTransferTargetExists
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(490, 364)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbTargetWarning2)
        Me.Controls.Add(Me.IconBox)
        Me.Controls.Add(Me.lbSave)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.cmdCancelAll)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.lbInfo1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(100, 100)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgTransferTargetExists"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "In Dokumentenordner übernehmen"
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbInfo1 As System.Windows.Forms.Label
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdCancelAll As System.Windows.Forms.Button
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents lbSave As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents IconBox As System.Windows.Forms.PictureBox
    Friend WithEvents lbTargetWarning2 As System.Windows.Forms.Label
End Class
End Namespace
