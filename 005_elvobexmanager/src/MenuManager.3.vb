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

    Public Sub New()
        [Lock] = New CountingSwitch
        CommandQ = New Queue(Of CommandParam)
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
            Case Else
                Throw New NotImplementedException()
        End Select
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
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Sets whether reasons (Or-ed EnableReasonEnum values) hold, and enables or disables every
    ''' tool whose reasons then all hold or not.
    ''' </summary>
    Public Sub EnableTools(ByVal reasons As EnableReasonEnum, ByVal enable As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Shows the commands of an open structure in the menus (expand) or only those that need
    ''' none.
    ''' </summary>
    Public Sub ExpandMenu(ByVal expand As Boolean)
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Sets the tools that depend on the open structure (database mode, authoring).
    ''' </summary>
    Protected Sub InitDb(ByVal connectionOpen As Boolean)
        Throw New NotImplementedException()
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
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Offers the paste commands in the list's context menu (the sibling list) or not.
    ''' </summary>
    Public Sub EnablePasteMenu(ByVal enable As Boolean)
        Throw New NotImplementedException()
    End Sub
#End Region

End Class
