' Stand-in for Infragistics.Win.UltraWinStatusBar: the status bar of the main form, a standard
' StatusStrip.
Namespace Infragistics.Win.UltraWinStatusBar

    Public Class UltraStatusBar
        Inherits StatusStrip
    End Class

End Namespace
