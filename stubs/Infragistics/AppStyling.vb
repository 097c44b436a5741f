' Stand-in for Infragistics.Win.AppStyling: a styling component that changes nothing, so the
' standard look of each control stays.

Namespace Infragistics.Win.AppStyling.Runtime

    Public Class InboxControlStyleSettings
        Public Sub New(ByVal styleSetName As String, ByVal useAppStyling As DefaultableBoolean)
        End Sub
    End Class

    Public Class InboxControlStyler
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub SetStyleSettings(ByVal control As Control, ByVal settings As InboxControlStyleSettings)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
