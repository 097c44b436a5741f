Imports elvobex.lib
Imports elvobex.manager.languages

Namespace deployment
''' <summary>
''' Tools > Other application settings: in which Office applications the program's add-in shows
''' its toolbar (UserConfigClass).
''' </summary>
Friend Class UserConfigForm
    Inherits Form

    ''' <summary>
    ''' One check box per row of OfficeSettings, in row order, so DoDialog can pair Boxes(i) with
    ''' row i when storing.
    ''' </summary>
    Private Boxes As New List(Of CheckBox)

    Public Sub New()
        MyBase.New()
        Text = Languages.GetString("UserConfigForm")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Dim header As New Label
        header.SetBounds(10, 10, 300, 20)
        header.Text = Languages.GetString("UserConfigToolbars")
        Controls.Add(header)
        Dim y As Integer = 35
        ' Column 0 of each OfficeSettings row is the box's label and column 1 the setting key;
        ' each row moves y down by 25, so three rows leave y at 110.
        For i As Integer = 0 To UserConfigClass.OfficeSettings.GetUpperBound(0)
            Dim box As New CheckBox
            box.SetBounds(20, y, 290, 20)
            box.Text = UserConfigClass.OfficeSettings(i, 0)
            box.Checked = UserConfigClass.GetSetting(UserConfigClass.OfficeSettings(i, 1))
            Boxes.Add(box)
            Controls.Add(box)
            y += 25
        Next
        Dim okButton As New Button
        ' The buttons sit 10 pixels below the last box.
        okButton.SetBounds(150, y + 10, 75, 25)
        okButton.Text = Languages.GetString(119)
        okButton.DialogResult = DialogResult.OK
        Dim cancelBtn As New Button
        cancelBtn.SetBounds(235, y + 10, 75, 25)
        cancelBtn.Text = Languages.GetString(120)
        cancelBtn.DialogResult = DialogResult.Cancel
        Controls.Add(okButton)
        Controls.Add(cancelBtn)
        AcceptButton = okButton
        CancelButton = cancelBtn
        ' The buttons end at y + 35, so y + 45 leaves a 10-pixel margin below them; with three
        ' rows the height is 155.
        ClientSize = New Size(320, y + 45)
    End Sub

    ''' <summary>
    ''' Shows the settings and stores them on OK.
    ''' </summary>
    Public Shared Sub DoDialog(ByVal owner As Form)
        Using f As New UserConfigForm
            ' Nothing is stored unless the dialog closes with OK.
            If AppServices.ShowModalDialog(owner, f) <> DialogResult.OK Then Return
            For i As Integer = 0 To f.Boxes.Count - 1
                ' Every box is written back, whether or not it changed.
                UserConfigClass.SetSetting(UserConfigClass.OfficeSettings(i, 1), f.Boxes(i).Checked)
            Next
        End Using
    End Sub
End Class
End Namespace
