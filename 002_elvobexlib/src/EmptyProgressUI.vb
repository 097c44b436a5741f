' Implements the progress UI interface without showing anything. Begin, end and title calls do
' nothing, and progress, maximum, increment and info values are only written to the debug output.
' IsShowing reports False, and the query functions return their type defaults: False for
' QueryCancel and 0 for both progress values.
Imports System
Public Class EmptyProgressUI
    Implements IProgressUI
    Public Sub BeginUI(ByVal mayCancel As Boolean) Implements IProgressUI.BeginUI
    End Sub
    ''' <summary>
    ''' No value is assigned, so this returns False and a caller polling for cancellation is never
    ''' told to stop.
    ''' </summary>
    Public Function QueryCancel() As Boolean Implements IProgressUI.QueryCancel
    End Function
    Public Sub SetMaxProgress(ByVal maxProgress As Integer, ByVal resetProgress As Boolean) Implements IProgressUI.SetMaxProgress
        Debug.WriteLine("Maximum: " & maxProgress)
    End Sub
    Public Sub SetProgress(ByVal progress As Integer) Implements IProgressUI.SetProgress
        Debug.WriteLine(progress)
    End Sub
    Public Sub SetInfo(ByVal info As String) Implements IProgressUI.SetInfo
        Debug.WriteLine(info)
    End Sub
    Public Sub UpdateProgress(ByVal increment As Integer) Implements IProgressUI.UpdateProgress
        Debug.WriteLine("Update um: " & increment)
    End Sub
    Public Sub EndUI() Implements IProgressUI.EndUI
    End Sub
    Public ReadOnly Property IsShowing() As Boolean Implements IProgressUI.IsShowing
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Nothing is tracked, so this and GetMaxProgress return 0 whatever values were set before.
    ''' </summary>
    Public Function GetCurrentProgress() As Integer Implements IProgressUI.GetCurrentProgress
    End Function
    Public Function GetMaxProgress() As Integer Implements IProgressUI.GetMaxProgress
    End Function
    Public Sub SetTitle(ByVal title As String) Implements IProgressUI.SetTitle
    End Sub
End Class
