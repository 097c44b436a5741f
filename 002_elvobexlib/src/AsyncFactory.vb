''' <summary>
''' Generic class over an AsyncWorker subtype, with a parameterless AsyncMain method.
''' </summary>
Public Class AsyncFactory(Of WorkerType As elvobex.lib.AsyncWorker)

  Public Sub AsyncMain()
  End Sub

End Class
