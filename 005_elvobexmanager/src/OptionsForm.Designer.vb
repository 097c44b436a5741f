Partial Class OptionsForm
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem36 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem37 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem53 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem54 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem38 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem39 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem40 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem41 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem42 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem43 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem55 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem56 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem57 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem44 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem45 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem46 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim TreeNode6 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode1 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode2 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode3 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode4 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode5 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode9 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode10 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override3 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim TreeNode11 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode7 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim TreeNode8 As Infragistics.Win.UltraWinTree.UltraTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim Override4 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
        Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab10 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab11 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab12 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab13 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab14 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab15 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab16 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab17 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.PathsAndFoldersPage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.PathsAndFoldersGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.MailInboxFolderSelectButton = New Infragistics.Win.Misc.UltraButton
        Me.IconFolderSelectButton = New Infragistics.Win.Misc.UltraButton
        Me.IconFolderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.IconFolderPathLabel = New Infragistics.Win.Misc.UltraLabel
        Me.MailInboxFolderActivate = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ExportFolderKeepDaysValue = New System.Windows.Forms.NumericUpDown
        Me.ExportFolderKeepDaysLabel2 = New Infragistics.Win.Misc.UltraLabel
        Me.ExportFolderKeepDaysLabel1 = New Infragistics.Win.Misc.UltraLabel
        Me.ExportFolderSelectButton = New Infragistics.Win.Misc.UltraButton
        Me.ExportFolderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ExportFolderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.FileInboxFolderSelectButton = New Infragistics.Win.Misc.UltraButton
        Me.FileInboxFolderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.FileInboxFolderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.MailInboxFolderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.MailInboxFolderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.BackupFolderSelectButton = New Infragistics.Win.Misc.UltraButton
        Me.BackupFolderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.BackupFolderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.BackupFolderOptions = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.LanguagePage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.LanguageGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.LanguagesSet = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.LanguageAsSystem = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.StructurePropsPage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.StructurePropsGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.gbNewProjectProperties = New Infragistics.Win.Misc.UltraGroupBox
        Me.chkNewProjectHideList = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.StrucDefSettingsWarningImage = New System.Windows.Forms.PictureBox
        Me.StrucDefSettingsWarningLabel = New Infragistics.Win.Misc.UltraLabel
        Me.UseFileInboxFolder = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.DocsFolderSelectButton = New Infragistics.Win.Misc.UltraButton
        Me.DocsFolderPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.DocsFolderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.DocsFolderOptions = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.BackupCopyByExitLabel = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.WarningsAndQuestionsPage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.MessagesAndRecallsPageGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.MessageRecallsGrid = New System.Windows.Forms.DataGridView
        Me.MessageColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MsgShow_Column = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.EmptyPage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.OtherOptionsPage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.OtherOptionsGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.lbIconSets = New Infragistics.Win.Misc.UltraLabel
        Me.cbIconSet1 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.SearchEngineEdit = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.SearchEngineLabel = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel
        Me.UIMode = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.UILabel = New Infragistics.Win.Misc.UltraLabel
        Me.HtmlEditorPasteMode = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.HtmlEditorPasteModeLabel = New Infragistics.Win.Misc.UltraLabel
        Me.RecallTransferAutoName = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.RecallTransferCompare = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.FilesConflictLabel = New Infragistics.Win.Misc.UltraLabel
        Me.ShowDialogsTooltips = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ShowMenusTooltips = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ToolTipsLabel = New Infragistics.Win.Misc.UltraLabel
        Me.JurisPage = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.JurisGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.JurisPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.PasswordLabel = New Infragistics.Win.Misc.UltraLabel
        Me.LoginTipLabel = New Infragistics.Win.Misc.UltraLabel
        Me.JurisLogin = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.LoginLabel = New Infragistics.Win.Misc.UltraLabel
        Me.UseStandardBrowser = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.SaveJurisPassword = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.IEBrowserTipLabel = New Infragistics.Win.Misc.UltraLabel
        Me.JurisEnabled = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.JurisAccountLabel = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.DBServerGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.CreateNewProjectMode = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.DBAuth = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.DBAuthLabel = New Infragistics.Win.Misc.UltraLabel
        Me.DBServer = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.DBServerLabel = New Infragistics.Win.Misc.UltraLabel
        Me.DBPassword = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.DBPasswordLabel = New Infragistics.Win.Misc.UltraLabel
        Me.DBLogin = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.DBLoginLabel = New Infragistics.Win.Misc.UltraLabel
        Me.CreateNewProjectLabel = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.LinkingGroupBox = New Infragistics.Win.Misc.UltraGroupBox
        Me.SaveLinkSourcePath = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ShowElvobexDesktopButton = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.AutofolderBrowser = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.MoveEmailToElvobexFolder = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.AutoFolderViewer = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.AutofolderLabel = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabStripControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabStripControl
        Me.PropertiesSectionsTree = New Infragistics.Win.UltraWinTree.UltraTree
        Me.PropertiesTabs = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.OkButton = New Infragistics.Win.Misc.UltraButton
        Me.CancelButton = New Infragistics.Win.Misc.UltraButton
        Me.ApplyButton = New Infragistics.Win.Misc.UltraButton
        Me.OptionsToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.InboxControlStyler = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        Me.OptionsForm_Fill_Panel = New System.Windows.Forms.Panel
        Me.UltraTextEditor1 = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel4 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTextEditor2 = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraCheckEditor1 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraCheckEditor2 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel6 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraCheckEditor3 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel7 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTextEditor3 = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraLabel8 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel9 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTextEditor4 = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.UltraLabel10 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraCheckEditor4 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraCheckEditor5 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel11 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraCheckEditor6 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel12 = New Infragistics.Win.Misc.UltraLabel
        Me._OptionsForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._OptionsForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._OptionsForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._OptionsForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.PathsAndFoldersPage.SuspendLayout()
        CType(Me.PathsAndFoldersGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PathsAndFoldersGroupBox.SuspendLayout()
        CType(Me.IconFolderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExportFolderKeepDaysValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExportFolderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileInboxFolderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MailInboxFolderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackupFolderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BackupFolderOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LanguagePage.SuspendLayout()
        CType(Me.LanguageGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LanguageGroupBox.SuspendLayout()
        CType(Me.LanguagesSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StructurePropsPage.SuspendLayout()
        CType(Me.StructurePropsGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StructurePropsGroupBox.SuspendLayout()
        CType(Me.gbNewProjectProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbNewProjectProperties.SuspendLayout()
        CType(Me.StrucDefSettingsWarningImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocsFolderPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocsFolderOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WarningsAndQuestionsPage.SuspendLayout()
        CType(Me.MessagesAndRecallsPageGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MessagesAndRecallsPageGroupBox.SuspendLayout()
        CType(Me.MessageRecallsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OtherOptionsPage.SuspendLayout()
        CType(Me.OtherOptionsGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OtherOptionsGroupBox.SuspendLayout()
        CType(Me.SearchEngineEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UIMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HtmlEditorPasteMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.JurisPage.SuspendLayout()
        CType(Me.JurisGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.JurisGroupBox.SuspendLayout()
        CType(Me.JurisPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JurisLogin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.DBServerGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DBServerGroupBox.SuspendLayout()
        CType(Me.CreateNewProjectMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBAuth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBLogin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        CType(Me.LinkingGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LinkingGroupBox.SuspendLayout()
        CType(Me.UltraTabStripControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropertiesSectionsTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PropertiesTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PropertiesTabs.SuspendLayout()
        CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsForm_Fill_Panel.SuspendLayout()
        CType(Me.UltraTextEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTextEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTextEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTextEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PathsAndFoldersPage
        '
        Me.PathsAndFoldersPage.Controls.Add(Me.PathsAndFoldersGroupBox)
        Me.PathsAndFoldersPage.Location = New System.Drawing.Point(0, 0)
        Me.PathsAndFoldersPage.Name = "PathsAndFoldersPage"
        Me.PathsAndFoldersPage.Size = New System.Drawing.Size(492, 407)
        '
        'PathsAndFoldersGroupBox
        '
        Appearance34.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.PathsAndFoldersGroupBox.Appearance = Appearance34
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.MailInboxFolderSelectButton)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.IconFolderSelectButton)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.IconFolderPath)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.IconFolderPathLabel)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.MailInboxFolderActivate)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.ExportFolderKeepDaysValue)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.ExportFolderKeepDaysLabel2)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.ExportFolderKeepDaysLabel1)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.ExportFolderSelectButton)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.ExportFolderPath)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.ExportFolderLabel)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.FileInboxFolderSelectButton)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.FileInboxFolderPath)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.FileInboxFolderLabel)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.MailInboxFolderPath)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.MailInboxFolderLabel)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.BackupFolderSelectButton)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.BackupFolderPath)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.BackupFolderLabel)
        Me.PathsAndFoldersGroupBox.Controls.Add(Me.BackupFolderOptions)
        Me.PathsAndFoldersGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.PathsAndFoldersGroupBox.Name = "PathsAndFoldersGroupBox"
        Me.PathsAndFoldersGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.PathsAndFoldersGroupBox.TabIndex = 1
        Me.PathsAndFoldersGroupBox.Text = " Ordner und Pfade"
        '
        'MailInboxFolderSelectButton
        '
        Me.MailInboxFolderSelectButton.Location = New System.Drawing.Point(324, 182)
        Me.MailInboxFolderSelectButton.Name = "MailInboxFolderSelectButton"
        Me.MailInboxFolderSelectButton.Size = New System.Drawing.Size(111, 25)
        Me.MailInboxFolderSelectButton.TabIndex = 7
        Me.MailInboxFolderSelectButton.Text = "Auswählen..."
        '
        'IconFolderSelectButton
        '
        Me.IconFolderSelectButton.Location = New System.Drawing.Point(324, 289)
        Me.IconFolderSelectButton.Name = "IconFolderSelectButton"
        Me.IconFolderSelectButton.Size = New System.Drawing.Size(111, 25)
        Me.IconFolderSelectButton.TabIndex = 12
        Me.IconFolderSelectButton.Text = "Auswählen..."
        '
        'IconFolderPath
        '
        Me.IconFolderPath.Location = New System.Drawing.Point(43, 289)
        Me.IconFolderPath.Name = "IconFolderPath"
        Me.IconFolderPath.ReadOnly = True
        Me.IconFolderPath.Size = New System.Drawing.Size(265, 21)
        Me.IconFolderPath.TabIndex = 11
        '
        'IconFolderPathLabel
        '
        Me.IconFolderPathLabel.Location = New System.Drawing.Point(22, 271)
        Me.IconFolderPathLabel.Name = "IconFolderPathLabel"
        Me.IconFolderPathLabel.Size = New System.Drawing.Size(286, 17)
        Me.IconFolderPathLabel.TabIndex = 21
        Me.IconFolderPathLabel.Text = "Icon-Ordner für Strukturpunkt-Typen:"
        '
        'MailInboxFolderActivate
        '
        Me.MailInboxFolderActivate.Location = New System.Drawing.Point(43, 160)
        Me.MailInboxFolderActivate.Name = "MailInboxFolderActivate"
        Me.MailInboxFolderActivate.Size = New System.Drawing.Size(392, 22)
        Me.MailInboxFolderActivate.TabIndex = 5
        Me.MailInboxFolderActivate.Text = "Posteingang aus E-Mail-Programm anzeigen (Plugin erforderlich)"
        '
        'ExportFolderKeepDaysValue
        '
        Me.ExportFolderKeepDaysValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ExportFolderKeepDaysValue.Location = New System.Drawing.Point(169, 347)
        Me.ExportFolderKeepDaysValue.Maximum = New Decimal(New Integer() {364, 0, 0, 0})
        Me.ExportFolderKeepDaysValue.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ExportFolderKeepDaysValue.Name = "ExportFolderKeepDaysValue"
        Me.ExportFolderKeepDaysValue.Size = New System.Drawing.Size(38, 16)
        Me.InboxControlStyler.SetStyleSettings(Me.ExportFolderKeepDaysValue, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.Default))
        Me.ExportFolderKeepDaysValue.TabIndex = 13
        Me.ExportFolderKeepDaysValue.Value = New Decimal(New Integer() {13, 0, 0, 0})
        '
        'ExportFolderKeepDaysLabel2
        '
        Me.ExportFolderKeepDaysLabel2.AutoSize = True
        Me.ExportFolderKeepDaysLabel2.Location = New System.Drawing.Point(210, 347)
        Me.ExportFolderKeepDaysLabel2.Name = "ExportFolderKeepDaysLabel2"
        Me.ExportFolderKeepDaysLabel2.Size = New System.Drawing.Size(30, 14)
        Me.ExportFolderKeepDaysLabel2.TabIndex = 18
        Me.ExportFolderKeepDaysLabel2.Text = "Tage"
        '
        'ExportFolderKeepDaysLabel1
        '
        Me.ExportFolderKeepDaysLabel1.AutoSize = True
        Me.ExportFolderKeepDaysLabel1.Location = New System.Drawing.Point(43, 347)
        Me.ExportFolderKeepDaysLabel1.Name = "ExportFolderKeepDaysLabel1"
        Me.ExportFolderKeepDaysLabel1.Size = New System.Drawing.Size(126, 14)
        Me.ExportFolderKeepDaysLabel1.TabIndex = 16
        Me.ExportFolderKeepDaysLabel1.Text = "Löschen, wenn älter als:"
        '
        'ExportFolderSelectButton
        '
        Me.ExportFolderSelectButton.Location = New System.Drawing.Point(324, 371)
        Me.ExportFolderSelectButton.Name = "ExportFolderSelectButton"
        Me.ExportFolderSelectButton.Size = New System.Drawing.Size(111, 25)
        Me.ExportFolderSelectButton.TabIndex = 15
        Me.ExportFolderSelectButton.Text = "Auswählen..."
        '
        'ExportFolderPath
        '
        Me.ExportFolderPath.Location = New System.Drawing.Point(43, 371)
        Me.ExportFolderPath.Name = "ExportFolderPath"
        Me.ExportFolderPath.ReadOnly = True
        Me.ExportFolderPath.Size = New System.Drawing.Size(265, 21)
        Me.ExportFolderPath.TabIndex = 14
        '
        'ExportFolderLabel
        '
        Me.ExportFolderLabel.Location = New System.Drawing.Point(22, 325)
        Me.ExportFolderLabel.Name = "ExportFolderLabel"
        Me.ExportFolderLabel.Size = New System.Drawing.Size(286, 17)
        Me.ExportFolderLabel.TabIndex = 12
        Me.ExportFolderLabel.Text = "Export-Ordner:"
        '
        'FileInboxFolderSelectButton
        '
        Me.FileInboxFolderSelectButton.Location = New System.Drawing.Point(324, 238)
        Me.FileInboxFolderSelectButton.Name = "FileInboxFolderSelectButton"
        Me.FileInboxFolderSelectButton.Size = New System.Drawing.Size(111, 25)
        Me.FileInboxFolderSelectButton.TabIndex = 10
        Me.FileInboxFolderSelectButton.Text = "Auswählen..."
        '
        'FileInboxFolderPath
        '
        Me.FileInboxFolderPath.Location = New System.Drawing.Point(43, 238)
        Me.FileInboxFolderPath.Name = "FileInboxFolderPath"
        Me.FileInboxFolderPath.ReadOnly = True
        Me.FileInboxFolderPath.Size = New System.Drawing.Size(265, 21)
        Me.FileInboxFolderPath.TabIndex = 9
        '
        'FileInboxFolderLabel
        '
        Me.FileInboxFolderLabel.Location = New System.Drawing.Point(22, 220)
        Me.FileInboxFolderLabel.Name = "FileInboxFolderLabel"
        Me.FileInboxFolderLabel.Size = New System.Drawing.Size(286, 17)
        Me.FileInboxFolderLabel.TabIndex = 8
        Me.FileInboxFolderLabel.Text = "Projektübergreifender Datei-Eingangsordner (optional):"
        '
        'MailInboxFolderPath
        '
        Me.MailInboxFolderPath.Location = New System.Drawing.Point(43, 182)
        Me.MailInboxFolderPath.Name = "MailInboxFolderPath"
        Me.MailInboxFolderPath.ReadOnly = True
        Me.MailInboxFolderPath.Size = New System.Drawing.Size(265, 21)
        Me.MailInboxFolderPath.TabIndex = 6
        '
        'MailInboxFolderLabel
        '
        Me.MailInboxFolderLabel.Location = New System.Drawing.Point(22, 138)
        Me.MailInboxFolderLabel.Name = "MailInboxFolderLabel"
        Me.MailInboxFolderLabel.Size = New System.Drawing.Size(286, 17)
        Me.MailInboxFolderLabel.TabIndex = 5
        Me.MailInboxFolderLabel.Text = "Post-Eingangsordner:"
        '
        'BackupFolderSelectButton
        '
        Me.BackupFolderSelectButton.Location = New System.Drawing.Point(324, 102)
        Me.BackupFolderSelectButton.Name = "BackupFolderSelectButton"
        Me.BackupFolderSelectButton.Size = New System.Drawing.Size(111, 25)
        Me.BackupFolderSelectButton.TabIndex = 4
        Me.BackupFolderSelectButton.Text = "Auswählen..."
        '
        'BackupFolderPath
        '
        Me.BackupFolderPath.Location = New System.Drawing.Point(43, 102)
        Me.BackupFolderPath.Name = "BackupFolderPath"
        Me.BackupFolderPath.ReadOnly = True
        Me.BackupFolderPath.Size = New System.Drawing.Size(265, 21)
        Me.BackupFolderPath.TabIndex = 3
        '
        'BackupFolderLabel
        '
        Me.BackupFolderLabel.Location = New System.Drawing.Point(22, 30)
        Me.BackupFolderLabel.Name = "BackupFolderLabel"
        Me.BackupFolderLabel.Size = New System.Drawing.Size(286, 17)
        Me.BackupFolderLabel.TabIndex = 2
        Me.BackupFolderLabel.Text = "Ordner für Sicherheitskopien:"
        '
        'BackupFolderOptions
        '
        Appearance32.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.BackupFolderOptions.Appearance = Appearance32
        Me.BackupFolderOptions.BackColor = System.Drawing.Color.Transparent
        Me.BackupFolderOptions.BackColorInternal = System.Drawing.Color.Transparent
        Me.BackupFolderOptions.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem36.DataValue = "Default Item"
        ValueListItem36.DisplayText = "Lokaler TEMP-Ordner"
        ValueListItem37.DataValue = "ValueListItem1"
        ValueListItem37.DisplayText = "Angeben:"
        Me.BackupFolderOptions.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem36, ValueListItem37})
        Me.BackupFolderOptions.ItemSpacingVertical = 5
        Me.BackupFolderOptions.Location = New System.Drawing.Point(43, 54)
        Me.BackupFolderOptions.Name = "BackupFolderOptions"
        Me.BackupFolderOptions.Size = New System.Drawing.Size(147, 44)
        Me.BackupFolderOptions.TabIndex = 1
        '
        'LanguagePage
        '
        Me.LanguagePage.Controls.Add(Me.LanguageGroupBox)
        Me.LanguagePage.Location = New System.Drawing.Point(-10000, -10000)
        Me.LanguagePage.Name = "LanguagePage"
        Me.LanguagePage.Size = New System.Drawing.Size(492, 407)
        '
        'LanguageGroupBox
        '
        Appearance41.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.LanguageGroupBox.Appearance = Appearance41
        Me.LanguageGroupBox.Controls.Add(Me.LanguagesSet)
        Me.LanguageGroupBox.Controls.Add(Me.LanguageAsSystem)
        Me.LanguageGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.LanguageGroupBox.Name = "LanguageGroupBox"
        Me.LanguageGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.LanguageGroupBox.TabIndex = 1
        Me.LanguageGroupBox.Text = " Sprache"
        '
        'LanguagesSet
        '
        Appearance33.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.LanguagesSet.Appearance = Appearance33
        Me.LanguagesSet.BackColor = System.Drawing.Color.Transparent
        Me.LanguagesSet.BackColorInternal = System.Drawing.Color.Transparent
        Me.LanguagesSet.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem53.DataValue = "Default Item"
        ValueListItem53.DisplayText = "Englisch"
        ValueListItem54.DataValue = "ValueListItem1"
        ValueListItem54.DisplayText = "Deutsch"
        Me.LanguagesSet.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem53, ValueListItem54})
        Me.LanguagesSet.ItemSpacingVertical = 5
        Me.LanguagesSet.Location = New System.Drawing.Point(27, 56)
        Me.LanguagesSet.Name = "LanguagesSet"
        Me.LanguagesSet.Size = New System.Drawing.Size(157, 44)
        Me.LanguagesSet.TabIndex = 1
        '
        'LanguageAsSystem
        '
        Me.LanguageAsSystem.Location = New System.Drawing.Point(27, 28)
        Me.LanguageAsSystem.Name = "LanguageAsSystem"
        Me.LanguageAsSystem.Size = New System.Drawing.Size(157, 22)
        Me.LanguageAsSystem.TabIndex = 0
        Me.LanguageAsSystem.Text = "Wie System"
        '
        'StructurePropsPage
        '
        Me.StructurePropsPage.Controls.Add(Me.StructurePropsGroupBox)
        Me.StructurePropsPage.Location = New System.Drawing.Point(-10000, -10000)
        Me.StructurePropsPage.Name = "StructurePropsPage"
        Me.StructurePropsPage.Size = New System.Drawing.Size(492, 407)
        '
        'StructurePropsGroupBox
        '
        Appearance19.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.StructurePropsGroupBox.Appearance = Appearance19
        Me.StructurePropsGroupBox.Controls.Add(Me.gbNewProjectProperties)
        Me.StructurePropsGroupBox.Controls.Add(Me.StrucDefSettingsWarningImage)
        Me.StructurePropsGroupBox.Controls.Add(Me.StrucDefSettingsWarningLabel)
        Me.StructurePropsGroupBox.Controls.Add(Me.UseFileInboxFolder)
        Me.StructurePropsGroupBox.Controls.Add(Me.DocsFolderSelectButton)
        Me.StructurePropsGroupBox.Controls.Add(Me.DocsFolderPath)
        Me.StructurePropsGroupBox.Controls.Add(Me.DocsFolderLabel)
        Me.StructurePropsGroupBox.Controls.Add(Me.DocsFolderOptions)
        Me.StructurePropsGroupBox.Controls.Add(Me.BackupCopyByExitLabel)
        Me.StructurePropsGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.StructurePropsGroupBox.Name = "StructurePropsGroupBox"
        Me.StructurePropsGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.StructurePropsGroupBox.TabIndex = 0
        Me.StructurePropsGroupBox.Text = " Einstellungen für aktuelle Struktur/ Voreinstellungen"
        '
        'gbNewProjectProperties
        '
        Me.gbNewProjectProperties.Controls.Add(Me.chkNewProjectHideList)
        Me.gbNewProjectProperties.Location = New System.Drawing.Point(15, 233)
        Me.gbNewProjectProperties.Name = "gbNewProjectProperties"
        Me.gbNewProjectProperties.Size = New System.Drawing.Size(415, 89)
        Me.gbNewProjectProperties.TabIndex = 24
        Me.gbNewProjectProperties.Text = "Project Properties"
        '
        'chkNewProjectHideList
        '
        Me.chkNewProjectHideList.Location = New System.Drawing.Point(12, 19)
        Me.chkNewProjectHideList.Name = "chkNewProjectHideList"
        Me.chkNewProjectHideList.Size = New System.Drawing.Size(385, 22)
        Me.chkNewProjectHideList.TabIndex = 23
        Me.chkNewProjectHideList.Text = "Hide list view by default"
        '
        'StrucDefSettingsWarningImage
        '
        Me.StrucDefSettingsWarningImage.Image = CType(resources.GetObject("StrucDefSettingsWarningImage.Image"), System.Drawing.Image)
        Me.StrucDefSettingsWarningImage.InitialImage = Nothing
        Me.StrucDefSettingsWarningImage.Location = New System.Drawing.Point(22, 339)
        Me.StrucDefSettingsWarningImage.Name = "StrucDefSettingsWarningImage"
        Me.StrucDefSettingsWarningImage.Size = New System.Drawing.Size(32, 34)
        Me.StrucDefSettingsWarningImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.InboxControlStyler.SetStyleSettings(Me.StrucDefSettingsWarningImage, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.Default))
        Me.StrucDefSettingsWarningImage.TabIndex = 23
        Me.StrucDefSettingsWarningImage.TabStop = False
        '
        'StrucDefSettingsWarningLabel
        '
        Appearance20.ForeColor = System.Drawing.Color.Black
        Me.StrucDefSettingsWarningLabel.Appearance = Appearance20
        Me.StrucDefSettingsWarningLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StrucDefSettingsWarningLabel.Location = New System.Drawing.Point(67, 340)
        Me.StrucDefSettingsWarningLabel.Name = "StrucDefSettingsWarningLabel"
        Me.StrucDefSettingsWarningLabel.Size = New System.Drawing.Size(396, 54)
        Me.StrucDefSettingsWarningLabel.TabIndex = 22
        Me.StrucDefSettingsWarningLabel.Text = "ACHTUNG! Diese Einstellungen gelten nur für neu zu erstellende Strukturen. Einst" & _
            "ellungen für die aktuelle Struktur ändern Sie bitte auf der entsprechenden Regis" & _
            "terkarte."
        '
        'UseFileInboxFolder
        '
        Me.UseFileInboxFolder.Location = New System.Drawing.Point(27, 190)
        Me.UseFileInboxFolder.Name = "UseFileInboxFolder"
        Me.UseFileInboxFolder.Size = New System.Drawing.Size(436, 22)
        Me.UseFileInboxFolder.TabIndex = 21
        Me.UseFileInboxFolder.Text = "Projektübergreifenden Datei-Eingangsordner verwenden (siehe ""Pfade"")"
        '
        'DocsFolderSelectButton
        '
        Me.DocsFolderSelectButton.Location = New System.Drawing.Point(319, 139)
        Me.DocsFolderSelectButton.Name = "DocsFolderSelectButton"
        Me.DocsFolderSelectButton.Size = New System.Drawing.Size(111, 25)
        Me.DocsFolderSelectButton.TabIndex = 4
        Me.DocsFolderSelectButton.Text = "Auswählen..."
        '
        'DocsFolderPath
        '
        Me.DocsFolderPath.Location = New System.Drawing.Point(48, 141)
        Me.DocsFolderPath.Name = "DocsFolderPath"
        Me.DocsFolderPath.ReadOnly = True
        Me.DocsFolderPath.Size = New System.Drawing.Size(265, 21)
        Me.DocsFolderPath.TabIndex = 3
        '
        'DocsFolderLabel
        '
        Me.DocsFolderLabel.Location = New System.Drawing.Point(27, 67)
        Me.DocsFolderLabel.Name = "DocsFolderLabel"
        Me.DocsFolderLabel.Size = New System.Drawing.Size(286, 17)
        Me.DocsFolderLabel.TabIndex = 2
        Me.DocsFolderLabel.Text = "Projektordner:"
        '
        'DocsFolderOptions
        '
        Me.DocsFolderOptions.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem38.DataValue = "Default Item"
        ValueListItem38.DisplayText = "Projektdatei-Ordner"
        ValueListItem39.DataValue = "ValueListItem1"
        ValueListItem39.DisplayText = "Angeben:"
        Me.DocsFolderOptions.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem38, ValueListItem39})
        Me.DocsFolderOptions.ItemSpacingVertical = 5
        Me.DocsFolderOptions.Location = New System.Drawing.Point(48, 90)
        Me.DocsFolderOptions.Name = "DocsFolderOptions"
        Me.DocsFolderOptions.Size = New System.Drawing.Size(382, 44)
        Me.DocsFolderOptions.TabIndex = 1
        '
        'BackupCopyByExitLabel
        '
        Me.BackupCopyByExitLabel.Location = New System.Drawing.Point(27, 28)
        Me.BackupCopyByExitLabel.Name = "BackupCopyByExitLabel"
        Me.BackupCopyByExitLabel.Size = New System.Drawing.Size(403, 22)
        Me.BackupCopyByExitLabel.TabIndex = 0
        Me.BackupCopyByExitLabel.Text = "Bei Schließen Sicherheitskopie anlegen"
        '
        'WarningsAndQuestionsPage
        '
        Me.WarningsAndQuestionsPage.Controls.Add(Me.MessagesAndRecallsPageGroupBox)
        Me.WarningsAndQuestionsPage.Location = New System.Drawing.Point(-10000, -10000)
        Me.WarningsAndQuestionsPage.Name = "WarningsAndQuestionsPage"
        Me.WarningsAndQuestionsPage.Size = New System.Drawing.Size(492, 407)
        '
        'MessagesAndRecallsPageGroupBox
        '
        Appearance30.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.MessagesAndRecallsPageGroupBox.Appearance = Appearance30
        Me.MessagesAndRecallsPageGroupBox.Controls.Add(Me.MessageRecallsGrid)
        Me.MessagesAndRecallsPageGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.MessagesAndRecallsPageGroupBox.Name = "MessagesAndRecallsPageGroupBox"
        Me.MessagesAndRecallsPageGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.MessagesAndRecallsPageGroupBox.TabIndex = 1
        Me.MessagesAndRecallsPageGroupBox.Text = " Meldungen und Nachfragen"
        '
        'MessageRecallsGrid
        '
        Me.MessageRecallsGrid.AllowUserToAddRows = False
        Me.MessageRecallsGrid.AllowUserToDeleteRows = False
        Me.MessageRecallsGrid.AllowUserToResizeColumns = False
        Me.MessageRecallsGrid.AllowUserToResizeRows = False
        Me.MessageRecallsGrid.BackgroundColor = System.Drawing.SystemColors.Control
        Me.MessageRecallsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MessageRecallsGrid.ColumnHeadersHeight = 25
        Me.MessageRecallsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.MessageColumn, Me.MsgShow_Column})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightYellow
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.LightYellow
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MessageRecallsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.MessageRecallsGrid.Location = New System.Drawing.Point(18, 29)
        Me.MessageRecallsGrid.MultiSelect = False
        Me.MessageRecallsGrid.Name = "MessageRecallsGrid"
        Me.MessageRecallsGrid.RowHeadersVisible = False
        Me.MessageRecallsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MessageRecallsGrid.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.MessageRecallsGrid.RowTemplate.Height = 25
        Me.MessageRecallsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.MessageRecallsGrid.Size = New System.Drawing.Size(455, 355)
        Me.InboxControlStyler.SetStyleSettings(Me.MessageRecallsGrid, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.Default))
        Me.MessageRecallsGrid.TabIndex = 0
        '
        'MessageColumn
        '
        Me.MessageColumn.HeaderText = "Meldungsbeschreibung"
        Me.MessageColumn.MinimumWidth = 380
        Me.MessageColumn.Name = "MessageColumn"
        Me.MessageColumn.ReadOnly = True
        Me.MessageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MessageColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.MessageColumn.Width = 384
        '
        'MsgShow_Column
        '
        Me.MsgShow_Column.HeaderText = "Nachfrage"
        Me.MsgShow_Column.MinimumWidth = 60
        Me.MsgShow_Column.Name = "MsgShow_Column"
        Me.MsgShow_Column.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.MsgShow_Column.Width = 70
        '
        'EmptyPage
        '
        Me.EmptyPage.Location = New System.Drawing.Point(-10000, -10000)
        Me.EmptyPage.Name = "EmptyPage"
        Me.EmptyPage.Size = New System.Drawing.Size(492, 407)
        '
        'OtherOptionsPage
        '
        Me.OtherOptionsPage.Controls.Add(Me.OtherOptionsGroupBox)
        Me.OtherOptionsPage.Location = New System.Drawing.Point(-10000, -10000)
        Me.OtherOptionsPage.Name = "OtherOptionsPage"
        Me.OtherOptionsPage.Size = New System.Drawing.Size(492, 407)
        '
        'OtherOptionsGroupBox
        '
        Appearance2.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.OtherOptionsGroupBox.Appearance = Appearance2
        Me.OtherOptionsGroupBox.Controls.Add(Me.lbIconSets)
        Me.OtherOptionsGroupBox.Controls.Add(Me.cbIconSet1)
        Me.OtherOptionsGroupBox.Controls.Add(Me.SearchEngineEdit)
        Me.OtherOptionsGroupBox.Controls.Add(Me.SearchEngineLabel)
        Me.OtherOptionsGroupBox.Controls.Add(Me.UltraLabel2)
        Me.OtherOptionsGroupBox.Controls.Add(Me.UltraLabel1)
        Me.OtherOptionsGroupBox.Controls.Add(Me.UIMode)
        Me.OtherOptionsGroupBox.Controls.Add(Me.UILabel)
        Me.OtherOptionsGroupBox.Controls.Add(Me.HtmlEditorPasteMode)
        Me.OtherOptionsGroupBox.Controls.Add(Me.HtmlEditorPasteModeLabel)
        Me.OtherOptionsGroupBox.Controls.Add(Me.RecallTransferAutoName)
        Me.OtherOptionsGroupBox.Controls.Add(Me.RecallTransferCompare)
        Me.OtherOptionsGroupBox.Controls.Add(Me.FilesConflictLabel)
        Me.OtherOptionsGroupBox.Controls.Add(Me.ShowDialogsTooltips)
        Me.OtherOptionsGroupBox.Controls.Add(Me.ShowMenusTooltips)
        Me.OtherOptionsGroupBox.Controls.Add(Me.ToolTipsLabel)
        Me.OtherOptionsGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.OtherOptionsGroupBox.Name = "OtherOptionsGroupBox"
        Me.OtherOptionsGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.OtherOptionsGroupBox.TabIndex = 2
        Me.OtherOptionsGroupBox.Text = " Sonstige Einstellungen"
        '
        'lbIconSets
        '
        Me.lbIconSets.Location = New System.Drawing.Point(27, 236)
        Me.lbIconSets.Name = "lbIconSets"
        Me.lbIconSets.Size = New System.Drawing.Size(286, 17)
        Me.lbIconSets.TabIndex = 37
        Me.lbIconSets.Text = "Strukturpunkt-Typen:"
        '
        'cbIconSet1
        '
        Me.cbIconSet1.Location = New System.Drawing.Point(43, 259)
        Me.cbIconSet1.Name = "cbIconSet1"
        Me.cbIconSet1.Size = New System.Drawing.Size(216, 22)
        Me.cbIconSet1.TabIndex = 25
        Me.cbIconSet1.Text = "Standard-Icon-Set einblenden"
        '
        'SearchEngineEdit
        '
        Me.SearchEngineEdit.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem40.DataValue = "DefaultSearchEngine"
        ValueListItem40.DisplayText = "Standard (Lucene)"
        ValueListItem41.DataValue = "MSIndexingService"
        ValueListItem41.DisplayText = "Indexing Service"
        Me.SearchEngineEdit.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem40, ValueListItem41})
        Me.SearchEngineEdit.ItemSpacingVertical = 8
        Me.SearchEngineEdit.Location = New System.Drawing.Point(283, 98)
        Me.SearchEngineEdit.Name = "SearchEngineEdit"
        Me.SearchEngineEdit.Size = New System.Drawing.Size(270, 44)
        Me.SearchEngineEdit.TabIndex = 35
        Me.SearchEngineEdit.Visible = False
        '
        'SearchEngineLabel
        '
        Me.SearchEngineLabel.Location = New System.Drawing.Point(267, 75)
        Me.SearchEngineLabel.Name = "SearchEngineLabel"
        Me.SearchEngineLabel.Size = New System.Drawing.Size(286, 17)
        Me.SearchEngineLabel.TabIndex = 34
        Me.SearchEngineLabel.Text = "Suche"
        Me.SearchEngineLabel.Visible = False
        '
        'UltraLabel2
        '
        Me.UltraLabel2.Location = New System.Drawing.Point(27, 378)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(119, 17)
        Me.UltraLabel2.TabIndex = 33
        Me.UltraLabel2.Text = "Richt-Dings :)"
        Me.UltraLabel2.Visible = False
        '
        'UltraLabel1
        '
        Me.UltraLabel1.Location = New System.Drawing.Point(361, 28)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(119, 17)
        Me.UltraLabel1.TabIndex = 32
        Me.UltraLabel1.Text = "Richt-Dings :)"
        Me.UltraLabel1.Visible = False
        '
        'UIMode
        '
        Me.UIMode.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem42.DataValue = "DefaultSkin"
        ValueListItem42.DisplayText = "Standard"
        ValueListItem43.DataValue = "DesignedSkin"
        ValueListItem43.DisplayText = "Designed"
        Me.UIMode.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem42, ValueListItem43})
        Me.UIMode.ItemSpacingVertical = 5
        Me.UIMode.Location = New System.Drawing.Point(377, 312)
        Me.UIMode.Name = "UIMode"
        Me.UIMode.Size = New System.Drawing.Size(270, 44)
        Me.UIMode.TabIndex = 31
        Me.UIMode.Visible = False
        '
        'UILabel
        '
        Me.UILabel.Location = New System.Drawing.Point(361, 289)
        Me.UILabel.Name = "UILabel"
        Me.UILabel.Size = New System.Drawing.Size(286, 17)
        Me.UILabel.TabIndex = 30
        Me.UILabel.Text = "Benutzer-Oberfläche:"
        Me.UILabel.Visible = False
        '
        'HtmlEditorPasteMode
        '
        Me.HtmlEditorPasteMode.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem55.DataValue = "PartlyFormatting"
        ValueListItem55.DisplayText = "Einfügen mit Teilformatierung"
        ValueListItem56.DataValue = "FullFormatting"
        ValueListItem56.DisplayText = "Einfügen mit Vollformatierung"
        ValueListItem57.DataValue = "PlainText"
        ValueListItem57.DisplayText = "Einfügen als Klartext"
        Me.HtmlEditorPasteMode.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem55, ValueListItem56, ValueListItem57})
        Me.HtmlEditorPasteMode.ItemSpacingVertical = 8
        Me.HtmlEditorPasteMode.Location = New System.Drawing.Point(43, 139)
        Me.HtmlEditorPasteMode.Name = "HtmlEditorPasteMode"
        Me.HtmlEditorPasteMode.Size = New System.Drawing.Size(348, 62)
        Me.HtmlEditorPasteMode.TabIndex = 24
        '
        'HtmlEditorPasteModeLabel
        '
        Me.HtmlEditorPasteModeLabel.Location = New System.Drawing.Point(27, 116)
        Me.HtmlEditorPasteModeLabel.Name = "HtmlEditorPasteModeLabel"
        Me.HtmlEditorPasteModeLabel.Size = New System.Drawing.Size(286, 17)
        Me.HtmlEditorPasteModeLabel.TabIndex = 28
        Me.HtmlEditorPasteModeLabel.Text = "HTML-Text:"
        '
        'RecallTransferAutoName
        '
        Me.RecallTransferAutoName.Location = New System.Drawing.Point(335, 254)
        Me.RecallTransferAutoName.Name = "RecallTransferAutoName"
        Me.RecallTransferAutoName.Size = New System.Drawing.Size(392, 22)
        Me.RecallTransferAutoName.TabIndex = 27
        Me.RecallTransferAutoName.Text = "Bei unterschiedlichen Dateien automatisch neuen Namen vergeben"
        Me.RecallTransferAutoName.Visible = False
        '
        'RecallTransferCompare
        '
        Me.RecallTransferCompare.Location = New System.Drawing.Point(335, 231)
        Me.RecallTransferCompare.Name = "RecallTransferCompare"
        Me.RecallTransferCompare.Size = New System.Drawing.Size(392, 22)
        Me.RecallTransferCompare.TabIndex = 26
        Me.RecallTransferCompare.Text = "Führe vollständigen Vergleich durch"
        Me.RecallTransferCompare.Visible = False
        '
        'FilesConflictLabel
        '
        Me.FilesConflictLabel.Location = New System.Drawing.Point(319, 207)
        Me.FilesConflictLabel.Name = "FilesConflictLabel"
        Me.FilesConflictLabel.Size = New System.Drawing.Size(286, 17)
        Me.FilesConflictLabel.TabIndex = 25
        Me.FilesConflictLabel.Text = "Bei Dateinamenskonflikt in %AutoArchiv"
        Me.FilesConflictLabel.Visible = False
        '
        'ShowDialogsTooltips
        '
        Me.ShowDialogsTooltips.Location = New System.Drawing.Point(43, 75)
        Me.ShowDialogsTooltips.Name = "ShowDialogsTooltips"
        Me.ShowDialogsTooltips.Size = New System.Drawing.Size(392, 22)
        Me.ShowDialogsTooltips.TabIndex = 23
        Me.ShowDialogsTooltips.Text = "Dialog-Hinweise anzeigen"
        '
        'ShowMenusTooltips
        '
        Me.ShowMenusTooltips.Location = New System.Drawing.Point(43, 52)
        Me.ShowMenusTooltips.Name = "ShowMenusTooltips"
        Me.ShowMenusTooltips.Size = New System.Drawing.Size(392, 22)
        Me.ShowMenusTooltips.TabIndex = 22
        Me.ShowMenusTooltips.Text = "Menü-Hinweise anzeigen"
        '
        'ToolTipsLabel
        '
        Me.ToolTipsLabel.Location = New System.Drawing.Point(27, 28)
        Me.ToolTipsLabel.Name = "ToolTipsLabel"
        Me.ToolTipsLabel.Size = New System.Drawing.Size(286, 17)
        Me.ToolTipsLabel.TabIndex = 21
        Me.ToolTipsLabel.Text = "Hinweise:"
        '
        'JurisPage
        '
        Me.JurisPage.Controls.Add(Me.JurisGroupBox)
        Me.JurisPage.Location = New System.Drawing.Point(-10000, -10000)
        Me.JurisPage.Name = "JurisPage"
        Me.JurisPage.Size = New System.Drawing.Size(492, 407)
        '
        'JurisGroupBox
        '
        Appearance3.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.JurisGroupBox.Appearance = Appearance3
        Me.JurisGroupBox.Controls.Add(Me.JurisPassword)
        Me.JurisGroupBox.Controls.Add(Me.PasswordLabel)
        Me.JurisGroupBox.Controls.Add(Me.LoginTipLabel)
        Me.JurisGroupBox.Controls.Add(Me.JurisLogin)
        Me.JurisGroupBox.Controls.Add(Me.LoginLabel)
        Me.JurisGroupBox.Controls.Add(Me.UseStandardBrowser)
        Me.JurisGroupBox.Controls.Add(Me.SaveJurisPassword)
        Me.JurisGroupBox.Controls.Add(Me.IEBrowserTipLabel)
        Me.JurisGroupBox.Controls.Add(Me.JurisEnabled)
        Me.JurisGroupBox.Controls.Add(Me.JurisAccountLabel)
        Me.JurisGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.JurisGroupBox.Name = "JurisGroupBox"
        Me.JurisGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.JurisGroupBox.TabIndex = 3
        Me.JurisGroupBox.Text = " Juris"
        '
        'JurisPassword
        '
        Me.JurisPassword.Location = New System.Drawing.Point(113, 169)
        Me.JurisPassword.Name = "JurisPassword"
        Me.JurisPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.JurisPassword.Size = New System.Drawing.Size(253, 21)
        Me.JurisPassword.TabIndex = 24
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(27, 169)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(54, 14)
        Me.PasswordLabel.TabIndex = 31
        Me.PasswordLabel.Text = "Passwort:"
        '
        'LoginTipLabel
        '
        Me.LoginTipLabel.AutoSize = True
        Me.LoginTipLabel.Location = New System.Drawing.Point(113, 136)
        Me.LoginTipLabel.Name = "LoginTipLabel"
        Me.LoginTipLabel.Size = New System.Drawing.Size(152, 14)
        Me.LoginTipLabel.TabIndex = 30
        Me.LoginTipLabel.Text = "Hauptkennung.Unterkennung"
        '
        'JurisLogin
        '
        Me.JurisLogin.Location = New System.Drawing.Point(113, 107)
        Me.JurisLogin.Name = "JurisLogin"
        Me.JurisLogin.Size = New System.Drawing.Size(253, 21)
        Me.JurisLogin.TabIndex = 23
        '
        'LoginLabel
        '
        Me.LoginLabel.AutoSize = True
        Me.LoginLabel.Location = New System.Drawing.Point(27, 107)
        Me.LoginLabel.Name = "LoginLabel"
        Me.LoginLabel.Size = New System.Drawing.Size(53, 14)
        Me.LoginLabel.TabIndex = 28
        Me.LoginLabel.Text = "Kennung:"
        '
        'UseStandardBrowser
        '
        Me.UseStandardBrowser.Location = New System.Drawing.Point(27, 328)
        Me.UseStandardBrowser.Name = "UseStandardBrowser"
        Me.UseStandardBrowser.Size = New System.Drawing.Size(392, 41)
        Me.UseStandardBrowser.TabIndex = 26
        Me.UseStandardBrowser.Text = "Zum Öffnen angebundener Dokumente Standard-Browser verwenden (nicht automatisch a" & _
            "nmelden)"
        '
        'SaveJurisPassword
        '
        Me.SaveJurisPassword.Location = New System.Drawing.Point(113, 198)
        Me.SaveJurisPassword.Name = "SaveJurisPassword"
        Me.SaveJurisPassword.Size = New System.Drawing.Size(253, 22)
        Me.SaveJurisPassword.TabIndex = 25
        Me.SaveJurisPassword.Text = "Passwort speichern"
        '
        'IEBrowserTipLabel
        '
        Me.IEBrowserTipLabel.Location = New System.Drawing.Point(27, 251)
        Me.IEBrowserTipLabel.Name = "IEBrowserTipLabel"
        Me.IEBrowserTipLabel.Size = New System.Drawing.Size(392, 80)
        Me.IEBrowserTipLabel.TabIndex = 25
        Me.IEBrowserTipLabel.Text = "Zum Sichten und Anbinden von Dokumnten wird immer der Internet Explorer verwendet"
        '
        'JurisEnabled
        '
        Me.JurisEnabled.Location = New System.Drawing.Point(27, 28)
        Me.JurisEnabled.Name = "JurisEnabled"
        Me.JurisEnabled.Size = New System.Drawing.Size(392, 22)
        Me.JurisEnabled.TabIndex = 22
        Me.JurisEnabled.Text = "Verweise in Juris-Datenbanken ermöglichen"
        '
        'JurisAccountLabel
        '
        Me.JurisAccountLabel.AutoSize = True
        Me.JurisAccountLabel.Location = New System.Drawing.Point(27, 71)
        Me.JurisAccountLabel.Name = "JurisAccountLabel"
        Me.JurisAccountLabel.Size = New System.Drawing.Size(161, 14)
        Me.JurisAccountLabel.TabIndex = 21
        Me.JurisAccountLabel.Text = "Dieses Juris-Konto verwenden:"
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.DBServerGroupBox)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(492, 407)
        '
        'DBServerGroupBox
        '
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.DBServerGroupBox.Appearance = Appearance1
        Me.DBServerGroupBox.Controls.Add(Me.CreateNewProjectMode)
        Me.DBServerGroupBox.Controls.Add(Me.DBAuth)
        Me.DBServerGroupBox.Controls.Add(Me.DBAuthLabel)
        Me.DBServerGroupBox.Controls.Add(Me.DBServer)
        Me.DBServerGroupBox.Controls.Add(Me.DBServerLabel)
        Me.DBServerGroupBox.Controls.Add(Me.DBPassword)
        Me.DBServerGroupBox.Controls.Add(Me.DBPasswordLabel)
        Me.DBServerGroupBox.Controls.Add(Me.DBLogin)
        Me.DBServerGroupBox.Controls.Add(Me.DBLoginLabel)
        Me.DBServerGroupBox.Controls.Add(Me.CreateNewProjectLabel)
        Me.DBServerGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.DBServerGroupBox.Name = "DBServerGroupBox"
        Me.DBServerGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.DBServerGroupBox.TabIndex = 4
        Me.DBServerGroupBox.Text = "Datenbankserver"
        '
        'CreateNewProjectMode
        '
        Me.CreateNewProjectMode.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem44.DataValue = "AsFile"
        ValueListItem44.DisplayText = "Als Datei"
        ValueListItem45.DataValue = "OnDBServer"
        ValueListItem45.DisplayText = "Auf Datenbanksever"
        ValueListItem46.DataValue = "AskMe"
        ValueListItem46.DisplayText = "Fragen"
        Me.CreateNewProjectMode.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem44, ValueListItem45, ValueListItem46})
        Me.CreateNewProjectMode.ItemSpacingVertical = 8
        Me.CreateNewProjectMode.Location = New System.Drawing.Point(43, 57)
        Me.CreateNewProjectMode.Name = "CreateNewProjectMode"
        Me.CreateNewProjectMode.Size = New System.Drawing.Size(348, 62)
        Me.CreateNewProjectMode.TabIndex = 43
        '
        'DBAuth
        '
        Me.DBAuth.Location = New System.Drawing.Point(117, 196)
        Me.DBAuth.Name = "DBAuth"
        Me.DBAuth.Size = New System.Drawing.Size(327, 21)
        Me.DBAuth.TabIndex = 45
        '
        'DBAuthLabel
        '
        Me.DBAuthLabel.AutoSize = True
        Me.DBAuthLabel.Location = New System.Drawing.Point(27, 200)
        Me.DBAuthLabel.Name = "DBAuthLabel"
        Me.DBAuthLabel.Size = New System.Drawing.Size(85, 14)
        Me.DBAuthLabel.TabIndex = 41
        Me.DBAuthLabel.Text = "Authentifikation:"
        '
        'DBServer
        '
        Me.DBServer.Location = New System.Drawing.Point(117, 160)
        Me.DBServer.Name = "DBServer"
        Me.DBServer.Size = New System.Drawing.Size(327, 21)
        Me.DBServer.TabIndex = 44
        '
        'DBServerLabel
        '
        Me.DBServerLabel.AutoSize = True
        Me.DBServerLabel.Location = New System.Drawing.Point(27, 164)
        Me.DBServerLabel.Name = "DBServerLabel"
        Me.DBServerLabel.Size = New System.Drawing.Size(41, 14)
        Me.DBServerLabel.TabIndex = 39
        Me.DBServerLabel.Text = "Server:"
        '
        'DBPassword
        '
        Me.DBPassword.Location = New System.Drawing.Point(117, 268)
        Me.DBPassword.Name = "DBPassword"
        Me.DBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.DBPassword.Size = New System.Drawing.Size(253, 21)
        Me.DBPassword.TabIndex = 47
        '
        'DBPasswordLabel
        '
        Me.DBPasswordLabel.AutoSize = True
        Me.DBPasswordLabel.Location = New System.Drawing.Point(27, 272)
        Me.DBPasswordLabel.Name = "DBPasswordLabel"
        Me.DBPasswordLabel.Size = New System.Drawing.Size(54, 14)
        Me.DBPasswordLabel.TabIndex = 37
        Me.DBPasswordLabel.Text = "Passwort:"
        '
        'DBLogin
        '
        Me.DBLogin.Location = New System.Drawing.Point(117, 232)
        Me.DBLogin.Name = "DBLogin"
        Me.DBLogin.Size = New System.Drawing.Size(253, 21)
        Me.DBLogin.TabIndex = 46
        '
        'DBLoginLabel
        '
        Me.DBLoginLabel.AutoSize = True
        Me.DBLoginLabel.Location = New System.Drawing.Point(27, 236)
        Me.DBLoginLabel.Name = "DBLoginLabel"
        Me.DBLoginLabel.Size = New System.Drawing.Size(53, 14)
        Me.DBLoginLabel.TabIndex = 35
        Me.DBLoginLabel.Text = "Kennung:"
        '
        'CreateNewProjectLabel
        '
        Me.CreateNewProjectLabel.AutoSize = True
        Me.CreateNewProjectLabel.Location = New System.Drawing.Point(27, 28)
        Me.CreateNewProjectLabel.Name = "CreateNewProjectLabel"
        Me.CreateNewProjectLabel.Size = New System.Drawing.Size(126, 14)
        Me.CreateNewProjectLabel.TabIndex = 21
        Me.CreateNewProjectLabel.Text = "Anlegen neuer Projekte:"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.LinkingGroupBox)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(492, 407)
        '
        'LinkingGroupBox
        '
        Appearance10.BackColorAlpha = Infragistics.Win.Alpha.Transparent
        Me.LinkingGroupBox.Appearance = Appearance10
        Me.LinkingGroupBox.Controls.Add(Me.SaveLinkSourcePath)
        Me.LinkingGroupBox.Controls.Add(Me.ShowElvobexDesktopButton)
        Me.LinkingGroupBox.Controls.Add(Me.AutofolderBrowser)
        Me.LinkingGroupBox.Controls.Add(Me.MoveEmailToElvobexFolder)
        Me.LinkingGroupBox.Controls.Add(Me.AutoFolderViewer)
        Me.LinkingGroupBox.Controls.Add(Me.AutofolderLabel)
        Me.LinkingGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.LinkingGroupBox.Name = "LinkingGroupBox"
        Me.LinkingGroupBox.Size = New System.Drawing.Size(486, 401)
        Me.LinkingGroupBox.TabIndex = 5
        Me.LinkingGroupBox.Text = "Anbinden"
        '
        'SaveLinkSourcePath
        '
        Me.SaveLinkSourcePath.Location = New System.Drawing.Point(27, 191)
        Me.SaveLinkSourcePath.Name = "SaveLinkSourcePath"
        Me.SaveLinkSourcePath.Size = New System.Drawing.Size(435, 22)
        Me.SaveLinkSourcePath.TabIndex = 26
        Me.SaveLinkSourcePath.Text = "Ursprünglichen Speicherort im Dateisystem merken"
        '
        'ShowElvobexDesktopButton
        '
        Me.ShowElvobexDesktopButton.Location = New System.Drawing.Point(27, 154)
        Me.ShowElvobexDesktopButton.Name = "ShowElvobexDesktopButton"
        Me.ShowElvobexDesktopButton.Size = New System.Drawing.Size(435, 22)
        Me.ShowElvobexDesktopButton.TabIndex = 25
        Me.ShowElvobexDesktopButton.Text = "Elvobex-Button auf dem Desktop aktivieren"
        '
        'AutofolderBrowser
        '
        Me.AutofolderBrowser.Location = New System.Drawing.Point(43, 80)
        Me.AutofolderBrowser.Name = "AutofolderBrowser"
        Me.AutofolderBrowser.Size = New System.Drawing.Size(419, 22)
        Me.AutofolderBrowser.TabIndex = 23
        Me.AutofolderBrowser.Text = "Für Programme zum Verwalten aktivieren"
        '
        'MoveEmailToElvobexFolder
        '
        Me.MoveEmailToElvobexFolder.Location = New System.Drawing.Point(27, 117)
        Me.MoveEmailToElvobexFolder.Name = "MoveEmailToElvobexFolder"
        Me.MoveEmailToElvobexFolder.Size = New System.Drawing.Size(435, 22)
        Me.MoveEmailToElvobexFolder.TabIndex = 24
        Me.MoveEmailToElvobexFolder.Text = "E-Mails bei Anbinden in Elvobex-Email-Ordner verschieben"
        '
        'AutoFolderViewer
        '
        Me.AutoFolderViewer.Location = New System.Drawing.Point(43, 52)
        Me.AutoFolderViewer.Name = "AutoFolderViewer"
        Me.AutoFolderViewer.Size = New System.Drawing.Size(419, 22)
        Me.AutoFolderViewer.TabIndex = 22
        Me.AutoFolderViewer.Text = "Für Programme zum Bearbeiten aktivieren"
        '
        'AutofolderLabel
        '
        Me.AutofolderLabel.AutoSize = True
        Me.AutofolderLabel.Location = New System.Drawing.Point(27, 28)
        Me.AutofolderLabel.Name = "AutofolderLabel"
        Me.AutofolderLabel.Size = New System.Drawing.Size(199, 14)
        Me.AutofolderLabel.TabIndex = 21
        Me.AutofolderLabel.Text = "Bei Anbinden in Auto-Ordner kopieren:"
        '
        'UltraTabStripControl1
        '
        Me.UltraTabStripControl1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabStripControl1.Name = "UltraTabStripControl1"
        Me.UltraTabStripControl1.SharedControlsPage = Nothing
        Me.UltraTabStripControl1.Size = New System.Drawing.Size(200, 100)
        Me.UltraTabStripControl1.TabIndex = 0
        '
        'PropertiesSectionsTree
        '
        Me.PropertiesSectionsTree.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.PropertiesSectionsTree.FullRowSelect = True
        Me.PropertiesSectionsTree.HideSelection = False
        Me.PropertiesSectionsTree.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.PropertiesSectionsTree.Location = New System.Drawing.Point(12, 18)
        Me.PropertiesSectionsTree.Name = "PropertiesSectionsTree"
        Me.PropertiesSectionsTree.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        TreeNode6.Key = "General"
        TreeNode1.Key = "General_Paths"
        TreeNode1.Text = "Ordner & Pfade"
        TreeNode2.Key = "General_Language"
        TreeNode2.Text = "Sprache"
        TreeNode3.Key = "General_Warnings"
        TreeNode3.Text = "Meldungen & Nachfragen"
        TreeNode4.Key = "General_Juris"
        TreeNode4.Text = "Juris"
        TreeNode5.Key = "General_Attaching"
        TreeNode5.Text = "Anbinden"
        TreeNode9.Key = "General_DBServer"
        TreeNode9.Text = "Datenbankserver"
        TreeNode10.Key = "General_Other"
        TreeNode10.Text = "Sonstige"
        TreeNode6.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode9, TreeNode10})
        Override3.NodeDoubleClickAction = Infragistics.Win.UltraWinTree.NodeDoubleClickAction.ToggleExpansion
        TreeNode6.Override = Override3
        TreeNode6.Text = "Allgemein"
        TreeNode11.Key = "Structure"
        TreeNode7.Key = "Structure_Current"
        TreeNode7.Text = "Aktuelle Struktur"
        TreeNode8.Key = "Structure_Default"
        TreeNode8.Text = "Voreinstellungen"
        TreeNode11.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {TreeNode7, TreeNode8})
        Override4.NodeDoubleClickAction = Infragistics.Win.UltraWinTree.NodeDoubleClickAction.ToggleExpansion
        TreeNode11.Override = Override4
        TreeNode11.Text = "Struktur"
        Me.PropertiesSectionsTree.Nodes.AddRange(New Infragistics.Win.UltraWinTree.UltraTreeNode() {TreeNode6, TreeNode11})
        Me.PropertiesSectionsTree.SettingsKey = "PropertiesForm.UltraTree1"
        Me.PropertiesSectionsTree.ShowLines = False
        Me.PropertiesSectionsTree.ShowRootLines = False
        Me.PropertiesSectionsTree.Size = New System.Drawing.Size(184, 407)
        Me.PropertiesSectionsTree.TabIndex = 0
        '
        'PropertiesTabs
        '
        Me.PropertiesTabs.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.PropertiesTabs.Controls.Add(Me.PathsAndFoldersPage)
        Me.PropertiesTabs.Controls.Add(Me.LanguagePage)
        Me.PropertiesTabs.Controls.Add(Me.StructurePropsPage)
        Me.PropertiesTabs.Controls.Add(Me.WarningsAndQuestionsPage)
        Me.PropertiesTabs.Controls.Add(Me.EmptyPage)
        Me.PropertiesTabs.Controls.Add(Me.OtherOptionsPage)
        Me.PropertiesTabs.Controls.Add(Me.JurisPage)
        Me.PropertiesTabs.Controls.Add(Me.UltraTabPageControl1)
        Me.PropertiesTabs.Controls.Add(Me.UltraTabPageControl2)
        Me.PropertiesTabs.Location = New System.Drawing.Point(213, 18)
        Me.PropertiesTabs.Name = "PropertiesTabs"
        Me.PropertiesTabs.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.PropertiesTabs.ShowTabListButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.PropertiesTabs.Size = New System.Drawing.Size(492, 407)
        Me.PropertiesTabs.Style = Infragistics.Win.UltraWinTabControl.UltraTabControlStyle.VisualStudio
        Me.PropertiesTabs.TabIndex = 1
        UltraTab9.Key = "PathsAndFoldersPage"
        UltraTab9.TabPage = Me.PathsAndFoldersPage
        UltraTab9.Text = "tab1"
        UltraTab10.Key = "LanguagePage"
        UltraTab10.TabPage = Me.LanguagePage
        UltraTab10.Text = "tab2"
        UltraTab11.Key = "StructurePropsPage"
        UltraTab11.TabPage = Me.StructurePropsPage
        UltraTab11.Text = "tab3"
        UltraTab12.Key = "WarningsAndQuestionsPage"
        UltraTab12.TabPage = Me.WarningsAndQuestionsPage
        UltraTab12.Text = "tab4"
        UltraTab13.Key = "EmptyPage"
        UltraTab13.TabPage = Me.EmptyPage
        UltraTab13.Text = "tab5"
        UltraTab14.Key = "OtherOptionsPage"
        UltraTab14.TabPage = Me.OtherOptionsPage
        UltraTab14.Text = "tab6"
        UltraTab15.Key = "JurisPage"
        UltraTab15.TabPage = Me.JurisPage
        UltraTab15.Text = "tab7"
        UltraTab16.Key = "DBServerPage"
        UltraTab16.TabPage = Me.UltraTabPageControl1
        UltraTab16.Text = "tab8"
        UltraTab17.Key = "LinkingPage"
        UltraTab17.TabPage = Me.UltraTabPageControl2
        UltraTab17.Text = "tab9"
        Me.PropertiesTabs.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab9, UltraTab10, UltraTab11, UltraTab12, UltraTab13, UltraTab14, UltraTab15, UltraTab16, UltraTab17})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(492, 407)
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(412, 445)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(90, 24)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "Ok"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(512, 445)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(90, 24)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Abbrechen"
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(612, 445)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.Size = New System.Drawing.Size(90, 24)
        Me.ApplyButton.TabIndex = 4
        Me.ApplyButton.Text = "Übernehmen"
        '
        'OptionsToolTipManager
        '
        Me.OptionsToolTipManager.ContainingControl = Me
        '
        'OptionsForm_Fill_Panel
        '
        Me.OptionsForm_Fill_Panel.Controls.Add(Me.ApplyButton)
        Me.OptionsForm_Fill_Panel.Controls.Add(Me.CancelButton)
        Me.OptionsForm_Fill_Panel.Controls.Add(Me.OkButton)
        Me.OptionsForm_Fill_Panel.Controls.Add(Me.PropertiesTabs)
        Me.OptionsForm_Fill_Panel.Controls.Add(Me.PropertiesSectionsTree)
        Me.OptionsForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptionsForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionsForm_Fill_Panel.Location = New System.Drawing.Point(4, 24)
        Me.OptionsForm_Fill_Panel.Name = "OptionsForm_Fill_Panel"
        Me.OptionsForm_Fill_Panel.Size = New System.Drawing.Size(709, 482)
        Me.InboxControlStyler.SetStyleSettings(Me.OptionsForm_Fill_Panel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.Default))
        Me.OptionsForm_Fill_Panel.TabIndex = 0
        '
        'UltraTextEditor1
        '
        Me.UltraTextEditor1.Location = New System.Drawing.Point(113, 169)
        Me.UltraTextEditor1.Name = "UltraTextEditor1"
        Me.UltraTextEditor1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.UltraTextEditor1.Size = New System.Drawing.Size(253, 21)
        Me.UltraTextEditor1.TabIndex = 32
        '
        'UltraLabel3
        '
        Me.UltraLabel3.AutoSize = True
        Me.UltraLabel3.Location = New System.Drawing.Point(27, 169)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Size = New System.Drawing.Size(54, 14)
        Me.UltraLabel3.TabIndex = 31
        Me.UltraLabel3.Text = "Passwort:"
        '
        'UltraLabel4
        '
        Me.UltraLabel4.AutoSize = True
        Me.UltraLabel4.Location = New System.Drawing.Point(113, 136)
        Me.UltraLabel4.Name = "UltraLabel4"
        Me.UltraLabel4.Size = New System.Drawing.Size(152, 14)
        Me.UltraLabel4.TabIndex = 30
        Me.UltraLabel4.Text = "Hauptkennung.Unterkennung"
        '
        'UltraTextEditor2
        '
        Me.UltraTextEditor2.Location = New System.Drawing.Point(113, 107)
        Me.UltraTextEditor2.Name = "UltraTextEditor2"
        Me.UltraTextEditor2.Size = New System.Drawing.Size(253, 21)
        Me.UltraTextEditor2.TabIndex = 29
        '
        'UltraLabel5
        '
        Me.UltraLabel5.AutoSize = True
        Me.UltraLabel5.Location = New System.Drawing.Point(27, 107)
        Me.UltraLabel5.Name = "UltraLabel5"
        Me.UltraLabel5.Size = New System.Drawing.Size(53, 14)
        Me.UltraLabel5.TabIndex = 28
        Me.UltraLabel5.Text = "Kennung:"
        '
        'UltraCheckEditor1
        '
        Me.UltraCheckEditor1.Location = New System.Drawing.Point(27, 299)
        Me.UltraCheckEditor1.Name = "UltraCheckEditor1"
        Me.UltraCheckEditor1.Size = New System.Drawing.Size(392, 41)
        Me.UltraCheckEditor1.TabIndex = 27
        Me.UltraCheckEditor1.Text = "Zum Öffnen angebundener Dokumente Standard-Browser verwenden (nicht automatisch a" & _
            "nmelden)"
        '
        'UltraCheckEditor2
        '
        Me.UltraCheckEditor2.Location = New System.Drawing.Point(113, 198)
        Me.UltraCheckEditor2.Name = "UltraCheckEditor2"
        Me.UltraCheckEditor2.Size = New System.Drawing.Size(253, 22)
        Me.UltraCheckEditor2.TabIndex = 26
        Me.UltraCheckEditor2.Text = "Passwort speichern"
        '
        'UltraLabel6
        '
        Me.UltraLabel6.Location = New System.Drawing.Point(27, 251)
        Me.UltraLabel6.Name = "UltraLabel6"
        Me.UltraLabel6.Size = New System.Drawing.Size(392, 42)
        Me.UltraLabel6.TabIndex = 25
        Me.UltraLabel6.Text = "Zum Sichten und Anbinden von Dokumnten wird immer der Internet Explorer verwendet"
        '
        'UltraCheckEditor3
        '
        Me.UltraCheckEditor3.Location = New System.Drawing.Point(27, 28)
        Me.UltraCheckEditor3.Name = "UltraCheckEditor3"
        Me.UltraCheckEditor3.Size = New System.Drawing.Size(392, 22)
        Me.UltraCheckEditor3.TabIndex = 22
        Me.UltraCheckEditor3.Text = "Verweise in Juris-Datenbanken ermöglichen"
        '
        'UltraLabel7
        '
        Me.UltraLabel7.AutoSize = True
        Me.UltraLabel7.Location = New System.Drawing.Point(27, 71)
        Me.UltraLabel7.Name = "UltraLabel7"
        Me.UltraLabel7.Size = New System.Drawing.Size(161, 14)
        Me.UltraLabel7.TabIndex = 21
        Me.UltraLabel7.Text = "Dieses Juris-Konto verwenden:"
        '
        'UltraTextEditor3
        '
        Me.UltraTextEditor3.Location = New System.Drawing.Point(113, 169)
        Me.UltraTextEditor3.Name = "UltraTextEditor3"
        Me.UltraTextEditor3.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.UltraTextEditor3.Size = New System.Drawing.Size(253, 21)
        Me.UltraTextEditor3.TabIndex = 32
        '
        'UltraLabel8
        '
        Me.UltraLabel8.AutoSize = True
        Me.UltraLabel8.Location = New System.Drawing.Point(27, 169)
        Me.UltraLabel8.Name = "UltraLabel8"
        Me.UltraLabel8.Size = New System.Drawing.Size(54, 14)
        Me.UltraLabel8.TabIndex = 31
        Me.UltraLabel8.Text = "Passwort:"
        '
        'UltraLabel9
        '
        Me.UltraLabel9.AutoSize = True
        Me.UltraLabel9.Location = New System.Drawing.Point(113, 136)
        Me.UltraLabel9.Name = "UltraLabel9"
        Me.UltraLabel9.Size = New System.Drawing.Size(152, 14)
        Me.UltraLabel9.TabIndex = 30
        Me.UltraLabel9.Text = "Hauptkennung.Unterkennung"
        '
        'UltraTextEditor4
        '
        Me.UltraTextEditor4.Location = New System.Drawing.Point(113, 107)
        Me.UltraTextEditor4.Name = "UltraTextEditor4"
        Me.UltraTextEditor4.Size = New System.Drawing.Size(253, 21)
        Me.UltraTextEditor4.TabIndex = 29
        '
        'UltraLabel10
        '
        Me.UltraLabel10.AutoSize = True
        Me.UltraLabel10.Location = New System.Drawing.Point(27, 107)
        Me.UltraLabel10.Name = "UltraLabel10"
        Me.UltraLabel10.Size = New System.Drawing.Size(53, 14)
        Me.UltraLabel10.TabIndex = 28
        Me.UltraLabel10.Text = "Kennung:"
        '
        'UltraCheckEditor4
        '
        Me.UltraCheckEditor4.Location = New System.Drawing.Point(27, 299)
        Me.UltraCheckEditor4.Name = "UltraCheckEditor4"
        Me.UltraCheckEditor4.Size = New System.Drawing.Size(392, 41)
        Me.UltraCheckEditor4.TabIndex = 27
        Me.UltraCheckEditor4.Text = "Zum Öffnen angebundener Dokumente Standard-Browser verwenden (nicht automatisch a" & _
            "nmelden)"
        '
        'UltraCheckEditor5
        '
        Me.UltraCheckEditor5.Location = New System.Drawing.Point(113, 198)
        Me.UltraCheckEditor5.Name = "UltraCheckEditor5"
        Me.UltraCheckEditor5.Size = New System.Drawing.Size(253, 22)
        Me.UltraCheckEditor5.TabIndex = 26
        Me.UltraCheckEditor5.Text = "Passwort speichern"
        '
        'UltraLabel11
        '
        Me.UltraLabel11.Location = New System.Drawing.Point(27, 251)
        Me.UltraLabel11.Name = "UltraLabel11"
        Me.UltraLabel11.Size = New System.Drawing.Size(392, 42)
        Me.UltraLabel11.TabIndex = 25
        Me.UltraLabel11.Text = "Zum Sichten und Anbinden von Dokumnten wird immer der Internet Explorer verwendet"
        '
        'UltraCheckEditor6
        '
        Me.UltraCheckEditor6.Location = New System.Drawing.Point(27, 28)
        Me.UltraCheckEditor6.Name = "UltraCheckEditor6"
        Me.UltraCheckEditor6.Size = New System.Drawing.Size(392, 22)
        Me.UltraCheckEditor6.TabIndex = 22
        Me.UltraCheckEditor6.Text = "Verweise in Juris-Datenbanken ermöglichen"
        '
        'UltraLabel12
        '
        Me.UltraLabel12.AutoSize = True
        Me.UltraLabel12.Location = New System.Drawing.Point(27, 71)
        Me.UltraLabel12.Name = "UltraLabel12"
        Me.UltraLabel12.Size = New System.Drawing.Size(161, 14)
        Me.UltraLabel12.TabIndex = 21
        Me.UltraLabel12.Text = "Dieses Juris-Konto verwenden:"
        '
        '_OptionsForm_Toolbars_Dock_Area_Left
        '
        Me._OptionsForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._OptionsForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._OptionsForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._OptionsForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._OptionsForm_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 4
        Me._OptionsForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 24)
        Me._OptionsForm_Toolbars_Dock_Area_Left.Name = "_OptionsForm_Toolbars_Dock_Area_Left"
        Me._OptionsForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(4, 482)
        Me._OptionsForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.UltraToolbarsManager1.Office2007UICompatibility = False
        Me.UltraToolbarsManager1.Ribbon.ApplicationMenu.Visible = False
        Appearance16.FontData.BoldAsString = "False"
        Appearance16.TextHAlignAsString = "Left"
        Me.UltraToolbarsManager1.Ribbon.CaptionAreaAppearance = Appearance16
        Me.UltraToolbarsManager1.Ribbon.IsMinimized = True
        Me.UltraToolbarsManager1.Ribbon.QuickAccessToolbar.Visible = False
        Me.UltraToolbarsManager1.Ribbon.Visible = True
        Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
        '
        '_OptionsForm_Toolbars_Dock_Area_Right
        '
        Me._OptionsForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._OptionsForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._OptionsForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._OptionsForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._OptionsForm_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 4
        Me._OptionsForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(713, 24)
        Me._OptionsForm_Toolbars_Dock_Area_Right.Name = "_OptionsForm_Toolbars_Dock_Area_Right"
        Me._OptionsForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(4, 482)
        Me._OptionsForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_OptionsForm_Toolbars_Dock_Area_Top
        '
        Me._OptionsForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._OptionsForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._OptionsForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._OptionsForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._OptionsForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._OptionsForm_Toolbars_Dock_Area_Top.Name = "_OptionsForm_Toolbars_Dock_Area_Top"
        Me._OptionsForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(717, 24)
        Me._OptionsForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_OptionsForm_Toolbars_Dock_Area_Bottom
        '
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 4
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 506)
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.Name = "_OptionsForm_Toolbars_Dock_Area_Bottom"
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(717, 4)
        Me._OptionsForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'OptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(717, 510)
        Me.Controls.Add(Me.OptionsForm_Fill_Panel)
        Me.Controls.Add(Me._OptionsForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._OptionsForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._OptionsForm_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._OptionsForm_Toolbars_Dock_Area_Bottom)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.InboxControlStyler.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("Passiv", Infragistics.Win.DefaultableBoolean.Default))
        Me.Text = "Einstellungen"
        Me.PathsAndFoldersPage.ResumeLayout(False)
        CType(Me.PathsAndFoldersGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PathsAndFoldersGroupBox.ResumeLayout(False)
        Me.PathsAndFoldersGroupBox.PerformLayout()
        CType(Me.IconFolderPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExportFolderKeepDaysValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExportFolderPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileInboxFolderPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MailInboxFolderPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackupFolderPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BackupFolderOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LanguagePage.ResumeLayout(False)
        CType(Me.LanguageGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LanguageGroupBox.ResumeLayout(False)
        CType(Me.LanguagesSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StructurePropsPage.ResumeLayout(False)
        CType(Me.StructurePropsGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StructurePropsGroupBox.ResumeLayout(False)
        Me.StructurePropsGroupBox.PerformLayout()
        CType(Me.gbNewProjectProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbNewProjectProperties.ResumeLayout(False)
        CType(Me.StrucDefSettingsWarningImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocsFolderPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocsFolderOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WarningsAndQuestionsPage.ResumeLayout(False)
        CType(Me.MessagesAndRecallsPageGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MessagesAndRecallsPageGroupBox.ResumeLayout(False)
        CType(Me.MessageRecallsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OtherOptionsPage.ResumeLayout(False)
        CType(Me.OtherOptionsGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OtherOptionsGroupBox.ResumeLayout(False)
        CType(Me.SearchEngineEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UIMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HtmlEditorPasteMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.JurisPage.ResumeLayout(False)
        CType(Me.JurisGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.JurisGroupBox.ResumeLayout(False)
        Me.JurisGroupBox.PerformLayout()
        CType(Me.JurisPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JurisLogin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl1.ResumeLayout(False)
        CType(Me.DBServerGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DBServerGroupBox.ResumeLayout(False)
        Me.DBServerGroupBox.PerformLayout()
        CType(Me.CreateNewProjectMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBAuth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBLogin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        CType(Me.LinkingGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LinkingGroupBox.ResumeLayout(False)
        Me.LinkingGroupBox.PerformLayout()
        CType(Me.UltraTabStripControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropertiesSectionsTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PropertiesTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PropertiesTabs.ResumeLayout(False)
        CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsForm_Fill_Panel.ResumeLayout(False)
        CType(Me.UltraTextEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTextEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTextEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTextEditor4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
