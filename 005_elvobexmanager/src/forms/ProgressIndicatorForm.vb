' Shows a progress window for a ProgressMonitor while it reports work. Counting-switch and monitor
' callbacks may come from any thread: each records the owner's bounds on that thread, then
' marshals a UI method through Invoke. StartUI shows and resets the window, MonitorChanged copies
' the monitor's state and passes the cancel request back, and FinishUI hides it. The window stays
' hidden until StartUI runs, and the owner's Move event keeps it centred.
Imports elvobex.lib
Imports elvobex.manager.languages
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports SHDocVw
Imports System.Drawing
Imports System.Threading


Namespace forms
Partial Friend Class ProgressIndicatorForm
    Inherits System.Windows.Forms.Form
    Implements elvobex.lib.ProgressMonitor.IProgressMonitorListener

    '******************* PUBLIC METADATA *******************
    Public Monitor As ProgressMonitor
    ''' <summary>
    ''' Set by the Cancel button and copied into Monitor.Cancel only on the next progress update.
    ''' </summary>
    Protected Cancelled As Boolean
    Protected WithEvents OwnerForm As System.Windows.Forms.Form
    '******************************************************

    Protected MyThreadSafeHandle As IntPtr
    Protected MessageDelivery As CountingSwitch
    Protected ParentRect As Rectangle
    ''' <summary>
    ''' While True, SetVisibleCore refuses to show the form, so creating the handle early does not
    ''' display it.
    ''' </summary>
    Protected KeepInvisible As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Activated(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Activated
        Monitor_BeginProgressUI()
    End Sub

    Protected Sub Deactivated(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Deactivated
        Monitor_EndProgressUI()
    End Sub

    Public Sub ProgressChanged(ByVal sourcePm As ProgressMonitor) Implements ProgressMonitor.IProgressMonitorListener.ProgressChanged
        Monitor_ProgressChanged(sourcePm)
    End Sub

    Private Sub Monitor_BeginProgressUI()
        SetParentRect()
        Cancelled = False
        Dim d As New Util.ParameterlessDelegate(AddressOf StartUI)
        ' Without a handle, Invoke would fail, so the start request is dropped.
        If Me.IsHandleCreated Then
            Me.Invoke(d)
        End If
    End Sub

    Private Sub Monitor_EndProgressUI()
        SetParentRect()
        Dim d As New Util.ParameterlessDelegate(AddressOf FinishUI)
        If Me.IsHandleCreated Then
            Me.Invoke(d)
        End If
    End Sub

    Private Sub Monitor_ProgressChanged(ByVal pm As ProgressMonitor)
        SetParentRect()
        Dim d As New Util.ParameterlessDelegate(AddressOf MonitorChanged)
        If Me.IsHandleCreated Then
            Me.Invoke(d)
        End If
    End Sub

    Private Sub OwnerForm_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles OwnerForm.Move
        If Not Me.IsHandleCreated Then Return
        Dim d As New Util.ParameterlessDelegate(AddressOf CenterForm)
        With OwnerForm
            SetParentRect()
            Me.Invoke(d)
        End With
    End Sub

    Protected Sub Decreased(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Decreased
    End Sub

    Protected Sub Increased(ByVal source As CountingSwitch) Implements ICountingSwitchListener.Increased
    End Sub

    ''' <summary>
    ''' Keeps the owner's bounds, which CenterForm centres on; taken on the calling thread.
    ''' </summary>
    Private Sub SetParentRect()
        If OwnerForm IsNot Nothing Then ParentRect = OwnerForm.Bounds
    End Sub

    Private Sub CenterForm()
        With ParentRect
            ' Example: an owner at Left 100 with Width 800 and a form of Width 400 gives Left 100
            ' + (800 − 400) / 2 = 300.
            Me.Left = CInt(.Left + ((.Width - Me.Width) / 2))
            Me.Top = CInt(.Top + ((.Height - Me.Height) / 2))
        End With
    End Sub


    ''' <summary>
    ''' Creates the handle before subscribing, so callbacks arriving right after subscription pass
    ''' the IsHandleCreated checks and are not dropped.
    ''' </summary>
    Public Sub New(ByVal progressMonitor As ProgressMonitor, ByVal parentForm As Form)
        Me.New()
        OwnerForm = parentForm
        CancelBtn.Text = Languages.GetString(Lngs.Cancel)
        Me.CreateHandle()
        Me.Monitor = progressMonitor
        Monitor.EventSource.Subscribe(Me)
    End Sub

    Private Sub StartUI()
        Timer.Enabled = True
        CancelBtn.Enabled = True
        With ProgressBar
            .Value = 0
        End With
        DescrLabel.Text = ""
        HeaderLabel.Text = ""
        CancelBtn.Visible = Monitor.MayCancel
        ' Must come before Show, or SetVisibleCore would block it.
        KeepInvisible = False
        Me.Show()
        Me.Activate()
        Application.DoEvents()
    End Sub

    Private Sub FinishUI()
        ' Returns activation to the owner's modal child before the window is hidden.
        AppServices.GetModalChild(OwnerForm).Activate()
        Me.Hide()
        Timer.Enabled = False
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        ' The request is only recorded here; MonitorChanged forwards it to the monitor.
        Cancelled = True
        CancelBtn.Enabled = False
        DescrLabel.Text = Languages.GetString(Lngs.CloseBtn)
        Application.DoEvents()
    End Sub

    Private Sub ProgressIndicatorForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        CenterForm()
    End Sub

    Private Sub MonitorChanged()
        With Monitor
            With ProgressBar
                ' If progress is past its maximum, both are reset to 0. Otherwise the order of
                ' assignments keeps Value inside the bar's range at each step. With Maximum 10,
                ' Progress 15 and MaxProgress 20, Maximum rises to 20 before Value becomes 15.
                ' With Maximum 10, Progress 5 and MaxProgress 8, Value becomes 5 before Maximum
                ' drops to 8.
                If Monitor.MaxProgress < Monitor.Progress Then
                    .Value = 0
                    .Maximum = 0
                ElseIf Monitor.Progress > .Maximum Then
                    .Maximum = Monitor.MaxProgress
                    .Value = Monitor.Progress
                Else
                    .Value = Monitor.Progress
                    .Maximum = Monitor.MaxProgress
                End If
            End With
            DescrLabel.Text = .Info
            HeaderLabel.Text = .Title
            Me.Text = .Title
            If Cancelled Then
                .Cancel = True
            End If
        End With
        ' Brings the window to the front on every update so it stays visible above other windows.
        MyThreadSafeHandle = Me.Handle
        Util.BringWindowToFront(MyThreadSafeHandle)
        Application.DoEvents()
    End Sub

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        ' Hiding is always allowed; showing only happens once KeepInvisible is False.
        If Not value Or Not KeepInvisible Then
            MyBase.SetVisibleCore(value)
        End If
    End Sub

    Public Class SpecialButton
        Inherits Infragistics.Win.Misc.UltraButton

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
        End Sub

    End Class

End Class
End Namespace
