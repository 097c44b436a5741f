' Shows a localized modal message dialog with up to three buttons, an optional system icon and a
' check box for remembering the answer. DoDialog is the entry point: it returns a remembered
' answer straight away, or else builds the form, maps the MessageBoxButtons value onto the three
' buttons and shows it through AppServices.ShowModalDialog. It then writes the check box state and
' the result back through its ByRef arguments. Each button carries its DialogResult in Tag, and
' its click handler passes it to ButtonPressed, which records it so the closing handler lets the
' form close.
Imports elvobex.lib.languages

Public Class MessageBoxForm

    ''' <summary>
    ''' Result recorded by ButtonPressed; FormClosing compares it with DialogResult to decide
    ''' whether closing may go ahead.
    ''' </summary>
    Protected myResult As DialogResult
    Protected myButtons As MessageBoxButtons

    ''' <summary>
    ''' Two-choice sets use the outer Button1 and Button3, and a lone OK uses the middle Button2, so
    ''' YesNo shows Yes at Button1 and No at Button3.
    ''' </summary>
    Public Property Buttons() As MessageBoxButtons
        Set(ByVal value As MessageBoxButtons)
            ' Stored before the buttons are assigned because the ButtonResult setter reads
            ' myButtons to pick the OK caption.
            myButtons = value
            Select Case value
                Case MessageBoxButtons.YesNo
                    Me(Button1) = DialogResult.Yes
                    Me(Button3) = DialogResult.No
                    Me.AcceptButton = Button1
                Case MessageBoxButtons.OK
                    Me(Button2) = DialogResult.OK
                    Me.AcceptButton = Button2
                Case MessageBoxButtons.OKCancel
                    Me(Button1) = DialogResult.OK
                    Me(Button3) = DialogResult.Cancel
                    AcceptButton = Button1
                    CancelButton = Button3
                Case MessageBoxButtons.YesNoCancel
                    Me(Button1) = DialogResult.Yes
                    Me(Button2) = DialogResult.No
                    Me(Button3) = DialogResult.Cancel
                    AcceptButton = Button1
                    CancelButton = Button3
                Case MessageBoxButtons.RetryCancel
                    Me(Button1) = DialogResult.Retry
                    Me(Button3) = DialogResult.Cancel
                    AcceptButton = Button1
                    CancelButton = Button3
                Case MessageBoxButtons.AbortRetryIgnore
                    Me(Button1) = DialogResult.Abort
                    Me(Button2) = DialogResult.Retry
                    Me(Button3) = DialogResult.Ignore
                    ' AbortRetryIgnore makes Retry the default and sets no CancelButton.
                    AcceptButton = Button2
            End Select
        End Set
        Get
            Return myButtons
        End Get
    End Property
    ''' <summary>
    ''' Default indexer, so Me(Button1) = DialogResult.Yes stores the result in the button's Tag,
    ''' shows the button and gives it a localized caption; the click handlers read Tag back.
    ''' </summary>
    Default Public WriteOnly Property ButtonResult(ByVal btn As Button) As DialogResult
        Set(ByVal value As DialogResult)
            btn.Tag = value
            btn.Visible = True
            Select Case value
                Case DialogResult.Yes
                    btn.Text = Languages.GetString("Yes")
                Case DialogResult.No
                    btn.Text = Languages.GetString("No")
                Case DialogResult.OK
                    ' A single OK button in AppServices.SpecialMode takes its caption from the
                    ' "SEOk" string key, and OK in other button sets uses "OK".
                    If AppServices.SpecialMode AndAlso myButtons = MessageBoxButtons.OK Then
                        btn.Text = Languages.GetString("SEOk")
                    Else
                        btn.Text = Languages.GetString("OK")
                    End If
                Case DialogResult.Cancel
                    btn.Text = Languages.GetString("Cancel")
                Case DialogResult.Abort
                    btn.Text = Languages.GetString("Abort")
                Case DialogResult.Retry
                    btn.Text = Languages.GetString("Retry")
                Case DialogResult.Ignore
                    btn.Text = Languages.GetString("Ignore")
            End Select
        End Set
    End Property

    Private Sub CenterForm()
        ' Needs Owner to be set first. Example: owner at X=100 and 800 wide with this form 400
        ' wide gives Left = 100 + (800 - 400) / 2 = 300.
        Me.Left = CInt(Owner.Location.X + (Owner.Width - Width) / 2)
        Me.Top = CInt(Owner.Location.Y + (Owner.Height - Height) / 2)
    End Sub

    Public Property Message()
        Get
            Return lbMessage.Text
        End Get
        Set(ByVal Value)
            lbMessage.Text = CStr(Value)
        End Set
    End Property
    Protected Sub SetStrings()
        ' Yes/No style dialogs label the check box as remembering a choice, and the others as
        ' remembering that the information was seen.
        If Buttons = MessageBoxButtons.YesNo Or Buttons = MessageBoxButtons.YesNoCancel Then
            cbRecall.Text = Languages.GetString("DlgRecallChoice")
        Else
            cbRecall.Text = Languages.GetString("DlgRecallInfo")
        End If
    End Sub

    Public Shared Function DoDialog(ByVal owner As System.Windows.Forms.Form, _
                                    ByVal text As String, _
                                    ByVal buttons As MessageBoxButtons, _
                                    ByVal icon As MessageBoxIcon, _
                                    ByVal caption As String, _
                                    ByRef recall As Boolean, _
                                    ByRef recalledAnswer As DialogResult, _
                                    Optional ByVal noRecall As Boolean = False) As DialogResult
        ' A remembered answer skips the dialog entirely and is returned unchanged.
        If recall Then Return recalledAnswer
        Using wnd As New MessageBoxForm
        With wnd
            .lbMessage.Text = text
            .Text = caption
            .Buttons = buttons
            ' Owner is set before CenterForm runs, which reads the owner's location and size.
            .Owner = owner
            Select Case icon
                Case MessageBoxIcon.Information
                    .IconBox.Image = SystemIcons.Information.ToBitmap
                Case MessageBoxIcon.Error
                    .IconBox.Image = SystemIcons.Error.ToBitmap
                Case MessageBoxIcon.Exclamation
                    .IconBox.Image = SystemIcons.Exclamation.ToBitmap
                Case MessageBoxIcon.Question
                    .IconBox.Image = SystemIcons.Question.ToBitmap
            End Select
            If noRecall Then
                .cbRecall.Visible = False
                ' Without the check box, each button gets a 15-pixel bottom margin.
                .Button1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 15)
                .Button2.Margin = New System.Windows.Forms.Padding(0, 0, 0, 15)
                .Button3.Margin = New System.Windows.Forms.Padding(0, 0, 0, 15)
            End If

            If icon = MessageBoxIcon.None Then
                ' Moves the label 40 pixels left and widens it by 40 so it takes over the hidden
                ' icon's space.
                .lbMessage.Left -= 40
                .lbMessage.Width += 40
                .IconBox.Visible = False
            End If

            .CenterForm()
            .SetStrings()
            .Height = 100
            AppServices.ShowModalDialog(owner, wnd)
            ' Written back to the caller so that passing the same variables into later calls
            ' returns this answer without showing the dialog.
            recall = .cbRecall.Checked
            recalledAnswer = .DialogResult
            ' The bitmap came from ToBitmap and belongs to this form, so it is disposed here; the
            ' form itself is disposed by Using.
            If .IconBox.Image IsNot Nothing Then .IconBox.Image.Dispose()
            Return .DialogResult
        End With
        End Using
    End Function

    Protected Sub ButtonPressed(ByVal result As System.Windows.Forms.DialogResult)
        ' myResult is set before DialogResult so that the Close on the next step passes the
        ' FormClosing check.
        myResult = result
        Me.DialogResult = result
        Me.Close()
    End Sub
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Each click handler converts the Tag stored by ButtonResult back into a DialogResult.
        ButtonPressed(CType(DirectCast(sender, Button).Tag, DialogResult))
    End Sub
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ButtonPressed(CType(DirectCast(sender, Button).Tag, DialogResult))
    End Sub
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        ButtonPressed(CType(DirectCast(sender, Button).Tag, DialogResult))
    End Sub

    Protected Sub New()
        InitializeComponent()
        ' Caps the label width at the panel width minus 100 while keeping the designer's maximum
        ' height.
        lbMessage.MaximumSize = New Size(MainPanel.Width - 100, lbMessage.MaximumSize.Height)
    End Sub

    Private Sub MessageBoxForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult <> myResult Then e.Cancel = True 'check if the button wasn't clicked to close this dialog
    End Sub

    Private Sub MessageBoxForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If AcceptButton IsNot Nothing Then
            ' Draws the accept button in its default style and gives it focus, so Enter picks it
            ' straight away.
            AcceptButton.NotifyDefault(True)
            DirectCast(AcceptButton, Button).Select()
        End If
    End Sub
End Class
