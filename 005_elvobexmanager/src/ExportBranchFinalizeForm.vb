' Asks the user, after branches are exported, whether to delete the exported branches, and returns
' that choice from DoDialog. DoDialog stores the multiple-branches flag before showing the form
' modally, so the Shown handler can choose singular or plural wording for the info text and the
' delete option. The OK click sets the result only when the delete option is checked; otherwise it
' stays NoAction.
Imports Infragistics.Win.Misc

Friend Class ExportBranchFinalizeForm
    Public Enum ExportBranchEnum
        NoAction = 0
        DeleteBranches = 1
        DeleteAll = 2
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private modalResult As ExportBranchEnum = ExportBranchEnum.NoAction
    Private manyBranches As Boolean = False

    Public Function DoDialog(ByVal owner As IWin32Window, ByVal multipleBranches As Boolean) As ExportBranchEnum
        manyBranches = multipleBranches
        [lib].AppServices.ShowModalDialog(owner, Me)
        Return modalResult
    End Function

    Private Sub ExportBranchFinalizeForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = languages.Languages.GetString("ExportBranches")
        Me.BackColor = Color.FromArgb(231, 229, 225)
        NoAction.Text = languages.Languages.GetString("ExportBranchesFinAct3")
        OkButton.Text = languages.Languages.GetString("ExportBranchesFinButton")

    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' If the form is closed any other way, or OK is clicked with the option unchecked,
        ' modalResult keeps its NoAction start value.
        If DeleteBraches.Checked Then modalResult = ExportBranchEnum.DeleteBranches
        Me.Close()
    End Sub

    Private Sub ExportBranchFinalizeForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        InfoLabel.Text = languages.Languages.GetString2("ExportBranchesFinText", , manyBranches)
        DeleteBraches.Text = languages.Languages.GetString2("ExportBranchesFinAct1", , manyBranches)
    End Sub

End Class
