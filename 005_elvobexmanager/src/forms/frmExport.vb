' Collects a user's export settings in a modal dialog: HTML or Word format, the complete structure
' or the selected nodes, a new or an existing Word document as target, and for Word a bookmark
' name and position, heading level and option check boxes. The constructor sets captions and
' defaults from Options through InitUI, then disables the Word-only controls when Word is not
' detected and keeps their bounds for the hover tooltips. The CheckedChanged handlers keep the
' dependent controls consistent, and browsing an existing document opens it through Word to list
' its bookmarks. btnOK_Click validates the choices, asks for a save path for a new document,
' writes the defaults back to Options and closes with OK, after which the caller reads the results
' through the read-only properties.
Option Compare Text
Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.apps
Namespace forms
Friend Class frmExport
    ''' <summary>
    ''' Default bookmark name used while the complete structure is the export scope.
    ''' </summary>
    Dim structureTitle As String
    ''' <summary>
    ''' Default bookmark name used while the selected nodes are the export scope.
    ''' </summary>
    Dim selectedNodeName As String
    ''' <summary>
    ''' The three rectangles are only filled when Word is missing; otherwise they stay empty and the
    ''' mouse move handlers never show a tooltip.
    ''' </summary>
    Dim rectBookmark As Rectangle
    Dim rectRbtnWord As Rectangle
    Dim rectRbtnExistingDoc As Rectangle
    Dim isWordInstalled As Boolean
    ''' <summary>
    ''' Set by PopulateBookmarksCombo when the browsed file could not be read; btnBrowse_Click and
    ''' btnOK_Click both check it.
    ''' </summary>
    Dim wordDocAlreadyOpen As Boolean = False

    'Konstruktor
    Sub New(ByVal structTitle As String, ByVal selectedNode As String, ByVal exportSelectedNode As Boolean)
        MyBase.New()
        Me.InitializeComponent()

        'StructureTitle setzen
        If Not String.IsNullOrEmpty(structTitle) Then
            structureTitle = structTitle
        Else
            ' Without a title, the short date of the current culture becomes the name, with any
            ' dots turned into underscores; other separators are kept as they are.
            structureTitle = "exp_" & Date.Now.ToShortDateString.Replace("."c, "_"c)
        End If

        'selected Node setzen
        selectedNodeName = selectedNode

        'Buttons etc. mit Sprache Belegen
        Me.InitUI()

        'testen, ob MS Word installiert ist
        If elvobex.manager.apps.WordExchange.IsWordInstalled Then
            ' InitUI has already run, so its captions and defaults are in place before any control
            ' is disabled below.
            isWordInstalled = True
        Else
            'den Export nach Word nicht zulassen, evtl. alle entsprechenden Dialogelemente deaktivieren
            '"Microsoft Word" Radiobutton
            Me.rbtnHtml.Checked = True
            Me.rbtnWord.Enabled = False
            ' Bounds are in the coordinates of the control's parent, which is what the matching
            ' MouseMove handler compares against.
            Me.rectRbtnWord = Me.rbtnWord.Bounds
            'Bookmarkbereich
            Me.grpBookmark.Enabled = False
            Me.rectBookmark = Me.grpBookmark.Bounds
            'Radio Button Existing Document
            Me.rbtnExistingDoc.Enabled = False
            Me.rectRbtnExistingDoc = Me.rbtnExistingDoc.Bounds
            'Variable setzen
            isWordInstalled = False
        End If

        'Kontrolle, ob das selektierte Element gesetzt werden soll
        If exportSelectedNode Then
            ' Setting the scope only now runs the scope handlers while grpBookmark is in its final
            ' enabled state, so the bookmark name is filled only when Word export is possible.
            rbtnSelectedNodes.Checked = True
        Else
            rbtnCompeleteStruct.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Loads every caption from Languages and each default from Options; checking a format radio
    ''' here already runs its CheckedChanged handler before the scope radios are set.
    ''' </summary>
    Private Sub InitUI()
        'overall UI init stuff goes here

        'the Form itself
        Me.Text = Languages.GetString("frmExport")

        'grpExportFormat
        Me.grpExportFormat.Text = Languages.GetString("frmExport_grpExportFormat")
        '    groupBox 1
        Me.rbtnWord.Text = Languages.GetString("frmExport_rbtnWord")
        Me.rbtnHtml.Text = Languages.GetString("frmExport_rbtnHTML")

        'Defaultvalue setzen
        Select Case Options.ExportFormat
            Case ExportFormatEnum.ExportToHtml
                Me.rbtnHtml.Checked = True
            Case ExportFormatEnum.ExportToOfficeWord
                Me.rbtnWord.Checked = True
        End Select

        'grpExportWhat
        Me.grpExportWhat.Text = Languages.GetString("frmExport_grpExportWhat")
        '    radio1
        Me.rbtnCompeleteStruct.Text = Languages.GetString("frmExport_rbtnCompeleteStruct")
        '   radio2
        Me.rbtnSelectedNodes.Text = Languages.GetString("frmExport_rbtnSelectedNodes")

        'grpTarget
        Me.grpTarget.Text = Languages.GetString("frmExport_grpTarget")
        '    label1
        Me.lblPath.Text = Languages.GetString("frmExport_lblPath")
        '    button1
        Me.btnBrowse.Text = Languages.GetString("frmExport_btnBrowse")
        '    radio1
        Me.rbtnExistingDoc.Text = Languages.GetString("frmExport_rbtnExistingDoc")
        '    radio2
        Me.rbtnNewDoc.Text = Languages.GetString("frmExport_rbtnNewDoc")

        'Bookmark
        Me.grpBookmark.Text = Languages.GetString("frmExport_grpBookmark")
        '    label1
        Me.lblExistingBookmarks.Text = Languages.GetString("frmExport_lblExistingBookmarks")
        '    label2
        Me.lblBookmarkName.Text = Languages.GetString("frmExport_lblBookmarkName")
        '    radio2
        Me.rbtnAddToEnd.Text = Languages.GetString("frmExport_rbtnAddToEnd")
        '    radio3
        Me.rbtnReplaceBookmark.Text = Languages.GetString("frmExport_rbtnReplaceBookmark")
        '    radio4
        Me.rbtnAfterBookmark.Text = Languages.GetString("frmExport_rbtnAfterBookmark")
        '    radio5
        Me.rbtnBeforeBookmark.Text = Languages.GetString("frmExport_rbtnBeforeBookmark")

        'Options
        Me.grpOptions.Text = Languages.GetString("frmExport_grpOptions")
        '   chckbx1
        Me.chkOpenAfterExport.Text = Languages.GetString("frmExport_chkOpenAfterExport")
        Me.chkOpenAfterExport.Checked = Options.ExportOptionsOpenAfterExport
        '   chckbx2
        Me.chkExportStyle.Text = Languages.GetString("frmExport_chkExportStyle")
        Me.chkExportStyle.Checked = Options.ExportOptionsExportStructStyle
        '   chckbx3
        Me.chkExportAttachments.Text = Languages.GetString("frmExport_chkExportAttachments")
        Me.chkExportAttachments.Checked = Options.ExportOptionsExportAttachments

        '   chckbx4
        Me.chkExportText.Text = Languages.GetString("frmExport_chkExportText")
        Me.chkExportText.Checked = Options.ExportOptionsExportText

        'Buttons
        Me.btnCancel.Text = Languages.GetString("frmExport_btnCancel")
        Me.btnOK.Text = Languages.GetString("frmExport_btnOK")

        Dim i As Integer
        ' Item at index i - 1 holds heading level i, which HeadingLevel reverses by adding 1.
        For i = 1 To 9
            Me.cmbHeadingLevel.Items.Add(i)
        Next
        Me.lblHeadingLevel.Text = Languages.GetString("frmExport_lblHeadingLevel")

        'the combobox could be moved a little bit to the right for different languages
        If (Options.LangID.Equals("409")) Then
            ' Only the "409" language ID moves the combo box to a fixed position; all other IDs
            ' keep the designer layout.
            Me.cmbHeadingLevel.Location = New System.Drawing.Point(117, 23)
        End If

        'set the default setting for the heading level
        cmbHeadingLevel.SelectedIndex = Options.ExportOptionsHeadingLevel - 1

    End Sub

    ''' <summary>
    ''' Fills cmbExistingBookmarks with the bookmark names of a Word file and records in
    ''' wordDocAlreadyOpen whether the file could be read at all.
    ''' </summary>
    Private Sub PopulateBookmarksCombo(ByVal filename As String)
        Dim doc As Object = Nothing
        Dim docbook As Object
        Dim bk As Object

        ' For a missing file only a message is shown; the combo box and wordDocAlreadyOpen keep
        ' their earlier state.
        If Not File.Exists(filename) Then
            AppServices.MsgBox2(Me, Languages.GetString("frmExport_FileNotFound"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Languages.GetString("frmExport"))

        Else
            Try
                ' A file that cannot be opened for reading is reported as open and is not loaded
                ' into Word.
                If IsFileOpen(filename) Then
                    elvobex.lib.AppServices.MsgBox2(Me, Languages.GetString("frmExport_DocumentIsOpen"), 48, Languages.GetString("frmExport"))
                    ' set the variable
                    Me.wordDocAlreadyOpen = True
                Else
                    ' The document is bound late through COM, so Bookmarks and Name are resolved
                    ' at run time. Its names replace those of a document browsed before.
                    doc = CreateObject("Word.Application").Documents.Open(filename)
                    Me.wordDocAlreadyOpen = False
                    Me.cmbExistingBookmarks.Items.Clear()

                    docbook = doc.Bookmarks
                    For Each bk In docbook
                        Me.cmbExistingBookmarks.Items.Add(bk.Name)
                    Next
                End If

            Catch ex As Exception
                ' Any failure while opening the document or reading its bookmarks ends in this
                ' message; bookmarks added before the failure stay in the list.
                AppServices.MsgBox2(Me, Languages.GetString("WordReadBookmarksError"), MsgBoxStyle.Exclamation, Nothing)
            Finally
                docbook = Nothing
                ' Runs on both success and failure, so an opened document is closed without saving
                ' whatever happened in between.
                If Not doc Is Nothing Then doc.close(Word97.WdSaveOptions.wdDoNotSaveChanges)
                doc = Nothing
                GC.Collect()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs on both check and uncheck, so the enabled state below follows the format in both
    ''' directions.
    ''' </summary>
    Private Sub rbtnHtml_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnHtml.CheckedChanged
        'deactivate all check boxes concerning bookmark if export to Word
        If (rbtnHtml.Checked) Then
            ' Forcing a new document runs rbtnNewDoc_CheckedChanged, which disables the path and
            ' bookmark controls, and the empty path then keeps OK enabled through
            ' txtPath_TextChanged.
            rbtnNewDoc.Checked = True
            txtBookmarkName.Text = ""
            txtPath.Text = ""
        End If
        rbtnExistingDoc.Enabled = Not rbtnHtml.Checked
        grpBookmark.Enabled = Not rbtnHtml.Checked
    End Sub
    Private Sub rbtnExistingDoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnExistingDoc.CheckedChanged
        ' The style option is only offered when a new document is created.
        chkExportStyle.Enabled = Not rbtnExistingDoc.Checked

        'deactivated rbtnNewDoc: target rectangle remains marked
        'reset the Path
        txtPath.Text = ""
        'jede Form, exept New Document möchte eine bookmark vorselektiert haben
        'Außnahme: Nix ist selektiert zu oberst in der Combobox
        If cmbExistingBookmarks.SelectedItem Is Nothing Then
            ' The list is cleared each time the new-document radio changes, so after switching
            ' here nothing is selected and "add to end" becomes the default position.
            rbtnAddToEnd.Checked = True
        End If

    End Sub
    ''' <summary>
    ''' Enables the path, browse and bookmark controls only for an existing target and discards
    ''' bookmarks listed before, so the user must browse again after each switch.
    ''' </summary>
    Private Sub rbtnNewDoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnNewDoc.CheckedChanged
        lblPath.Enabled = Not rbtnNewDoc.Checked
        txtPath.Enabled = Not rbtnNewDoc.Checked

        If Not txtPath.Enabled Then
            ' A disabled path box gets the system control color so it looks inactive.
            txtPath.BackColor = SystemColors.Control

        Else
            txtPath.BackColor = Color.White

        End If

        btnBrowse.Enabled = Not rbtnNewDoc.Checked
        cmbExistingBookmarks.SelectedIndex = -1
        cmbExistingBookmarks.Items.Clear()
        cmbExistingBookmarks.Enabled = Not rbtnNewDoc.Checked
        lblExistingBookmarks.Enabled = Not rbtnNewDoc.Checked
        rbtnBeforeBookmark.Enabled = Not rbtnNewDoc.Checked
        rbtnAfterBookmark.Enabled = Not rbtnNewDoc.Checked
        rbtnReplaceBookmark.Enabled = Not rbtnNewDoc.Checked
        rbtnAddToEnd.Enabled = Not rbtnNewDoc.Checked

    End Sub
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim ofd As OpenFileDialog
        ofd = New OpenFileDialog
        ofd.InitialDirectory = Options.WorkingFolderW2S
        ' Only .doc files can be chosen as the existing document.
        ofd.Filter = Languages.GetString("MSWordDocument") & " (*.doc) | *.doc; "

        If AppServices.ShowModalDialog(Me, ofd) = DialogResult.OK Then
            'the file is selected in the OpenFileDialog
            PopulateBookmarksCombo(ofd.FileName)
            ' A file that could not be read leaves txtPath unchanged, so OK cannot continue with
            ' it as target.
            If (Not (Me.wordDocAlreadyOpen)) Then
                txtPath.Text = ofd.FileName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on both check and uncheck but acts only when Word becomes the format.
    ''' </summary>
    Private Sub rbtnWord_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnWord.CheckedChanged
        'deactivate all check boxes concerning bookmark if export to Word
        If (rbtnWord.Checked) Then
            rbtnNewDoc.Checked = True
            txtPath.Text = ""
            ' The bookmark name defaults to the structure title or the selected node name,
            ' following the current scope.
            If (Me.rbtnCompeleteStruct.Checked) Then
                'Populate Textbox with BookmarkNames
                txtBookmarkName.Text = structureTitle
            ElseIf (Me.rbtnSelectedNodes.Checked) Then
                'Populate Textbox with BookmarkNames
                txtBookmarkName.Text = selectedNodeName
            End If

        End If
    End Sub

    ReadOnly Property ExportFormat() As ExportFormatEnum
        Get
            ' Any state other than HTML checked counts as Word.
            If rbtnHtml.Checked Then
                Return ExportFormatEnum.ExportToHtml
            Else
                Return ExportFormatEnum.ExportToOfficeWord
            End If
        End Get
    End Property
    ReadOnly Property ExportTarget() As ExportTargetEnum
        Get
            ' Any state other than a new document counts as an existing document.
            If rbtnNewDoc.Checked Then
                Return ExportTargetEnum.ExportTargetNewDoc
            Else
                Return ExportTargetEnum.ExportTargetExistingDoc
            End If
        End Get
    End Property

    ReadOnly Property ExportWhat() As ExportWhatEnum
        Get
            If rbtnCompeleteStruct.Checked Then
                Return ExportWhatEnum.completeStruct
            Else
                Return ExportWhatEnum.selectedNodes
            End If
        End Get
    End Property

    ReadOnly Property HeadingLevel() As Integer
        Get
            ' With no selection the index is -1 and the result is 0.
            Return (Me.cmbHeadingLevel.SelectedIndex + 1)
        End Get
    End Property

    ReadOnly Property ExportPositionInWord() As ExportToWordPositionEnum
        Get
            ' The radios are tested in this order, and "add at end" is also the result when none
            ' of them is checked.
            If Me.rbtnAfterBookmark.Checked Then
                Return ExportToWordPositionEnum.exportAfterBookmark
            ElseIf Me.rbtnBeforeBookmark.Checked Then
                Return ExportToWordPositionEnum.exportBeforeBookmark
            ElseIf Me.rbtnReplaceBookmark.Checked Then
                Return ExportToWordPositionEnum.exportReplaceBookmark
            Else
                Return ExportToWordPositionEnum.exportAddAtEnd
            End If
        End Get
    End Property

    ReadOnly Property Path() As String
        Get
            ' Holds the path chosen by browsing or by the save dialog in btnOK_Click.
            Return Me.txtPath.Text
        End Get
    End Property

    ''' <summary>
    ''' Produces a bookmark name from the text box: "My Node" becomes "My_Node", "3 Parts" becomes
    ''' "nf3_Parts" since it starts with a digit, and an empty text becomes "nf".
    ''' </summary>
    ReadOnly Property BookmarkName() As String
        Get
            Try
                ' Every character that is not a word character is replaced by an underscore.
                Dim res As String = Trim(System.Text.RegularExpressions.Regex.Replace(txtBookmarkName.Text, "\W", "_"))
                'BookmarkName darf nicht mit einer Zahl anfangen
                Dim chkName As Boolean = System.Text.RegularExpressions.Regex.Match(res, "\w.*").Success
                Dim chkStartZahl As Boolean = System.Text.RegularExpressions.Regex.Match(res, "^\D.*").Success
                If Not chkName OrElse Not chkStartZahl Then res = "nf" & res

                Return res
            Catch ex As Exception
                ' Any exception during the conversion yields the plain prefix.
                Return "nf"
            End Try
        End Get
    End Property
    ReadOnly Property SelectedBookmark() As String
        Get
            ' Nothing when no bookmark is selected.
            Return cmbExistingBookmarks.SelectedItem
        End Get
    End Property
    ReadOnly Property OpenAfterExport() As Boolean
        Get
            Return Me.chkOpenAfterExport.Checked
        End Get
    End Property

    ReadOnly Property ExportAttachments As Boolean
        Get
            Return Me.chkExportAttachments.Checked
        End Get
    End Property

    ReadOnly Property ExportStyle() As Boolean
        Get
            Return Me.chkExportStyle.Checked
        End Get
    End Property

    ReadOnly Property ExportText As Boolean
        Get
            Return Me.chkExportText.Checked
        End Get
    End Property

    ''' <summary>
    ''' Runs on both check and uncheck, so the second branch also fills the node name when the user
    ''' switches to selected nodes.
    ''' </summary>
    Private Sub rbtnCompeleteStruct_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnCompeleteStruct.CheckedChanged
        'rbtn which selects that the whole strucure will be exported

        'to prevent the txtBookmarkname to be filled when the bookmark area is deactivated
        If Me.rbtnCompeleteStruct.Checked And Me.grpBookmark.Enabled Then
            'Populate Textbox with BookmarkNames
            txtBookmarkName.Text = structureTitle
        End If

        'to reset the txtbookmarkName for the selected node when the Complete structure 
        'is deselcted
        If Not Me.rbtnCompeleteStruct.Checked And Me.grpBookmark.Enabled Then
            'Textbox wil filled with node name
            txtBookmarkName.Text = selectedNodeName
        End If
    End Sub
    ''' <summary>
    ''' Only fills the name while the bookmark area is enabled, so the name entered for Word is not
    ''' overwritten during HTML export.
    ''' </summary>
    Private Sub rbtnSelectedNodes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnSelectedNodes.CheckedChanged
        'Populate Textbox with BookmarkNames
        'When selectedNode is changed while dialog is opened, the txtBookmarkname will be
        'filled with node name
        If Me.rbtnSelectedNodes.Checked And Me.grpBookmark.Enabled Then
            txtBookmarkName.Text = selectedNodeName
        End If
    End Sub

    ''' <summary>
    ''' A missing path, including an empty one, counts as not open; any failure to open the file for
    ''' reading counts as open.
    ''' </summary>
    Private Function IsFileOpen(ByVal filename As String) As Boolean
        If Not File.Exists(filename) Then Return False

        Try
            Dim f As FileStream = File.OpenRead(filename)
            f.Close()
            Return False

        Catch ex As Exception
            Return True
        End Try
    End Function
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Dim dlgSaveFile As SaveFileDialog

            ' The checks run in order and the first failure shows a message and returns with the
            ' dialog still open: an existing document needs a chosen bookmark unless adding at the
            ' end, and a Word export needs a nonempty bookmark name without spaces.
            If rbtnExistingDoc.Checked AndAlso (Not rbtnAddToEnd.Checked And cmbExistingBookmarks.SelectedIndex = -1) Then
                'keine Bookmark im Zielwordfile gewählt und sie soll auch nicht ans Ende eingefügt werden
                AppServices.MsgBox2(Me, Languages.GetString("frmExport_NoBookmarkSelected"), MsgBoxStyle.Exclamation, Languages.GetString("frmExport"))
                'Form bleibt daher offen
                Exit Sub

            ElseIf rbtnWord.Checked AndAlso (String.IsNullOrEmpty(Me.txtBookmarkName.Text) Or Me.txtBookmarkName.Text.Contains(" ")) Then
                'Ohne Leer- bzw. Sonderzeichen
                AppServices.MsgBox2(Me, Languages.GetString("frmExport_BookmarkNameInvalid"), MsgBoxStyle.Exclamation, Languages.GetString("frmExport"))
                Exit Sub

            ElseIf (rbtnNewDoc.Checked) Then
                'Kontrollieren, ob der Benutzer den Dialog "Save File" abgebrochen hat
                dlgSaveFile = New SaveFileDialog
                ' A new document always prompts for its file, which fills txtPath before the
                ' checks below.
                dlgSaveFile.InitialDirectory = Options.WorkingFolderW2S
                dlgSaveFile.AddExtension = True

                'Filter setzen
                If rbtnHtml.Checked Then
                    ' AddExtension with this DefaultExt appends ".htm" when the user types a name
                    ' without an extension.
                    dlgSaveFile.Filter = Languages.GetString("htmlDocument") & " (*.html;*.html) | *.html;*.htm;"
                    dlgSaveFile.DefaultExt = ".htm"
                Else
                    ' Offers two filter entries, one for .doc and one for .docx and .docm files.
                    dlgSaveFile.Filter = Languages.GetString("MSWordDocument") & " (*.doc) | *.doc; | " & Languages.GetString("MSWord2007Doc") & " (*.docx;*.docm) | *.docx;*.docm;"
                    dlgSaveFile.DefaultExt = ".doc"
                End If

                ' Cancelling the save dialog returns and keeps the form open.
                If AppServices.ShowModalDialog(Me, dlgSaveFile) = DialogResult.OK Then
                    'the file is selected in the OpenFileDialog
                    txtPath.Text = dlgSaveFile.FileName
                Else
                    'OK, user has canceled the SaveFileDialog
                    Exit Sub
                End If
            End If

            ' An existing target with an empty path means no file was successfully browsed.
            If rbtnExistingDoc.Checked And String.IsNullOrEmpty(txtPath.Text) Then
                AppServices.MsgBox2(Me, Languages.GetString("frmExport_NoTargetDokumentSelected"), MsgBoxStyle.Exclamation, Languages.GetString("frmExport"))

            ElseIf IsFileOpen(txtPath.Text) And Not Me.wordDocAlreadyOpen Then
                ' A target that cannot be read is rejected unless browsing had already flagged it;
                ' a new file that does not exist yet passes.
                elvobex.lib.AppServices.MsgBox2(Me, Languages.GetString("frmExport_DocumentIsOpen"), 48, Languages.GetString("frmExport"))

                'Kontrolle, ob eine Überschriftenebene gewählt wurde
            ElseIf cmbHeadingLevel.SelectedIndex = -1 Then
                ' The heading level can only be missing when the stored default gave no selection.
                AppServices.MsgBox2(Me, Languages.GetString("frmExport_HeadingLevelInvalid"), MsgBoxStyle.Exclamation, Languages.GetString("frmExport"))

            Else
                'update the options
                Options.ExportFormat = Me.ExportFormat
                ' Stored defaults are read by InitUI the next time the dialog opens.
                Options.ExportOptionsExportAttachments = Me.ExportAttachments
                Options.ExportOptionsExportStructStyle = Me.ExportStyle
                Options.ExportOptionsOpenAfterExport = Me.OpenAfterExport
                Options.ExportOptionsHeadingLevel = Me.HeadingLevel

                ' OK, all settings are valid so far
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                ' DialogResult is set first so the caller sees OK after the form closes.
                Me.Close()
            End If
        Catch ex As Exception
            ' Any unexpected exception is shown in full and the dialog stays open.
            AppServices.MsgBox2(Me, ex.ToString, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub
    Private Sub txtPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPath.TextChanged
        ' The tooltip shows the full path, which may not fit into the text box.
        Me.ToolTip1.SetToolTip(txtPath, txtPath.Text)

        'activate or deactivate the OK button according to 
        'the existent of a path; OK asks for a new document's path
        If Not String.IsNullOrEmpty(txtPath.Text) Then
            Me.btnOK.Enabled = True
            ' The text is not empty here, so Length - 1 is at least 0.
            txtPath.SelectionStart = txtPath.Text.Length - 1
        Else
            ' With an empty path OK stays available only for a new document, whose path is asked
            ' for when OK is clicked.
            Me.btnOK.Enabled = rbtnNewDoc.Checked
        End If
    End Sub

    ''' <summary>
    ''' Shows the "Word not installed" hint while the pointer is inside the disabled bookmark group,
    ''' in form coordinates.
    ''' </summary>
    Private Sub frmExport_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        'wenn Word nicht installiert ist, Tooltips anzeigen
        If Not isWordInstalled AndAlso Me.rectBookmark.Contains(e.Location) Then
            ToolTip1.Show(Languages.GetString("frmExportWordNotInstalled"), Me)
        Else
            ToolTip1.Hide(Me)
        End If
    End Sub

    ''' <summary>
    ''' Pointer positions here are relative to the format group, matching the stored bounds of the
    ''' Word radio.
    ''' </summary>
    Private Sub grpExportFormat_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grpExportFormat.MouseMove
        'wenn Word nicht installiert ist, Tooltips anzeigen
        If Not isWordInstalled AndAlso Me.rectRbtnWord.Contains(e.Location) Then
            ToolTip1.Show(Languages.GetString("frmExportWordNotInstalled"), Me.grpExportFormat)
        Else
            ToolTip1.Hide(Me)
        End If

    End Sub

    ''' <summary>
    ''' Pointer positions here are relative to the target group, matching the stored bounds of the
    ''' existing-document radio.
    ''' </summary>
    Private Sub grpTarget_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grpTarget.MouseMove
        'wenn Word nicht installiert ist, Tooltips anzeigen
        If Not isWordInstalled AndAlso rectRbtnExistingDoc.Contains(e.Location) Then
            ToolTip1.Show(Languages.GetString("frmExportWordNotInstalled"), Me.grpTarget)
        Else
            ToolTip1.Hide(Me)
        End If

    End Sub

End Class
End Namespace
