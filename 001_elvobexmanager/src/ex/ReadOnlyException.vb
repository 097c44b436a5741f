' Beside the library's own exceptions, so that ex.* names reach elvobex.lib.ex from the manager too.
Namespace Global.elvobex.lib.ex
	''' <summary>
	''' Derives straight from Exception, so handlers for UserInteractiveException or
	''' InternalException do not catch it.
	''' </summary>
	Public Class ReadOnlyException
		Inherits Exception
	End Class
End Namespace
