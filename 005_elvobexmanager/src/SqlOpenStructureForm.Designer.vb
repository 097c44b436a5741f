Partial Class SqlOpenStructureForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SqlOpenStructureForm))
        Me.lbStructures = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOpenStructure = New System.Windows.Forms.Button
        Me.treeVwStructures = New System.Windows.Forms.TreeView
        Me.btnNewStructure = New System.Windows.Forms.Button
        Me.btnImportStructure = New System.Windows.Forms.Button
        Me.btnDeleteStructure = New System.Windows.Forms.Button
        Me.lbHomeServer = New System.Windows.Forms.Label
        Me.txtHomeServer = New System.Windows.Forms.TextBox
        Me.btnHomeServer = New System.Windows.Forms.Button
        Me.btnDBManager = New System.Windows.Forms.Button
        Me.btnStructureProperties = New System.Windows.Forms.Button
        Me.ToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.btnCopyProject = New System.Windows.Forms.Button
        Me.btnCreateFile = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lbStructures
        '
        Me.lbStructures.AutoSize = True
        Me.lbStructures.Location = New System.Drawing.Point(12, 60)
        Me.lbStructures.Name = "lbStructures"
        Me.lbStructures.Size = New System.Drawing.Size(58, 14)
        Me.lbStructures.TabIndex = 14
        Me.lbStructures.Text = "Structures"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(473, 314)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(130, 24)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        '
        'btnOpenStructure
        '
        Me.btnOpenStructure.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOpenStructure.AutoSize = True
        Me.btnOpenStructure.Enabled = False
        Me.btnOpenStructure.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenStructure.Image = CType(resources.GetObject("btnOpenStructure.Image"), System.Drawing.Image)
        Me.btnOpenStructure.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOpenStructure.Location = New System.Drawing.Point(473, 284)
        Me.btnOpenStructure.Name = "btnOpenStructure"
        Me.btnOpenStructure.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnOpenStructure.Size = New System.Drawing.Size(130, 24)
        Me.btnOpenStructure.TabIndex = 8
        Me.btnOpenStructure.Text = "&Open project"
        Me.btnOpenStructure.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'treeVwStructures
        '
        Me.treeVwStructures.Location = New System.Drawing.Point(12, 77)
        Me.treeVwStructures.Name = "treeVwStructures"
        Me.treeVwStructures.Size = New System.Drawing.Size(444, 226)
        Me.treeVwStructures.TabIndex = 2
        '
        'btnNewStructure
        '
        Me.btnNewStructure.Image = CType(resources.GetObject("btnNewStructure.Image"), System.Drawing.Image)
        Me.btnNewStructure.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNewStructure.Location = New System.Drawing.Point(473, 77)
        Me.btnNewStructure.Name = "btnNewStructure"
        Me.btnNewStructure.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnNewStructure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnNewStructure.Size = New System.Drawing.Size(128, 24)
        Me.btnNewStructure.TabIndex = 3
        Me.btnNewStructure.Text = "&New Project"
        Me.btnNewStructure.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnNewStructure.UseVisualStyleBackColor = True
        '
        'btnImportStructure
        '
        Me.btnImportStructure.Image = CType(resources.GetObject("btnImportStructure.Image"), System.Drawing.Image)
        Me.btnImportStructure.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImportStructure.Location = New System.Drawing.Point(473, 107)
        Me.btnImportStructure.Name = "btnImportStructure"
        Me.btnImportStructure.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnImportStructure.Size = New System.Drawing.Size(128, 24)
        Me.btnImportStructure.TabIndex = 4
        Me.btnImportStructure.Text = "&Import Project"
        Me.btnImportStructure.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnImportStructure.UseVisualStyleBackColor = True
        '
        'btnDeleteStructure
        '
        Me.btnDeleteStructure.Enabled = False
        Me.btnDeleteStructure.Image = CType(resources.GetObject("btnDeleteStructure.Image"), System.Drawing.Image)
        Me.btnDeleteStructure.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDeleteStructure.Location = New System.Drawing.Point(473, 197)
        Me.btnDeleteStructure.Name = "btnDeleteStructure"
        Me.btnDeleteStructure.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnDeleteStructure.Size = New System.Drawing.Size(128, 24)
        Me.btnDeleteStructure.TabIndex = 7
        Me.btnDeleteStructure.Text = "&Delete Project"
        Me.btnDeleteStructure.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDeleteStructure.UseVisualStyleBackColor = True
        '
        'lbHomeServer
        '
        Me.lbHomeServer.AutoSize = True
        Me.lbHomeServer.Location = New System.Drawing.Point(12, 9)
        Me.lbHomeServer.Name = "lbHomeServer"
        Me.lbHomeServer.Size = New System.Drawing.Size(70, 14)
        Me.lbHomeServer.TabIndex = 24
        Me.lbHomeServer.Text = "Home Server"
        '
        'txtHomeServer
        '
        Me.txtHomeServer.BackColor = System.Drawing.SystemColors.Window
        Me.txtHomeServer.Location = New System.Drawing.Point(12, 26)
        Me.txtHomeServer.Name = "txtHomeServer"
        Me.txtHomeServer.Size = New System.Drawing.Size(348, 20)
        Me.txtHomeServer.TabIndex = 0
        '
        'btnHomeServer
        '
        Me.btnHomeServer.Location = New System.Drawing.Point(366, 25)
        Me.btnHomeServer.Name = "btnHomeServer"
        Me.btnHomeServer.Size = New System.Drawing.Size(90, 23)
        Me.btnHomeServer.TabIndex = 1
        Me.btnHomeServer.Text = "Change ..."
        Me.btnHomeServer.UseVisualStyleBackColor = True
        '
        'btnDBManager
        '
        Me.btnDBManager.Image = CType(resources.GetObject("btnDBManager.Image"), System.Drawing.Image)
        Me.btnDBManager.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDBManager.Location = New System.Drawing.Point(12, 314)
        Me.btnDBManager.Name = "btnDBManager"
        Me.btnDBManager.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnDBManager.Size = New System.Drawing.Size(140, 24)
        Me.btnDBManager.TabIndex = 9
        Me.btnDBManager.Text = "Datenbank verwalten"
        Me.btnDBManager.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDBManager.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDBManager.UseVisualStyleBackColor = True
        '
        'btnStructureProperties
        '
        Me.btnStructureProperties.Location = New System.Drawing.Point(326, 314)
        Me.btnStructureProperties.Name = "btnStructureProperties"
        Me.btnStructureProperties.Size = New System.Drawing.Size(130, 24)
        Me.btnStructureProperties.TabIndex = 10
        Me.btnStructureProperties.Text = "Properties"
        Me.btnStructureProperties.UseVisualStyleBackColor = True
        '
        'ToolTipManager
        '
        Me.ToolTipManager.ContainingControl = Me
        '
        'btnCopyProject
        '
        Me.btnCopyProject.Image = CType(resources.GetObject("btnCopyProject.Image"), System.Drawing.Image)
        Me.btnCopyProject.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopyProject.Location = New System.Drawing.Point(473, 167)
        Me.btnCopyProject.Name = "btnCopyProject"
        Me.btnCopyProject.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnCopyProject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCopyProject.Size = New System.Drawing.Size(128, 24)
        Me.btnCopyProject.TabIndex = 6
        Me.btnCopyProject.Text = "&Copy Project"
        Me.btnCopyProject.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCopyProject.UseVisualStyleBackColor = True
        '
        'btnCreateFile
        '
        Me.btnCreateFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCreateFile.Location = New System.Drawing.Point(473, 137)
        Me.btnCreateFile.Name = "btnCreateFile"
        Me.btnCreateFile.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.btnCreateFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCreateFile.Size = New System.Drawing.Size(128, 24)
        Me.btnCreateFile.TabIndex = 5
        Me.btnCreateFile.Text = "In &Datei exportieren"
        Me.btnCreateFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCreateFile.UseVisualStyleBackColor = True
        '
        'SqlOpenStructureForm
        '
        Me.AcceptButton = Me.btnOpenStructure
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(613, 350)
        Me.Controls.Add(Me.btnCreateFile)
        Me.Controls.Add(Me.btnCopyProject)
        Me.Controls.Add(Me.btnStructureProperties)
        Me.Controls.Add(Me.btnDBManager)
        Me.Controls.Add(Me.btnHomeServer)
        Me.Controls.Add(Me.txtHomeServer)
        Me.Controls.Add(Me.lbHomeServer)
        Me.Controls.Add(Me.btnDeleteStructure)
        Me.Controls.Add(Me.btnImportStructure)
        Me.Controls.Add(Me.btnNewStructure)
        Me.Controls.Add(Me.treeVwStructures)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOpenStructure)
        Me.Controls.Add(Me.lbStructures)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SqlOpenStructureForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Elvobex 4 Projects"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbStructures As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOpenStructure As System.Windows.Forms.Button
    Friend WithEvents treeVwStructures As System.Windows.Forms.TreeView
    Friend WithEvents btnNewStructure As System.Windows.Forms.Button
    Friend WithEvents btnImportStructure As System.Windows.Forms.Button
    Friend WithEvents btnDeleteStructure As System.Windows.Forms.Button
    Friend WithEvents lbHomeServer As System.Windows.Forms.Label
    Friend WithEvents txtHomeServer As System.Windows.Forms.TextBox
    Friend WithEvents btnHomeServer As System.Windows.Forms.Button
    Friend WithEvents btnDBManager As System.Windows.Forms.Button
    Friend WithEvents btnStructureProperties As System.Windows.Forms.Button
    Friend WithEvents ToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents btnCopyProject As System.Windows.Forms.Button
    Friend WithEvents btnCreateFile As System.Windows.Forms.Button
End Class
