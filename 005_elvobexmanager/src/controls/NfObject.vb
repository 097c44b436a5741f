' Non-control base class that keeps the MainManager handed over by a StartApp event.
Namespace controls
Friend Class NfObject

    Friend mm As MainManager

    Friend Overridable Shadows Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
        End Select
    End Sub

End Class
End Namespace
