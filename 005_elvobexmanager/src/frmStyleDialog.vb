Imports elvobex.lib
Imports elvobex.manager.languages

''' <summary>
''' Picks the default text style of the notes editor: font, size and colour (through frmFont),
''' background colour and alignment. Style holds the result after OK.
''' </summary>
Friend Class frmStyleDialog
    Inherits Form

    ''' <summary>
    ''' The working copy made in New; the font and colour buttons change it in place, and Style
    ''' hands it out with the current alignment.
    ''' </summary>
    Private myStyle As Style
    Private WithEvents FontButton As New Button
    Private WithEvents BackColorButton As New Button
    Private AlignmentBox As New ComboBox
    Private SampleLabel As New Label
    Private OKButton As New Button
    Private CancelBtn As New Button

    ''' <summary>
    ''' The style chosen; a copy of the style given to New (all that the stylesheet keeps) until OK.
    ''' </summary>
    Public ReadOnly Property Style() As Style
        Get
            ' Alignment is only written here, each time Style is read, because nothing updates it
            ' when the list selection changes; the list index becomes the enum value directly, so
            ' item i must name the value i.
            myStyle.Alignment = CType(AlignmentBox.SelectedIndex, TextAlignEnum)
            Return myStyle
        End Get
    End Property

    Public Sub New(ByVal st As Style)
        MyBase.New()
        ' Writing st to a stylesheet string and parsing it back yields a new object, so edits made
        ' in this dialog never touch the caller's style.
        myStyle = manager.Style.GetStyleFromStyleSheetString(manager.Style.GetStyleSheetString(st))

        Text = Languages.GetString("frmStyleDialog")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 170)

        FontButton.SetBounds(10, 10, 160, 25)
        FontButton.Text = Languages.GetString("frmFontText")
        BackColorButton.SetBounds(190, 10, 160, 25)
        BackColorButton.Text = Languages.GetString("htmlEditorBtnBackgroundColorToolTip")
        AlignmentBox.SetBounds(10, 45, 340, 25)
        AlignmentBox.DropDownStyle = ComboBoxStyle.DropDownList
        For Each name As String In [Enum].GetNames(GetType(TextAlignEnum))
            AlignmentBox.Items.Add(name)
        Next
        ' Clamps the stored alignment into the list: with four items, a value of 7 selects index 3
        ' and a negative value selects index 0.
        AlignmentBox.SelectedIndex = Math.Max(0, Math.Min(AlignmentBox.Items.Count - 1, CInt(myStyle.Alignment)))
        SampleLabel.SetBounds(10, 80, 340, 45)
        SampleLabel.BorderStyle = BorderStyle.FixedSingle
        SampleLabel.Text = "AaBbCc"
        OKButton.SetBounds(190, 135, 75, 25)
        OKButton.Text = Languages.GetString(119)
        ' With DialogResult set, clicking OK or Cancel closes the modal dialog with that result,
        ' so neither button needs a Click handler.
        OKButton.DialogResult = DialogResult.OK
        CancelBtn.SetBounds(275, 135, 75, 25)
        CancelBtn.Text = Languages.GetString(120)
        CancelBtn.DialogResult = DialogResult.Cancel
        AcceptButton = OKButton
        CancelButton = CancelBtn
        Controls.AddRange(New Control() {FontButton, BackColorButton, AlignmentBox, SampleLabel, OKButton, CancelBtn})
        ' Shows the copied style in the sample before any change is made.
        ShowSample()
    End Sub

    Private Sub ShowSample()
        SampleLabel.Font = myStyle.Font
        SampleLabel.ForeColor = myStyle.Color
        SampleLabel.BackColor = myStyle.BackGroundColor
    End Sub

    Private Sub FontButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FontButton.Click
        ' On OK the font, size and colour are all taken from frmFont; any other result leaves the
        ' style as it was.
        Dim fd As New frmFont(myStyle.Font, myStyle.FontSize, myStyle.Color)
        If AppServices.ShowModalDialog(Me, fd) = DialogResult.OK Then
            myStyle.Font = fd.FontObj
            myStyle.FontSize = fd.FontSize
            myStyle.Color = fd.Color
            ShowSample()
        End If
    End Sub

    Private Sub BackColorButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackColorButton.Click
        Dim cd As New ColorDialog
        ' Starts the colour dialog on the current background, so pressing OK without picking a
        ' colour keeps it.
        cd.Color = myStyle.BackGroundColor
        If AppServices.ShowModalDialog(Me, cd) = DialogResult.OK Then
            myStyle.BackGroundColor = cd.Color
            ShowSample()
        End If
    End Sub
End Class
