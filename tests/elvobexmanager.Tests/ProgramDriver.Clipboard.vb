''' <summary>The driver's view of nodes moved between places: a second window, drops.</summary>
Partial Public Class ProgramDriver
    ''' <summary>
    ''' Makes the other main window the active one, as a click into it does (without a window
    ''' manager no window is activated).
    ''' </summary>
    Public Sub SwitchWindow()
        OnWindowThread(Function()
                           Dim other As MainForm = Application.OpenForms.OfType(Of MainForm).First(Function(f) f.Manager IsNot Manager)
                           AppMain.Hub.ActiveMainManager = other.Manager
                           Return True
                       End Function)
    End Sub

    ''' <summary>Closes the active window, as its close box does; the other becomes the active one.</summary>
    Public Sub CloseWindow()
        OnWindowThread(Function()
                           Manager.Form.Close()
                           Return True
                       End Function)
    End Sub
End Class
