Namespace ex
	''' <summary>
	''' Derives straight from Exception, so handlers for UserInteractiveException or
	''' InternalException do not catch it.
	''' </summary>
	Public Class ReadOnlyException
		Inherits Exception
	End Class
End Namespace
