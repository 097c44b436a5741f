' Shows a two-button form whose OK and Cancel buttons both close it, with Cancel also setting a
' flag.
Namespace forms
Friend Class BetaLicenseForm

    ''' <summary>
    ''' Set only by the Cancel handler, so it stays False after OK.
    ''' </summary>
    Protected cancelled As Boolean

    Shared Sub DoDialog(ByVal mm As MainManager)
        Dim dlg As New BetaLicenseForm(mm)
    End Sub


    Protected Sub New(ByVal mm As MainManager)
        MyBase.New()
        InitializeComponent()
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        cancelled = True
        Me.Close()
    End Sub
End Class
End Namespace
