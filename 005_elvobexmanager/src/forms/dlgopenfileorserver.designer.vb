Namespace forms
Partial Class DlgOpenFileOrServer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgOpenFileOrServer))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.LowerPanel = New System.Windows.Forms.Panel
        Me.cmdFile = New System.Windows.Forms.Button
        Me.cmdServer = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.UpperPanel = New System.Windows.Forms.Panel
        Me.lbInfo = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.LowerPanel.SuspendLayout()
        Me.UpperPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LowerPanel, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.UpperPanel, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(407, 121)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'LowerPanel
        '
        Me.LowerPanel.Controls.Add(Me.cmdFile)
        Me.LowerPanel.Controls.Add(Me.cmdServer)
        Me.LowerPanel.Controls.Add(Me.cmdCancel)
        Me.LowerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LowerPanel.Location = New System.Drawing.Point(3, 74)
        Me.LowerPanel.Name = "LowerPanel"
        Me.LowerPanel.Size = New System.Drawing.Size(401, 44)
        Me.LowerPanel.TabIndex = 0
        '
        'cmdFile
        '
        Me.cmdFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFile.Image = CType(resources.GetObject("cmdFile.Image"), System.Drawing.Image)
        Me.cmdFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdFile.Location = New System.Drawing.Point(15, 11)
        Me.cmdFile.Name = "cmdFile"
        Me.cmdFile.Size = New System.Drawing.Size(90, 24)
        Me.cmdFile.TabIndex = 9
        Me.cmdFile.Text = "&File"
        Me.cmdFile.UseVisualStyleBackColor = True
        '
        'cmdServer
        '
        Me.cmdServer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdServer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdServer.Image = CType(resources.GetObject("cmdServer.Image"), System.Drawing.Image)
        Me.cmdServer.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdServer.Location = New System.Drawing.Point(111, 11)
        Me.cmdServer.Name = "cmdServer"
        Me.cmdServer.Size = New System.Drawing.Size(90, 24)
        Me.cmdServer.TabIndex = 10
        Me.cmdServer.Text = "&Server"
        Me.cmdServer.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(302, 11)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 24)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'UpperPanel
        '
        Me.UpperPanel.AutoSize = True
        Me.UpperPanel.Controls.Add(Me.lbInfo)
        Me.UpperPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UpperPanel.Location = New System.Drawing.Point(3, 3)
        Me.UpperPanel.Name = "UpperPanel"
        Me.UpperPanel.Size = New System.Drawing.Size(401, 65)
        Me.UpperPanel.TabIndex = 1
        '
        'lbInfo
        '
        Me.lbInfo.AutoSize = True
        Me.lbInfo.Location = New System.Drawing.Point(17, 9)
        Me.lbInfo.MaximumSize = New System.Drawing.Size(407, 0)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(390, 28)
        Me.lbInfo.TabIndex = 13
        Me.lbInfo.Text = "This is the text. This is the text. This is the text. This is the text. This is t" & _
            "he text.  This is the text."
        '
        'DlgOpenFileOrServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(407, 121)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgOpenFileOrServer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DlgOpenFileOrServer"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.LowerPanel.ResumeLayout(False)
        Me.UpperPanel.ResumeLayout(False)
        Me.UpperPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LowerPanel As System.Windows.Forms.Panel
    Friend WithEvents cmdFile As System.Windows.Forms.Button
    Friend WithEvents cmdServer As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents UpperPanel As System.Windows.Forms.Panel
    Friend WithEvents lbInfo As System.Windows.Forms.Label
End Class
End Namespace
