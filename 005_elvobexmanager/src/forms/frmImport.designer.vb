Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImport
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
        Me.grpSource = New System.Windows.Forms.GroupBox
        Me.rbtnSrcSelection = New System.Windows.Forms.RadioButton
        Me.cmbSrcBookmarks = New System.Windows.Forms.ComboBox
        Me.rbtnSrcCompeleteDoc = New System.Windows.Forms.RadioButton
        Me.rbtnSrcBookmark = New System.Windows.Forms.RadioButton
        Me.lblSrcImportWhat = New System.Windows.Forms.Label
        Me.lblSrcPath = New System.Windows.Forms.Label
        Me.txtSrcPath = New System.Windows.Forms.TextBox
        Me.btnSrcBrowse = New System.Windows.Forms.Button
        Me.grpOptions = New System.Windows.Forms.GroupBox
        Me.rbtnImportBodytextStyle = New System.Windows.Forms.RadioButton
        Me.rbtnImportStandardStyle = New System.Windows.Forms.RadioButton
        Me.chkImportStyle = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rbtnTargetCurrentStruct = New System.Windows.Forms.RadioButton
        Me.pnlImportCurrentStruct = New System.Windows.Forms.Panel
        Me.rbtnTargetAddBelow = New System.Windows.Forms.RadioButton
        Me.lblTargetSelectedNodeName = New System.Windows.Forms.Label
        Me.rbtnTargetAddAsChildNode = New System.Windows.Forms.RadioButton
        Me.lblTargetNode = New System.Windows.Forms.Label
        Me.rbtnTargetReplace = New System.Windows.Forms.RadioButton
        Me.rbtnTargetNewStruct = New System.Windows.Forms.RadioButton
        Me.grpTarget = New System.Windows.Forms.GroupBox
        Me.grpSource.SuspendLayout()
        Me.grpOptions.SuspendLayout()
        Me.pnlImportCurrentStruct.SuspendLayout()
        Me.grpTarget.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.rbtnSrcSelection)
        Me.grpSource.Controls.Add(Me.cmbSrcBookmarks)
        Me.grpSource.Controls.Add(Me.rbtnSrcCompeleteDoc)
        Me.grpSource.Controls.Add(Me.rbtnSrcBookmark)
        Me.grpSource.Controls.Add(Me.lblSrcImportWhat)
        Me.grpSource.Controls.Add(Me.lblSrcPath)
        Me.grpSource.Controls.Add(Me.txtSrcPath)
        Me.grpSource.Controls.Add(Me.btnSrcBrowse)
        Me.grpSource.Location = New System.Drawing.Point(10, 12)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(384, 145)
        Me.grpSource.TabIndex = 0
        Me.grpSource.TabStop = False
        Me.grpSource.Text = "Quelle"
        '
        'rbtnSrcSelection
        '
        Me.rbtnSrcSelection.AutoSize = True
        Me.rbtnSrcSelection.Location = New System.Drawing.Point(202, 81)
        Me.rbtnSrcSelection.Name = "rbtnSrcSelection"
        Me.rbtnSrcSelection.Size = New System.Drawing.Size(103, 18)
        Me.rbtnSrcSelection.TabIndex = 7
        Me.rbtnSrcSelection.TabStop = True
        Me.rbtnSrcSelection.Text = "Selektierter Text"
        Me.rbtnSrcSelection.UseVisualStyleBackColor = True
        '
        'cmbSrcBookmarks
        '
        Me.cmbSrcBookmarks.FormattingEnabled = True
        Me.cmbSrcBookmarks.Location = New System.Drawing.Point(130, 106)
        Me.cmbSrcBookmarks.Name = "cmbSrcBookmarks"
        Me.cmbSrcBookmarks.Size = New System.Drawing.Size(162, 22)
        Me.cmbSrcBookmarks.TabIndex = 6
        '
        'rbtnSrcCompeleteDoc
        '
        Me.rbtnSrcCompeleteDoc.AutoSize = True
        Me.rbtnSrcCompeleteDoc.Location = New System.Drawing.Point(45, 81)
        Me.rbtnSrcCompeleteDoc.Name = "rbtnSrcCompeleteDoc"
        Me.rbtnSrcCompeleteDoc.Size = New System.Drawing.Size(114, 18)
        Me.rbtnSrcCompeleteDoc.TabIndex = 5
        Me.rbtnSrcCompeleteDoc.TabStop = True
        Me.rbtnSrcCompeleteDoc.Text = "Ganze Word-Datei"
        Me.rbtnSrcCompeleteDoc.UseVisualStyleBackColor = True
        '
        'rbtnSrcBookmark
        '
        Me.rbtnSrcBookmark.AutoSize = True
        Me.rbtnSrcBookmark.Location = New System.Drawing.Point(45, 106)
        Me.rbtnSrcBookmark.Name = "rbtnSrcBookmark"
        Me.rbtnSrcBookmark.Size = New System.Drawing.Size(75, 18)
        Me.rbtnSrcBookmark.TabIndex = 4
        Me.rbtnSrcBookmark.TabStop = True
        Me.rbtnSrcBookmark.Text = "Textmarke"
        Me.rbtnSrcBookmark.UseVisualStyleBackColor = True
        '
        'lblSrcImportWhat
        '
        Me.lblSrcImportWhat.AutoSize = True
        Me.lblSrcImportWhat.Location = New System.Drawing.Point(15, 64)
        Me.lblSrcImportWhat.Name = "lblSrcImportWhat"
        Me.lblSrcImportWhat.Size = New System.Drawing.Size(105, 14)
        Me.lblSrcImportWhat.TabIndex = 3
        Me.lblSrcImportWhat.Text = "Einzulesender Text: "
        '
        'lblSrcPath
        '
        Me.lblSrcPath.AutoSize = True
        Me.lblSrcPath.Location = New System.Drawing.Point(7, 29)
        Me.lblSrcPath.Name = "lblSrcPath"
        Me.lblSrcPath.Size = New System.Drawing.Size(32, 14)
        Me.lblSrcPath.TabIndex = 2
        Me.lblSrcPath.Text = "Pfad:"
        '
        'txtSrcPath
        '
        Me.txtSrcPath.BackColor = System.Drawing.Color.White
        Me.txtSrcPath.Location = New System.Drawing.Point(48, 26)
        Me.txtSrcPath.Name = "txtSrcPath"
        Me.txtSrcPath.ReadOnly = True
        Me.txtSrcPath.Size = New System.Drawing.Size(212, 20)
        Me.txtSrcPath.TabIndex = 1
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.Location = New System.Drawing.Point(266, 24)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(99, 25)
        Me.btnSrcBrowse.TabIndex = 0
        Me.btnSrcBrowse.Text = "Durchsuchen..."
        Me.btnSrcBrowse.UseVisualStyleBackColor = True
        '
        'grpOptions
        '
        Me.grpOptions.Controls.Add(Me.rbtnImportBodytextStyle)
        Me.grpOptions.Controls.Add(Me.rbtnImportStandardStyle)
        Me.grpOptions.Controls.Add(Me.chkImportStyle)
        Me.grpOptions.Location = New System.Drawing.Point(10, 347)
        Me.grpOptions.Name = "grpOptions"
        Me.grpOptions.Size = New System.Drawing.Size(384, 110)
        Me.grpOptions.TabIndex = 0
        Me.grpOptions.TabStop = False
        Me.grpOptions.Text = "Optionen"
        '
        'rbtnImportBodytextStyle
        '
        Me.rbtnImportBodytextStyle.AutoSize = True
        Me.rbtnImportBodytextStyle.Location = New System.Drawing.Point(43, 81)
        Me.rbtnImportBodytextStyle.Name = "rbtnImportBodytextStyle"
        Me.rbtnImportBodytextStyle.Size = New System.Drawing.Size(178, 18)
        Me.rbtnImportBodytextStyle.TabIndex = 2
        Me.rbtnImportBodytextStyle.Text = "aus Formatvorlage ""Textkörper"""
        Me.rbtnImportBodytextStyle.UseVisualStyleBackColor = True
        '
        'rbtnImportStandardStyle
        '
        Me.rbtnImportStandardStyle.AutoSize = True
        Me.rbtnImportStandardStyle.Checked = True
        Me.rbtnImportStandardStyle.Location = New System.Drawing.Point(43, 56)
        Me.rbtnImportStandardStyle.Name = "rbtnImportStandardStyle"
        Me.rbtnImportStandardStyle.Size = New System.Drawing.Size(170, 18)
        Me.rbtnImportStandardStyle.TabIndex = 1
        Me.rbtnImportStandardStyle.TabStop = True
        Me.rbtnImportStandardStyle.Text = "aus Formatvorlage ""Standard"""
        Me.rbtnImportStandardStyle.UseVisualStyleBackColor = True
        '
        'chkImportStyle
        '
        Me.chkImportStyle.AutoSize = True
        Me.chkImportStyle.Location = New System.Drawing.Point(18, 31)
        Me.chkImportStyle.Name = "chkImportStyle"
        Me.chkImportStyle.Size = New System.Drawing.Size(188, 18)
        Me.chkImportStyle.TabIndex = 0
        Me.chkImportStyle.Text = "Schrift-Fromatierung übernehmen"
        Me.chkImportStyle.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(304, 472)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(208, 472)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 24)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 100
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.ReshowDelay = 20
        '
        'rbtnTargetCurrentStruct
        '
        Me.rbtnTargetCurrentStruct.AutoSize = True
        Me.rbtnTargetCurrentStruct.Location = New System.Drawing.Point(6, 25)
        Me.rbtnTargetCurrentStruct.Name = "rbtnTargetCurrentStruct"
        Me.rbtnTargetCurrentStruct.Size = New System.Drawing.Size(104, 18)
        Me.rbtnTargetCurrentStruct.TabIndex = 11
        Me.rbtnTargetCurrentStruct.TabStop = True
        Me.rbtnTargetCurrentStruct.Text = "Aktuelle Struktur"
        Me.rbtnTargetCurrentStruct.UseVisualStyleBackColor = True
        '
        'pnlImportCurrentStruct
        '
        Me.pnlImportCurrentStruct.Controls.Add(Me.rbtnTargetAddBelow)
        Me.pnlImportCurrentStruct.Controls.Add(Me.lblTargetSelectedNodeName)
        Me.pnlImportCurrentStruct.Controls.Add(Me.rbtnTargetAddAsChildNode)
        Me.pnlImportCurrentStruct.Controls.Add(Me.lblTargetNode)
        Me.pnlImportCurrentStruct.Controls.Add(Me.rbtnTargetReplace)
        Me.pnlImportCurrentStruct.Location = New System.Drawing.Point(10, 50)
        Me.pnlImportCurrentStruct.Name = "pnlImportCurrentStruct"
        Me.pnlImportCurrentStruct.Size = New System.Drawing.Size(362, 69)
        Me.pnlImportCurrentStruct.TabIndex = 10
        '
        'rbtnTargetAddBelow
        '
        Me.rbtnTargetAddBelow.AutoSize = True
        Me.rbtnTargetAddBelow.Location = New System.Drawing.Point(33, 45)
        Me.rbtnTargetAddBelow.Name = "rbtnTargetAddBelow"
        Me.rbtnTargetAddBelow.Size = New System.Drawing.Size(110, 18)
        Me.rbtnTargetAddBelow.TabIndex = 5
        Me.rbtnTargetAddBelow.TabStop = True
        Me.rbtnTargetAddBelow.Text = "Dahinter einfügen"
        Me.rbtnTargetAddBelow.UseVisualStyleBackColor = True
        '
        'lblTargetSelectedNodeName
        '
        Me.lblTargetSelectedNodeName.AutoEllipsis = True
        Me.lblTargetSelectedNodeName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTargetSelectedNodeName.Location = New System.Drawing.Point(89, 0)
        Me.lblTargetSelectedNodeName.Name = "lblTargetSelectedNodeName"
        Me.lblTargetSelectedNodeName.Size = New System.Drawing.Size(265, 17)
        Me.lblTargetSelectedNodeName.TabIndex = 7
        Me.lblTargetSelectedNodeName.Text = "***nodename***"
        '
        'rbtnTargetAddAsChildNode
        '
        Me.rbtnTargetAddAsChildNode.AutoSize = True
        Me.rbtnTargetAddAsChildNode.Location = New System.Drawing.Point(186, 20)
        Me.rbtnTargetAddAsChildNode.Name = "rbtnTargetAddAsChildNode"
        Me.rbtnTargetAddAsChildNode.Size = New System.Drawing.Size(152, 18)
        Me.rbtnTargetAddAsChildNode.TabIndex = 4
        Me.rbtnTargetAddAsChildNode.TabStop = True
        Me.rbtnTargetAddAsChildNode.Text = "Als Kinderknoten hinfügen"
        Me.rbtnTargetAddAsChildNode.UseVisualStyleBackColor = True
        '
        'lblTargetNode
        '
        Me.lblTargetNode.AutoSize = True
        Me.lblTargetNode.Location = New System.Drawing.Point(12, 0)
        Me.lblTargetNode.Name = "lblTargetNode"
        Me.lblTargetNode.Size = New System.Drawing.Size(77, 14)
        Me.lblTargetNode.TabIndex = 2
        Me.lblTargetNode.Text = "Strukturpunkt: "
        '
        'rbtnTargetReplace
        '
        Me.rbtnTargetReplace.AutoSize = True
        Me.rbtnTargetReplace.Location = New System.Drawing.Point(33, 20)
        Me.rbtnTargetReplace.Name = "rbtnTargetReplace"
        Me.rbtnTargetReplace.Size = New System.Drawing.Size(68, 18)
        Me.rbtnTargetReplace.TabIndex = 6
        Me.rbtnTargetReplace.TabStop = True
        Me.rbtnTargetReplace.Text = "Ersetzen"
        Me.rbtnTargetReplace.UseVisualStyleBackColor = True
        '
        'rbtnTargetNewStruct
        '
        Me.rbtnTargetNewStruct.AutoSize = True
        Me.rbtnTargetNewStruct.Location = New System.Drawing.Point(6, 140)
        Me.rbtnTargetNewStruct.Name = "rbtnTargetNewStruct"
        Me.rbtnTargetNewStruct.Size = New System.Drawing.Size(91, 18)
        Me.rbtnTargetNewStruct.TabIndex = 12
        Me.rbtnTargetNewStruct.TabStop = True
        Me.rbtnTargetNewStruct.Text = "Neue Struktur"
        Me.rbtnTargetNewStruct.UseVisualStyleBackColor = True
        '
        'grpTarget
        '
        Me.grpTarget.Controls.Add(Me.pnlImportCurrentStruct)
        Me.grpTarget.Controls.Add(Me.rbtnTargetNewStruct)
        Me.grpTarget.Controls.Add(Me.rbtnTargetCurrentStruct)
        Me.grpTarget.Location = New System.Drawing.Point(10, 165)
        Me.grpTarget.Name = "grpTarget"
        Me.grpTarget.Size = New System.Drawing.Size(384, 176)
        Me.grpTarget.TabIndex = 0
        Me.grpTarget.TabStop = False
        Me.grpTarget.Text = "Ziel"
        '
        'frmImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(405, 508)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpSource)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpOptions)
        Me.Controls.Add(Me.grpTarget)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import from Microsoft Word"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpOptions.ResumeLayout(False)
        Me.grpOptions.PerformLayout()
        Me.pnlImportCurrentStruct.ResumeLayout(False)
        Me.pnlImportCurrentStruct.PerformLayout()
        Me.grpTarget.ResumeLayout(False)
        Me.grpTarget.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents lblSrcImportWhat As System.Windows.Forms.Label
    Friend WithEvents lblSrcPath As System.Windows.Forms.Label
    Friend WithEvents txtSrcPath As System.Windows.Forms.TextBox
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents cmbSrcBookmarks As System.Windows.Forms.ComboBox
    Friend WithEvents rbtnSrcCompeleteDoc As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSrcBookmark As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents rbtnImportBodytextStyle As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnImportStandardStyle As System.Windows.Forms.RadioButton
    Friend WithEvents chkImportStyle As System.Windows.Forms.CheckBox
    Friend WithEvents rbtnSrcSelection As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents rbtnTargetCurrentStruct As System.Windows.Forms.RadioButton
    Friend WithEvents pnlImportCurrentStruct As System.Windows.Forms.Panel
    Friend WithEvents rbtnTargetAddBelow As System.Windows.Forms.RadioButton
    Friend WithEvents lblTargetSelectedNodeName As System.Windows.Forms.Label
    Friend WithEvents rbtnTargetAddAsChildNode As System.Windows.Forms.RadioButton
    Friend WithEvents lblTargetNode As System.Windows.Forms.Label
    Friend WithEvents rbtnTargetReplace As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTargetNewStruct As System.Windows.Forms.RadioButton
    Friend WithEvents grpTarget As System.Windows.Forms.GroupBox
End Class
End Namespace
