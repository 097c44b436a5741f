' Shows a warning that a file was copied, with the old and new paths and structure ids, and lets
' the user edit the new id. DoDialog fills the labels and text boxes, shows the form and returns
' NewStructureId. That field is set only by the OK handler, so the caller gets the converted id on
' OK and Nothing otherwise.
Imports languages = elvobex.manager.languages

Namespace forms
Friend Class DlgStructureIdFileCopyWarning

    ''' <summary>
    ''' Stays Nothing unless OK is clicked, which is how DoDialog signals cancellation.
    ''' </summary>
    Protected NewStructureId As String

    Public Shared Function DoDialog(ByVal owner As IWin32Window, ByVal oldPath As String, ByVal newPath As String, ByVal oldStructId As String, ByVal newStructId As String) As String
      Dim dlg As New DlgStructureIdFileCopyWarning()
      dlg.Text = languages.Languages.GetString("DlgHyperlinkStructureCopiedTitle")
      dlg.lbPart1.Text = languages.Languages.GetString("DlgHyperlinkStructureCopied1")
      dlg.lbPart2.Text = languages.Languages.GetString("DlgHyperlinkStructureCopied2")
      dlg.lbPart3.Text = languages.Languages.GetString("DlgHyperlinkStructureCopied3")
      dlg.lbPart4.Text = languages.Languages.GetString("DlgHyperlinkStructureCopied4")
      dlg.lbOldId.Text = languages.Languages.GetString("DlgHyperlinkStructureCopied5")
      dlg.lbPart5.Text = languages.Languages.GetString("DlgHyperlinkStructureCopied6")
      dlg.txtOldPath.Text = oldPath
      dlg.txtNewPath.Text = newPath
      dlg.txtOldId.Text = oldStructId
      dlg.txtNewId.Text = newStructId
      ' CType needs owner to be a Form, or the cast throws.
      elvobex.lib.AppServices.ShowModalDialog(CType(owner, Form), dlg)

      Return dlg.NewStructureId
    End Function

    ''' <summary>
    ''' Protected, so other classes must create the dialog through DoDialog.
    ''' </summary>
    Protected Sub New()
      InitializeComponent()
    End Sub

    Private Sub DlgStructureIdFileCopyWarning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      IconBox.Image = SystemIcons.Warning.ToBitmap
      cmdOK.Text = languages.Languages.GetString(119)
      cmdCancel.Text = languages.Languages.GetString(120)

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
      Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
      ' The caller receives the converted form of the edited text, not the raw input.
      NewStructureId = ManagerServices.MakeStructureIdCompatibleString(txtNewId.Text)
      Close()
    End Sub

End Class
End Namespace
