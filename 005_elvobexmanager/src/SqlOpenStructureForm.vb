' Shows the structures on one SQL server as a tree and lets the user open, create, import, copy,
' delete or export one, or switch to another server. DoDialog opens the connection, runs the form
' modally and copies the possibly changed open-info back to the caller. Each structure node's Name
' holds a two-letter prefix and its ID; the handlers read the ID back from the selected node. A
' non-modal properties form sits beside the dialog and has its edits saved before each command.
' Option Compare Text makes every string comparison below ignore case, including the prefix and
' category checks.
Option Compare Text

Friend Class SqlOpenStructureForm

    Private mm As MainManager
    Private myDB As db.DbMain
    Private myImageList As New ImageList
    Private StructuresManager As New db.SqlAdminManager(Me)

    Private WithEvents StructurePropertyForm As forms.StructurePropertiesForm
    ''' <summary>
    ''' Tree node names are built as prefix plus key: "id" plus the structure ID for structures,
    ''' "ca" plus the category text for categories. Both prefixes are two characters, which
    ''' getCurStructureID, isNodeStructur and isNodeCategory depend on.
    ''' </summary>
    Private prefixStr As String = "id"
    Private prefixCat As String = "ca"
    Private mySoi As ServerManager.ServerOpenInfo
    Private myGlobalProjectFolderRoot As String
    ''' <summary>
    ''' Set by the DB-manager button; DoDialog reads it after the dialog closes to open the server
    ''' manager form.
    ''' </summary>
    Protected showAdminForm As Boolean
    Private myStructures As db.SqlServerConnection.StructureRecords

    ''' <summary>
    ''' Returns Cancel without showing the form when no connection can be made. On return soi holds
    ''' the form's open-info, so the caller sees a chosen StructId or a changed server name. The
    ''' admin form is opened only after this dialog has closed.
    ''' </summary>
    Public Shared Function DoDialog(ByVal mm As MainManager,
            ByRef soi As ServerManager.ServerOpenInfo) As System.Windows.Forms.DialogResult
        Dim dg As New SqlOpenStructureForm(mm, soi)

        Dim adminManager As db.SqlAdminManager = Nothing
        dg.myDB = mm.ServerManager.GetConnection(mm.Form, soi, False, False, False, True, adminManager)

        If dg.myDB Is Nothing Then Return Windows.Forms.DialogResult.Cancel

        Dim ddr = [lib].AppServices.ShowModalDialog(mm.Form, dg)
        soi = dg.mySoi
        If dg.showAdminForm Then
            SqlServerManagerForm.DoDialog(mm.Form, mm, dg.mySoi)
        End If
        If Not dg.IsDisposed Then dg.Dispose()
        Return ddr
    End Function

    ''' <summary>
    ''' Image index 0 (grey node) is used for category nodes and index 1 for structure nodes,
    ''' matching the indexes set in PopulateStructuresTree.
    ''' </summary>
    Protected Sub New(ByVal mm As MainManager, ByVal soi As ServerManager.ServerOpenInfo)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.mm = mm
        mySoi = soi
        myImageList.Images.Add(Images.IconGreyNode)
        myImageList.Images.Add(Images.picStructureIcon.GetImage([lib].IconStruct.IconFlavourEnum.Small))
        treeVwStructures.ImageList = myImageList
        treeVwStructures.HideSelection = False

        InitializeGUI()
        ' Add any initialization after the InitializeComponent() call.
        StructurePropertyForm = forms.StructurePropertiesForm.PrepareNonModalDialog(Me)
    End Sub

    Protected Sub SetState()
        txtHomeServer.Text = mySoi.Servername
        SetTitle()
    End Sub

    ''' <summary>
    ''' The tree is filled before SetState, so the connection set by DoDialog must already exist
    ''' when the form loads.
    ''' </summary>
    Private Sub SqlOpenStructureForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WinFormUtils.InitTooltips(Me, "sqopn_", ToolTipManager)
        PopulateStructuresTree()
        SetState()
    End Sub

    ''' <summary>
    ''' Disconnect calls into the properties form, so that form is disposed only afterwards.
    ''' </summary>
    Private Sub SqlOpenStructureForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Disconnect()
        StructurePropertyForm.Dispose()
    End Sub

    Protected Sub SetTitle()
        Text = languages.Languages.GetString("SqlOpenStructCaption", mySoi.Servername)
    End Sub

    Private Sub InitializeGUI()
        Icon = Images.IconElvobex
        lbStructures.Text = languages.Languages.GetString(292)
        lbHomeServer.Text = languages.Languages.GetString("SqlOpenStructLblHomeServer")
        btnHomeServer.Text = languages.Languages.GetString("SqlOpenStructBtnHomeServer")
        btnNewStructure.Text = languages.Languages.GetString(758)
        btnImportStructure.Text = languages.Languages.GetString("SqlOpenStructBtnImport")
        btnDeleteStructure.Text = languages.Languages.GetString("SqlOpenStructBtnDelete")
        btnStructureProperties.Text = languages.Languages.GetString("SqlOpenStructBtnStrProperties")
        btnOpenStructure.Text = languages.Languages.GetString(757) ' Projekt &öffnen
        btnDBManager.Text = languages.Languages.GetString("SqlOpenStructBtnDBManager")
        btnCancel.Text = languages.Languages.GetString(120)
        btnCreateFile.Text = languages.Languages.GetString("SqlOpenStructBtnCreateFile")
        btnCopyProject.Text = languages.Languages.GetString("SqlOpenStructBtnCopyProject")
        btnCopyProject.Image = Images.IconCopy.ToBitmap
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the server. Uncategorized structures go to the root;
    ''' categorized ones go under a root category node created on first use. With selectedID 0 the
    ''' first structure read is selected; otherwise the node whose ID matches. Example: records (id
    ''' 5, no category), (id 7, "X"), (id 9, "X") give root nodes id5 and caX, with caX holding id7
    ''' and id9; selectedID 9 selects id9.
    ''' </summary>
    Public Sub PopulateStructuresTree(Optional ByVal selectedID As Short = 0)
        Dim sRecs As db.SqlServerConnection.StructureRecords = myDB.SqlServerConnection.FetchStructures(False)
        Dim hasData As Boolean = sRecs.MoveFirst()
        Dim currentCategory As String
        treeVwStructures.Nodes.Clear()
        Dim catNode As TreeNode
        Dim selectedNode As TreeNode = Nothing
        Dim strucNode As TreeNode
        While (hasData)
            strucNode = New TreeNode
            strucNode.Name = prefixStr & CInt(sRecs.getStructureID())
            strucNode.Text = sRecs.getStructureName()
            strucNode.ImageIndex = 1
            strucNode.SelectedImageIndex = 1
            currentCategory = sRecs.getCategory()
            If (currentCategory = "") Then
                treeVwStructures.Nodes.Add(strucNode)
                If (selectedID = 0) Then
                    If selectedNode Is Nothing Then selectedNode = strucNode
                ElseIf (selectedID = sRecs.getStructureID()) Then
                    selectedNode = strucNode
                End If
            Else
                ' The key lookup searches only root nodes and yields Nothing when no category node
                ' with that name exists yet.
                catNode = treeVwStructures.Nodes.Item(prefixCat & currentCategory)
                If (catNode Is Nothing) Then ' new category
                    catNode = New TreeNode()
                    catNode.Name = prefixCat & currentCategory
                    catNode.Text = currentCategory
                    catNode.ImageIndex = 0
                    catNode.SelectedImageIndex = 0
                    catNode.Nodes.Add(strucNode)
                    treeVwStructures.Nodes.Add(catNode)
                Else
                    catNode.Nodes.Add(strucNode)
                End If
                If (selectedID = 0) Then
                    If selectedNode Is Nothing Then selectedNode = strucNode
                ElseIf (selectedID = sRecs.getStructureID()) Then
                    selectedNode = strucNode
                End If
            End If
            hasData = sRecs.MoveNext()
        End While
        ' The root folder is re-read on every rebuild because the server may have changed through
        ' btnHomeServer.
        myGlobalProjectFolderRoot = myDB.SqlServerConnection.getRootFolder()
        If (selectedNode IsNot Nothing) Then
            treeVwStructures.SelectedNode = selectedNode
            treeVwStructures.SelectedNode.Expand()
        End If
        treeVwStructures.Select()
        sRecs.Close()
        sRecs = Nothing

        SetButtonState()
        ' If the rebuild left nothing selected, the properties form has nothing to show, so its
        ' edits are saved and it is hidden.
        If Not IsNodeSelected() AndAlso StructurePropertyForm.Visible Then
            StructurePropertyForm.SaveData()
            StructurePropertyForm.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Structure commands are enabled only when a structure node, not a category node, is selected.
    ''' </summary>
    Private Sub SetButtonState()
        Dim hasStructure As Boolean = (IsNodeSelected() AndAlso isNodeStructur(treeVwStructures.SelectedNode))
        btnOpenStructure.Enabled = hasStructure
        btnCreateFile.Enabled = hasStructure
        btnDeleteStructure.Enabled = hasStructure
        btnCopyProject.Enabled = hasStructure
        btnStructureProperties.Enabled = hasStructure
    End Sub

    ''' <summary>
    ''' Returns the selected category, or the category of the selected structure's parent, or "" for
    ''' a root structure or no selection; new and imported structures go into this category.
    ''' </summary>
    Private Function getCurrentCategory() As String
        Dim cat As String = ""
        Dim node As TreeNode = treeVwStructures.SelectedNode
        If (node Is Nothing) Then
        ElseIf (isNodeCategory(node)) Then
            cat = node.Text
        Else
            Dim parentNode As TreeNode = node.Parent
            If parentNode IsNot Nothing AndAlso isNodeCategory(parentNode) Then
                cat = parentNode.Text
            End If
        End If
        Return cat
    End Function

    Private Function IsNodeSelected() As Boolean
        Return Not (treeVwStructures.SelectedNode Is Nothing)
    End Function

    ''' <summary>
    ''' Strips the two-letter prefix: for Name "id42" this is Substring(2, 2) = "42". Returns ""
    ''' when no structure is selected.
    ''' </summary>
    Private Function getCurStructureID() As String
        Dim structureID As String = ""
        Dim node As TreeNode = treeVwStructures.SelectedNode
        If (isNodeStructur(node)) Then
            structureID = node.Name.Substring(2, (node.Name.Length - prefixStr.Length))
        End If
        Return structureID
    End Function

    Private Function getCurStructureName() As String
        Dim structureName As String = ""
        Dim node As TreeNode = treeVwStructures.SelectedNode
        If (isNodeStructur(node)) Then
            structureName = node.Text
        End If
        Return structureName
    End Function

    ''' <summary>
    ''' Gibt Infos zur aktuell angezeigten Struktur zurück.
    ''' </summary>
    ''' <returns>null, wenn keine Struktur ausgewählt ist.</returns>
    Protected Function getCurStructureSoi() As ServerManager.ServerOpenInfo
        Dim sid As String = getCurStructureID()
        If [lib].Util.IsBlank(sid) Then Return Nothing
        ' Works on a clone, so setting StructId here leaves mySoi unchanged.
        getCurStructureSoi = mySoi.Clone()
        getCurStructureSoi.StructId = CType(sid, Int16)
    End Function

    ''' <summary>
    ''' Null-safe check of the two-character name prefix; with Option Compare Text the comparison
    ''' ignores case.
    ''' </summary>
    Private Function isNodeStructur(ByVal node As TreeNode) As Boolean
        If (node Is Nothing) Then
            Return False
        End If
        isNodeStructur = False
        If (node.Name.Substring(0, 2) = prefixStr) Then
            isNodeStructur = True
        End If
    End Function

    Private Function isNodeCategory(ByVal node As TreeNode) As Boolean
        If (node Is Nothing) Then
            Return False
        End If
        isNodeCategory = False
        If (node.Name.Substring(0, 2) = prefixCat) Then
            isNodeCategory = True
        End If
    End Function

    Private Sub btnOpenStructure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenStructure.Click
        InitCommand()
        ReturnCurrentStructure()
    End Sub

    Private Sub btnImportStructure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportStructure.Click
        InitCommand()
        mm.ServerManager.ImportStructure(Me, mySoi, languages.Languages.GetString("SqlImportStructCaption"), Nothing, getCurrentCategory(), myGlobalProjectFolderRoot, False, Nothing, Nothing, False, 0, Nothing, False)
        ' The tree is rebuilt only when StructId is non-zero after the import, selecting that
        ' structure.
        If mySoi.StructId <> 0 Then PopulateStructuresTree(mySoi.StructId)
    End Sub

    ''' <summary>
    ''' Saves pending edits in the properties form before a command changes the server or the
    ''' dialog's state.
    ''' </summary>
    Protected Sub InitCommand()
        StructurePropertyForm.SaveData()
    End Sub

    Private Sub btnNewStructure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewStructure.Click
        ' The record set is read only to propose an unused default name and is closed before
        ' ImportStructure runs.
        myStructures = myDB.SqlServerConnection.FetchStructures(False)
        Dim newName As String = myStructures.ProposeNewStructureName(languages.Languages.GetString("SqlImportStructNewName"))
        myStructures.Close()
        myStructures = Nothing
        InitCommand()
        mm.ServerManager.ImportStructure(Me, mySoi, languages.Languages.GetString("SqlImportStructCaptionNew"),
                mm.ServerManager.PickTemplate(), getCurrentCategory(), myGlobalProjectFolderRoot, True, Nothing, newName, False, 0, Nothing, False)
        If mySoi.StructId <> 0 Then PopulateStructuresTree(mySoi.StructId)
    End Sub

    ''' <summary>
    ''' With the properties form visible, the pair is centred as one unit of width Width plus the
    ''' properties width. Example: 600 plus 400 on a working area 1920 wide starting at 0 gives XPos
    ''' 460; if the dialog already sits right of that, say Left 700, it moves to 1920 - 1000 = 920
    ''' instead. If the pair is wider than the screen, the dialog goes to the left edge. The
    ''' properties form is then placed flush to the right.
    ''' </summary>
    Protected Sub RearrangePosition()
        If (Not StructurePropertyForm.Visible) Then
            CenterToParent()
        Else
            Dim WindowWidth As Integer = Width + StructurePropertyForm.Width
            Dim scrArea As Rectangle = Screen.FromRectangle(Bounds).WorkingArea
            If (WindowWidth > scrArea.Width) Then
                Left = scrArea.Left
            Else
                Dim XPos As Integer = CInt((scrArea.Width - WindowWidth) / 2 + scrArea.Left)
                If (XPos < Left) Then XPos = scrArea.Right - WindowWidth
                Left = XPos
            End If
            StructurePropertyForm.Left = Left + Width
        End If
    End Sub

    Private Sub btnStructureProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStructureProperties.Click
        If (Not IsNodeSelected()) Then Return
        ' While the properties form is visible, AfterSelect switches its structure, so the button
        ' does nothing then.
        If (StructurePropertyForm.Visible) Then Return
        myDB.SqlServerConnection.ActiveStructureId = CShort(getCurStructureID())
        StructurePropertyForm.DoNonModalDialog(myDB, True)
    End Sub

    ''' <summary>
    ''' When the properties form is open and another structure is selected, the previous structure's
    ''' edits are saved before ActiveStructureId moves to the new one.
    ''' </summary>
    Private Sub treeVwStructures_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeVwStructures.AfterSelect
        SetButtonState()
        Dim node As TreeNode = treeVwStructures.SelectedNode
        If (isNodeStructur(node) AndAlso StructurePropertyForm.Visible) Then
            StructurePropertyForm.SaveData()
            myDB.SqlServerConnection.ActiveStructureId = CShort(getCurStructureID())
            StructurePropertyForm.DoNonModalDialog(myDB, True)
        End If
    End Sub

    Private Sub btnDeleteStructure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteStructure.Click
        InitCommand()
        ' Returns quietly when no structure is selected, before any prompt is shown.
        Dim soid As ServerManager.ServerOpenInfo = getCurStructureSoi()
        If soid Is Nothing Then Return
        If [lib].AppServices.MsgBox2(Me,
            languages.Languages.GetString("SqlDeleteProjectPrompt"),
            MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
            languages.Languages.GetString("SqlDeleteProjectPromptTitle")) <> MsgBoxResult.Yes Then Return
        Dim pui As [lib].IProgressUI = mm.Form.ProgressUI
        pui.SetTitle(languages.Languages.GetString("SqlOpenStructProgStrDel"))
        pui.BeginUI(False)
        ' EndUI is in Finally so the progress UI is closed even when the deletion throws.
        Try
            mm.ServerManager.DeleteProject(soid)
        Finally
            pui.EndUI()
        End Try
        ' After a deletion the rebuild uses selectedID 0, selecting the first structure read.
        PopulateStructuresTree()
    End Sub

    Protected Sub CancelDialog()
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' The properties form is prepared first even when there is no connection. GC.Collect runs
    ''' after the last reference to the closed connection is dropped.
    ''' </summary>
    Protected Sub Disconnect()
        StructurePropertyForm.PrepareForDisconnect()
        If (myDB Is Nothing) Then Return
        myDB.SqlServerConnection.CloseConnection()
        myDB = Nothing
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Connects to the typed server using a clone of the open-info. Only if that succeeds is the
    ''' old connection closed and the clone adopted; on failure the current server and tree stay as
    ''' they are.
    ''' </summary>
    Private Sub btnHomeServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHomeServer.Click
        InitCommand()
        Dim tsoi As ServerManager.ServerOpenInfo = mySoi.Clone
        tsoi.Servername = txtHomeServer.Text
        Dim adminManager As db.SqlAdminManager = Nothing
        Dim newdb As db.DbMain = mm.ServerManager.GetConnection(Me, tsoi, True, False, False, True, adminManager)
        If (newdb Is Nothing) Then Return
        Disconnect()
        myDB = newdb
        mySoi = tsoi
        SetState()
        PopulateStructuresTree()
    End Sub

    ''' <summary>
    ''' The dialog is cancelled here; DoDialog sees showAdminForm and opens the server manager
    ''' afterwards.
    ''' </summary>
    Private Sub btnDBManager_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDBManager.Click
        InitCommand()
        showAdminForm = True
        CancelDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree after the properties form changes data, keeping the structure it edits
    ''' selected.
    ''' </summary>
    Private Sub StructurePropertyForm_DataChanged() Handles StructurePropertyForm.DataChanged
        PopulateStructuresTree(myDB.SqlServerConnection.ActiveStructureId)
    End Sub

    Private Sub treeVwStructures_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeVwStructures.DoubleClick
        Dim node As TreeNode = treeVwStructures.SelectedNode
        If (isNodeStructur(node)) Then
            ReturnCurrentStructure()
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected ID into mySoi, which DoDialog hands back to the caller, and closes with
    ''' OK.
    ''' </summary>
    Protected Sub ReturnCurrentStructure()
        mySoi.StructId = CShort(getCurStructureID())
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub StructurePropertyForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StructurePropertyForm.VisibleChanged
        RearrangePosition()
    End Sub

    Private Sub btnCopyProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopyProject.Click
        myStructures = myDB.SqlServerConnection.FetchStructures(False)
        Dim newName As String = myStructures.ProposeNewStructureName(languages.Languages.GetString("SqlImportStructNewName"))
        myStructures.Close()
        myStructures = Nothing
        InitCommand()
        Dim structureID As String = getCurStructureID()
        Dim structureName As String = getCurStructureName()
        ' Copying passes True together with the source structure's ID and name, unlike
        ' new-structure creation, which passes False, 0 and Nothing there.
        mm.ServerManager.ImportStructure(Me, mySoi, languages.Languages.GetString("SqlImportStructCaptionDuplicate"),
                mm.ServerManager.PickTemplate(), getCurrentCategory(), myGlobalProjectFolderRoot, True, Nothing, newName, True, CShort(structureID), structureName, False)
        If (mySoi.StructId <> 0) Then PopulateStructuresTree(mySoi.StructId)
    End Sub

    Private Sub btnCreateFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateFile.Click
        InitCommand()
        Dim struktName As String = getCurStructureName()
        ' Sets mySoi.StructId to the selected structure so the export reads that one.
        mySoi.StructId = CShort(getCurStructureID())
        Dim outFile As String = mm.ServerManager.ExportSqlStructToFile(mySoi, struktName)
        ' A Nothing result is treated as a failed export and reported in a message box.
        If outFile IsNot Nothing Then
            apps.BrowserFileSystem.ShowInExplorer(outFile, False)
        Else
            [lib].AppServices.MsgBox2(Me,
                languages.Languages.GetString("ExpSqlStructToJetProgTitleFailure"),
                MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                languages.Languages.GetString("ExpSqlStructToJetProgTitle"))
        End If
    End Sub

    '
    '   Tastatur-Control
    '

    Private Sub txtHomeServer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHomeServer.GotFocus
        ' While the server box has focus, Enter triggers the server switch; on leaving it, Enter
        ' opens the selected structure again.
        AcceptButton = btnHomeServer
    End Sub
    Private Sub txtHomeServer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHomeServer.LostFocus
        AcceptButton = btnOpenStructure
    End Sub

End Class
