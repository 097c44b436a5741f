' Stand-in for Infragistics.Win.UltraWinToolTip: the tooltip manager of a form, on a standard
' ToolTip.

Namespace Infragistics.Win.UltraWinToolTip

    Public Class UltraToolTipManager
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ContainingControl() As ContainerControl
    End Class

End Namespace
