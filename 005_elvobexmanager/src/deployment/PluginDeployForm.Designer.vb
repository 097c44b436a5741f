Option Compare Text
Imports elvobex.manager.languages
Namespace deployment
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginDeployForm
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.PluginPanel = New System.Windows.Forms.TableLayoutPanel
        Me.lbShell = New System.Windows.Forms.Label
        Me.lbIE = New System.Windows.Forms.Label
        Me.lbMsOffice = New System.Windows.Forms.Label
        Me.lbAcrobat = New System.Windows.Forms.Label
        Me.lbHeaderDescr = New System.Windows.Forms.Label
        Me.cbAcrobat = New System.Windows.Forms.CheckBox
        Me.cbMsOffice = New System.Windows.Forms.CheckBox
        Me.lbHeaderState = New System.Windows.Forms.Label
        Me.lbHeaderActivate = New System.Windows.Forms.Label
        Me.lbStateAcrobat = New System.Windows.Forms.Label
        Me.lbStateMsOffice = New System.Windows.Forms.Label
        Me.lbStateIE = New System.Windows.Forms.Label
        Me.cbIE = New System.Windows.Forms.CheckBox
        Me.lbStateShell = New System.Windows.Forms.Label
        Me.cbShell = New System.Windows.Forms.CheckBox
        Me.lbAdminInfo = New System.Windows.Forms.Label
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.PluginPanel.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(270, 269)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(208, 31)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(98, 24)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(108, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(96, 24)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'PluginPanel
        '
        Me.PluginPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.PluginPanel.ColumnCount = 3
        Me.PluginPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.57609!))
        Me.PluginPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.42391!))
        Me.PluginPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 109.0!))
        Me.PluginPanel.Controls.Add(Me.lbShell, 0, 4)
        Me.PluginPanel.Controls.Add(Me.lbIE, 0, 3)
        Me.PluginPanel.Controls.Add(Me.lbMsOffice, 0, 2)
        Me.PluginPanel.Controls.Add(Me.lbAcrobat, 0, 1)
        Me.PluginPanel.Controls.Add(Me.lbHeaderDescr, 0, 0)
        Me.PluginPanel.Controls.Add(Me.cbAcrobat, 2, 1)
        Me.PluginPanel.Controls.Add(Me.cbMsOffice, 2, 2)
        Me.PluginPanel.Controls.Add(Me.lbHeaderState, 1, 0)
        Me.PluginPanel.Controls.Add(Me.lbHeaderActivate, 2, 0)
        Me.PluginPanel.Controls.Add(Me.lbStateAcrobat, 1, 1)
        Me.PluginPanel.Controls.Add(Me.lbStateMsOffice, 1, 2)
        Me.PluginPanel.Controls.Add(Me.lbStateIE, 1, 3)
        Me.PluginPanel.Controls.Add(Me.cbIE, 2, 3)
        Me.PluginPanel.Controls.Add(Me.lbStateShell, 1, 4)
        Me.PluginPanel.Controls.Add(Me.cbShell, 2, 4)
        Me.PluginPanel.Location = New System.Drawing.Point(12, 47)
        Me.PluginPanel.Name = "PluginPanel"
        Me.PluginPanel.RowCount = 5
        Me.PluginPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.PluginPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.PluginPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.PluginPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.PluginPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.PluginPanel.Size = New System.Drawing.Size(462, 199)
        Me.PluginPanel.TabIndex = 1
        '
        'lbShell
        '
        Me.lbShell.AutoSize = True
        Me.lbShell.Location = New System.Drawing.Point(4, 154)
        Me.lbShell.Name = "lbShell"
        Me.lbShell.Size = New System.Drawing.Size(172, 28)
        Me.lbShell.TabIndex = 9
        Me.lbShell.Text = "Zusätzliche Befehle für Windows Explorer-Kontextmenü"
        '
        'lbIE
        '
        Me.lbIE.AutoSize = True
        Me.lbIE.Location = New System.Drawing.Point(4, 109)
        Me.lbIE.Name = "lbIE"
        Me.lbIE.Size = New System.Drawing.Size(208, 14)
        Me.lbIE.TabIndex = 8
        Me.lbIE.Text = "Plugin für Internet Explorer ab Version 4.0"
        '
        'lbMsOffice
        '
        Me.lbMsOffice.AutoSize = True
        Me.lbMsOffice.Location = New System.Drawing.Point(4, 64)
        Me.lbMsOffice.Name = "lbMsOffice"
        Me.lbMsOffice.Size = New System.Drawing.Size(226, 28)
        Me.lbMsOffice.TabIndex = 4
        Me.lbMsOffice.Text = "Add-In für Microsoft Word, PowerPoint, Excel und Outlook ab Version 2000"
        '
        'lbAcrobat
        '
        Me.lbAcrobat.AutoSize = True
        Me.lbAcrobat.Location = New System.Drawing.Point(4, 19)
        Me.lbAcrobat.Name = "lbAcrobat"
        Me.lbAcrobat.Size = New System.Drawing.Size(197, 14)
        Me.lbAcrobat.TabIndex = 5
        Me.lbAcrobat.Text = "Plugin für Acrobat-Vollversionen ab 4.0"
        '
        'lbHeaderDescr
        '
        Me.lbHeaderDescr.AutoSize = True
        Me.lbHeaderDescr.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHeaderDescr.Location = New System.Drawing.Point(4, 1)
        Me.lbHeaderDescr.Name = "lbHeaderDescr"
        Me.lbHeaderDescr.Size = New System.Drawing.Size(76, 14)
        Me.lbHeaderDescr.TabIndex = 6
        Me.lbHeaderDescr.Text = "Plugin-Name"
        '
        'cbAcrobat
        '
        Me.cbAcrobat.AutoSize = True
        Me.cbAcrobat.Location = New System.Drawing.Point(354, 22)
        Me.cbAcrobat.Name = "cbAcrobat"
        Me.cbAcrobat.Size = New System.Drawing.Size(15, 14)
        Me.cbAcrobat.TabIndex = 1
        Me.cbAcrobat.UseVisualStyleBackColor = True
        '
        'cbMsOffice
        '
        Me.cbMsOffice.AutoSize = True
        Me.cbMsOffice.Location = New System.Drawing.Point(354, 67)
        Me.cbMsOffice.Name = "cbMsOffice"
        Me.cbMsOffice.Size = New System.Drawing.Size(15, 14)
        Me.cbMsOffice.TabIndex = 3
        Me.cbMsOffice.UseVisualStyleBackColor = True
        '
        'lbHeaderState
        '
        Me.lbHeaderState.AutoSize = True
        Me.lbHeaderState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHeaderState.Location = New System.Drawing.Point(237, 1)
        Me.lbHeaderState.Name = "lbHeaderState"
        Me.lbHeaderState.Size = New System.Drawing.Size(52, 14)
        Me.lbHeaderState.TabIndex = 6
        Me.lbHeaderState.Text = "Zustand"
        '
        'lbHeaderActivate
        '
        Me.lbHeaderActivate.AutoSize = True
        Me.lbHeaderActivate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHeaderActivate.Location = New System.Drawing.Point(354, 1)
        Me.lbHeaderActivate.Name = "lbHeaderActivate"
        Me.lbHeaderActivate.Size = New System.Drawing.Size(64, 14)
        Me.lbHeaderActivate.TabIndex = 6
        Me.lbHeaderActivate.Text = "Aktivieren"
        '
        'lbStateAcrobat
        '
        Me.lbStateAcrobat.AutoSize = True
        Me.lbStateAcrobat.Location = New System.Drawing.Point(237, 19)
        Me.lbStateAcrobat.Name = "lbStateAcrobat"
        Me.lbStateAcrobat.Size = New System.Drawing.Size(31, 14)
        Me.lbStateAcrobat.TabIndex = 7
        Me.lbStateAcrobat.Text = "Aktiv"
        '
        'lbStateMsOffice
        '
        Me.lbStateMsOffice.AutoSize = True
        Me.lbStateMsOffice.Location = New System.Drawing.Point(237, 64)
        Me.lbStateMsOffice.Name = "lbStateMsOffice"
        Me.lbStateMsOffice.Size = New System.Drawing.Size(31, 14)
        Me.lbStateMsOffice.TabIndex = 7
        Me.lbStateMsOffice.Text = "Aktiv"
        '
        'lbStateIE
        '
        Me.lbStateIE.AutoSize = True
        Me.lbStateIE.Location = New System.Drawing.Point(237, 109)
        Me.lbStateIE.Name = "lbStateIE"
        Me.lbStateIE.Size = New System.Drawing.Size(31, 14)
        Me.lbStateIE.TabIndex = 7
        Me.lbStateIE.Text = "Aktiv"
        '
        'cbIE
        '
        Me.cbIE.AutoSize = True
        Me.cbIE.Location = New System.Drawing.Point(354, 112)
        Me.cbIE.Name = "cbIE"
        Me.cbIE.Size = New System.Drawing.Size(15, 14)
        Me.cbIE.TabIndex = 3
        Me.cbIE.UseVisualStyleBackColor = True
        '
        'lbStateShell
        '
        Me.lbStateShell.AutoSize = True
        Me.lbStateShell.Location = New System.Drawing.Point(237, 154)
        Me.lbStateShell.Name = "lbStateShell"
        Me.lbStateShell.Size = New System.Drawing.Size(31, 14)
        Me.lbStateShell.TabIndex = 7
        Me.lbStateShell.Text = "Aktiv"
        '
        'cbShell
        '
        Me.cbShell.AutoSize = True
        Me.cbShell.Location = New System.Drawing.Point(354, 157)
        Me.cbShell.Name = "cbShell"
        Me.cbShell.Size = New System.Drawing.Size(15, 14)
        Me.cbShell.TabIndex = 3
        Me.cbShell.UseVisualStyleBackColor = True
        '
        'lbAdminInfo
        '
        Me.lbAdminInfo.AutoSize = True
        Me.lbAdminInfo.Location = New System.Drawing.Point(9, 9)
        Me.lbAdminInfo.Name = "lbAdminInfo"
        Me.lbAdminInfo.Size = New System.Drawing.Size(403, 14)
        Me.lbAdminInfo.TabIndex = 5
        Me.lbAdminInfo.Text = "Diese Einstellungen betreffen alle Benutzer des Computers oder Terminal Servers."
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.57609!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.42391!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 95.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 3)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(200, 100)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 20)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Plugin für Internet Explorer ab Version 4.0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 20)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Plugin für Internet Explorer ab Version 4.0"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(229, 28)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Add-In für Microsoft Word, PowerPoint, Excel und Outlook ab Version 2000"
        '
        'PluginDeployForm
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(487, 312)
        Me.Controls.Add(Me.PluginPanel)
        Me.Controls.Add(Me.lbAdminInfo)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(100, 100)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PluginDeployForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "PluginDeployForm"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.PluginPanel.ResumeLayout(False)
        Me.PluginPanel.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PluginPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbMsOffice As System.Windows.Forms.CheckBox
    Friend WithEvents cbAcrobat As System.Windows.Forms.CheckBox
    Friend WithEvents lbMsOffice As System.Windows.Forms.Label
    Friend WithEvents lbAcrobat As System.Windows.Forms.Label
    Friend WithEvents lbHeaderDescr As System.Windows.Forms.Label
    Friend WithEvents lbHeaderState As System.Windows.Forms.Label
    Friend WithEvents lbHeaderActivate As System.Windows.Forms.Label
    Friend WithEvents lbStateAcrobat As System.Windows.Forms.Label
    Friend WithEvents lbStateMsOffice As System.Windows.Forms.Label
    Friend WithEvents lbAdminInfo As System.Windows.Forms.Label
    Friend WithEvents lbIE As System.Windows.Forms.Label
    Friend WithEvents lbStateIE As System.Windows.Forms.Label
    Friend WithEvents cbIE As System.Windows.Forms.CheckBox
    Friend WithEvents lbShell As System.Windows.Forms.Label
    Friend WithEvents lbStateShell As System.Windows.Forms.Label
    Friend WithEvents cbShell As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
End Namespace
