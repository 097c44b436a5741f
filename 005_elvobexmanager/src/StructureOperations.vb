' Manages the structure tree's nodes: cut, copy and drag through the clipboard, category images,
' branch deletion, reordering, undo and redo, plus new-project creation, save-as and branch
' export. Cut and copy place a DataObjectNf carrying node IDs on the clipboard. The cut object
' raises DataRequested to render file lists and HTML only on demand, and OperationComplete after a
' paste, which deletes the cut nodes. CutNodeIDs and CutRemainingNodeId hold the pending cut and
' are cleared by ResetCut, which PollClipboard calls once the clipboard loses the internal nodes
' format. HandleEvent must see StartApp before other members run, since it sets mm and db. Option
' Compare Text makes the format-name comparisons below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Text
Imports Infragistics.Win.UltraWinToolbars

Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.controls
Imports elvobex.manager.forms
Imports elvobex.manager.apps
Imports elvobex.manager.languages

Friend Class StructureOperations
	Friend mm As MainManager
    Friend db As DbMain

    ''' <summary>
    ''' Nodes of the pending cut. An empty list means no cut is pending, and ResetCut returns at
    ''' once in that case. The list is replaced rather than cleared, so the old list can still be
    ''' handed to FireResetCutNodes.
    ''' </summary>
    Public CutNodeIDs As New NodeIdList
    ''' <summary>
    ''' Node reported by the active structure control's GetRemainingNodeId when the cut was made.
    ''' OnInterInstanceMoveComplete refreshes to it when the active node was one of the cut nodes.
    ''' </summary>
    Public CutRemainingNodeId As Integer
    Public DraggedNodeIDs As New NodeIdList

	Public CurrentOpBasePathSource As String

	''' <summary>
	''' Declared WithEvents so the DataRequested and OperationComplete handlers below follow
	''' whatever object is assigned here. Assigning Nothing detaches them.
	''' </summary>
	Public WithEvents DataObjCut As DataObjectNf
	Public WithEvents DataObjDrag As DataObjectNf

	Public IsExternalDragOperation As Boolean

	Public Sub PollClipboard()
        Dim clipObj As IDataObject

		Try
			' Any failure reading the clipboard, for example while another process holds it open,
			' skips this poll and leaves the pending cut intact.
			clipObj = Clipboard.GetDataObject
		Catch ex As Exception
			Return
		End Try

		' Once another program replaces the clipboard content, the pending cut can no longer be
		' pasted, so its nodes are restored. A read-only cut never carries this format either, so
		' the next poll clears it. An empty clipboard has no data object under Mono.
		If clipObj Is Nothing OrElse Not clipObj.GetDataPresent(mm.Clipboard.InternalNodesFormat) Then
			ResetCut()
		End If
	End Sub

	''' <summary>
	''' Does nothing without a GUI. Handlers fired here still get the old IDs, while CutNodeIDs
	''' already reads empty, so a repeated call stops at the count check.
	''' </summary>
	Public Sub ResetCut()

		If Not mm.HasGui Then
			Return
		End If

		If Not CutNodeIDs Is Nothing Then
			If CutNodeIDs.Count = 0 Then
				Return
			End If

			Dim curCutNodeIDs As NodeIdList = CutNodeIDs
			CutNodeIDs = New NodeIdList
			CutRemainingNodeId = 0

			' Fired only after the fields are cleared, so listeners that read CutNodeIDs see no
			' pending cut.
			mm.FireResetCutNodes(curCutNodeIDs)
		End If
	End Sub

	''' <summary>
	''' Takes a write lock on the active node's structure record and holds it for as long as the
	''' modal dialog is open. The rollback after OK ends the transaction and with it the lock.
	''' </summary>
	Public Sub DoLockNodeForDebug()
		Dim trans As Transaction

		Try
			trans = db.PrepareTransaction("DoLockNodeForDebug")
			trans.Begin()

			' The control's default property with False is treated as the active node ID, as it is
			' in OnInterInstanceMoveComplete.
			Dim nodeID As Integer = CInt(mm.ActiveStructureControl(False))

			Dim nodeCursor As Db.Cursor = db.CreateCursor(Nothing, CursorType.ReadWrite)
			nodeCursor.FetchNodesTable()
			nodeCursor.MoveToNodeID(CInt(nodeID))

			nodeCursor.StructureRec.TryLock(ReadWriteEnum.Write, False)
			nodeCursor.StructureRec.Update(False, True)

			AppServices.MsgBox2(mm.Form, "You have pressed Ctrl-Alt-Shift-L, thereby locking the current structure node for the purpose of testing concurrent user access scenarios." & vbNewLine & vbNewLine & _
				"This lock applies to the structural information ('Nodes' table) that is otherwise only locked during actions that change the tree structure." & vbNewLine & vbNewLine & _
				"The lock will be lifted again as soon as you press the OK button on this dialog.", MsgBoxStyle.OkOnly, "Lock Current Node (ID " & nodeID & ")")

			trans.Rollback()

		Catch ex As Exception
			' The exception is converted before the rollback, so HandleDBException chooses its
			' message from the converted type.
			ex = db.ConvertException("DoLockNodeForDebug", ex, Nothing)
			If Not trans Is Nothing Then
				If trans.Running Then
					trans.Rollback()
				End If
			End If

			HandleDBException(ex, mm)
		End Try
	End Sub

	''' <summary>
	''' An object without the UIContext format counts as External. Read-only cuts omit that format,
	''' so they fall here too. Example: a UIContext of List gives Outlook, and any other value, such
	''' as Structure, gives Structure.
	''' </summary>
	Public Function GetSourceType(ByVal data As IDataObject) As SourceType
		If data.GetDataPresent("Elvobex UIContext") Then
			If data.GetData("Elvobex UIContext") <> UIContextEnum.List Then
				Return SourceType.Structure
			Else
				Return SourceType.Outlook
			End If
		Else
			Return SourceType.External
		End If
	End Function

	''' <summary>
	''' forDragging False builds a cut; True builds a drag object and files. A user without the edit
	''' right for the context gets no node formats, so a paste cannot move the nodes. Example:
	''' uiContext List with EditList False makes readOnlyMode True.
	''' </summary>
	Public Function SetCutData(ByVal nodeIDs As NodeIdList, ByVal forDragging As Boolean, ByVal basePath As String, ByVal uiContext As UIContextEnum, Optional ByVal dil As DocInfoList = Nothing) As IDataObject
		Dim data As New DataObjectNf(mm.Form, forDragging)

		Dim readOnlyMode As Boolean = ((uiContext = UIContextEnum.List And Not mm.UserAccess.EditList) OrElse (uiContext = UIContextEnum.Structure And Not mm.UserAccess.EditStructure))

		Try
			If Not readOnlyMode Then
				' Registered with no payload. Both DataRequested handlers return without data for
				' this format, so it only marks the object as holding nodes.
				data.SetData("Elvobex Nodes", False, Nothing)
				data.SetData(mm.Clipboard.InternalNodesFormat, False, nodeIDs)
				data.SetData("Elvobex Node Count", False, nodeIDs.Count)
				data.SetData("Elvobex UIContext", False, uiContext)
			End If

			If forDragging Then
				SetFiles(data, dil)
			End If

			data.SetData(DataObjectNf.SignalFailureFormat, False, Nothing)
			data.SetData(DataObjectNf.SignalSuccessFormat, False, Nothing)

			CurrentOpBasePathSource = basePath

			' A drag also carries the nodes' hyperlinks. If they cannot be read, the error is
			' shown and Nothing is returned before any drag state is stored.
			If forDragging Then
				Dim hyperlinks As HyperlinkList
				Try
					hyperlinks = mm.db.TreeModel.GetHyperlinks(nodeIDs)
				Catch ex As Exception
					HandleDBException(ex, mm)

					Return Nothing
				End Try

				data.SetData("Elvobex Hyperlinks", hyperlinks.ToString(True))

				DataObjDrag = data
				DraggedNodeIDs = nodeIDs
			Else
				DataObjCut = data
				' Only the cut path marks the object as cut data; SetCopyData does not.
				ClipboardClass.MarkAsCutData(DataObjCut, True)

                ' Passing False means the data is not kept on the clipboard after the application
                ' exits.
                Clipboard.SetDataObject(DataObjCut, False)

                ' Must run before the new IDs are stored: it restores the previous cut's nodes,
                ' and if it ran afterwards it would clear the cut just made.
                ResetCut()

                CutNodeIDs = nodeIDs
				CutRemainingNodeId = mm.ActiveStructureControl.GetRemainingNodeId()
				mm.FireUpdateCutNodes()
			End If

			Return data

		Catch ex As Runtime.InteropServices.ExternalException
            MsgBox2(mm.Form, languages.Languages.GetString("ErrClipboard"), _
				MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgClipboardTitle"))

			Return Nothing
		End Try
    End Function

	''' <summary>
	''' The Move drop effect and InShellDragLoop are set even when there are no documents. FileDrop
	''' is registered without payload only when at least one file name exists. The files are
	''' exported later, in RenderFileDropList, when a target asks for them.
	''' </summary>
	Protected Sub SetFiles(ByVal data As DataObjectNf, ByVal docInfos As DocInfoList)
		data.SetData("Preferred DropEffect", DragDropEffects.Move)
		data.SetData("InShellDragLoop", 1)

        If docInfos Is Nothing Then
            Return
        End If

        If docInfos.Count = 0 Then
            Return
        End If

        Dim fileNamesHandle As Specialized.StringCollection = docInfos.GetFileNames()
        If Not fileNamesHandle Is Nothing AndAlso fileNamesHandle.Count > 0 Then
            ' The DocInfoList itself is stored rather than the names, because RenderFileDropList
            ' passes it to ExportDocs.
            data.FileNames = docInfos
            data.SetData(DataFormats.FileDrop, False, Nothing)
        End If
    End Sub

	''' <summary>
	''' Returns True only once the clipboard is set; a failed hyperlink lookup leaves the preset
	''' False. RTF and HTML hyperlink text are offered to every user, and the node formats only with
	''' edit rights. No cut IDs are recorded, and the ResetCut call restores any earlier cut,
	''' because the copy replaces the clipboard content.
	''' </summary>
	Public Function SetCopyData(ByVal nodeIDs As NodeIdList, ByVal docInfos As DocInfoList, ByVal uiContext As UIContextEnum) As Boolean

		Dim readOnlyMode As Boolean = ((uiContext = UIContextEnum.List And Not mm.UserAccess.EditList) OrElse (uiContext = UIContextEnum.Structure And Not mm.UserAccess.EditStructure))

		SetCopyData = False
		
		Try
			Dim data As New DataObjectNf(mm.Form, False)

			mm.Form.ProgressUI.SetTitle(languages.Languages.GetString("ActTransferOut") & "...")

			Dim hyperlinks As HyperlinkList
			Try
				hyperlinks = mm.db.TreeModel.GetHyperlinks(nodeIDs)
			Catch ex As Exception
				HandleDBException(ex, mm)

				Exit Function
			End Try

			' The RTF and HTML forms are built up front from the same hyperlink list, unlike the
			' cut object's HTML, which is rendered on request.
			data.SetData(DataFormats.Rtf, hyperlinks.ToRtf())
			data.SetData(DataFormats.Html, hyperlinks.ToHtml())

			SetFiles(data, docInfos)

			If Not readOnlyMode Then
				data.SetData("Elvobex Hyperlinks", hyperlinks.ToString(True))
				data.SetData("Elvobex Nodes", False, Nothing)
				data.SetData(mm.Clipboard.InternalNodesFormat, False, nodeIDs)
				data.SetData("Elvobex Node Count", False, nodeIDs.Count)
				data.SetData("Elvobex UIContext", False, uiContext)
			End If

            ' Stored in DataObjCut so the same handler renders FileDrop and HTML for a copy.
            DataObjCut = data
            Clipboard.SetDataObject(DataObjCut, False)

            ResetCut()
			
			SetCopyData = True

		Catch ex As Runtime.InteropServices.ExternalException
			MsgBox2(mm.Form, languages.Languages.GetString("ErrClipboard"), _
				MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgClipboardTitle"))
		End Try
	End Function

	''' <summary>
	''' StartApp binds the manager and its database; FinishApp drops only db, and mm keeps its
	''' value.
	''' </summary>
	Friend Sub HandleEvent(ByVal ev As NfEvent)
		Select Case ev.Type
			Case NfEvent.EventTypeEnum.StartApp
				mm = ev.MainManager
                db = mm.db

            Case NfEvent.EventTypeEnum.FinishApp
                db = Nothing
        End Select
	End Sub


    ''' <summary>
    ''' Runs off the GUI thread. Only FileDrop is produced; for any other format the data argument
    ''' is left as received.
    ''' </summary>
    <NonGuiThread()> _
    Private Sub DataObjDrag_DataRequested(ByVal format As String, ByRef data As Object) Handles DataObjDrag.DataRequested
        If format = DataFormats.FileDrop Then
            RenderFileDropList(DataObjDrag, data)

        ElseIf format = "Elvobex Nodes" Then
            'nothing to do
            Return

        End If
    End Sub
    <NonGuiThread()> _
    Protected Sub RenderFileDropList(ByVal data As DataObjectNf, ByRef result As Object)
        ' A Static local in an instance method exists once per StructureOperations object. It
        ' serializes file exports for both the drag and the cut object of that instance.
        Static fileDropObjectLock As New Object

        Dim fileNames As Specialized.StringCollection
        Dim dataObj As DataObject

        SyncLock fileDropObjectLock
            'transfer data to the target application

            fileNames = mm.DocOperations.ExportDocs(data.FileNames, False, True)

            ' When the export yields nothing, result is left untouched and the target receives no
            ' file list.
            If fileNames Is Nothing Then
                Return
            End If

            If fileNames.Count = 0 Then
                Return
            End If

            ' A plain DataObject is used only to convert the collection into the standard FileDrop
            ' representation that is handed back to the target.
            dataObj = New DataObject()
            dataObj.SetFileDropList(fileNames)

            result = dataObj.GetData(DataFormats.FileDrop)
        End SyncLock

    End Sub
    ''' <summary>
    ''' HTML is rendered only when a target asks for it, by exporting the node IDs stored in the
    ''' object itself. A failed or empty export yields an empty string, so the target still gets
    ''' text.
    ''' </summary>
    Private Sub DataObjCut_DataRequested(ByVal format As String, ByRef data As Object) Handles DataObjCut.DataRequested
        If format = DataFormats.FileDrop Then
            RenderFileDropList(DataObjCut, data)

        ElseIf format = "Elvobex Nodes" Then
            'nothing to do
            Return

        ElseIf format = DataFormats.Html Then
            Try
                Dim nodeIDs As NodeIdList = DataObjCut.GetData(mm.Clipboard.InternalNodesFormat)
                Dim w2s As New Structure2Word(mm)
                data = w2s.Export(ExportFormatEnum.Html, nodeIDs, True, False, True, 1, True)
            Catch ex As Exception
                HandleDBException(ex, mm)
            End Try

            If data Is Nothing Then
                data = ""
            End If

        End If
    End Sub
    ''' <summary>
    ''' Handles only the cut object. The field is cleared first, detaching its handlers so no
    ''' further requests arrive. A failed paste leaves CutNodeIDs in place; success deletes those
    ''' nodes without a prompt and refreshes the tree.
    ''' </summary>
    Private Sub DataObj_OperationComplete(ByVal result As DataObjectNf.OperationResultEnum) Handles DataObjCut.OperationComplete
        DataObjCut = Nothing
        GC.Collect()

        If result = DataObjectNf.OperationResultEnum.Success Then

            ' dontConfirm True skips the deletion prompt, since the user already chose to paste;
            ' treeMode True is passed through to TreeModel.DeleteBranches.
            If DeleteBranches(CutNodeIDs, True, True) Then
                mm.ActiveStructureControl.DoRefresh(Nothing, 0, False, "", True, 0)
                mm.FireUiCommandCompleted(UIContextEnum.Structure, False)
            End If
        End If
    End Sub

	''' <summary>
	''' Refreshes this instance after its cut nodes were moved elsewhere, then clears the cut.
	''' Example: active node 42 in a cut of {42, 43} with remaining node 17 refreshes with {17}; if
	''' the active node is 5, nodeID stays 0 and the refresh gets {0}.
	''' </summary>
	Public Sub OnInterInstanceMoveComplete()
		If Not mm.HasGui Then
			Return
		End If

		Dim nodeID As Integer
		Dim ctrl As elvobex.manager.controls.StructureControl = mm.ActiveStructureControl

		If Not CutNodeIDs Is Nothing AndAlso CutNodeIDs.Contains(CInt(ctrl(False))) Then
			nodeID = CutRemainingNodeId
		End If

		'refresh our own structure, after having cut nodes from it
		ctrl.DoRefresh(New NodeIdList(New Integer() {nodeID}), 0, False, "", True, 0)
		ctrl = Nothing

		ResetCut()
	End Sub

	''' <summary>
	''' Only the Move bit triggers the refresh. Example: Move Or Copy is non-zero after the mask,
	''' while Copy alone is zero. The drag fields are cleared in every case.
	''' </summary>
	Public Sub FinalizeExternalDrag(ByVal dropEffect As DragDropEffects, ByVal remainingNodeId As Integer)
		If (dropEffect And DragDropEffects.Move) <> 0 Then

			'the drag was performed within another instance of ElvobexManager OR the user wants to substitute IE32/Outlook#drag by Nf#drag

			Dim ctrl As elvobex.manager.controls.StructureControl = mm.ActiveStructureControl

			Util.PressMouseLButton(mm.ActiveStructureControl.TreeView.Handle, 1, 1)

			ctrl.DoRefresh(New NodeIdList(New Integer() {remainingNodeId}), 0, False, "", True, 0)
			ctrl.TreeView.ActiveNode.Selected = True
			ctrl = Nothing

			mm.FireUiCommandCompleted(UIContextEnum.Structure, False)

		End If

		DraggedNodeIDs = Nothing
		DataObjDrag = Nothing
		GC.Collect()

	End Sub

	''' <summary>
	''' With no argument the operation type is OperationTypeEnum.Empty.
	''' </summary>
	Public Function CreateOp(Optional ByVal opType As OperationTypeEnum = OperationTypeEnum.Empty) As StructureOperation
		Dim structureOp As New StructureOperation(mm)
		structureOp.OpType = opType
		Return structureOp
	End Function

    ''' <summary>
    ''' A category is turned into an ImageUnion, so categories and images take the same database
    ''' path.
    ''' </summary>
    Public Function SetCategory(ByVal nodeIDs As NodeIdList, ByVal cat As CategoriesClass.Category) As Boolean
        Return SetImage(nodeIDs, ImageUnion.FromCategory(cat))
    End Function

    ''' <summary>
    ''' DoPersistData runs first, so pending edits are stored before the transaction starts. The
    ''' undo label gets the node count in parentheses only when more than one node is given. Returns
    ''' True after commit, and False once the error has been shown.
    ''' </summary>
    Public Function SetImage(ByVal nodeIDs As NodeIdList, ByVal iu As ImageUnion) As Boolean
        mm.DoPersistData()

        Dim trans As Db.Transaction
        Dim name As String = languages.Languages.GetString("CmdSetCategory")

        If nodeIDs.Count > 1 Then
            name &= " (" & languages.Languages.GetString2("Node", True, True, nodeIDs.Count & ")")
        End If

        trans = db.PrepareTransaction(New UIActionInfo(name, Nothing))

        AppServices.HourglassShow()

        trans.Begin()

        Try
            mm.db.TreeModel.SetImage(trans, nodeIDs, iu)

            trans.Commit()

            Return True

        Catch ex As Exception
            HandleDBException(ex, mm)

            Return False

        Finally
            ' The hourglass shown before Begin is hidden on every exit from the Try, including the
            ' early returns.
            AppServices.HourglassHide()
        End Try
    End Function

	''' <summary>
	''' With returnTrans True the transaction is left running and handed back through the ByRef
	''' trans, and the caller commits it. Returns True on commit or hand-back, and False when the
	''' model refuses, the user declines, or an exception is shown.
	''' </summary>
	Public Function DeleteBranches(ByVal nodeIDs As NodeIdList, ByVal dontConfirm As Boolean, ByVal treeMode As Boolean, Optional ByVal specialPromptStringID As String = Nothing, Optional ByVal specialUndoInfoStringID As String = Nothing, Optional ByVal returnTrans As Boolean = False, Optional ByRef trans As elvobex.manager.db.Transaction = Nothing, Optional ByVal progressUI As IProgressUI = Nothing) As Boolean
        If progressUI Is Nothing Then progressUI = mm.Project.ProgressUI

        mm.DoPersistData()

		Dim subNodeCount As Integer		
		Dim promptString As String = specialPromptStringID
		Dim undoInfoString As String = specialUndoInfoStringID

		' VB treats Nothing as equal to "", so an omitted optional string also selects the default
		' prompt and undo IDs.
		If promptString = "" Then
			promptString = "EditDeleteNodesConfirm"
		End If

		If undoInfoString = "" Then
			undoInfoString = "CmdDelete"
		End If

		'open transaction object
		mm.Form.ProgressUI.SetTitle(languages.Languages.GetString2("ActDelete", False, nodeIDs.Count > 1) & "...")

        trans = db.PrepareTransaction(New UIActionInfo(languages.Languages.GetString2(undoInfoString, False, nodeIDs.Count > 1), Nothing))


		trans.Begin()

		Try
			' The deletion runs inside the transaction first, so trans.SubNodeCount holds the real
			' number of deleted nodes (the selected ones and their sub-nodes) for the prompt. Declining rolls it all back.
			If Not mm.db.TreeModel.DeleteBranches(trans, nodeIDs, treeMode, False, False, Nothing) Then
				Return False
			End If

			subNodeCount = trans.SubNodeCount

			If Not dontConfirm Then
				' No prompt is shown when no nodes are affected, even if confirmation was
				' requested.
				If subNodeCount <> 0 Then
					' The plural flag comes from the real deleted count. Example: deleting one
					' node that has two sub-nodes gives a count of 3, so the plural text is used.
					If MsgBox2(mm.Form, languages.Languages.GetString2(promptString, True, subNodeCount > 1, subNodeCount), _
						MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, languages.Languages.GetString2("EditDeleteNodesConfirmTitle", False, subNodeCount > 1)) <> MsgBoxResult.Yes Then

						trans.Rollback()
						Return False
					End If
				End If
			End If

			If Not returnTrans Then
				trans.Commit()
			End If

			Return True

		Catch ex As Exception
            HandleDBException(ex, mm)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when TreeModel.ReorderNodes reports success and the commit follows.
    ''' bReverse is passed through unchanged.
    ''' </summary>
    Public Function ReorderNodes(ByVal parentId As Integer, Optional ByVal throwRCE As Boolean = False, Optional ByVal bReverse As Boolean = False) As Boolean
        Dim progressUI As IProgressUI

        If progressUI Is Nothing Then progressUI = mm.Project.ProgressUI

        mm.DoPersistData()

        mm.Form.ProgressUI.SetTitle(languages.Languages.GetString("ActReorder") & "...")

        Dim trans As Db.Transaction = db.PrepareTransaction(New UIActionInfo(languages.Languages.GetString("CmdReorder").Replace("&", ""), Nothing))

        AppServices.HourglassShow()

        trans.Begin()

        Try
            If mm.db.TreeModel.ReorderNodes(trans, parentId, bReverse) Then
                trans.Commit()

                Return True
            End If

        Catch ex As Exception
            ' With throwRCE set, a RecordChangedException goes back to the caller with its stack
            ' intact, without a dialog here.
            If throwRCE AndAlso TypeOf ex Is RecordChangedException Then Throw

            HandleDBException(ex, mm)

        Finally
            AppServices.HourglassHide()
        End Try
    End Function

    Friend Shared Sub HandleDBException(ByVal exc As Exception, ByVal mm As MainManager)
        HandleDBException(exc, mm.Project)
    End Sub

	''' <summary>
	''' Shows a localized message box for each known exception type. Branches are checked in order,
	''' so an exception is handled by the first type it matches. Anything else gets the detailed
	''' debug display, with DebugInfoClass adding project context.
	''' </summary>
	Friend Shared Sub HandleDBException(ByVal exc As Exception, ByVal pr As Project)

		Dim info As New DebugInfoClass(pr)
		Dim recordChanged As Boolean
		Dim adoException As ADODBException
        
		If TypeOf exc Is NoCurrentRecordException And Not recordChanged Then
			MsgBox2(pr.Gui, languages.Languages.GetString("ErrNoCurrentRecord"), MsgBoxStyle.Exclamation, languages.Languages.GetString("ErrDataTitle"))
		ElseIf TypeOf exc Is RecordLockedException Then
            ' For a lock error whose inner ADODB exception recommends display and has its own
            ' inner exception, that message replaces the generic text.
            adoException = TryCast(exc.InnerException, ADODBException)
            If Not adoException Is Nothing AndAlso adoException.IsDisplayRecommended() AndAlso Not adoException.InnerException Is Nothing Then
                MsgBox2(pr.Gui, adoException.InnerException.Message, MsgBoxStyle.Information, languages.Languages.GetString("ErrRecordLockedTitle"))
            Else
                MsgBox2(pr.Gui, languages.Languages.GetString("ErrRecordLocked"), MsgBoxStyle.Information, languages.Languages.GetString("ErrRecordLockedTitle"))
            End If

		ElseIf TypeOf exc Is RecordDeletedException Then
			MsgBox2(pr.Gui, languages.Languages.GetString("ErrRecordDeleted"), MsgBoxStyle.Information, languages.Languages.GetString("ErrRecordDeletedTitle"))

		ElseIf TypeOf exc Is RecordChangedException Then
			MsgBox2(pr.Gui, languages.Languages.GetString("ErrRecordChanged"), MsgBoxStyle.Information, languages.Languages.GetString("ErrRecordChangedTitle"))

        ElseIf TypeOf exc Is CircularNodeChainException Then
            MsgBox2(pr.Gui, languages.Languages.GetString("ErrCircularNodeChain"), MsgBoxStyle.Information, languages.Languages.GetString("ErrNotice"))

        ElseIf TypeOf exc Is DeleteAllNodesException Then
            MsgBox2(pr.Gui, languages.Languages.GetString("ErrDeleteAllNodes"), MsgBoxStyle.Information, languages.Languages.GetString("ErrNotice"))

        ElseIf TypeOf exc Is RecursionLevelException Then
            MsgBox2(pr.Gui, languages.Languages.GetString("ErrMaxTreeLevels"), MsgBoxStyle.Information, languages.Languages.GetString("ErrNotice"))

        ElseIf TypeOf exc Is XMLOperationException Then
            MsgBox2(pr.Gui, languages.Languages.GetString("ErrXML"), MsgBoxStyle.Exclamation, languages.Languages.GetString("ErrDataTitle"))

		ElseIf TypeOf exc Is NodeInfertileException Then
			MsgBox2(pr.Gui, languages.Languages.GetString("ErrNodeInfertile"), MsgBoxStyle.Exclamation, languages.Languages.GetString("ErrNodeInfertile"))

        ElseIf TypeOf exc Is TransactionOverflowException Then
            ' The current lock count is passed into the message text.
            MsgBox2(pr.Gui, languages.Languages.GetString("ErrTransactionOverflow", pr.Db.GetCurrentLockCount()), MsgBoxStyle.Exclamation, languages.Languages.GetString("ErrDataTitle"))

		ElseIf TypeOf exc Is ex.ReadOnlyException Then
			MsgBox2(pr.Gui, languages.Languages.GetString("ErrReadOnly"), MsgBoxStyle.Exclamation, languages.Languages.GetString("ErrDataTitle"))

		ElseIf TypeOf exc Is DBAccessException Then
			DebugDisplayException(pr.Gui, exc, False, False, info, True)

        ElseIf TypeOf exc Is Exception Then
            DebugDisplayException(pr.Gui, exc, False, False, info, True)

        End If
	End Sub

	''' <summary>
	''' Only the last list entry is used, for the label and the UI action info. Its info is cloned
	''' so the transaction gets its own copy. Undo or redo runs first. Then the user sees any
	''' conflicts, and Yes commits, refreshes and restores the earlier navigation state, while No
	''' rolls back.
	''' </summary>
	Protected Sub DoUndoRedo(ByVal actionList As System.Collections.Generic.List(Of elvobex.manager.db.UndoListObject), ByVal text As String)
		Dim itemCount As Integer = actionList.Count
		' An empty list returns before any transaction is prepared.
		If itemCount = 0 Then
			Return
		End If

		Dim success As Boolean
		Dim trans As elvobex.manager.db.Transaction
		Dim uii As UIActionInfo

		Dim ulo As UndoListObject = actionList(itemCount - 1)
		uii = DirectCast(ulo.UIActionInfo, UIActionInfo)

		trans = db.PrepareTransaction(uii.Clone)
		mm.Form.ProgressUI.SetTitle(text & ": " & ulo.ToString)
        AppServices.HourglassShow()

        Try
            ' The list is told apart by reference. Any list other than UndoList or RedoList leaves
            ' success False and returns here.
            If actionList Is db.UndoList Then
                success = db.TreeModel.DoUndo(trans)

            ElseIf actionList Is db.RedoList Then
                success = db.TreeModel.DoRedo(trans)

            End If

            If Not success Then
                AppServices.HourglassHide()
                Return
            End If
        Catch ex As Exception
            AppServices.HourglassHide()

            HandleDBException(ex, mm)

            Return
        End Try
        ' Hidden before QueryUserConfirm so the busy cursor is not shown during the conflict
        ' dialog.
        AppServices.HourglassHide()

        Try
            If QueryUserConfirm(trans) Then
                AppServices.HourglassShow()

                Try

                    trans.Commit()

                    mm.ActiveStructureControl.DoRefresh(Nothing, 0, False, "", True, 0)
                    mm.Form.RestoreUIState(uii.NavigationStateBefore)
                    ' The second argument is True only for undo.
                    mm.FireUiCommandCompleted(UIContextEnum.Escape, actionList Is db.UndoList)

                Finally
                    AppServices.HourglassHide()
                End Try
            Else
                trans.Rollback()
            End If
        Catch ex As Exception
            HandleDBException(ex, mm)
            Return

        End Try
	End Sub

	''' <summary>
	''' Pending edits are stored and the structure UI is initialized before the undo transaction is
	''' built.
	''' </summary>
	Public Sub DoTreeUndo()
		mm.DoPersistData()
		mm.FireUiCommandInitialize(UIContextEnum.Structure)
		DoUndoRedo(db.UndoList, languages.Languages.GetString("ActUndo"))
	End Sub

	Public Sub DoTreeRedo()
		mm.DoPersistData()
		mm.FireUiCommandInitialize(UIContextEnum.Structure)
		DoUndoRedo(db.RedoList, languages.Languages.GetString("ActRedo"))
	End Sub

    ''' <summary>
    ''' With no conflicts it returns True without asking. Otherwise the message lists each
    ''' conflict's ToString on its own line, between the confirm header and the question, and only
    ''' Yes returns True.
    ''' </summary>
    Public Function QueryUserConfirm(ByVal Transaction As Db.Transaction) As Boolean
        If Transaction.ConflictList.Count = 0 Then
            'we're clean
            QueryUserConfirm = True
        Else
            With New StringBuilder
                .Append(languages.Languages.GetString("EditTreeConflictConfirm") & vbNewLine & vbNewLine)

                Dim lObject As Object

                For Each lObject In Transaction.ConflictList
                    .Append(lObject.ToString & vbNewLine)
                Next lObject
                
                .Append(vbNewLine)
                .Append(languages.Languages.GetString("QueryActionConfirm"))

                QueryUserConfirm = (MsgBox2(mm.Form, .ToString, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, languages.Languages.GetString("EditTreeConflictTitle")) = MsgBoxResult.Yes)
            End With

        End If
    End Function

    Public Function GetPictureFromRec(ByVal rec As StructureRecord, ByVal bCut As Boolean, Optional ByVal di As DocInfoManager = Nothing) As System.Drawing.Bitmap
        Return Nothing
    End Function
    ''' <summary>
    ''' A category icon wins when one is given with a non-Null type. If GetCategoryIcon finds
    ''' nothing, the document's own icon is used. outCategoryText is written only on the category
    ''' path. The flags combine; example: bCut and bShortcut give Faded Or Shortcut.
    ''' </summary>
    Public Function GetPictureFromDi(ByVal di As DocInfoManagerBase, ByVal bCut As Boolean, ByVal bShared As Boolean, ByVal bShortcut As Boolean, ByVal bSoftlinkChild As Boolean, Optional ByVal categoryIcon As ImageUnion = Nothing, <Runtime.InteropServices.Out()> Optional ByRef outCategoryText As String = Nothing) As System.Drawing.Bitmap
        Dim iconInfo As IconStruct
        If di Is Nothing Then Return Nothing

        If (Not categoryIcon Is Nothing) AndAlso (categoryIcon.DataType <> ImageUnion.TypeSelector.Null) Then
            iconInfo = mm.GetCategoryIcon(categoryIcon, outCategoryText)

            If iconInfo Is Nothing Then
                iconInfo = di.CreateIcon()
            End If
        Else
            iconInfo = di.CreateIcon()
        End If


        If iconInfo Is Nothing Then Return Nothing

        Dim flavour As IconStruct.IconFlavourEnum
        If bCut Then flavour = flavour Or IconStruct.IconFlavourEnum.Faded
        If bShared Then flavour = flavour Or IconStruct.IconFlavourEnum.Shared
        If bShortcut Then flavour = flavour Or IconStruct.IconFlavourEnum.Shortcut
        If bSoftlinkChild Then flavour = flavour Or IconStruct.IconFlavourEnum.SoftlinkChild

        Return iconInfo.GetImage(flavour)

    End Function

	Public Sub StructureToHtml(ByVal exportSelectedNode As Boolean)
		Dim wmHtml As New Structure2Word(mm)
		wmHtml.InitExport(exportSelectedNode)
	End Sub

	''' <summary>
	''' Word import starts only when Word is installed; otherwise a warning is shown.
	''' </summary>
	Public Sub ImportFromWord(ByVal target As ImportTargetEnum)
		If Not WordExchange.IsWordInstalled Then
			MessageBox.Show(languages.Languages.GetString("ImportWordIsNotInstalled"), languages.Languages.GetString("frmImport"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Else
			Dim w2s As New Word2Structure(mm)
			w2s.InitImport(target, "", Nothing)
		End If
	End Sub

	Public Sub ImportFileSystemStructure()
		Dim w2s As New FileSystem2Structure(mm)
		w2s.InitImport()
	End Sub

	
	''' <summary>
	''' The destination comes from the options. FileOrServer asks the user; Server with a blank home
	''' server falls back to File; any other value is used as set. Cancel, an empty template path or
	''' a Nothing open info ends the method without opening anything.
	''' </summary>
	Public Sub DoNewProject()
		Dim fileOrServer As FileOrServerEnum
		If GlobalDeclarations.Options.NewProjectDestination = FileOrServerEnum.FileOrServer Then
			fileOrServer = DlgOpenFileOrServer.DoDialog(AppMain.Hub.ActiveMainManager.Form, languages.Languages.GetString("SqlImportStructNewName"), languages.Languages.GetString("FS2StructDlgText"), mm.UserAccess.SqlServer)
		ElseIf GlobalDeclarations.Options.NewProjectDestination = FileOrServerEnum.Server And Util.IsBlank(GlobalDeclarations.Options.HomeServer) Then
			fileOrServer = FileOrServerEnum.File
		Else
			fileOrServer = GlobalDeclarations.Options.NewProjectDestination
		End If
		If fileOrServer = FileOrServerEnum.Cancel Then Return

		Dim projManager As ProjectManager
		If fileOrServer = FileOrServerEnum.File Then
			projManager = mm.ProjectFileManager
		ElseIf fileOrServer = FileOrServerEnum.Server Then
			projManager = mm.ServerManager
		End If

		Dim templatePath As String = projManager.PickTemplate()
		If String.IsNullOrEmpty(templatePath) Then Return

		Dim soi As ProjectManager.ProjectOpenInfo = projManager.NewProject(templatePath, Nothing, Nothing, False)
		If soi Is Nothing Then Return
		' Marked new before opening so OpenProject receives it as a fresh project.
		soi.IsNew = True

		mm.OpenProject(soi, Nothing)
    End Sub

	''' <summary>
	''' Behaviour depends on the target chosen and the current project type. File to file uses
	''' DoSaveAs. Server to file exports to a file and shows it in Explorer. For a server target,
	''' the current structure is imported under a new proposed name, from the server template for
	''' server projects or from the Jet file path for file projects.
	''' </summary>
	Public Sub DoProjectSaveAs()
        Dim saveAsWhere As FileOrServerEnum
        saveAsWhere = DlgOpenFileOrServer.DoDialog(AppMain.Hub.ActiveMainManager.Form, languages.Languages.GetString("SqlImportStructNewName"), languages.Languages.GetString("FS2StructDlgText"), mm.UserAccess.SqlServer)

		If saveAsWhere = FileOrServerEnum.File Then
			If mm.ActiveStructureManager.GetProjectType() = ProjectType.File Then
				mm.ProjectFileManager.DoSaveAs()

            ElseIf mm.ActiveStructureManager.GetProjectType() = ProjectType.Server Then
                Dim srName As String
                Dim soi As ServerManager.ServerOpenInfo
                Dim expFile As String

                srName = mm.ActiveStructureManager.ProjectName
                soi = mm.CurrentPoi.Clone

                expFile = mm.ServerManager.ExportSqlStructToFile(soi, srName)
                If expFile IsNot Nothing Then
                    BrowserFileSystem.ShowInExplorer(expFile, False)
                Else
                    MsgBox2(mm.Form, languages.Languages.GetString("ExpSqlStructToJetProgTitleFailure"), MsgBoxStyle.Exclamation, languages.Languages.GetString("ExpSqlStructToJetProgTitle"))
                End If
            End If
		ElseIf saveAsWhere = FileOrServerEnum.Server Then

			If mm.ActiveStructureManager.GetProjectType() = ProjectType.Server Then
				Dim sm As ServerManager
				Try
                    ' The assignment needs the active structure manager to be a ServerManager; if
                    ' the conversion throws, the method returns quietly.
                    sm = mm.ActiveStructureManager
                Catch
                    Return
                End Try

                Dim srID As String = sm.StructureID
                Dim srName As String = sm.ProjectName
                Dim soi As ServerManager.ServerOpenInfo = mm.CurrentPoi.Clone
                'open connection to home server
                Dim dbManager As Db.DbMain = mm.ServerManager.GetConnection( _
                                                mm.Form, _
                                                soi, _
                                                False, False, False, True, Nothing)

                If dbManager Is Nothing Then Return

                Dim rootFolder As String = dbManager.SqlServerConnection.getRootFolder()
                ' The structure list is fetched only to propose a name not yet taken, and is
                ' closed right after.
                Dim lStructureRecords As SqlServerConnection.StructureRecords = dbManager.SqlServerConnection.FetchStructures(False)
                Dim structureName As String = lStructureRecords.ProposeNewStructureName(languages.Languages.GetString("SqlImportStructNewName"))

                lStructureRecords.Close()
                lStructureRecords = Nothing

                Dim catName As String = mm.db.ActiveSqlServerConnection.GetActiveStructureCategory()

                ' The existing structure's ID, converted to Short, and its name are passed along
                ' with the server template. The file-project path below passes 0 and Nothing
                ' instead.
                Dim ok As Boolean = mm.ServerManager.ImportStructure(mm.Form, soi, _
                    languages.Languages.GetString("SqlImportStructCaptionSaveAs"), _
                    mm.ServerManager.PickTemplate, catName, rootFolder, True, _
                    Nothing, structureName, True, CShort(srID), srName, False)

                ' The home-server connection opened above is closed after the import, whatever its
                ' result.
                If dbManager IsNot Nothing Then
                    dbManager.CloseConnection()
                End If



            ElseIf mm.ActiveStructureManager.GetProjectType() = ProjectType.File Then

                'save as structure to Server
                Dim soi As ServerManager.ServerOpenInfo = mm.ServerManager.GetHomeSoi

                Dim dbManager As Db.DbMain = mm.ServerManager.GetConnection(mm.Form, soi, False, False, False, True, Nothing)

                If dbManager Is Nothing Then Return

                Dim rootFolder As String = dbManager.SqlServerConnection.getRootFolder()

                Dim parentFolder As String = ""

                Dim structureName As String

                Dim lStructureRecords As SqlServerConnection.StructureRecords = dbManager.SqlServerConnection.FetchStructures(False)

                structureName = lStructureRecords.ProposeNewStructureName(languages.Languages.GetString("SqlImportStructNewName"))

                lStructureRecords.Close()
                lStructureRecords = Nothing

                Dim ok As Boolean = mm.ServerManager.ImportStructure(mm.Form, soi, _
                     languages.Languages.GetString("SqlImportStructCaptionSaveAs"), _
                     mm.db.ActiveJetConnection.FilePath, parentFolder, rootFolder, True, _
                      Nothing, structureName, False, 0, Nothing, False)

                If dbManager IsNot Nothing Then
                    dbManager.CloseConnection()
                End If
            End If

        End If

    End Sub

	''' <summary>
	''' Copies the selected branches into a new project opened invisibly, moving their documents
	''' with a FileStorageManager. If duplication or transport fails, it rolls back, closes the new
	''' structure and deletes the project. On success it commits, offers to delete the originals and
	''' then loads the new project.
	''' </summary>
	Public Sub DoExportStructure()
		Dim progressUI As IProgressUI = mm.Form.ProgressUI
		If mm.ActiveStructureControl.TreeView.SelectedNodes.Count < 1 Then Return
		Dim fileOrServer As FileOrServerEnum = DlgOpenFileOrServer.DoDialog(AppMain.Hub.ActiveMainManager.Form, languages.Languages.GetString("ExportTeilstruktur"), languages.Languages.GetString("FS2StructDlgText"), mm.UserAccess.SqlServer)
		If fileOrServer = FileOrServerEnum.Cancel Then Return

		Dim invisibleProject As Project
		Dim projManager As ProjectManager
		Dim destinationSoi As ProjectManager.ProjectOpenInfo

		Try
			invisibleProject = AppMain.Hub.CreateInvisibleProject(mm.Form)
			If fileOrServer = FileOrServerEnum.File Then
				projManager = invisibleProject.ProjectFileManager
			ElseIf fileOrServer = FileOrServerEnum.Server Then
				projManager = invisibleProject.ServerManager
			End If
			destinationSoi = projManager.NewProject(projManager.PickTemplate(), languages.Languages.GetString("ExportTeilstruktur"), Nothing, True)
            If destinationSoi Is Nothing Then Return

            If progressUI.QueryCancel Then Return

            AppServices.HourglassShow()

            progressUI.SetTitle(languages.Languages.GetString("ExportBranchesPrepare"))
            progressUI.BeginUI(False)
            progressUI.SetMaxProgress(4, True)
            progressUI.SetProgress(1)
            progressUI.SetTitle(languages.Languages.GetString("LoadStatusTitle"))

            'backup the list of selected nodes from SC since psi will change selection there:
            Dim nodeIDs As NodeIdList = mm.ActiveStructureControl.GetSelectedNodes(False, False, False)

            Dim successCommit As Boolean
            Dim trans As Db.Transaction
            Try
                successCommit = False
                invisibleProject.OpenStructure(destinationSoi)
                progressUI.SetTitle(languages.Languages.GetString("ExportBranches"))

                Dim fmTransport As New AutoArchiv.FileStorageManager(mm.Project, mm.DocOperations.DocFolder, invisibleProject.DocOperations.DocFolder, False)
                trans = invisibleProject.Db.PrepareTransaction(New UIActionInfo(languages.Languages.GetString("CmdExportBranches"), Nothing))
                trans.OverrideLicenseCheck = True

                Try
                    trans.Begin()
                    ' The branches go under the new project's root node. The source database db is
                    ' passed so records can be read from it.
                    invisibleProject.Db.TreeModel.DuplicateBranches(trans, nodeIDs, invisibleProject.Db.Properties.RootNode, fmTransport, Nothing, TreeModel.DuplicateModeEnum.Normal, db, False)
                    ' The transport result, not only the absence of an exception, decides whether
                    ' the export is kept.
                    successCommit = fmTransport.CommitTransport(True)
                Catch ex As Exception
                    HandleDBException(ex, mm)

                    successCommit = False
                End Try

                If Not successCommit Then
                    If trans.Running Then trans.Rollback()
                    invisibleProject.Db.CloseStructure()
                    Try
                        projManager.DeleteProject(destinationSoi)
                    Catch ex As Exception
                        MsgBox2(mm.Form, ex.Message, MsgBoxStyle.OkOnly, Nothing)
                    End Try
                    Return
                End If

                trans.Commit()
                trans = Nothing

                invisibleProject.Db.CloseStructure()

                mm.Form.Refresh()

                ' The dialog text depends on whether one or several branches were exported.
                Dim exportBranchResult As ExportBranchFinalizeForm.ExportBranchEnum = ExportBranchFinalizeForm.DoDialog(mm.Form, nodeIDs.Count > 1)

                If exportBranchResult = ExportBranchFinalizeForm.ExportBranchEnum.DeleteBranches Then
                    mm.Form.Refresh()
                    mm.ActiveStructureControl.DoDeleteBranches()
                End If

                AppMain.Hub.LoadOrActivate(destinationSoi)

            Catch ex As Exception
                ' The exception is converted against the source database before cleanup and
                ' display.
                ex = invisibleProject.Db.ConvertException("", ex, mm.db)
                Try
                    If Not invisibleProject Is Nothing AndAlso Not invisibleProject.Db Is Nothing AndAlso invisibleProject.Db.ConnectionOpen Then
                        invisibleProject.Db.CloseStructure()
                        projManager.DeleteProject(destinationSoi)
                    End If
                Catch
                End Try
                HandleDBException(ex, mm)

            Finally
                ' The rollback runs only while the new project's connection is still open; after a
                ' success, trans is already Nothing.
                If trans IsNot Nothing AndAlso trans.Running AndAlso invisibleProject.Db.ConnectionOpen Then trans.Rollback()
                trans = Nothing
                GC.Collect()
            End Try

        Catch ex As Exception
            Try
                If Not invisibleProject Is Nothing AndAlso Not invisibleProject.Db Is Nothing AndAlso invisibleProject.Db.ConnectionOpen Then
                    invisibleProject.Db.CloseStructure()
                    projManager.DeleteProject(destinationSoi)
                End If
            Catch
            End Try
			' The outer handler removes the half-made project and then rethrows, so the caller
			' still sees the failure.
			Throw

        Finally
            progressUI.EndUI()
            AppServices.HourglassHide()
            If invisibleProject IsNot Nothing Then invisibleProject.Dispose()

            ' The cancel flag is reset so a cancel request in this export does not carry over to
            ' the next operation using the same monitor.
            TryCast(progressUI, [lib].ProgressMonitor).Cancel = False

        End Try
    End Sub

    ''' <summary>
    ''' Adds context to the detailed error display. Before the error it writes window title,
    ''' structure location, build, OS version with UI culture, and a node URL; after it, the last
    ''' lock stack. Failures while gathering this are swallowed, so the error report is still shown.
    ''' </summary>
    Public Class DebugInfoClass
        Inherits ErrorDisplayForm.DebugInfoClass

        Protected pr As Project

        Sub New(ByVal proj As Project)
            pr = proj
        End Sub

        Public Overrides Sub PrependInfo(ByVal rtf As System.Windows.Forms.RichTextBox)
            Dim gui As MainForm = pr.Gui

            Dim title As String
            If Not gui Is Nothing Then
                title = gui.Text
            End If

            Dim poi As ProjectManager.ProjectOpenInfo = pr.CurrentPoi
            Dim locator As String
            If Not poi Is Nothing Then
                locator = poi.ToString()
            End If

            Try
                rtf.AppendText("Active Window: " & title & vbNewLine)

                rtf.AppendText("Active Structure Location: " & locator & vbNewLine)

                rtf.AppendText("Build: " & ManagerServices.FormatVersion(ManagerServices.GetOwnInstalledVersion) & vbNewLine)

                rtf.AppendText("OS Version: " & Environment.OSVersion.VersionString & " " & [lib].Util.GetInstalledUiCultureName & vbNewLine)

                If Not gui Is Nothing Then
                    Dim nodeID As Integer = gui.CurrentUiState.ListActiveNode
                    Dim link As New HyperlinkInfo
                    ' The URL is built from the project's structure ID.
                    link.StructureID = pr.StructOptions.StructureId

                    rtf.AppendText("Active Node URL: " & link.ToUrl(False) & vbNewLine)
                End If
            Catch
            End Try

        End Sub
        Public Overrides Sub AppendInfo(ByVal rtf As System.Windows.Forms.RichTextBox)
            Dim lockStack As String

            Try
                ' If the lock stack cannot be read, lockStack stays Nothing and the section is
                ' left out.
                lockStack = pr.Db.DebugLastLockStack.ToString()
            Catch ex As Exception
            End Try

            If Not lockStack Is Nothing Then
                rtf.AppendText(vbNewLine)
                rtf.AppendText("---------- LAST LOCK STACK -------------")
                rtf.AppendText(vbNewLine)
                rtf.AppendText(lockStack)
            End If
        End Sub

    End Class
End Class
