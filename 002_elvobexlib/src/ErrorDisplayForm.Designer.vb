Imports elvobex.lib.languages
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorDisplayForm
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
    <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Me.RichTextBox = New System.Windows.Forms.RichTextBox
    Me.ErrorPanel2 = New System.Windows.Forms.Panel
    Me.ErrorPanel = New System.Windows.Forms.Panel
    Me.lbErrHeader = New System.Windows.Forms.Label
    Me.IconBox = New System.Windows.Forms.PictureBox
    Me.lbErrorDescr = New System.Windows.Forms.Label
    Me.ErrorPanel3 = New System.Windows.Forms.Panel
    Me.cmdHelp = New System.Windows.Forms.Button
    Me.EmailButton = New System.Windows.Forms.Button
    Me.btExit = New System.Windows.Forms.Button
    Me.DetailButton = New System.Windows.Forms.Button
    Me.OkButton = New System.Windows.Forms.Button
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.ErrorPanel2.SuspendLayout()
    Me.ErrorPanel.SuspendLayout()
    CType(Me.IconBox, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.ErrorPanel3.SuspendLayout()
    Me.SuspendLayout()
    '
    'RichTextBox
    '
    Me.RichTextBox.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.RichTextBox.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.RichTextBox.Location = New System.Drawing.Point(0, 156)
    Me.RichTextBox.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.RichTextBox.Name = "RichTextBox"
    Me.RichTextBox.ReadOnly = True
    Me.RichTextBox.Size = New System.Drawing.Size(515, 289)
    Me.RichTextBox.TabIndex = 1
    Me.RichTextBox.Text = ""
    '
    'ErrorPanel2
    '
    Me.ErrorPanel2.AutoSize = True
    Me.ErrorPanel2.Controls.Add(Me.ErrorPanel)
    Me.ErrorPanel2.Controls.Add(Me.ErrorPanel3)
    Me.ErrorPanel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ErrorPanel2.Location = New System.Drawing.Point(0, 0)
    Me.ErrorPanel2.MaximumSize = New System.Drawing.Size(515, 0)
    Me.ErrorPanel2.Name = "ErrorPanel2"
    Me.ErrorPanel2.Size = New System.Drawing.Size(515, 156)
    Me.ErrorPanel2.TabIndex = 15
    '
    'ErrorPanel
    '
    Me.ErrorPanel.AutoSize = True
    Me.ErrorPanel.Controls.Add(Me.lbErrHeader)
    Me.ErrorPanel.Controls.Add(Me.IconBox)
    Me.ErrorPanel.Controls.Add(Me.lbErrorDescr)
    Me.ErrorPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ErrorPanel.Location = New System.Drawing.Point(0, 0)
    Me.ErrorPanel.MaximumSize = New System.Drawing.Size(515, 0)
    Me.ErrorPanel.Name = "ErrorPanel"
    Me.ErrorPanel.Size = New System.Drawing.Size(515, 127)
    Me.ErrorPanel.TabIndex = 17
    '
    'lbErrHeader
    '
    Me.lbErrHeader.AutoSize = True
    Me.lbErrHeader.Location = New System.Drawing.Point(55, 16)
    Me.lbErrHeader.Name = "lbErrHeader"
    Me.lbErrHeader.Size = New System.Drawing.Size(84, 15)
    Me.lbErrHeader.TabIndex = 7
    Me.lbErrHeader.Text = "Error Intro"
    '
    'IconBox
    '
    Me.IconBox.Location = New System.Drawing.Point(3, 67)
    Me.IconBox.Name = "IconBox"
    Me.IconBox.Size = New System.Drawing.Size(49, 48)
    Me.IconBox.TabIndex = 6
    Me.IconBox.TabStop = False
    '
    'lbErrorDescr
    '
    Me.lbErrorDescr.AutoSize = True
    Me.lbErrorDescr.Location = New System.Drawing.Point(55, 47)
    Me.lbErrorDescr.Name = "lbErrorDescr"
    Me.lbErrorDescr.Size = New System.Drawing.Size(126, 15)
    Me.lbErrorDescr.TabIndex = 5
    Me.lbErrorDescr.Text = "Error Description"
    '
    'ErrorPanel3
    '
    Me.ErrorPanel3.AutoSize = True
    Me.ErrorPanel3.Controls.Add(Me.cmdHelp)
    Me.ErrorPanel3.Controls.Add(Me.EmailButton)
    Me.ErrorPanel3.Controls.Add(Me.btExit)
    Me.ErrorPanel3.Controls.Add(Me.DetailButton)
    Me.ErrorPanel3.Controls.Add(Me.OkButton)
    Me.ErrorPanel3.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.ErrorPanel3.Location = New System.Drawing.Point(0, 127)
    Me.ErrorPanel3.MaximumSize = New System.Drawing.Size(515, 0)
    Me.ErrorPanel3.Name = "ErrorPanel3"
    Me.ErrorPanel3.Size = New System.Drawing.Size(515, 29)
    Me.ErrorPanel3.TabIndex = 16
    '
    'cmdHelp
    '
    Me.cmdHelp.DialogResult = System.Windows.Forms.DialogResult.None
    Me.cmdHelp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdHelp.Location = New System.Drawing.Point(169, 3)
    Me.cmdHelp.Name = "cmdHelp"
    Me.cmdHelp.Size = New System.Drawing.Size(64, 23)
    Me.cmdHelp.TabIndex = 5
    Me.cmdHelp.Text = "&Help"
    Me.cmdHelp.UseVisualStyleBackColor = True
    '
    'EmailButton
    '
    Me.EmailButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.EmailButton.Location = New System.Drawing.Point(99, 3)
    Me.EmailButton.Name = "EmailButton"
    Me.EmailButton.Size = New System.Drawing.Size(64, 23)
    Me.EmailButton.TabIndex = 4
    Me.EmailButton.Text = "E-Mail"
    Me.EmailButton.UseVisualStyleBackColor = True
    '
    'btExit
    '
    Me.btExit.BackColor = System.Drawing.SystemColors.Control
    Me.btExit.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btExit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.btExit.Location = New System.Drawing.Point(239, 3)
    Me.btExit.Name = "btExit"
    Me.btExit.Size = New System.Drawing.Size(83, 23)
    Me.btExit.TabIndex = 6
    Me.btExit.Text = "&Quit"
    Me.btExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.btExit.UseVisualStyleBackColor = False
    '
    'DetailButton
    '
    Me.DetailButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.DetailButton.Location = New System.Drawing.Point(3, 3)
    Me.DetailButton.Name = "DetailButton"
    Me.DetailButton.Size = New System.Drawing.Size(90, 23)
    Me.DetailButton.TabIndex = 3
    Me.DetailButton.Text = "Detail"
    Me.DetailButton.UseVisualStyleBackColor = True
    '
    'OkButton
    '
    Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.OkButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.OkButton.Location = New System.Drawing.Point(422, 3)
    Me.OkButton.Name = "OkButton"
    Me.OkButton.Size = New System.Drawing.Size(90, 23)
    Me.OkButton.TabIndex = 1
    Me.OkButton.Text = "&Close"
    Me.OkButton.UseVisualStyleBackColor = True
    '
    'ErrorDisplayForm
    '
    Me.AcceptButton = Me.OkButton
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.AutoSize = True
    Me.ClientSize = New System.Drawing.Size(515, 445)
    Me.Controls.Add(Me.ErrorPanel2)
    Me.Controls.Add(Me.RichTextBox)
    Me.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ErrorDisplayForm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "ErrorDisplay"
    Me.ErrorPanel2.ResumeLayout(False)
    Me.ErrorPanel2.PerformLayout()
    Me.ErrorPanel.ResumeLayout(False)
    Me.ErrorPanel.PerformLayout()
    CType(Me.IconBox, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ErrorPanel3.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents RichTextBox As System.Windows.Forms.RichTextBox
  Friend WithEvents ErrorPanel2 As System.Windows.Forms.Panel
  Friend WithEvents ErrorPanel As System.Windows.Forms.Panel
  Friend WithEvents lbErrHeader As System.Windows.Forms.Label
  Friend WithEvents IconBox As System.Windows.Forms.PictureBox
  Friend WithEvents lbErrorDescr As System.Windows.Forms.Label
  Friend WithEvents ErrorPanel3 As System.Windows.Forms.Panel
  Friend WithEvents DetailButton As System.Windows.Forms.Button
  Friend WithEvents OkButton As System.Windows.Forms.Button
  Friend WithEvents EmailButton As System.Windows.Forms.Button
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents cmdHelp As System.Windows.Forms.Button
  Friend WithEvents btExit As System.Windows.Forms.Button
End Class
