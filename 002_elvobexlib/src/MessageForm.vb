''' <summary>
''' Shows a message and caption in two labels on a form placed over its owner, centered on the
''' owner's bounds, or on the screen when no owner is given. The constructor sets Owner before
''' centering because centering reads it, and Message replaces the label text later.
''' </summary>
Public Class MessageForm

    Protected mMessage As String
    Protected mCaption As String

    Public Sub New(ByVal message As String, ByVal caption As String, ByVal owner As System.Windows.Forms.Form)
        InitializeComponent()
        Me.Owner = owner
        mMessage = message
        mCaption = caption
        CenterForm()
        lblMessage.Text = mMessage
        lblCaption.Text = mCaption
    End Sub

    Private Sub CenterForm()
        If Owner Is Nothing Then
            Me.CenterToScreen()
        Else
            Me.Left = CInt(Owner.Location.X + (Owner.Width - Width) / 2)
            Me.Top = CInt(Owner.Location.Y + (Owner.Height - Height) / 2)
        End If
    End Sub

    Public Property Message()
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal Value)
            lblMessage.Text = CStr(Value)
        End Set
    End Property

End Class
