' Three parameterless internal exceptions that carry no data, so callers tell them apart only by
' type.
Imports elvobex.lib.ex


Namespace db
	<Serializable()> Public Class RecordsetEmptyException
		Inherits InternalException
		Sub New()
			MyBase.new()
		End Sub
	End Class
	<Serializable()> Public Class NoCurrentRecordException
		Inherits InternalException
		Sub New()
			MyBase.New()
		End Sub
	End Class
	<Serializable()> Public Class RecursionLevelException
		Inherits InternalException
		Sub New()
			MyBase.new()
		End Sub
	End Class
End Namespace
