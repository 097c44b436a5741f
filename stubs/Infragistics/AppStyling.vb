' Stand-in for Infragistics.Win.AppStyling: the application styling (style library, styler of the
' standard controls, runtime style editor) changes nothing, so each control keeps its standard
' look.

Namespace Infragistics.Win.AppStyling

    Public Module StyleManager
        ''' <summary>Would load a style library; the standard look stays.</summary>
        Public Sub Load(ByVal fileName As String)
        End Sub
    End Module

End Namespace

Namespace Infragistics.Win.AppStyling.Runtime

    Public Enum ApplyAppStyling
        [False]
        [True]
    End Enum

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

        Public Property ApplyAppStyling() As ApplyAppStyling

        Public Sub SetStyleSettings(ByVal control As Control, ByVal settings As InboxControlStyleSettings)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Would open the style editor; there are no styles to edit.</summary>
    Public Class AppStylistRuntime
        Inherits Component

        Public Sub ShowRuntimeApplicationStylingEditor(ByVal owner As IWin32Window, ByVal caption As String)
        End Sub
    End Class

End Namespace
