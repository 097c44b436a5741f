' The tests share the program's module state (string table, licence in the registry), so they
' run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes any window still open (a message box, say) a second after it is created, and tells
''' whether it had to: a dialog the code shows then fails the test instead of blocking it.
''' </summary>
Friend Class DialogCloser
    Implements IDisposable

    Private WithEvents Timer As New Timer With {.Interval = 1000}
    Public HadToClose As Boolean

    Public Sub New()
        Timer.Start()
    End Sub

    Private Sub CloseAll() Handles Timer.Tick
        For Each f As Form In New ArrayList(Application.OpenForms)
            HadToClose = True
            f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub
End Class

''' <summary>A test that runs only in the child process another test starts for it.</summary>
Friend Class ChildProcessFactAttribute
    Inherits FactAttribute

    Public Sub New()
        If Environment.GetEnvironmentVariable("ELVOBEX_TEST_CHILD") Is Nothing Then Skip = "runs in its own process only"
    End Sub
End Class
