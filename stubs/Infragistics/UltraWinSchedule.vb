' Stand-in for Infragistics.Win.UltraWinSchedule: the date combo of the search form, a standard
' DateTimePicker.
Namespace Infragistics.Win.UltraWinSchedule

    Public Class UltraCalendarCombo
        Inherits DateTimePicker
        Implements ISupportInitialize

        Public Sub New()
            Format = DateTimePickerFormat.Short
        End Sub

        Public Property NonAutoSizeHeight() As Integer

        ''' <summary>The date chosen, without the time of day that the picker keeps.</summary>
        Public Shadows Property Value() As Date
            Get
                Return MyBase.Value.Date
            End Get
            Set(ByVal value As Date)
                MyBase.Value = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
