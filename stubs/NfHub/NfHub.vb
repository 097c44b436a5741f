' Stand-in for NfHub, the program's plug-in hub (CreateObject("NfHub.HubCreator")), a separate
' program that is not shipped here. The hub tells the plug-ins listening to it when the program
' has a structure open and when no longer; here it raises those events in the program itself.
Namespace NfHub

    <Runtime.InteropServices.ProgId("NfHub.HubCreator")>
    Public Class HubCreator
        Private Shared ReadOnly hub As New Hub

        Public Function GetHub() As Hub
            Return hub
        End Function
    End Class

    Public Class Hub
        Public Event AppStarted()
        Public Event AppTerminated()

        Public Sub FireAppStarted()
            RaiseEvent AppStarted()
        End Sub

        Public Sub FireAppTerminated()
            RaiseEvent AppTerminated()
        End Sub
    End Class

End Namespace
