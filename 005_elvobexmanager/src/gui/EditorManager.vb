Option Compare Text
Imports elvobex.lib
Imports elvobex.manager.controls
Namespace gui
''' <summary>
''' Connects one HTMLEditor pane to application events and exposes paste, find, style and content
''' access on it.
''' </summary>
Friend Class EditorManager
	Protected mm As MainManager

	Protected Editor As HTMLEditor

	Sub New(ByVal mainManager As MainManager)
		mm = mainManager
	End Sub

	<AppEvents()> _
	Sub HandleEvent(ByVal ev As NfEvent)
		Select Case ev.Type
			Case NfEvent.EventTypeEnum.StartApp
				mm = ev.MainManager
				' Editor is only assigned here, so StartApp must reach this handler before any
				' other event does.
				Editor = mm.Form.DetailControl.Editor
			Case NfEvent.EventTypeEnum.StartDB
			Case NfEvent.EventTypeEnum.FinishDB
		End Select
		' Every event is passed on to the editor, including StartDB and FinishDB, which get no
		' handling of their own here.
		Editor.HandleEvent(ev)
	End Sub

	''' <summary>
	''' Paste text from clipboard (if font formatting is possible take the settings from user options)
	''' </summary>
	Sub DoPaste()
		' The paste mode comes from the user options, not from the caller.
		Editor.Paste(Options.HtmlTextPasteMode)
	End Sub


	''' <summary>
	''' Show font and style options
	''' </summary>
	Sub ShowStyleDialog()
		Editor.SetDefaultStyle()
	End Sub

	''' <summary>
	''' Start Searching the text (for example for Search with next button from search dialog)
	''' </summary>
	''' <param name="txtSearch">Text which should be searched</param>
	''' <param name="optCase">Should be searched case sencitive</param>
	''' <param name="optWholeWords">Should be search only whole textwords</param>
	''' <param name="bShowMessage">Should a Messagebox be displayd if the text is not found</param>
	''' <remarks>Not implemented yet!</remarks>
	Sub StartSearch(ByRef txtSearch As String, ByRef optCase As Boolean, ByRef optWholeWords As Boolean, ByRef bShowMessage As Boolean)
	End Sub

	''' <summary>
	''' Open standard "Find and Replace"-dialog
	''' </summary>
	Sub DoFind()
		Editor.Find()
	End Sub

	''' <summary>
	''' Refreshing the whole content of the editor 
	''' </summary>
	<AppEvents()> _
		Sub AssignContent(ByVal Value As String, ByVal format As TextFormatEnum)
		' Any format other than Html or Rtf is loaded as plain text.
		If format = TextFormatEnum.Html Then
			Editor.SetText(Value, TextFormat.Html)
		ElseIf format = TextFormatEnum.Rtf Then
			Editor.SetText(Value, TextFormat.Rtf)
		Else
			Editor.SetText(Value, TextFormat.Plain)
		End If
	End Sub

	''' <summary>
	''' Returns the editors current content as HTML or RTF
	''' </summary>
	''' <returns>RTF/HTML-String</returns>
	Function GetContent() As String
		Return Editor.GetContent
	End Function

	''' <summary>
	''' Returns the format of the contents of the editor.
	''' </summary>
	''' <returns>RTF/HTML/Plain.</returns>
	Function GetFormat() As TextFormatEnum
		Return GetTextFormat(Editor)
	End Function

	Public Shared Function GetTextFormat(ByVal editor As HTMLEditor) As TextFormatEnum
		' Any editor format other than Html or Rtf is reported as Plain, so GetFormat never fails
		' on an unknown format.
		Select Case editor.GetTextFormat
			Case TextFormat.Html : Return TextFormatEnum.Html
			Case TextFormat.Rtf : Return TextFormatEnum.Rtf
			Case Else : Return TextFormatEnum.Plain
		End Select
	End Function
End Class
End Namespace
