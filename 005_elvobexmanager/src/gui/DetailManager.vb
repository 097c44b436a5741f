' Keeps a MainManager reference from construction and replaces it with the event's MainManager
' whenever a StartApp event arrives.
Option Compare Text
Imports elvobex.manager.controls
Namespace gui
Friend Class DetailManager
	Protected mm As MainManager

	Public Sub New(ByVal newMainManager As MainManager)
		mm = newMainManager
	End Sub


	Sub HandleEvent(ByVal ev As NfEvent)
		Select Case ev.Type
			Case NfEvent.EventTypeEnum.StartApp
				mm = ev.MainManager
		End Select
	End Sub

End Class
End Namespace
