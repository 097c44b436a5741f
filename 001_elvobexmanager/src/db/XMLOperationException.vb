Imports elvobex.lib.ex

Namespace db
	''' <summary>
	''' Like RecordLockedException, it keeps no fields and passes the text and inner exception
	''' straight to the UserInteractiveException constructors.
	''' </summary>
	<Serializable()> _
	Public Class XMLOperationException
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
