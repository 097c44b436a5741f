' Shows search index entries in a list view, using the MainManager passed to the constructor.
' Loading the form runs the load-button handler, and the cleanup button asks SearchEngineInit to
' delete the index.
Imports System.ComponentModel
Friend Class SearchEngineManagerForm
    Private mm As MainManager
    Public Sub New(ByRef M As MainManager)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mm = M
    End Sub

    Private Sub CloseFormButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseFormButton.Click
        Me.Close()
    End Sub

    Private Sub CreateIndexButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CreateIndexButton.Click

    End Sub

    Private Sub LoadIndexButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadIndexButton.Click

        Dim Results As ListViewItem()
        ' The list is cleared and refilled only when LoadIndex returns True, so a failed load
        ' keeps the rows already shown.
        If mm.SearchEngineInit.LoadIndex(Results) Then
            listViewResults.Items.Clear()
            For Each lvItem As ListViewItem In Results
                listViewResults.Items.Add(lvItem)
            Next
        End If
    End Sub

    Private Sub SearchEngineManagerForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadIndexButton_Click(sender, e)
    End Sub

    Private Sub ClenupIndexButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClenupIndexButton.Click
        ' The list view is not cleared here, so its rows stay until the index is loaded again.
        mm.SearchEngineInit.DeleteIndex()
    End Sub
End Class
