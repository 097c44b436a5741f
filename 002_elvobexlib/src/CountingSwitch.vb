''' <summary>
''' Counts nested activations and notifies listeners as the count rises or falls and as it crosses
''' between zero and one. Activate and Deactivate change the count under a lock on the instance,
''' then fire events outside that lock. Subscribe and Unsubscribe replay the current count, so each
''' listener receives balanced Activated/Deactivated and Increased/Decreased calls.
''' </summary>
Public Class CountingSwitch
    Protected counter As Integer

    Protected listeners As List(Of ICountingSwitchListener)
#Region "Public Methods"
    ''' <summary>
    ''' Going from 0 to 1 fires Activated then Increased, while going from 1 to 2 fires only
    ''' Increased.
    ''' </summary>
    Public Sub Activate()
        Dim newCount As Integer
        SyncLock Me
            counter += 1
            newCount = counter
        End SyncLock
        If newCount = 1 Then
            FireEvent(EventTypeEnum.Activated)
        End If
        FireEvent(EventTypeEnum.Increased)
    End Sub
    ''' <summary>
    ''' Each call must pair with an earlier Activate. Going from 1 to 0 fires Decreased then
    ''' Deactivated, and a call at zero throws ProgrammingError.
    ''' </summary>
    Public Sub Deactivate()
        Dim newCount As Integer
        SyncLock Me
            counter -= 1
            newCount = counter
            If counter = -1 Then
                Throw New ex.ProgrammingError("CountingSwitch passed below zero!")
            End If
        End SyncLock
        FireEvent(EventTypeEnum.Decreased)
        If newCount = 0 Then
            FireEvent(EventTypeEnum.Deactivated)
        End If
    End Sub

    Public ReadOnly Property Active() As Boolean
        Get
            SyncLock Me
                Return counter > 0
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' A late subscriber receives Activated once and then Increased once per count, so a count of 3
    ''' gives Activated plus three Increased. The replay also runs for a listener already in the
    ''' list, though it is added only once.
    ''' </summary>
    Public Overridable Sub Subscribe(ByVal listener As ICountingSwitchListener)
        If listeners Is Nothing Then
            listeners = New List(Of ICountingSwitchListener)
        End If
        If counter > 0 Then
            FireEvent(listener, EventTypeEnum.Activated)
            FireEvent(listener, EventTypeEnum.Increased, counter)
        End If
        If Not listeners.Contains(listener) Then
            listeners.Add(listener)
        End If
    End Sub
    ''' <summary>
    ''' Replays Decreased once per count and then Deactivated, so the listener ends balanced even if
    ''' it is not in the list.
    ''' </summary>
    Public Sub Unsubscribe(ByVal listener As ICountingSwitchListener)
        If counter > 0 Then
            FireEvent(listener, EventTypeEnum.Decreased, counter)
            FireEvent(listener, EventTypeEnum.Deactivated)
        End If
        If listeners IsNot Nothing AndAlso listeners.Contains(listener) Then
            listeners.Remove(listener)
        End If
    End Sub
#End Region
#Region " Private and Protected Methods"
    Protected Sub FireEvent(ByVal listener As ICountingSwitchListener, ByVal eventType As EventTypeEnum, ByVal times As Integer)
        For i As Integer = 1 To times
            FireEvent(listener, eventType)
        Next
    End Sub

    Protected Sub FireEvent(ByVal eventType As EventTypeEnum)
        If listeners Is Nothing Then Exit Sub
        ' The ToArray snapshot lets callbacks subscribe or unsubscribe without breaking the loop.
        For Each listener As ICountingSwitchListener In listeners.ToArray()
            FireEvent(listener, eventType)
        Next
    End Sub

    Protected Sub FireEvent(ByVal listener As ICountingSwitchListener, ByVal eventType As EventTypeEnum)
        Select Case eventType
            Case CountingSwitch.EventTypeEnum.Increased
                listener.Increased(Me)
            Case CountingSwitch.EventTypeEnum.Decreased
                listener.Decreased(Me)
            Case CountingSwitch.EventTypeEnum.Deactivated
                listener.Deactivated(Me)
            Case CountingSwitch.EventTypeEnum.Activated
                listener.Activated(Me)
        End Select
    End Sub
#End Region
#Region "Protected Data and Properties"
    Protected Enum EventTypeEnum
        Increased
        Decreased
        Activated
        Deactivated
    End Enum
#End Region
End Class
