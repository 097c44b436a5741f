' Asks what to do when a transferred document's target name already exists. The choices are to
' skip this document, stop all copying, open the existing file, or save under a new base name.
' DoDialog builds the form and the constructor splits the name into base and extension; the base
' prefills the text box. Each edit re-checks whether the target folder plus the new base and old
' extension is free, and enables Save only then. Every button sets Result and closes through
' CloseAndSave. DoDialog writes the new name back to the caller only for SaveAs.
Imports elvobex.[lib]
Imports elvobex.manager.apps

Namespace forms
Friend Class DlgTransferTargetExists
    Public Enum ResultEnum
        Abort = 0         ' Kopieren für dieses Dokument abbrechen
        AbortAll = 1      ' Kopieren für alle Dokumente abbrechen
        SaveAs = 2
    End Enum
    Public Result As ResultEnum
    Public ResultFileName As String

    Public ReadOnly TargetPath As String
    Public ReadOnly FileName As String
    Public ReadOnly FileBaseName As String
    Public ReadOnly FileSuffix As String

    ''' <summary>
    ''' Stays False until a button handler runs CloseAndSave, so the title-bar close box cannot
    ''' dismiss the dialog without a choice.
    ''' </summary>
    Protected enableClosing As Boolean

    Private Sub DlgTransferTargetExists_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Form.Close() called from code also reports UserClosing, which is why CloseAndSave sets
        ' enableClosing before it closes the form.
        If e.CloseReason = CloseReason.UserClosing Then
            If Not enableClosing Then e.Cancel = True
        Else
            ' aborted by someone
            Result = ResultEnum.AbortAll
        End If
    End Sub

    Protected Sub LoadStrings()
        Me.Text = languages.Languages.GetString("DlgTransferTargetExists")
        lbInfo1.Text = languages.Languages.GetString("DlgTransferTargetExistsInfo1")
        lbSave.Text = languages.Languages.GetString("DlgTransferTargetExistsSave")
        cmdCancel.Text = languages.Languages.GetString(759)
        cmdCancelAll.Text = languages.Languages.GetString("BtnAbortAll")
        cmdOpen.Text = languages.Languages.GetString("DlgTransferTargetExistsOpen")
        cmdSave.Text = languages.Languages.GetString("BtnChangeTargetName")
        lbTargetWarning2.Text = languages.Languages.GetString2("DlgTransferTargetTargetWarning2", False, False)
    End Sub

    Private Sub DlgTransferTargetExists_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IconBox.Image = System.Drawing.SystemIcons.Warning.ToBitmap()
        Me.Icon = Images.IconElvobex
        Me.AcceptButton = cmdSave    ' Standardbutton
        Me.CancelButton = cmdCancel

        LoadStrings()
        ' Checks the prefilled name once the form loads, so Save starts disabled when that name is
        ' taken.
        SetStateFile()
    End Sub

    Protected Sub CloseAndSave()
        ' The original extension is always reattached: for report.pdf with the box changed to
        ' report2, the result is report2.pdf. It is filled for every button, but DoDialog only
        ' reads it for SaveAs.
        ResultFileName = txtFileName.Text & FileSuffix
        enableClosing = True
        Me.Close()
    End Sub

    Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
        FilterSupport.AutomaticOpen(Me, Util.ConcatPaths(TargetPath, FileName))
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Result = ResultEnum.SaveAs
        CloseAndSave()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Result = ResultEnum.Abort
        CloseAndSave()
    End Sub

    Private Sub cmdCancelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelAll.Click
        Result = ResultEnum.AbortAll
        CloseAndSave()
    End Sub

    Protected Sub New(ByVal targetPath As String, ByVal fileName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.TargetPath = targetPath
        Me.FileName = fileName

        ' For archive.tar.gz this gives the base archive.tar and the suffix .gz, so only the last
        ' extension is kept fixed while the user edits.
        Me.FileBaseName = IO.Path.GetFileNameWithoutExtension(fileName) ' without extension
        Me.FileSuffix = IO.Path.GetExtension(fileName)

        ' Add any initialization after the InitializeComponent() call.
        Me.txtFileName.Text = Me.FileBaseName
    End Sub

    Public Shared Function DoDialog(ByVal owner As IWin32Window, ByVal targetPath As String, ByVal showTargetWarning2 As Boolean, ByRef fileName As String) As ResultEnum
        Dim form As New DlgTransferTargetExists(targetPath, fileName)
        If showTargetWarning2 Then
            form.lbTargetWarning2.Visible = True
        End If
        AppServices.ShowModalDialog(owner, form)
        ' fileName is ByRef and changes only on SaveAs, so on Abort or AbortAll the caller still
        ' holds the original name.
        If form.Result = ResultEnum.SaveAs Then
            fileName = form.ResultFileName
        End If
        Return form.Result
    End Function

    Protected Sub SetStateFile()
        ' Repräsentation dessen, was unsere aktuellen Dateibennenungseinstellungen gerade als Dateinamen generieren würden
        Dim ghost As String = Util.ConcatPaths(Me.TargetPath, txtFileName.Text() & Me.FileSuffix)
        ' A directory with the same path counts as a clash too, and either case keeps Save
        ' disabled and the name shown in red.
        If IO.File.Exists(ghost) OrElse IO.Directory.Exists(ghost) Then
            txtFileName.ForeColor = Color.DarkRed
            cmdSave.Enabled = False
        Else
            txtFileName.ForeColor = Color.Green
            cmdSave.Enabled = True
        End If
    End Sub

    Private Sub txtFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFileName.TextChanged
        SetStateFile()
    End Sub
End Class
End Namespace
