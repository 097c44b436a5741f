Imports elvobex.lib

''' <summary>
''' Tells whether the main window is disabled by a modal dialog of this thread, so that commands
''' coming from outside (COM) do not run behind it. Initialize starts watching the thread's modal
''' dialogs, Finish stops.
''' </summary>
Friend Class ModalityManagerClass
    Protected myForm As Form
    Protected ModalDialogs As New CountingSwitch

    Public Sub New(ByVal form As Form)
        myForm = form
    End Sub

    Public Sub Initialize()
        AddHandler Application.EnterThreadModal, AddressOf EnterThreadModal
        AddHandler Application.LeaveThreadModal, AddressOf LeaveThreadModal
    End Sub

    Public Sub Finish()
        RemoveHandler Application.EnterThreadModal, AddressOf EnterThreadModal
        RemoveHandler Application.LeaveThreadModal, AddressOf LeaveThreadModal
    End Sub

    ''' <summary>
    ''' A modal dialog is open, or the window has been disabled.
    ''' </summary>
    Public ReadOnly Property FormDisabled() As Boolean
        Get
            Return ModalDialogs.Active OrElse Not myForm.Enabled
        End Get
    End Property

    Private Sub EnterThreadModal(ByVal sender As Object, ByVal e As EventArgs)
        ModalDialogs.Activate()
    End Sub

    Private Sub LeaveThreadModal(ByVal sender As Object, ByVal e As EventArgs)
        If ModalDialogs.Active Then ModalDialogs.Deactivate()
    End Sub
End Class
