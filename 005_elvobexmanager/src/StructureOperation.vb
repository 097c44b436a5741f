' Carries out one tree-structure operation on a project: moving, duplicating, linking, promoting
' or demoting nodes, creating new nodes, or importing dropped or pasted external items. Callers
' set the public option fields and then call PerformOperation. It fills in the undo and progress
' captions, prepares a transaction on the project database and hands off to PerformNewOperation,
' PerformDbOperation or PerformExternalOperation. The new-node path takes items from an
' INewNodeInfoProvider, transports their documents into the target document folder and recurses
' through child providers to build nested branches. Results are then read through NewNodeIDs,
' IsFirstLevel, PerformedDropEffect and TransportOccurred, and the performed drop effect is
' written back to the data object.
Option Compare Text

Imports elvobex.lib
Imports System.IO
Imports elvobex.manager.db
Friend Class StructureOperation

#Region " public"
#Region " Options"

    ''' <summary>
    ''' Picks the branch in PerformOperation and PerformDbOperation, and decides which drop effect
    ''' SignalResult reports.
    ''' </summary>
    Public OpType As OperationTypeEnum
    ''' <summary>
    ''' Caption of the undo entry. When empty it falls back to OpWaitName. For internal operations
    ''' it is replaced by a localized string chosen by OpType, except for New, which keeps a caption
    ''' already given.
    ''' </summary>
    Public OpUndoName As String
    ''' <summary>
    ''' Title shown on the progress UI, with "..." appended by PerformOperation.
    ''' </summary>
    Public OpWaitName As String
    ''' <summary>
    ''' Chooses whether the source manager is the active drag source or the clipboard owner. On a
    ''' successful Move, True keeps the clipboard cut flag untouched.
    ''' </summary>
    Public IsDragDrop As Boolean
    ''' <summary>
    ''' True when the source nodes belong to this project's own tree. Their ids are then used as
    ''' given, and the database path is taken unless a provider is set.
    ''' </summary>
    Public Internal As Boolean
    ''' <summary>
    ''' Node ids in SourceProject. When the data comes from another project's manager, they are
    ''' reread from Data in that manager's internal nodes format.
    ''' </summary>
    Public SourceNodeIDs As NodeIDList
    ''' <summary>
    ''' Clipboard or drag data. It is read for node ids, file drops or virtual content, and it
    ''' receives the performed drop effect.
    ''' </summary>
    Public Data As IDataObject
    ''' <summary>
    ''' Read only by XMLPaste.
    ''' </summary>
    Public SourceXML As String
    ''' <summary>
    ''' PerformOperation resets this to replace, and XMLPaste switches it to insert or link
    ''' according to OpType.
    ''' </summary>
    Public XMLPasteMode As TreeModel.ClipBoardPasteModeEnum
    ''' <summary>
    ''' When set, PerformOperation always takes the new-node path. Softlink and Hyperlink
    ''' operations, New through the database path and external imports all fill it in.
    ''' </summary>
    Public OpNewNodeDelegate As INewNodeInfoProvider
    ''' <summary>
    ''' Defaults to pr. A different project sends the operation down the database path, with that
    ''' project's database as the copy source.
    ''' </summary>
    Public SourceProject As Project
    ''' <summary>
    ''' Passed with the undo caption into the UIActionInfo of the transaction.
    ''' </summary>
    Friend Origin As controls.NfControl
    ''' <summary>
    ''' Selects singular or plural captions: most use ElemCount &lt;&gt; 1, so 0 and 2 are both
    ''' plural, while paste captions use ElemCount &gt; 1. External imports set it to the file
    ''' count, and PerformNewOperation sets it to the number of created top-level nodes.
    ''' </summary>
    Public ElemCount As Integer

#End Region

#Region " Declarations results"

    ''' <summary>
    ''' Ids of the top-level nodes created. The database and XML paths take them from the
    ''' transaction's new-node list, while InternalPerformNew appends them at level 1.
    ''' </summary>
    Public ReadOnly Property NewNodeIDs() As NodeIDList
        Get
            Return MyNewNodeIDs
        End Get
    End Property

    ''' <summary>
    ''' True when the target parent is the tree root; computed in PerformOperation after a missing
    ''' parent has been set to the root.
    ''' </summary>
    Public ReadOnly Property IsFirstLevel() As Boolean
        Get
            Return MyFirstLevel
        End Get
    End Property

    ''' <summary>
    ''' Set by SignalResult; stays None until a result has been signalled with a GUI present.
    ''' </summary>
    Public ReadOnly Property PerformedDropEffect() As DragDropEffects
        Get
            Return MyPerformedDropEffect
        End Get
    End Property

    ''' <summary>
    ''' Becomes True once any item's document has been transported during InternalPerformNew. It
    ''' makes PerformNewOperation commit rather than roll back after an exception.
    ''' </summary>
    Public ReadOnly Property TransportOccurred As Boolean
        Get
            Return myTransportOccurred
        End Get
    End Property

#End Region

#End Region

#Region " protected"

    Protected db As DbMain
    Protected progressUi As elvobex.lib.IProgressUI
    Protected MyResult As Boolean
    ''' <summary>
    ''' True when the provider reports more than one item. It gates BeginUI, EndUI and the progress
    ''' steps.
    ''' </summary>
    Protected showProgressUi As Boolean
    Protected myTransportOccurred As Boolean
    ''' <summary>
    ''' Both history flags are merged from the per-item results of the transport and read after the
    ''' new-node transaction to refresh the history views.
    ''' </summary>
    Protected refreshInternalHistory As Boolean 'whether a Doc from the project path needed to be moved to none project path
    Protected refreshExternalHistory As Boolean 'whether a Doc from a none project path needed to be moved to a project path or doesn't exist anymore
    ''' <summary>
    ''' Starts empty. It is replaced by the transaction's list in the database and XML paths and
    ''' appended to in the new-node path.
    ''' </summary>
    Protected MyNewNodeIDs As New NodeIDList
    Protected MyFirstLevel As Boolean
    Protected MyPerformedDropEffect As DragDropEffects = DragDropEffects.None
    ''' <summary>
    ''' Document folder of the target project, into which transported documents are placed.
    ''' </summary>
    Protected TargetBasePath As String
    ''' <summary>
    ''' Counts items entered into the document history; when above zero the recent-documents display
    ''' is refreshed.
    ''' </summary>
    Protected docCounter As Integer


#End Region

#Region " internal"
#Region " ctor"

    ''' <summary>
    ''' Source and target folders both start as this project's document folder. PerformOperation
    ''' later points SourceBasePath at the source project on the non-internal path.
    ''' </summary>
    Friend Sub New(ByVal mainManager As MainManager)
        pr = mainManager.Project
        db = pr.Db
        progressUi = pr.ProgressUI 'may be dummy
        SourceBasePath = pr.DocOperations.DocFolder
        TargetBasePath = pr.DocOperations.DocFolder
    End Sub

#End Region

#Region " Operation control"
#Region " Project Admin"

    ''' <summary>
    ''' Target project; every change is written to its database.
    ''' </summary>
    Friend pr As Project
    ''' <summary>
    ''' Prepared in PerformOperation and begun, committed or rolled back by the Perform methods and
    ''' XMLPaste.
    ''' </summary>
    Friend Trans As elvobex.manager.db.Transaction

#End Region

#Region " Options"

    ''' <summary>
    ''' Nothing means the tree root. The value is converted with CInt wherever it is passed to tree
    ''' calls.
    ''' </summary>
    Public TargetParentID As Object
    ''' <summary>
    ''' Nothing means the new node is attached under the parent without a reference sibling.
    ''' Otherwise InsertAbove decides on which side of this sibling it goes.
    ''' </summary>
    Public TargetSiblingID As Object
    ''' <summary>
    ''' When already filled, new nodes are created under every listed parent and the sibling is
    ''' ignored.
    ''' </summary>
    Public TargetParentIDs As List(Of Integer)
    Public AsFirstSibling As Boolean
    Public InsertAbove As Boolean
    Public SourceBasePath As String
    Public Cursor As elvobex.manager.db.Cursor

#Region " 2004-09-21 66.login.tasks"
    ''' <summary>
    ''' Passed to the transport as its move flag. When True, the undo caption is not renamed to a
    ''' copy, and a transported item's connected folder is deleted afterwards.
    ''' </summary>
    Public TransportMove As Boolean
#End Region
    ''' <summary>
    ''' Passed to node creation; Softlink operations force it to False.
    ''' </summary>
    Public CreateFertile As Boolean = True
    ''' <summary>
    ''' When neither element flag is set, PerformNewOperation sets this one. Each set flag requires
    ''' the matching edit right in the user access.
    ''' </summary>
    Public CreateListElem As Boolean
    Public CreateStructElem As Boolean
    'Default for the boolean is false, but there is an exemption:
    ' if no type flag is given an elementtype should be created anyway
    Public OverrideDiElemType As Boolean = True
    ''' <summary>
    ''' Skips the document transport, so documents stay at their original paths and
    ''' TransportOccurred remains False.
    ''' </summary>
    Public SuppressTransport As Boolean
    ''' <summary>
    ''' Items for the HyperlinkProvider built for Softlink and Hyperlink operations.
    ''' </summary>
    Public HyperlinkList As HyperlinkList
    ''' <summary>
    ''' Icon handed to the BlankNodeProvider when New is routed through PerformDbOperation.
    ''' </summary>
    Public SpecialIcon As ImageUnion
    Public EnableNfConnectedFolders As Boolean
#End Region

    ''' <summary>
    ''' Returns True when the chosen operation succeeds. step_ records the last stage reached, so
    ''' any exception carries it in its Data under PerformOperationInfo before HandleDBException
    ''' reports it. Every exception ends in False.
    ''' </summary>
    Public Function PerformOperation() As Boolean
        Dim step_ As String = "a"
        Dim MyResult As Boolean
        Try

            ' make sure that all changes to grid have been persisted
            If pr.HasOwnGui Then
                ' Pending grid edits are written first so that the operation works on the current
                ' database content.
                pr.OwnGuiManager.DoPersistData()
            End If

            step_ = "b"
            'insert language-strings for operation names
            If OpUndoName = "" Then OpUndoName = OpWaitName

            step_ = "c"
            ' Must run before the IsFirstLevel comparison and the root-level access check, which
            ' both compare against the root id.
            If TargetParentID Is Nothing Then TargetParentID = db.TreeModel.RootID

            step_ = "d"
            MyFirstLevel = TargetParentID = db.TreeModel.RootID

            step_ = "e"
            XMLPasteMode = TreeModel.ClipBoardPasteModeEnum.replace

            step_ = "f"
            'SourceProject defaults to the project of the current operation (!= SourceProject)
            If SourceProject Is Nothing Then SourceProject = pr

            step_ = "g"
            ' Internal operations get captions by type. Softlink and Hyperlink use ElemCount > 1,
            ' so with ElemCount 0 they read singular, whereas the other types read plural.
            If Internal Then

                step_ = "h"
                If OpType = OperationTypeEnum.Move Then
                    OpUndoName = Languages.GetString2("CmdTransferMove", False, ElemCount <> 1)
                ElseIf OpType = OperationTypeEnum.Link Then
                    OpWaitName = Languages.GetString2("ActTransferLink", True, ElemCount <> 1)
                    OpUndoName = Languages.GetString2("CmdTransferLink", False, ElemCount <> 1)
                ElseIf OpType = OperationTypeEnum.Duplicate Then
                    OpWaitName = Languages.GetString2("ActTransferDuplicate", True, ElemCount <> 1)
                    OpUndoName = Languages.GetString2("CmdTransferDuplicate", False, ElemCount <> 1)
                ElseIf OpType = OperationTypeEnum.[New] AndAlso OpUndoName = "" Then
                    ' With no sibling and a non-root parent, the node becomes a child of the
                    ' target, so the "new sub" caption is used. Otherwise the plain "new" caption
                    ' is used.
                    If TargetSiblingID Is Nothing And Not IsFirstLevel Then
                        OpUndoName = Languages.GetString("CmdNewSub")
                    Else
                        OpUndoName = Languages.GetString("CmdNew")
                    End If
                ElseIf OpType = OperationTypeEnum.Promote Then
                    OpWaitName = Languages.GetString2("ActPromote", True, ElemCount <> 1)
                    OpUndoName = Languages.GetString2("CmdPromote", False, ElemCount <> 1)
                ElseIf OpType = OperationTypeEnum.Demote Then
                    OpWaitName = Languages.GetString2("ActDemote", True, ElemCount <> 1)
                    OpUndoName = Languages.GetString2("CmdDemote", False, ElemCount <> 1)
                ElseIf OpType = OperationTypeEnum.Softlink Or OpType = OperationTypeEnum.Hyperlink Then
                    Dim ty As String = "Hyperlink"
                    If OpType = OperationTypeEnum.Softlink Then ty = "Softlink"
                    OpUndoName = Languages.GetString2("CmdPaste" & ty, True, ElemCount > 1)
                    OpWaitName = Languages.GetString2("ActPaste" & ty, True, ElemCount > 1)
                End If

                step_ = "i"
            Else
                step_ = "j"
                Dim pa As MainManager
                ' New, Demote and Promote have no external source, so the source lookup is skipped
                ' for them.
                If OpType <> OperationTypeEnum.[New] AndAlso OpType <> OperationTypeEnum.Demote AndAlso OpType <> OperationTypeEnum.Promote Then
                    'set SourceProject, SourceNodeIDs
                    step_ = "k"
                    If IsDragDrop Then
                        step_ = "l"
                        pa = AppMain.Hub.ActiveDragSource
                    Else
                        step_ = "m"
                        pa = AppMain.Hub.GetClipboardOwner
                    End If

                    ' Only a source manager of another project switches SourceProject and reads
                    ' the node ids from Data. Data from the same project or from no known manager
                    ' keeps SourceProject as pr, which later leads to PerformExternalOperation.
                    If pa IsNot Nothing AndAlso pa.Project IsNot pr Then
                        step_ = "n"
                        'reconstruct source node ids if necessary
                        SourceNodeIDs = CType(Data.GetData(pa.Clipboard.InternalNodesFormat), IList)
                        SourceProject = pa.Project
                    End If
                    step_ = "o"
                End If

                SourceBasePath = SourceProject.DocOperations.DocFolder
                TargetBasePath = pr.DocOperations.DocFolder


                step_ = "p"
                ' A caller-supplied undo name is kept; otherwise the generic "transfer in"
                ' captions are used.
                If OpType <> OperationTypeEnum.[New] AndAlso OpUndoName = "" Then
                    step_ = "q"
                    OpWaitName = Languages.GetString2("ActTransferIn", True, ElemCount <> 1)
                    OpUndoName = Languages.GetString2("CmdTransferIn", False, ElemCount <> 1)
                End If

            End If

            Dim UIActionInfo As New UIActionInfo(OpUndoName, Origin)
            'this transaction will not be commited by any transport or conflict-handling processes
            step_ = "r"
            ' The transaction is only prepared here; each Perform method calls Begin itself.
            Trans = db.PrepareTransaction(UIActionInfo)

            'PerformDBOperation / PerformExternalOperation /PerformNewOperation

            step_ = "s"
            progressUi.SetTitle(OpWaitName & "...")

            step_ = "t"
            ' Softlink and Hyperlink operations turn into node creation from HyperlinkList.
            ' Softlinks are created as non-fertile nodes.
            If Me.OpType = OperationTypeEnum.Softlink OrElse Me.OpType = OperationTypeEnum.Hyperlink Then
                If Me.OpType = OperationTypeEnum.Softlink Then Me.CreateFertile = False
                step_ = "u"
                OpNewNodeDelegate = New HyperlinkProvider(Me.OpType = OperationTypeEnum.Softlink, HyperlinkList)
            End If

            'we need to check this at this high level, well, there are "not original" ways.
            If TargetParentID = db.TreeModel.RootID AndAlso pr.UserAccess.SuppressCreateFirstLevelNodes Then
                Return False
            End If

            ' A provider has priority. Next, internal or other-project data goes through the
            ' database copy. The remaining case, non-node data from the same project, goes through
            ' the external import.
            If OpNewNodeDelegate IsNot Nothing Then
                step_ = "v"
                MyResult = PerformNewOperation()
            ElseIf Internal OrElse SourceProject IsNot pr Then
                step_ = "w"
                MyResult = PerformDbOperation()
            Else
                step_ = "x"
                MyResult = PerformExternalOperation()
            End If
            step_ = "y"
            ' After a successful clipboard move, the cut flag is cleared so that the clipboard no
            ' longer marks the data as cut.
            If MyResult And OpType = OperationTypeEnum.Move And Not IsDragDrop Then
                step_ = "z"
                [lib].COMDataTransfer.SetCutFlagOnClipboard(False)
            End If
            Return MyResult
        Catch ex As Exception
            ex.Data.Add("PerformOperationInfo", step_)
            StructureOperations.HandleDBException(ex, pr)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' New is redirected to PerformNewOperation with a blank node provider. Other types begin the
    ''' transaction and run one tree call. Cross-project moves then delete the source branches
    ''' before committing. The result is True only when the commit produced new node ids, except for
    ''' Promote and Demote.
    ''' </summary>
    Protected Function PerformDbOperation() As Boolean
        Dim SourceDB As DbMain
        Dim MyResult As Boolean
        If OpType = OperationTypeEnum.[New] Then
            OpNewNodeDelegate = New BlankNodeProvider(False, True, SpecialIcon)
            Return PerformNewOperation()
        End If
        ' SourceDB stays Nothing when source and target are the same project, and is passed as
        ' such to DuplicateBranches.
        If SourceProject IsNot pr Then
            SourceDB = SourceProject.Db
        End If
        Try
            Trans.Begin()
            Select Case OpType
                Case OperationTypeEnum.[Move]
                    ' Internal moves rearrange the nodes in place. Cross-project moves recreate
                    ' the branches here through a FileStorageManager built with True, and the
                    ' originals are deleted after the select.
                    If Internal Then
                        MyResult = db.TreeModel.MoveNodes(Trans, SourceNodeIDs, CInt(TargetParentID), InsertAbove, TargetSiblingID, 0)
                    Else
                        Dim sm As New AutoArchiv.FileStorageManager(pr, SourceProject.DocOperations.DocFolder, TargetBasePath, True)
                        MyResult = db.TreeModel.DuplicateBranches(Trans, SourceNodeIDs, CInt(TargetParentID), sm, TargetSiblingID, _
                                                                  TreeModel.DuplicateModeEnum.recreate, SourceDB, InsertAbove)
                        ' If committing the document transport fails, the tree changes of this
                        ' transaction are rolled back and the move stops before any source
                        ' deletion.
                        If Not sm.CommitTransport(False) Then
                            Trans.Rollback()
                            MyResult = False
                            Exit Select
                        End If
                    End If

                Case OperationTypeEnum.Duplicate
                    ' Same copy as the cross-project move, but the FileStorageManager is built
                    ' with False and no source branches are deleted afterwards.
                    Dim sm As New AutoArchiv.FileStorageManager(pr, SourceProject.DocOperations.DocFolder, TargetBasePath, False)
                    MyResult = db.TreeModel.DuplicateBranches(Trans, SourceNodeIDs, CInt(TargetParentID), sm, TargetSiblingID, _
                                                                  TreeModel.DuplicateModeEnum.recreate, SourceDB, InsertAbove)
                    If Not sm.CommitTransport(False) Then
                        Trans.Rollback()
                        MyResult = False
                        Exit Select
                    End If

                Case OperationTypeEnum.Link
                    ' Links pass neither a storage manager nor a source database, so no documents
                    ' are transported.
                    MyResult = db.TreeModel.DuplicateBranches(Trans, SourceNodeIDs, CInt(TargetParentID), Nothing, TargetSiblingID, _
                                                              TreeModel.DuplicateModeEnum.link, Nothing, InsertAbove)
                Case OperationTypeEnum.Promote
                    ' Promote and Demote share one call, with True selecting demotion. The result
                    ' is set to True after the call returns.
                    db.TreeModel.Promote(Trans, SourceNodeIDs, False)
                    MyResult = True
                Case OperationTypeEnum.Demote
                    db.TreeModel.Promote(Trans, SourceNodeIDs, True)
                    MyResult = True

                Case Else
                    Throw New [lib].ex.ProgrammingError("StructureOperation.PerformDbOperation: OperationType """ & OpType & """ not supported.")
            End Select

        Catch ex As Exception
            StructureOperations.HandleDBException(ex, pr)
            MyResult = False
        End Try
        'cut-flag
        If MyResult AndAlso OpType = OperationTypeEnum.Move AndAlso (Not Internal) Then
            ' Source branches are deleted only after the copy into this project succeeded. Their
            ' deletion runs in the source project with this project's progress UI.
            If Not SourceProject.StructureOperations.DeleteBranches(SourceNodeIDs, True, True, Nothing, Nothing, False, Nothing, pr.ProgressUI) Then
                'the transaction is terminated.
                'some duplicates were created
                Trans.Rollback()
                MyResult = False
            End If
        End If

        ' Copy-type operations need at least one new node after the commit to count as successful;
        ' Promote and Demote create none and keep True.
        If MyResult Then
            Trans.Commit()
            MyNewNodeIDs = Trans.NewNodesList
            If Not OpType = OperationTypeEnum.Demote And Not OpType = OperationTypeEnum.Promote Then
                MyResult = MyNewNodeIDs.Count > 0
            End If
        End If

        'cut-flag
        If MyResult AndAlso OpType = OperationTypeEnum.Move Then
            'assert DbOperation <=> Internal or AppMain.Project = SourceProject
            If Not Internal Then 'Else its Drag&Drop clip data are deleted in the OnDrop() handler
                ' Reports the Move effect through the data object so the data source learns the
                ' outcome.
                SignalResult(Data, MyResult)
            End If
            ' For clipboard moves, an internal move resets this project's cut marking. A
            ' cross-project move notifies the source project and clears the cut flag on the
            ' clipboard.
            If Not Me.IsDragDrop Then
                If Internal Then
                    pr.StructureOperations.ResetCut()
                Else
                    SourceProject.StructureOperations.OnInterInstanceMoveComplete()
                    [lib].COMDataTransfer.SetCutFlagOnClipboard(False)
                End If
            End If
        End If

        Return MyResult
    End Function

    ''' <summary>
    ''' Imports non-node data from the same project as new reference nodes. A file drop supplies its
    ''' file list directly. Any other format is delivered into a fresh temporary folder by emulating
    ''' a drop there, and the entries created become the file list. Without a GUI, without the
    ''' AddReference right, or when no files result, the function returns False.
    ''' </summary>
    Protected Function PerformExternalOperation() As Boolean
        If Not pr.HasOwnGui Then Exit Function
        Dim ma As MainManager = pr.OwnGuiManager
        Dim f1 As String

        Try

            ' Node formats must take the database path; reaching this method with them is treated
            ' as a programming error.
            If Data.GetDataPresent("Elvobex Nodes") Then
                Throw New [lib].ex.ProgrammingError("StructureOperation.PerformExternalOperation: Node Format no longer supported with PerformExternalOperation")
            End If

            If Not ma.UserAccess.AddReference Then
                Return False
            End If

            Dim FileNames As ICollection
            If Data.GetDataPresent(DataFormats.FileDrop) Then
                OpUndoName = Languages.GetString2("CmdRefFileSystem", False, False)
                FileNames = CType(Data.GetData(DataFormats.FileDrop), ICollection)
                OpNewNodeDelegate = New FileNameProvider(FileNames)
            Else
                ' A folder named by a new braced GUID under the system temp path keeps each import
                ' separate. The Finally block deletes it with all its contents whatever the
                ' outcome.
                f1 = Util.ConcatPaths(System.IO.Path.GetTempPath, Guid.NewGuid.ToString("B"))
                Util.CreateFolder(f1)
                Dim AllowedDropEffect As DragDropEffects = DragDropEffects.Move
                ' Move is offered as the preferred effect to the data source. AllowedDropEffect is
                ' checked afterwards, and None ends the operation with False.
                Data.SetData("Preferred DropEffect", AllowedDropEffect)
                COMInterop.EmulateDataDrop(f1, CType(Data, System.Runtime.InteropServices.ComTypes.IDataObject), AllowedDropEffect)
                If AllowedDropEffect = DragDropEffects.None Then Return False
                ' Only the top-level files and folders of the temporary folder become nodes, one
                ' per entry.
                FileNames = System.IO.Directory.GetFileSystemEntries(f1)
                If FileNames Is Nothing Then Return False
                If FileNames.Count = 0 Then Return False
                OpNewNodeDelegate = New FileNameProvider(FileNames)
                OpUndoName = Languages.GetString2("CmdRefFileSystem", False, False)
            End If
            If FileNames Is Nothing OrElse FileNames.Count = 0 Then Exit Function
            ' The real entry count replaces the caller's value, so later captions and ElemCount
            ' reflect the import.
            ElemCount = FileNames.Count

            PerformExternalOperation = PerformNewOperation()

            ' The result is reported through the data object. A clipboard move additionally
            ' signals move completion and clears the cut flag.
            SignalResult(Data, PerformExternalOperation)
            If OpType = OperationTypeEnum.Move And Not IsDragDrop Then
                ClipboardClass.SignalMoveComplete(Data, PerformExternalOperation)
                [lib].COMDataTransfer.SetCutFlagOnClipboard(False)
            End If

        Finally
            If Not String.IsNullOrEmpty(f1) AndAlso IO.Directory.Exists(f1) Then
                IO.Directory.Delete(f1, True)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Maps the outcome to a drop effect: failure gives None, Duplicate gives Copy, Move gives
    ''' Move, and Link, or New when not internal, gives Link. Other cases keep the default None. The
    ''' effect is written to the data object and kept in PerformedDropEffect. Without a GUI nothing
    ''' is recorded.
    ''' </summary>
    Protected Sub SignalResult(ByVal data As IDataObject, ByVal success As Boolean)
        If Not pr.HasOwnGui Then Exit Sub

        Dim pde As DragDropEffects
        If Not success Then
            pde = DragDropEffects.None
        ElseIf OpType = OperationTypeEnum.Duplicate Then
            pde = DragDropEffects.Copy
        ElseIf OpType = OperationTypeEnum.[Move] Then
            pde = DragDropEffects.[Move]
        ElseIf OpType = OperationTypeEnum.Link Or Not Internal And OpType = OperationTypeEnum.[New] Then
            pde = DragDropEffects.Link
        End If
        ClipboardClass.SetPerformedEffect(data, pde)
        MyPerformedDropEffect = pde

    End Sub

    ''' <summary>
    ''' Creates nodes from OpNewNodeDelegate inside one transaction, showing progress when more than
    ''' one item is expected. After an exception, work with transported documents is committed,
    ''' while work without transport is rolled back and returns False. Afterwards it refreshes the
    ''' histories and shows counts of failed items. It returns True when at least one top-level node
    ''' was created.
    ''' </summary>
    Protected Function PerformNewOperation() As Boolean

        Dim TransportErrCount As Integer
        Dim RtfErrCount As Integer
        Dim RollBack As Boolean
        Dim docs As ICollection = New Collection()
        docCounter = 0

        ' With neither element flag set, a list element is created, and the edit-right checks
        ' below then apply to that choice.
        If Me.CreateListElem = False And Me.CreateStructElem = False Then CreateListElem = True

        If CreateListElem = True And pr.UserAccess.EditList = False Then Return False
        If CreateStructElem = True And pr.UserAccess.EditStructure = False Then Return False

        'TargetParentIDs could already be initialized by HypLinkActivate
        If TargetParentIDs Is Nothing Then TargetParentIDs = New List(Of Integer)(New Integer() {CInt(TargetParentID)}) _
        Else TargetSiblingID = Nothing

        Dim ui As elvobex.lib.IProgressUI = progressUi
        ' The recursive count sizes the progress bar for nested items. For example, 2 memory items
        ' with 3 children each give 2 + 3 + 3 = 8, so the progress UI is shown.
        Dim count As Integer = OpNewNodeDelegate.GetCount(True)
        showProgressUi = count > 1
        If showProgressUi Then
            ui.BeginUI(True)
            ui.SetMaxProgress(count, True)
        End If
        Trans.Begin()


        Try
            ' Memory lists advance the progress bar for every node at any depth, matching their
            ' recursive count. Other providers advance it only at level 1.
            If TypeOf OpNewNodeDelegate Is StructureOperation.MemoryListProvider Then
                InternalPerformNew(TargetParentIDs, OpNewNodeDelegate, RtfErrCount, TransportErrCount, 0, 0, 1, Nothing, True)
            Else
                InternalPerformNew(TargetParentIDs, OpNewNodeDelegate, RtfErrCount, TransportErrCount, 0, 0, 1, Nothing, False)
            End If

            AdaptUndoInfoByTransportResult()
            Trans.Commit()
            If showProgressUi Then ui.EndUI()
        Catch ex As Exception
            Dim ex2 As Exception = db.ConvertException("StructureOperation.PerformNewOperation", ex, Nothing)

            ' Once documents have been transported, the partial result is committed with the
            ' adjusted undo caption. Only without any transport are the changes discarded and the
            ' new ids cleared.
            If Trans.Running Then
                If TransportOccurred Then
                    AdaptUndoInfoByTransportResult()
                    Trans.Commit()
                Else
                    RollBack = True
                    Trans.Rollback()
                    NewNodeIDs.Clear()
                    If showProgressUi Then ui.EndUI()
                End If
            End If

            ' A user cancel is not reported as an error. Committed partial work continues below
            ' and returns True if any top-level node exists.
            If TypeOf ex IsNot [lib].ex.CancelException Then StructureOperations.HandleDBException(ex2, pr)
            If showProgressUi Then ui.EndUI()
            If RollBack Then
                PerformNewOperation = False
                Exit Function
            End If
        End Try

        ' And binds tighter than Or here, so the internal history is refreshed even without a GUI,
        ' while the external history requires one.
        If (pr.HasOwnGui AndAlso refreshExternalHistory) Or refreshInternalHistory Then _
            pr.DocOperations.DocListManager.RefreshHistoryVisuals(refreshExternalHistory, refreshInternalHistory)

        Me.ElemCount = NewNodeIDs.Count


        If RtfErrCount > 0 Then
            ' The count is shown once for all items that raised DocFolderException, and the
            ' transport failures are shown once in the same way.
            pr.Gui.MsgBox2(Languages.GetString2("ErrBeyondDocFolder1", True, RtfErrCount > 1, RtfErrCount), MsgBoxStyle.Exclamation, Me.OpUndoName)
        End If
        If TransportErrCount > 0 Then
            pr.Gui.MsgBox2(Languages.GetString2("ErrTransport", True, TransportErrCount > 1, TransportErrCount), MsgBoxStyle.Exclamation, Nothing)
        End If
        If Me.docCounter > 0 Then
            pr.DocOperations.DocListManager.AttachUiManager.FireUpdateRecentDocs()
        End If

        Return NewNodeIDs.Count > 0

    End Function

    ''' <summary>
    ''' When documents were copied rather than moved into the document folder, the undo entry is
    ''' renamed to the "new copy" caption, singular or plural by the number of new nodes.
    ''' </summary>
    Protected Sub AdaptUndoInfoByTransportResult()
        If TransportOccurred AndAlso Not TransportMove Then

            Dim uaInfo As UIActionInfo = TryCast(Trans.UIActionInfo, UIActionInfo)
            If uaInfo IsNot Nothing Then
                uaInfo.Name = Languages.GetString2("CmdNewCopy", False, NewNodeIDs.Count > 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works through the provider until GetNext returns False. Each item is filled into a
    ''' DocInfoManager, its document is transported, nodes are created under parentIDs and the info
    ''' is saved into them. A child provider then recurses at level + 1 with the created ids as
    ''' parents. The counts of list and structure nodes made at this level are returned by reference
    ''' so the caller can store them on the parent rows. The function returns True once any node has
    ''' been created at this level.
    ''' </summary>
    Protected Function InternalPerformNew(ByVal parentIDs As List(Of Integer), ByVal provider As INewNodeInfoProvider, ByRef errcount As Integer _
                                          , ByRef terrcount As Integer, ByRef levelStructNodes As Integer, ByRef levelListNodes As Integer _
                                          , ByVal level As Integer, Optional ByRef transportedDis As DocInfoList = Nothing, Optional ByVal useDeepProgress As Boolean = False) As Boolean

        'A level is all DI's copied through one delegate
        Dim progressUi As elvobex.lib.IProgressUI = Me.progressUi

        ' The reference outputs are reset on entry, so each call reports only its own level.
        transportedDis = New DocInfoList
        levelListNodes = 0
        levelStructNodes = 0
        Dim di As DocInfoManager
        Dim mem_di As DocInfoManager
        Dim TransportCancel As Boolean
        Dim childDis As DocInfoList
        Dim childStructNodes, childListNodes As Integer
        Do
            ' A document folder or transport failure marks only the current item; it is skipped
            ' and the loop goes on with the next one.
            Dim NodeOK As Boolean = True
            TransportCancel = False
            Try
                If Not provider.GetNext() Then Exit Do
                di = New DocInfoManager(pr)
                provider.ProvideDocInfo(di)

                di = di.GetResolvedDiForFsShortcut

                'needed for possible memory provider of the child historie inside
                'InternalPerformNew() and for external historie
                mem_di = CType(di.CreateClone(True), DocInfoManager)

                'Accept acasional deviation of input type
                If OverrideDiElemType Then 'CreateElemTypeExplicit
                    di.SetListStructElem(Me.CreateListElem, Me.CreateStructElem)
                End If

                ' The item is added before the transport, so it stays in the list even when its
                ' transport fails.
                transportedDis.Add(di)

                If showProgressUi Then
                    If useDeepProgress Then
                        progressUi.UpdateProgress(1)
                    Else
                        If level = 1 Then
                            progressUi.UpdateProgress(1)
                        End If
                    End If
                End If
                If progressUi IsNot Nothing AndAlso progressUi.IsShowing Then
                    progressUi.SetInfo(di.DisplayName)
                    ' The CancelException is not caught in this loop; it ends all levels and is
                    ' handled in PerformNewOperation.
                    If progressUi.QueryCancel Then
                        Throw New [lib].ex.CancelException
                    End If
                End If
                ' These locals hide the fields of the same name. The fields are only ever set to
                ' True from them, so a later item cannot clear a refresh requested by an earlier
                ' one.
                Dim refreshInternalHistory, refreshExternalHistory As Boolean
                If Not SuppressTransport AndAlso pr.DocOperations.AutoArchiv.Transport(di, TargetBasePath _
                            , TransportMove, level = 1, refreshInternalHistory, refreshExternalHistory, TransportCancel) Then
                    myTransportOccurred = True
                    If refreshInternalHistory Then Me.refreshInternalHistory = True
                    If refreshExternalHistory Then Me.refreshExternalHistory = True
                End If

            Catch ex As DocFolderException
                NodeOK = False
                errcount = errcount + 1
            Catch ex As TransportFailureException
                NodeOK = False
                terrcount = terrcount + 1
                ' The path-too-long message appears for the first transport failure only.
                If terrcount = 1 AndAlso TypeOf ex.InnerException Is PathTooLongException Then
                    pr.Gui.MsgBox2(Languages.GetString("ErrTargetPathTooLong"), MsgBoxStyle.Exclamation, Nothing)
                End If
            End Try

            If Not TransportCancel And NodeOK Then

                Dim s As GuidString
                Dim ids As IList
                Dim do_ As StructureRecord

                'top level
                If TargetSiblingID Is Nothing OrElse level > 1 Then

                    'Handled without siblings !(di.Sibling)
                    Trans.NewNodesList.Clear()
                    s = ZeroGuid
                    db.TreeModel.CreateMultilink(Trans, parentIDs, CreateFertile, di.ListElem, di.StructElem, s, level = 1)
                    ids = Trans.NewNodesList.Clone
                    If level = 1 Then
                        MyNewNodeIDs.AddRange(Trans.NewNodesList.Clone)
                    End If
                    do_ = db.TreeModel.FetchItem(s, DataFeaturesEnum.none, CursorType.keyset)
                Else
                    ' Only at level 1 with a sibling: one node is attached next to TargetSiblingID
                    ' under the first parent, with InsertAbove choosing the side.
                    s = Nothing
                    Dim newID As Integer = db.TreeModel.AttachBlankNode(Trans, parentIDs(0), InsertAbove, TargetSiblingID, CreateFertile _
                                     , di.ListElem, di.StructElem, s, Nothing, False, level = 1)
                    ids = New NodeIDList
                    ids.Add(newID)
                    do_ = db.TreeModel.FetchItem(s, DataFeaturesEnum.none, CursorType.keyset)
                    MyNewNodeIDs.AddRange(Trans.NewNodesList.Clone)
                End If
                ' Each record is locked, filled, updated and has its cursor closed before the next
                ' step opens another record.
                do_.TryLock(ReadWriteEnum.Write, False)
                di.SaveToDB(do_)
                If di.ListElem Then levelListNodes += 1
                If di.StructElem Then levelStructNodes += 1
                do_.Update(False, False)
                CType(do_, Record).Cursor.Close()
                InternalPerformNew = True

                If NodeOK Then
                    ' Children are created under every node of this item. On success each of those
                    ' nodes stores the child counts; for example, 2 list children and 1 structure
                    ' child give ListChildren 2 and StructChildren 1.
                    If TypeOf provider Is StructureOperation.IChildDelegateProvider Then
                        Dim d2 As INewNodeInfoProvider = CType(provider, IChildDelegateProvider).GetChildProvider()
                        If d2 IsNot Nothing AndAlso InternalPerformNew(CType(ids, List(Of Integer)), d2, errcount, terrcount _
                                                , childStructNodes, childListNodes, level + 1, childDis, useDeepProgress) Then
                            di.Children = childDis
                            For Each nid As Integer In ids
                                Dim der As StructureRecord = db.TreeModel.FetchNode(nid, DataFeaturesEnum.none, CursorType.keyset)
                                der.TryLock(ReadWriteEnum.Write, False)
                                der.ListChildren = childListNodes
                                der.StructChildren = childStructNodes
                                der.Update(False, False)
                                CType(der, Record).Cursor.Close()
                            Next
                        End If
                    End If

                    '10.2004, die Aufnahme ins Recent-Histroy von Dateien, die z.B. von Outlook stammen, verursacht unvermeidbare Absturzquellen
                    If di.ProviderID <> ProviderEnum.none AndAlso di.ProviderID <> ProviderEnum.internet Then
                        ' Items without a provider or from the internet are kept out of the
                        ' document history. All others are recorded and counted in docCounter.
                        Me.pr.DocOperations.AutoArchiv.TransportChangeHistoryInternal(mem_di, di)
                        Me.docCounter += 1
                    End If

                    'Delete the temporary file if it is stored inside the account storage
                    If myTransportOccurred AndAlso di.ConnectedFolder <> "" AndAlso TransportMove Then
                        ' The test combines the operation-wide transport flag with this item's
                        ' connected folder and the move flag.
                        elvobex.lib.Util.UndoableDeleteFile(di.ConnectedFolder, True, True)
                    End If

                End If
            End If

        Loop

    End Function

#End Region
#End Region

    ''' <summary>
    ''' Pastes SourceXML under the target parent in a mode chosen from OpType. Outside insert mode,
    ''' the transaction's conflict list is shown: Yes keeps the paste, No rolls back and pastes
    ''' again in replace mode, and Cancel rolls back and returns False. On success it commits and
    ''' takes the new ids.
    ''' </summary>
    Protected Function XMLPaste() As Boolean

        If OpType = OperationTypeEnum.Duplicate Or OpType = OperationTypeEnum.[Move] Then
            XMLPasteMode = TreeModel.ClipBoardPasteModeEnum.insert
        ElseIf OpType = OperationTypeEnum.Link Then
            XMLPasteMode = TreeModel.ClipBoardPasteModeEnum.link
        End If

        Dim l As Boolean = db.TreeModel.PasteXML(Trans, SourceXML, CInt(TargetParentID), TargetSiblingID, XMLPasteMode)
        If Not l Then
            Exit Function
        End If
        'avoid MsgBoxing if we delete the conflict-list
        Dim iwp As String
        ' Insert mode never asks; other modes collect one conflict per line for the dialog.
        If XMLPasteMode <> TreeModel.ClipBoardPasteModeEnum.insert Then
            For Each s As String In Trans.ConflictList
                iwp += s & vbNewLine
            Next
        End If

        If XMLPasteMode <> TreeModel.ClipBoardPasteModeEnum.insert AndAlso iwp <> "" Then
            Dim res As MsgBoxResult

            res = MsgBox(Languages.GetString("EditExtPasteConflictDlg1") & vbNewLine & vbNewLine _
                         & iwp & vbNewLine & Languages.GetString("EditExtPasteConflictDlg2"), _
                         MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Languages.GetString("EditExtPasteConflictTitle"))
            If res = MsgBoxResult.No Then
                Trans.Rollback()
                'Retry
                If res = MsgBoxResult.No Then
                    l = db.TreeModel.PasteXML(Trans, SourceXML, CInt(TargetParentID), TargetSiblingID, TreeModel.ClipBoardPasteModeEnum.replace)
                End If
                If Not l Then
                    Exit Function
                End If
            ElseIf res = MsgBoxResult.Cancel Then
                Trans.Rollback()
                Exit Function
            End If
        End If
        Trans.Commit()
        MyNewNodeIDs = Trans.NewNodesList
        XMLPaste = l
    End Function

#Region " Implementations and abstract"

#Region " Delegating"

    'A new node info provider must implement the GetNext method to
    'prepare the arguments of the ProvideDocInfo method.
    Public Interface INewNodeInfoProvider
        ''' <summary>
        ''' ByRef lets a provider hand back a different instance, as MemoryListProvider does with a
        ''' clone.
        ''' </summary>
        Sub ProvideDocInfo(ByRef di As DocInfoManager)
        ''' <summary>
        ''' Advances to the next item; False ends the loop in InternalPerformNew. It is called
        ''' before each ProvideDocInfo.
        ''' </summary>
        Function GetNext() As Boolean
        ''' <summary>
        ''' With recursive True the count may include nested items; PerformNewOperation uses it to
        ''' size the progress bar.
        ''' </summary>
        Function GetCount(Optional ByVal recursive As Boolean = False) As Integer
    End Interface

    ''' <summary>
    ''' InternalPerformNew asks for a child provider after each created node; Nothing means the node
    ''' gets no children.
    ''' </summary>
    Public Interface IChildDelegateProvider
        Function GetChildProvider() As INewNodeInfoProvider
    End Interface

    ''' <summary>
    ''' Yields exactly one item per instance: a Static local in an instance method is kept per
    ''' instance, so the second GetNext call returns False.
    ''' </summary>
    Public MustInherit Class SingleNodeInfoProvider
        Implements INewNodeInfoProvider

        Public Overridable Sub ProvideDocInfo(ByRef di As DocInfoManager) Implements INewNodeInfoProvider.ProvideDocInfo

        End Sub

        Public Function GetCount(Optional ByVal recursive As Boolean = False) As Integer Implements INewNodeInfoProvider.GetCount
            GetCount = 1
        End Function

        Public Function GetNext() As Boolean Implements INewNodeInfoProvider.GetNext
            Static done As Boolean
            If done Then Return False
            done = True
            GetNext = True
        End Function
    End Class

    ''' <summary>
    ''' Walks an ICollection. info holds the current element for FillDocInfo in the subclasses. The
    ''' count is fixed when SetList runs, and the parameterless constructor leaves the list unset
    ''' until SetList is called.
    ''' </summary>
    Public MustInherit Class NodeListInfoProvider
        Implements INewNodeInfoProvider

        Private infos As IEnumerator
        Private myCount As Integer

        Public Sub SetList(ByVal list As ICollection)
            myCount = list.Count
            infos = list.GetEnumerator
        End Sub

        Public Sub New(ByVal list As ICollection)
            SetList(list)
        End Sub

        Public Sub New()

        End Sub

        Public Sub ProvideDocInfo(ByRef di As DocInfoManager) Implements INewNodeInfoProvider.ProvideDocInfo
            If info Is Nothing Then Throw New [lib].ex.ProgrammingError("Enumerator not initialized!")
            FillDocInfo(di)
        End Sub

        Public Function GetNext() As Boolean Implements INewNodeInfoProvider.GetNext
            ' Any failure while moving the enumerator, for example a changed collection, ends the
            ' enumeration instead of throwing.
            Try
                If Not Me.infos.MoveNext() Then GetNext = False : Exit Function
                info = Me.infos.Current
                GetNext = True
            Catch
                GetNext = False
            End Try
        End Function

        Public Function GetCount(Optional ByVal recursive As Boolean = False) As Integer Implements INewNodeInfoProvider.GetCount

            Return myCount

        End Function

        Protected MustOverride Sub FillDocInfo(ByRef di As DocInfoManager)

        Protected info As Object

    End Class

    ''' <summary>
    ''' Turns Outlook item descriptions into document infos addressed by store and entry id.
    ''' </summary>
    Public Class OutlookNodeProvider
        Inherits NodeListInfoProvider

        Protected Overrides Sub FillDocInfo(ByRef di As DocInfoManager)
            Dim oi As apps.AppOutlook.OutlookInfo = CType(info, apps.AppOutlook.OutlookInfo)
            di.SpecialDisplayName = oi.Title
            ' The path is StoreID:EntryID, with a braced GUID appended as a third part when the
            ' item has one.
            If oi.Guid Is Nothing Then
                di.DocPath = oi.StoreID & ":" & oi.EntryID

            Else
                di.DocPath = oi.StoreID & ":" & oi.EntryID & ":" & oi.Guid.ToString("B")
            End If
            di.GUID = oi.Guid
            di.ProviderID = ProviderEnum.Outlook
            di.DocType = oi.DocType

        End Sub

        Public Sub New(ByVal list As IEnumerable)
            MyBase.New(CType(list, ICollection))
        End Sub
    End Class

    ''' <summary>
    ''' Each element is a file path string; the path is normalized, the add date is taken from the
    ''' last write time and the type is detected from the file.
    ''' </summary>
    Public Class FileNameProvider
        Inherits NodeListInfoProvider

        Protected Overrides Sub FillDocInfo(ByRef di As DocInfoManager)
            Dim fi As New FileInfo(CStr(info))

            di.DocPath = elvobex.lib.Util.NormalizePath(fi.FullName)
            di.AddDate = fi.LastWriteTime
            di.DetectFileType()
        End Sub

        Public Sub New(ByVal list As IEnumerable)
            MyBase.New(CType(list, ICollection))
        End Sub

    End Class

    ''' <summary>
    ''' Supplies one placeholder node without a document. The localized default name is used only
    ''' when the node is shown in the tree, and a list-only node gets today's date.
    ''' </summary>
    Public Class BlankNodeProvider
        Inherits SingleNodeInfoProvider

        Protected ShowInList, ShowInTree As Boolean
        Protected SpecialIcon As ImageUnion

        Public Sub New(Optional ByVal showInList As Boolean = False, Optional ByVal showInTree As Boolean = True, Optional ByVal specialIcon As ImageUnion = Nothing)
            Me.ShowInList = showInList : Me.ShowInTree = showInTree : Me.SpecialIcon = specialIcon
        End Sub

        Public Overrides Sub ProvideDocInfo(ByRef di As DocInfoManager)
            If Me.ShowInTree Then
                di.SpecialDisplayName = Languages.GetString(399)
            Else
                di.SpecialDisplayName = ""
            End If
            di.ProviderID = ProviderEnum.none
            di.DocType = DocTypeEnum.DocNone
            di.SpecialIcon = Me.SpecialIcon
            If Me.ShowInList And Not Me.ShowInTree Then
                di.AddDate = Today
            End If
            di.TargetType = TargetTypeEnum.none
        End Sub

    End Class

    ''' <summary>
    ''' Replays an in-memory list of DocInfoManager items, including their children through
    ''' GetChildProvider, and hands out a clone of each item.
    ''' </summary>
    Public Class MemoryListProvider
        Implements INewNodeInfoProvider, IChildDelegateProvider

        Protected AbsolutePaths As Boolean
        Protected EnableFileConnection As Boolean

        ''' <summary>
        ''' files must also be an IList, because it is cast for the List property and the counts.
        ''' </summary>
        Public Sub New(ByVal files As ICollection, ByVal containsDates As Boolean)
            MyList = CType(files, IList)
            Me.Files = files.GetEnumerator
            myContainsDates = containsDates
        End Sub

        Public Function GetNext() As Boolean Implements INewNodeInfoProvider.GetNext
            GetNext = Files.MoveNext
            If GetNext Then
                CurrentDI = CType(Files.Current, DocInfoManager)
            Else
                CurrentDI = Nothing
            End If
        End Function

        Protected Files As IEnumerator
        Protected MyList As IList

        Public ReadOnly Property List() As IList
            Get
                Return MyList
            End Get
        End Property

        Public Sub ProvideDocInfo(ByRef di As DocInfoManager) Implements INewNodeInfoProvider.ProvideDocInfo
            di = CType(CurrentDI.CreateClone(False), DocInfoManager)
            ' Without stored dates, file items take the add date from the file's last write time
            ' when the file exists. Any error leaves the date unchanged.
            If Not myContainsDates AndAlso di.ProviderID = ProviderEnum.file Then
                Try
                    Dim fi As New FileInfo(di.DocPath)
                    If fi.Exists Then di.AddDate = fi.LastWriteTime
                Catch
                End Try
            End If
        End Sub

        Protected CurrentDI As DocInfoManager

        Public Function GetChildProvider() As INewNodeInfoProvider Implements IChildDelegateProvider.GetChildProvider

            ' Quickview items never yield child nodes; otherwise the children are replayed with
            ' the same date setting, and Nothing is returned when there are none.
            If CurrentDI.Children IsNot Nothing AndAlso CurrentDI.Children.Count > 0 _
                                AndAlso CurrentDI.DocType <> DocTypeEnum.quickview Then
                Return New MemoryListProvider(CurrentDI.Children, myContainsDates)
            End If
        End Function

        ''' <summary>
        ''' The recursive count applies only when the list is a DocInfoList; otherwise the flat
        ''' count is returned.
        ''' </summary>
        Public Function GetCount(Optional ByVal recursive As Boolean = False) As Integer Implements INewNodeInfoProvider.GetCount
            If Not recursive Then Return MyList.Count
            Dim dil As DocInfoList = TryCast(MyList, DocInfoList)
            If dil IsNot Nothing Then Return GetCountRecursive(dil)
            Return MyList.Count
        End Function

        ''' <summary>
        ''' Adds the count of each level to the counts of its children's lists. Any exception while
        ''' walking leaves the result at 0.
        ''' </summary>
        Private Function GetCountRecursive(ByVal dil As DocInfoList) As Integer
            Dim c As Integer = dil.Count
            Try
                For Each current As DocInfoManager In dil
                    If current.Children Is Nothing Then Continue For
                    c += GetCountRecursive(current.Children)
                Next
                GetCountRecursive = c
            Catch ex As Exception
            End Try
        End Function

        Protected myContainsDates As Boolean
    End Class

    ''' <summary>
    ''' Turns HyperlinkList entries into link nodes: internal ones become softlink targets, external
    ''' ones hyperlink targets. Only external links with a title get that title as display name.
    ''' </summary>
    Public Class HyperlinkProvider
        Inherits NodeListInfoProvider

        Protected IsInternal As Boolean
        Protected hi As HyperlinkInfo

        Protected Overrides Sub FillDocInfo(ByRef di As DocInfoManager)
            Dim ihi As HyperlinkInfo = CType(info, HyperlinkInfo)
            di.ProviderID = ProviderEnum.internet
            di.DocType = DocTypeEnum.hyperlink
            If IsInternal Then
                di.TargetType = TargetTypeEnum.softlink
            Else
                di.TargetType = TargetTypeEnum.hyperlink
            End If
            di.Target = ihi.ToString(IsInternal, False)

            'Hyperlink is the primary property, SpecialDisplayName only secondary and only if the hyperlink is external
            If ihi.Title <> "" AndAlso Not IsInternal Then
                di.SpecialDisplayName = ihi.Title
            End If

        End Sub

        ''' <summary>
        ''' isInternal is True for Softlink operations, as set in PerformOperation.
        ''' </summary>
        Public Sub New(ByVal isInternal As Boolean, ByVal hl As HyperlinkList)
            MyBase.New(CType(hl, ICollection))
            Me.IsInternal = isInternal

        End Sub
    End Class

#End Region
#End Region

End Class
