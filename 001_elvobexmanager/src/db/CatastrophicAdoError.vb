' Adds a localized notice after a blank line to the base message, and trims the result so an empty
' base message leaves no leading blank lines.
Imports elvobex.lib.ex


Namespace db
	<Serializable()> Public Class CatastrophicAdoError
		Inherits EnvironmentError
		Sub New(ByVal text As String, ByVal innerException As Exception)
			MyBase.new(text, innerException)
		End Sub
		Public Overrides ReadOnly Property Message() As String
			Get
				Dim ret As String = MyBase.Message
				ret += ControlChars.NewLine & ControlChars.NewLine & Languages.Languages.GetString("ErrorAdoCatastrophic")
				Return ret.Trim
			End Get
		End Property
	End Class
End Namespace
