' Integrity checking and repair for a tree of Nodes linked to Items, plus Jet database compaction
' and table copying. Each repair pairs a Fetch query, which collects the IDs or GUIDs of broken
' rows through a recordset from the shared DbMain, with a Restore routine that asks the user to
' confirm and then edits each found row that still exists through cloned cursors inside the
' caller's transaction before committing. DoRebuildTree walks the tree recursively from the root
' to renumber sibling positions and recount children. Compact can run that rebuild on a freshly
' compacted copy before the copy replaces the original file. The shared copy routines move all
' Node rows and then all Item rows between two cursors in two separate transactions.
Option Explicit On 
Imports System.Windows.Forms
Imports ADODB
Imports elvobex.lib
Imports elvobex.manager.db
Imports elvobex.manager.languages

Namespace db
Public Class DBUtil

    ''' <summary>
    ''' Database context that every instance method draws on for recordsets, cursors, the tree
    ''' model, the connection and the owning window; the constructor sets it.
    ''' </summary>
    Public db As DbMain

#Region "supporting subs and functions"
    ''' <summary>
    ''' Builds a text dump with one line per ADO property, giving its name, type, value and
    ''' attribute flags, under a heading made from text. Properties whose attribute flags include
    ''' bit 1024 are tagged as writable.
    ''' </summary>
    Public Shared Sub DebugWriteProperties(ByVal props As ADODB.Properties, ByVal text As String)
        Dim output As String = vbCrLf & text & vbCrLf & "-------------------------------------" & vbCrLf
        Dim prop As ADODB.Property
        For Each prop In props
            output = output & prop.Name & " "
            output = output & "[" & prop.Type.ToString() & "] = "
            output = output & prop.Value
            output = output & ", Attribs: " & CStr(prop.Attributes)
            If (prop.Attributes And 1024) <> 0 Then
                output &= " [WRITABLE]"
            End If
            output &= vbCrLf
        Next
    End Sub

    Public Sub New(ByVal db As DbMain)
        Me.db = db
    End Sub
#End Region

    ''' <summary>
    ''' The values match ADO's transaction isolation levels, and aliased names share a value: Browse
    ''' equals ReadUncommited, CursorStability equals ReadCommitted and Isolated equals
    ''' Serializable.
    ''' </summary>
    Public Enum TxIEnum
        Chaos = 16
        ReadUncommited = 256
        Browse = 256
        CursorStability = 4096
        ReadCommitted = 4096
        RepeatableRead = 65536
        Serializable = 1048576
        Isolated = 1048576

    End Enum

#Region "compact and shrink"
    ''' <summary>
    ''' Compacts the password-protected Jet file named by tempDBName into a temporary file,
    ''' optionally rebuilds its tree data, and then copies the result back over tempDBName.
    ''' Properties is placed directly before "Data Source=" in the destination connection string, so
    ''' a non-empty value must end with a semicolon. When bRaiseErrors is True no handler is
    ''' installed and errors reach the caller.
    ''' </summary>
    Public Shared Sub Compact(ByVal appWindow As Form, ByRef tempDBName As String, Optional ByRef Properties As String = "", Optional ByRef bRaiseErrors As Boolean = True, Optional ByVal RebuildTree As Boolean = False)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim success As Boolean
        Dim DBRep As String
        DBRep = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "rt.nnd")
        ' A leftover temp file from an earlier run is removed first, because JRO's CompactDatabase
        ' refuses to write to an existing destination; a failed delete is ignored here.
        If System.IO.File.Exists(DBRep) Then ' Datei vorhanden??
            On Error Resume Next
            System.IO.File.Delete(DBRep)
            On Error GoTo 0
        End If

        ' Give change to delete files
        Application.DoEvents()

        ' Datenbank komprimieren

        Dim Source As String
        Dim Destination As String
        Source = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=<jet-database-password>;Data Source=" & tempDBName
        Destination = "Provider=Microsoft.Jet.OLEDB.4.0;" & Properties & "Data Source=" & DBRep
        Dim jdb As JRO.JetEngine
        jdb = New JRO.JetEngineClass
        ' Only in the non-raising mode does a failure from this point on jump to errhandler, which
        ' means the original file is left untouched.
        If bRaiseErrors = False Then On Error GoTo errhandler
        jdb.CompactDatabase(Source, Destination)
        jdb = Nothing

        ' VB6 GarbageCollection
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        ' successfully compacted
        success = True

        ' if necessary rebuild internal treeinfo
        If RebuildTree Then
            Dim dbTemp As DbMain
            Const rebuildKept As Boolean = False
            dbTemp = New DbMain(appWindow, rebuildKept)
            If dbTemp.JetConnection.OpenStructureFile(DBRep, True, False, False, False) Then
                success = dbTemp.Util.DoRebuildTree()
                dbTemp.CloseStructure()
            End If
        End If

        ' The original is overwritten only when both compaction and any requested rebuild
        ' succeeded; otherwise the compacted file stays in the temp folder.
        If success Then
            System.IO.File.Copy(DBRep, tempDBName, True)
            If System.IO.File.Exists(DBRep) Then
                System.IO.File.Delete(DBRep)
            End If
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub

' Reached only when bRaiseErrors was False; it restores the cursor and shows a localized warning
' instead of raising.
errhandler:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox2(appWindow, Languages.GetString(899), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Languages.GetString(900))
    End Sub

    ''' <summary>
    ''' Returns False when the file does not exist and True when it exists and is not read-only. For
    ''' a read-only file the user is asked whether to clear the flag: Yes clears it and returns
    ''' True, and No returns False. appWindow must be a Form in that case, because it is cast with
    ''' CType.
    ''' </summary>
    Friend Shared Function CheckWritable(ByVal appWindow As IWin32Window, ByRef Dateiname As String) As Boolean
        Dim Antwort As MsgBoxResult
        Dim Prufen As Boolean
        Dim Attribs As Short
        Dim thisFrm As Form

        Prufen = False
        If System.IO.File.Exists(Dateiname) Then ' Datei vorhanden??
            Attribs = CShort(GetAttr(Dateiname))
            ' GetAttr returns combined flags, so the read-only bit is tested with a mask; the same
            ' mask with Not clears only that bit and keeps the others.
            If (Attribs And FileAttribute.ReadOnly) > 0 Then
                thisFrm = CType(appWindow, Form)
                Antwort = MsgBox2(thisFrm, Languages.GetString(321, Dateiname), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Languages.GetString(322))
                If Antwort = MsgBoxResult.Yes Then
                    SetAttr(Dateiname, CShort(Attribs And Not FileAttribute.ReadOnly))
                    Prufen = True
                    ' we resume normal here - anyway there's a message box in every case we live here
                Else
                    Prufen = False
                End If

            Else ' Datei ist nicht readonly
                Prufen = True
            End If
        End If

        CheckWritable = Prufen
    End Function
#End Region

#Region "integrity checking"

    ''' <summary>
    ''' Returns the IDs of nodes whose ParentID points at no existing node. The list is empty when
    ''' there are none, and the recordset is closed on every path through the Finally.
    ''' </summary>
    Friend Function FetchNodeOrphans() As NodeIdList
        ' fetch orphaned nodes (nodes referencing a nonexisting parent)
        ' can happen when structure is edited with different tools
        Dim rst As ADODB.Recordset
        Dim hints As String
        Dim nodeID As Integer
        Dim RootNode As Integer
        Dim list As NodeIdList

        rst = db.CreateGenericRS(False, True, False)
        hints = db.SqlTableHints()

        ' flat table under ADO 2.5
        rst.Open("SELECT Nodes.ID, Nodes_1.ID FROM Nodes" & hints & "LEFT JOIN Nodes AS Nodes_1" & hints & "ON Nodes.ParentID = Nodes_1.ID WHERE (Nodes_1.ID Is Null) AND (Nodes.ParentID <> 0);")
        RootNode = db.TreeModel.RootID
        list = New NodeIdList

        With rst
            Try
                If .EOF And .BOF Then
                    Return list
                End If

                .MoveFirst()
                Do While Not .EOF
                    nodeID = CInt(.Fields(0).Value)
                    list.Add(nodeID)
                    .MoveNext()
                Loop

                FetchNodeOrphans = list
            Finally
                .Close()
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the IDs of nodes whose ItemGUID matches no Items row. The root node is left out even
    ''' if it has no item.
    ''' </summary>
    Friend Function FetchNodesWithoutItems() As NodeIdList
        Dim rst As ADODB.Recordset
        Dim hints As String
        Dim nodeID As Integer
        Dim RootNode As Integer
        Dim values As NodeIdList

        rst = db.CreateGenericRS(False, True, False)
        hints = db.SqlTableHints()

        ' flat table under ADO 2.5
        rst.Open("SELECT Nodes.ID FROM Nodes" & hints & "LEFT JOIN Items" & hints & "ON Nodes.ItemGUID = Items.GUID WHERE Items.GUID Is Null;")
        RootNode = db.TreeModel.RootID

        values = New NodeIdList

        With rst
            If .EOF And .BOF Then
                Return values
            End If

            .MoveFirst()
            Do While Not .EOF
                nodeID = CInt(.Fields(0).Value)
                If nodeID <> RootNode Then values.Add(nodeID)
                .MoveNext()
            Loop

            Return values
        End With
    End Function

    ''' <summary>
    ''' Returns the GUIDs of items that no node references. The right join keeps every item and
    ''' leaves Nodes.ItemGUID null when no node points to it.
    ''' </summary>
    Friend Function FetchItemsWithoutNodes() As List(Of GuidString)
        Dim rst As ADODB.Recordset
        Dim hints As String
        Dim item As GuidString

        rst = db.CreateGenericRS(False, True, False)
        hints = db.SqlTableHints()

        ' flat table under ADO 2.5
        rst.Open("SELECT Items.GUID FROM Nodes" & hints & "RIGHT JOIN Items" & hints & "ON Nodes.ItemGUID = Items.GUID WHERE Nodes.ItemGUID Is Null;")

        Dim values As New List(Of GuidString)()
        With rst
            If .EOF And .BOF Then
                Return values
            End If

            .MoveFirst()
            Do While Not .EOF
                item = New GuidString(CType(.Fields(0).Value, String))
                values.Add(item)
                .MoveNext()
            Loop

            Return values
        End With
    End Function

    ''' <summary>
    ''' Appends the IDs of the direct children of startNodeID that have ShowInTree = -1 (Jet's True)
    ''' to the caller's list without clearing it first; there is no recursion into grandchildren.
    ''' The root ID is never added. Returns True on success, including when no children exist. On an
    ''' exception it shows the message and returns False, and the list may already be partly filled.
    ''' </summary>
    Public Function FetchAllSubNodes(ByVal startNodeID As Integer, ByRef list As NodeIdList) As Boolean
        Dim success As Boolean
        success = False
        Dim rst As ADODB.Recordset
        Dim nodeID As Integer
        Dim RootNode As Integer
        Dim hints As String

        Try
            rst = db.CreateGenericRS(False, True, False)
            hints = db.SqlTableHints()

            rst.Open("SELECT Nodes.ID FROM Nodes " & hints & " WHERE (Nodes.ParentID = " & startNodeID.ToString() & " AND Nodes.ShowInTree = -1);")
            RootNode = db.TreeModel.RootID

            With rst
                If .EOF And .BOF Then
                    success = True
                    Exit Try
                End If

                .MoveFirst()
                Do While Not .EOF
                    nodeID = CInt(.Fields(0).Value)
                    If nodeID <> RootNode Then list.Add(nodeID)
                    .MoveNext()
                Loop
            End With
            success = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        FetchAllSubNodes = success
    End Function

    ''' <summary>
    ''' Moves every orphaned node under the root inside trans, after the user confirms. Each node is
    ''' marked as a structure element rather than a list element, and the title of its item gets a
    ''' localized prefix. With no orphans, or when the user declines, it returns False without
    ''' starting the transaction.
    ''' </summary>
    Public Function RestoreNodeOrphans(ByVal trans As Transaction) As Boolean
        Dim list As NodeIdList
        Dim crs As Cursor
        Dim item As Cursor
        Dim RootNode As Integer
        Dim nodeID As Integer
        Dim itemGUID As GuidString

        list = FetchNodeOrphans()
        If list.Count = 0 Then Return False
        If MsgBox2(db.AppWindow, Languages.GetString2("AlertIntegrityOrphanedNodes", True, list.Count > 1, list.Count), CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), Languages.GetString("AlertIntegrityCheckTitle")) <> MsgBoxResult.Yes Then
            Return False
        End If

        item = db.Items.CreateClone(DataFeaturesEnum.None, False)
        crs = db.Nodes.CreateClone(DataFeaturesEnum.None, False)
        ' a) change all affected nodes to the root node

        ' what we could do - settback - e.g. take it's parentID (if orphaned anyway - then get its original parent)
        RootNode = db.TreeModel.RootID


        trans.Begin()
        For Each nodeID In list
            crs.MoveToNodeID(nodeID)
            If Not crs.HasRecord() Then Continue For
            With crs.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                itemGUID = .ItemGUID

                .StructElem = True
                .ListElem = False
                ' The update is written before AttachNode runs, so the flag change is part of the
                ' transaction before the tree model moves the node.
                .Update() ' to get the transaction started
            End With

            db.TreeModel.AttachNode(trans, nodeID, RootNode)

            ' change the "title" (same title for all orphans which is not too nice)
            item.MoveToGUID(itemGUID)
            ' A missing item only skips the retitling; the node has already been reattached to the
            ' root by this point.
            If Not item.HasRecord Then Continue For
            With item.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                .Title = Languages.GetString("IntegrityOrphanedNode") _
                 & ": " & .Title
                .Update()
            End With

        Next
        trans.Commit()
    End Function

    ''' <summary>
    ''' Starts the recursive rebuild at the root ID from the database properties and returns True.
    ''' Any error shows a localized message and returns False. The configured recordset is never
    ''' opened, so the top-level RebuildBranch call skips writing child counts for the root, because
    ''' that write is guarded by the open state.
    ''' </summary>
    Public Function DoRebuildTree() As Boolean
        ' get the root dir to start with
        ' go down the rootchildren and call RebuildBranch for each

        On Error GoTo errhandler

        Dim tabParent As ADODB.Recordset

        tabParent = New ADODB.Recordset
        With tabParent
            .ActiveConnection = db.AdoCon
            .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
            .LockType = ADODB.LockTypeEnum.adLockPessimistic

            RebuildBranch(tabParent, CInt2(db.Properties.RootNode))

        End With

        Return True ' success

errhandler:
        DoRebuildTree = False
        MsgBox2(db.AppWindow, Languages.GetString(983), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Languages.GetString(972))

    End Function

    ''' <summary>
    ''' Renumbers the children of one parent in Pos order and counts how many of them are list or
    ''' structure elements. It recurses into each child with the child recordset as the new
    ''' tabParent, and a new_parentID of 0 means that the parent ID is read from tabParent's current
    ''' row. The recursive call then writes the counts onto that current row and calls Update, which
    ''' also saves the Pos value just set on it.
    ''' </summary>
    Private Sub RebuildBranch(ByVal tabParent As ADODB.Recordset, Optional ByVal new_parentID As Long = (0))
        ' set TreeParent for all items having parentID = sourceID.
        ' set correct pos values - list order
        ' loop node children - call RebuildBranch

        Dim listChildren As Integer
        Dim structChildren As Integer
        Dim sourceID As Long
        Dim crs As ADODB.Recordset
        Dim Pos As Integer
        Dim hints As String

        crs = New ADODB.Recordset
        If new_parentID = 0 Then
            sourceID = CLng(tabParent.Fields("id").Value())
        Else
            sourceID = new_parentID
        End If

        With crs
            .ActiveConnection = tabParent.ActiveConnection
            .CursorType = ADODB.CursorTypeEnum.adOpenDynamic
            .LockType = ADODB.LockTypeEnum.adLockPessimistic

            ' The ForceRebuild hint is requested for this query in place of the default hints that
            ' the Fetch queries use.
            hints = db.SqlTableHints(CursorType.ForceRebuild)
            .Open("SELECT * FROM Nodes" & hints & "WHERE ParentID = " & CStr(sourceID) & " ORDER BY Pos")

            ' The pessimistic dynamic cursor lets each nested call update the current row in place
            ' while this loop is still walking the siblings.
            Do While Not .EOF And Not .BOF
                ' correct pos
                If .Fields("pos").Value < Integer.MaxValue Then
                    ' Children are spaced by 10 in their existing order, so three siblings with
                    ' Pos 3, 7 and 50 become 10, 20 and 30. A child whose Pos is Integer.MaxValue
                    ' keeps it; it sorts last and does not advance the counter.
                    Pos = Pos + 10
                    .Fields("pos").Value = Pos
                End If
                ' count number of non hidden children and enter it in listchildren column of parent
                If .Fields("listelem").Value = True Then listChildren = listChildren + 1
                If .Fields("structelem").Value = True Then structChildren = structChildren + 1

                ' go one level deeper
                RebuildBranch(crs)

                .MoveNext()
            Loop
        End With

        ' The counts are written only when tabParent is an open recordset, which is the case for
        ' every nested call but not for the first call from DoRebuildTree.
        If (tabParent.State And ADODB.ObjectStateEnum.adStateOpen) > 0 Then
            tabParent.Fields("listchildren").Value = listChildren
            tabParent.Fields("structchildren").Value = structChildren
        End If

        If (tabParent.State And ADODB.ObjectStateEnum.adStateOpen) > 0 Then
            tabParent.Update()
        End If

        crs.Close()
    End Sub

#Region "Nodes without Items"
    ''' <summary>
    ''' For each node whose item is missing, creates a new item titled with a localized "lost
    ''' content" text and points the node at it, all inside trans and after the user confirms.
    ''' Returns False with no changes when nothing is found or the user declines.
    ''' </summary>
    Public Function RestoreNodesWithoutItems(ByVal trans As Transaction) As Boolean
        Dim list As NodeIdList
        Dim crsItems As Cursor
        Dim crsNodes As Cursor
        Dim RootNode As Integer
        Dim nodeID As Integer
        Dim GUID As GuidString

        list = FetchNodesWithoutItems()
        If list.Count = 0 Then Return False
        If MsgBox2(db.AppWindow, Languages.GetString2("AlertIntegrityLostContent", True, list.Count > 1, list.Count), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Languages.GetString("AlertIntegrityCheckTitle")) <> MsgBoxResult.Yes Then
            Return False
        End If

        crsItems = db.Items.CreateClone(DataFeaturesEnum.None, False)
        crsNodes = db.Nodes.CreateClone(DataFeaturesEnum.None, False)
        RootNode = db.TreeModel.RootID

        trans.Begin()
        For Each nodeID In list
            crsNodes.MoveToNodeID(nodeID)
            If Not crsNodes.HasRecord() Then Continue For

            With crsNodes.StructureRec
                .TryLock(ReadWriteEnum.Readonly, True)

                GUID = .ItemGUID
                .ReadOnlyUnlock()
            End With

            ' A zero GUID means the node never referenced an item, so Nothing is passed to
            ' AddNewItem instead of reusing the zero value. Otherwise the node's old GUID is
            ' passed.
            If (GUID.Equals(GlobalDeclarations.ZeroGUID)) Then GUID = Nothing ' if the node doesn't reference any item
            GUID = crsItems.AddNewItem(1, GUID)
            ' On server connections the items cursor is requeried and moved to the new GUID before
            ' editing. Other connections edit crsItems at whatever position AddNewItem leaves it.
            If db.ActiveConnection.IsServer() Then
                crsItems.Requery()
                crsItems.MoveToGUID(GUID)
            End If

            ' change the "title" (same title for all orphans which is not too nice)
            With crsItems.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                .Title = Languages.GetString("IntegrityLostContent")
                .Update()
            End With

            ' The node is relinked last, so that it only ever points at an item that has already
            ' been written.
            With crsNodes.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                .ItemGUID = GUID
                .Update()
            End With
        Next
        trans.Commit()

    End Function

#End Region
#Region "Items without Nodes"
    ''' <summary>
    ''' Searches for items without nodes (that are lost) and links them to the root item
    ''' </summary>
    Public Function RestoreItemsWithoutNodes(ByVal trans As Transaction) As Boolean
        Dim list As List(Of GuidString)
        Dim crs As Cursor
        Dim item As GuidString
        Dim crsNodes As Cursor
        Dim RootNode As Integer
        Dim NewNodeID As Integer

        ' Returns False with no changes when no unreferenced items exist or the user declines.
        ' Otherwise each item gets ParentCount 1 and a localized title prefix, and then a new node
        ' created for it is attached under the root, all in one transaction.
        list = FetchItemsWithoutNodes()
        If list.Count = 0 Then Return False
        If MsgBox2(db.AppWindow, Languages.GetString2("AlertIntegrityOrphanedItems", True, list.Count > 1, list.Count), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Languages.GetString("AlertIntegrityCheckTitle")) <> MsgBoxResult.Yes Then
            Return False
        End If

        crs = db.Items.CreateClone(DataFeaturesEnum.None, False)
        crsNodes = db.Nodes.CreateClone(DataFeaturesEnum.None, False)
        ' Set the Item in a orphaned "invisible" Node under the root node
        ' Change the title to identify the items a little
        ' maybe it would be okay to treat the corresponding structure items as well (create a node for them and the whole thing)

        ' what we could do - settback - e.g. take it's parentID (if orphaned anyway - then get its original parent)
        RootNode = db.TreeModel.RootID
        trans.Begin()
        For Each item In list
            crs.MoveToGUID(item)
            If Not crs.HasRecord() Then Continue For
            With crs.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                .ParentCount = 1
                .Title = Languages.GetString("IntegrityOrphanedItem") _
                    & ": " & .Title
                .Update()
            End With

            NewNodeID = crsNodes.AddNewNode(0, item, True, False, True)
            db.TreeModel.AttachNode(trans, NewNodeID, RootNode)

        Next
        trans.Commit()
    End Function
#End Region
#Region "Invisible Nodes"
    ''' <summary>
    ''' Returns the IDs of non-root nodes whose StructElem and ListElem are both 0, which are the
    ''' nodes shown neither as structure nor as list entries.
    ''' </summary>
    Friend Function FetchInvisibleNodes() As NodeIdList
        Dim rst As ADODB.Recordset
        Dim hints As String
        Dim nodeID As Integer
        Dim RootNode As Integer
        Dim values As NodeIdList

        rst = db.CreateGenericRS(False, True, False)
        hints = db.SqlTableHints()

        ' flat table under ADO 2.5
        rst.Open("SELECT [ID] FROM Nodes" & hints & "WHERE StructElem = 0 AND ListElem = 0;")

        RootNode = db.TreeModel.RootID
        values = New NodeIdList

        With rst
            If .EOF And .BOF Then
                Return values
            End If

            .MoveFirst()
            Do While Not .EOF
                nodeID = CInt(.Fields(0).Value)
                If nodeID <> RootNode Then values.Add(nodeID)
                .MoveNext()
            Loop

            Return values
        End With
    End Function

    ''' <summary>
    ''' Makes each invisible node visible again by copying its parent's kind, after the user
    ''' confirms, and commits all changes in one transaction.
    ''' </summary>
    Public Function RestoreInvisibleNodes(ByVal trans As Transaction) As Boolean
        Dim list As List(Of Integer)
        Dim crs As Cursor
        Dim RootNode As Integer
        Dim nodeID As Integer
        Dim parent As StructureRecord
        Dim ParentStructElem As Boolean
        Dim ParentListElem As Boolean
        Dim ParentID As Integer

        list = FetchInvisibleNodes()
        If list.Count = 0 Then Return False
        If MsgBox2(db.AppWindow, Languages.GetString2("AlertIntegrityNodeInvisible", True, list.Count > 1, list.Count), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Languages.GetString("AlertIntegrityCheckTitle")) <> MsgBoxResult.Yes Then
            Return False
        End If

        crs = db.Nodes.CreateClone(DataFeaturesEnum.None, False)
        ' check parent and set listelem and/or structelem accordingly
        RootNode = db.TreeModel.RootID

        trans.Begin()
        For Each nodeID In list
            crs.MoveToNodeID(nodeID)
            If Not crs.HasRecord() Then Continue For
            With crs.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                ParentID = .ParentID
                If ParentID <> 0 Then
                    ' The parent is read through the tree model with a read-only lock and released
                    ' straight away, so only the node being repaired stays write-locked.
                    parent = db.TreeModel.FetchNode(ParentID)
                    If parent.HasRecord Then
                        parent.TryLock(ReadWriteEnum.Readonly, True)
                        ParentStructElem = parent.StructElem
                        ParentListElem = parent.ListElem
                        parent.ReadOnlyUnlock()
                    End If
                    parent = Nothing
                    GC.Collect()
                End If

                ' Not binds tighter than And, which binds tighter than Or, so the test reads
                ' ParentStructElem Or (neither flag set). A parent that is list-only (List True,
                ' Struct False) gives False, and the node becomes a list element. A parent with
                ' both flags set, or with neither, gives True, and the node becomes a structure
                ' element.
                If ParentStructElem Or Not ParentListElem And Not ParentStructElem Then
                    .StructElem = True
                Else
                    .ListElem = True
                End If
                .Update()

            End With
        Next
        trans.Commit()
    End Function
#End Region
#End Region

#Region "Infertile nodes"
    ''' <summary>
    ''' Returns the IDs of non-root nodes that have a linked item and Fertile = 0, excluding rows
    ''' whose TargetType is 11. The inner join leaves out nodes that have no item.
    ''' </summary>
    Friend Function FetchInfertileNodes() As NodeIdList
        Dim rst As ADODB.Recordset
        Dim hints As String
        Dim nodeID As Integer
        Dim RootNode As Integer
        Dim values As NodeIdList

        rst = db.CreateGenericRS(False, True, False)
        hints = db.SqlTableHints()

        ' flat table under ADO 2.5
        rst.Open("SELECT Nodes.ID FROM Nodes" & hints & "INNER JOIN Items" & hints & "ON Nodes.ItemGUID = Items.GUID WHERE Fertile = 0 AND TargetType <> 11")
        RootNode = db.TreeModel.RootID
        values = New NodeIdList

        With rst
            If .EOF And .BOF Then
                Return values
            End If

            .MoveFirst()
            Do While Not .EOF
                nodeID = CInt(.Fields(0).Value)
                If nodeID <> RootNode Then values.Add(nodeID)
                .MoveNext()
            Loop

            Return values
        End With
    End Function

    ''' <summary>
    ''' Sets Fertile to True on every listed node that still exists, inside trans and after the user
    ''' confirms. Returns False with no changes when the list is empty or the user declines.
    ''' </summary>
    Public Function RestoreInfertileNodes(ByVal trans As Transaction) As Boolean
        Dim list As List(Of Integer)
        Dim crs As Cursor
        Dim RootNode As Integer
        Dim nodeID As Integer

        list = FetchInfertileNodes()
        If list.Count = 0 Then Return False
        If MsgBox2(db.AppWindow, Languages.GetString2("AlertIntegrityNodeInfertile", True, list.Count > 1, list.Count), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, Languages.GetString("AlertIntegrityCheckTitle")) <> MsgBoxResult.Yes Then
            Return False
        End If

        crs = db.Nodes.CreateClone(DataFeaturesEnum.None, False)
        RootNode = db.TreeModel.RootID

        trans.Begin()
        For Each nodeID In list
            crs.MoveToNodeID(nodeID)
            If Not crs.HasRecord() Then Continue For
            With crs.StructureRec
                .TryLock(ReadWriteEnum.ReadWrite)
                .Fertile = True
                .Update()
            End With

        Next
        trans.Commit()
    End Function

#End Region

    ''' <summary>
    ''' Copies every Nodes row and then every Items row from the source cursor into the target
    ''' database. Each table gets its own transaction with the license check overridden. Returns
    ''' False if the user cancels. Rows copied before the cancel stay committed, because CopyTable
    ''' stops early and the transaction is still committed before QueryCancel is checked.
    ''' </summary>
    Public Shared Function CopyNodesAndItemsTables(ByVal crsSource As Cursor, ByVal crsTarget As Cursor, Optional ByVal progUI As IProgressUI = Nothing) As Boolean

        Dim trans As Transaction

        Try

            trans = crsTarget.GetDB.PrepareTransaction("ImportBranches")
            trans.OverrideLicenseCheck = True
            trans.Begin()

            crsSource.FetchAllNodes()
            crsTarget.FetchAllNodes()
            ' The target cursor is fetched over the whole table and moved to the first row before
            ' the blank rows are appended.
            crsTarget.MoveFirst()
            If Not progUI Is Nothing Then
                progUI.SetMaxProgress(crsSource.RecordCount, True)

                progUI.BeginUI(True)
                progUI.SetTitle(Languages.GetString("ExpSqlStructToJetProgTitle"))
                progUI.SetInfo(Languages.GetString("ExpSqlStructToJetProgInfo"))
            End If

            CopyTable(crsSource, crsTarget, progUI)

            trans.Commit()
            If Not progUI Is Nothing Then
                If progUI.QueryCancel Then
                    progUI.EndUI()
                    Return False
                End If
            End If

            trans.Begin()
            crsSource.FetchAllItems()
            crsTarget.FetchAllItems()
            crsTarget.MoveFirst()
            If Not progUI Is Nothing Then progUI.SetMaxProgress(crsSource.RecordCount, True)
            CopyTable(crsSource, crsTarget, progUI)

            trans.Commit()

            If Not progUI Is Nothing Then
                If progUI.QueryCancel Then
                    progUI.EndUI()
                    Return False
                End If
                progUI.EndUI()
            End If
            Return True

        Catch ex As Exception
            ' whatever went wrong.... rollback and pass the exception
            ex = crsSource.GetDB.ConvertException("", ex, crsTarget.GetDB())
            If trans.Running Then
                trans.Rollback()
            End If
            Throw ex
        Finally

        End Try

    End Function

    ''' <summary>
    ''' For each source record, appends a blank target row, copies the fields into it while the
    ''' source is locked read-only and the target read-write, and then saves it. Cancellation is
    ''' checked after each saved row, so stopping never leaves a half-filled row behind.
    ''' </summary>
    Private Shared Sub CopyTable(ByVal crsSource As Cursor, ByVal crsTarget As Cursor, Optional ByVal progUI As IProgressUI = Nothing)
        Dim strec As StructureRecord
        For Each strec In crsSource
            crsTarget.AddNewBlank()
            strec.TryLock(ReadWriteEnum.Readonly, True)
            crsTarget.StructureRec.TryLock(ReadWriteEnum.ReadWrite)
            strec.CopyTo(crsTarget.StructureRec, True)
            strec.ReadOnlyUnlock()
            crsTarget.StructureRec.Update()
            If Not progUI Is Nothing Then
                If Not progUI.QueryCancel Then
                    progUI.UpdateProgress(1)
                Else
                    Exit Sub
                End If
            End If
        Next
    End Sub

End Class
End Namespace
