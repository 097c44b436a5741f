''' <summary>
''' Generic class without members, typed over an AsyncWorker subtype.
''' </summary>
Public Class AsyncReceiver(Of WorkerType As elvobex.lib.AsyncWorker)

End Class
