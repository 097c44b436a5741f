<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
      Partial Class frmFont
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstFont = New System.Windows.Forms.ListBox
        Me.lstFontStyle = New System.Windows.Forms.ListBox
        Me.lstFontSize = New System.Windows.Forms.ListBox
        Me.cmbColor = New System.Windows.Forms.ComboBox
        Me.chkUnderline = New System.Windows.Forms.CheckBox
        Me.chkStrikethrough = New System.Windows.Forms.CheckBox
        Me.txtFontSize = New System.Windows.Forms.TextBox
        Me.txtFontStyle = New System.Windows.Forms.TextBox
        Me.txtFont = New System.Windows.Forms.TextBox
        Me.lblSize = New System.Windows.Forms.Label
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblFontStyle = New System.Windows.Forms.Label
        Me.lblFont = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lstFont
        '
        Me.lstFont.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstFont.FormattingEnabled = True
        Me.lstFont.IntegralHeight = False
        Me.lstFont.ItemHeight = 17
        Me.lstFont.Location = New System.Drawing.Point(15, 60)
        Me.lstFont.Name = "lstFont"
        Me.lstFont.Size = New System.Drawing.Size(168, 88)
        Me.lstFont.TabIndex = 11
        '
        'lstFontStyle
        '
        Me.lstFontStyle.FormattingEnabled = True
        Me.lstFontStyle.ItemHeight = 14
        Me.lstFontStyle.Location = New System.Drawing.Point(211, 60)
        Me.lstFontStyle.Name = "lstFontStyle"
        Me.lstFontStyle.Size = New System.Drawing.Size(66, 88)
        Me.lstFontStyle.TabIndex = 14
        '
        'lstFontSize
        '
        Me.lstFontSize.FormattingEnabled = True
        Me.lstFontSize.ItemHeight = 14
        Me.lstFontSize.Location = New System.Drawing.Point(306, 60)
        Me.lstFontSize.Name = "lstFontSize"
        Me.lstFontSize.Size = New System.Drawing.Size(71, 88)
        Me.lstFontSize.TabIndex = 16
        '
        'cmbColor
        '
        Me.cmbColor.FormattingEnabled = True
        Me.cmbColor.Location = New System.Drawing.Point(49, 164)
        Me.cmbColor.Name = "cmbColor"
        Me.cmbColor.Size = New System.Drawing.Size(134, 22)
        Me.cmbColor.TabIndex = 18
        '
        'chkUnderline
        '
        Me.chkUnderline.AutoSize = True
        Me.chkUnderline.Location = New System.Drawing.Point(198, 166)
        Me.chkUnderline.Name = "chkUnderline"
        Me.chkUnderline.Size = New System.Drawing.Size(71, 18)
        Me.chkUnderline.TabIndex = 19
        Me.chkUnderline.Text = "Underline"
        Me.chkUnderline.UseVisualStyleBackColor = True
        '
        'chkStrikethrough
        '
        Me.chkStrikethrough.AutoSize = True
        Me.chkStrikethrough.Location = New System.Drawing.Point(288, 166)
        Me.chkStrikethrough.Name = "chkStrikethrough"
        Me.chkStrikethrough.Size = New System.Drawing.Size(90, 18)
        Me.chkStrikethrough.TabIndex = 21
        Me.chkStrikethrough.Text = "Strikethrough"
        Me.chkStrikethrough.UseVisualStyleBackColor = True
        '
        'txtFontSize
        '
        Me.txtFontSize.Location = New System.Drawing.Point(306, 34)
        Me.txtFontSize.Name = "txtFontSize"
        Me.txtFontSize.Size = New System.Drawing.Size(71, 20)
        Me.txtFontSize.TabIndex = 15
        '
        'txtFontStyle
        '
        Me.txtFontStyle.Location = New System.Drawing.Point(211, 34)
        Me.txtFontStyle.Name = "txtFontStyle"
        Me.txtFontStyle.Size = New System.Drawing.Size(66, 20)
        Me.txtFontStyle.TabIndex = 12
        '
        'txtFont
        '
        Me.txtFont.Location = New System.Drawing.Point(16, 34)
        Me.txtFont.Name = "txtFont"
        Me.txtFont.Size = New System.Drawing.Size(167, 20)
        Me.txtFont.TabIndex = 9
        '
        'lblSize
        '
        Me.lblSize.AutoSize = True
        Me.lblSize.Location = New System.Drawing.Point(303, 20)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(34, 14)
        Me.lblSize.TabIndex = 20
        Me.lblSize.Text = "Size: "
        '
        'lblColor
        '
        Me.lblColor.AutoSize = True
        Me.lblColor.Location = New System.Drawing.Point(9, 167)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(35, 14)
        Me.lblColor.TabIndex = 17
        Me.lblColor.Text = "Color:"
        '
        'lblFontStyle
        '
        Me.lblFontStyle.AutoSize = True
        Me.lblFontStyle.Location = New System.Drawing.Point(204, 17)
        Me.lblFontStyle.Name = "lblFontStyle"
        Me.lblFontStyle.Size = New System.Drawing.Size(58, 14)
        Me.lblFontStyle.TabIndex = 13
        Me.lblFontStyle.Text = "Font Style:"
        '
        'lblFont
        '
        Me.lblFont.AutoSize = True
        Me.lblFont.Location = New System.Drawing.Point(12, 19)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(31, 14)
        Me.lblFont.TabIndex = 10
        Me.lblFont.Text = "Font:"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(211, 209)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 23
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(108, 210)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 25)
        Me.btnOK.TabIndex = 22
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmFont
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(395, 248)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lstFont)
        Me.Controls.Add(Me.lstFontStyle)
        Me.Controls.Add(Me.lstFontSize)
        Me.Controls.Add(Me.cmbColor)
        Me.Controls.Add(Me.chkUnderline)
        Me.Controls.Add(Me.chkStrikethrough)
        Me.Controls.Add(Me.txtFontSize)
        Me.Controls.Add(Me.txtFontStyle)
        Me.Controls.Add(Me.txtFont)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.lblColor)
        Me.Controls.Add(Me.lblFontStyle)
        Me.Controls.Add(Me.lblFont)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFont"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Font"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstFont As System.Windows.Forms.ListBox
    Friend WithEvents lstFontStyle As System.Windows.Forms.ListBox
    Friend WithEvents lstFontSize As System.Windows.Forms.ListBox
    Friend WithEvents cmbColor As System.Windows.Forms.ComboBox
    Friend WithEvents chkUnderline As System.Windows.Forms.CheckBox
    Friend WithEvents chkStrikethrough As System.Windows.Forms.CheckBox
    Friend WithEvents txtFontSize As System.Windows.Forms.TextBox
    Friend WithEvents txtFontStyle As System.Windows.Forms.TextBox
    Friend WithEvents txtFont As System.Windows.Forms.TextBox
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblFontStyle As System.Windows.Forms.Label
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
