''' <summary>
''' Records one user action, with the navigation state before and after it, so the states can be
''' compared and restored.
''' </summary>
Friend Class UIActionInfo
    ''' <summary>
    ''' Name of action.
    ''' </summary>
    Public Name As String

    ''' <summary>
    ''' Description or additional details about action.
    ''' </summary>
    Public ReadOnly Detail As String

    ''' <summary>
    ''' Either state may be Nothing; Clone copies only the states that are set.
    ''' </summary>
    Public NavigationStateBefore As UIStateInfo
    Public NavigationStateAfter As UIStateInfo

    ''' <summary>
    ''' Control which has changed the ui-state.
    ''' </summary>
    Public ReadOnly Origin As controls.NfControl

    ''' <summary>
    ''' Returns a copy of the current object.
    ''' </summary>
    Public Function Clone() As UIActionInfo
        ' Name and Origin go through the constructor, so the clone shares the same Origin control
        ' instance.
        Dim ai As New UIActionInfo(Name, Origin)
        ' Deep-copies the states so later changes to the clone's selections leave this action
        ' unchanged.
        If NavigationStateAfter IsNot Nothing Then
            ai.NavigationStateAfter = NavigationStateAfter.Clone
        End If
        If NavigationStateBefore IsNot Nothing Then
            ai.NavigationStateBefore = NavigationStateBefore.Clone
        End If
        Return ai
    End Function

    ''' <summary>
    ''' Return Name
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Sub New(ByVal name As String, ByVal origin As controls.NfControl)
        Me.Origin = origin
        Me.Name = name
    End Sub

End Class
