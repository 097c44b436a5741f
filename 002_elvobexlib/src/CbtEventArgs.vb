''' <summary>
''' Event data describing a window: its handle, title, class name, and whether it is a dialog.
''' </summary>
Public Class CbtEventArgs : Inherits EventArgs

  Public Handle As IntPtr

  Public Title As String

  Public ClassName As String

  Public IsDialogWindow As Boolean

End Class
