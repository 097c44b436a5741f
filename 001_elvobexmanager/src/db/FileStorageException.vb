' A user-facing storage error whose message names both paths, for example "Source: a.doc, Target:
' b.doc".
Imports elvobex.lib.ex

Namespace db
	<Serializable()> Public Class FileStorageException
		Inherits UserInteractiveException
		Public Sub New(ByVal source As String, ByVal target As String)
			MyBase.New("Source: " + source + ", Target: " + target)
		End Sub
	End Class
End Namespace
