Imports elvobex.lib
Imports Infragistics.Win.UltraWinTabControl

Namespace controls
''' <summary>
''' The left-hand tabs of the main window: the structure tree of the open structure. Hands the
''' NfEvents on to its tree.
''' </summary>
Friend Class ExplorerTabControl
    Inherits NfControl

    ''' <summary>
    ''' The tab control; its one tab ("Structure") holds the tree.
    ''' </summary>
    Protected ReadOnly ExplorerTab As New UltraTabControl
    Protected ReadOnly myStructureControl As New StructureControl

    Public Sub New()
        MyBase.New()
        Dim tab As New UltraTab
        tab.Key = "Structure"
        tab.TabPage = New UltraTabPageControl
        myStructureControl.Dock = DockStyle.Fill
        tab.TabPage.Controls.Add(myStructureControl)
        ExplorerTab.Dock = DockStyle.Fill
        ExplorerTab.Controls.Add(tab.TabPage)
        ExplorerTab.Tabs.AddRange(New UltraTab() {tab})
        Controls.Add(ExplorerTab)
    End Sub

    ''' <summary>
    ''' The structure tree of the main window (MainManager.ActiveStructureControl).
    ''' </summary>
    Public ReadOnly Property StructureControl() As StructureControl
        Get
            Return myStructureControl
        End Get
    End Property

    ''' <summary>
    ''' StartApp names the tab; every event goes on to the tree.
    ''' </summary>
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        If ev.Type = NfEvent.EventTypeEnum.StartApp Then
            ExplorerTab.Tabs("Structure").Text = languages.Languages.GetString(202)
        End If
        myStructureControl.HandleEvent(ev)
    End Sub

End Class
End Namespace
