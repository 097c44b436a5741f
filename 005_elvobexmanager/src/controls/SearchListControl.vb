Imports elvobex.manager.db
Imports Infragistics.Win.UltraWinGrid
Imports System.ComponentModel

Namespace controls
Partial Friend Class SearchListControl

    Public Sub New()
        MyBase.New()
        ' Search results are not editable.
        MyEditable = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Shadows hides the base member of the same name, so code holding this control as its base
    ''' type reads the base field instead.
    ''' </summary>
    Public Shadows ListID As Integer

    Protected mySearchControl As SearchControl

#Region " properties "

    Public ReadOnly Property SearchControl() As SearchControl
        Get
            Return Me.mySearchControl
        End Get
    End Property

    Public Sub SetSearchControl(ByVal ctrl As SearchControl)
        Me.mySearchControl = ctrl
    End Sub

#End Region

    ''' <summary>
    ''' Deleting from search results does nothing. The delete entry is also hidden from the context
    ''' menu in AdaptMenu.
    ''' </summary>
    Public Overrides Sub DoDelete()
    End Sub

#Region " tasks related to control activation "

    Public Overrides Sub AdaptMenu()
        MyBase.AdaptMenu()
        mm.Menus.ToolSetVisible("ID_GotoThis", True)
        mm.Menus.ToolSetVisible("ID_ItemNew", False)

        With CType(mm.Form.ToolBars.Tools("ID_PopMenuItems"), Infragistics.Win.UltraWinToolbars.PopupMenuTool)
            .Tools("ID_PromoteNodes").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
            .Tools("ID_ItemDelete").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
            .Tools("ID_ShowSoftlinkTarget").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
        End With

        ' disable paste in menu
        mm.Menus.EnablePasteMenu(False)

    End Sub

    Public Overrides Sub RestoreMenu()
        MyBase.RestoreMenu()
    End Sub

    Protected Overrides Sub OnListLoaded()
        MyBase.OnListLoaded()

        ' no batch edit from search list
        mm.Form.RecordUIState(GlobalDeclarations.UIContextEnum.GlobalList)

    End Sub
#End Region

#Region " initiating actions "

    Protected Overrides Sub Grid_AfterRowActivate(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Grid_AfterRowActivate(sender, e)
        ' A hit is a node of the structure: "go to this node" can take it there.
        mm.Menus.EnableTools(New EnableReasonEnum() {EnableReasonEnum.reIsManagerNode, EnableReasonEnum.reHasOriginal}, True)

        ' locate in structure
        Dim ParentID As Integer
        ' The tree is positioned on the structure ancestor of the hit, not on the hit node itself.
        ParentID = mm.db.TreeModel.GetStructureAncestor(Me.GetCurNodeID)
        mm.ActiveStructureControl.LocateNode(ParentID, True, Nothing)

        ' search in active record
        ' highlight complete search words if the Control is currently in AllWords Mode
        If SearchControl.SearchOptionAllWords.Checked Then
            ' In all-words mode only the first search word is highlighted in the editor, not the
            ' whole search string.
            mm.Form.DetailControl.Editor.Search(SearchControl.SearchWords(0))
        Else
            mm.Form.DetailControl.Editor.Search(SearchControl.SearchString)
        End If
    End Sub

    ''' <summary>
    ''' Unlike row activation, this always highlights the full search string, whatever the all-words
    ''' option says.
    ''' </summary>
    Public Overrides Sub OnListActivate()
        MyBase.OnListActivate()
        ' The hit's reasons, which leaving the list gave back (RestoreMenu), hold again.
        If Grid.ActiveRow IsNot Nothing Then mm.Menus.EnableTools(New EnableReasonEnum() {EnableReasonEnum.reIsManagerNode, EnableReasonEnum.reHasOriginal}, True)
        ' locate item in structure and active record
        Dim ParentID As Integer
        ParentID = mm.db.TreeModel.GetStructureAncestor(Me.GetCurNodeID)
        mm.ActiveStructureControl.LocateNode(ParentID, True, Nothing)
        ' search in active record
        mm.Form.DetailControl.Editor.Search(SearchControl.SearchString)
    End Sub

    Public Overrides Sub OnListDeactivate()
        mm.ActiveStructureControl.ClearTempNode()
    End Sub

#End Region

#Region " overloads "

    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)

        ' react by type
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                Me.SetToolbar(MainForm.SearchListBarKey)

                Me.RegisterContextMenu("ID_PopMenuItems")
        End Select
        ' SearchControl must be set before any event arrives, because it is used here without a
        ' check. On FinishApp the list and the search control each drop their link to the other.
        SearchControl.HandleEvent(ev)
        If ev.Type = NfEvent.EventTypeEnum.FinishApp Then
            SearchControl.SetListControl(Nothing)
            SetSearchControl(Nothing)
        End If
    End Sub

#End Region

#Region " initiate actions after search "

    Private Sub CheckGridSize()
        With mm.Form.SplitContainer2
            ' The splitter is raised to at least the two minimum heights combined. For example, 80
            ' + 120 = 200, so a distance of 150 becomes 200, while a distance of 250 stays as it
            ' is.
            If .SplitterDistance < SearchControl.MinimumSize.Height + Grid.MinimumSize.Height Then
                .SplitterDistance = SearchControl.MinimumSize.Height + Grid.MinimumSize.Height
            End If
        End With
    End Sub

    Public Sub AfterSearch()
        ' initial load
        DoLoadGridData()

        ' disable sorting through clicking the header
        Me.Grid.DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select

        ' check sizes
        CheckGridSize()

        ' set focus to grid
        Grid.Select()
    End Sub

    Public Function GetWriteCursor() As Cursor
        Return WriteCursor
    End Function

#End Region

#Region " overrides "

    ''' <summary>
    ''' Returns True, unlike the sibling list, which returns False.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property TreeClickWillChangeTab() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasCloseButton() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Me.SuspendLayout()
        Grid.Dock = DockStyle.Fill
        Me.ResumeLayout()
    End Sub

#End Region

End Class
End Namespace
