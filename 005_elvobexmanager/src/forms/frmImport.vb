' A modal dialog that collects the settings for importing a Word document: the source file, what
' part of it to import (whole document, current selection or one bookmark), where the result goes,
' and whether Word styles are carried over. The constructor fills in the localized texts and then
' lays out one of three variants chosen by the target argument, preloading each choice from
' GlobalDeclarations.Options. Choosing a file, by browsing or through SourceFile, runs
' PopulateBookmarksCombo, which opens the file through Word COM automation to list its bookmarks
' and to record a non-empty selection. The caller reads the choices back through the public
' properties once the dialog returns OK. btnOK_Click checks them first and writes the source,
' placement and style choices back to Options, so the next dialog starts from them.
Option Compare Text
Option Explicit On

Imports elvobex.manager.lib.general.Types

Namespace forms
    Partial Friend Class frmImport

        ''' <summary>
        ''' Node name shown as the placement reference when importing into the current structure.
        ''' </summary>
        Private mSelectedNodeName As String
        ''' <summary>
        ''' Kept in step with the target radio buttons by their CheckedChanged handlers, so the
        ''' getter reports what the user picked last, not only the constructor argument.
        ''' </summary>
        Private mImportTarget As GlobalDeclarations.ImportTargetEnum
        ''' <summary>
        ''' Set by PopulateBookmarksCombo: True only when the opened document had a non-empty
        ''' selection in its active window.
        ''' </summary>
        Private mContainsSelection As Boolean
        ''' <summary>
        ''' Character positions of that selection in the Word document, or Nothing when there is
        ''' none.
        ''' </summary>
        Private mSelection As TextSelection


        ''' <summary>
        ''' Texts are set before the layout step because the layout only moves, hides and checks
        ''' controls. Checking chkImportStyle fires its CheckedChanged handler when the state
        ''' changes, which also checks the standard-style radio and enables both style radios.
        ''' </summary>
        Public Sub New(ByVal target As GlobalDeclarations.ImportTargetEnum, Optional ByVal selectedNodeName As String = "")
            InitializeComponent()
            mImportTarget = target
            mSelectedNodeName = selectedNodeName
            InitUITexts()
            mContainsSelection = False
            chkImportStyle.Checked = True
            Select Case target
                Case GlobalDeclarations.ImportTargetEnum.NewStruct
                    InitUITargetNewStruct()
                Case GlobalDeclarations.ImportTargetEnum.CurrentStruct
                    InitUITargetCurrentStruct()
                Case GlobalDeclarations.ImportTargetEnum.NewOrCurrentStruct
                    initUITargetCurrentOrNewStruct()
            End Select
            ' The selection choice stays unavailable until a loaded document has a selection
            ' (PopulateBookmarksCombo) or the caller sets DocContainsSelection.
            rbtnSrcSelection.Enabled = False
        End Sub

        Private Sub InitUITexts()
            Me.Text = Global.elvobex.manager.languages.Languages.GetString("frmImport")
            Me.grpSource.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportGrpSource")
            Me.lblSrcPath.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportLblSrcPath")
            Me.btnSrcBrowse.Text = Global.elvobex.manager.languages.Languages.GetString("frmExport_btnBrowse")
            Me.lblSrcImportWhat.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportLblImportWhat")
            Me.rbtnSrcCompeleteDoc.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnSrcCompeleteDoc")
            Me.rbtnSrcSelection.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnSelectedText")
            Me.rbtnSrcBookmark.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnSrcBookmark")
            Me.grpTarget.Text = Global.elvobex.manager.languages.Languages.GetString("frmExportGrpTarget")
            Me.rbtnTargetNewStruct.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnTargetNewStruct")
            Me.rbtnTargetCurrentStruct.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnTargetCurrentStruct")
            Me.lblTargetNode.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportLblTargetNode")
            Me.rbtnTargetAddAsChildNode.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnAddAsChildNode")
            Me.rbtnTargetAddBelow.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnAddBelow")
            Me.rbtnTargetReplace.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnReplce")
            Me.grpOptions.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportGrpOptions")
            Me.chkImportStyle.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportChkImportStyle")
            Me.rbtnImportStandardStyle.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnImportStandardStyle")
            Me.rbtnImportBodytextStyle.Text = Global.elvobex.manager.languages.Languages.GetString("frmImportRbtnImportBodytextStyle")
            Me.btnCancel.Text = Global.elvobex.manager.languages.Languages.GetString("frmExport_btnCancel")
        End Sub

        ''' <summary>
        ''' Layout with no target choice: the target group is hidden, and the options group and
        ''' buttons move up into its space before the form shrinks to 415x338.
        ''' </summary>
        Private Sub InitUITargetNewStruct()
            grpTarget.Visible = False
            grpOptions.Location = New Point(10, 164)
            btnOK.Location = New Point(227, 280)
            btnCancel.Location = New Point(319, 280)
            Me.Size = New Size(415, 338)

            chkImportStyle.Checked = GlobalDeclarations.Options.ImportOptionsImportWordStyle
            Select Case GlobalDeclarations.Options.ImportWhat
                Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcBookmark
                    If rbtnSrcBookmark.Enabled Then
                        rbtnSrcBookmark.Checked = True
                    Else
                        rbtnSrcCompeleteDoc.Checked = True
                    End If
                Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcCompeleteDoc
                    rbtnSrcCompeleteDoc.Checked = True
                Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcSelection
                    If rbtnSrcSelection.Enabled Then
                        rbtnSrcSelection.Checked = True
                    Else
                        rbtnSrcCompeleteDoc.Checked = True
                    End If
            End Select

            ' Whatever the saved choice, the dialog opens on the complete document with bookmarks
            ' disabled; PopulateBookmarksCombo enables the bookmark choice once a file with
            ' bookmarks is loaded. OK waits for a source path.
            chkImportStyle.Checked = GlobalDeclarations.Options.ImportOptionsImportWordStyle
            rbtnSrcCompeleteDoc.Checked = True
            cmbSrcBookmarks.Enabled = False
            rbtnSrcBookmark.Enabled = False
            btnOK.Enabled = False
        End Sub

        ''' <summary>
        ''' Layout for importing into the open structure: the panel of placement radios moves to the
        ''' top of the target group, and only the node name and placement are shown.
        ''' </summary>
        Private Sub InitUITargetCurrentStruct()
            rbtnTargetCurrentStruct.Visible = False
            pnlImportCurrentStruct.Location = New Point(6, 19)
            pnlImportCurrentStruct.Visible = True
            grpTarget.Size = New Size(384, 90)
            btnOK.Location = New Point(212, 262)
            btnCancel.Location = New Point(300, 262)
            Me.Size = New Size(408, 323)
            lblTargetSelectedNodeName.Text = mSelectedNodeName
            ' A saved placement outside the three known values falls back to AddBelow.
            Select Case GlobalDeclarations.Options.ImportTargetPlace
                Case GlobalDeclarations.ImportTargetPlaceEnum.AddAsChild
                    rbtnTargetAddAsChildNode.Checked = True
                Case GlobalDeclarations.ImportTargetPlaceEnum.AddBelow
                    rbtnTargetAddBelow.Checked = True
                Case GlobalDeclarations.ImportTargetPlaceEnum.ReplaceSelected
                    rbtnTargetReplace.Checked = True
                Case Else
                    rbtnTargetAddBelow.Checked = True
            End Select

            Select Case GlobalDeclarations.Options.ImportWhat
                Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcBookmark
                    If rbtnSrcBookmark.Enabled Then
                        rbtnSrcBookmark.Checked = True
                    Else
                        rbtnSrcCompeleteDoc.Checked = True
                    End If
                Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcCompeleteDoc
                    rbtnSrcCompeleteDoc.Checked = True
                Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcSelection
                    If rbtnSrcSelection.Enabled Then
                        rbtnSrcSelection.Checked = True
                    Else
                        rbtnSrcCompeleteDoc.Checked = True
                    End If
            End Select

            rbtnSrcCompeleteDoc.Checked = True
            cmbSrcBookmarks.Enabled = False
            rbtnSrcBookmark.Enabled = False
            btnOK.Enabled = False
        End Sub

        ''' <summary>
        ''' Layout offering both targets. The constructor calls it with mImportTarget =
        ''' NewOrCurrentStruct, so the test below is False there and the current structure is
        ''' preselected along with the saved placement.
        ''' </summary>
        Private Sub initUITargetCurrentOrNewStruct()
            lblTargetSelectedNodeName.Text = mSelectedNodeName
            If mImportTarget = GlobalDeclarations.ImportTargetEnum.NewStruct Then
                rbtnTargetNewStruct.Checked = True
            Else
                ' Checking this fires rbtnTargetCurrentStruct_CheckedChanged, which checks
                ' AddBelow and disables the options group. The Select Case that follows then
                ' applies the saved placement over that default.
                rbtnTargetCurrentStruct.Checked = True
                Select Case GlobalDeclarations.Options.ImportTargetPlace
                    Case GlobalDeclarations.ImportTargetPlaceEnum.AddAsChild
                        rbtnTargetAddAsChildNode.Checked = True
                    Case GlobalDeclarations.ImportTargetPlaceEnum.AddBelow
                        rbtnTargetAddBelow.Checked = True
                    Case GlobalDeclarations.ImportTargetPlaceEnum.ReplaceSelected
                        rbtnTargetReplace.Checked = True
                    Case Else
                        rbtnTargetAddBelow.Checked = True
                End Select

                Select Case GlobalDeclarations.Options.ImportWhat
                    Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcBookmark
                        If rbtnSrcBookmark.Enabled Then
                            rbtnSrcBookmark.Checked = True
                        Else
                            rbtnSrcCompeleteDoc.Checked = True
                        End If
                    Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcCompeleteDoc
                        rbtnSrcCompeleteDoc.Checked = True
                    Case GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcSelection
                        If rbtnSrcSelection.Enabled Then
                            rbtnSrcSelection.Checked = True
                        Else
                            rbtnSrcCompeleteDoc.Checked = True
                        End If
                End Select
            End If

            chkImportStyle.Checked = GlobalDeclarations.Options.ImportOptionsImportWordStyle
            rbtnSrcCompeleteDoc.Checked = True
            cmbSrcBookmarks.Enabled = False
            rbtnSrcBookmark.Enabled = False
            btnOK.Enabled = False
        End Sub

        ''' <summary>
        ''' Resets the bookmark and selection controls first, so a failed open leaves them disabled
        ''' rather than showing data from a previous file.
        ''' </summary>
        Private Sub PopulateBookmarksCombo(ByVal filename As String)
            cmbSrcBookmarks.Enabled = False
            cmbSrcBookmarks.Items.Clear()
            rbtnSrcBookmark.Enabled = False
            Dim wordDoc As Object = Nothing
            Dim oBookmarks As Object = Nothing
            Try
                ' Documents.Open with a file path binds to the document through Word COM automation.
                ' Every member call on these Object variables is late-bound.
                wordDoc = CreateObject("Word.Application").Documents.Open(filename)
                oBookmarks = wordDoc.Bookmarks
                ' The late-bound Bookmarks collection is enumerated through IEnumerable, and each
                ' bookmark's Name becomes a combo item in the collection's order.
                For Each b As Object In CType(oBookmarks, IEnumerable)
                    cmbSrcBookmarks.Items.Add(b.Name)
                Next
                ' And evaluates both operands, so Selection is read even when the window is not
                ' active.
                If wordDoc.ActiveWindow.Active And Not wordDoc.Application.Selection Is Nothing Then
                    If Not wordDoc.Application.Selection Is Nothing AndAlso Not String.IsNullOrEmpty(wordDoc.Application.Selection.Range.Text) Then
                        rbtnSrcSelection.Enabled = True
                        ' Example: a Word selection whose range runs from 120 to 180 gives Start =
                        ' 120 and End = 180, a 60-character span, and enables the selection
                        ' choice.
                        mSelection = New TextSelection
                        mSelection.Start = wordDoc.Application.Selection.Range.Start
                        mSelection.End = wordDoc.Application.Selection.Range.End
                        mContainsSelection = True
                    Else
                        mSelection = Nothing
                        mContainsSelection = False
                        rbtnSrcSelection.Enabled = False
                        ' With no usable selection the choice falls back to the complete document,
                        ' so ImportWhat never reports a selection that was not recorded.
                        rbtnSrcCompeleteDoc.Checked = True
                    End If
                End If
                ' The bookmark choice is offered only when the document has at least one bookmark.
                If cmbSrcBookmarks.Items.Count > 0 Then
                    cmbSrcBookmarks.Enabled = True
                    rbtnSrcBookmark.Enabled = True
                End If
            Catch ex As Exception
                ' Any COM or file error is shown as the full exception text, and the controls keep
                ' the disabled state set at the top.
                MsgBox(ex.ToString)
            Finally
                oBookmarks = Nothing
                ' A document whose window is active is left open in Word. Any other document bound
                ' by Documents.Open is closed without saving, so the file itself is not changed.
                If wordDoc IsNot Nothing AndAlso Not wordDoc.ActiveWindow.Active Then
                    wordDoc.Close(Word97.WdSaveOptions.wdDoNotSaveChanges)
                    wordDoc = Nothing
                End If
                ' Forces a garbage collection after the COM references are dropped.
                GC.Collect()
            End Try
        End Sub


#Region "Public Members"

        ''' <summary>
        ''' Positions recorded by the last PopulateBookmarksCombo run; DocContainsSelection does not
        ''' fill this.
        ''' </summary>
        Public ReadOnly Property Selection() As TextSelection
            Get
                Return mSelection
            End Get
        End Property

        ''' <summary>
        ''' Setting the path also raises txtSrcPath_TextChanged, which enables OK, and then opens
        ''' the file in Word to load its bookmarks. Assigning it therefore has the same effect as
        ''' browsing to the file.
        ''' </summary>
        Public Property SourceFile() As String
            Get
                Return txtSrcPath.Text
            End Get
            Set(ByVal value As String)
                txtSrcPath.Text = value
                Me.PopulateBookmarksCombo(value)
            End Set
        End Property

        ''' <summary>
        ''' Tested in order complete document, then selection. If neither is checked the result is
        ''' the bookmark choice, and the name is read from BookmarkName.
        ''' </summary>
        Public ReadOnly Property ImportWhat() As GlobalDeclarations.ImportWhatEnum
            Get
                If rbtnSrcCompeleteDoc.Checked Then
                    Return GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcCompeleteDoc
                ElseIf rbtnSrcSelection.Checked Then
                    Return GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcSelection
                Else
                    Return GlobalDeclarations.ImportWhatEnum.frmImportRbtnSrcBookmark
                End If
            End Get
        End Property

        Public ReadOnly Property BookmarkName() As String
            Get
                ' btnOK_Click refuses a bookmark import while no item is selected, so after OK
                ' this holds a name whenever ImportWhat is the bookmark choice.
                Return CStr(cmbSrcBookmarks.SelectedItem)
            End Get
        End Property

        Public Property ImportTarget() As GlobalDeclarations.ImportTargetEnum
            Get
                Return Me.mImportTarget
            End Get
            Set(ByVal value As GlobalDeclarations.ImportTargetEnum)
                ' Checking a radio runs its CheckedChanged handler. For CurrentStruct that handler
                ' first checks AddBelow, and the next lines then override it with AddAsChild,
                ' which is the final placement.
                Me.mImportTarget = value
                If value = GlobalDeclarations.ImportTargetEnum.NewStruct Then
                    rbtnTargetNewStruct.Checked = True
                Else
                    rbtnTargetCurrentStruct.Checked = True
                    rbtnTargetAddAsChildNode.Checked = True
                    lblTargetSelectedNodeName.Text = mSelectedNodeName
                End If
            End Set
        End Property

        Public Property ImportWhere() As GlobalDeclarations.ImportTargetPlaceEnum
            Get
                ' When none of the three placement radios is checked, the getter ends without a
                ' Return and yields the enum's default value.
                If rbtnTargetAddAsChildNode.Checked Then
                    Return GlobalDeclarations.ImportTargetPlaceEnum.AddAsChild
                ElseIf rbtnTargetAddBelow.Checked Then
                    Return GlobalDeclarations.ImportTargetPlaceEnum.AddBelow
                ElseIf rbtnTargetReplace.Checked Then
                    Return GlobalDeclarations.ImportTargetPlaceEnum.ReplaceSelected
                End If
            End Get
            Set(ByVal value As GlobalDeclarations.ImportTargetPlaceEnum)
                ' A value other than the three known ones leaves the current radio selection
                ' unchanged.
                If value = GlobalDeclarations.ImportTargetPlaceEnum.AddAsChild Then
                    rbtnTargetAddAsChildNode.Checked = True
                ElseIf value = GlobalDeclarations.ImportTargetPlaceEnum.AddBelow Then
                    rbtnTargetAddBelow.Checked = True
                ElseIf value = GlobalDeclarations.ImportTargetPlaceEnum.ReplaceSelected Then
                    rbtnTargetReplace.Checked = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reports the check box even while the options group is disabled, as it is for
        ''' current-structure imports.
        ''' </summary>
        Public Property ImportTextFormating() As Boolean
            Get
                Return chkImportStyle.Checked
            End Get
            Set(ByVal value As Boolean)
                chkImportStyle.Checked = value
            End Set
        End Property

        Public Property StyleToImport() As GlobalDeclarations.StyleToImportEnum
            Get
                If rbtnImportStandardStyle.Checked Then
                    Return GlobalDeclarations.StyleToImportEnum.frmImportRbtnImportStandardStyle
                Else
                    Return GlobalDeclarations.StyleToImportEnum.frmImportRbtnImportBodytextStyle
                End If
            End Get
            Set(ByVal value As GlobalDeclarations.StyleToImportEnum)
                ' Every value other than the standard style selects the body-text style.
                If value = GlobalDeclarations.StyleToImportEnum.frmImportRbtnImportStandardStyle Then
                    rbtnImportStandardStyle.Checked = True
                Else
                    rbtnImportBodytextStyle.Checked = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only enables or disables the current-structure target choice; it checks neither radio.
        ''' </summary>
        Public WriteOnly Property IsConectionOpen() As Boolean
            Set(ByVal value As Boolean)
                rbtnTargetCurrentStruct.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Only enables the selection radio; it records no selection range, so Selection may still
        ''' be Nothing.
        ''' </summary>
        Public WriteOnly Property DocContainsSelection() As Boolean
            Set(ByVal value As Boolean)
                rbtnSrcSelection.Enabled = value
            End Set
        End Property
#End Region

#Region "Events"
        Private Sub btnSrcBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSrcBrowse.Click
            Dim dlg As New OpenFileDialog
            ' The filter alternates a localized description with its patterns, giving one entry
            ' for .doc and one for .docx/.docm.
            dlg.Filter = Global.elvobex.manager.languages.Languages.GetString("MSWordDocument") & " (*.doc) | *.doc; | " + Global.elvobex.manager.languages.Languages.GetString("MSWord2007Doc") + " (*.docx;*.docm) | *.docx;*.docm;"
            dlg.InitialDirectory = GlobalDeclarations.Options.WorkingFolderW2S
            If elvobex.lib.AppServices.ShowModalDialog(Me, dlg) = Windows.Forms.DialogResult.OK Then
                txtSrcPath.Text = dlg.FileName
                Me.PopulateBookmarksCombo(dlg.FileName)
                ' FileName is non-empty after OK, so this puts the caret before the last character
                ' and keeps the end of a long path in view.
                txtSrcPath.SelectionStart = txtSrcPath.Text.Length - 1
                ' Remembers the folder so the next browse opens there.
                GlobalDeclarations.Options.WorkingFolderW2S = System.IO.Path.GetDirectoryName(dlg.FileName)
            End If
        End Sub


        ''' <summary>
        ''' Deaktiviert bzw aktiviert den Bereich zum Import von TextForatierung auf Grund dessen ob oder ob nicht 
        ''' der Benutzer den Text aus WordFormatierung übernehmen will
        ''' </summary>
        Private Sub chkImportStyle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkImportStyle.CheckedChanged
            ' Turning style import on always resets to the standard style. Turning it off only
            ' disables both radios, and they keep their last check.
            If chkImportStyle.Checked Then
                rbtnImportStandardStyle.Checked = True
                rbtnImportBodytextStyle.Checked = False
            End If
            rbtnImportStandardStyle.Enabled = chkImportStyle.Checked
            rbtnImportBodytextStyle.Enabled = chkImportStyle.Checked
        End Sub

        Private Sub rbtnTargetNewStruct_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTargetNewStruct.CheckedChanged
            If rbtnTargetNewStruct.Checked Then
                mImportTarget = GlobalDeclarations.ImportTargetEnum.NewStruct
                chkImportStyle.Checked = True 'HACK da wenn man new strukt neue importiert dann auch immer style importieren
                ' OK is available for a new structure only once a source path has been entered.
                If Not String.IsNullOrEmpty(txtSrcPath.Text) Then
                    btnOK.Enabled = True
                Else
                    btnOK.Enabled = False
                End If
            End If
            ' Placement options apply only to the current structure, so the panel is disabled
            ' while a new structure is chosen.
            pnlImportCurrentStruct.Enabled = Not rbtnTargetNewStruct.Checked
        End Sub

        Private Sub rbtnTargetCurrentStruct_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnTargetCurrentStruct.CheckedChanged
            If rbtnTargetCurrentStruct.Checked Then
                mImportTarget = GlobalDeclarations.ImportTargetEnum.CurrentStruct
                ' Switching to the current structure resets the placement to AddBelow; a caller or
                ' layout routine that needs another placement must set it after this.
                rbtnTargetAddBelow.Checked = True
                If Not String.IsNullOrEmpty(txtSrcPath.Text) Then
                    btnOK.Enabled = True
                Else
                    btnOK.Enabled = False
                End If
            End If
            ' Style options are not offered when importing into the current structure.
            grpOptions.Enabled = Not rbtnTargetCurrentStruct.Checked
        End Sub

        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            ' Or evaluates both sides; File.Exists returns False for an empty path, so an empty
            ' box shows the invalid-path message.
            If String.IsNullOrEmpty(txtSrcPath.Text) Or Not System.IO.File.Exists(txtSrcPath.Text) Then
                MessageBox.Show(languages.Languages.GetString("importInvalidSrcPath"), Global.elvobex.manager.languages.Languages.GetString("importCloseStructMsgTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            If rbtnSrcBookmark.Checked And cmbSrcBookmarks.SelectedItem Is Nothing Then
                MessageBox.Show(languages.Languages.GetString("importInvalidBookmark"), Global.elvobex.manager.languages.Languages.GetString("importCloseStructMsgTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Only the source choice, placement and style flag are saved; StyleToImport and the
            ' target are not.
            GlobalDeclarations.Options.ImportWhat = Me.ImportWhat
            GlobalDeclarations.Options.ImportTargetPlace = Me.ImportWhere
            GlobalDeclarations.Options.ImportOptionsImportWordStyle = Me.ImportTextFormating
            ' Setting DialogResult on a modally shown form closes it, and the caller then reads
            ' the properties.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End Sub

        ''' <summary>
        ''' Clicking the enabled combo switches the source to the bookmark choice, so picking a name
        ''' does not also need the radio.
        ''' </summary>
        Private Sub cmbSrcBookmarks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSrcBookmarks.Click
            If cmbSrcBookmarks.Enabled Then
                rbtnSrcBookmark.Checked = True
            End If
        End Sub

        Private Sub txtSrcPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSrcPath.TextChanged
            ' The tooltip shows the full path, which may not fit in the box.
            ToolTip1.SetToolTip(Me.txtSrcPath, Me.txtSrcPath.Text)
            ' Typing or setting a path enables OK, but clearing it does not disable OK again.
            ' btnOK_Click still rejects an empty path.
            If Not String.IsNullOrEmpty(txtSrcPath.Text) Then
                btnOK.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' Only processes pending window messages; no import settings are saved on cancel.
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            Application.DoEvents()
        End Sub

#End Region

    End Class
End Namespace
