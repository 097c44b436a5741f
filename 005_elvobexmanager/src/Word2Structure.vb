' Imports a Word document into the tree structure as nodes: each heading becomes a node, and the
' text under it becomes that node's HTML comment. InitImport shows the warning and the import
' dialog, opens a temporary copy of the file through Word COM automation, and picks the range to
' read. It then hands off to ImportNewStruct or ImportCurrentStruct. Both build a nested
' DocInfoList through GetDocInfoList, GetDocInfoManager and GetDIChildren, and CreateOp wraps that
' list in one insert StructureOperation. The heading search depends on myDoc, RangeToImport and
' pEnd being set first. The finally blocks close the document unsaved and delete the temporary
' copy.
Option Compare Text

Imports WdUnits = Word97.WdUnits
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging
Imports elvobex.db

''' <summary>
''' All import state lives in instance fields that each InitImport run overwrites, so one instance
''' drives one import at a time.
''' </summary>
Friend Class Word2Structure
    'Diese Funktion übernimmt Daten aus einer Worddatei (Managerfall oder Gutachterfall)
    'und überträgt sie in die Gutachterstruktur. Wenn die Struktur leer ist, wird ein Managerfall erstellt.
    Dim myDoc As Object
    ''' <summary>
    ''' Supplies the form, database, active structure control and user rights for the current
    ''' structure.
    ''' </summary>
    Dim mm As MainManager
    ''' <summary>
    ''' Invisible project created only when importing into a new structure; CreateOp reads its
    ''' manager instead of mm in that case.
    ''' </summary>
    Dim pr As Project
    'Ist für die Selbstbeschränkung der Schleife auf ein gewisses Maß nötig
    Dim pEnd As Long
    ''' <summary>
    ''' Progress window shared by all steps; every long step polls QueryCancel and returns early
    ''' when the user cancels.
    ''' </summary>
    Dim progUI As [lib].IProgressUI
    ''' <summary>
    ''' Stylesheet string built by PrepareStructStyle from the chosen Word style.
    ''' </summary>
    Dim css As String
    ''' <summary>
    ''' The Word range picked in InitImport (bookmark, whole document or selection); its End bounds
    ''' heading searches and node text ranges.
    ''' </summary>
    Dim RangeToImport As Object
    ''' <summary>
    ''' Full path of the temporary copy as reported by Word, deleted after the import finishes.
    ''' </summary>
    Dim tmpDocName As String
    ''' <summary>
    ''' Reset at the start of each GetDocInfoList run; once set by a failed clipboard conversion,
    ''' ConvertRangeToHTML falls back to plain text for the remaining ranges.
    ''' </summary>
    Private VistaProblemOccurred As Boolean
    ''' <summary>
    ''' Open info of the project created for a new structure; InitImport loads it on success and
    ''' deletes it through sm on failure.
    ''' </summary>
    Private poi As ProjectManager.ProjectOpenInfo
    ''' <summary>
    ''' File or server project manager chosen in PrepareElvobexStructure; it created poi and is used
    ''' to delete it again.
    ''' </summary>
    Private sm As ProjectManager


    ''' <summary>
    ''' Only stores the main manager and its progress window; no Word instance is started here.
    ''' </summary>
    Public Sub New(ByVal mainMngr As MainManager)
        Try
            Me.mm = mainMngr
            progUI = mm.Form.ProgressUI
        Catch excp As Exception
            ' On failure any open Word document is closed without saving and released.
            If Not myDoc Is Nothing Then
                myDoc.Close(Word97.WdSaveOptions.wdDoNotSaveChanges)
                myDoc = Nothing
            End If
            GC.Collect()
        End Try
    End Sub
#Region "for importing"

    ''' <summary>
    ''' Detects Word only by the presence of the Word.Application ProgID under HKEY_CLASSES_ROOT;
    ''' Word itself is not started.
    ''' </summary>
    Public Function IsWordInstalled() As Boolean
        Dim kA As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Word.Application")
        If kA Is Nothing Then
            Return False
        End If
        ' The key is opened only for the existence test, so it is closed right away.
        kA.Close()
        Return True
    End Function

    ''' <summary>
    ''' Reads font name, size and colour from a built-in style of the open document and turns them
    ''' into a stylesheet string. Needs myDoc to be open, so it runs only after OpenWordDoc.
    ''' </summary>
    Private Sub PrepareStructStyle(ByVal styleToImport As GlobalDeclarations.StyleToImportEnum)
        Dim css As New Style
        Dim colorString As String
        Dim wordStyle As Object
        ' For dontImport the default Style object is still converted and stored, so the css field
        ' is always overwritten.
        Select Case styleToImport
            Case GlobalDeclarations.StyleToImportEnum.OrdinaryText
                wordStyle = myDoc.Styles.item(Word97.WdBuiltinStyle.wdStyleBodyText)
                css.FontFamily = wordStyle.Font.Name
                css.FontSize = Style.PointToHtmlFontSize(wordStyle.Font.Size)
                colorString = [Enum].GetName(GetType(Word97.WdColorIndex), wordStyle.Font.ColorIndex)
                ' The colour index name is cut after its "wd" prefix so it matches a .NET colour
                ' name; for example "wdBlue" becomes "Blue" and Color.FromName resolves it.
                colorString = colorString.Substring(colorString.IndexOf("wd") + 2)
                css.Color = Drawing.Color.FromName(colorString)
            ' The Header1 choice reads the Normal style, not a heading style.
            Case GlobalDeclarations.StyleToImportEnum.Header1
                wordStyle = myDoc.Styles.item(Word97.WdBuiltinStyle.wdStyleNormal)
                css.FontFamily = wordStyle.Font.Name
                css.FontSize = Style.PointToHtmlFontSize(wordStyle.Font.Size)
                colorString = [Enum].GetName(GetType(Word97.WdColorIndex), wordStyle.Font.ColorIndex)
                colorString = colorString.Substring(colorString.IndexOf("wd") + 2)
                css.Color = Drawing.Color.FromName(colorString)
            Case GlobalDeclarations.StyleToImportEnum.dontImport
                'das css wird nicht erstellt
        End Select
        'das css für die beiden zu importierenden styles wird gespeichert
        Me.css = Style.GetStyleSheetString(css)
    End Sub
    ''' <summary>
    ''' Returns True only when the user confirms with OK; the dialog is tied to the
    ''' RecallWordCommunicationHint option.
    ''' </summary>
    Public Shared Function ShowImportExportWarning(ByVal parentForm As Windows.Forms.Form) As Boolean
        Dim val As DialogResult = DialogResult.OK
        Return [lib].MessageBoxForm.DoDialog(parentForm, languages.Languages.GetString2("ImportExportWarnung", False, False), _
               MessageBoxButtons.OKCancel, MessageBoxIcon.Information, languages.Languages.GetString2("ImportExportWarnungTitle", False, False), _
               GlobalDeclarations.Options.RecallWordCommunicationHint, val, False) = DialogResult.OK
    End Function
    ''' <summary>
    ''' The whole import runs in this order: settings check, warning, dialog, open copy, choose
    ''' range, style, import, then load or delete the new project. The filename and selection
    ''' arguments only preset the dialog and the selected range.
    ''' </summary>
    Public Sub InitImport( _
        Optional ByVal target As GlobalDeclarations.ImportTargetEnum = GlobalDeclarations.ImportTargetEnum.currentStruct, _
        Optional ByVal filename As String = "", _
        Optional ByVal selection As forms.TextSelection = Nothing)
        ' Stops silently when the paste settings check fails, before any dialog is shown.
        If Not ManagerServices.CheckWbPasteSettings(mm.Form) Then Return

        If Not ShowImportExportWarning(mm.Form) Then
            Return
        End If

        Dim dlg As forms.frmImport
        Dim actNode As String
        Dim result As Boolean
        Try
            ' Without an open database connection there is no active tree node, so an empty node
            ' name is passed to the dialog.
            If mm.db.ConnectionOpen Then
                actNode = mm.ActiveStructureControl.TreeView.ActiveNode.Text
            Else
                actNode = ""
            End If
            dlg = New forms.frmImport( _
                target, _
                actNode)
            dlg.IsConectionOpen = mm.db.ConnectionOpen

            If Not String.IsNullOrEmpty(filename) Then _
                dlg.SourceFile = filename

            ' The dialog offers "selected" only if the caller's selection is non-empty, i.e. Start
            ' and End differ.
            dlg.DocContainsSelection = (Not selection Is Nothing AndAlso selection.Start <> selection.End)
            mm.Form.Activate()
            If [lib].AppServices.ShowModalDialog(mm.Form, dlg) <> DialogResult.OK Then Return
            ' Everything after this works on the temporary copy, so the caller's file is never
            ' modified.
            If Not OpenWordDoc(dlg.SourceFile) Then Return
            Select Case dlg.ImportWhat
                Case GlobalDeclarations.ImportWhatEnum.bookmark
                    RangeToImport = myDoc.Bookmarks.Item(dlg.BookmarkName).Range
                Case GlobalDeclarations.ImportWhatEnum.everything
                    RangeToImport = myDoc.Range
                Case GlobalDeclarations.ImportWhatEnum.selected
                    ' The caller's selection wins over the one made in the dialog. Its character
                    ' positions are applied to the copy, which has the same content as the source
                    ' file.
                    If (Not selection Is Nothing AndAlso selection.Start <> selection.End) Then
                        RangeToImport = myDoc.Range
                        RangeToImport.SetRange(selection.Start, selection.End)
                    ElseIf (Not dlg.Selection Is Nothing AndAlso dlg.Selection.Start <> dlg.Selection.End) Then
                        RangeToImport = myDoc.Range
                        RangeToImport.SetRange(dlg.Selection.Start, dlg.Selection.End)
                    End If
            End Select
            ' Fixes the search limit for GetNextHeading before any heading is looked up.
            pEnd = RangeToImport.End
            If dlg.ImportTextFormating = True Then
                PrepareStructStyle(dlg.StyleToImport)
            Else
                PrepareStructStyle(GlobalDeclarations.StyleToImportEnum.dontImport)
            End If


            ' result stays False if the dialog returns neither target, and then nothing is loaded
            ' or deleted.
            If dlg.ImportTarget = GlobalDeclarations.ImportTargetEnum.newStruct Then
                result = ImportNewStruct(RangeToImport)
            ElseIf dlg.ImportTarget = GlobalDeclarations.ImportTargetEnum.currentStruct Then
                result = ImportCurrentStruct(RangeToImport, dlg.ImportWhere, mm.ActiveStructureControl.TreeView.ActiveNode)
            End If

            ' After a cancel the method returns without loading or deleting the new project.
            If progUI.QueryCancel Then
                Return
            Else
                If dlg.ImportTarget = GlobalDeclarations.ImportTargetEnum.newStruct Then
                    If result = True Then
                        ' The new structure is opened in the application only after a successful
                        ' import; a failed import deletes the half-created project.
                        AppMain.Hub.LoadOrActivate(poi)
                    Else
                        If Not poi Is Nothing Then sm.DeleteProject(poi)
                    End If
                End If
            End If

        Catch dbexcp As Exception
            StructureOperations.HandleDBException(dbexcp, mm)
        Finally
            ' DoEvents gives Word time to finish pending work before the document is closed
            ' unsaved.
            If Not myDoc Is Nothing Then
                System.Windows.Forms.Application.DoEvents()
                myDoc.Close(Word97.WdSaveOptions.wdDoNotSaveChanges)
                myDoc = Nothing
                If myDoc Is Nothing And File.Exists(tmpDocName) Then
                    File.Delete(tmpDocName)
                End If
            End If

            If Not dlg Is Nothing Then
                dlg = Nothing
            End If
            ' A second deletion attempt after a short pause covers the case where Word still holds
            ' the temporary file; failures are ignored.
            If File.Exists(tmpDocName) Then
                Try
                    System.Threading.Thread.Sleep(500)
                    File.Delete(tmpDocName)
                Catch
                End Try
            End If
            Try
            Catch
            End Try
            ' Runs on every exit path, including cancel and exceptions, so the hourglass and
            ' progress window never stay open.
            [lib].AppServices.HourglassHide()
            progUI.EndUI()
            System.Windows.Forms.Application.DoEvents()
            GC.Collect()
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Import into the current structure
    ''' </summary>
    ''' <param name="rng">The range to import from</param>
    ''' <param name="where">Import as sibling or child</param>
    ''' <param name="siblingOrParent">The node at which the import takes place</param>
    ''' <remarks></remarks>
    Public Function ImportCurrentStruct( _
            ByVal rng As Object, _
            ByVal where As GlobalDeclarations.ImportTargetPlaceEnum, _
            ByVal siblingOrParent As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        ' Needs edit rights on the structure; without them nothing is read from the document.
        If Not mm.UserAccess.EditStructure Then Return False
        Dim result As Boolean

        Try
            [lib].AppServices.HourglassShow()
            progUI.SetTitle(languages.Languages.GetString("importProgressTitle"))
            progUI.BeginUI(True)
            ' Nothing means the user cancelled during conversion, while an empty list means the
            ' range contains no heading.
            Dim DilCollectIFF As DocInfoList = GetDocInfoList(rng)
            ' An empty list ends the import with a message instead of creating an empty operation.
            If (Not DilCollectIFF Is Nothing) AndAlso (DilCollectIFF.Count = 0) Then
                [lib].AppServices.HourglassHide()
                progUI.EndUI()
                [lib].AppServices.MsgBox2(mm.Form, languages.Languages.GetString("ImportTextContainsNoHeading"), _
                                        MsgBoxStyle.Exclamation, languages.Languages.GetString("frmImport"))
                Return False
            End If
            Application.DoEvents()
            ' Returns False on cancel, because result has not been assigned yet.
            If progUI.QueryCancel OrElse DilCollectIFF Is Nothing Then
                Return result
            End If
            Select Case where
                Case GlobalDeclarations.ImportTargetPlaceEnum.child 'parenttarget
                    Try
                        If progUI.QueryCancel Then Exit Try
                        result = DoImportOperationCurrentStruct(DilCollectIFF, where, siblingOrParent)
                        Return result
                    Catch excp As Exception
                        StructureOperations.HandleDBException(excp, mm)
                        Return False
                    End Try
                Case GlobalDeclarations.ImportTargetPlaceEnum.sibling 'insert before parenttarget
                    Try
                        If progUI.QueryCancel Then Exit Try
                        Dim dil As New DocInfoList
                        ' For a sibling insert the list is reversed, so headings A, B, C are
                        ' handed over as C, B, A.
                        For x As Integer = DilCollectIFF.Count - 1 To 0 Step -1
                            dil.Add(DilCollectIFF(x))
                        Next
                        result = DoImportOperationCurrentStruct(dil, where, siblingOrParent)
                        Return result
                    Catch excp As Exception
                        StructureOperations.HandleDBException(excp, mm)
                        Return False
                    End Try
                ' Replace inserts the new nodes as siblings of the target with the same reversed
                ' list. It then deletes the target branch, and only does so when the insert
                ' succeeded.
                Case GlobalDeclarations.ImportTargetPlaceEnum.replace
                    'remove
                    If progUI.QueryCancel Then Exit Select
                    Dim dil As New DocInfoList
                    For x As Integer = DilCollectIFF.Count - 1 To 0 Step -1
                        dil.Add(DilCollectIFF(x))
                    Next
                    result = DoImportOperationCurrentStruct(dil, _
                                                           GlobalDeclarations.ImportTargetPlaceEnum.sibling, _
                                                           siblingOrParent)
                    If result Then
                        ' Reselects the original node so GetSelectedNodes returns exactly the
                        ' branch to delete.
                        mm.ActiveStructureControl.SelectNode(siblingOrParent.Key, False, True, Nothing)
                        If progUI.QueryCancel Then Exit Select
                        ' The id is taken before deletion so the refresh can position on a node
                        ' that still exists afterwards.
                        Dim nodeid As Integer = mm.ActiveStructureControl.GetRemainingNodeId()
                        If progUI.QueryCancel Then Exit Select
                        ' Only when the delete succeeds is the tree refreshed and True returned; a
                        ' cancel or failed delete returns False although the new nodes are already
                        ' inserted.
                        If mm.StructureOperations.DeleteBranches(mm.ActiveStructureControl.GetSelectedNodes(False, False, False), _
                                                                True, True, Nothing, Nothing, False, Nothing, Nothing) Then
                            mm.ActiveStructureControl.DoRefresh(New NodeIdList(New Integer() {nodeid}), 0, False, "", False, 0)
                            'den neuen knoten selektieren (?)
                            mm.ActiveStructureControl.TreeView.ActiveNode.Selected = True
                            mm.FireUiCommandCompleted(GlobalDeclarations.UIContextEnum.structureContext, False)
                            Return True
                        End If
                    End If
                    Return False
            End Select
        Catch excp As Exception
            result = False
            Throw
        Finally
            ' Closes the Word document here as well, so InitImport finds myDoc empty and only
            ' deletes the temporary file.
            [lib].AppServices.HourglassHide()
            progUI.EndUI()
            If Not myDoc Is Nothing Then
                myDoc.Close(Word97.WdSaveOptions.wdDoNotSaveChanges)
            End If
            System.Windows.Forms.Application.DoEvents()
            myDoc = Nothing
            GC.Collect()
            ' The pause before deleting gives Word time to release the closed file; a failed
            ' delete is ignored.
            If myDoc Is Nothing And File.Exists(tmpDocName) Then
                Try
                    Threading.Thread.Sleep(500)
                    File.Delete(tmpDocName)
                Catch
                End Try
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds one insert operation for the whole list and runs it under the given node. The child
    ''' and sibling branches differ only in the flag passed to GetTargetSpec. Any other placement
    ''' returns False.
    ''' </summary>
    Private Function DoImportOperationCurrentStruct( _
            ByVal dil As DocInfoList, _
            ByVal where As GlobalDeclarations.ImportTargetPlaceEnum, _
            ByVal siblingOrParent As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim result As Boolean = False
        If progUI.QueryCancel Then Return False
        progUI.SetTitle(languages.Languages.GetString("importCreatDBEntries"))
        ' Nothing here means tree operations are disabled for the database, and the import reports
        ' failure.
        Dim op As StructureOperation = CreateOp(dil, False)
        If op Is Nothing Then Return result
        Select Case where
            Case GlobalDeclarations.ImportTargetPlaceEnum.child
                Dim targetParent As Infragistics.Win.UltraWinTree.TreeNodesCollection
                Dim targetParentKey As String
                ' GetTargetSpec receives the operation and returns the parent key that the refresh
                ' below needs to expand the right branch.
                mm.ActiveStructureControl.GetTargetSpec(siblingOrParent, _
                                                         True, _
                                                         False, op, targetParent, targetParentKey)
                If progUI.QueryCancel Then Return False
                Me.progUI.SetProgress(0)
                result = op.PerformOperation()
                If result Then
                    ' Refreshes the tree with the newly created node ids under the operation's
                    ' target parent, then notifies listeners that the command completed.
                    mm.ActiveStructureControl.DoRefresh(op.NewNodeIDs, _
                            CInt(op.TargetParentID), False, targetParentKey, True, 0)
                    mm.FireUiCommandCompleted(GlobalDeclarations.UIContextEnum.structureContext, False)
                    Return True
                Else
                    Return False
                End If
            Case GlobalDeclarations.ImportTargetPlaceEnum.sibling
                Dim targetParent As Infragistics.Win.UltraWinTree.TreeNodesCollection
                Dim targetParentKey As String
                ' Same as the child case, but with the flag set to False so the nodes go beside
                ' the target node.
                mm.ActiveStructureControl.GetTargetSpec(siblingOrParent, _
                                                         False, _
                                                         False, op, targetParent, targetParentKey)
                If progUI.QueryCancel Then Return False
                Me.progUI.SetProgress(0)
                result = op.PerformOperation()
                If result Then
                    mm.ActiveStructureControl.DoRefresh(op.NewNodeIDs, _
                            CInt(op.TargetParentID), False, targetParentKey, True, 0)
                    mm.FireUiCommandCompleted(GlobalDeclarations.UIContextEnum.structureContext, False)
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function
#End Region
#Region "for structureImport"
    ''' <summary>
    ''' Imports a new Structure
    ''' </summary>
    Public Function ImportNewStruct(ByVal rng As Object) As Boolean
        ' Needs the right to create new structures; otherwise nothing is created or read.
        If Not mm.UserAccess.AllowCreateNew Then Return False
        Dim result As Boolean
        Try
            ' Nothing means the user cancelled the file or server dialog or no project could be
            ' created.
            pr = PrepareElvobexStructure()
            If pr Is Nothing Then Return False

            [lib].AppServices.HourglassShow()
            progUI.SetTitle(languages.Languages.GetString("importProgressTitle"))
            progUI.BeginUI(True)

            'finds the headings in the Document and stores them in a collection of class "DocInfo".
            Dim DilCollect As DocInfoList = GetDocInfoList(rng)
            If (Not DilCollect Is Nothing) AndAlso (DilCollect.Count = 0) Then
                [lib].AppServices.HourglassHide()
                progUI.EndUI()
                [lib].AppServices.MsgBox2(mm.Form, languages.Languages.GetString("ImportTextContainsNoHeading"), _
                    MsgBoxStyle.Exclamation, languages.Languages.GetString("frmImport"))
                Return False
            End If
            Application.DoEvents()
            ' A cancel or a cancelled conversion returns False, which makes InitImport delete the
            ' new project.
            If progUI.QueryCancel OrElse DilCollect Is Nothing Then Return result
            result = DoImportOperationNewStruct(DilCollect)
            Return result
        Catch excp As Exception
            result = False
            Throw
        Finally
            ' The new structure's connection is closed here, before InitImport passes poi to
            ' LoadOrActivate.
            If Not pr Is Nothing AndAlso Not pr.Db Is Nothing AndAlso pr.Db.ConnectionOpen Then pr.Db.CloseStructure()
            [lib].AppServices.HourglassHide()
            progUI.EndUI()
            If Not myDoc Is Nothing Then
                myDoc.Close(Word97.WdSaveOptions.wdDoNotSaveChanges)
            End If
            System.Windows.Forms.Application.DoEvents()
            myDoc = Nothing
            GC.Collect()
            If myDoc Is Nothing And File.Exists(tmpDocName) Then
                Try
                    Threading.Thread.Sleep(500)
                    File.Delete(tmpDocName)
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates an invisible project and asks whether the new structure goes to a file or to a
    ''' server. It then creates the structure from a picked template and opens it. Returns Nothing
    ''' on cancel or when no project was created, and disposes the project on every failure path.
    ''' </summary>
    Private Function PrepareElvobexStructure() As Project
        pr = AppMain.Hub.CreateInvisibleProject(mm.Form)
        Try
            Dim fileOrServer As GlobalDeclarations.FileOrServerEnum

            ' The dialog is parented to the hub's active main manager form, not to mm.Form.
            fileOrServer = forms.DlgOpenFileOrServer.DoDialog(AppMain.Hub.ActiveMainManager.Form, _
              languages.Languages.GetString("FS2StructDlgCaption"), _
              languages.Languages.GetString("FS2StructDlgText"), _
              mm.UserAccess.SqlServer)
            ' Cancel disposes the invisible project at once, so the caller only has to check for
            ' Nothing.
            If fileOrServer = GlobalDeclarations.FileOrServerEnum.cancel Then
                pr.Dispose()
                pr = Nothing
                Return Nothing
            ElseIf fileOrServer = GlobalDeclarations.FileOrServerEnum.toFile Then
                sm = pr.ProjectFileManager
            ElseIf fileOrServer = GlobalDeclarations.FileOrServerEnum.toServer Then
                sm = pr.ServerManager
            End If

            ' The new structure is named with the import caption text; a Nothing result is treated
            ' as "not created".
            poi = sm.NewProject(sm.PickTemplate(), languages.Languages.GetString("frmImport"), Nothing, True)
            If Not poi Is Nothing Then
                pr.OpenStructure(poi)
            Else
                If Not pr Is Nothing Then
                    pr.Dispose()
                    pr = Nothing
                End If
            End If

            Return pr
        Catch e As Exception
            If Not pr Is Nothing Then pr.Dispose()
            pr = Nothing
            Throw
        End Try
    End Function ' PrepareElvobexStructure

    ''' <summary>
    ''' No tree refresh is needed because the target structure is invisible; the new nodes are
    ''' placed under its root by CreateOp.
    ''' </summary>
    Private Function DoImportOperationNewStruct(ByVal dil As DocInfoList) As Boolean
        Dim result As Boolean = False
        If progUI.QueryCancel Then Return False
        progUI.SetTitle(languages.Languages.GetString("importCreatDBEntries"))
        ' True selects the new project's manager, whose root node becomes the target parent.
        Dim op As StructureOperation = CreateOp(dil, True)
        If op Is Nothing Then Return result
        If progUI.QueryCancel Then Return False

        ' Progress restarts at zero because the database phase reuses the bar filled during
        ' heading collection.
        progUI.SetProgress(0)
        result = op.PerformOperation()
        Return result
    End Function

#End Region
    ''' <summary>
    ''' Returns Nothing when the chosen database does not allow tree operations. Otherwise it
    ''' returns an insert operation fed from the DocInfoList in memory. Only the new-structure case
    ''' sets the target parent here; for the current structure GetTargetSpec is given the operation.
    ''' </summary>
    Private Function CreateOp(ByVal dil As DocInfoList, _
                              ByVal newStruct As Boolean) As StructureOperation
        Dim op As StructureOperation
        If newStruct Then
            If pr.mm.db.EnableTreeOps Then
                op = pr.mm.StructureOperations.CreateOp(GlobalDeclarations.OperationTypeEnum.Insert)
            Else
                Return Nothing
            End If
        Else
            If mm.db.EnableTreeOps Then
                op = mm.StructureOperations.CreateOp(GlobalDeclarations.OperationTypeEnum.Insert)
            Else
                Return Nothing
            End If
        End If
        op.OpType = GlobalDeclarations.OperationTypeEnum.Insert
        ' The DocInfoList, with its nested children, is the source of all new nodes; TransportMove
        ' False means nothing is moved from elsewhere.
        op.OpNewNodeDelegate = New StructureOperation.MemoryListProvider(dil, False)
        op.TransportMove = False
        ' Last CommandName is passed to the Context Menu
        op.OpUndoName = languages.Languages.GetString("importUndoName")
        op.OpWaitName = languages.Languages.GetString("importWaitName")
        op.CreateFertile = True
        ' this indicates that the new infragistic bindings should be used
        op.CreateStructElem = True
        ' For a new structure every top-level heading goes directly under the root node.
        If newStruct Then
            op.TargetParentID = pr.mm.db.Properties.RootNode
        End If
        Return op
    End Function
    ''' <summary>
    ''' Works on a copy so that demoting table headings and saving never change the user's file.
    ''' </summary>
    Private Function OpenWordDoc(ByVal filename As String) As Boolean
        ' For example "report.doc" is copied to "importTMPreport.doc" in the temp folder,
        ' overwriting an earlier copy of the same name.
        Dim tmpfile As String = Path.Combine(FileIO.SpecialDirectories.Temp, "importTMP" & Path.GetFileName(filename))
        File.Copy(filename, tmpfile, True)
        ' CreateObject starts a new Word instance for this document only.
        myDoc = CreateObject("Word.Application").Documents.Open(tmpfile)
        ' Headings inside tables are neutralized before any heading search runs.
        If myDoc.Tables.Count > 0 Then
            HandleTables()
        End If
        ' The name is taken from Word after opening, so the cleanup deletes exactly the file Word
        ' has open.
        tmpDocName = myDoc.Path & "\" & myDoc.Name
        ' Errors surface as exceptions from Copy or Documents.Open, and the function never returns
        ' False.
        Return True
    End Function

    ''' <summary>
    ''' Demotes every outline-level paragraph inside a table to body text so that table cells never
    ''' become nodes. It then saves the temporary copy.
    ''' </summary>
    Private Sub HandleTables()
        Dim headingfont As Object
        For Each nwTable In myDoc.Tables
            For Each par In nwTable.Range.Paragraphs
                ' Only paragraphs with an outline level are touched; body text in tables keeps its
                ' formatting untouched.
                If par.OutlineLevel <> Word97.WdOutlineLevel.wdOutlineLevelBodyText Then
                    ' The font is captured before demoting and put back afterwards, so the cell
                    ' keeps its heading look but is no longer found as a heading.
                    headingfont = par.Range.Font.Duplicate
                    par.OutlineDemoteToBody()
                    par.Range.Font = headingfont
                End If
            Next
        Next
        ' Saving the copy keeps the demoted state in the file Word has open.
        myDoc.Save()
    End Sub


#Region "getDocInfoList"
    ''' <summary>
    ''' Collects the headings of the range together with the text below them.
    ''' </summary>
    ''' <returns>One entry per top level heading, with its subheadings as children</returns>
    ''' <remarks></remarks>
    Public Function GetDocInfoList(ByVal rng As Object) As DocInfoList
        ' Builds one top-level entry per heading whose level is not deeper than the last top-level
        ' entry. The deeper headings in between become its children through GetDocInfoManager. For
        ' example, with A(1), B(2), C(1), the entries are A and C, and B is a child of A.
        VistaProblemOccurred = False
        ' Nothing signals cancellation, an empty list signals "no heading"; callers treat the two
        ' differently.
        If progUI.QueryCancel Then Return Nothing
        Try
            Dim list As New DocInfoList
            Dim heading As OutlineInfoClass
            Dim childHeading As OutlineInfoClass
            'find outlines in target and import them
            heading = GetNextHeading(rng.Start)

            ' Without a first heading the empty list goes back to the caller, which shows the "no
            ' heading" message.
            If Not heading Is Nothing Then
                list.Add(GetDocInfoManager(heading))
            Else
                Return list
            End If

            ' The level to compare against follows the latest entry. So with P(2), Q(1), R(2), Q
            ' is top-level after P, and R is skipped here and becomes Q's child.
            Do
                If progUI.QueryCancel Then Return list
                ' The search starts at the end of the previous heading paragraph and stops at the
                ' end of the import range.
                childHeading = GetNextGreaterOrEqualHeading(heading.headinglevel, heading.endPos, rng.End)

                If Not childHeading Is Nothing Then
                    list.Add(GetDocInfoManager(childHeading))
                    heading = childHeading
                Else
                    Return list
                End If
            Loop
        Catch ex As [lib].ex.CancelException
            ' Thrown by ConvertRangeToHTML when the user declines the plain-text fallback; the
            ' whole import then counts as cancelled.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets a DocInfo from the Text of a MS-Word file generated and returns it.
    ''' </summary>
    ''' <returns>The created DocInfo</returns>
    Private Function GetDocInfoManager(ByVal startHeading As OutlineInfoClass) As DocInfoManager
        ' Turns one heading into a node: its title, its text up to the next heading, and its
        ' nested children.
        If progUI.QueryCancel Then Return Nothing
        progUI.UpdateProgress(1)
        ' The progress bar wraps to zero when the number of headings exceeds its maximum.
        If progUI.GetCurrentProgress() > progUI.GetMaxProgress() Then
            progUI.SetProgress(0)
        End If
        progUI.SetTitle(languages.Languages.GetString("importing") & " " & startHeading.title)
        Dim di As New DocInfoManager(mm)

        'the text below the heading up to the next heading
        startHeading.range = GetTextAndAttachments(startHeading.endPos)
        ' Cuts an attachment section off the end of the text before it is converted.
        SeparateNodeTextRange(startHeading.range)
        di.SpecialDisplayName = startHeading.title
        ' The node comment is the HTML of the text range, post-processed by PrepareHtml.
        di.AddComment = HtmlPasteHelper.PrepareHtml(ConvertRangeToHTML(startHeading.range))
        'Nichts verändern sonst gibt es BLUESCREEN!!!!
        Application.DoEvents()

        'Puts children to the heading.
        Dim rngStart As Long = startHeading.endPos
        ' rngStart is a local copy, so how far GetDIChildren advances does not affect
        ' GetDocInfoList, which searches again from this heading.
        di.Children = GetDIChildren(startHeading, rngStart)
        Return di
    End Function

    ''' <summary>
    ''' Gets the children of a heading as DocInfos and returns them.
    ''' </summary>
    ''' <returns>The created DocInfos</returns>
    Private Function GetDIChildren(ByVal heading As OutlineInfoClass, ByRef rngStart As Long) As DocInfoList
        ' Collects all deeper headings after rngStart until a heading of the same or higher rank
        ' appears. rngStart is ByRef and shared down the recursion, so each level continues after
        ' the headings its descendants consumed.
        progUI.UpdateProgress(1)
        If progUI.GetCurrentProgress() > progUI.GetMaxProgress() Then
            progUI.SetProgress(0)
        End If
        progUI.SetInfo(heading.title)
        Dim childList As New DocInfoList

        'Find children
        Dim nextHead As OutlineInfoClass
        Dim childDi As DocInfoManager
        ' Trace for A(1) B(2) C(3) D(2): B becomes A's child and C becomes B's child. C's call
        ' stops at D, B's call stops at D, and A's call continues from C's end and takes D as its
        ' second child.
        Do
            If progUI.QueryCancel Then Exit Do
            nextHead = GetNextHeading(rngStart)
            ' A heading at the same or a higher level (lower number) belongs to an ancestor, so
            ' the collected list is returned.
            If nextHead Is Nothing OrElse _
                    nextHead.headinglevel <= heading.headinglevel Then
                Return childList
            Else
                'Inserting the extended entry into range
                nextHead.range = GetTextAndAttachments(nextHead.endPos)
                childDi = New DocInfoManager(mm)
                childDi.SpecialDisplayName = nextHead.title
                SeparateNodeTextRange(nextHead.range)
                childDi.AddComment = HtmlPasteHelper.PrepareHtml(ConvertRangeToHTML(nextHead.range))
                Application.DoEvents()
                ' Advancing before the recursion means the child's own search starts after its
                ' heading paragraph.
                rngStart = nextHead.endPos
                childDi.Children = GetDIChildren(nextHead, rngStart) 'recursion.
                childList.Add(childDi)
            End If
        Loop
    End Function

    ''' <summary>
    ''' Finds the next heading with a level smaller than or equal to 'level'.
    ''' </summary>
    Private Function GetNextGreaterOrEqualHeading(ByVal level As Byte, _
                                           ByVal startPos As Long, _
                                           ByVal stopPos As Long) As OutlineInfoClass
        ' Loops past deeper headings until one with a level number less than or equal to level is
        ' found. Returns Nothing on cancel, at the end of the document or at stopPos.
        If progUI.QueryCancel Then Exit Function

        Dim child As OutlineInfoClass

        Dim newRangePos As Long = startPos
        Do While newRangePos < stopPos
            child = GetNextHeading(newRangePos)

            If Not child Is Nothing Then
                newRangePos = child.endPos
                ' Deeper headings are only skipped, because GetDIChildren already turns them into
                ' children.
                If child.headinglevel <= level Then
                    Return child
                End If
            Else
                Return Nothing
            End If
        Loop
    End Function

    ''' <summary>
    ''' Finds the next heading in the text, marked by its outline level.
    ''' </summary>
    ''' <param name="pos">The wordposition based on which the next paragraph with a headline is found</param>
    Private Function GetNextHeading(ByVal pos As Long) As OutlineInfoClass
        ' Starts at the largest Integer so any found heading is earlier. If nothing is found, the
        ' value stays above pEnd and the function returns Nothing.
        Dim minstart As Long = Integer.MaxValue
        Dim minend As Long
        Dim finding As Object

        ' At or beyond the end of the import range there can be no further heading.
        If pos >= RangeToImport.End Then Return Nothing

        ' The Find object is bound to rng, so rng is reset to the collapsed start position before
        ' each level's search.
        Dim rng As Object = myDoc.Range(pos, pos)
        finding = rng.Find
        finding.ClearFormatting()
        finding.Text = "" 'Suchtext leer lassen, sonst wird kein Standard-Style gefunden
        Dim result As Integer
        ' Searches once for each outline level 1 to 9 and keeps the earliest match. For example,
        ' from position 100 with level 1 at 500 and level 2 at 250, the level-2 heading at 250 is
        ' returned.
        For i As Integer = 1 To 9
            rng.SetRange(pos, pos)
            finding.ParagraphFormat.OutlineLevel = i
            finding.Execute()
            ' A successful Execute moves rng onto the found heading paragraph, so its Start and
            ' End give the heading's position.
            If finding.Found AndAlso rng.Start < minstart Then
                minstart = rng.Start
                minend = rng.End
                result = i
            End If
        Next

        ' Headings that start beyond the end of the import range are ignored, which keeps bookmark
        ' and selection imports inside their bounds.
        If minstart < pEnd Then
            GetNextHeading = New OutlineInfoClass
            rng.Start = minstart
            rng.End = minend
            With GetNextHeading
                .startPos = minstart
                .endPos = minend
                .headinglevel = result
                .found = True
                ' The title is the trimmed text of the heading paragraph, which drops the
                ' paragraph mark.
                .title = rng.Text.Trim()
                .range = Nothing
            End With
        End If
    End Function

    ''' <summary>
    ''' Gets all text and attachments starting from Pos to the next heading
    ''' </summary>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTextAndAttachments(ByVal pos As Long) As Object
        ' The node text runs from the end of the heading to the start of the next heading of any
        ' level, or to the end of the import range.
        Dim nextHeading As OutlineInfoClass
        nextHeading = GetNextHeading(pos)
        If Not nextHeading Is Nothing Then
            Dim rng As Object = myDoc.Range(pos, nextHeading.startPos)
            Return rng
        Else
            ' Without a later heading the text runs to the end of the import range.
            If pos < RangeToImport.End Then
                Dim rng As Object
                rng = myDoc.Range(pos, RangeToImport.End)
                Return rng
            Else
                Dim rng As Object
                ' If the heading ends at or beyond the range end, a range one character long
                ' ending at the range end is used, so there is always something to convert. For
                ' example, pos 800 and range end 800 give 799 to 800.
                rng = myDoc.Range(pos - 1, RangeToImport.End)
                Return rng
            End If
        End If
    End Function

    ''' <summary>
    ''' Cuts the attachment section off the end of a node's text range.
    ''' </summary>
    ''' <param name="nodeRange">The text range of the node</param>
    ''' <remarks></remarks>
    Private Sub SeparateNodeTextRange(ByRef nodeRange As Object)
        ' Scans the list paragraphs of the node range. When the paragraph just before one is
        ' single-underlined and starts with an attachment marker, the node range is cut to end
        ' before that marker, and scanning stops at the first match.
        Dim docRange As Object = myDoc.Range
        ' This local variable holds a paragraph object and hides the pEnd field only within this
        ' method.
        Dim pEnd As Object
        For i As Integer = 1 To nodeRange.ListParagraphs.Count
            pEnd = nodeRange.ListParagraphs.Item(i)
            ' The working range is collapsed to the start of the list paragraph and then extended
            ' back by one paragraph, so it covers exactly the preceding paragraph.
            docRange.Start = pEnd.Range.Start
            docRange.End = pEnd.Range.Start
            docRange.MoveStart(WdUnits.wdParagraph, -1)
            ' Both conditions must hold: the marker text at the start and a single underline
            ' across the whole paragraph.
            If (docRange.Text.StartsWith("** Anbindungen **") Or docRange.Text.StartsWith("** Attachment **")) _
                And (docRange.Underline = Word97.WdUnderline.wdUnderlineSingle) Then
                ' Ends one character before the marker, so neither the marker nor the list after
                ' it goes into the node comment.
                nodeRange.End = docRange.Start - 1
                Exit For
            End If
        Next
    End Sub

    Private Function GetAttachments(ByVal nodeRange As Object) As List(Of Attachment)
    End Function
#End Region

#Region "HTML export"
#Region "Structures for OutlineInfos"
    ''' <summary>
    ''' One heading found by GetNextHeading. It holds the start and end of the heading paragraph,
    ''' the outline level 1 to 9 and the trimmed title. range is filled later with the node's body
    ''' text.
    ''' </summary>
    Private Class OutlineInfoClass
        Public found As Boolean
        Public startPos As Long
        Public endPos As Long
        Public headinglevel As Byte
        Public title As String
        Public note As String
        Public range As Object
        Public children As New List(Of OutlineInfoClass)
        Public Items As New List(Of Attachment)
    End Class
    Private Class Attachment
        Public title As String
        Public refDate As Date
        Public note As String
        Public range As Object
        Public path As String
    End Class
#End Region

    ''' <summary>
    ''' Converts a Word.Range to a HTML RichText string
    ''' </summary>
    ''' <param name="rng">the range to convert into HTML</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertRangeToHTML(ByVal rng As Object) As String
        ' A range whose text is Nothing yields Nothing as the node comment.
        If Not rng.text Is Nothing Then
            ' After an earlier conversion failure in this import, plain text is converted directly
            ' and the clipboard is not used.
            If VistaProblemOccurred Then
                Return [lib].Util.PlainText2HTML(rng.Text)
            Else
                ' Conversion goes through the clipboard, so the range's formatted content replaces
                ' whatever the user had copied.
                rng.Copy()
                ConvertRangeToHTML = HtmlPasteHelper.ConvertClipboardContentsUsingWB(GlobalDeclarations.TextFormat.HTML, VistaProblemOccurred)
                ' The flag is checked after the conversion. When it is set, the user either
                ' continues with plain text for the following ranges or cancels the whole import.
                If VistaProblemOccurred Then
                    If [lib].AppServices.MsgBox2(mm.Form, _
                                            languages.Languages.GetString("AlertUacConversionBug"), _
                                            MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, _
                                            languages.Languages.GetString("AlertUacConversionBugTitle")) <> MsgBoxResult.Ok Then
                        ' Caught in GetDocInfoList, which then returns Nothing so the callers stop
                        ' without creating nodes.
                        Throw New [lib].ex.CancelException()
                    End If
                End If
            End If
        End If
    End Function

#End Region 'HTML export
End Class
