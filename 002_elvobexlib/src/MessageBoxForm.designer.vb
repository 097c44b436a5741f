<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageBoxForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbMessage = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.cbRecall = New System.Windows.Forms.CheckBox
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.AutoSizePanel = New System.Windows.Forms.Panel
        Me.IconBox = New System.Windows.Forms.PictureBox
        Me.ButtonPanel = New System.Windows.Forms.Panel
        Me.MainPanel.SuspendLayout()
        Me.AutoSizePanel.SuspendLayout()
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbMessage
        '
        Me.lbMessage.AutoSize = True
        Me.lbMessage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMessage.Location = New System.Drawing.Point(91, 23)
        Me.lbMessage.Margin = New System.Windows.Forms.Padding(3, 0, 3, 5)
        Me.lbMessage.MaximumSize = New System.Drawing.Size(1000, 0)
        Me.lbMessage.Name = "lbMessage"
        Me.lbMessage.Size = New System.Drawing.Size(60, 14)
        Me.lbMessage.TabIndex = 0
        Me.lbMessage.Text = "Message..."
        Me.lbMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(135, 17)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(84, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Yes"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(233, 17)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(84, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Maybe"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(332, 17)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(84, 23)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "No"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'cbRecall
        '
        Me.cbRecall.AutoSize = True
        Me.cbRecall.Location = New System.Drawing.Point(94, 58)
        Me.cbRecall.Name = "cbRecall"
        Me.cbRecall.Size = New System.Drawing.Size(358, 18)
        Me.cbRecall.TabIndex = 4
        Me.cbRecall.Text = "Antwort merken (kann unter Extras|Optionen zurückgesetzt werden)"
        Me.cbRecall.UseVisualStyleBackColor = True
        '
        'MainPanel
        '
        Me.MainPanel.AutoSize = True
        Me.MainPanel.Controls.Add(Me.AutoSizePanel)
        Me.MainPanel.Controls.Add(Me.ButtonPanel)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.MaximumSize = New System.Drawing.Size(549, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(543, 175)
        Me.MainPanel.TabIndex = 16
        '
        'AutoSizePanel
        '
        Me.AutoSizePanel.AutoSize = True
        Me.AutoSizePanel.Controls.Add(Me.IconBox)
        Me.AutoSizePanel.Controls.Add(Me.lbMessage)
        Me.AutoSizePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AutoSizePanel.Location = New System.Drawing.Point(0, 0)
        Me.AutoSizePanel.MaximumSize = New System.Drawing.Size(549, 0)
        Me.AutoSizePanel.Name = "AutoSizePanel"
        Me.AutoSizePanel.Size = New System.Drawing.Size(543, 96)
        Me.AutoSizePanel.TabIndex = 17
        '
        'IconBox
        '
        Me.IconBox.Location = New System.Drawing.Point(12, 23)
        Me.IconBox.Name = "IconBox"
        Me.IconBox.Size = New System.Drawing.Size(48, 48)
        Me.IconBox.TabIndex = 8
        Me.IconBox.TabStop = False
        '
        'ButtonPanel
        '
        Me.ButtonPanel.AutoSize = True
        Me.ButtonPanel.Controls.Add(Me.Button3)
        Me.ButtonPanel.Controls.Add(Me.cbRecall)
        Me.ButtonPanel.Controls.Add(Me.Button2)
        Me.ButtonPanel.Controls.Add(Me.Button1)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonPanel.Location = New System.Drawing.Point(0, 96)
        Me.ButtonPanel.MaximumSize = New System.Drawing.Size(549, 0)
        Me.ButtonPanel.Name = "ButtonPanel"
        Me.ButtonPanel.Size = New System.Drawing.Size(543, 79)
        Me.ButtonPanel.TabIndex = 16
        '
        'MessageBoxForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(543, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainPanel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MessageBoxForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Caption"
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        Me.AutoSizePanel.ResumeLayout(False)
        Me.AutoSizePanel.PerformLayout()
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ButtonPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbMessage As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents cbRecall As System.Windows.Forms.CheckBox
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents AutoSizePanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents IconBox As System.Windows.Forms.PictureBox
End Class
