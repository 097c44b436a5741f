' Toolbar dock area that paints like its base, but shows any exception raised while painting in an
' error dialog instead of letting it escape.
Imports elvobex.lib
Namespace controls
Public Class ErrorCatchingTooblarArea : Inherits Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        Try
            MyBase.OnPaint(pe)
        Catch ex As Exception
            ' The exception is not rethrown, so that paint pass simply ends after the dialog.
            ErrorDisplayForm.DoDialog(Me.Parent, ex, Nothing, False, False, True)
        End Try
    End Sub
End Class
End Namespace
