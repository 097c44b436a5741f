' Four parameterless user-interactive exceptions for record and node conditions. They carry no
' data, so callers tell them apart only by type.
Imports elvobex.lib.ex

Namespace db
	<Serializable()> Public Class RecordChangedException
		Inherits UserInteractiveException
		Sub New()
			MyBase.New()
		End Sub
	End Class
	<Serializable()> Public Class NodeInfertileException
		Inherits UserInteractiveException
		Sub New()
			MyBase.New()
		End Sub
	End Class
	<Serializable()> Public Class CircularNodeChainException
		Inherits UserInteractiveException
		Sub New()
			MyBase.New()
		End Sub
	End Class
	<Serializable()> Public Class DeleteAllNodesException
		Inherits UserInteractiveException
		Sub New()
			MyBase.New()
		End Sub
	End Class
End Namespace
