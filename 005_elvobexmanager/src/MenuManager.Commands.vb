Option Compare Text

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports elvobex.lib
Imports elvobex.manager.controls
Imports elvobex.manager.GlobalDeclarations

''' <summary>
''' The menus and toolbars of one main window: the commands' captions, icons and enable reasons
''' (InitTools), their enabled state by reason (EnableTools), the command queue that every
''' command goes through (DoCommand, WorkCommandQ, DoQueuedCommand) and the global keys
''' (HandleGlobalKey).
''' </summary>
Partial Friend Class MenuManager

    ''' <summary>
    ''' Raised for each command that is run with fireCommandTriggered (before it runs).
    ''' </summary>
    Public Event CommandTriggered As CommandTriggeredEventHandler

    ''' <summary>
    ''' The context menus of the tree and of the lists (ID_PopMenuTree, ID_PopMenuItems).
    ''' </summary>
    Protected contextMenuTree As PopupMenuTool
    Protected contextMenuList As PopupMenuTool
    ''' <summary>
    ''' Set once InitTools has set up every tool.
    ''' </summary>
    Protected myIsInitialized As Boolean
    ''' <summary>
    ''' Whether each enable reason holds, by its index (EnableReasonEnum, 0 to Tier3 - 1). A reason
    ''' holds until it is disabled; Never never holds.
    ''' </summary>
    Protected myReasons(EnableReasonEnum.Tier3 - 1) As Boolean
    ''' <summary>
    ''' The enable reasons of each tool that InitTool set up, by tool key.
    ''' </summary>
    Protected myToolReasons As New Dictionary(Of String, EnableReasonEnum())
    ''' <summary>
    ''' The clipboard data and the place (list or tree) the paste commands were last set for.
    ''' </summary>
    Protected myPasteData As IDataObject
    Protected myPasteInList As Boolean

    Public Sub New()
        [Lock] = New CountingSwitch
        CommandQ = New Queue(Of CommandParam)
        For i As Integer = 0 To myReasons.Length - 1
            myReasons(i) = True
        Next
        myReasons(EnableReasonEnum.Never) = False
    End Sub

#Region " Events "
    ''' <summary>
    ''' StartApp: takes the main window's toolbars; StartDB and FinishDB: enables the commands
    ''' of an open structure; ConfigChange: adapts the tools to the options.
    ''' </summary>
    Public Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
                Form = mm.Form
                Toolbars = Form.ToolBars
                FindWhatTool = CType(Toolbars.Tools("ID_FindWhat"), ComboBoxTool)
                EnableLicenseTools()
                EnableTools(EnableReasonEnum.PdfViewerInstalled, Not Util.IsBlank(apps.AppAcrobat.GetPdfViewerPath()))
                ' The Send To menu holds the entries of the user's Send To folder (ID_SendToItem1...).
                InfragisticsHelper.PopulateSendToMenu(CType(Toolbars.Tools("ID_SendToMenu"), PopupMenuTool))
                EnableBackupTools()
                InitDb(False)
            Case NfEvent.EventTypeEnum.StartDB
                ' The structure's own licence may grant or take away what the program licence does.
                EnableLicenseTools()
                InitDb(True)
                UpdatePasteMenu(True, False)
            Case NfEvent.EventTypeEnum.FinishDB
                InitDb(False)
            Case NfEvent.EventTypeEnum.ConfigChange
                EnableBackupTools()
            Case NfEvent.EventTypeEnum.FinishApp
                CommandQ.Clear()
        End Select
    End Sub

    ''' <summary>
    ''' Sets the reasons that the licence decides: editing the structure, adding references,
    ''' several users, the server, new structures.
    ''' </summary>
    Protected Sub EnableLicenseTools()
        With mm.UserAccess
            EnableTools(EnableReasonEnum.EditStructLicense, .EditStructureLicense)
            EnableTools(EnableReasonEnum.AddRefLicense, .AddReferenceLicense)
            EnableTools(EnableReasonEnum.MultiUserLicense, .MultiUser)
            EnableTools(EnableReasonEnum.SqlServer, .SqlServer)
            EnableTools(EnableReasonEnum.AllowNew, .AllowCreateNew)
        End With
    End Sub

    ''' <summary>
    ''' Sets the reasons of the backup commands: the backup folder (of the options, else the
    ''' temporary folder) exists, and holds a backup (a structure file).
    ''' </summary>
    Protected Sub EnableBackupTools()
        Dim folder As String = mm.ProjectFileManager.GetBackupFolder()
        Dim folderExists As Boolean = Not Util.IsBlank(folder) AndAlso IO.Directory.Exists(folder)
        EnableTools(EnableReasonEnum.reBackupFolderExists, folderExists)
        EnableTools(EnableReasonEnum.reBackupExists, folderExists AndAlso IO.Directory.GetFiles(folder, "*" & GlobalDefaultSuffix).Length > 0)
    End Sub

    Private Sub Toolbars_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles Toolbars.ToolClick
        DoCommand(e.Tool.Key, True)
    End Sub

    ''' <summary>
    ''' The value of a box in the toolbars changed: the find text (ID_FindWhat) or the chosen
    ''' recent document (ID_RecentDocs).
    ''' </summary>
    Private Sub Toolbars_ToolValueChanged(ByVal sender As Object, ByVal e As ToolEventArgs) Handles Toolbars.ToolValueChanged
        Select Case e.Tool.Key
            Case "ID_FindWhat"
                FindWhatTool_ToolValueChanged(sender, e)
            Case "ID_RecentDocs"
                RecentDocsTool_ToolValueChanged(sender, e)
        End Select
    End Sub
#End Region

#Region " Commands "
    ''' <summary>
    ''' Queues a command (a tool key, or a COM command) and runs the queue once the window has
    ''' started (StartupComplete); fireCommandTriggered raises CommandTriggered for it.
    ''' </summary>
    Public Sub DoCommand(ByVal cmd As Object, ByVal fireCommandTriggered As Boolean)
        Dim c As New CommandParam
        c.Cmd = cmd
        c.FireCommandTriggered = fireCommandTriggered
        CommandQ.Enqueue(c)
        If mm.StartupComplete Then WorkCommandQ()
    End Sub

    ''' <summary>
    ''' Runs the queued commands, in order, unless a command is running already.
    ''' </summary>
    Public Sub WorkCommandQ()
        If [Lock].Active Then Return
        Do While CommandQ.Count > 0
            DoQueuedCommand()
        Loop
    End Sub

    Protected Sub FireCommandTriggered(ByVal cmd As String)
        RaiseEvent CommandTriggered(cmd)
    End Sub

    ''' <summary>
    ''' Runs a command that came through COM in the structure it is for (or the application's).
    ''' </summary>
    Protected Sub HandleComCommand(ByVal cmd As COM.NormApp.ComCommand)
        If cmd.ComStructure IsNot Nothing Then
            cmd.ComStructure.HandleCommand(cmd)
        Else
            AppMain.Hub.ComObject.HandleCommand(cmd)
        End If
    End Sub

    ''' <summary>
    ''' Whether the tool of the key is enabled (a key without a tool counts as enabled).
    ''' </summary>
    Public Function IsEnabled(ByVal key As String) As Boolean
        If Not Toolbars.Tools.Exists(key) Then Return True
        Return Toolbars.Tools(key).SharedProps.Enabled
    End Function

    ''' <summary>
    ''' Whether the key event is the key with exactly the modifiers (mk flags).
    ''' </summary>
    Public Function IsKeyCombo(ByVal e As KeyEventArgs, ByVal key As Keys, ByVal modifiers As mk) As Boolean
        If e.KeyCode <> key Then Return False
        Dim pressed As mk = mk.None
        If e.Shift Then pressed = pressed Or mk.Shift
        If e.Control Then pressed = pressed Or mk.Ctrl
        If e.Alt Then pressed = pressed Or mk.Alt
        Return pressed = modifiers
    End Function
#End Region

#Region " Tools "
    ''' <summary>
    ''' Sets up the tool of the key: its caption, its icon (an Icon or an Image; Nothing: none)
    ''' and the reasons that must all hold for it to be enabled (Nothing: always enabled).
    ''' </summary>
    Protected Sub InitTool(ByVal key As String, ByVal caption As String, Optional ByVal icon As Object = Nothing, _
                           Optional ByVal reason1 As EnableReasonEnum? = Nothing, Optional ByVal reason2 As EnableReasonEnum? = Nothing, _
                           Optional ByVal reason3 As EnableReasonEnum? = Nothing, Optional ByVal reason4 As EnableReasonEnum? = Nothing, _
                           Optional ByVal reason5 As EnableReasonEnum? = Nothing, Optional ByVal reason6 As EnableReasonEnum? = Nothing, _
                           Optional ByVal reason7 As EnableReasonEnum? = Nothing)
        Dim tool As ToolBase = Toolbars.Tools(key)
        tool.SharedProps.Caption = caption
        tool.SharedProps.AppearancesSmall.Appearance.Image = icon

        Dim reasons As New List(Of EnableReasonEnum)
        For Each reason As EnableReasonEnum? In New EnableReasonEnum?() {reason1, reason2, reason3, reason4, reason5, reason6, reason7}
            If reason.HasValue AndAlso Not reasons.Contains(reason.Value) Then reasons.Add(reason.Value)
        Next
        myToolReasons(key) = reasons.ToArray()
        UpdateToolEnabled(key)
    End Sub

    ''' <summary>
    ''' Sets whether a reason holds, and enables or disables every tool whose reasons then all
    ''' hold or not. The reasons are indexes, not flags: several at once go as an array.
    ''' </summary>
    Public Sub EnableTools(ByVal reason As EnableReasonEnum, ByVal enable As Boolean)
        EnableTools(New EnableReasonEnum() {reason}, enable)
    End Sub

    ''' <summary>
    ''' Sets whether each of the reasons holds, then enables or disables the tools that depend on
    ''' them.
    ''' </summary>
    Public Sub EnableTools(ByVal reasons() As EnableReasonEnum, ByVal enable As Boolean)
        Dim changed As New List(Of EnableReasonEnum)
        For Each reason As EnableReasonEnum In reasons
            If myReasons(reason) <> enable Then
                myReasons(reason) = enable
                changed.Add(reason)
            End If
        Next
        If changed.Count = 0 Then Return
        For Each entry As KeyValuePair(Of String, EnableReasonEnum()) In myToolReasons
            For Each reason As EnableReasonEnum In entry.Value
                If changed.Contains(reason) Then
                    UpdateToolEnabled(entry.Key)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Enables the tool of the key when all its reasons hold.
    ''' </summary>
    Protected Sub UpdateToolEnabled(ByVal key As String)
        Dim enable As Boolean = True
        For Each reason As EnableReasonEnum In myToolReasons(key)
            If Not myReasons(reason) Then enable = False
        Next
        Dim props As SharedProps = Toolbars.Tools(key).SharedProps
        If props.Enabled <> enable Then props.Enabled = enable
    End Sub

    ''' <summary>
    ''' Shows the commands of an open structure (the MainBar) when expand, else only those that
    ''' need none (the MiniBar: New, Open, Quit).
    ''' </summary>
    Public Sub ExpandMenu(ByVal expand As Boolean)
        BeginToolbarsUpdate()
        Try
            Toolbars.Toolbars("MiniBar").Visible = Not expand
            Toolbars.Toolbars(MainForm.MainBarKey).Visible = expand
            EnableBackupTools()
        Finally
            Toolbars.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the tools that depend on the open structure: writing to it, and the authoring
    ''' commands, which show while ID_AuthoringShow is checked and authoring is allowed.
    ''' </summary>
    Protected Sub InitDb(ByVal connectionOpen As Boolean)
        UpdatingGlobalTools = True
        Try
            EnableTools(EnableReasonEnum.DbWritable, connectionOpen AndAlso Not mm.UserAccess.ReadOnly)

            Dim authoring As Boolean = connectionOpen AndAlso mm.UserAccess.AllowAuthoring
            EnableTools(EnableReasonEnum.ModeAuthoring, authoring)
            Dim showAuthoring As StateButtonTool = CType(Toolbars.Tools("ID_AuthoringShow"), StateButtonTool)
            If Not authoring Then showAuthoring.Checked = False
            For Each key As String In New String() {"ID_AuthoringConvert", "ID_AuthoringExchangeItems", "ID_AuthoringUpdateCreate", "ID_AuthoringUpdateExecute"}
                ToolSetVisible(key, showAuthoring.Checked)
            Next
        Finally
            UpdatingGlobalTools = False
        End Try
    End Sub

    ''' <summary>
    ''' Starts a batch of toolbar changes (the toolbars are not redrawn until EndToolbarsUpdate).
    ''' </summary>
    Public Sub BeginToolbarsUpdate()
        Toolbars.BeginUpdate()
    End Sub

    ''' <summary>
    ''' Ends a batch of toolbar changes; initTools first sets up every tool (InitTools).
    ''' </summary>
    Public Sub EndToolbarsUpdate(ByVal initTools As Boolean)
        Try
            If initTools AndAlso Not myIsInitialized Then Me.InitTools()
        Finally
            Toolbars.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the shared caption of the tool of the key.
    ''' </summary>
    Public Sub ToolSetCaption(ByVal key As String, ByVal caption As String)
        Toolbars.Tools(key).SharedProps.Caption = caption
    End Sub

    ''' <summary>
    ''' Shows or hides the tool of the key.
    ''' </summary>
    Public Sub ToolSetVisible(ByVal key As String, ByVal visible As Boolean)
        Toolbars.Tools(key).SharedProps.Visible = visible
    End Sub

    Public Shared Function GetDefaultableBoolean(ByVal value As Boolean) As DefaultableBoolean
        If value Then Return DefaultableBoolean.True
        Return DefaultableBoolean.False
    End Function

    ''' <summary>
    ''' Enables the paste commands by what the clipboard holds (inList: for the list's paste
    ''' commands, forceRefresh: reads the clipboard again).
    ''' </summary>
    Public Sub UpdatePasteMenu(ByVal forceRefresh As Boolean, ByVal inList As Boolean)
        If Not mm.IsProjectLoaded Then Return

        Dim data As IDataObject
        Try
            data = Clipboard.GetDataObject()
        Catch ex As Exception
            ' The clipboard is held by another program: the commands stay as they are.
            Return
        End Try
        If Not forceRefresh AndAlso data Is myPasteData AndAlso inList = myPasteInList Then Return
        myPasteData = data
        myPasteInList = inList

        Dim hasData As Boolean = data IsNot Nothing AndAlso data.GetFormats().Length > 0
        ' Nodes come from the window whose nodes are on the clipboard, and go where the user may
        ' edit (as for cutting: the list or the structure).
        Dim mayEdit As Boolean = If(inList, mm.UserAccess.EditList, mm.UserAccess.EditStructure)
        Dim hasNodes As Boolean = hasData AndAlso mayEdit AndAlso data.GetDataPresent(ClipboardClass.NodesFormat) _
                                  AndAlso AppMain.Hub.GetClipboardOwner() IsNot Nothing
        EnableTools(EnableReasonEnum.ClipboardHasData, hasData)
        EnableTools(EnableReasonEnum.ClipboardHasNodes, hasNodes)
        EnableTools(EnableReasonEnum.ClipboardHasCopyNodes, hasNodes AndAlso Not ClipboardClass.IsCutData(data))
        EnableTools(EnableReasonEnum.ClipboardHasNfHyperlinks, hasData AndAlso data.GetDataPresent(ClipboardClass.NodesHyperlinkFormat))
        EnableTools(EnableReasonEnum.ClipboardInternalOp, hasNodes AndAlso mm.Clipboard.IsInternalData(data))
        EnableTools(EnableReasonEnum.ClipboardStructure, hasNodes AndAlso mm.StructureOperations.GetSourceType(data) = SourceType.Structure)
    End Sub

    ''' <summary>
    ''' Offers the paste commands in the list's context menu (the sibling list) or not.
    ''' </summary>
    Public Sub EnablePasteMenu(ByVal enable As Boolean)
        For Each key As String In New String() {"ID_PasteNodes", "ID_PasteNodesSub", "ID_PasteMenu"}
            contextMenuList.Tools(key).InstanceProps.Visible = GetDefaultableBoolean(enable)
        Next
    End Sub

    ''' <summary>
    ''' Fills the categories menu afresh: no category (CB_0), the built-in categories (CB_id),
    ''' the custom icons (CC_key, read with the structure) and the categories options.
    ''' </summary>
    Public Sub PopulateCategoriesMenu()
        Dim menu As PopupMenuTool = CType(Toolbars.Tools("ID_MenuCategories"), PopupMenuTool)
        menu.Tools.Clear()
        Dim categories As New List(Of CategoriesClass.Category)(AppMain.BuiltinCategories.OrderedList)
        categories.AddRange(mm.Categories.ByKey.Values)
        categories.Insert(0, CategoriesClass.Category.BlankCategory)
        For Each c As CategoriesClass.Category In categories
            Dim key As String = If(c.IsBuiltin, "CB_" & c.Id, "CC_" & c.Key)
            If Not Toolbars.Tools.Exists(key) Then Toolbars.Tools.Add(New ButtonTool(key))
            Toolbars.Tools(key).SharedProps.Caption = c.DisplayName
            Toolbars.Tools(key).SharedProps.AppearancesSmall.Appearance.Image = If(c.Icon Is Nothing, Nothing, c.Icon.GetImage(IconStruct.IconFlavourEnum.Normal))
            menu.Tools.AddTool(key).InstanceProps.IsFirstInGroup = c.StartNewGroup
        Next
        menu.Tools.AddTool("ID_CategoriesOptions").InstanceProps.IsFirstInGroup = True
    End Sub
#End Region

End Class
