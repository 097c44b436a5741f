Option Explicit On 

Imports Infragistics.Win
Imports Infragistics.Shared


Namespace controls
	''' <summary>
	''' Clicks still select through SelectionStrategyExtended; only dragging with the button held is
	''' kept from selecting more rows.
	''' </summary>
	Friend Class CustomSelectionStrategy
		Inherits Infragistics.Win.SelectionStrategyExtended
		Public Sub New(ByVal manager As Infragistics.Win.ISelectionManager)
			MyBase.New(manager)
		End Sub
		
		' Overrides OnMouseMove so that the base class's implementation does not run.
		' This keeps rows from being selected when the mouse is moved with the button pressed.
		Public Overrides Sub OnMouseMove(ByVal item As Infragistics.Shared.ISelectableItem, ByRef msginfo As Infragistics.Win.MouseMessageInfo)
		End Sub
	End Class
End Namespace
