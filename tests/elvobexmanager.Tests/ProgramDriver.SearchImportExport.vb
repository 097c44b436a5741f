''' <summary>
''' The driver's part for search, import and export: it fills the search tab, the import and export
''' dialogs as a user does, and reads the tree and the search tab.
''' </summary>
Partial Public Class ProgramDriver
    ''' <summary>
    ''' Makes the key HKEY_CLASSES_ROOT\Word.Application, as Word's setup does, in the program's
    ''' domain: the program then counts Word as installed, and CreateObject finds the Word stand-in.
    ''' Under Mono the key is in the machine part of the registry (the folder MONO_REGISTRY_PATH names).
    ''' </summary>
    Public Sub RegisterWord()
        Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("Word.Application").Close()
    End Sub

    ''' <summary>
    ''' Edit > Find (or the command of key, e.g. find in branch): the text typed into the search
    ''' tab, the structure data or the documents chosen, the days from and to picked (when given) in
    ''' the date combos' calendars, which keep the time of day; then its Search button.
    ''' </summary>
    Public Sub Search(ByVal text As String, Optional ByVal inDocuments As Boolean = False, Optional ByVal key As String = "ID_Find",
                      Optional ByVal fromDay As Date = Nothing, Optional ByVal toDay As Date = Nothing)
        DoCommand(key)
        OnWindowThread(Function()
                           Dim tab As Control = Manager.Form.ListTabControl.ListTab.ActiveTab.TabPage
                           tab.Controls.Find("FindWhatEdit", True)(0).Text = text
                           CObj(tab.Controls.Find("SearchOptionDocuments", True)(0)).Checked = inDocuments
                           CObj(tab.Controls.Find("SearchOptionStructuredata", True)(0)).Checked = Not inDocuments
                           If fromDay <> Nothing Then
                               CObj(tab.Controls.Find("SearchOptionFindInDateRange", True)(0)).Checked = True
                               PickDay(tab, "FromDate", fromDay)
                               PickDay(tab, "ToDate", toDay)
                           End If
                           CType(tab.Controls.Find("Search", True)(0), Button).PerformClick()
                           Return True
                       End Function)
    End Sub

    ''' <summary>Quick find: the text typed into the main bar's find box, then its search button.</summary>
    Public Sub QuickFind(ByVal text As String)
        OnWindowThread(Function()
                           CType(Manager.Form.ToolBars.Tools("ID_FindWhat"), Infragistics.Win.UltraWinToolbars.ComboBoxTool).Text = text
                           Return True
                       End Function)
        DoCommand("ID_QuickFind")
    End Sub

    ''' <summary>The caption of the active list tab (a search tab shows "text" (hits)).</summary>
    Public Function ActiveListTab() As String
        Return OnWindowThread(Function() Manager.Form.ListTabControl.ListTab.ActiveTab.Text)
    End Function

    ''' <summary>Every node of the tree in order, two spaces of indent a level, once the tree is filled.</summary>
    Public Function TreeNodes() As String()
        Dim until As Date = Date.Now + Timeout
        Dim nodes As String() = {}
        While nodes.Length = 0 AndAlso Date.Now < until
            Threading.Thread.Sleep(200)
            nodes = OnWindowThread(Function() Flatten(Manager.ActiveStructureControl.TreeView.Nodes, "").ToArray())
        End While
        Return nodes
    End Function

    Private Function Flatten(ByVal nodes As Infragistics.Win.UltraWinTree.TreeNodesCollection, ByVal indent As String) As List(Of String)
        Dim texts As New List(Of String)
        For Each node As Infragistics.Win.UltraWinTree.UltraTreeNode In nodes
            node.Expanded = True
            texts.Add(indent & node.Text)
            texts.AddRange(Flatten(node.Nodes, indent & "  "))
        Next
        Return texts
    End Function

    ''' <summary>
    ''' File > New from Word (newStructure, the new structure file answered with structurePath), or
    ''' Tree > Insert from Word at the selected node (as its children, or below it as siblings): the
    ''' whole document.
    ''' </summary>
    Public Sub ImportFromWord(ByVal docPath As String, ByVal newStructure As Boolean, Optional ByVal structurePath As String = Nothing, Optional ByVal asSiblings As Boolean = False)
        DoCommandAnswering(If(newStructure, "ID_NewFromWord", "ID_InsertFromWord"), "frmImport",
            Sub(f)
                CObj(f).SourceFile = docPath
                Check(f, "rbtnSrcCompeleteDoc")
                If Not newStructure Then Check(f, If(asSiblings, "rbtnTargetAddBelow", "rbtnTargetAddAsChildNode"))
                Click(f, "btnOK")
            End Sub, structurePath)
    End Sub

    ''' <summary>
    ''' File > Import folder tree: the folder chosen in Mono's folder dialog (the dialog that owns the
    ''' shown form, then OK), the new structure file answered with structurePath.
    ''' </summary>
    Public Sub ImportFolder(ByVal folderPath As String, ByVal structurePath As String)
        DoCommandAnswering("ID_ImportFileSystemStructure", "DialogForm",
            Sub(f)
                Dim owner As Reflection.FieldInfo = f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                CType(owner.GetValue(f), FolderBrowserDialog).SelectedPath = folderPath
                myFileAnswer = structurePath
                f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
            End Sub)
    End Sub

    ''' <summary>File > Export of the whole structure to a new HTML (html) or Word document at filePath.</summary>
    Public Sub Export(ByVal html As Boolean, ByVal filePath As String)
        DoCommandAnswering("ID_ExportHTML", "frmExport",
            Sub(f)
                Check(f, If(html, "rbtnHtml", "rbtnWord"))
                Check(f, "rbtnNewDoc")
                Check(f, "rbtnCompeleteStruct")
                CType(f.Controls.Find("chkOpenAfterExport", True)(0), CheckBox).Checked = False
                Click(f, "btnOK")
            End Sub, filePath)
    End Sub

    ''' <summary>
    ''' File > Export to Word with an existing document as target, each of docPaths browsed in turn,
    ''' then the new document as target again: the bookmarks offered after the browsing and whether
    ''' OK is enabled at the end. The dialog is cancelled.
    ''' </summary>
    Public Function ExportToBrowsedDocuments(ByVal ParamArray docPaths As String()) As Tuple(Of String(), Boolean)
        Dim offered As String() = Nothing
        Dim canStart As Boolean
        DoCommandAnswering("ID_ExportHTML", "frmExport",
            Sub(f)
                Check(f, "rbtnWord")
                Check(f, "rbtnExistingDoc")
                For Each docPath As String In docPaths
                    myFileAnswer = docPath
                    Click(f, "btnBrowse")
                Next
                offered = CType(f.Controls.Find("cmbExistingBookmarks", True)(0), ComboBox).Items.Cast(Of String).ToArray()
                Check(f, "rbtnNewDoc")
                canStart = CType(f.Controls.Find("btnOK", True)(0), Button).Enabled
                Click(f, "btnCancel")
            End Sub)
        Return Tuple.Create(offered, canStart)
    End Function

    Private Shared Sub Check(ByVal f As Form, ByVal name As String)
        CType(f.Controls.Find(name, True)(0), RadioButton).Checked = True
    End Sub

    Private Shared Sub PickDay(ByVal owner As Control, ByVal name As String, ByVal day As Date)
        Dim combo As DateTimePicker = CType(owner.Controls.Find(name, True)(0), DateTimePicker)
        combo.Value = day + combo.Value.TimeOfDay
    End Sub

    Private Shared Sub Click(ByVal f As Form, ByVal name As String)
        CType(f.Controls.Find(name, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Runs the command of the key once its tool is enabled (the tree's selection enables it after
    ''' New); the first shown form of the type name is answered by answer. The warning before a Word
    ''' exchange is one the user told not to show again.
    ''' </summary>
    Private Sub DoCommandAnswering(ByVal key As String, ByVal formName As String, ByVal answer As Action(Of Form), Optional ByVal fileAnswer As String = Nothing)
        Dim until As Date = Date.Now.AddSeconds(20)
        While Not OnWindowThread(Function() Manager.Menus.IsEnabled(key))
            If Date.Now > until Then Throw New InvalidOperationException(key & " stays disabled")
            Threading.Thread.Sleep(200)
        End While
        Dim answering As System.Windows.Forms.Timer = OnWindowThread(Function()
                                                                         GlobalDeclarations.Options.RecallWordCommunicationHint = True
                                                                         Return New System.Windows.Forms.Timer With {.Interval = 200}
                                                                     End Function)
        AddHandler answering.Tick,
            Sub()
                Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = formName AndAlso x.Visible)
                If f Is Nothing Then Return
                answering.Stop()
                answer(f)
            End Sub
        OnWindowThread(Function()
                           answering.Start()
                           Return True
                       End Function)
        Try
            DoCommand(key, fileAnswer)
        Finally
            OnWindowThread(Function()
                               answering.Dispose()
                               Return True
                           End Function)
        End Try
    End Sub
End Class
