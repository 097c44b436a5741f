Option Compare Text

Friend Class UIStateInfo
    ''' <summary>
    ''' List of currently selected nodes.
    ''' </summary>
    Public ListSelectedNodes As New NodeIdList

    ''' <summary>
    ''' Currently active node in list.
    ''' </summary>
    Public ListActiveNode As Integer

    ''' <summary>
    ''' List of currently selected nodes in tree view.
    ''' </summary>
    Public TreeSelectedNodes As New List(Of String)

    ''' <summary>
    ''' Currently active node in tree view.
    ''' </summary>
    Public TreeActiveNode As String

    ''' <summary>
    ''' Holds the current focus. If a list as actually the focus or e.g. a detail control.
    ''' </summary>
    Public Focus As GlobalDeclarations.UIContextEnum

    Public ListControl As controls.ListControl

    ''' <summary>
    ''' Only the active list node and active tree node count. Selections, focus and ListControl are
    ''' ignored, so states differing only in selection compare equal.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim s2 As UIStateInfo = TryCast(obj, UIStateInfo)
        If s2 Is Nothing Then
            ' Any other object type falls back to the base comparison.
            Return MyBase.Equals(obj)
        End If
        ' Under Option Compare Text, the tree node comparison ignores case, and Nothing equals "".
        Return s2.ListActiveNode = ListActiveNode And s2.TreeActiveNode = TreeActiveNode
    End Function

    ''' <summary>
    ''' Returns a deep copy of the current object.
    ''' </summary>
    Public Function Clone() As UIStateInfo
        ' Both selection lists get new instances, so edits to the copy never touch the original.
        Dim si As New UIStateInfo
        si.ListSelectedNodes = ListSelectedNodes.Clone
        si.ListActiveNode = ListActiveNode
        si.TreeSelectedNodes = New List(Of String)(TreeSelectedNodes)
        si.TreeActiveNode = TreeActiveNode
        si.Focus = Focus
        ' The list control itself is shared, not copied.
        si.ListControl = ListControl
        Return si
    End Function

End Class
