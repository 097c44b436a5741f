' Gathers the ADO errors behind one COM failure into a single exception, keyed by each error's
' GetKey, and builds a combined message from them. Its predicates classify the failure by checking
' which keys are present.
Imports System.Runtime.InteropServices
Imports System.Text
Imports elvobex.lib.ex


Namespace db
	<Serializable()> Public Class ADODBException
		Inherits InternalException
		''' <summary>
		''' Hashtable.Add throws on a duplicate key, so each key can be recorded only once.
		''' </summary>
		Public ADOErrors As New Hashtable
		Public Sub Add(ByVal adoError As ADOError)
			ADOErrors.Add(adoError.GetKey, adoError)
		End Sub
		Public Overrides ReadOnly Property Message() As String
			Get
				' Without an inner exception, the message is Nothing.
				If InnerException Is Nothing Then
					Exit Property
				End If
				Dim sb As New StringBuilder
				sb.Append(InnerException.Message & vbCrLf & vbCrLf)
				Dim nErrors As Integer = ADOErrors.Count
				If nErrors = 0 Then
					sb.Append("No ADO  errors recorded!")
				Else
					Dim nError As Integer = 1
					' Hashtable enumeration does not keep the order of insertion, so errors may be
					' listed in any order.
					Dim nEnum As IDictionaryEnumerator = ADOErrors.GetEnumerator()
					Dim entry As DictionaryEntry
					Dim adoe As ADOError
					While nEnum.MoveNext()
						entry = CType(nEnum.Current, DictionaryEntry)
						adoe = CType(entry.Value, ADOError)
						' Numbers such as "ADO Error #1" and "#2" are added only when more than
						' one error is recorded.
						If nErrors > 1 Then
							sb.Append("ADO Error #" & nError & vbCrLf)
						End If
						sb.Append(adoe.ToString() & vbCrLf & vbCrLf)
						nError += 1
					End While
				End If
				Return sb.ToString()
			End Get
		End Property
		Public Sub New(ByVal text As String, ByVal innerException As COMException)
			MyBase.new(text, innerException)
		End Sub
		''' <summary>
		''' Hashtable keys compare case-sensitively, so each key here must match GetKey's string
		''' exactly.
		''' </summary>
		Public Function IsJetExclusiveLockError() As Boolean
			With ADOErrors
				Return .ContainsKey("dao3045")
			End With
		End Function
		Public Function IsDisplayRecommended() As Boolean
			With ADOErrors
				Return .ContainsKey("dao3260")
			End With
		End Function
		Public Function IsLockingError() As Boolean
			With ADOErrors
				Return .ContainsKey("sql1222") OrElse .ContainsKey("dao3218") OrElse .ContainsKey("dao3197") OrElse _
					.ContainsKey("dao3260") OrElse .ContainsKey("dao3624")
			End With
		End Function
		Public Function IsIndexInsertError() As Boolean
			With ADOErrors
				Return .ContainsKey("sql2627")
			End With
		End Function
		Public Function IsDeletedRecordError() As Boolean
			With ADOErrors
				Return .ContainsKey("dao3167") OrElse .ContainsKey("3643") OrElse .ContainsKey("3329")
			End With
		End Function
		Public Function IsOverflowError() As Boolean
			With ADOErrors
				Return .ContainsKey("dao3052")
			End With
		End Function
	End Class
	Public MustInherit Class ADOError
		''' <summary>
		''' The returned key is both the dictionary key and the value the predicates look for.
		''' </summary>
		Public MustOverride Function GetKey() As String
	End Class
End Namespace
