Imports System.Collections.Specialized
Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.languages

Namespace DB

Public Class UndoRedo
	Protected myDB As DbMain

	Protected ActionIndex As Integer
	Protected ActionList As List(Of UndoAction)
	Protected CurrentAction As UndoAction
	Protected itemCursor As Cursor
	Protected NodeCursor As Cursor
	Protected Trans As Transaction
	Private Shared BeginTrans As Int32
	Private Shared ConflictString As String = ""
	Private Shared myConflictList As ArrayList

	Public Sub New(ByVal myDB As DbMain)
		Me.myDB = myDB
	End Sub

	Protected Enum OrphanEnum
		Delete = 0
		MakeRoot = 1
		ExpectParent = 2
	End Enum

	Public Enum UndoActionModeEnum
		CreateBranch = 0
		DeleteBranch = 1
		Change = 2
		Move = 3
		Promote = 4
		Switch = 5
		UndoBeginTrans = 6
		UndoEndTrans = 7
		None = 8
	End Enum

	Public Class UndoAction
		Implements ICloneable

		Public Sub New(ByVal undoActionMode As UndoActionModeEnum)
			Me.UndoActionMode = undoActionMode
			Me.TimeStamp = Now()
		End Sub

		Friend UndoActionMode As UndoActionModeEnum
		Friend TimeStamp As Date
		Friend OriginalValues As New ListDictionary
		Friend NewValues As New ListDictionary
		Friend HasItems As Boolean
		Friend HasNodes As Boolean
		Friend TreeMode As Boolean
		Friend UndoIndex As Int32
		Protected children As List(Of UndoAction)

		Public Function GetChildList() As List(Of UndoAction)
			If children Is Nothing Then children = New List(Of UndoAction)
			Return children
		End Function

		Public Sub SetChildList(ByVal newList As List(Of UndoAction))
			children = newList
		End Sub

		Public Overrides Function ToString() As String
			ToString = "[" & UndoActionMode.ToString & "]: "
			If HasNodes Then
				ToString &= "Node: "
				If OriginalValues.Contains("id") Then ToString = ToString & OriginalValues("id") & " "
				If NewValues.Contains("id") Then ToString = ToString & NewValues("id") & " "
			End If
			If HasItems Then
				ToString &= "Item: "
				If OriginalValues.Contains("title") Then ToString = ToString & OriginalValues("title") & " "
				If NewValues.Contains("title") Then ToString = ToString & NewValues("title") & " "
			End If
		End Function

		Public ReadOnly Property HasChildren() As Boolean
			Get
				If children IsNot Nothing AndAlso children.Count > 0 Then Return True
			End Get
		End Property

		Public Function GetMergedAction(ByVal source As UndoAction) As UndoAction
			GetMergedAction = source.CreateClone
			CopyFields(Me, GetMergedAction)
			If source.HasItems Or Me.HasItems Then GetMergedAction.HasItems = True
			If source.HasNodes Or Me.HasNodes Then GetMergedAction.HasNodes = True
			CopyOrMergeDictionary(Me.OriginalValues, GetMergedAction.OriginalValues)
			CopyOrMergeDictionary(Me.NewValues, GetMergedAction.NewValues)
		End Function

		Protected Sub CopyOrMergeDictionary(ByVal source As IDictionary, ByVal target As IDictionary)
			Dim currEntry As DictionaryEntry
			For Each currEntry In source
				target(currEntry.Key) = currEntry.Value
			Next
		End Sub

		Protected Shared Function CopyFields(ByVal source As UndoAction, ByVal target As UndoAction)
			target.UndoActionMode = source.UndoActionMode
			target.TimeStamp = source.TimeStamp
			target.TreeMode = source.TreeMode
		End Function

		Public Function CreateClone() As UndoAction
			CreateClone = New UndoAction(UndoActionMode)
			CopyFields(Me, CreateClone)
			CreateClone.HasItems = HasItems
			CreateClone.HasNodes = HasNodes
			CopyOrMergeDictionary(Me.OriginalValues, CreateClone.OriginalValues)
			CopyOrMergeDictionary(Me.NewValues, CreateClone.NewValues)
		End Function

		Public Sub New(ByVal undoActionMode As UndoActionModeEnum, ByVal record As StructureRecord, ByVal InitialValues As ListDictionary, ByVal currentAsOld As Boolean, ByVal hasItems As Boolean, ByVal hasNodes As Boolean)
			Me.HasItems = hasItems
			Me.HasNodes = hasNodes
			Me.UndoActionMode = undoActionMode
			If record IsNot Nothing Then
				If currentAsOld Then
					record.LoadValueDictionary(OriginalValues)
				Else : record.LoadValueDictionary(NewValues)
				End If
			End If


			TimeStamp = Now()
			If InitialValues IsNot Nothing Then OriginalValues = InitialValues
		End Sub

		Function Clone() As Object Implements System.ICloneable.Clone
			Return CreateClone()
		End Function
	End Class


#Region "Undo"

	Protected Sub UndoPromote()
		Dim flipped As Boolean
		Dim ids As NodeIdList
		With CurrentAction
			ids = New NodeIdList
			ids.Add(CInt(.NewValues("id")))
			flipped = (.NewValues("listelem") = True)
			myDB.TreeModel.Promote(Trans, ids, Not flipped)
		End With
	End Sub

	Protected Sub UndoSwitch()
		Dim r As elvobex.manager.db.RecordChangedException
		With CurrentAction
			Try
				myDB.TreeModel.SwitchNodes(Trans, CInt(.OriginalValues("id")), CInt(.NewValues("id")), .NewValues("parentid"))
			Catch r
				If DirectCast(myConflictList, ArrayList).Contains(.OriginalValues("title")) = False Then
					DirectCast(myConflictList, ArrayList).Add(.OriginalValues("title"))
				End If
				If DirectCast(myConflictList, ArrayList).Contains(.NewValues("title")) = False Then
					DirectCast(myConflictList, ArrayList).Add(.NewValues("title"))
				End If
				myDB.TreeModel.SwitchNodes(Trans, CInt(.OriginalValues("id")), CInt(.NewValues("id")), Nothing)
			End Try
		End With
	End Sub

	Protected Sub UndoMove()
		Dim ids As NodeIdList
		With CurrentAction
			ids = New NodeIdList
			ids.Add(CInt(.OriginalValues("id")))
			myDB.TreeModel.MoveNodes(Trans, ids, CInt(.OriginalValues("parentid")), False, Nothing, CInt(.OriginalValues("pos")))
		End With
	End Sub

	Protected Sub UndoItemChange()
		With CurrentAction
			itemCursor.MoveToGUID(DirectCast(.NewValues("guid"), GuidString))
			If itemCursor.HasRecord Then
				If MyIsItemEqual(.NewValues) Then
					'everything is okay
					MyCopyValuesToItem(.OriginalValues, True)
				Else
					myConflictList.Add(.NewValues("title"))
					MyCopyValuesToItem(.OriginalValues, True)
				End If
			Else
				myConflictList.Add(.OriginalValues("title"))
				MyNewItem(.OriginalValues, False, True)
				MyNewNode(.OriginalValues, OrphanEnum.MakeRoot, 0)
			End If
		End With
	End Sub

	Protected Sub UndoCreateNode()
		Dim ids As NodeIdList
		With CurrentAction
			ids = New NodeIdList
			ids.Add(CInt(.NewValues("id")))
			If Not myDB.TreeModel.DeleteBranches(Trans, ids, .TreeMode, False, False, Nothing) Then Throw New elvobex.lib.ex.CancelException
		End With
	End Sub

	Protected Function InternalUndoDelete(ByVal action As UndoAction, ByVal parentId As Int32, ByVal level As Int32, ByVal progressUi As IProgressUI) As Int32
		Dim tmpParams As ListDictionary
		Dim lastAction As UndoAction
		tmpParams = action.OriginalValues
		If progressUi.QueryCancel Then Throw New elvobex.lib.ex.CancelException
		InternalUndoDelete = MyNewNode(action.OriginalValues, OrphanEnum.ExpectParent, parentId)

		If level = 0 Then
			lastAction = NodeCursor.LastUndoAction
			lastAction.TreeMode = action.TreeMode
			lastAction.UndoActionMode = UndoActionModeEnum.CreateBranch
			Trans.ActionList.Add(lastAction)
		End If

		MyNewItem(action.OriginalValues, False, True)
		If action.HasChildren Then
			If level = 0 Then progressUi.SetMaxProgress(action.GetChildList.Count, True)
			For Each subAction As UndoAction In action.GetChildList
				If level = 0 Then progressUi.UpdateProgress(1)
				InternalUndoDelete(subAction, InternalUndoDelete, level + 1, progressUi)
			Next
		End If
	End Function

	Protected Sub UndoDeleteNode()
		Dim PI As IProgressUI
		Dim newId As Int32

		PI = myDB.GetProgressUI
		PI.SetInfo(elvobex.manager.languages.Languages.GetString("DoUndoMethod"))
		PI.BeginUI(True)
		Try
			With CurrentAction
				newId = InternalUndoDelete(CurrentAction, 0, 0, PI)
				'try to restore old position
				myDB.TreeModel.AttachNode(Trans, newId, CInt(.OriginalValues("parentid")), False, Nothing, .OriginalValues("pos"), True)
			End With
		Finally
			PI.EndUI()
		End Try
	End Sub

	Friend Sub MyInternalUndo()
		Dim myDB As DbMain
		myDB = Trans.db
		With CurrentAction
			If .UndoActionMode = UndoActionModeEnum.Move Then
				'move component
				UndoMove()
			ElseIf .UndoActionMode = UndoActionModeEnum.Switch Then
				'switch nodes
				UndoSwitch()
			ElseIf .UndoActionMode = UndoActionModeEnum.Promote Then
				UndoPromote()
			ElseIf .UndoActionMode = UndoActionModeEnum.Change Then
				'change node or item
				If .HasItems Then UndoItemChange()
			ElseIf .UndoActionMode = UndoActionModeEnum.CreateBranch Then
				UndoCreateNode()
			ElseIf .UndoActionMode = UndoActionModeEnum.DeleteBranch Then
				If .HasItems = False And .HasNodes Then Exit Sub
				UndoDeleteNode()
			End If
		End With
	End Sub

	'undo last action of db hierarchy
	Friend Function PerformUndoRedo(ByVal trans As Transaction, ByVal undoRedoList As List(Of elvobex.manager.db.UndoListObject)) As Boolean
		Dim cancelled As Boolean
		Dim index As Int32
		SyncLock Me
			myDB = trans.db
			Me.Trans = trans
			If undoRedoList.Count = 0 Then Exit Function
			ActionList = undoRedoList(undoRedoList.Count - 1).actionList
			itemCursor = myDB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ReadWrite)
			itemCursor.FetchItemsTable()
			NodeCursor = myDB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ReadWrite)
			NodeCursor.FetchNodesTable()

			If 0 = ActionList.Count Then
				trans.Begin()
				Exit Function
			End If

			CurrentAction = ActionList(ActionList.Count - 1)

			For index = 0 To ActionList.Count - 1
				ActionList(index).UndoIndex = index
			Next

			If CurrentAction.UndoActionMode = UndoActionModeEnum.UndoEndTrans Then
				'nested undo
				Dim progressUi As IProgressUI
				trans.Begin()
				Try
					BeginTrans = ActionList.Count - 1
					Do Until ActionList(BeginTrans).UndoActionMode = UndoActionModeEnum.UndoBeginTrans
						BeginTrans -= 1
					Loop

					ActionIndex = ActionList.Count - 2

					progressUi = myDB.GetProgressUI
					progressUi.SetInfo(elvobex.manager.languages.Languages.GetString("DoUndoMethod"))
					progressUi.BeginUI(True)
					progressUi.SetMaxProgress(ActionIndex - BeginTrans, True)
					Do While ActionIndex > BeginTrans
						CurrentAction = ActionList(ActionIndex)

						progressUi.UpdateProgress(1)
						Dim title As String
						title = Nothing
						If CurrentAction.OriginalValues IsNot Nothing And CurrentAction.OriginalValues.Contains("title") Then
							title = Util.CStr2(CurrentAction.OriginalValues("title"))
						End If
						If Util.IsBlank(title) AndAlso CurrentAction.NewValues IsNot Nothing And CurrentAction.NewValues.Contains("title") Then
							title = Util.CStr2(CurrentAction.NewValues("title"))
						End If
						progressUi.SetInfo(title)

						MyInternalUndo()

						If progressUi.QueryCancel Then
							progressUi.EndUI()
							trans.Rollback()
							Exit Function
						End If
						ActionIndex -= 1
					Loop
				Catch r As elvobex.lib.ex.CancelException
					If trans.Running Then trans.Rollback()
					cancelled = True
				Catch ex As Exception
					progressUi.EndUI()
					ex = myDB.ConvertException("", ex, Nothing)
					If trans.Running Then trans.Rollback()
					Throw (ex)
				End Try
				progressUi.EndUI()
			Else
				'single undo action
				trans.Begin()
				Try
					ActionIndex = 0
					MyInternalUndo()
					ActionIndex = ActionList.Count
				Catch ex As Exception
					trans.Rollback()
					If TypeOf ex IsNot elvobex.lib.ex.CancelException Then
						ex = myDB.ConvertException("", ex, Nothing)
						If trans.Running Then trans.Rollback()
						Throw (ex)
					Else
						cancelled = True
					End If
				End Try
			End If
			itemCursor.Close()
			NodeCursor.Close()
			Return Not cancelled
		End SyncLock
	End Function

	Protected Shared Function IntelligentUndoComparer(ByVal a As UndoAction, ByVal b As UndoAction) As Int32
		If (a.UndoActionMode = UndoActionModeEnum.Move) AndAlso (b.UndoActionMode = UndoActionModeEnum.Move) Then
			Dim xPos As Double

			xPos = CDbl(a.OriginalValues("pos"))
			Return CDbl(b.OriginalValues("pos")).CompareTo(xPos)
		ElseIf (a.UndoActionMode = UndoActionModeEnum.Switch) AndAlso (b.UndoActionMode = UndoActionModeEnum.Switch) Then
			Return a.UndoIndex.CompareTo(b.UndoIndex)
		Else
			Return a.UndoIndex.CompareTo(b.UndoIndex)
		End If

	End Function

	Friend Function DoUndo(ByVal trans As Transaction, ByVal undoRedoList As List(Of elvobex.manager.db.UndoListObject)) As Boolean
		Dim db As DbMain
		db = trans.db
		trans.AttachToRedoList = True
		myConflictList = New ArrayList
		'this will prevent checksum update
		trans.IsUndoRedoAction = True
		DoUndo = PerformUndoRedo(trans, undoRedoList)
		trans.ConflictList = myConflictList
	End Function

	Friend Function DoRedo(ByVal trans As Transaction, ByVal undoRedoList As List(Of elvobex.manager.db.UndoListObject)) As Boolean
		Dim db As DbMain
		db = trans.db
		trans.AttachToRedoList = False
		myConflictList = New ArrayList
		'this will prevent checksum update
		trans.IsUndoRedoAction = True
		DoRedo = PerformUndoRedo(trans, undoRedoList)
		trans.ConflictList = myConflictList
	End Function

	Protected Function MyIsNodeEqual(ByVal lastValues As ListDictionary)
		Dim nrec As elvobex.manager.db.StructureRecord

		NodeCursor.Seek(lastValues("id"))
		nrec = NodeCursor.StructureRec
		nrec.TryLock(GlobalDeclarations.ReadWriteEnum.ReadOnly, True)
		If (nrec.StructElem = lastValues("structelem")) AndAlso (nrec.ListElem <> lastValues("listelem")) Then
			nrec.ReadOnlyUnlock()
			Return True
		Else
			nrec.ReadOnlyUnlock()
			Return False
		End If
	End Function

	Public Function MyIsItemEqual(ByVal lastValues As ListDictionary) As Boolean
		Dim itemTable As Cursor
		Dim Values As ListDictionary
		itemTable = myDB.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.Readonly)
		itemTable.FetchItemsTable()
		itemTable.MoveToGUID(DirectCast(lastValues("guid"), GuidString))
		If itemTable.HasRecord = False Then Return False
		itemTable.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.ReadOnly, True)

		itemTable.StructureRec.LoadValueDictionary(Values)

		For Each currItem As DictionaryEntry In Values
			If currItem.Value IsNot Nothing Then
				If currItem.Key <> "pos" AndAlso currItem.Key <> "parentcount" Then
					If lastValues(currItem.Key) Is Nothing OrElse currItem.Value.Equals(lastValues(currItem.Key)) = False Then
						Return False
					End If
				End If
			End If
		Next

		itemTable.Close()
		Return True
	End Function
#End Region

#Region "Helper Functions"
	Protected Function MyNewNode(ByVal Values As ListDictionary, ByVal treatOrphans As OrphanEnum, ByVal parentId As Int32) As Int32
		With Trans.db
			NodeCursor.AddNewBlank()
			Trans.UndoActionInfoFlag = UndoActionModeEnum.CreateBranch

			'copy the values to the new item
			NodeCursor.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.Modify, False)

			For Each currItem As DictionaryEntry In NodeCursor.StructureRec
				If IsDBNull(Values(currItem.Key)) = False Then
					NodeCursor.StructureRec(currItem.Key) = Values(currItem.Key)
				End If
			Next
			If parentId <> 0 Then
				NodeCursor.StructureRec.ParentID = parentId
			End If
			NodeCursor.StructureRec.Update(False, False)
			NodeCursor.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.ReadOnly, True)
			With NodeCursor.StructureRec
				MyNewNode = .NodeID
				.ReadOnlyUnlock()
			End With
		End With
		'don't touch orphans
		If treatOrphans <> OrphanEnum.ExpectParent Then
			If MyDoesParentExist(CInt(Values("parentid"))) Then
				Trans.db.TreeModel.AttachNode(Trans, MyNewNode, CInt(Values("parentid")), False, Nothing, Values("pos"), True)
			Else
				Select Case treatOrphans
					Case OrphanEnum.Delete
						NodeCursor.StructureRec.Delete(False, False)
					Case OrphanEnum.MakeRoot
						'attach to root node
						Trans.db.TreeModel.AttachNode(Trans, MyNewNode, Trans.db.TreeModel.RootID, False, Nothing, Nothing, True)
				End Select
			End If
		End If
	End Function
	Protected Function MyNewItem(ByVal Values As ListDictionary, Optional ByVal NewGuid As Boolean = False, Optional ByVal useExistingItem As Boolean = True) As GuidString
		Dim currItem As DictionaryEntry
		If useExistingItem Then
			Dim guid As GuidString
			guid = DirectCast(Values("guid"), GuidString)
			itemCursor.MoveToGUID(guid)
			'is there an item with this guid?
			If itemCursor.HasRecord Then
				'replace record
				itemCursor.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.Modify, False)
				itemCursor.StructureRec.ParentCount += 1
				itemCursor.StructureRec.Update(False, False)
				Return guid
			End If
		End If

		itemCursor.AddNewBlank()
		Trans.UndoActionInfoFlag = UndoActionModeEnum.CreateBranch
		'copy the values to the new item
		For Each currItem In itemCursor.StructureRec
			If IsDBNull(Values(currItem.Key)) = False Then
				If NewGuid AndAlso currItem.Key = "guid" Then
					itemCursor.StructureRec(currItem.Key) = GuidString.FromGuid(System.Guid.NewGuid).ToString("B")
				ElseIf currItem.Key = "parentcount" Then
					itemCursor.StructureRec("parentcount") = 1
				Else
					itemCursor.StructureRec(currItem.Key) = Values(currItem.Key)
				End If
			End If
		Next

		MyNewItem = itemCursor.StructureRec.Guid
		itemCursor.StructureRec.Update(False, False)
	End Function
	Protected Function MyDoesParentExist(ByVal ParentID As Int32) As Boolean
		Dim rs As ADODB.Recordset

		Try
			rs = myDB.CreateGenericRS(False, True, False, False)
			Dim TableHints As String
			TableHints = myDB.SqlTableHints(GlobalDeclarations.CursorType.Readonly)
			rs.Open("SELECT * FROM Nodes" & TableHints & "WHERE ID = " & ParentID)
			If rs.EOF = False And rs.BOF = False Then
				MyDoesParentExist = True
			Else
				MyDoesParentExist = False
			End If
		Catch ex As Exception
			Throw New DBAccessException("Kann kein neues Item erstellen.", ex)
		End Try
		rs.Close()
	End Function

	Protected Sub MyCopyValuesToItem(ByVal Values As ListDictionary, Optional ByVal createUndoAction As Boolean = False)
		itemCursor.MoveToGUID(DirectCast(Values("guid"), GuidString))
		Trans.UndoActionInfoFlag = UndoActionModeEnum.Change
		itemCursor.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.UndoableWrite, False)
		If createUndoAction = False Then Trans.UndoLogSuspend()
		Try
			itemCursor.StructureRec.RestoreFromDictionary(Values)
		Finally
			If createUndoAction = False Then Trans.UndoLogResume()
		End Try
		itemCursor.StructureRec.Update(False, False)

		If createUndoAction AndAlso itemCursor.LastUndoAction IsNot Nothing Then
			Trans.ActionList.Add(itemCursor.LastUndoAction)
		End If
	End Sub

	Protected Sub MyCopyValuesToNode(ByVal Values As ListDictionary)
		NodeCursor.Seek(Values("id"))
		Trans.UndoActionInfoFlag = UndoActionModeEnum.Promote
		With NodeCursor.StructureRec
			.TryLock(GlobalDeclarations.ReadWriteEnum.Write, False)
			Trans.UndoLogSuspend()
			Try
				.ListElem = CBool(Values("listelem"))
				.StructElem = CBool(Values("structelem"))
			Finally
				Trans.UndoLogResume()
			End Try
			.Update(False, False)
		End With
	End Sub

	Public Shared Sub MyResetID(ByVal db As DbMain)
		Dim tCur As Cursor
		Dim myId As Int32
		tCur = db.CreateCursor(GlobalDeclarations.DataFeaturesEnum.None, GlobalDeclarations.CursorType.ReadWrite)
		tCur.FetchNodesTable()
		tCur.MoveLast()
		With tCur.StructureRec
			.TryLock(GlobalDeclarations.ReadWriteEnum.ReadOnly, False)
			myId = .NodeID
		End With
		tCur.AddNewBlank()
		tCur.StructureRec.NodeID = myId + 1
		tCur.StructureRec.ItemGUID = GuidString.FromGuid(System.Guid.Empty)
		tCur.StructureRec.Update(True, False)
		tCur.StructureRec.TryLock(GlobalDeclarations.ReadWriteEnum.Modify, False)
		tCur.StructureRec.Delete(False, True)
	End Sub


	Public Shared Function WriteActionList(ByVal actionList As IList, Optional ByVal recLevel As Int32 = 0) As String
		Dim currAction As UndoAction
		For Each currAction In actionList
			WriteActionList &= Space(recLevel * 2) & currAction.ToString & vbCrLf
			If currAction.HasChildren Then
				WriteActionList &= WriteActionList(currAction.GetChildList, recLevel + 1)
			End If
		Next
	End Function

	Public Shared Function WriteDictionary(ByVal dict As IDictionary) As String
		Dim currEntry As DictionaryEntry
		Dim key As String
		Dim value As String
		For Each currEntry In dict
			key = Util.CStr2(currEntry.Key)
			value = Util.CStr2(currEntry.Value)
		Next
	End Function
#End Region
End Class
End Namespace
