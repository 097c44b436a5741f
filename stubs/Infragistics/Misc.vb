' Stand-in for Infragistics.Win.Misc: button, group box and label on the standard Button, GroupBox
' and Label; their appearance gives them its colours and image. The look settings (button
' styles, focus rectangles, hot tracking, app styling) leave the standard look.
Namespace Infragistics.Win.Misc

    Public Enum GroupBoxBorderStyle
        [Default]
        None
        Rectangular
    End Enum

    Public Class UltraButton
        Inherits Button

        Private ReadOnly link As New AppearanceLink(Me)

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property

        Public ReadOnly Property HotTrackAppearance() As New Appearance
        ''' <summary>
        ''' AcceptsFocus is only stored, so the button still takes the focus when clicked; in
        ''' Infragistics, False keeps the button from taking the focus.
        ''' </summary>
        Public Property AcceptsFocus() As Boolean = True
        Public Property ButtonStyle() As UIElementButtonStyle
        Public Property ImageSize() As Size
        Public Property ImageTransparentColor() As Color
        Public Property ShowFocusRect() As Boolean = True
        Public Property ShowOutline() As Boolean = True
        Public Property UseAppStyling() As Boolean = True
        Public Property UseFlatMode() As DefaultableBoolean
        Public Property UseHotTracking() As DefaultableBoolean
        Public Property UseOsThemes() As DefaultableBoolean

        Public WriteOnly Property BackColorInternal() As Color
            Set(ByVal value As Color)
                BackColor = value
            End Set
        End Property
    End Class

    Public Class UltraGroupBox
        Inherits GroupBox
        Implements ISupportInitialize

        Private ReadOnly link As New AppearanceLink(Me)

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property

        Public Shadows Property BorderStyle() As GroupBoxBorderStyle
        Public Property StyleSetName() As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraLabel
        Inherits Label

        Private ReadOnly link As New AppearanceLink(Me)

        Public Property Appearance() As Appearance
            Get
                Return link.Appearance
            End Get
            Set(ByVal value As Appearance)
                link.Appearance = value
            End Set
        End Property
    End Class

End Namespace
