''' <summary>
''' Contracts for a progress display that a caller drives: it sets the title, info text and current
''' or maximum progress, and polls for cancellation; the derived interface also takes a store list
''' and returns a command.
''' </summary>
Public Interface IProgressUI
	Sub BeginUI(ByVal mayCancel As Boolean)
	Sub EndUI()
	Sub SetTitle(ByVal title As String)
	Sub SetInfo(ByVal info As String)
	Function QueryCancel() As Boolean
	Sub SetProgress(ByVal progress As Integer)
	Sub UpdateProgress(ByVal increment As Integer)
	Sub SetMaxProgress(ByVal maxProgress As Integer, ByVal resetProgress As Boolean)
	Function GetCurrentProgress() As Integer
	Function GetMaxProgress() As Integer
	ReadOnly Property IsShowing() As Boolean
End Interface

Public Interface IOutlookProgressUI
	Inherits IProgressUI

	Sub SetStoreList(ByVal storeList As IList)
	Function QueryCommand() As OutlookCommand
End Interface
