' Takes the values edited in the options dialog and pushes them into the application-wide Options
' object and the open project's settings. It then works out which settings differ from the values
' captured when the dialog was loaded, and tells the rest of the program about those differences.
' ApplyChanges drives the save: it copies the visible structure page into the
' StrDefSet_/CurStrSet_ fields through SetStructureSettings, runs the Save* methods, builds a
' ChangedProperties with GetChanges, raises the config-change event and writes the options out.
' ApplyChanges and the control event handlers share the ChangesApplied flag: the handlers clear it
' and enable the Apply button, and ApplyChanges returns at once while it is set. Option Compare
' Text makes every = comparison of strings here case-insensitive, so paths or node keys that
' differ only in letter case count as equal.
Option Compare Text

Imports elvobex.lib.DialogsBase
Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.lib.AppServices

Partial Friend Class OptionsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags, one per setting group, handed to mm.FireConfigChangeEvent. Every flag starts False,
    ''' and GetChanges raises a flag only when the matching *_Old value differs from the current
    ''' one.
    ''' </summary>
    Public Class ChangedProperties
        Public MailInboxFolderPath_Changed As Boolean
        Public MailInboxFolderActivate_Changed As Boolean
        Public FileInboxFolderPath_Changed As Boolean
        Public IconFolderPath_Changed As Boolean
        Public LanguageOptions_Changed As Boolean
        Public CurStructure_UseCustomDocsFolder_Changed As Boolean
        Public CurStructure_CustomDocsFolderPath_Changed As Boolean
        Public CurStructure_UseFileInboxFolder_Changed As Boolean
        Public ShowMenusTooltips_Changed As Boolean
        Public ShowDialogsTooltips_Changed As Boolean
        Public JurisEnabled_Changed As Boolean
        Public ElvobexDesktopButtonVisible_Changed As Boolean
        Public SearchEngine_Changed As Boolean
        Public IconSet_Changed As Boolean
        ''' <summary>
        ''' Returns a change set in which only CurStructure_UseCustomDocsFolder_Changed is True and
        ''' every other flag stays False.
        ''' </summary>
        Public Shared Function ProjectFolderChange() As ChangedProperties
            Dim Obj As New ChangedProperties
            Obj.CurStructure_UseCustomDocsFolder_Changed = True
            Return Obj
        End Function
    End Class

#Region "Settings Saving/Loading"
    ''' <summary>
    ''' Copies the general-page controls into Options without validating them; nothing reaches disk
    ''' until ApplyChanges calls Options.WriteOptions. Several settings are chosen by list position,
    ''' so reordering the items in those lists changes what gets stored.
    ''' </summary>
    Private Sub SaveGeneralSettings()
        If Me.LanguageAsSystem.Checked Then
            Options.UseSystemLocale = True
        Else
            Options.UseSystemLocale = False
        End If
        ' LangID is set only for positions 0 and 1; with no item checked (-1) or any other index,
        ' the previous LangID is kept.
        Select Case Me.LanguagesSet.CheckedIndex
            Case 1
                Options.LangID = CStr(407)
            Case 0
                Options.LangID = CStr(409)
        End Select

        ' The backup folder counts only when the second option (index 1) is chosen; otherwise the
        ' stored path is cleared together with the flag.
        If BackupFolderOptions.CheckedIndex = 1 Then
            Options.UseBackupFolder = True
            Options.BackupFolder = BackupFolderPath.Text
        Else
            Options.UseBackupFolder = False
            Options.BackupFolder = ""
        End If

        Options.MailInboxFolder = MailInboxFolderPath.Text
        Options.MailInboxFolderActivate = MailInboxFolderActivate.Checked
        Options.FileInboxFolder = FileInboxFolderPath.Text
        Options.TypeIconFolder = IconFolderPath.Text

        ' Convert.ToInt32 rounds the control's Decimal value to the nearest even integer on a tie,
        ' so 2.5 is stored as 2 and 3.5 as 4.
        Options.ExportFolderKeepDays = Convert.ToInt32(ExportFolderKeepDaysValue.Value)
        Options.ExportFolder = ExportFolderPath.Text

        Options.ShowMenusTooltips = ShowMenusTooltips.Checked
        Options.ShowDialogsTooltips = ShowDialogsTooltips.Checked

        ' The checkbox is stored as a remembered dialog answer: checked becomes DialogResult.Yes
        ' and unchecked becomes DialogResult.No.
        If RecallTransferCompare.Checked = True Then
            Options.RecallTransferCompareValue = DialogResult.Yes
        Else
            Options.RecallTransferCompareValue = DialogResult.No
        End If

        If RecallTransferAutoName.Checked = True Then
            Options.RecallTransferAutoNameValue = DialogResult.Yes
        Else
            Options.RecallTransferAutoNameValue = DialogResult.No
        End If

        ' Positions 0 to 2 map in order to the three paste methods.
        Select Case HtmlEditorPasteMode.CheckedIndex
            Case 0
                Options.HtmlTextPasteMode = HtmlPasteMethodEnum.htmlPasteNoFormat
            Case 1
                Options.HtmlTextPasteMode = HtmlPasteMethodEnum.htmlPasteKeepFontFormat
            Case 2
                Options.HtmlTextPasteMode = HtmlPasteMethodEnum.htmlPasteKeepTextFormat
            Case Else
                HtmlEditorPasteMode.CheckedIndex = 1
        End Select

        Options.EnableIconSet1 = cbIconSet1.Checked

        ' Any position other than 1, including no selection (-1), stores SearchEngineGoolag.
        Select Case SearchEngineEdit.CheckedIndex
            Case 0
                Options.SearchEngine = SearchEngineTypeEnum.SearchEngineGoolag
            Case 1
                Options.SearchEngine = SearchEngineTypeEnum.SearchEngineBlekko
            Case Else
                Options.SearchEngine = SearchEngineTypeEnum.SearchEngineGoolag
        End Select

        ' Login, password and browser choice are read only while the feature is enabled. When it
        ' is disabled, the saved password is cleared and the save-password flag is reset, while
        ' JurisLogin and JurisUseIE keep their former values.
        Options.JurisEnabled = Me.JurisEnabled.Checked
        If Options.JurisEnabled = True Then
            Options.JurisLogin = Me.JurisLogin.Text
            Options.JurisSavePassword = Me.SaveJurisPassword.Checked
            Options.JurisPassword = Me.JurisPassword.Text
            Options.JurisUseIE = Not Me.UseStandardBrowser.Checked
        Else
            Options.JurisSavePassword = False
            Options.JurisPassword = ""
        End If

        Options.AutoFolderEnableForViewers = AutoFolderViewer.Checked
        Options.AutoFolderEnableForBrowsers = AutofolderBrowser.Checked


        Options.MoveEmailToElvobexFolder = MoveEmailToElvobexFolder.Checked
        Options.ElvobexDesktopButtonVisible = ShowElvobexDesktopButton.Checked
        Options.StoreFileSystemSource = SaveLinkSourcePath.Checked

        ' Only indexes 0 to 2 are accepted, and each is shifted by one before the cast: index 0 is
        ' stored as FileOrServerEnum value 1 and index 2 as 3. With nothing checked (-1), the
        ' previous destination stays.
        If (Me.CreateNewProjectMode.CheckedIndex > -1) And (CreateNewProjectMode.CheckedIndex <= 2) Then
            Options.NewProjectDestination = CType(Me.CreateNewProjectMode.CheckedIndex + 1, FileOrServerEnum)
        End If

        Options.HomeServer = DBServer.Text
        ' Auth list index 1 stores SqlServerUseServerAuth = False; every other index, including
        ' -1, stores True.
        If Me.DBAuth.SelectedIndex = 1 Then
            Options.SqlServerUseServerAuth = False
        Else
            Options.SqlServerUseServerAuth = True
        End If
        ' Login and password text are stored whatever the auth choice is.
        Options.SqlServerUser = DBLogin.Text
        Options.SqlServerPsw = DBPassword.Text
    End Sub
    ''' <summary>
    ''' Reads the StrDefSet_/StrDefPropSet_ fields rather than the controls, so when the
    ''' default-structure page is showing, SetStructureSettings(True) must copy the page into those
    ''' fields first.
    ''' </summary>
    Private Sub SaveStructureDefaultSettings()
        'Standardstrukturvorgaben
        Options.AutoSaveDefault = StrDefSet_Autosave
        Options.UseFileInboxFolderDefault = StrDefSet_UseFileInboxFolder
        Options.HideListDefault = StrDefPropSet_HideList
        ' DocIndex 0 clears the default document folder and 1 sets it from StrDefSet_DocPath; any
        ' other value leaves both Options fields as they were.
        If StrDefSet_DocIndex = 0 Then
            Options.UseDocumentFolderDefault = False
            Options.DocumentFolderDefault = ""
        ElseIf StrDefSet_DocIndex = 1 Then
            Options.UseDocumentFolderDefault = True
            Options.DocumentFolderDefault = StrDefSet_DocPath
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the open project, writing to mm.ProjectOpts; there is no hide-list value
    ''' here. ApplyChanges calls this only while mm.db.ConnectionOpen is True.
    ''' </summary>
    Private Sub SaveCurrentStructureSettings()
        mm.ProjectOpts.AutoSave = CurStrSet_Autosave
        mm.ProjectOpts.UseFileInboxFolder = CurStrSet_UseFileInboxFolder
        If CurStrSet_DocIndex = 0 Then
            mm.ProjectOpts.UseDocFolder = False
            mm.ProjectOpts.DocFolder = ""
        ElseIf CurStrSet_DocIndex = 1 Then
            mm.ProjectOpts.UseDocFolder = True
            mm.ProjectOpts.DocFolder = CurStrSet_DocPath
        End If
    End Sub
#End Region

#Region "Shared Form Actions"
    ''' <summary>
    ''' Shows a modal folder picker without a new-folder button. It returns the chosen path, or ""
    ''' when the user cancels; callers treat "" as no change. Empty arguments leave the dialog's own
    ''' default path and description in place.
    ''' </summary>
    Private Function ShowPickupFolderDialog(Optional ByVal Desc As String = "", Optional ByVal CurrentPath As String = "") As String
        Dim Dlg As New FolderBrowserDialog()
        Dim Ret As String = ""

        Dlg.ShowNewFolderButton = False
        If Not CurrentPath = "" Then Dlg.SelectedPath = CurrentPath
        If Not Desc = "" Then Dlg.Description = Desc
        Dim DlgRet As DialogResult = ShowModalDialog(Me, Dlg)
        If DlgRet = Windows.Forms.DialogResult.OK Then Ret = Dlg.SelectedPath
        Dlg = Nothing
        Return Ret
    End Function
    ''' <summary>
    ''' Returns False at the first required path box that is empty. The backup path is required only
    ''' with option index 1, the mail-inbox path only while that inbox is active, and the docs path
    ''' only with DocsFolderOptions index 1. The icon, file-inbox and export paths are required in
    ''' every case. Only emptiness is tested, not whether the folder exists.
    ''' </summary>
    Private Function ValidatePaths() As Boolean
        If BackupFolderOptions.CheckedIndex = 1 Then
            If String.IsNullOrEmpty(BackupFolderPath.Text) Then Return False
        End If

        If MailInboxFolderActivate.Checked Then
            If String.IsNullOrEmpty(MailInboxFolderPath.Text) Then Return False
        End If

        If String.IsNullOrEmpty(IconFolderPath.Text) Then Return False
        If String.IsNullOrEmpty(FileInboxFolderPath.Text) Then Return False
        If String.IsNullOrEmpty(ExportFolderPath.Text) Then Return False

        If DocsFolderOptions.CheckedIndex = 1 Then
            If String.IsNullOrEmpty(DocsFolderPath.Text) Then Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Each flag compares a snapshot taken earlier with the current control or field value. Under
    ''' Option Compare Text, the paths C:\Docs and c:\docs compare equal and are not reported as a
    ''' change.
    ''' </summary>
    Private Function GetChanges() As ChangedProperties
        Dim Ret As New ChangedProperties

        ' Language counts as changed if either the system-locale checkbox or the selected language
        ' index differs.
        Ret.LanguageOptions_Changed = Not (Me.LanguageAsSystem_Old = Me.LanguageAsSystem.Checked) Or Not (Me.LanguagesSetIndex_Old = Me.LanguagesSet.CheckedIndex)

        Ret.MailInboxFolderActivate_Changed = Not (MailInboxFolderActivate_Old = MailInboxFolderActivate.Checked)
        Ret.MailInboxFolderPath_Changed = Not (MailInboxFolderPath_Old = MailInboxFolderPath.Text)
        Ret.FileInboxFolderPath_Changed = Not (FileInboxFolderPath_Old = FileInboxFolderPath.Text)
        Ret.IconFolderPath_Changed = Not (IconFolderPath_Old = IconFolderPath.Text)

        ' Without an open connection, the three structure flags stay False.
        If mm.db.ConnectionOpen = True Then
            ' These compare the CurStrSet_ fields, not controls, so they reflect the structure
            ' page only after SetStructureSettings has run.
            Ret.CurStructure_UseCustomDocsFolder_Changed = Not (CurStruc_DocsFolderOptionsIndex_Old = CurStrSet_DocIndex)
            Ret.CurStructure_CustomDocsFolderPath_Changed = Not (CurStruc_DocsFolderPath_Old = CurStrSet_DocPath)
            Ret.CurStructure_UseFileInboxFolder_Changed = Not (CurStruc_UseFileInboxFolder_Old = CurStrSet_UseFileInboxFolder)
        End If

        Ret.ShowMenusTooltips_Changed = Not (ShowMenusTooltips_Old = ShowMenusTooltips.Checked)
        Ret.ShowDialogsTooltips_Changed = Not (Me.ShowDialogTooltips_Old = Me.ShowDialogsTooltips.Checked)

        Ret.JurisEnabled_Changed = Not (JurisEnabled.Checked = Me.JurisEnabled_Old)

        Ret.ElvobexDesktopButtonVisible_Changed = Not (ShowElvobexDesktopButton.Checked = ElvobexDesktopButtonVisible_Old)

        ' In VB, comparison binds tighter than Not, so this reads as Not (old = current), like the
        ' bracketed forms above.
        Ret.SearchEngine_Changed = Not SearchEngine_Old = SearchEngineEdit.CheckedIndex

        Ret.IconSet_Changed = Not IconSet1_Old = cbIconSet1.Checked
        Return Ret
    End Function
    ''' <summary>
    ''' Runs the whole save. It returns at once while ChangesApplied is True, so pressing OK right
    ''' after Apply, with no edits in between, saves nothing again.
    ''' </summary>
    Private Sub ApplyChanges()
        Dim Changes As ChangedProperties

        If ChangesApplied Then Return

        ' HourglassShow is paired with HourglassHide in the Finally block, so the cursor is
        ' restored even when a save step throws.
        HourglassShow()
        Try
            ' Only the structure page currently shown is flushed from its controls into the fields
            ' read below: False targets the current project and True the defaults.
            If CurrentNodeKey = "Structure_Current" Then
                SetStructureSettings(False)
            ElseIf CurrentNodeKey = "Structure_Default" Then
                SetStructureSettings(True)
            End If
            SaveGeneralSettings()
            SaveStructureDefaultSettings()
            SaveMessageRecallSettings()

            If mm.db.ConnectionOpen Then
                SaveCurrentStructureSettings()
            End If

            Changes = GetChanges()

            ' Rebuilds this dialog's tooltips from its string table with the new setting.
            If Changes.ShowDialogsTooltips_Changed Then
                WinFormUtils.InitTooltips(Me, myStringtablePrefix, Me.OptionsToolTipManager)
            End If

            ' Listeners receive the change set before the options are written to disk.
            mm.FireConfigChangeEvent(Changes)

            ChangesApplied = True
            Options.WriteOptions(False)
            ApplyButton.Enabled = False
        Finally
            HourglassHide()
        End Try
    End Sub
    ''' <summary>
    ''' After saving, the controls are reloaded from the stored settings and the page for the
    ''' current node is shown again. The flag and button are then set again, because filling the
    ''' controls can raise their change handlers, which clear the flag and enable the button.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyButton.Click
        ApplyChanges()
        LoadAllSettings()
        ShowTabForCurrentNode()

        ChangesApplied = True
        ApplyButton.Enabled = False
    End Sub
#End Region

#Region "Form Event Handling"
#Region "Folder properties"
    ''' <summary>
    ''' The select button is usable only with the custom-folder option (index 1).
    ''' </summary>
    Private Sub BackupFolderOptions_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BackupFolderOptions.ValueChanged
        If BackupFolderOptions.CheckedIndex = 1 Then
            BackupFolderSelectButton.Enabled = True
        Else
            BackupFolderSelectButton.Enabled = False
        End If
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    ''' <summary>
    ''' The box's current text seeds the dialog; a cancelled dialog returns "" and leaves the box
    ''' unchanged.
    ''' </summary>
    Private Sub BackupFolderSelectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackupFolderSelectButton.Click
        Dim Path As String
        Path = ShowPickupFolderDialog("Wählen Sie den Ordner, in den die automatische Sicherung Ihre Dateien speichert", BackupFolderPath.Text)
        If Not Path = "" Then
            BackupFolderPath.Text = Path
        End If
    End Sub
    Private Sub MailInboxFolderSelectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MailInboxFolderSelectButton.Click
        Dim Path As String
        ' No description is passed, so the dialog keeps its default text.
        Path = ShowPickupFolderDialog("", MailInboxFolderPath.Text)
        If Not Path = "" Then
            MailInboxFolderPath.Text = Path
        End If
    End Sub
    Private Sub FileInboxFolderSelectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FileInboxFolderSelectButton.Click
        Dim Path As String
        Path = ShowPickupFolderDialog("", FileInboxFolderPath.Text)
        If Not Path = "" Then
            FileInboxFolderPath.Text = Path
        End If
    End Sub
    Private Sub IconFolderSelectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles IconFolderSelectButton.Click
        Dim Path As String
        Path = ShowPickupFolderDialog("", IconFolderPath.Text)
        If Not Path = "" Then
            IconFolderPath.Text = Path
        End If
    End Sub
    ''' <summary>
    ''' A chosen export folder is taken only after the user confirms the localized warning with OK;
    ''' Cancel keeps the old path.
    ''' </summary>
    Private Sub ExportFolderSelectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportFolderSelectButton.Click
        Dim Path As String
        Path = ShowPickupFolderDialog("", ExportFolderPath.Text)
        If Not Path = "" Then
            If MsgBox2(Me, languages.Languages.GetString("DlgOptsExportFolderWarning"), MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgOptsExportFolderWarningTitle")) = MsgBoxResult.Ok Then
                ExportFolderPath.Text = Path
            End If
        End If
    End Sub
    ''' <summary>
    ''' Setting DocsFolderPath.Text raises ValueChanged, which runs the shared structure handler
    ''' below.
    ''' </summary>
    Private Sub DocsFolderSelectButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DocsFolderSelectButton.Click
        Dim Path As String
        Path = ShowPickupFolderDialog("Es können keine Dokumente angebunden werden, die außerhalb dieses Ordners liegen.", DocsFolderPath.Text)
        If Not Path = "" Then
            DocsFolderPath.Text = Path
        End If
    End Sub
#End Region
#Region "Generall Operations"
    ''' <summary>
    ''' ApplyChanges does nothing if the settings were already applied, and the form closes either
    ''' way.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        ApplyChanges()
        Me.Close()
    End Sub
    ''' <summary>
    ''' The explicit language list is disabled while the system locale is used, but
    ''' SaveGeneralSettings still saves its selection.
    ''' </summary>
    Private Sub LanguageAsSystem_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LanguageAsSystem.CheckedChanged
        If Me.LanguageAsSystem.Checked Then
            Me.LanguagesSet.Enabled = False
        Else
            Me.LanguagesSet.Enabled = True
        End If
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
#End Region
#Region "Folder Changes"
    ''' <summary>
    ''' Each of these handlers only marks the dialog dirty: clearing ChangesApplied lets the next
    ''' ApplyChanges run, and the Apply button is enabled again.
    ''' </summary>
    Private Sub BackupFolderPath_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BackupFolderPath.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub MailInboxFolderActivate_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MailInboxFolderActivate.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub MailInboxFolderPath_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MailInboxFolderPath.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub IconFolderPath_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IconFolderPath.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub FileInboxFolderPath_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FileInboxFolderPath.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub ExportFolderKeepDaysValue_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ExportFolderKeepDaysValue.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub ExportFolderPath_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ExportFolderPath.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub LanguagesSet_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LanguagesSet.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
#End Region
#Region "Structure"
    ''' <summary>
    ''' Shared handler for five structure-page controls. It marks the dialog dirty only when a
    ''' control differs from the stored fields for the page shown, so setting a box back to its
    ''' stored value does not clear ChangesApplied by itself. The hide-list box is compared only on
    ''' the default page, and other node keys mark nothing.
    ''' </summary>
    Private Sub BackupCopyByExitLabel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackupCopyByExitLabel.AfterCheckStateChanged, UseFileInboxFolder.AfterCheckStateChanged, DocsFolderOptions.ValueChanged, DocsFolderPath.ValueChanged, chkNewProjectHideList.AfterCheckStateChanged
        Dim bDefault As Boolean
        Select Case CurrentNodeKey
            Case "Structure_Current"
                If Not (BackupCopyByExitLabel.Checked = CurStrSet_Autosave) Or Not (DocsFolderOptions.CheckedIndex = CurStrSet_DocIndex) Or Not (DocsFolderPath.Text = CurStrSet_DocPath) Or Not (UseFileInboxFolder.Checked = CurStrSet_UseFileInboxFolder) Then
                    ChangesApplied = False
                    ApplyButton.Enabled = True
                End If
            Case "Structure_Default"
                bDefault = True
                If Not (BackupCopyByExitLabel.Checked = StrDefSet_Autosave) Or Not (DocsFolderOptions.CheckedIndex = StrDefSet_DocIndex) Or Not (DocsFolderPath.Text = StrDefSet_DocPath) Or Not (UseFileInboxFolder.Checked = StrDefSet_UseFileInboxFolder) Or Not (chkNewProjectHideList.Checked = StrDefPropSet_HideList) Then
                    ChangesApplied = False
                    ApplyButton.Enabled = True
                End If
        End Select

        ' While InternalChange is active, only the dirty check above runs; the button state and
        ' the warning are skipped.
        If InternalChange.Active Then Return

        If DocsFolderOptions.CheckedIndex = 1 Then
            DocsFolderSelectButton.Enabled = True
            ' The doc-path warning appears only on the current-structure page while a project is
            ' loaded over a file connection. MessageBoxForm receives
            ' Options.RecallChangeDocPathWarning, and the recall grid is reloaded afterwards to
            ' show that setting's current state.
            If bDefault = False AndAlso (mm.IsProjectLoaded AndAlso mm.db.IsFileConnection) Then
                MessageBoxForm.DoDialog(Me, CStr(languages.Languages.GetString2("DlgChangeDocPathWarning", False, False)), MessageBoxButtons.OK, MessageBoxIcon.Information, CStr(languages.Languages.GetString2("DlgChangeDocPathWarningTitle", False, False)), Options.RecallChangeDocPathWarning, DialogResult.OK, False)
                LoadMessageRecallSettings()
            End If
        Else
            DocsFolderSelectButton.Enabled = False
        End If
    End Sub

#End Region
#Region "MessageRecall"
    ''' <summary>
    ''' Only clicks on checkbox cells in data rows count; RowIndex -1 is the DataGridView header
    ''' row.
    ''' </summary>
    Private Sub MessagesGrid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MessageRecallsGrid.CellContentClick
        If TypeOf MessageRecallsGrid.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
            If Not e.RowIndex = -1 Then
                ChangesApplied = False
                ApplyButton.Enabled = True
            End If
        End If
    End Sub
#End Region
#Region "Other Options"
    ''' <summary>
    ''' One handler serves both tooltip checkboxes.
    ''' </summary>
    Private Sub ShowMenusTooltips_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowMenusTooltips.CheckedChanged, ShowDialogsTooltips.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Auto-naming depends on compare: unchecking compare also unchecks and disables auto-name, so
    ''' SaveGeneralSettings then stores No for both.
    ''' </summary>
    Private Sub RecallTransferCompare_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RecallTransferCompare.CheckedChanged
        If RecallTransferCompare.Checked = True Then
            RecallTransferAutoName.Enabled = True
        Else
            RecallTransferAutoName.Enabled = False
            RecallTransferAutoName.Checked = False
        End If
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub RecallTransferAutoName_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RecallTransferAutoName.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' The credential controls are enabled only while the feature is on, which matches
    ''' SaveGeneralSettings reading them only in that case.
    ''' </summary>
    Private Sub JurisEnabled_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles JurisEnabled.CheckedChanged
        If JurisEnabled.Checked = True Then
            JurisLogin.Enabled = True
            JurisPassword.Enabled = True
            SaveJurisPassword.Enabled = True
            Me.UseStandardBrowser.Enabled = True
        Else
            JurisLogin.Enabled = False
            JurisPassword.Enabled = False
            SaveJurisPassword.Enabled = False
            Me.UseStandardBrowser.Enabled = False
        End If
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Shared handler for the login and password text boxes.
    ''' </summary>
    Private Sub JurisLogin_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles JurisLogin.ValueChanged, JurisPassword.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub SaveJurisPassword_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SaveJurisPassword.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub UseStandardBrowser_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles UseStandardBrowser.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    Private Sub HtmlEditorPasteMode_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HtmlEditorPasteMode.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    Private Sub AutoFolderViewer_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AutoFolderViewer.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub AutofolderBrowser_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AutofolderBrowser.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub MoveEmailToElvobexFolder_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MoveEmailToElvobexFolder.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub ShowElvobexHoverButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShowElvobexDesktopButton.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub SaveLinkSourcePath_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SaveLinkSourcePath.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Any change marks the dialog dirty, although SaveGeneralSettings stores only positions 0 to
    ''' 2.
    ''' </summary>
    Private Sub CreateNewProjectsMode_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CreateNewProjectMode.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' The database connection fields are saved straight into Options, and no ChangedProperties
    ''' flag covers them.
    ''' </summary>
    Private Sub DBServer_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DBServer.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub DBAuth_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DBAuth.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub DBLogin_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DBLogin.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    Private Sub DBPassword_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DBPassword.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub

    ''' <summary>
    ''' GetChanges reports this through SearchEngine_Changed, comparing list indexes.
    ''' </summary>
    Private Sub SearchEngineEdit_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SearchEngineEdit.ValueChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Saved as Options.EnableIconSet1 and reported through IconSet_Changed.
    ''' </summary>
    Private Sub cbIconSet1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbIconSet1.CheckedChanged
        ChangesApplied = False
        ApplyButton.Enabled = True
    End Sub
#End Region
#End Region

End Class
