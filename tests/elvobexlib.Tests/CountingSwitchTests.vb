''' <summary>
''' Checks that CountingSwitch counts nested activations. The first Activate reports activation and
''' an increase, and each further one an increase. Each Deactivate reports a decrease, and the one
''' that reaches zero also reports deactivation. A listener that subscribes while the switch is
''' active gets the events so far replayed, and deactivating past zero throws ProgrammingError.
''' </summary>
Public Class CountingSwitchTests
    ''' <summary>
    ''' Records each callback as one letter, so a whole sequence can be compared as a single string.
    ''' </summary>
    Private Class Recorder
        Implements ICountingSwitchListener

        Public ReadOnly Events As New List(Of String)

        Public Sub Activated(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Activated
            Events.Add("A")
        End Sub

        Public Sub Deactivated(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Deactivated
            Events.Add("D")
        End Sub

        Public Sub Increased(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Increased
            Events.Add("+")
        End Sub

        Public Sub Decreased(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Decreased
            Events.Add("-")
        End Sub
    End Class

    <Fact>
    Public Sub NestedActivationsNotifyListenersAndLateSubscribersGetReplay()
        Dim sw As New CountingSwitch
        Dim early As New Recorder
        sw.Subscribe(early)
        sw.Activate()
        sw.Activate()
        Dim late As New Recorder
        sw.Subscribe(late)
        ' The replay sends the late recorder one activation and one increase per level, as if it
        ' had seen both Activate calls.
        Assert.Equal("A++", String.Join("", late.Events))
        sw.Deactivate()
        ' One level is still held, so the switch stays active.
        Assert.True(sw.Active)
        sw.Deactivate()
        Assert.False(sw.Active)
        Assert.Equal("A++--D", String.Join("", early.Events))
        Assert.Throws(Of ex.ProgrammingError)(Sub() sw.Deactivate())
    End Sub
End Class
