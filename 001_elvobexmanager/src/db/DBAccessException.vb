' A database access error that always offers an ADODBException to inspect, and that passes through
' the message of a nested access error.
Imports elvobex.lib.ex


Namespace db
	<Serializable()> Public Class DBAccessException
		Inherits EnvironmentError
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal text As String)
			MyBase.new(text)
		End Sub
		Public Sub New(ByVal text As String, ByVal InnerException As Exception)
			MyBase.new(text, InnerException)
		End Sub
		Public ReadOnly Property ADOException() As ADODBException
			Get
				If TypeOf Me.InnerException Is ADODBException Then
					Return CType(Me.InnerException, ADODBException)
				Else
					' Callers can run the Is* checks without a null test; on this empty instance
					' they all return False.
					Return New ADODBException("", Nothing)
				End If
			End Get
		End Property
		Public Overrides ReadOnly Property Message() As String
			Get
				If TypeOf Me.InnerException Is DBAccessException Then
					' The inner exception's Message is this same override, so a chain of nested
					' access errors yields the innermost message.
					Return Me.InnerException.Message
				End If
				Return MyBase.Message
			End Get
		End Property
	End Class
End Namespace
