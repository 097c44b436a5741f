' A user-interactive exception with the usual three constructors, each passing its message and
' cause to the base class.
Imports elvobex.lib.ex

Namespace db
	<Serializable()> _
	Public Class RecordResynchedException
		Inherits UserInteractiveException
		Sub New()
			MyBase.New()
		End Sub
		Sub New(ByVal text As String)
			MyBase.new(text)
		End Sub
		Sub New(ByVal text As String, ByVal InnerException As Exception)
			MyBase.new(text, InnerException)
		End Sub
	End Class
End Namespace
