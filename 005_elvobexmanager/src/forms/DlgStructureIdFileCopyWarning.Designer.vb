Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgStructureIdFileCopyWarning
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
        Me.txtNewId = New System.Windows.Forms.TextBox()
        Me.txtOldId = New System.Windows.Forms.TextBox()
        Me.lbOldId = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.IconBox = New System.Windows.Forms.PictureBox()
        Me.lbPart1 = New System.Windows.Forms.Label()
        Me.lbPart2 = New System.Windows.Forms.Label()
        Me.lbPart3 = New System.Windows.Forms.Label()
        Me.tlbMain = New System.Windows.Forms.TableLayoutPanel()
        Me.txtNewPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.pnButtons = New System.Windows.Forms.Panel()
        Me.lbPart5 = New System.Windows.Forms.Label()
        Me.lbPart4 = New System.Windows.Forms.Label()
        Me.txtOldPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlbMain.SuspendLayout()
        CType(Me.txtNewPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnButtons.SuspendLayout()
        CType(Me.txtOldPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtNewId
        '
        Me.txtNewId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlbMain.SetColumnSpan(Me.txtNewId, 2)
        Me.txtNewId.Location = New System.Drawing.Point(8, 226)
        Me.txtNewId.Margin = New System.Windows.Forms.Padding(8, 3, 8, 3)
        Me.txtNewId.Name = "txtNewId"
        Me.txtNewId.Size = New System.Drawing.Size(448, 20)
        Me.txtNewId.TabIndex = 6
        '
        'txtOldId
        '
        Me.txtOldId.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tlbMain.SetColumnSpan(Me.txtOldId, 2)
        Me.txtOldId.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOldId.ForeColor = System.Drawing.Color.Silver
        Me.txtOldId.Location = New System.Drawing.Point(12, 174)
        Me.txtOldId.Margin = New System.Windows.Forms.Padding(12, 0, 3, 3)
        Me.txtOldId.Name = "txtOldId"
        Me.txtOldId.ReadOnly = True
        Me.txtOldId.Size = New System.Drawing.Size(426, 13)
        Me.txtOldId.TabIndex = 5
        Me.txtOldId.Text = "OldId"
        '
        'lbOldId
        '
        Me.lbOldId.AutoSize = True
        Me.tlbMain.SetColumnSpan(Me.lbOldId, 2)
        Me.lbOldId.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbOldId.Location = New System.Drawing.Point(8, 158)
        Me.lbOldId.Margin = New System.Windows.Forms.Padding(8, 0, 3, 2)
        Me.lbOldId.Name = "lbOldId"
        Me.lbOldId.Size = New System.Drawing.Size(168, 14)
        Me.lbOldId.TabIndex = 21
        Me.lbOldId.Text = "Original Structure's Unique Name:"
        Me.lbOldId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(267, 7)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(3, 10, 3, 10)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(363, 7)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(3, 10, 3, 10)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(90, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'IconBox
        '
        Me.IconBox.Location = New System.Drawing.Point(17, 22)
        Me.IconBox.Margin = New System.Windows.Forms.Padding(17, 22, 10, 3)
        Me.IconBox.Name = "IconBox"
        Me.tlbMain.SetRowSpan(Me.IconBox, 4)
        Me.IconBox.Size = New System.Drawing.Size(48, 52)
        Me.IconBox.TabIndex = 16
        Me.IconBox.TabStop = False
        '
        'lbPart1
        '
        Me.lbPart1.AutoSize = True
        Me.lbPart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbPart1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPart1.Location = New System.Drawing.Point(83, 0)
        Me.lbPart1.Margin = New System.Windows.Forms.Padding(3, 0, 10, 0)
        Me.lbPart1.Name = "lbPart1"
        Me.lbPart1.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.lbPart1.Size = New System.Drawing.Size(371, 24)
        Me.lbPart1.TabIndex = 15
        Me.lbPart1.Text = "You are opening structure file"
        Me.lbPart1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPart2
        '
        Me.lbPart2.AutoSize = True
        Me.lbPart2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbPart2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPart2.Location = New System.Drawing.Point(83, 50)
        Me.lbPart2.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbPart2.Name = "lbPart2"
        Me.lbPart2.Size = New System.Drawing.Size(378, 14)
        Me.lbPart2.TabIndex = 23
        Me.lbPart2.Text = "which is a new copy of:"
        Me.lbPart2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPart3
        '
        Me.lbPart3.AutoSize = True
        Me.tlbMain.SetColumnSpan(Me.lbPart3, 2)
        Me.lbPart3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPart3.Location = New System.Drawing.Point(8, 87)
        Me.lbPart3.Margin = New System.Windows.Forms.Padding(8, 0, 3, 5)
        Me.lbPart3.Name = "lbPart3"
        Me.lbPart3.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lbPart3.Size = New System.Drawing.Size(448, 33)
        Me.lbPart3.TabIndex = 25
        Me.lbPart3.Text = "You may now enter a new globally unique name for the copy, under which settings f" & _
            "or the new structure will be saved and that is used for resolution of hyperlinks" & _
            "." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.lbPart3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlbMain
        '
        Me.tlbMain.AutoSize = True
        Me.tlbMain.ColumnCount = 2
        Me.tlbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tlbMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 384.0!))
        Me.tlbMain.Controls.Add(Me.txtNewPath, 1, 1)
        Me.tlbMain.Controls.Add(Me.lbPart1, 1, 0)
        Me.tlbMain.Controls.Add(Me.pnButtons, 0, 11)
        Me.tlbMain.Controls.Add(Me.txtNewId, 0, 10)
        Me.tlbMain.Controls.Add(Me.lbPart5, 0, 8)
        Me.tlbMain.Controls.Add(Me.lbPart4, 0, 5)
        Me.tlbMain.Controls.Add(Me.txtOldId, 0, 7)
        Me.tlbMain.Controls.Add(Me.txtOldPath, 1, 3)
        Me.tlbMain.Controls.Add(Me.lbPart3, 0, 4)
        Me.tlbMain.Controls.Add(Me.lbOldId, 0, 6)
        Me.tlbMain.Controls.Add(Me.IconBox, 0, 0)
        Me.tlbMain.Controls.Add(Me.lbPart2, 1, 2)
        Me.tlbMain.Location = New System.Drawing.Point(1, 1)
        Me.tlbMain.Name = "tlbMain"
        Me.tlbMain.RowCount = 12
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlbMain.Size = New System.Drawing.Size(464, 299)
        Me.tlbMain.TabIndex = 26
        '
        'txtNewPath
        '
        Me.txtNewPath.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.txtNewPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNewPath.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNewPath.Location = New System.Drawing.Point(83, 27)
        Me.txtNewPath.Name = "txtNewPath"
        Me.txtNewPath.ReadOnly = True
        Me.txtNewPath.Size = New System.Drawing.Size(378, 17)
        Me.txtNewPath.TabIndex = 3
        Me.txtNewPath.Text = "NewPath"
        '
        'pnButtons
        '
        Me.tlbMain.SetColumnSpan(Me.pnButtons, 2)
        Me.pnButtons.Controls.Add(Me.cmdCancel)
        Me.pnButtons.Controls.Add(Me.cmdOK)
        Me.pnButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnButtons.Location = New System.Drawing.Point(3, 252)
        Me.pnButtons.Name = "pnButtons"
        Me.pnButtons.Size = New System.Drawing.Size(458, 44)
        Me.pnButtons.TabIndex = 26
        '
        'lbPart5
        '
        Me.lbPart5.AutoSize = True
        Me.tlbMain.SetColumnSpan(Me.lbPart5, 2)
        Me.lbPart5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPart5.Location = New System.Drawing.Point(8, 190)
        Me.lbPart5.Margin = New System.Windows.Forms.Padding(8, 0, 3, 5)
        Me.lbPart5.Name = "lbPart5"
        Me.lbPart5.Size = New System.Drawing.Size(408, 28)
        Me.lbPart5.TabIndex = 25
        Me.lbPart5.Text = "You can either leave the proposed numerical ID or enter a descriptive name for th" & _
            "e structure:"
        Me.lbPart5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbPart4
        '
        Me.lbPart4.AutoSize = True
        Me.tlbMain.SetColumnSpan(Me.lbPart4, 2)
        Me.lbPart4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPart4.Location = New System.Drawing.Point(8, 125)
        Me.lbPart4.Margin = New System.Windows.Forms.Padding(8, 0, 3, 5)
        Me.lbPart4.Name = "lbPart4"
        Me.lbPart4.Size = New System.Drawing.Size(451, 28)
        Me.lbPart4.TabIndex = 25
        Me.lbPart4.Text = "If you are opening a temporary copy of a structure file, you may cancel this dial" & _
            "og. You can avoid this message in the future by deleting, moving or renaming the " & _
            "original structure file."
        Me.lbPart4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOldPath
        '
        Me.txtOldPath.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.txtOldPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOldPath.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOldPath.Location = New System.Drawing.Point(83, 67)
        Me.txtOldPath.Name = "txtOldPath"
        Me.txtOldPath.ReadOnly = True
        Me.txtOldPath.Size = New System.Drawing.Size(378, 17)
        Me.txtOldPath.TabIndex = 4
        Me.txtOldPath.Text = "OldPath"
        '
        'DlgStructureIdFileCopyWarning
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(486, 332)
        Me.Controls.Add(Me.tlbMain)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgStructureIdFileCopyWarning"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DlgStructureIdFileCopyWarning"
        CType(Me.IconBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlbMain.ResumeLayout(False)
        Me.tlbMain.PerformLayout()
        CType(Me.txtNewPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnButtons.ResumeLayout(False)
        CType(Me.txtOldPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtNewId As System.Windows.Forms.TextBox
    Friend WithEvents txtOldId As System.Windows.Forms.TextBox
    Friend WithEvents lbOldId As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents IconBox As System.Windows.Forms.PictureBox
    Friend WithEvents lbPart1 As System.Windows.Forms.Label
    Friend WithEvents lbPart2 As System.Windows.Forms.Label
    Friend WithEvents lbPart3 As System.Windows.Forms.Label
    Friend WithEvents tlbMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lbPart5 As System.Windows.Forms.Label
    Friend WithEvents lbPart4 As System.Windows.Forms.Label
    Friend WithEvents pnButtons As System.Windows.Forms.Panel
    Friend WithEvents txtOldPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtNewPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
End Class
End Namespace
