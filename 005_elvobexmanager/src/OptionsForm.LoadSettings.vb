' Fills the options dialog's controls from the Options settings object and from the open project's
' options, and keeps copies of the loaded values in the form's _Old fields so later code can tell
' what the user changed. Structure settings are held in two buffered sets: StrDefSet_ fields for
' defaults of new structures and CurStrSet_ fields for the open one. Both sets share one group of
' controls. ShowStructureSettings copies a buffer into those controls and SetStructureSettings
' copies them back, so edits survive a switch between the two views only if SetStructureSettings
' runs for the view being left before ShowStructureSettings runs for the new one. The message
' recall grid is built by LoadMessageRecallSettings and read back by SaveMessageRecallSettings
' purely by row position.
Option Compare Text

Partial Friend Class OptionsForm
    Inherits System.Windows.Forms.Form

#Region "Private member"

    ' MainMgr Object

    'backup old options

#End Region ' Private member

#Region "Private Helpers"
    ''' <summary>
    ''' Copies each general option into its control and sets the Enabled state of controls that
    ''' depend on another control (language list, recall auto-name, login fields), along with _Old
    ''' snapshots for later comparison.
    ''' </summary>
    Private Sub LoadGeneralSettings()

        ' Language as System default
        If Options.UseSystemLocale Then
            ' The manual language list is editable only when the system locale is not used.
            LanguageAsSystem.Checked = True
            LanguagesSet.Enabled = False
        Else
            LanguageAsSystem.Checked = False
            LanguagesSet.Enabled = True
        End If
        LanguageAsSystem_Old = Options.UseSystemLocale

        ' LangID
        Select Case Options.LangID
            ' Any LangID other than the two listed leaves no language checked (index -1), and the
            ' same index is kept as the _Old snapshot.
            Case 407 ' German
                LanguagesSet.CheckedIndex = 1
                LanguagesSetIndex_Old = 1
            Case 409 ' English
                LanguagesSet.CheckedIndex = 0
                LanguagesSetIndex_Old = 0
            Case Else
                LanguagesSet.CheckedIndex = -1
                LanguagesSetIndex_Old = -1
        End Select

        ' Backup Folder settings
        If Options.UseBackupFolder Then
            ' Index 1 means a custom backup folder; index 0 also empties the path box, so a path
            ' from an earlier load is not left showing.
            BackupFolderOptions.CheckedIndex = 1
            BackupFolderPath.Text = Options.BackupFolder
        Else
            BackupFolderOptions.CheckedIndex = 0
            BackupFolderPath.Text = ""
        End If

        ' MailInboxFolder settings
        MailInboxFolderActivate.Checked = Options.MailInboxFolderActivate
        MailInboxFolderPath.Text = Options.MailInboxFolder
        MailInboxFolderPath_Old = Options.MailInboxFolder
        MailInboxFolderActivate_Old = Options.MailInboxFolderActivate

        ' Icon Folder
        IconFolderPath.Text = Options.TypeIconFolder
        IconFolderPath_Old = Options.TypeIconFolder

        ' File Inbox Folder
        FileInboxFolderPath.Text = Options.FileInboxFolder
        FileInboxFolderPath_Old = Options.FileInboxFolder

        ' Export Folder
        ExportFolderKeepDaysValue.Value = Options.ExportFolderKeepDays
        ExportFolderPath.Text = Options.ExportFolder

        'The toolip entries as check boxes
        ShowMenusTooltips.Checked = Options.ShowMenusTooltips
        ShowDialogsTooltips.Checked = Options.ShowDialogsTooltips
        'Backup old values of tooltips
        ShowMenusTooltips_Old = Options.ShowMenusTooltips
        ShowDialogTooltips_Old = Options.ShowDialogsTooltips

        'recall settings
        RecallTransferCompare.Checked = (Options.RecallTransferCompareValue = DialogResult.Yes)
        RecallTransferAutoName.Checked = (Options.RecallTransferAutoNameValue = DialogResult.Yes)
        ' Auto-naming is enabled only while compare is checked; a stored Yes for auto-name still
        ' shows as checked even when the box is disabled.
        If RecallTransferCompare.Checked Then
            RecallTransferAutoName.Enabled = True
        Else
            RecallTransferAutoName.Enabled = False
        End If

        ' Html Editor Paste Mode
        Select Case Options.HtmlTextPasteMode
            Case HtmlPasteMethodEnum.Text
                HtmlEditorPasteMode.CheckedIndex = 0
            Case HtmlPasteMethodEnum.Html
                HtmlEditorPasteMode.CheckedIndex = 1
            Case HtmlPasteMethodEnum.NormWord
                HtmlEditorPasteMode.CheckedIndex = 2
            Case Else
                ' An unknown paste mode falls back to index 1, the same index as Html.
                HtmlEditorPasteMode.CheckedIndex = 1
        End Select

        ' search engine
        Select Case Options.SearchEngine
            ' There is no Case Else, so an engine value outside the two listed leaves
            ' SearchEngineEdit's current index untouched, while the _Old snapshot still records
            ' the raw option.
            Case SearchEngineTypeEnum.LuceneNet
                SearchEngineEdit.CheckedIndex = 0
            Case SearchEngineTypeEnum.SqlSearch
                SearchEngineEdit.CheckedIndex = 1
        End Select
        SearchEngine_Old = Options.SearchEngine

        'icons
        cbIconSet1.Checked = Options.EnableIconSet1
        IconSet1_Old = Options.EnableIconSet1

        'juris
        JurisEnabled.Checked = Options.JurisEnabled
        JurisEnabled_Old = Options.JurisEnabled
        ' The four login controls are enabled or disabled together; their values are still loaded
        ' below even when they are disabled.
        If JurisEnabled.Checked = True Then
            JurisLogin.Enabled = True
            JurisPassword.Enabled = True
            SaveJurisPassword.Enabled = True
            UseStandardBrowser.Enabled = True
        Else
            JurisLogin.Enabled = False
            JurisPassword.Enabled = False
            SaveJurisPassword.Enabled = False
            UseStandardBrowser.Enabled = False
        End If
        JurisLogin.Text = Options.JurisLogin
        ' The password is shown only when saving it is on; otherwise the box is emptied even if a
        ' password is stored.
        If Options.JurisSavePassword = True Then
            SaveJurisPassword.Checked = True
            JurisPassword.Text = Options.JurisPassword
        Else
            SaveJurisPassword.Checked = False
            JurisPassword.Text = ""
        End If
        ' This checkbox is the inverse of JurisUseIE: it is checked when that option is False.
        UseStandardBrowser.Checked = Not (Options.JurisUseIE)

        'autofolder
        AutoFolderViewer.Checked = Options.AutoFolderEnableForViewers
        AutofolderBrowser.Checked = Options.AutoFolderEnableForBrowsers
        MoveEmailToElvobexFolder.Checked = Options.MoveEmailToElvobexFolder

        'desktop buttons
        ShowElvobexDesktopButton.Checked = Options.ElvobexDesktopButtonVisible

        SaveLinkSourcePath.Checked = Options.StoreFileSystemSource

        'Backups for change checks
        ElvobexDesktopButtonVisible_Old = Options.ElvobexDesktopButtonVisible

        'Create New Project Mode
        If Options.NewProjectDestination > 0 And Options.NewProjectDestination <= 3 Then
            ' Stored destinations 1 to 3 map to indexes 0 to 2, e.g. 3 gives index 2; 0, negatives
            ' or anything above 3 leave nothing checked.
            CreateNewProjectMode.CheckedIndex = Options.NewProjectDestination - 1
        Else
            CreateNewProjectMode.CheckedIndex = -1
        End If

        '*** settings for db server connection here
        DBServer.Text = Options.HomeServer
        If Options.SqlServerUseServerAuth = False Then
            ' Index 0 stands for server authentication, so a False flag selects index 1.
            DBAuth.SelectedIndex = 1
        Else
            DBAuth.SelectedIndex = 0

        End If
        DBLogin.Text = Options.SqlServerUser
        DBPassword.Text = Options.SqlServerPsw

    End Sub

    ''' <summary>
    ''' Loads the default structure values into the shared controls and into the StrDefSet_ buffer,
    ''' so ShowStructureSettings(True) can restore them later. The hide-list default goes only into
    ''' the buffer because ShowStructureSettings fills its checkbox.
    ''' </summary>
    Private Sub LoadStructureDefaultSettings()

        BackupCopyByExitLabel.Checked = Options.AutoSaveDefault
        StrDefSet_Autosave = Options.AutoSaveDefault
        StrDefSet_UseFileInboxFolder = Options.UseFileInboxFolderDefault

        '*** structure properties
        StrDefPropSet_HideList = Options.HideListDefault

        ' Index and path stay paired: index 0 always comes with an empty path and index 1 with the
        ' stored default folder.
        If Options.UseDocumentFolderDefault = False Then
            DocsFolderOptions.CheckedIndex = 0
            DocsFolderPath.Text = ""
            StrDefSet_DocIndex = 0
            StrDefSet_DocPath = ""
        Else
            DocsFolderOptions.CheckedIndex = 1
            DocsFolderPath.Text = Options.DocumentFolderDefault
            StrDefSet_DocIndex = 1
            StrDefSet_DocPath = Options.DocumentFolderDefault
        End If

    End Sub

    ''' <summary>
    ''' Reads the open project's options into the CurStrSet_ buffer and records _Old copies for
    ''' change checks. It writes the same controls as LoadStructureDefaultSettings, so whichever
    ''' loader runs last decides what is shown until ShowStructureSettings is called.
    ''' </summary>
    Private Sub LoadCurrentStructureSettings()


        BackupCopyByExitLabel.Checked = mm.ProjectOpts.AutoSave
        CurStrSet_Autosave = mm.ProjectOpts.AutoSave

        CurStrSet_UseFileInboxFolder = mm.ProjectOpts.UseFileInboxFolder
        CurStruc_UseFileInboxFolder_Old = mm.ProjectOpts.UseFileInboxFolder

        If mm.ProjectOpts.UseDocFolder = False Then
            DocsFolderOptions.CheckedIndex = 0
            DocsFolderPath.Text = ""
            CurStrSet_DocIndex = 0
            CurStrSet_DocPath = ""
            CurStruc_DocsFolderOptionsIndex_Old = 0
            CurStruc_DocsFolderPath_Old = ""
        Else
            DocsFolderOptions.CheckedIndex = 1
            DocsFolderPath.Text = mm.ProjectOpts.DocFolder
            CurStrSet_DocIndex = 1
            CurStrSet_DocPath = mm.ProjectOpts.DocFolder
            CurStruc_DocsFolderOptionsIndex_Old = 1
            CurStruc_DocsFolderPath_Old = mm.ProjectOpts.DocFolder
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the recall grid from scratch, pairing a localized description with a checkbox value
    ''' in each row. The row order here is the order SaveMessageRecallSettings relies on.
    ''' </summary>
    Private Sub LoadMessageRecallSettings()

        Dim height As Integer
        MessageRecallsGrid.Rows.Clear()
        MessageRecallsGrid.AutoResizeRows()

        ' The array has three slots, indexes 0 to 2, but only 0 and 1 are filled; it is
        ' overwritten before each Add.
        Dim values(2) As Object
        Dim r As DataGridViewRow
        values(0) = languages.Languages.GetString2("RecallTransferJolietWarningDescr", False, False)
        ' Each cell holds the negation of its option, so a checked box means the option is False;
        ' e.g. RecallTransferJolietWarning = True shows unchecked.
        values(1) = (Not Options.RecallTransferJolietWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallChangeStructureIdWarningDescr", False, False)
        values(1) = (Not Options.RecallChangeStructureIdWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallHyperlinkInfoDescr", False, False)
        values(1) = (Not Options.RecallHyperlinkInfo)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallAcrobatSaveDescr", False, False)
        values(1) = (Not Options.RecallAcrobatSaveWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallWordSaveDescr", False, False)
        values(1) = (Not Options.RecallWordSaveWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallWordImportWarningDescr", False, False)
        values(1) = (Not Options.RecallWordImportSaveWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallWordCommunicationHintDescr", False, False)
        values(1) = (Not Options.RecallWordCommunicationHint)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallExcelSaveDescr", False, False)
        values(1) = (Not Options.RecallExcelSaveWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallHtmlChangeWarning", False, False)
        values(1) = (Not Options.RecallHtmlChangeWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallHtmlNormalizeWarning", False, False)
        values(1) = (Not Options.RecallHtmlNormalizeWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallHtmlOrigWarning", False, False)
        values(1) = (Not Options.RecallHtmlOrigWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallMultipleStructureFileWarning", False, False)
        values(1) = (Not Options.RecallMultipleStructureFileWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallChangeDocPathWarning", False, False)
        values(1) = (Not Options.RecallChangeDocPathWarning)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallCommitTransport", False, False)
        values(1) = (Not Options.RecallCommitTransport)
        MessageRecallsGrid.Rows.Add(values)

        values(0) = languages.Languages.GetString2("RecallVistaPasteBugWarning", False, False)
        values(1) = (Not Options.RecallVistaPasteBugWarning)
        MessageRecallsGrid.Rows.Add(values)

        ' Rows are resized again after filling, so multi-line descriptions have their full height
        ' before the heights are summed below.
        MessageRecallsGrid.AutoResizeRows()

        ' The grid is sized to show every row without scrolling: header height plus each row's
        ' height plus one, e.g. a 23-pixel header and 15 rows of 22 give 23 + 330 + 1 = 354.
        height = MessageRecallsGrid.ColumnHeadersHeight
        For Each r In MessageRecallsGrid.Rows
            height += r.Height
        Next
        MessageRecallsGrid.Height = height + 1

    End Sub

    ''' <summary>
    ''' Reads the grid back by row position, starting at row 0 because r starts at zero, and negates
    ''' each checkbox again to undo the inversion made at load. Adding, removing or reordering a row
    ''' in LoadMessageRecallSettings needs the same change here.
    ''' </summary>
    Private Sub SaveMessageRecallSettings()
        Dim r As Integer
        ' A checked cell (True) stores False and an unchecked one stores True.
        Options.RecallTransferJolietWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallChangeStructureIdWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallHyperlinkInfo = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallAcrobatSaveWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallWordSaveWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallWordImportSaveWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallWordCommunicationHint = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallExcelSaveWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallHtmlChangeWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallHtmlNormalizeWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallHtmlOrigWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallMultipleStructureFileWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallChangeDocPathWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallCommitTransport = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

        Options.RecallVistaPasteBugWarning = CBool(Not MessageRecallsGrid.Rows(r).Cells(1).Value)
        r += 1

    End Sub

    ''' <summary>
    ''' Copies one of the two buffered structure sets into the shared controls. True selects the
    ''' defaults and shows the warning and the new-project group; False selects the open project's
    ''' set and hides them.
    ''' </summary>
    Private Sub ShowStructureSettings(Optional ByVal DefaultSettings As Boolean = True)
        'mind: this function is not to be used when a strucdef save attempt is made!
        Me.InternalChange.Activate()
        ' InternalChange is activated before the controls are written and deactivated in Finally,
        ' so it is released even if an assignment throws.
        Try
            If DefaultSettings Then
                StrucDefSettingsWarningImage.Visible = True
                StrucDefSettingsWarningLabel.Visible = True
                Me.DocsFolderOptions.Items(0).DisplayText = languages.Languages.GetString(116)
                Me.gbNewProjectProperties.Visible = True

                Me.BackupCopyByExitLabel.Checked = Me.StrDefSet_Autosave
                Me.DocsFolderOptions.CheckedIndex = Me.StrDefSet_DocIndex
                Me.chkNewProjectHideList.Checked = Me.StrDefPropSet_HideList
                Me.DocsFolderPath.Text = Me.StrDefSet_DocPath
                Me.UseFileInboxFolder.Checked = Me.StrDefSet_UseFileInboxFolder
            Else
                ' The first docs-folder option gets a server-specific caption only when a project
                ' is loaded over a server connection; AndAlso keeps db from being consulted when
                ' no project is loaded.
                If mm.IsProjectLoaded() AndAlso mm.db.IsServerConnection Then
                    Me.DocsFolderOptions.Items(0).DisplayText = languages.Languages.GetString("DlgOptsProjFolderServer")
                Else
                    Me.DocsFolderOptions.Items(0).DisplayText = languages.Languages.GetString(116)
                End If
                StrucDefSettingsWarningImage.Visible = False
                StrucDefSettingsWarningLabel.Visible = False
                Me.gbNewProjectProperties.Visible = False

                ' The hide-list checkbox is not set in this branch because its group is hidden for
                ' the current structure.
                Me.BackupCopyByExitLabel.Checked = Me.CurStrSet_Autosave
                Me.DocsFolderOptions.CheckedIndex = Me.CurStrSet_DocIndex
                Me.DocsFolderPath.Text = Me.CurStrSet_DocPath
                Me.UseFileInboxFolder.Checked = Me.CurStrSet_UseFileInboxFolder
            End If

            ' redraw DocsFolderPath
            Me.DocsFolderOptions.Value = Me.DocsFolderOptions.Value

        Finally
            Me.InternalChange.Deactivate()
        End Try
    End Sub


    ''' <summary>
    ''' Does the reverse of ShowStructureSettings by storing the shared controls into the buffer
    ''' chosen by DefaultSettings. Call it before switching views, so the edits made in the view
    ''' being left are kept. Only the default set records the hide-list checkbox, which matches what
    ''' ShowStructureSettings restores.
    ''' </summary>
    Private Sub SetStructureSettings(Optional ByVal DefaultSettings As Boolean = True)
        If DefaultSettings Then
            Me.StrDefSet_Autosave = Me.BackupCopyByExitLabel.Checked
            Me.StrDefSet_DocIndex = Me.DocsFolderOptions.CheckedIndex
            Me.StrDefSet_DocPath = Me.DocsFolderPath.Text
            Me.StrDefSet_UseFileInboxFolder = Me.UseFileInboxFolder.Checked
            Me.StrDefPropSet_HideList = Me.chkNewProjectHideList.Checked
        Else
            Me.CurStrSet_Autosave = Me.BackupCopyByExitLabel.Checked
            Me.CurStrSet_DocIndex = Me.DocsFolderOptions.CheckedIndex
            Me.CurStrSet_DocPath = Me.DocsFolderPath.Text
            Me.CurStrSet_UseFileInboxFolder = Me.UseFileInboxFolder.Checked
        End If
    End Sub
#End Region ' Private Helpers

End Class
