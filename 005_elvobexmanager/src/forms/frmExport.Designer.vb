Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExport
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
        Me.components = New System.ComponentModel.Container
        Me.rbtnWord = New System.Windows.Forms.RadioButton
        Me.rbtnHtml = New System.Windows.Forms.RadioButton
        Me.rbtnCompeleteStruct = New System.Windows.Forms.RadioButton
        Me.rbtnSelectedNodes = New System.Windows.Forms.RadioButton
        Me.grpOptions = New System.Windows.Forms.GroupBox
        Me.chkExportText = New System.Windows.Forms.CheckBox
        Me.lblHeadingLevel = New System.Windows.Forms.Label
        Me.cmbHeadingLevel = New System.Windows.Forms.ComboBox
        Me.chkOpenAfterExport = New System.Windows.Forms.CheckBox
        Me.chkExportStyle = New System.Windows.Forms.CheckBox
        Me.chkExportAttachments = New System.Windows.Forms.CheckBox
        Me.grpBookmark = New System.Windows.Forms.GroupBox
        Me.lblExistingBookmarks = New System.Windows.Forms.Label
        Me.lblBookmarkName = New System.Windows.Forms.Label
        Me.rbtnAddToEnd = New System.Windows.Forms.RadioButton
        Me.rbtnReplaceBookmark = New System.Windows.Forms.RadioButton
        Me.rbtnAfterBookmark = New System.Windows.Forms.RadioButton
        Me.rbtnBeforeBookmark = New System.Windows.Forms.RadioButton
        Me.cmbExistingBookmarks = New System.Windows.Forms.ComboBox
        Me.txtBookmarkName = New System.Windows.Forms.TextBox
        Me.grpTarget = New System.Windows.Forms.GroupBox
        Me.lblPath = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.rbtnExistingDoc = New System.Windows.Forms.RadioButton
        Me.rbtnNewDoc = New System.Windows.Forms.RadioButton
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.grpExportWhat = New System.Windows.Forms.GroupBox
        Me.grpExportFormat = New System.Windows.Forms.GroupBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpOptions.SuspendLayout()
        Me.grpBookmark.SuspendLayout()
        Me.grpTarget.SuspendLayout()
        Me.grpExportWhat.SuspendLayout()
        Me.grpExportFormat.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbtnWord
        '
        Me.rbtnWord.AutoSize = True
        Me.rbtnWord.Location = New System.Drawing.Point(24, 47)
        Me.rbtnWord.Name = "rbtnWord"
        Me.rbtnWord.Size = New System.Drawing.Size(99, 18)
        Me.rbtnWord.TabIndex = 1
        Me.rbtnWord.TabStop = True
        Me.rbtnWord.Text = "Microsoft Word"
        Me.rbtnWord.UseVisualStyleBackColor = True
        '
        'rbtnHtml
        '
        Me.rbtnHtml.AutoSize = True
        Me.rbtnHtml.Location = New System.Drawing.Point(24, 23)
        Me.rbtnHtml.Name = "rbtnHtml"
        Me.rbtnHtml.Size = New System.Drawing.Size(52, 18)
        Me.rbtnHtml.TabIndex = 0
        Me.rbtnHtml.TabStop = True
        Me.rbtnHtml.Text = "HTML"
        Me.rbtnHtml.UseVisualStyleBackColor = True
        '
        'rbtnCompeleteStruct
        '
        Me.rbtnCompeleteStruct.AutoSize = True
        Me.rbtnCompeleteStruct.Location = New System.Drawing.Point(21, 23)
        Me.rbtnCompeleteStruct.Name = "rbtnCompeleteStruct"
        Me.rbtnCompeleteStruct.Size = New System.Drawing.Size(126, 18)
        Me.rbtnCompeleteStruct.TabIndex = 0
        Me.rbtnCompeleteStruct.TabStop = True
        Me.rbtnCompeleteStruct.Text = "Compelete Document"
        Me.rbtnCompeleteStruct.UseVisualStyleBackColor = True
        '
        'rbtnSelectedNodes
        '
        Me.rbtnSelectedNodes.AutoSize = True
        Me.rbtnSelectedNodes.Location = New System.Drawing.Point(21, 48)
        Me.rbtnSelectedNodes.Name = "rbtnSelectedNodes"
        Me.rbtnSelectedNodes.Size = New System.Drawing.Size(101, 18)
        Me.rbtnSelectedNodes.TabIndex = 1
        Me.rbtnSelectedNodes.TabStop = True
        Me.rbtnSelectedNodes.Text = "Selected Nodes"
        Me.rbtnSelectedNodes.UseVisualStyleBackColor = True
        '
        'grpOptions
        '
        Me.grpOptions.Controls.Add(Me.chkExportText)
        Me.grpOptions.Controls.Add(Me.lblHeadingLevel)
        Me.grpOptions.Controls.Add(Me.cmbHeadingLevel)
        Me.grpOptions.Controls.Add(Me.chkOpenAfterExport)
        Me.grpOptions.Controls.Add(Me.chkExportStyle)
        Me.grpOptions.Controls.Add(Me.chkExportAttachments)
        Me.grpOptions.Location = New System.Drawing.Point(16, 361)
        Me.grpOptions.Name = "grpOptions"
        Me.grpOptions.Size = New System.Drawing.Size(415, 100)
        Me.grpOptions.TabIndex = 4
        Me.grpOptions.TabStop = False
        Me.grpOptions.Text = "Options"
        '
        'chkExportText
        '
        Me.chkExportText.AutoSize = True
        Me.chkExportText.Location = New System.Drawing.Point(15, 51)
        Me.chkExportText.Name = "chkExportText"
        Me.chkExportText.Size = New System.Drawing.Size(156, 18)
        Me.chkExportText.TabIndex = 7
        Me.chkExportText.Text = "Anmerkungstext ausgeben"
        Me.chkExportText.UseVisualStyleBackColor = True
        '
        'lblHeadingLevel
        '
        Me.lblHeadingLevel.AutoSize = True
        Me.lblHeadingLevel.Location = New System.Drawing.Point(12, 26)
        Me.lblHeadingLevel.Name = "lblHeadingLevel"
        Me.lblHeadingLevel.Size = New System.Drawing.Size(133, 14)
        Me.lblHeadingLevel.TabIndex = 6
        Me.lblHeadingLevel.Text = "Start-Überschriftenebene:"
        '
        'cmbHeadingLevel
        '
        Me.cmbHeadingLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHeadingLevel.FormattingEnabled = True
        Me.cmbHeadingLevel.Location = New System.Drawing.Point(151, 23)
        Me.cmbHeadingLevel.Name = "cmbHeadingLevel"
        Me.cmbHeadingLevel.Size = New System.Drawing.Size(38, 22)
        Me.cmbHeadingLevel.TabIndex = 5
        '
        'chkOpenAfterExport
        '
        Me.chkOpenAfterExport.AutoSize = True
        Me.chkOpenAfterExport.Location = New System.Drawing.Point(15, 76)
        Me.chkOpenAfterExport.Name = "chkOpenAfterExport"
        Me.chkOpenAfterExport.Size = New System.Drawing.Size(162, 18)
        Me.chkOpenAfterExport.TabIndex = 2
        Me.chkOpenAfterExport.Text = "Open document after export"
        Me.chkOpenAfterExport.UseVisualStyleBackColor = True
        '
        'chkExportStyle
        '
        Me.chkExportStyle.AutoSize = True
        Me.chkExportStyle.Location = New System.Drawing.Point(230, 76)
        Me.chkExportStyle.Name = "chkExportStyle"
        Me.chkExportStyle.Size = New System.Drawing.Size(130, 18)
        Me.chkExportStyle.TabIndex = 1
        Me.chkExportStyle.Text = "Export structure style"
        Me.chkExportStyle.UseVisualStyleBackColor = True
        '
        'chkExportAttachments
        '
        Me.chkExportAttachments.AutoSize = True
        Me.chkExportAttachments.Location = New System.Drawing.Point(230, 51)
        Me.chkExportAttachments.Name = "chkExportAttachments"
        Me.chkExportAttachments.Size = New System.Drawing.Size(121, 18)
        Me.chkExportAttachments.TabIndex = 0
        Me.chkExportAttachments.Text = "Export Attachments"
        Me.chkExportAttachments.UseVisualStyleBackColor = True
        '
        'grpBookmark
        '
        Me.grpBookmark.Controls.Add(Me.lblExistingBookmarks)
        Me.grpBookmark.Controls.Add(Me.lblBookmarkName)
        Me.grpBookmark.Controls.Add(Me.rbtnAddToEnd)
        Me.grpBookmark.Controls.Add(Me.rbtnReplaceBookmark)
        Me.grpBookmark.Controls.Add(Me.rbtnAfterBookmark)
        Me.grpBookmark.Controls.Add(Me.rbtnBeforeBookmark)
        Me.grpBookmark.Controls.Add(Me.cmbExistingBookmarks)
        Me.grpBookmark.Controls.Add(Me.txtBookmarkName)
        Me.grpBookmark.Location = New System.Drawing.Point(16, 223)
        Me.grpBookmark.Name = "grpBookmark"
        Me.grpBookmark.Size = New System.Drawing.Size(415, 131)
        Me.grpBookmark.TabIndex = 3
        Me.grpBookmark.TabStop = False
        Me.grpBookmark.Text = "Bookmark"
        '
        'lblExistingBookmarks
        '
        Me.lblExistingBookmarks.AutoSize = True
        Me.lblExistingBookmarks.Location = New System.Drawing.Point(12, 48)
        Me.lblExistingBookmarks.Name = "lblExistingBookmarks"
        Me.lblExistingBookmarks.Size = New System.Drawing.Size(100, 14)
        Me.lblExistingBookmarks.TabIndex = 2
        Me.lblExistingBookmarks.Text = "Existing Bookmarks"
        '
        'lblBookmarkName
        '
        Me.lblBookmarkName.AutoSize = True
        Me.lblBookmarkName.Location = New System.Drawing.Point(12, 20)
        Me.lblBookmarkName.Name = "lblBookmarkName"
        Me.lblBookmarkName.Size = New System.Drawing.Size(84, 14)
        Me.lblBookmarkName.TabIndex = 0
        Me.lblBookmarkName.Text = "Bookmark Name"
        '
        'rbtnAddToEnd
        '
        Me.rbtnAddToEnd.AutoSize = True
        Me.rbtnAddToEnd.Location = New System.Drawing.Point(230, 104)
        Me.rbtnAddToEnd.Name = "rbtnAddToEnd"
        Me.rbtnAddToEnd.Size = New System.Drawing.Size(141, 18)
        Me.rbtnAddToEnd.TabIndex = 7
        Me.rbtnAddToEnd.TabStop = True
        Me.rbtnAddToEnd.Text = "Add to end of document"
        Me.rbtnAddToEnd.UseVisualStyleBackColor = True
        '
        'rbtnReplaceBookmark
        '
        Me.rbtnReplaceBookmark.AutoSize = True
        Me.rbtnReplaceBookmark.Location = New System.Drawing.Point(230, 80)
        Me.rbtnReplaceBookmark.Name = "rbtnReplaceBookmark"
        Me.rbtnReplaceBookmark.Size = New System.Drawing.Size(133, 18)
        Me.rbtnReplaceBookmark.TabIndex = 5
        Me.rbtnReplaceBookmark.TabStop = True
        Me.rbtnReplaceBookmark.Text = "Replace this bookmark"
        Me.rbtnReplaceBookmark.UseVisualStyleBackColor = True
        '
        'rbtnAfterBookmark
        '
        Me.rbtnAfterBookmark.AutoSize = True
        Me.rbtnAfterBookmark.Location = New System.Drawing.Point(24, 104)
        Me.rbtnAfterBookmark.Name = "rbtnAfterBookmark"
        Me.rbtnAfterBookmark.Size = New System.Drawing.Size(147, 18)
        Me.rbtnAfterBookmark.TabIndex = 6
        Me.rbtnAfterBookmark.TabStop = True
        Me.rbtnAfterBookmark.Text = "Insert after this bookmark"
        Me.rbtnAfterBookmark.UseVisualStyleBackColor = True
        '
        'rbtnBeforeBookmark
        '
        Me.rbtnBeforeBookmark.AutoSize = True
        Me.rbtnBeforeBookmark.Location = New System.Drawing.Point(23, 80)
        Me.rbtnBeforeBookmark.Name = "rbtnBeforeBookmark"
        Me.rbtnBeforeBookmark.Size = New System.Drawing.Size(156, 18)
        Me.rbtnBeforeBookmark.TabIndex = 4
        Me.rbtnBeforeBookmark.TabStop = True
        Me.rbtnBeforeBookmark.Text = "Insert before this bookmark"
        Me.rbtnBeforeBookmark.UseVisualStyleBackColor = True
        '
        'cmbExistingBookmarks
        '
        Me.cmbExistingBookmarks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExistingBookmarks.FormattingEnabled = True
        Me.cmbExistingBookmarks.Location = New System.Drawing.Point(141, 45)
        Me.cmbExistingBookmarks.Name = "cmbExistingBookmarks"
        Me.cmbExistingBookmarks.Size = New System.Drawing.Size(202, 22)
        Me.cmbExistingBookmarks.TabIndex = 3
        '
        'txtBookmarkName
        '
        Me.txtBookmarkName.Location = New System.Drawing.Point(141, 17)
        Me.txtBookmarkName.Name = "txtBookmarkName"
        Me.txtBookmarkName.Size = New System.Drawing.Size(202, 20)
        Me.txtBookmarkName.TabIndex = 1
        '
        'grpTarget
        '
        Me.grpTarget.Controls.Add(Me.lblPath)
        Me.grpTarget.Controls.Add(Me.btnBrowse)
        Me.grpTarget.Controls.Add(Me.txtPath)
        Me.grpTarget.Controls.Add(Me.rbtnExistingDoc)
        Me.grpTarget.Controls.Add(Me.rbtnNewDoc)
        Me.grpTarget.Location = New System.Drawing.Point(16, 98)
        Me.grpTarget.Name = "grpTarget"
        Me.grpTarget.Size = New System.Drawing.Size(415, 118)
        Me.grpTarget.TabIndex = 2
        Me.grpTarget.TabStop = False
        Me.grpTarget.Text = "Target"
        '
        'lblPath
        '
        Me.lblPath.AutoSize = True
        Me.lblPath.Location = New System.Drawing.Point(6, 82)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(28, 14)
        Me.lblPath.TabIndex = 2
        Me.lblPath.Text = "Path"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(309, 75)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(88, 25)
        Me.btnBrowse.TabIndex = 4
        Me.btnBrowse.Text = "Browse ..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtPath
        '
        Me.txtPath.BackColor = System.Drawing.Color.White
        Me.txtPath.Location = New System.Drawing.Point(57, 79)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(236, 20)
        Me.txtPath.TabIndex = 3
        '
        'rbtnExistingDoc
        '
        Me.rbtnExistingDoc.AutoSize = True
        Me.rbtnExistingDoc.Location = New System.Drawing.Point(23, 54)
        Me.rbtnExistingDoc.Name = "rbtnExistingDoc"
        Me.rbtnExistingDoc.Size = New System.Drawing.Size(113, 18)
        Me.rbtnExistingDoc.TabIndex = 1
        Me.rbtnExistingDoc.TabStop = True
        Me.rbtnExistingDoc.Text = "Existing Document"
        Me.rbtnExistingDoc.UseVisualStyleBackColor = True
        '
        'rbtnNewDoc
        '
        Me.rbtnNewDoc.AutoSize = True
        Me.rbtnNewDoc.Location = New System.Drawing.Point(23, 29)
        Me.rbtnNewDoc.Name = "rbtnNewDoc"
        Me.rbtnNewDoc.Size = New System.Drawing.Size(99, 18)
        Me.rbtnNewDoc.TabIndex = 0
        Me.rbtnNewDoc.TabStop = True
        Me.rbtnNewDoc.Text = "New Document"
        Me.rbtnNewDoc.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(341, 475)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(237, 475)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 24)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'grpExportWhat
        '
        Me.grpExportWhat.Controls.Add(Me.rbtnSelectedNodes)
        Me.grpExportWhat.Controls.Add(Me.rbtnCompeleteStruct)
        Me.grpExportWhat.Location = New System.Drawing.Point(237, 13)
        Me.grpExportWhat.Name = "grpExportWhat"
        Me.grpExportWhat.Size = New System.Drawing.Size(194, 79)
        Me.grpExportWhat.TabIndex = 1
        Me.grpExportWhat.TabStop = False
        Me.grpExportWhat.Text = "Export What"
        '
        'grpExportFormat
        '
        Me.grpExportFormat.Controls.Add(Me.rbtnHtml)
        Me.grpExportFormat.Controls.Add(Me.rbtnWord)
        Me.grpExportFormat.Location = New System.Drawing.Point(16, 13)
        Me.grpExportFormat.Name = "grpExportFormat"
        Me.grpExportFormat.Size = New System.Drawing.Size(215, 79)
        Me.grpExportFormat.TabIndex = 0
        Me.grpExportFormat.TabStop = False
        Me.grpExportFormat.Text = "Export Format"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 0
        Me.ToolTip1.AutoPopDelay = 32767
        Me.ToolTip1.InitialDelay = 0
        Me.ToolTip1.ReshowDelay = 3000
        '
        'frmExport
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(448, 513)
        Me.Controls.Add(Me.grpExportWhat)
        Me.Controls.Add(Me.grpExportFormat)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpBookmark)
        Me.Controls.Add(Me.grpTarget)
        Me.Controls.Add(Me.grpOptions)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExport"
        Me.ShowInTaskbar = False
        Me.Text = "Export Structure"
        Me.grpOptions.ResumeLayout(False)
        Me.grpOptions.PerformLayout()
        Me.grpBookmark.ResumeLayout(False)
        Me.grpBookmark.PerformLayout()
        Me.grpTarget.ResumeLayout(False)
        Me.grpTarget.PerformLayout()
        Me.grpExportWhat.ResumeLayout(False)
        Me.grpExportWhat.PerformLayout()
        Me.grpExportFormat.ResumeLayout(False)
        Me.grpExportFormat.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbtnWord As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnHtml As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCompeleteStruct As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSelectedNodes As System.Windows.Forms.RadioButton
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents grpBookmark As System.Windows.Forms.GroupBox
    Friend WithEvents grpTarget As System.Windows.Forms.GroupBox
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents rbtnExistingDoc As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnNewDoc As System.Windows.Forms.RadioButton
    Friend WithEvents chkOpenAfterExport As System.Windows.Forms.CheckBox
    Friend WithEvents chkExportStyle As System.Windows.Forms.CheckBox
    Friend WithEvents chkExportAttachments As System.Windows.Forms.CheckBox
    Friend WithEvents lblExistingBookmarks As System.Windows.Forms.Label
    Friend WithEvents lblBookmarkName As System.Windows.Forms.Label
    Friend WithEvents rbtnAddToEnd As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnReplaceBookmark As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAfterBookmark As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnBeforeBookmark As System.Windows.Forms.RadioButton
    Friend WithEvents cmbExistingBookmarks As System.Windows.Forms.ComboBox
    Friend WithEvents txtBookmarkName As System.Windows.Forms.TextBox
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpExportWhat As System.Windows.Forms.GroupBox
    Friend WithEvents grpExportFormat As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmbHeadingLevel As System.Windows.Forms.ComboBox
    Friend WithEvents lblHeadingLevel As System.Windows.Forms.Label
    Friend WithEvents chkExportText As System.Windows.Forms.CheckBox
End Class
End Namespace
