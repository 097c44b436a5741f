''' <summary>
''' Abstract class without members; it is the constraint for the AsyncFactory and AsyncReceiver type
''' parameters.
''' </summary>
Public MustInherit Class AsyncWorker

End Class
