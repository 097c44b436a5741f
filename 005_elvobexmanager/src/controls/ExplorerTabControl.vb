Imports elvobex.lib

Namespace controls
''' <summary>
''' The left-hand tabs of the main window: the structure tree (and the search) of the open
''' structure. Hands the NfEvents on to its controls.
''' </summary>
Friend Class ExplorerTabControl
    Inherits NfControl

    ''' <summary>
    ''' The structure tree of the main window (MainManager.ActiveStructureControl).
    ''' </summary>
    Public ReadOnly Property StructureControl() As StructureControl
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Throw New NotImplementedException()
    End Sub

End Class
End Namespace
