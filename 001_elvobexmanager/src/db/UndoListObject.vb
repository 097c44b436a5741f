' Pairs an arbitrary UI-side description with the list of undo actions it groups, and displays
' that description's text when turned into a string.
Option Strict On

Namespace db
''' <summary>
''' Used for the undo-redo-list.
''' </summary>
Public Class UndoListObject

    Public UIActionInfo As Object
    Public ActionList As List(Of elvobex.manager.DB.UndoRedo.UndoAction)

    ''' <summary>
    ''' Stores the caller's list reference itself, so later changes to that list show up here.
    ''' </summary>
    Public Sub New(ByVal UIActionInfo As Object, _
            ByVal ActionList As List(Of elvobex.manager.DB.UndoRedo.UndoAction))
        Me.UIActionInfo = UIActionInfo
        Me.ActionList = ActionList
    End Sub

    Public Overrides Function ToString() As String
        ' With no description, falls back to the default type-name text instead of dereferencing
        ' Nothing.
        If Me.UIActionInfo Is Nothing Then
            Return MyBase.ToString
        End If
        Return Me.UIActionInfo.ToString
    End Function

End Class
End Namespace
