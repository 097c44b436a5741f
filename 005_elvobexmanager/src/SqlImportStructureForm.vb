' Runs a modal dialog that collects a source file or template, a structure name, a category and a
' project folder, then returns the confirmed values to the caller. DoDialog copies the caller's
' values into fields, and InitializeGUI lays out the controls for one of three modes: an existing
' file, a new structure from a template, or a new structure from an SQL project. Text-change
' handlers keep the Import button's state current through SetState. While auto naming is on,
' typing a structure name fills the project folder as root plus name. A CountingSwitch marks those
' writes, so only the user's own folder edits, or a file pick, turn auto naming off.
Option Compare Text

Friend Class SqlImportStructureForm

    Private mySoi As ServerManager.ServerOpenInfo
    Private myTitle As String
    Private myTemplatePath As String
    Private myStructureCategory As String
    Private myStructureName As String
    Private myStructureProjectFolder As String
    Private myGlobalProjectRootFolder As String
    ''' <summary>
    ''' When the caller passes a non-blank folder, it is kept here. The folder box is then disabled,
    ''' browsing for a folder is switched off and MakeProjectFolder never overwrites the folder.
    ''' </summary>
    Private myFixedProjectFolder As String
    Private myFromSqlProject As Boolean
    Private myFromSqlStructureName As String
    Private myNewStructureCategory As String = Nothing
    Private isNew As Boolean
    ''' <summary>
    ''' Stays True until the user edits the folder, picks a source file, or a folder is set outside
    ''' MakeProjectFolder. After that, the structure name no longer drives the folder.
    ''' </summary>
    Private autoCreateProjectFolderName As Boolean = True
    ''' <summary>
    ''' Active only while MakeProjectFolder writes the folder box. This lets
    ''' txtProjectFolder_TextChanged tell its own writes apart from the user's edits.
    ''' </summary>
    Private internalSettingProjectFolderField As New [lib].CountingSwitch

    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The ByRef arguments serve as both input and output. They are overwritten only when the
    ''' dialog ends with OK, so after Cancel the caller keeps its original values.
    ''' </summary>
    Public Shared Function DoDialog(ByVal owner As Form, _
                                    ByVal soi As ServerManager.ServerOpenInfo, _
                                    ByVal title As String, ByVal GlobalProjectRootFolder As String, _
                                    ByRef TemplatePath As String, _
                                    ByRef StructureName As String, _
                                    ByRef StructureCategory As String, _
                                    ByRef StructureProjectFolder As String, _
                                    Optional ByVal blank As Boolean = False, _
                          Optional ByVal fromSqlProject As Boolean = False, _
                          Optional ByVal fromSqlStructureName As String = Nothing _
                                    ) As DialogResult

        Dim form As New SqlImportStructureForm
        With form
            .mySoi = soi
            .myTitle = title
            .myTemplatePath = TemplatePath
            .myStructureCategory = StructureCategory
            .myGlobalProjectRootFolder = GlobalProjectRootFolder
            ' The incoming project folder is treated as a fixed folder. The folder returned to the
            ' caller is read from the text box when Import is clicked.
            .myFixedProjectFolder = StructureProjectFolder
            .isNew = blank
            .myStructureName = StructureName
            .myFromSqlProject = fromSqlProject
            .myFromSqlStructureName = fromSqlStructureName
        End With

        DoDialog = [lib].AppServices.ShowModalDialog(owner, form)

        If DoDialog = DialogResult.OK Then
            TemplatePath = form.myTemplatePath
            StructureCategory = form.myStructureCategory
            StructureName = form.myStructureName
            StructureProjectFolder = form.myStructureProjectFolder
        End If
        ' The form is disposed here once its result fields have been read, unless it was already
        ' disposed.
        If Not form.IsDisposed Then form.Dispose()

    End Function

    Private Sub SqlImportStructureForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Call InitializeGUI()

    End Sub

    Private Sub InitializeGUI()

        Icon = Images.IconElvobex
        Me.Text = myTitle
        lbProjectSource.Text = languages.Languages.GetString("SqlImportStructLblSource")

        If Not [lib].Util.IsBlank(myFixedProjectFolder) Then
            ' Setting the text fires txtProjectFolder_TextChanged outside the switch, which turns
            ' auto naming off. MakeProjectFolder already skips a fixed folder anyway.
            txtProjectFolder.Text = myFixedProjectFolder
            WinFormUtils.EnableTextBox(txtProjectFolder, False)
        End If

        If isNew Then
            If Not myFromSqlProject Then
                lbProjectSource.Visible = False
                txtProjectSource.Visible = False
                btnBrowseStructureFile.Visible = False
                If Not String.IsNullOrEmpty(myTemplatePath) Then
                    txtProjectSource.Text = myTemplatePath
                End If
            Else
                lbProjectSource.Visible = True
                txtProjectSource.Visible = True
                ' In the SQL project mode the box shows the source structure's name instead of a
                ' file path, and it cannot be edited.
                txtProjectSource.Enabled = False
                txtProjectSource.Text = myFromSqlStructureName
                btnBrowseStructureFile.Visible = False
            End If
            txtStrName.Text = myStructureName
            ' Assigning the name only raises TextChanged if the text actually changes. This direct
            ' call fills the folder in either case.
            MakeProjectFolder(txtStrName.Text)
        Else
            lbProjectSource.Text = languages.Languages.GetString("SqlImportStructLblFile")
            btnBrowseStructureFile.Text = languages.Languages.GetString(111)
        End If

        grboxStructute.Text = languages.Languages.GetString("SqlImportStructLblTarget")
        lbStrName.Text = languages.Languages.GetString("SqlImportStructLblStrName")
        lbStrCategory.Text = languages.Languages.GetString("SqlImportStructLblStrCat")
        lbProjectFolder.Text = languages.Languages.GetString("SqlImportStructLblProjectFolder")
        txtStrCategory.Text = myStructureCategory
        btnProjectFolderBrowse.Text = languages.Languages.GetString(111)
        btnBrowseStructureFile.Text = languages.Languages.GetString(111)
        btnImport.Text = languages.Languages.GetString(119)
        btnCancel.Text = languages.Languages.GetString(120)
        Call SetState()

    End Sub

    Public ReadOnly Property NewStructureCategory() As String
        Get
            Return myNewStructureCategory
        End Get
    End Property

    ''' <summary>
    ''' With root "D:\Projects" and name "Sales", the folder becomes "D:\Projects\Sales". Nothing
    ''' happens if the folder is fixed, auto naming is off or no root is set.
    ''' </summary>
    Private Sub MakeProjectFolder(ByVal StructureFolderName As String)

        If [lib].Util.IsBlank(myFixedProjectFolder) AndAlso _
            autoCreateProjectFolderName AndAlso _
                    Not [lib].Util.IsBlank(myGlobalProjectRootFolder) Then
            internalSettingProjectFolderField.Activate()
            Try
                txtProjectFolder.Text = myGlobalProjectRootFolder & "\" & StructureFolderName
            Finally
                internalSettingProjectFolderField.Deactivate()
            End Try
        End If

    End Sub

    Private Sub btnImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImport.Click

        ' Import is already disabled by SetState when the paths fail their checks. These checks
        ' add the message texts and the test for a missing structure name.
        If String.IsNullOrEmpty(txtProjectSource.Text) Then
            If isNew Then
                [lib].AppServices.MsgBox2(Me, languages.Languages.GetString("SqlImportStructDlgNoTmplFile"), MsgBoxStyle.Exclamation, Nothing)
            Else
                [lib].AppServices.MsgBox2(Me, languages.Languages.GetString("SqlImportStructDlgNoStrFile"), MsgBoxStyle.Exclamation, Nothing)
            End If
            Exit Sub
        ElseIf String.IsNullOrEmpty(txtStrName.Text) Then
            [lib].AppServices.MsgBox2(Me, languages.Languages.GetString("SqlImportStructDlgNoStrName"), MsgBoxStyle.OkOnly, Nothing)
            Exit Sub
        End If

        ' In the SQL project mode, the source structure's name ends up in the template path,
        ' because it is what the source box holds.
        myTemplatePath = txtProjectSource.Text
        myStructureName = txtStrName.Text
        myStructureCategory = txtStrCategory.Text
        myStructureProjectFolder = txtProjectFolder.Text

        DialogResult = DialogResult.OK
        Close()

    End Sub

    Private Sub btnStruktureBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowseStructureFile.Click

        Dim fd As New OpenFileDialog
        fd.InitialDirectory = GlobalDeclarations.Options.WorkingFolder
        fd.Title = languages.Languages.GetString(291)
        ' The filter restricts the open dialog to *.nf4 files, and the localised text is used as
        ' the filter label.
        fd.Filter = languages.Languages.GetString(754) & "(*.nf4)|*.nf4"
        If [lib].AppServices.ShowModalDialog(Me, fd) = DialogResult.OK Then
            txtProjectSource.Text = fd.FileName
            txtStrName.Text = System.IO.Path.GetFileNameWithoutExtension(txtProjectSource.Text)
            ' This has to follow the name assignment, because changing the name can auto-fill the
            ' folder. Unless the folder is fixed, writing it afterwards keeps the file's own directory.
            If [lib].Util.IsBlank(myFixedProjectFolder) Then
                txtProjectFolder.Text = System.IO.Path.GetDirectoryName(txtProjectSource.Text)
            End If
            ' Picking a file fixes the folder to the file's own directory, so later name edits
            ' must not replace it.
            autoCreateProjectFolderName = False
            SetState()
        End If

    End Sub

    Private Sub btnProjektFolderBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnProjectFolderBrowse.Click

        Dim fd As New FolderBrowserDialog
        ' Only existing folders can be chosen here. The current text is used as the starting
        ' folder when it is not blank.
        fd.ShowNewFolderButton = False
        If Not [lib].Util.IsBlank(txtProjectFolder.Text) Then
            fd.SelectedPath = txtProjectFolder.Text
        End If
        If [lib].AppServices.ShowModalDialog(Me, fd) = DialogResult.OK Then
            txtProjectFolder.Text = fd.SelectedPath
        End If
        fd = Nothing

    End Sub

    ''' <summary>
    ''' Accepts only UNC paths, paths rooted at "/" or paths with a drive letter, such as "C:\x" or just "C:". Relative
    ''' paths keep OK disabled.
    ''' </summary>
    Private Function CheckProjectFolder() As Boolean

        Dim path As String = txtProjectFolder.Text

        If [lib].Util.IsBlank(path) Then Return False

        ' A path rooted at "/" is absolute too (Linux).
        If path.StartsWith("\\") OrElse path.StartsWith("/") Then
            Return True
        End If
        ' The colon must be the second character, as in a drive letter: "C:\x" gives index 1 and
        ' passes, while "ab:c" gives index 2 and fails.
        If path.IndexOf(":") = 1 Then
            Return True
        End If
        Return False

    End Function

    Private Function CheckImportFile() As Boolean

        Dim pathFile As String = txtProjectSource.Text
        ' In the SQL project mode the source is a structure name, not a file, so any value passes.
        If myFromSqlProject Then Return True
        If [lib].Util.IsBlank(pathFile) Then Return False
        ' A path rooted at "/" is absolute too (Linux).
        If pathFile.StartsWith("\\") OrElse pathFile.StartsWith("/") Then
            Return True
        End If
        If pathFile.IndexOf(":") = 1 Then
            Return True
        End If
        Return False

    End Function

    Private Sub txtProjectFolder_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtProjectFolder.TextChanged
        ' Only changes that did not come from MakeProjectFolder count as the user's choice and
        ' stop the name from driving the folder.
        If Not internalSettingProjectFolderField.Active Then
            autoCreateProjectFolderName = False
        End If
        SetState()
    End Sub

    Private Sub txtStrName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtStrName.TextChanged
        MakeProjectFolder(txtStrName.Text)
    End Sub

    ''' <summary>
    ''' Import is enabled only when both the folder and the source pass their checks. This runs
    ''' again after each relevant text change and at the end of InitializeGUI.
    ''' </summary>
    Public Sub SetState()
        btnImport.Enabled = (CheckProjectFolder() AndAlso CheckImportFile())
        btnProjectFolderBrowse.Enabled = [lib].Util.IsBlank(myFixedProjectFolder)
    End Sub

    Private Sub txtFileName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtProjectSource.TextChanged
        SetState()
    End Sub

End Class
