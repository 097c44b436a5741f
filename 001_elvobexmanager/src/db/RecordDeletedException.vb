' A user-interactive exception that is always built with a message and the exception that caused
' it.
Imports elvobex.lib.ex


Namespace db
	<Serializable()> Public Class RecordDeletedException
		Inherits UserInteractiveException
		Sub New(ByVal text As String, ByVal innerException As Exception)
			MyBase.New(text, innerException)
		End Sub
	End Class
End Namespace
