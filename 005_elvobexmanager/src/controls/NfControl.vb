' Base user control that reacts to application lifecycle events and gives derived controls
' drag-and-drop helpers. StartApp stores the MainManager and sizes the drag area, and FinishApp
' drops that reference. A drag may start once the pointer leaves the box recorded at mouse-down.
' The grace period is active while this control is the drag source and fewer than 333 ticks have
' passed since DragTime.
Imports elvobex.lib

Namespace controls
Friend Class NfControl
    Inherits UserControl

#Region " protected variables "
    ' Drag and Drop
    Protected DragBoxFromMouseDown As Rectangle
    ''' <summary>
    ''' Long.MaxValue means no drag time is recorded; IsGracePeriodActive tests for it first, which
    ''' also keeps DragTime + DropGracePeriod from overflowing.
    ''' </summary>
    Protected DragTime As Long = Long.MaxValue
    Protected DragSize As Size
    Protected isActiveDragSource As Boolean
    Protected Const DropGracePeriod As Long = 333
#End Region

#Region " private variables "
    Protected WithEvents mm As MainManager

#End Region

#Region " Form designer variables "
    Protected MouseWithinControlAndNoButtonPressed As Boolean

#End Region

#Region " Constructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region " Event Handling "

    Public Overridable Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager

                ' A system drag size of 4x4 gives an 32x32 area here.
                DragSize.Width = SystemInformation.DragSize.Width * 8
                DragSize.Height = SystemInformation.DragSize.Height * 8
            Case NfEvent.EventTypeEnum.FinishApp
                ' disconnect from MainManager
                mm = Nothing
        End Select
    End Sub

#End Region

#Region " Drag and Drop "

    Protected Sub ClearDragBox()
        DragBoxFromMouseDown = Rectangle.Empty
    End Sub

    Protected Function CanStartDragNow(ByVal posX As Integer, ByVal posY As Integer) As Boolean
        If DragBoxExists AndAlso Not DragBoxFromMouseDown.Contains(posX, posY) Then
            Return True
        End If
        Return False
    End Function

    Protected Function IsGracePeriodActive() As Boolean
        If DragTime <> Long.MaxValue AndAlso Util.GetTickCount() < DragTime + DropGracePeriod AndAlso isActiveDragSource Then
            Return True
        End If
        Return False
    End Function

    Protected ReadOnly Property DragBoxExists() As Boolean
        Get
            Return Not DragBoxFromMouseDown.Equals(Rectangle.Empty)
        End Get
    End Property

#End Region
End Class
End Namespace
