' Shows a modal warning dialog with a message and, optionally, an exception whose details can be
' opened from it. DoDialog is the only entry point. It fills in a default message and title,
' stores the exception in myEx, and shows the form. On Load, InitializeGUI sets the captions and
' the icon, and hides the details button when myEx is Nothing. The details button passes myEx to
' AppServices.DebugDisplayException.
Imports elvobex.lib.languages

Public Class MsgAndExForm
#Region "Interface"
    Public Shared Sub DoDialog(ByVal owner As Form, ByVal ex As Exception, Optional ByVal msg As String = Nothing, Optional ByVal title As String = Nothing)
        ' When no message is given, one is built from the exception's type name and text, such as
        ' "InvalidOperationException: ..." for an InvalidOperationException.
        If Util.IsBlank(msg) AndAlso ex IsNot Nothing Then
            msg = TypeName(ex) & ": " & ex.Message
        End If
        If Util.IsBlank(title) Then title = AppServices.AppTitle
        Using dlg As New MsgAndExForm
            ' This must be set before ShowModalDialog, because the Load handler reads myEx to
            ' decide whether btnDetails stays visible.
            dlg.myEx = ex
            dlg.lbMsg.Text = msg
            dlg.Text = title
            Dim result = AppServices.ShowModalDialog(owner, dlg)
        End Using
    End Sub

#End Region

#Region "Private"

    Protected Sub New()
        ' Dieser Aufruf ist für den Designer notwendig.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub SqlServerLoginForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        InitializeGUI()
    End Sub


    Private Sub InitializeGUI()
        ' The OK caption comes from a different language key when AppServices.SpecialMode is on.
        If AppServices.SpecialMode Then
            btnOK.Text = Languages.GetString("SEOk")
        Else
            btnOK.Text = Languages.GetString("OK")
        End If
        btnDetails.Text = Languages.GetString("BtnDetail")
        If myEx Is Nothing Then
            btnDetails.Visible = False
        End If
        ' The system warning icon is taken at 16x16, copied to a bitmap, and then stretched to a
        ' 24x24 box. The Using block disposes only the icon, not the bitmap copy.
        Using warnIcon As New Drawing.Icon(System.Drawing.SystemIcons.Warning, 16, 16)
            PictureBox1.Image = warnIcon.ToBitmap
        End Using
        PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
        PictureBox1.Size = New System.Drawing.Size(24, 24)
        PictureBox1.Visible = True
    End Sub

    Private Sub btnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetails.Click
        elvobex.lib.AppServices.DebugDisplayException(Me, myEx, False, False, Nothing, False)
    End Sub

    Protected myEx As Exception
#End Region
End Class
