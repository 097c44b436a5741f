' Helpers for Infragistics toolbars. They provide a draw filter that hides focus rectangles and
' fill a popup menu with the user's SendTo entries. They also copy tools, popup menus and toolbars
' from one toolbar manager to another. The copy functions call each other and reuse any tool or
' toolbar whose key already exists in the target, so shared tools are copied only once.
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports elvobex.ShellFolders
Public Class InfragisticsHelper

    ''' <summary>
    ''' Passed to CloneSerializableObject whenever CloneTool copies a non-menu tool.
    ''' </summary>
    Public Shared binder As New Infragistics.Shared.Serialization.Binder()

    Public Class NoFocusRectDrawFilterClass
        Implements Infragistics.Win.IUIElementDrawFilter

        Public Function DrawElement(ByVal drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean Implements Infragistics.Win.IUIElementDrawFilter.DrawElement
            Return True
        End Function

        ''' <summary>
        ''' Only the AfterDrawFocus phase is filtered. DrawElement returns True for it, which tells
        ''' the control that phase is handled, so no focus rectangle is painted.
        ''' </summary>
        Public Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase Implements Infragistics.Win.IUIElementDrawFilter.GetPhasesToFilter
            Return DrawPhase.AfterDrawFocus
        End Function
    End Class
    Public Shared ReadOnly NoFocusRectDrawFilter As New NoFocusRectDrawFilterClass

    Public Shared Sub PopulateSendToMenu(ByVal menuTool As PopupMenuTool)
        Dim SendToPath As String

        Try
            SendToPath = ShellFolders.GetShellFolder(ShellFolders.SpecialFolders.SendTo, False)
        Catch ex As Exception
            ' If the SendTo folder cannot be found, the menu is left untouched and no error is
            ' raised.
            Return
        End Try

        ' A menu that already has tools is taken as filled, so calling this again does nothing.
        If menuTool.Tools.Count > 0 Then Exit Sub
        Dim di As New DirectoryInfo(SendToPath), fi As FileInfo
        Dim i As Int32
        For Each fi In di.GetFiles
            If fi.Attributes And FileAttributes.Hidden Then Continue For
            ' i counts only visible files, so keys run ID_SendToItem1, ID_SendToItem2, and so on,
            ' with no gaps.
            i += 1
            Dim fn As String = fi.FullName, ic As Icon = Nothing
            Dim bmp As Bitmap = Nothing
            ic = ShellFolders.GetAssociatedIcon(fn)
            If ic IsNot Nothing Then
                bmp = ic.ToBitmap
            End If
            Dim sendToTool As New ButtonTool("ID_SendToItem" & i)
            sendToTool.SharedProps.AppearancesSmall.Appearance.Image = bmp
            sendToTool.SharedProps.Caption = ShellFolders.GetDisplayName(fn)
            ' The full file path goes in Tag so the click handler can find the target.
            sendToTool.Tag = fn
            ' The tool must first exist in the manager's Tools. The menu's AddTool then adds an
            ' instance by key.
            menuTool.ToolbarsManager.Tools.Add(sendToTool)
            menuTool.Tools.AddTool(sendToTool.Key)
        Next
    End Sub

    Public Shared Sub SetToolIcon(ByVal tbm As UltraToolbarsManager, ByVal toolId As String, ByVal ic As Icon)
        With tbm.Tools.Item(toolId).SharedProps
            ' toolId must exist in tbm, and ic must not be Nothing.
            .AppearancesSmall.Appearance.Image = ic.ToBitmap
        End With
    End Sub

    Public Shared Function CloneTool(ByVal tbm1 As UltraToolbarsManager, ByVal tbm2 As UltraToolbarsManager, ByVal toolKey As String) As ToolBase
        If tbm2.Tools.Exists(toolKey) Then
            Return tbm2.Tools(toolKey)
        End If
        Dim tool1 As ToolBase = tbm1.Tools(toolKey)
        If TypeOf tool1 Is PopupMenuTool Then
            ' Popup menus go through CloneMenu, which copies their child tools one by one.
            Return CloneMenu(tbm1, tbm2, toolKey)
        End If
        Dim tool2 As ToolBase = Infragistics.Shared.DisposableObject.CloneSerializableObject(tool1, binder)
        ' The copy gets no keyboard shortcut, whatever the source had.
        tool2.SharedProps.Shortcut = Shortcut.None
        tbm2.Tools.Add(tool2)
        Return tool2
    End Function

    Public Shared Function CloneToolBar(ByVal tbm1 As UltraToolbarsManager, ByVal tbm2 As UltraToolbarsManager, ByVal toolBarKey As String) As Infragistics.Win.UltraWinToolbars.UltraToolbar
        If tbm2.Toolbars.Exists(toolBarKey) Then
            Return tbm2.Toolbars(toolBarKey)
        End If
        Dim ntb As Infragistics.Win.UltraWinToolbars.UltraToolbar = tbm2.Toolbars.AddToolbar(toolBarKey)
        Dim newtool, tool1 As ToolBase
        For Each tool1 In tbm1.Toolbars(toolBarKey).Tools
            newtool = CloneTool(tbm1, tbm2, tool1.Key)
            ntb.Tools.AddTool(newtool.Key)
            With ntb.Tools.Item(newtool.Key)
                ' IsFirstInGroup belongs to the tool's place in this toolbar, so it is copied per
                ' instance from the source toolbar.
                .InstanceProps.IsFirstInGroup = tool1.InstanceProps.IsFirstInGroup
            End With
        Next
        Return ntb
    End Function

    Public Shared Function CloneMenu(ByVal tbm1 As UltraToolbarsManager, ByVal tbm2 As UltraToolbarsManager, ByVal menuToolKey As String) As Infragistics.Win.UltraWinToolbars.PopupMenuTool
        Dim newmtool As PopupMenuTool
        If tbm2.Tools.Exists(menuToolKey) Then
            Return tbm2.Tools(menuToolKey)
        End If
        Dim mtool1 As PopupMenuTool = tbm1.Tools(menuToolKey)

        ' Only the caption, small image and drop-down arrow style are copied from the source menu.
        newmtool = New PopupMenuTool(menuToolKey)

        Dim newtool, tool1 As ToolBase
        With newmtool.SharedProps
            .Caption = mtool1.SharedProps.Caption
            .AppearancesSmall.Appearance.Image = mtool1.SharedProps.AppearancesSmall.Appearance.Image
        End With
        newmtool.DropDownArrowStyle = mtool1.DropDownArrowStyle
        ' The menu is registered in tbm2 before its children are cloned. A child that leads back
        ' to this key then finds it through Exists, which stops the recursion.
        tbm2.Tools.Add(newmtool)
        For Each tool1 In mtool1.Tools
            newtool = CloneTool(tbm1, tbm2, tool1.Key)
            newmtool.Tools.AddTool(newtool.Key)
        Next
        Return newmtool
    End Function

    ''' <summary>
    ''' Only the caption and the small-appearance image are copied from tool1 to tool2.
    ''' </summary>
    Public Shared Sub CopyTextAndIcon(ByVal tool1 As ToolBase, ByVal tool2 As ToolBase)
        With tool2.SharedProps
            .Caption = tool1.SharedProps.Caption
            .AppearancesSmall.Appearance.Image = tool1.SharedProps.AppearancesSmall.Appearance.Image
        End With
    End Sub

End Class
