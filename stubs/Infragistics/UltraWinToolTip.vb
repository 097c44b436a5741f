' Stand-in for Infragistics.Win.UltraWinToolTip: the tooltip manager of a form, on a standard
' ToolTip. A tooltip's title, if it has one, is shown as its first line.
Namespace Infragistics.Win.UltraWinToolTip

    Public Class UltraToolTipInfo
        Public Sub New(ByVal toolTipText As String, ByVal toolTipImage As ToolTipImage, ByVal toolTipTitle As String, ByVal enabled As DefaultableBoolean)
            Me.ToolTipText = toolTipText
            Me.ToolTipTitle = toolTipTitle
            Me.Enabled = enabled
        End Sub

        Public Property ToolTipText() As String
        Public Property ToolTipTitle() As String
        Public Property Enabled() As DefaultableBoolean
    End Class

    Public Class UltraToolTipManager
        Inherits Component

        Private ReadOnly tip As New ToolTip
        Private ReadOnly infos As New Dictionary(Of Control, UltraToolTipInfo)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ContainingControl() As ContainerControl
        Public Property DisplayStyle() As ToolTipDisplayStyle

        ''' <summary>0: the tooltip stays while the pointer rests (the standard tooltip's longest time).</summary>
        Public Property AutoPopDelay() As Integer
            Get
                Return tip.AutoPopDelay
            End Get
            Set(ByVal value As Integer)
                tip.AutoPopDelay = If(value > 0, value, 32767)
            End Set
        End Property

        Public Property InitialDelay() As Integer
            Get
                Return tip.InitialDelay
            End Get
            Set(ByVal value As Integer)
                tip.InitialDelay = value
            End Set
        End Property

        ''' <summary>The tooltip of a control, made empty if it has none yet.</summary>
        Public Function GetUltraToolTip(ByVal control As Control) As UltraToolTipInfo
            If Not infos.ContainsKey(control) Then SetUltraToolTip(control, New UltraToolTipInfo("", ToolTipImage.Default, "", DefaultableBoolean.Default))
            Return infos(control)
        End Function

        ''' <summary>Gives a control its tooltip; Nothing or a disabled one removes it.</summary>
        Public Sub SetUltraToolTip(ByVal control As Control, ByVal info As UltraToolTipInfo)
            If info Is Nothing Then
                infos.Remove(control)
                tip.SetToolTip(control, Nothing)
                Return
            End If
            infos(control) = info
            Dim text As String = info.ToolTipText
            If Not String.IsNullOrEmpty(info.ToolTipTitle) Then text = info.ToolTipTitle & vbCrLf & text
            tip.SetToolTip(control, If(info.Enabled = DefaultableBoolean.False, Nothing, text))
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
