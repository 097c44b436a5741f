' Localizes the options dialog on load, fills its controls from the stored options, and keeps the
' section tree and the tab pages in step. The load handler sets every caption, hides sections the
' user may not access, and enables the current-structure node only with an open database
' connection. It then writes and reads the options, loads the settings, and selects the paths
' section, which runs the AfterSelect handler. The selection handlers share CurrentNodeKey, the
' key of the last leaf section shown. It lets a click on a category node fall back to that leaf,
' and it tells which structure page to store before the tab changes. Option Compare Text makes the
' key comparisons and Select Case here case-insensitive.
Option Compare Text

Imports System.Text


Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinSchedule

Partial Friend Class OptionsForm
    Inherits System.Windows.Forms.Form
#Region " Load "
    ''' <summary>
    ''' The hourglass is hidden in Finally, so the cursor comes back even if a caption lookup or a
    ''' settings load throws. The order of steps matters: controls are filled only after the options
    ''' have been read, and the first section is selected last, so its tab appears with values
    ''' already in place.
    ''' </summary>
    Private Sub PropertiesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        [lib].AppServices.HourglassShow()
        Try
            Text = languages.GetString(108)

            ' Nodes are looked up by key, and the same keys ("General", "Structure" and the child
            ' keys) are what the selection handlers and ShowTabForCurrentNode compare against, so
            ' renaming a key means changing it in all of those places.
            PropertiesSectionsTree.Nodes.Item("General").Text = languages.GetString(109)
            PropertiesSectionsTree.Nodes.Item("Structure").Text = languages.GetString(202)

            PropertiesSectionsTree.Nodes("General").Nodes("General_Paths").Text = languages.GetString("DlgOptsFolders")
            PropertiesSectionsTree.Nodes("General").Nodes("General_Language").Text = languages.GetString(504)
            PropertiesSectionsTree.Nodes("General").Nodes("General_Warnings").Text = languages.GetString("DlgOptsMessages")
            PropertiesSectionsTree.Nodes("General").Nodes("General_Other").Text = languages.GetString("DlgOptsOther")
            PropertiesSectionsTree.Nodes("General").Nodes("General_Attaching").Text = languages.GetString("DlgOptsLinking")

            PropertiesSectionsTree.Nodes("General").Nodes("General_DBServer").Text = languages.GetString("DlgOptsDBServer")

            PropertiesSectionsTree.Nodes("Structure").Nodes("Structure_Current").Text = languages.GetString("DlgOptsCurrentStructure")
            PropertiesSectionsTree.Nodes("Structure").Nodes("Structure_Default").Text = languages.GetString("DlgOptsNewStructure")

            ' These nodes are hidden rather than removed, so their keys still exist in the tree
            ' and ShowTabForCurrentNode keeps its cases for them.
            If mm.UserAccess.AllowGermanUi = False Then
                PropertiesSectionsTree.Nodes("General").Nodes("General_Language").Visible = False
            End If
            If mm.UserAccess.AllowJuris = False Then
                PropertiesSectionsTree.Nodes("General").Nodes("General_Juris").Visible = False
            End If

            ' ############
            ' General Page
            ' ############

            PathsAndFoldersGroupBox.Text = languages.GetString("DlgOptsFolders")
            BackupFolderLabel.Text = languages.GetString(997)
            BackupFolderOptions.Items(0).DisplayText = languages.GetString(996)
            BackupFolderOptions.Items(1).DisplayText = languages.GetString("DlgOptsUseFolder")
            MailInboxFolderLabel.Text = languages.GetString("DlgOptsEmailInbox")
            MailInboxFolderActivate.Text = languages.GetString("DlgOptsEmailInboxUse")
            FileInboxFolderLabel.Text = languages.GetString("DlgOptsFileInboxPath")
            IconFolderPathLabel.Text = languages.GetString("DlgOptsIconPath")

            ExportFolderKeepDaysLabel1.Text = languages.GetString("DlgOptsExportDelete")
            ExportFolderKeepDaysLabel2.Text = languages.GetString("DlgOptsDays")

            ExportFolderLabel.Text = languages.GetString("DlgOptsExportFolder")
            ' Lays out the row from left to right using the widths at this point, after the texts
            ' were set: 2 pixels after the first label, then 5 after the value box. For example,
            ' label left 10 and width 120 gives value left 132, and a value width of 40 puts the
            ' second label at 177.
            ExportFolderKeepDaysValue.Left = ExportFolderKeepDaysLabel1.Left + ExportFolderKeepDaysLabel1.Width + 2
            ExportFolderKeepDaysLabel2.Left = ExportFolderKeepDaysValue.Left + ExportFolderKeepDaysValue.Width + 5


            LanguageGroupBox.Text = languages.GetString(504)
            LanguageAsSystem.Text = languages.GetString(620)
            LanguagesSet.Items(0).DisplayText = languages.GetString(506)
            LanguagesSet.Items(1).DisplayText = languages.GetString(505)
            BackupCopyByExitLabel.Text = languages.GetString("DlgOptsBackup")

            DocsFolderLabel.Text = languages.GetString(115) & ":"
            DocsFolderOptions.Items(0).DisplayText = languages.GetString(116)
            DocsFolderOptions.Items(1).DisplayText = languages.GetString("DlgOptsUseFolder")

            UseFileInboxFolder.Text = languages.GetString("DlgOptsFileInboxPathUse")


            ' Every "&" is removed from the shared string, so no mnemonic underline appears on
            ' this checkbox.
            chkNewProjectHideList.Text = languages.GetString("DlgStructPropertiesHideList").Replace("&", "")
            gbNewProjectProperties.Text = languages.GetString("DlgOptsNewProjectProperties")

            StrucDefSettingsWarningLabel.Text = languages.GetString("DlgOptsStrucDefSettingsWarning")

            ' ###################
            ' Warnings Page
            ' ###################

            MessagesAndRecallsPageGroupBox.Text = languages.GetString("DlgOptsMessages")

            MessageRecallsGrid.Columns(0).HeaderText = languages.GetString("DlgOptsMessage")
            MessageRecallsGrid.Columns(1).HeaderText = languages.GetString("DlgOptsMessageShow")

            ' ###########
            ' Other Page
            ' ###########
            OtherOptionsGroupBox.Text = languages.GetString("DlgOptsOtherCaption")
            FilesConflictLabel.Text = languages.GetString("DlgOptsFileNameConflict")
            RecallTransferCompare.Text = languages.GetString("DlgOptsCompareFiles")
            RecallTransferAutoName.Text = languages.GetString("DlgOptsAutoNameFiles")

            ToolTipsLabel.Text = languages.GetString("DlgOptsToolTips")
            ShowDialogsTooltips.Text = languages.GetString("DlgOptsShowDialogsTooltips")
            ShowMenusTooltips.Text = languages.GetString("DlgOptsShowMenusTooltips")

            HtmlEditorPasteModeLabel.Text = languages.GetString("DlgOptsHTMLTextPasteMode")

            HtmlEditorPasteMode.Items(0).DisplayText = languages.GetString("DlgOptsHTMLTextPasteFullFormatting")
            HtmlEditorPasteMode.Items(1).DisplayText = languages.GetString("DlgOptsHTMLTextPastePartFormatting")
            HtmlEditorPasteMode.Items(2).DisplayText = languages.GetString("DlgOptsHTMLTextPastePlainText")

            SearchEngineLabel.Text = languages.GetString("DlgOptsSearchEngineLabel")
            SearchEngineEdit.Items(0).DisplayText = languages.GetString("DlgOptsSearchEngineLucene")
            SearchEngineEdit.Items(1).DisplayText = languages.GetString("DlgOptsSearchEngineMSIS")

            lbIconSets.Text = languages.GetString("DlgOptsIconSetsLabel")
            cbIconSet1.Text = languages.GetString("DlgOptsIconSet1")

            JurisEnabled.Text = languages.GetString(917)
            JurisAccountLabel.Text = languages.GetString(918)
            LoginLabel.Text = languages.GetString(919)
            LoginTipLabel.Text = languages.GetString(920)
            SaveJurisPassword.Text = languages.GetString(921)
            PasswordLabel.Text = languages.GetString(923)

            IEBrowserTipLabel.Text = languages.GetString(943)
            UseStandardBrowser.Text = languages.GetString(922)

            ' ##################
            ' Attaching Page
            ' ##################
            LinkingGroupBox.Text = languages.GetString("DlgOptsLinking")
            AutofolderLabel.Text = languages.GetString("DlgOptsAutofolderText")

            AutoFolderViewer.Text = languages.GetString("DlgOptsAutofolderViewer")
            AutofolderBrowser.Text = languages.GetString("DlgOptsAutofolderBrowser")
            MoveEmailToElvobexFolder.Text = languages.GetString("DlgOptsMoveEmailToNFFolder")
            ShowElvobexDesktopButton.Text = languages.GetString("DlgOptsShowNFDesktopButton")
            SaveLinkSourcePath.Text = languages.GetString("DlgOptsSaveLinkSourcePath")

            ' ##################
            ' DBServer Page
            ' ##################
            DBServerGroupBox.Text = languages.GetString("DlgOptsDBServer")
            CreateNewProjectLabel.Text = languages.GetString("DlgOptsNewProjectDest")
            CreateNewProjectMode.Items(0).DisplayText = languages.GetString("DlgOptsNewProjectFile")
            CreateNewProjectMode.Items(1).DisplayText = languages.GetString("DlgOptsNewProjectServer")
            CreateNewProjectMode.Items(2).DisplayText = languages.GetString("DlgOptsNewProjectAskMe")

            DBServerLabel.Text = languages.GetString("SqlServerAdminLblServer")
            DBAuthLabel.Text = languages.GetString("SqlServerAdminLblAuth")
            ' The list is cleared before adding, so repeated loads do not duplicate the entries.
            ' Index 0 is SQL authentication and index 1 is Windows authentication, and SQL is the
            ' starting selection.
            With DBAuth
                .Items.Clear()
                .Items.Add(languages.GetString("SqlServerAdminCboxAuthSQL"))
                .Items.Add(languages.GetString("SqlServerAdminCboxAuthWin"))
                .SelectedIndex = 0
            End With
            DBLoginLabel.Text = languages.GetString("SqlServerAdminLblLogin")
            DBPasswordLabel.Text = languages.GetString("SqlServerAdminLblPass")

            ' ##############
            ' Buttons
            ' ##############

            BackupFolderSelectButton.Text = languages.GetString(111)
            FileInboxFolderSelectButton.Text = languages.GetString(111)
            MailInboxFolderSelectButton.Text = languages.GetString(111)
            ExportFolderSelectButton.Text = languages.GetString(111)

            DocsFolderSelectButton.Text = languages.GetString(111)
            IconFolderSelectButton.Text = languages.GetString(111)
            OkButton.Text = languages.GetString(119)
            CancelButton.Text = languages.GetString(120)
            ApplyButton.Text = languages.GetString("BtnApply")

            ' This node is usable only while a database connection is open, which matches
            ' LoadAllSettings loading the current-structure settings only in that case.
            Dim param As UltraTreeNode = PropertiesSectionsTree.Nodes("Structure").Nodes("Structure_Current")
            If mm.db.ConnectionOpen = True Then
                param.Enabled = True
            Else
                param.Enabled = False
            End If

            LoadStrings()
            PropertiesSectionsTree.ExpandAll(ExpandAllType.OnlyNodesWithChildren)
            ' The options are written and then read back before LoadAllSettings, so the controls
            ' are filled from the values ReadOptions produced.
            Options.WriteOptions(True)
            Options.ReadOptions()

            ' Alle Steuerelemente initialisieren
            LoadAllSettings()

            ' Wenn die Steuerelement-Initialisierung abgeschlossen ist, wird ein Editierungsvorgang gestartet
            PropertiesSectionsTree.Nodes("General").Nodes("General_Paths").Selected = True
            ' Selecting General_Paths just above runs AfterSelect and shows the paths tab. Marking
            ' the changes as applied and disabling Apply afterwards keeps the initial fill and
            ' selection from counting as a user edit.
            ChangesApplied = True
            ApplyButton.Enabled = False

        Finally
            [lib].AppServices.HourglassHide()
        End Try

    End Sub

    ''' <summary>
    ''' InternalChange stays active for the whole load and is deactivated in Finally, so a loader
    ''' that throws cannot leave it switched on. The current-structure settings load only with an
    ''' open connection. In every other case that page keeps whatever it had.
    ''' </summary>
    Protected Sub LoadAllSettings()

        InternalChange.Activate()

        Try

            LoadGeneralSettings()
            LoadStructureDefaultSettings()
            LoadMessageRecallSettings()
            If mm.db.ConnectionOpen = True Then
                LoadCurrentStructureSettings()
            End If

        Finally

            InternalChange.Deactivate()

        End Try

    End Sub


    ''' <summary>
    ''' A click on a category node ("General" or "Structure") is turned into a selection of the leaf
    ''' remembered in CurrentNodeKey. The General children are searched first, then the Structure
    ''' children, and IndexOf returns -1 when the key is not in that group. If neither group
    ''' contains the key, the category selection goes ahead unchanged.
    ''' </summary>
    Private Sub PropertiesSectionsTree_BeforeSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.BeforeSelectEventArgs) _
        Handles PropertiesSectionsTree.BeforeSelect
        ' There is nothing to redirect when the new selection is empty.
        If e.NewSelections.Count <= 0 Then Exit Sub
        Dim selectedNode As UltraTreeNode = e.NewSelections(0)

        If selectedNode.Key = "General" Or selectedNode.Key = "Structure" Then

            If PropertiesSectionsTree.Nodes("General").Nodes.IndexOf(CurrentNodeKey) <> -1 Then
                PropertiesSectionsTree.ActiveNode = PropertiesSectionsTree.Nodes("General").Nodes(CurrentNodeKey)
                PropertiesSectionsTree.Nodes("General").Nodes(CurrentNodeKey).Selected = True
            ElseIf PropertiesSectionsTree.Nodes("Structure").Nodes.IndexOf(CurrentNodeKey) <> -1 Then
                PropertiesSectionsTree.ActiveNode = PropertiesSectionsTree.Nodes("Structure").Nodes(CurrentNodeKey)
                PropertiesSectionsTree.Nodes("Structure").Nodes(CurrentNodeKey).Selected = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps the active node's key to a tab page. Both structure nodes share StructurePropsPage and
    ''' differ only in the ShowStructureSettings argument (False for current, True for default) and
    ''' the group caption. The current-structure caption takes mm.GetTitle(True) as a format
    ''' argument. With no active node nothing happens, and any key not listed, such as a category
    ''' node, leaves the tab unchanged.
    ''' </summary>
    Private Sub ShowTabForCurrentNode()

        Dim currentNode As UltraTreeNode = PropertiesSectionsTree.ActiveNode

        If currentNode Is Nothing Then Exit Sub

        With PropertiesTabs
            Select Case currentNode.Key()
                Case "General_Paths"
                    .SelectedTab = .Tabs("PathsAndFoldersPage")
                Case "General_Language"
                    .SelectedTab = .Tabs("LanguagePage")
                Case "General_Warnings"
                    .SelectedTab = .Tabs("WarningsAndQuestionsPage")
                Case "General_Juris"
                    .SelectedTab = .Tabs("JurisPage")
                Case "General_Attaching"
                    .SelectedTab = .Tabs("LinkingPage")
                Case "General_DBServer"
                    .SelectedTab = .Tabs("DBServerPage")
                Case "General_Other"
                    .SelectedTab = .Tabs("OtherOptionsPage")

                Case "Structure_Current"
                    ShowStructureSettings(False)
                    .SelectedTab = .Tabs("StructurePropsPage")
                    StructurePropsGroupBox.Text = languages.GetString("DlgOptsCurrentStructCaption", mm.GetTitle(True))
                Case "Structure_Default"
                    ShowStructureSettings(True)
                    .SelectedTab = .Tabs("StructurePropsPage")
                    StructurePropsGroupBox.Text = languages.GetString("DlgOptsNewStructCaption")

            End Select
        End With

    End Sub

    ''' <summary>
    ''' The steps run in a fixed order. First a category click is redirected, then the page being
    ''' left is stored, then the new tab is shown, and only at the end is CurrentNodeKey updated.
    ''' </summary>
    Private Sub PropertiesSectionsTree_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles PropertiesSectionsTree.AfterSelect
        If e.NewSelections.Count <= 0 Then Exit Sub
        Dim selectedNode As UltraTreeNode = e.NewSelections(0)

        If selectedNode.Key = "General" Or selectedNode.Key = "Structure" Then

            ' Deselecting the category node keeps it from staying highlighted. Selecting the
            ' remembered leaf on the next lines raises AfterSelect again, this time for that leaf.
            selectedNode.Selected = False

            If PropertiesSectionsTree.Nodes("General").Nodes.IndexOf(CurrentNodeKey) <> -1 Then
                PropertiesSectionsTree.Nodes("General").Nodes(CurrentNodeKey).Selected = True
            ElseIf PropertiesSectionsTree.Nodes("Structure").Nodes.IndexOf(CurrentNodeKey) <> -1 Then
                PropertiesSectionsTree.Nodes("Structure").Nodes(CurrentNodeKey).Selected = True
            End If
        End If

        ' CurrentNodeKey still holds the section being left, so its structure values are stored
        ' before ShowStructureSettings loads the other set. For example, going from
        ' Structure_Default to Structure_Current calls SetStructureSettings(True), then
        ' ShowStructureSettings(False) for the active node.
        If CurrentNodeKey = "Structure_Current" Then
            SetStructureSettings(False)
        ElseIf CurrentNodeKey = "Structure_Default" Then
            SetStructureSettings(True)
        End If

        ShowTabForCurrentNode()

        ' Only leaf keys are recorded, so a category node never becomes the remembered section
        ' that the redirect falls back to.
        If selectedNode.Key <> "General" And selectedNode.Key <> "Structure" Then
            CurrentNodeKey = selectedNode.Key
        End If

    End Sub
#End Region

End Class
