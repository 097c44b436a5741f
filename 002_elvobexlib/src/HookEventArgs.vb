''' <summary>
''' Event data holding a hook code and two pointer-sized parameters, filled in after construction.
''' </summary>
Public Class HookEventArgs
	Inherits EventArgs

	Public HookCode As Integer

	Public wParam As IntPtr

	Public lParam As IntPtr

	Public Sub New()
	End Sub
End Class
