<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SqlServerManagerForm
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
    'Das Bearbeiten kann im Windows Form-Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.boxDBManagement = New System.Windows.Forms.GroupBox()
        Me.lblFileVersion = New System.Windows.Forms.Label()
        Me.lblProductName = New System.Windows.Forms.Label()
        Me.lbAccessInfo = New System.Windows.Forms.Label()
        Me.btnReadAccess = New System.Windows.Forms.Button()
        Me.txtReadAccess = New System.Windows.Forms.TextBox()
        Me.lbReadAccess = New System.Windows.Forms.Label()
        Me.btnWriteAccess = New System.Windows.Forms.Button()
        Me.lbWriteAccess = New System.Windows.Forms.Label()
        Me.txtWriteAccess = New System.Windows.Forms.TextBox()
        Me.lbDeleteDB = New System.Windows.Forms.Label()
        Me.lbCreateNewDB = New System.Windows.Forms.Label()
        Me.btnCreateNewDB = New System.Windows.Forms.Button()
        Me.btnDeleteDB = New System.Windows.Forms.Button()
        Me.btnAdminLogin = New System.Windows.Forms.Button()
        Me.txtRootFolder = New System.Windows.Forms.TextBox()
        Me.lbRootFolder = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lbServer = New System.Windows.Forms.Label()
        Me.btnRootFolderBrowse = New System.Windows.Forms.Button()
        Me.btnHomeServer = New System.Windows.Forms.Button()
        Me.ToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.lbSchemaExistingDescr = New System.Windows.Forms.Label()
        Me.lbSchemaLatestDescr = New System.Windows.Forms.Label()
        Me.cmdSchemaUpgrade = New System.Windows.Forms.Button()
        Me.lbSchemaLatest = New System.Windows.Forms.Label()
        Me.lbSchemaExisting = New System.Windows.Forms.Label()
        Me.boxDBManagement.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(390, 440)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(294, 440)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'boxDBManagement
        '
        Me.boxDBManagement.Controls.Add(Me.lblFileVersion)
        Me.boxDBManagement.Controls.Add(Me.lblProductName)
        Me.boxDBManagement.Controls.Add(Me.lbAccessInfo)
        Me.boxDBManagement.Controls.Add(Me.btnReadAccess)
        Me.boxDBManagement.Controls.Add(Me.txtReadAccess)
        Me.boxDBManagement.Controls.Add(Me.lbReadAccess)
        Me.boxDBManagement.Controls.Add(Me.btnWriteAccess)
        Me.boxDBManagement.Controls.Add(Me.lbWriteAccess)
        Me.boxDBManagement.Controls.Add(Me.txtWriteAccess)
        Me.boxDBManagement.Controls.Add(Me.lbDeleteDB)
        Me.boxDBManagement.Controls.Add(Me.lbCreateNewDB)
        Me.boxDBManagement.Controls.Add(Me.btnCreateNewDB)
        Me.boxDBManagement.Controls.Add(Me.btnDeleteDB)
        Me.boxDBManagement.Location = New System.Drawing.Point(12, 164)
        Me.boxDBManagement.Name = "boxDBManagement"
        Me.boxDBManagement.Size = New System.Drawing.Size(468, 259)
        Me.boxDBManagement.TabIndex = 23
        Me.boxDBManagement.TabStop = False
        Me.boxDBManagement.Text = "Database management "
        '
        'lblFileVersion
        '
        Me.lblFileVersion.AutoSize = True
        Me.lblFileVersion.Location = New System.Drawing.Point(15, 36)
        Me.lblFileVersion.Name = "lblFileVersion"
        Me.lblFileVersion.Size = New System.Drawing.Size(61, 14)
        Me.lblFileVersion.TabIndex = 18
        Me.lblFileVersion.Text = "FileVersion"
        '
        'lblProductName
        '
        Me.lblProductName.AutoSize = True
        Me.lblProductName.Location = New System.Drawing.Point(15, 18)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(71, 14)
        Me.lblProductName.TabIndex = 17
        Me.lblProductName.Text = "ProductName"
        '
        'lbAccessInfo
        '
        Me.lbAccessInfo.AutoSize = True
        Me.lbAccessInfo.Location = New System.Drawing.Point(50, 154)
        Me.lbAccessInfo.Name = "lbAccessInfo"
        Me.lbAccessInfo.Size = New System.Drawing.Size(303, 14)
        Me.lbAccessInfo.TabIndex = 16
        Me.lbAccessInfo.Text = "Windows user groups that can access the current database:"
        '
        'btnReadAccess
        '
        Me.btnReadAccess.Location = New System.Drawing.Point(309, 214)
        Me.btnReadAccess.Name = "btnReadAccess"
        Me.btnReadAccess.Size = New System.Drawing.Size(90, 24)
        Me.btnReadAccess.TabIndex = 15
        Me.btnReadAccess.Text = "&Specify"
        Me.btnReadAccess.UseVisualStyleBackColor = True
        '
        'txtReadAccess
        '
        Me.txtReadAccess.BackColor = System.Drawing.SystemColors.Window
        Me.txtReadAccess.Location = New System.Drawing.Point(148, 214)
        Me.txtReadAccess.Name = "txtReadAccess"
        Me.txtReadAccess.ReadOnly = True
        Me.txtReadAccess.Size = New System.Drawing.Size(150, 20)
        Me.txtReadAccess.TabIndex = 14
        '
        'lbReadAccess
        '
        Me.lbReadAccess.AutoSize = True
        Me.lbReadAccess.Location = New System.Drawing.Point(50, 217)
        Me.lbReadAccess.Name = "lbReadAccess"
        Me.lbReadAccess.Size = New System.Drawing.Size(73, 14)
        Me.lbReadAccess.TabIndex = 13
        Me.lbReadAccess.Text = "Read Access"
        '
        'btnWriteAccess
        '
        Me.btnWriteAccess.Location = New System.Drawing.Point(309, 183)
        Me.btnWriteAccess.Name = "btnWriteAccess"
        Me.btnWriteAccess.Size = New System.Drawing.Size(90, 24)
        Me.btnWriteAccess.TabIndex = 12
        Me.btnWriteAccess.Text = "&Specify"
        Me.btnWriteAccess.UseVisualStyleBackColor = True
        '
        'lbWriteAccess
        '
        Me.lbWriteAccess.AutoSize = True
        Me.lbWriteAccess.Location = New System.Drawing.Point(50, 186)
        Me.lbWriteAccess.Name = "lbWriteAccess"
        Me.lbWriteAccess.Size = New System.Drawing.Size(73, 14)
        Me.lbWriteAccess.TabIndex = 11
        Me.lbWriteAccess.Text = "Write Access"
        '
        'txtWriteAccess
        '
        Me.txtWriteAccess.BackColor = System.Drawing.SystemColors.Window
        Me.txtWriteAccess.Location = New System.Drawing.Point(148, 183)
        Me.txtWriteAccess.Name = "txtWriteAccess"
        Me.txtWriteAccess.ReadOnly = True
        Me.txtWriteAccess.Size = New System.Drawing.Size(150, 20)
        Me.txtWriteAccess.TabIndex = 10
        '
        'lbDeleteDB
        '
        Me.lbDeleteDB.AutoSize = True
        Me.lbDeleteDB.Location = New System.Drawing.Point(146, 107)
        Me.lbDeleteDB.Name = "lbDeleteDB"
        Me.lbDeleteDB.Size = New System.Drawing.Size(128, 14)
        Me.lbDeleteDB.TabIndex = 9
        Me.lbDeleteDB.Text = "Delete Elvobex Database"
        '
        'lbCreateNewDB
        '
        Me.lbCreateNewDB.AutoSize = True
        Me.lbCreateNewDB.Location = New System.Drawing.Point(146, 78)
        Me.lbCreateNewDB.Name = "lbCreateNewDB"
        Me.lbCreateNewDB.Size = New System.Drawing.Size(130, 14)
        Me.lbCreateNewDB.TabIndex = 8
        Me.lbCreateNewDB.Text = "Create Elvobex Database"
        '
        'btnCreateNewDB
        '
        Me.btnCreateNewDB.Location = New System.Drawing.Point(309, 73)
        Me.btnCreateNewDB.Name = "btnCreateNewDB"
        Me.btnCreateNewDB.Size = New System.Drawing.Size(90, 24)
        Me.btnCreateNewDB.TabIndex = 7
        Me.btnCreateNewDB.Text = "&Create"
        Me.btnCreateNewDB.UseVisualStyleBackColor = True
        '
        'btnDeleteDB
        '
        Me.btnDeleteDB.Location = New System.Drawing.Point(309, 102)
        Me.btnDeleteDB.Name = "btnDeleteDB"
        Me.btnDeleteDB.Size = New System.Drawing.Size(90, 24)
        Me.btnDeleteDB.TabIndex = 8
        Me.btnDeleteDB.Text = "&Delete"
        Me.btnDeleteDB.UseVisualStyleBackColor = True
        '
        'btnAdminLogin
        '
        Me.btnAdminLogin.Location = New System.Drawing.Point(12, 91)
        Me.btnAdminLogin.Name = "btnAdminLogin"
        Me.btnAdminLogin.Size = New System.Drawing.Size(160, 24)
        Me.btnAdminLogin.TabIndex = 6
        Me.btnAdminLogin.Text = "Login as Administrator"
        Me.btnAdminLogin.UseVisualStyleBackColor = True
        '
        'txtRootFolder
        '
        Me.txtRootFolder.BackColor = System.Drawing.SystemColors.Window
        Me.txtRootFolder.Location = New System.Drawing.Point(138, 55)
        Me.txtRootFolder.Name = "txtRootFolder"
        Me.txtRootFolder.Size = New System.Drawing.Size(246, 20)
        Me.txtRootFolder.TabIndex = 4
        '
        'lbRootFolder
        '
        Me.lbRootFolder.AutoSize = True
        Me.lbRootFolder.Location = New System.Drawing.Point(12, 58)
        Me.lbRootFolder.Name = "lbRootFolder"
        Me.lbRootFolder.Size = New System.Drawing.Size(98, 14)
        Me.lbRootFolder.TabIndex = 20
        Me.lbRootFolder.Text = "Project Root Folder"
        '
        'txtServer
        '
        Me.txtServer.BackColor = System.Drawing.SystemColors.Window
        Me.txtServer.Location = New System.Drawing.Point(138, 24)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.ReadOnly = True
        Me.txtServer.Size = New System.Drawing.Size(246, 20)
        Me.txtServer.TabIndex = 2
        '
        'lbServer
        '
        Me.lbServer.AutoSize = True
        Me.lbServer.Location = New System.Drawing.Point(12, 27)
        Me.lbServer.Name = "lbServer"
        Me.lbServer.Size = New System.Drawing.Size(70, 14)
        Me.lbServer.TabIndex = 17
        Me.lbServer.Text = "Home Server"
        '
        'btnRootFolderBrowse
        '
        Me.btnRootFolderBrowse.Location = New System.Drawing.Point(388, 53)
        Me.btnRootFolderBrowse.Name = "btnRootFolderBrowse"
        Me.btnRootFolderBrowse.Size = New System.Drawing.Size(90, 24)
        Me.btnRootFolderBrowse.TabIndex = 5
        Me.btnRootFolderBrowse.Text = "Browse ..."
        Me.btnRootFolderBrowse.UseVisualStyleBackColor = True
        '
        'btnHomeServer
        '
        Me.btnHomeServer.Location = New System.Drawing.Point(388, 23)
        Me.btnHomeServer.Name = "btnHomeServer"
        Me.btnHomeServer.Size = New System.Drawing.Size(90, 24)
        Me.btnHomeServer.TabIndex = 3
        Me.btnHomeServer.Text = "Change ..."
        Me.btnHomeServer.UseVisualStyleBackColor = True
        '
        'ToolTipManager
        '
        Me.ToolTipManager.ContainingControl = Me
        '
        'lbSchemaExistingDescr
        '
        Me.lbSchemaExistingDescr.AutoSize = True
        Me.lbSchemaExistingDescr.Location = New System.Drawing.Point(214, 95)
        Me.lbSchemaExistingDescr.Name = "lbSchemaExistingDescr"
        Me.lbSchemaExistingDescr.Size = New System.Drawing.Size(98, 14)
        Me.lbSchemaExistingDescr.TabIndex = 24
        Me.lbSchemaExistingDescr.Text = "Database Schema:"
        '
        'lbSchemaLatestDescr
        '
        Me.lbSchemaLatestDescr.AutoSize = True
        Me.lbSchemaLatestDescr.Location = New System.Drawing.Point(214, 118)
        Me.lbSchemaLatestDescr.Name = "lbSchemaLatestDescr"
        Me.lbSchemaLatestDescr.Size = New System.Drawing.Size(81, 14)
        Me.lbSchemaLatestDescr.TabIndex = 24
        Me.lbSchemaLatestDescr.Text = "Latest Version:"
        '
        'cmdSchemaUpgrade
        '
        Me.cmdSchemaUpgrade.Location = New System.Drawing.Point(388, 108)
        Me.cmdSchemaUpgrade.Name = "cmdSchemaUpgrade"
        Me.cmdSchemaUpgrade.Size = New System.Drawing.Size(90, 24)
        Me.cmdSchemaUpgrade.TabIndex = 25
        Me.cmdSchemaUpgrade.Text = "&Upgrade"
        Me.cmdSchemaUpgrade.UseVisualStyleBackColor = True
        '
        'lbSchemaLatest
        '
        Me.lbSchemaLatest.AutoSize = True
        Me.lbSchemaLatest.Location = New System.Drawing.Point(318, 118)
        Me.lbSchemaLatest.Name = "lbSchemaLatest"
        Me.lbSchemaLatest.Size = New System.Drawing.Size(64, 14)
        Me.lbSchemaLatest.TabIndex = 27
        Me.lbSchemaLatest.Text = "X.YY.ZZZZ"
        '
        'lbSchemaExisting
        '
        Me.lbSchemaExisting.AutoSize = True
        Me.lbSchemaExisting.Location = New System.Drawing.Point(318, 95)
        Me.lbSchemaExisting.Name = "lbSchemaExisting"
        Me.lbSchemaExisting.Size = New System.Drawing.Size(64, 14)
        Me.lbSchemaExisting.TabIndex = 26
        Me.lbSchemaExisting.Text = "X.YY.ZZZZ"
        '
        'SqlServerManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(490, 476)
        Me.Controls.Add(Me.lbSchemaLatest)
        Me.Controls.Add(Me.lbSchemaExisting)
        Me.Controls.Add(Me.cmdSchemaUpgrade)
        Me.Controls.Add(Me.lbSchemaLatestDescr)
        Me.Controls.Add(Me.lbSchemaExistingDescr)
        Me.Controls.Add(Me.btnHomeServer)
        Me.Controls.Add(Me.btnRootFolderBrowse)
        Me.Controls.Add(Me.boxDBManagement)
        Me.Controls.Add(Me.btnAdminLogin)
        Me.Controls.Add(Me.txtRootFolder)
        Me.Controls.Add(Me.lbRootFolder)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.lbServer)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SqlServerManagerForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SqlServerManagerForm"
        Me.boxDBManagement.ResumeLayout(False)
        Me.boxDBManagement.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents boxDBManagement As System.Windows.Forms.GroupBox
    Friend WithEvents lbDeleteDB As System.Windows.Forms.Label
    Friend WithEvents lbCreateNewDB As System.Windows.Forms.Label
    Friend WithEvents btnCreateNewDB As System.Windows.Forms.Button
    Friend WithEvents btnDeleteDB As System.Windows.Forms.Button
    Friend WithEvents btnAdminLogin As System.Windows.Forms.Button
    Friend WithEvents txtRootFolder As System.Windows.Forms.TextBox
    Friend WithEvents lbRootFolder As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lbServer As System.Windows.Forms.Label
    Friend WithEvents btnRootFolderBrowse As System.Windows.Forms.Button
    Friend WithEvents btnHomeServer As System.Windows.Forms.Button
    Friend WithEvents ToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents txtWriteAccess As System.Windows.Forms.TextBox
    Friend WithEvents btnReadAccess As System.Windows.Forms.Button
    Friend WithEvents txtReadAccess As System.Windows.Forms.TextBox
    Friend WithEvents lbReadAccess As System.Windows.Forms.Label
    Friend WithEvents btnWriteAccess As System.Windows.Forms.Button
    Friend WithEvents lbWriteAccess As System.Windows.Forms.Label
    Friend WithEvents lbAccessInfo As System.Windows.Forms.Label
    Friend WithEvents lbSchemaLatestDescr As System.Windows.Forms.Label
    Friend WithEvents lbSchemaExistingDescr As System.Windows.Forms.Label
    Friend WithEvents cmdSchemaUpgrade As System.Windows.Forms.Button
    Friend WithEvents lbSchemaLatest As System.Windows.Forms.Label
    Friend WithEvents lbSchemaExisting As System.Windows.Forms.Label
    Friend WithEvents lblFileVersion As System.Windows.Forms.Label
    Friend WithEvents lblProductName As System.Windows.Forms.Label
End Class
