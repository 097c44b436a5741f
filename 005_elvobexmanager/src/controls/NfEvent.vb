' Message passed to HandleEvent on controls and objects. It carries the event kind and the
' MainManager, with optional extra data; Param and ConfigChanges stay Nothing when omitted, and
' receivers store the MainManager on StartApp.
Namespace controls
Friend Class NfEvent

    Public Enum EventTypeEnum As Integer
        StartApp
        StartDB
        FinishDB
        FinishApp
        ConfigChange
    End Enum

    Public Type As EventTypeEnum
    Public MainManager As MainManager
    Public Param As Object
    Public ConfigChanges As OptionsForm.ChangedProperties


    Public Sub New(ByVal newType As EventTypeEnum, ByVal new_MainManager As MainManager, _
                   Optional ByVal new_Param As Object = Nothing, _
                   Optional ByVal new_configChanges As OptionsForm.ChangedProperties = Nothing)
        Type = newType
        MainManager = new_MainManager
        Param = new_Param
        ConfigChanges = new_configChanges
    End Sub

End Class
End Namespace
