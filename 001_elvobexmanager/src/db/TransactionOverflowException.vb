' A user-interactive exception with three constructors; the parameterless one relies on the base
' class's parameterless constructor being called implicitly.
Imports elvobex.lib.ex

Namespace db
	<Serializable()> Public Class TransactionOverflowException
		Inherits UserInteractiveException
		Sub New()
		End Sub
		Sub New(ByVal text As String)
			MyBase.New(text)
		End Sub
		Sub New(ByVal text As String, ByVal InnerException As Exception)
			MyBase.new(text, InnerException)
		End Sub
	End Class
End Namespace
