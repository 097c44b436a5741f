Partial Class DocListControl

#Region " Von Windows Form Designer generierter Code "

    'UserControl überschreibt den Löschvorgang um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer erfordert.
    Private components As System.ComponentModel.IContainer

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Kann mit dem Windows Form-Designer modifiziert werden.  
    'Die Verwendung des Code-Editors zum Ändern ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance2 As Infragistics.Win.Appearance
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DocListControl))
        appearance2 = New Infragistics.Win.Appearance
        Me.SuspendLayout()
        '
        'DocListControl
        '
        Me.Name = "DocListControl"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
