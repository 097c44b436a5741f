' Keeps the state of a progress display (position, maximum, title, info text, cancel flag) that
' worker code drives through IProgressUI, and reports every change to the UI. Each setter stores
' its value and calls FireChangeEvent, which raises the ProgressChanged event and notifies the
' listeners in EventSource, but only while the display is showing. A BeginUI call made while an
' operation is already running saves the running state as a snapshot on MyStack, and the matching
' EndUI restores it, so nested operations take over the display for a while. Suspend and Resume
' hide and re-show the display by counting, and their calls must be balanced.
Option Strict On
Public Class ProgressMonitor
     Implements IProgressUI, IOutlookProgressUI

#Region "ProgressMonitor.ProgressMonitorEventSource Klasse"

    ''' <summary>
    ''' Listener switch that accepts only IProgressMonitorListener subscribers and hands each of
    ''' them the owning monitor when it changes.
    ''' </summary>
    Public Class ProgressMonitorEventSource
        Inherits CountingSwitch
        Protected pm As ProgressMonitor

        Public Sub New(ByVal pm As ProgressMonitor)
            Me.pm = pm
        End Sub

        Public Overrides Sub Subscribe(ByVal listener As ICountingSwitchListener)
            Dim l As IProgressMonitorListener = TryCast(listener, IProgressMonitorListener)
            If l Is Nothing Then Throw New ex.ProgrammingError("ProgressMonitor.ProgressMonitorEventSource.Subscribe: Listener must be of Type IProgressMonitorListener")
            MyBase.Subscribe(listener)
            ' When the switch's counter is above zero, a late subscriber gets one change
            ' notification at once, so it can draw the current state without waiting for the next
            ' update.
            If Me.counter > 0 Then l.ProgressChanged(pm)
        End Sub

        Public Sub FireChange()
            If Me.listeners Is Nothing Then Exit Sub
            Dim s As IProgressMonitorListener
            ' Iterates over a snapshot from ToArray, so a listener can subscribe or unsubscribe
            ' inside its callback without breaking the enumeration.
            For Each s In Me.listeners.ToArray()
                s.ProgressChanged(pm)
            Next
        End Sub
    End Class

#End Region

#Region "interface IProgressMonitorListener"

    Public Interface IProgressMonitorListener
        Inherits ICountingSwitchListener
        Sub ProgressChanged(ByVal source As ProgressMonitor)
    End Interface

#End Region

#Region "Variablen"

    Protected MyProgress As Integer
    Protected MyTitle As String
    Protected MyInfo As String
    ''' <summary>
    ''' Set only from outside through Cancel, cleared by BeginUI, and read by the worker through
    ''' QueryCancel. CopyTo does not copy it, so Push and Pop leave it unchanged.
    ''' </summary>
    Protected MyCancel As Boolean
    Protected MyMayCancel As Boolean
    Protected MyMaxProgress As Integer
    ''' <summary>
    ''' Nesting depth of Suspend calls. The display may only reappear when Resume brings it back to
    ''' 0.
    ''' </summary>
    Protected MySuspendCounter As Integer
    Protected MyIsShowing As Boolean
    Protected MyIsInUse As Boolean
    ''' <summary>
    ''' Snapshots of outer operations, saved by Push when BeginUI is called again while MyIsInUse is
    ''' set.
    ''' </summary>
    Protected MyStack As New Stack(Of ProgressMonitor)

#End Region

#Region "Properties"

    Public Event BeginProgressUI()
    Public Event EndProgressUI()
    Public Event ProgressChanged(ByVal pm As ProgressMonitor)
    Public ReadOnly EventSource As New ProgressMonitorEventSource(Me)

#End Region

#Region "Stack Methoden"

    ''' <summary>
    ''' Copies every state field except MyCancel and MyStack into the target. Push and Pop use it to
    ''' save and restore the current operation.
    ''' </summary>
    Protected Sub CopyTo(ByVal pm As ProgressMonitor)
        pm.MyProgress = Me.MyProgress
        pm.MyTitle = Me.MyTitle
        pm.MyInfo = Me.MyInfo
        pm.MyMayCancel = Me.MyMayCancel
        pm.MyMaxProgress = Me.MyMaxProgress
        pm.MySuspendCounter = Me.MySuspendCounter
        pm.MyIsShowing = Me.MyIsShowing
        pm.MyIsInUse = Me.MyIsInUse
    End Sub

    Protected Sub Push()
        Dim pm As New ProgressMonitor
        Me.CopyTo(pm)
        Me.MyStack.Push(pm)
        ' Raises EndProgressUI for the outer operation before the inner one begins, so the UI sees
        ' a clean end and begin pair.
        Me.InternalEndUI()
    End Sub

    Protected Sub Pop()
        Dim mso As ProgressMonitor = Me.MyStack.Pop()
        mso.CopyTo(Me)
        ' Clears MyIsInUse after the restore so that InternalBeginUI sets it again and raises
        ' BeginProgressUI for the restored operation.
        Me.MyIsInUse = False
        Me.InternalBeginUI(Me.MyMayCancel)
    End Sub

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Counts nested suspensions and hides the display only if an operation is running and visible.
    ''' Later suspends just raise the counter.
    ''' </summary>
    Public Sub Suspend()
        Me.MySuspendCounter += 1
        If Me.MyIsInUse And Me.MyIsShowing Then
            RaiseEvent EndProgressUI()
            Me.EventSource.Deactivate()
            Me.MyIsShowing = False
        End If
    End Sub

    Public Sub [Resume]()
        Me.MySuspendCounter -= 1
        If MySuspendCounter < 0 Then Throw New ex.ProgrammingError("ProgressMonitor.Resume called with no previous call to Suspend")
        ' The display comes back only on the outermost Resume, and only if an operation is still
        ' in use. A full change event then brings the UI up to date.
        If Me.MySuspendCounter = 0 And Me.MyIsInUse And Not Me.MyIsShowing Then
            Me.MyIsShowing = True
            RaiseEvent BeginProgressUI()
            Me.EventSource.Activate()
            Me.FireChangeEvent()
        End If
    End Sub

    Public ReadOnly Property Progress() As Integer
        Get
            Return Me.MyProgress
        End Get
    End Property

    Public ReadOnly Property Info() As String
        Get
            Return Me.MyInfo
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return Me.MyTitle
        End Get
    End Property

    Public WriteOnly Property Cancel() As Boolean
        Set(ByVal Value As Boolean)
            Me.MyCancel = Value
        End Set
    End Property

    Public ReadOnly Property MayCancel() As Boolean
        Get
            Return Me.MyMayCancel
        End Get
    End Property

    Public ReadOnly Property MaxProgress() As Integer
        Get
            Return Me.MyMaxProgress
        End Get
    End Property

#End Region

#Region "Methoden, die der UI-Thread aufrufen darf"

    ''' <summary>
    ''' A nested call pushes the running operation first. The new one starts at progress 0 with
    ''' empty info, but keeps the previous title and maximum until they are set.
    ''' </summary>
    Protected Sub BeginUI(ByVal mayCancel As Boolean)
        If Me.MyIsInUse Then Me.Push()
        Me.MyProgress = 0
        Me.MyCancel = False
        Me.MyInfo = ""
        Me.InternalBeginUI(mayCancel)
    End Sub

    Private Sub IProgressUI_BeginUI(ByVal mayCancel As Boolean) Implements IProgressUI.BeginUI
        Me.BeginUI(mayCancel)
    End Sub

    ''' <summary>
    ''' Fires a change event before reading the flag, so the UI gets a chance to refresh while the
    ''' worker polls for cancellation.
    ''' </summary>
    Protected Function QueryCancel() As Boolean
        Me.FireChangeEvent()
        Return Me.MyCancel
    End Function

    Private Function IProgressUI_QueryCancel() As Boolean Implements IProgressUI.QueryCancel
        Return Me.QueryCancel()
    End Function

    Protected Sub SetMaxProgress(ByVal maxProgress As Integer, ByVal resetProgress As Boolean)
        Me.MyMaxProgress = maxProgress
        If resetProgress Then Me.MyProgress = 0
        ' Sends the event only when the current progress fits the new maximum. With max 50 and
        ' progress 80 (no reset), nothing is fired until progress is changed.
        If Me.MyProgress <= maxProgress Then Me.FireChangeEvent()
    End Sub

    Private Sub IProgressUI_SetMaxProgress(ByVal maxProgress As Integer, ByVal resetProgress As Boolean) Implements IProgressUI.SetMaxProgress
        Me.SetMaxProgress(maxProgress, resetProgress)
    End Sub

    Protected Sub SetProgress(ByVal progress As Integer)
        Me.MyProgress = progress
        Me.FireChangeEvent()
    End Sub

    Private Sub IProgressUI_SetProgress(ByVal progress As Integer) Implements IProgressUI.SetProgress
        Me.SetProgress(progress)
    End Sub

    Protected Sub SetTitle(ByVal title As String)
        Me.MyTitle = title
        Me.FireChangeEvent()
    End Sub

    Private Sub IProgressUI_SetTitle(ByVal title As String) Implements IProgressUI.SetTitle
        Me.SetTitle(title)
    End Sub

    Protected Sub SetInfo(ByVal info As String)
        Me.MyInfo = info
        Me.FireChangeEvent()
    End Sub

    Private Sub IProgressUI_SetInfo(ByVal info As String) Implements IProgressUI.SetInfo
        Me.SetInfo(info)
    End Sub

    ''' <summary>
    ''' Adds to the position without checking it against MyMaxProgress. A negative increment moves
    ''' the bar back.
    ''' </summary>
    Protected Sub UpdateProgress(ByVal increment As Integer)
        Me.MyProgress += increment
        Me.FireChangeEvent()
    End Sub

    Private Sub IProgressUI_UpdateProgress(ByVal increment As Integer) Implements IProgressUI.UpdateProgress
        Me.UpdateProgress(increment)
    End Sub

    ''' <summary>
    ''' Does nothing when no operation is running. Otherwise it ends the current one and, if an
    ''' outer one was pushed, restores it and shows it again.
    ''' </summary>
    Protected Sub EndUI()
        If Not Me.MyIsInUse Then Exit Sub
        Me.InternalEndUI()
        If Me.MyStack.Count > 0 Then Me.Pop()
    End Sub

    Private Sub IProgressUI_EndUI() Implements IProgressUI.EndUI
        Me.EndUI()
    End Sub

    ''' <summary>
    ''' Raises EndProgressUI even if the display was already hidden by Suspend.
    ''' </summary>
    Protected Sub InternalEndUI()
        RaiseEvent EndProgressUI()
        Me.EventSource.Deactivate()
        Me.MyIsShowing = False
        Me.MyIsInUse = False
    End Sub

    Protected Sub InternalBeginUI(ByVal mayCancel As Boolean)
        Me.MyMayCancel = mayCancel
        Me.MyIsShowing = True
        Me.MyIsInUse = True
        RaiseEvent BeginProgressUI()
        Me.EventSource.Activate()
        Me.FireChangeEvent()
    End Sub

#End Region

#Region " Methoden, die der User-Thread aufrufen muss "

    ''' <summary>
    ''' The single place where change notifications go out: first to event handlers, then to
    ''' EventSource listeners. Both are skipped while hidden or suspended.
    ''' </summary>
    Protected Sub FireChangeEvent()
        If Not Me.MyIsShowing Then Return
        RaiseEvent ProgressChanged(Me)
        Me.EventSource.FireChange()
    End Sub

#End Region

#Region "IOutlookProgressUI Interface"

    Protected Function QueryCommand() As OutlookCommand
    End Function

    Private Function IOutlookProgressUI_QueryCommand() As OutlookCommand Implements IOutlookProgressUI.QueryCommand
        Return Me.QueryCommand()
    End Function

    Protected Sub SetStoreList(ByVal storeList As IList)
    End Sub

    Private Sub IOutlookProgressUI_SetStoreList(ByVal storeList As IList) Implements IOutlookProgressUI.SetStoreList
        Me.SetStoreList(storeList)
    End Sub

#End Region

#Region "IProgressUI interface Ergänzung"

    Protected Function GetCurrentProgress() As Integer

        Return Me.MyProgress

    End Function

    Private Function IProgressUI_GetCurrentProgress() As Integer Implements IProgressUI.GetCurrentProgress

        Return Me.GetCurrentProgress

    End Function

    Protected Function GetMaxProgress() As Integer

        Return Me.MyMaxProgress

    End Function

    Private Function IProgressUI_GetMaxProgress() As Integer Implements IProgressUI.GetMaxProgress

        Return Me.GetMaxProgress

    End Function

#End Region

    Public ReadOnly Property IsShowing() As Boolean Implements IProgressUI.IsShowing
        Get
            Return Me.MyIsShowing
        End Get
    End Property

End Class
