''' <summary>
''' Contract for objects that receive a controls.NfEvent through HandleEvent.
''' </summary>
Interface IEventHandler
    Sub HandleEvent(ByVal ev As controls.NfEvent)
End Interface
