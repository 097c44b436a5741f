<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SqlImportStructureForm
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnImport = New System.Windows.Forms.Button
        Me.grboxStructute = New System.Windows.Forms.GroupBox
        Me.btnProjectFolderBrowse = New System.Windows.Forms.Button
        Me.txtProjectFolder = New System.Windows.Forms.TextBox
        Me.lbProjectFolder = New System.Windows.Forms.Label
        Me.txtStrName = New System.Windows.Forms.TextBox
        Me.lbStrName = New System.Windows.Forms.Label
        Me.txtStrCategory = New System.Windows.Forms.TextBox
        Me.lbStrCategory = New System.Windows.Forms.Label
        Me.btnBrowseStructureFile = New System.Windows.Forms.Button
        Me.txtProjectSource = New System.Windows.Forms.TextBox
        Me.lbProjectSource = New System.Windows.Forms.Label
        Me.grboxStructute.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(402, 221)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 24)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(307, 221)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(90, 24)
        Me.btnImport.TabIndex = 6
        Me.btnImport.Text = "&OK"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'grboxStructute
        '
        Me.grboxStructute.Controls.Add(Me.btnProjectFolderBrowse)
        Me.grboxStructute.Controls.Add(Me.txtProjectFolder)
        Me.grboxStructute.Controls.Add(Me.lbProjectFolder)
        Me.grboxStructute.Controls.Add(Me.txtStrName)
        Me.grboxStructute.Controls.Add(Me.lbStrName)
        Me.grboxStructute.Controls.Add(Me.txtStrCategory)
        Me.grboxStructute.Controls.Add(Me.lbStrCategory)
        Me.grboxStructute.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grboxStructute.Location = New System.Drawing.Point(12, 68)
        Me.grboxStructute.Name = "grboxStructute"
        Me.grboxStructute.Size = New System.Drawing.Size(480, 140)
        Me.grboxStructute.TabIndex = 1
        Me.grboxStructute.TabStop = False
        Me.grboxStructute.Text = "Structure"
        '
        'btnProjectFolderBrowse
        '
        Me.btnProjectFolderBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnProjectFolderBrowse.Location = New System.Drawing.Point(391, 94)
        Me.btnProjectFolderBrowse.Name = "btnProjectFolderBrowse"
        Me.btnProjectFolderBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnProjectFolderBrowse.TabIndex = 5
        Me.btnProjectFolderBrowse.Text = "Browse ..."
        Me.btnProjectFolderBrowse.UseVisualStyleBackColor = True
        '
        'txtProjectFolder
        '
        Me.txtProjectFolder.Location = New System.Drawing.Point(90, 95)
        Me.txtProjectFolder.Name = "txtProjectFolder"
        Me.txtProjectFolder.Size = New System.Drawing.Size(295, 20)
        Me.txtProjectFolder.TabIndex = 4
        '
        'lbProjectFolder
        '
        Me.lbProjectFolder.AutoSize = True
        Me.lbProjectFolder.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbProjectFolder.Location = New System.Drawing.Point(8, 98)
        Me.lbProjectFolder.Name = "lbProjectFolder"
        Me.lbProjectFolder.Size = New System.Drawing.Size(72, 14)
        Me.lbProjectFolder.TabIndex = 4
        Me.lbProjectFolder.Text = "Projekt Folder"
        '
        'txtStrName
        '
        Me.txtStrName.Location = New System.Drawing.Point(90, 30)
        Me.txtStrName.Name = "txtStrName"
        Me.txtStrName.Size = New System.Drawing.Size(376, 20)
        Me.txtStrName.TabIndex = 2
        '
        'lbStrName
        '
        Me.lbStrName.AutoSize = True
        Me.lbStrName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbStrName.Location = New System.Drawing.Point(8, 33)
        Me.lbStrName.Name = "lbStrName"
        Me.lbStrName.Size = New System.Drawing.Size(34, 14)
        Me.lbStrName.TabIndex = 2
        Me.lbStrName.Text = "Name"
        '
        'txtStrCategory
        '
        Me.txtStrCategory.Location = New System.Drawing.Point(90, 62)
        Me.txtStrCategory.Name = "txtStrCategory"
        Me.txtStrCategory.Size = New System.Drawing.Size(376, 20)
        Me.txtStrCategory.TabIndex = 3
        '
        'lbStrCategory
        '
        Me.lbStrCategory.AutoSize = True
        Me.lbStrCategory.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbStrCategory.Location = New System.Drawing.Point(8, 65)
        Me.lbStrCategory.Name = "lbStrCategory"
        Me.lbStrCategory.Size = New System.Drawing.Size(51, 14)
        Me.lbStrCategory.TabIndex = 1
        Me.lbStrCategory.Text = "Category"
        '
        'btnBrowseStructureFile
        '
        Me.btnBrowseStructureFile.Location = New System.Drawing.Point(403, 30)
        Me.btnBrowseStructureFile.Name = "btnBrowseStructureFile"
        Me.btnBrowseStructureFile.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowseStructureFile.TabIndex = 1
        Me.btnBrowseStructureFile.Text = "Browse ..."
        Me.btnBrowseStructureFile.UseVisualStyleBackColor = True
        '
        'txtProjectSource
        '
        Me.txtProjectSource.BackColor = System.Drawing.SystemColors.Window
        Me.txtProjectSource.Location = New System.Drawing.Point(21, 31)
        Me.txtProjectSource.Name = "txtProjectSource"
        Me.txtProjectSource.ReadOnly = True
        Me.txtProjectSource.Size = New System.Drawing.Size(376, 20)
        Me.txtProjectSource.TabIndex = 0
        '
        'lbProjectSource
        '
        Me.lbProjectSource.AutoSize = True
        Me.lbProjectSource.Location = New System.Drawing.Point(18, 10)
        Me.lbProjectSource.Name = "lbProjectSource"
        Me.lbProjectSource.Size = New System.Drawing.Size(96, 14)
        Me.lbProjectSource.TabIndex = 1
        Me.lbProjectSource.Text = "Imported Structure"
        '
        'SqlImportStructureForm
        '
        Me.AcceptButton = Me.btnImport
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(507, 257)
        Me.Controls.Add(Me.btnBrowseStructureFile)
        Me.Controls.Add(Me.txtProjectSource)
        Me.Controls.Add(Me.grboxStructute)
        Me.Controls.Add(Me.lbProjectSource)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SqlImportStructureForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import Structure"
        Me.grboxStructute.ResumeLayout(False)
        Me.grboxStructute.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents grboxStructute As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowseStructureFile As System.Windows.Forms.Button
    Friend WithEvents txtProjectSource As System.Windows.Forms.TextBox
    Friend WithEvents lbProjectSource As System.Windows.Forms.Label
    Friend WithEvents txtStrCategory As System.Windows.Forms.TextBox
    Friend WithEvents lbStrCategory As System.Windows.Forms.Label
    Friend WithEvents txtStrName As System.Windows.Forms.TextBox
    Friend WithEvents lbStrName As System.Windows.Forms.Label
    Friend WithEvents lbProjectFolder As System.Windows.Forms.Label
    Friend WithEvents txtProjectFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnProjectFolderBrowse As System.Windows.Forms.Button
End Class
