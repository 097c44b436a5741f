''' <summary>
''' Checks that CloneToolBar rebuilds a named toolbar of one toolbars manager in another. The tools
''' the bar uses, including those inside a popup menu, are copied into the target manager with their
''' captions but without their shortcuts. The group-start marks of the tool instances on the bar
''' carry over.
''' </summary>
Public Class InfragisticsHelperTests
    <Fact>
    Public Sub CloneToolBarCopiesToolsMenusAndGroupStarts()
        Dim main As New UltraToolbarsManager, own As New UltraToolbarsManager
        Dim find As New ButtonTool("ID_Find")
        find.SharedProps.Caption = "Find"
        find.SharedProps.Shortcut = Shortcut.CtrlF
        main.Tools.Add(find)
        Dim menu As New PopupMenuTool("ID_Menu")
        main.Tools.Add(menu)
        menu.Tools.AddTool("ID_Find")
        Dim bar As UltraToolbar = main.Toolbars.AddToolbar("DetailDocBar")
        bar.Tools.AddTool("ID_Find")
        bar.Tools.AddTool("ID_Menu").InstanceProps.IsFirstInGroup = True

        Dim copy As UltraToolbar = InfragisticsHelper.CloneToolBar(main, own, "DetailDocBar")

        ' There are only two tools, because the Find tool is copied once although both the bar and
        ' the menu refer to it.
        Assert.Equal(2, own.Tools.Count)
        Assert.Equal("Find", own.Tools("ID_Find").SharedProps.Caption)
        Assert.Equal(Shortcut.None, own.Tools("ID_Find").SharedProps.Shortcut)
        Assert.Equal(Shortcut.CtrlF, find.SharedProps.Shortcut)
        Assert.True(copy.Tools("ID_Menu").InstanceProps.IsFirstInGroup)
        Assert.False(copy.Tools("ID_Find").InstanceProps.IsFirstInGroup)
        Assert.Equal("ID_Find", CType(own.Tools("ID_Menu"), PopupMenuTool).Tools("ID_Find").Key)
    End Sub
End Class
