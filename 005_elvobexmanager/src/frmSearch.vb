Imports elvobex.lib
Imports elvobex.manager.languages

''' <summary>
''' Find text in the notes editor (HTMLEditor.Find): searches the editor's text forwards or
''' backwards from the selection through HTMLEditor.Search. The editor forgets the window when
''' it is closed.
''' </summary>
Friend Class frmSearch
    Inherits Form

    ''' <summary>
    ''' Set once by New; every Find click goes to this editor's Search, and the form keeps no search
    ''' position of its own.
    ''' </summary>
    Private Editor As HTMLEditor
    Private FindWhatLabel As New Label
    Private FindWhatBox As New TextBox
    Private WholeWordBox As New CheckBox
    Private MatchCaseBox As New CheckBox
    ''' <summary>
    ''' Checked means search upwards; FindButton_Click passes its negation as the forward flag of
    ''' Search.
    ''' </summary>
    Private UpBox As New CheckBox
    Private WithEvents FindButton As New Button
    Private WithEvents CloseButton As New Button

    Public Sub New(ByVal editor As HTMLEditor)
        MyBase.New()
        Me.Editor = editor

        Text = Languages.GetString(728)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, 110)

        FindWhatLabel.SetBounds(10, 13, 80, 20)
        FindWhatLabel.Text = Languages.GetString(746)
        FindWhatBox.SetBounds(95, 10, 190, 22)
        WholeWordBox.SetBounds(10, 40, 275, 20)
        WholeWordBox.Text = Languages.GetString(748)
        MatchCaseBox.SetBounds(10, 60, 275, 20)
        MatchCaseBox.Text = Languages.GetString("frmSearchMatchCase")
        UpBox.SetBounds(10, 80, 275, 20)
        UpBox.Text = Languages.GetString("frmSearchUp")
        FindButton.SetBounds(295, 9, 75, 25)
        FindButton.Text = Languages.GetString(728)
        CloseButton.SetBounds(295, 40, 75, 25)
        CloseButton.Text = Languages.GetString(120)
        ' Enter presses Find and Escape presses Close, so the form works from the keyboard alone.
        AcceptButton = FindButton
        CancelButton = CloseButton
        Controls.AddRange(New Control() {FindWhatLabel, FindWhatBox, WholeWordBox, MatchCaseBox, UpBox, FindButton, CloseButton})
    End Sub

    Private Sub FindButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FindButton.Click
        ' An empty search text does nothing: there is no search and no message.
        If FindWhatBox.Text = "" Then Return
        ' Search gives False when nothing matches; the arguments go in the order text, forward,
        ' whole word, match case.
        If Not Editor.Search(FindWhatBox.Text, Not UpBox.Checked, WholeWordBox.Checked, MatchCaseBox.Checked) Then
            ' The not-found message names the searched text, has this form as owner and uses the
            ' window title as its caption.
            AppServices.MsgBox2(Me, Languages.GetString("frmSearchNotFound", FindWhatBox.Text), MsgBoxStyle.Information, Text)
        End If
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
End Class
