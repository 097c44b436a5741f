' Runs a DDE service that accepts execute strings of the form "name=value;name=value", optionally
' prefixed with "norm:", and acts on them in the main application. OnExecute answers the client at
' once and moves the work to a worker thread. That thread waits until an active main window has
' finished starting, parses the string into a DdeInfo, and runs ProcessDdeInfo on that window's
' GUI thread. The commands open or activate a project (and can jump to a node), attach a reference
' to the active window, or start a new window. Option Compare Text makes string comparisons and
' Select Case matching case-insensitive.
Option Compare Text

Imports NDde.Server
Imports System.Runtime.InteropServices
Imports elvobex.lib
Imports elvobex.manager.languages
Imports elvobex.manager.deployment

Partial Friend Class DdeServerClass
    Inherits DdeServer

    ''' <summary>
    ''' Registers the service under ServiceName with its own message loop, and sets the encoding to
    ''' the system default code page before Register makes the service reachable.
    ''' </summary>
    Public Sub New()
        MyBase.New(ServiceName, New NDde.Advanced.DdeMessageLoop())
        Context.Encoding = System.Text.Encoding.Default
        Me.Register()
    End Sub

    Public Const ServiceName As String = "NormMgr4"

    ''' <summary>
    ''' Values of the "cmd" key that ProcessDdeInfo matches; ParseCommand lowercases the incoming
    ''' value first.
    ''' </summary>
    Public Const CmdLaunchNew As String = "launchnew"
    Public Const CmdAttach As String = "attach"
    Public Const CmdAttachList As String = "attachlist"
    Public Const CmdAttachNode As String = "attachtree"

    ''' <summary>
    ''' Holds the parsed fields of one command; StructureID, NodeID and ItemGUID are inherited from
    ''' HyperlinkInfo.
    ''' </summary>
    Public Class DdeInfo
        Inherits HyperlinkInfo
        Public Cmd As String
        Public InstanceID As Integer
        Public FilePath As String       ' Cannot set StructID and filepath at same time
        Public Params As String
        Public Doc As String
        Public Title As String
        Public DocType As DocTypeEnum = DocTypeEnum.DocType_Unknown
        Public Target As String
        Public TargetType As TargetTypeEnum = TargetTypeEnum.None
    End Class

    ''' <summary>
    ''' Parse the command string
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Protected Function ParseCommand(ByVal cmd As String) As DdeInfo

        Dim result As New DdeInfo()
        If cmd Is Nothing Then cmd = ""
        ' Strips an optional "norm:" prefix in any case, so "NORM:cmd=attach" becomes
        ' "cmd=attach".
        If cmd.Length >= 5 AndAlso LCase(Left(cmd, 5)) = "norm:".ToLower Then
            cmd = Right(cmd, Len(cmd) - 5)
        End If
        ' Each ';' piece is split on '='. The first part is the name and the last part is the
        ' value, so "a=b=c" yields name "a" and value "c", and a piece with no '=' uses the same
        ' text for both. Empty pieces match no Case and are ignored.
        Dim [paramArray]() As String = Split(cmd, ";")
        Dim i As Integer
        For i = LBound([paramArray]) To UBound([paramArray])
            Dim helpArray() As String = Split([paramArray](i), "=")
            Dim name As String = Trim(helpArray(LBound(helpArray)))
            Dim value As String = Trim(helpArray(UBound(helpArray)))
            With result
                Select Case LCase(name)
                    Case "cmd" 'launchnew,attachlist,attach(,attachtree)
                        .Cmd = LCase$(value)
                    Case "inst"
                        'Instance ID
                        .InstanceID = Val(value)
                    Case "file"
                        'File name
                        .FilePath = value
                    Case "struct"
                        ' struct id
                        .StructureID = value
                    Case "node"
                        ' node id
                        .NodeID = CInt(Val(value))
                    Case "item"
                        ' Norm ROM item GUID
                        .ItemGUID = New GuidString(value)
                    Case "params"
                        ' Params
                        .Params = UnmaskString(value)
                    Case "path"
                        ' Dokument (complete path)
                        .Doc = value
                    Case "title"
                        .Title = value
                    Case "target"
                        .Target = value
                    Case "targettype"
                        ' Val returns a Double, which is converted implicitly to the enum; text
                        ' that is not a number gives 0.
                        .TargetType = Val(value)
                    Case "doctype"
                        .DocType = Val(value)
                End Select
            End With
        Next
        Return result

    End Function

    ''' <summary>
    ''' Returns Processed immediately so the DDE client is not blocked while the command waits for a
    ''' ready window. The delegate is passed as the async state so the callback can call EndInvoke
    ''' on it.
    ''' </summary>
    <NonGuiThread()> _
    Protected Overloads Overrides Function OnExecute(ByVal conversation As NDde.Server.DdeConversation, ByVal cmd As String) As NDde.Server.DdeServer.ExecuteResult

        Dim del As New OnExecuteAsyncDelegate(AddressOf Me.OnExecuteAsync)
        Call del.BeginInvoke(conversation, cmd, AddressOf OnExecuteAsyncDone, del)
        Return ExecuteResult.Processed

    End Function

    Private Delegate Sub OnExecuteAsyncDelegate(ByVal conversation As NDde.Server.DdeConversation, ByVal cmd As String)

    ''' <summary>
    ''' EndInvoke rethrows any exception from OnExecuteAsync; here it is reported through the debug
    ''' display instead of being lost.
    ''' </summary>
    Private Sub OnExecuteAsyncDone(ByVal ar As IAsyncResult)
        Try
            CType(ar.AsyncState, OnExecuteAsyncDelegate).EndInvoke(ar)
        Catch ex As Exception
            AppServices.DebugDisplayException(Nothing, ex, NormDebug, False, Nothing, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the command on the GUI thread of the active window, once a window exists and has
    ''' finished starting (as COM commands wait in NormApp.DoCommandOnMainThread).
    ''' </summary>
    <NonGuiThread()> _
    Private Sub OnExecuteAsync(ByVal conversation As NDde.Server.DdeConversation, ByVal cmd As String)
        Try
            Dim m As MainManager = AppMain.Hub.ActiveMainManager
            ' Polls every 10 ms and reads ActiveMainManager again on each pass, because the active
            ' manager can appear or change while the application is starting.
            Do While m Is Nothing OrElse m.Form Is Nothing OrElse Not m.Form.IsHandleCreated OrElse Not m.StartupComplete
                Threading.Thread.Sleep(10)
                m = AppMain.Hub.ActiveMainManager
            Loop
            Dim result As MainManager = Nothing
            ' Parsing happens on the worker thread. Form.Invoke then runs ProcessDdeInfo
            ' synchronously on the GUI thread that owns the form.
            m.Form.Invoke(New ProcessDDECommandDelegate(AddressOf ProcessDdeInfo), ParseCommand(cmd), result)
        Catch ex As Exception
            AppServices.DebugDisplayException(Nothing, ex, NormDebug, False, Nothing, True)
        End Try
    End Sub

    ''' <summary>
    ''' Escapes the backslash first so the escapes added for ';' and '=' are not escaped again;
    ''' "a;b=c\d" becomes "a\1b\2c\3d".
    ''' </summary>
    Public Shared Function MaskString(ByVal s As String) As String
        If s Is Nothing Then Return Nothing
        Return s.Replace("\", "\3").Replace(";", "\1").Replace("=", "\2")
    End Function

    ''' <summary>
    ''' Reverses MaskString and replaces "\3" last. For example, the masked form "\31" of an
    ''' original "\1" comes back as "\1" and is not turned into ";".
    ''' </summary>
    Public Shared Function UnmaskString(ByVal s As String) As String
        If s Is Nothing Then Return Nothing
        Return s.Replace("\2", "=").Replace("\1", ";").Replace("\3", "\")
    End Function

    Private Delegate Function ProcessDDECommandDelegate(ByVal parameters As DdeInfo, ByRef mainManager As MainManager) As Boolean
    ''' <summary>
    ''' Active manager that the attach commands add the reference to.
    ''' </summary>
    Protected mm As MainManager
    Protected Function ProcessDdeInfo(ByVal parameters As DdeInfo, Optional ByRef mainManager As MainManager = Nothing) As Boolean

        Try
            With parameters
                ' A command with no cmd key is treated as open.
                If .Cmd = "" Then
                    .Cmd = "open"
                End If
                If Not String.IsNullOrEmpty(.StructureID) Then .StructureID = elvobex.lib.Util.UnmaskURL(.StructureID)
                Select Case .Cmd
                    Case "open"
                        ' Bring existing MainMngr to front
                        ' Select the node here if the window is already open.
                        Dim poi As ProjectManager.ProjectOpenInfo
                        Dim mainMgr As MainManager

                        ' StructureID takes precedence over FilePath. For both kinds, NewWindow is
                        ' set to False below so that LoadOrActivate can reuse a window that is
                        ' already open.
                        If .StructureID <> "" Then
                            poi = ProjectManager.PoiFromStructId(.StructureID)
                        ElseIf .FilePath <> "" Then
                            Dim foi As New ProjectFileManager.FileOpenInfo()
                            foi.FilePath = .FilePath
                            foi.NewWindow = True
                            poi = foi
                            'Warning: Using a PathProject here doesn't work as expected.
                            'On Errors the file-path has to be returned.
                        End If

                        If Not poi Is Nothing Then
                            poi.NewWindow = False
                            poi.StructureUniqueName = .StructureID
                            mainMgr = AppMain.Hub.LoadOrActivate(poi)
                        End If

                        ' If no window was loaded or activated, searches for the structure by id,
                        ' using the location hint from the open info when one was built.
                        If mainMgr Is Nothing AndAlso _
                               (Not String.IsNullOrEmpty(.StructureID)) Then

                            Dim locationHint As String = Nothing
                            If poi IsNot Nothing Then
                                locationHint = poi.GetLocationHint()
                            End If

                            mainMgr = ProjectManager.LookForAndOpenStructureById(.StructureID, locationHint)

                        End If
                        ' Returns True even when nothing could be opened, leaving mainManager as
                        ' Nothing.
                        If mainMgr Is Nothing Then Return True

                        ' Before jumping to the node, shows the hyperlink-settings prompt if
                        ' needed.
                        If .NodeID <> 0 Then
                            CheckForHyperlinkSettings(mainMgr.Form)
                            ' for backwards compat
                            mainMgr.ComObject.InternalGotoNode(Nothing, .NodeID)
                        End If
                        mainManager = mainMgr
                        Return True
                    ' The three attach commands differ only in two flags: "attach" sets the first,
                    ' "attachtree" sets the second, and "attachlist" sets neither.
                    Case CmdAttachList, CmdAttachNode, CmdAttach
                        mm = AppMain.Hub.ActiveMainManager
                        If mm Is Nothing Then
                            Return True
                        End If
                        ' Insert the body command text to the actual node.
                        mm.ComObject.InternalAddReference( _
                                                elvobex.manager.COM.NormApp.ProviderEnum.Unknown, _
                                          .DocType, _
                                          .Doc, _
                                          .TargetType, _
                                          .Target, _
                                          Nothing, _
                                          "", _
                                          "", _
                                          elvobex.manager.COM.NormApp.TextFormatEnum.PlainText, _
                                          True, _
                                          False, _
                                          .Cmd = CmdAttach, _
                                          .Cmd = CmdAttachNode, _
                                          elvobex.manager.COM.NormApp.ProviderEnum.Unknown, _
                                          "")
                        Return True
                    ' Starts a new window, with NormParams turning the unmasked params string into
                    ' its argument array.
                    Case CmdLaunchNew.ToLower
                        ' New instance wanted
                        mainManager = AppMain.Hub.StartNewWindow( _
                            NormParams.MakeParamArray(.Params))
                        Return True
                End Select
                ' An unrecognised command returns False.
                Return False
            End With
        Catch ex As Exception
            ' After a reported exception, the function falls through and returns the default value
            ' False.
            AppServices.DebugDisplayException(Nothing, ex, NormDebug, False, Nothing, True)
        End Try
    End Function
    ''' <summary>
    ''' Prompts only when no Office setting is enabled; choosing OK opens the user configuration
    ''' dialog.
    ''' </summary>
    Public Shared Sub CheckForHyperlinkSettings(ByVal ownerForm As System.Windows.Forms.Form)
        If UserConfigClass.IsAnyOfficeSettingEnabled(ownerForm) = False Then
            If MessageBoxForm.DoDialog(ownerForm, Languages.Languages.GetString("DlgHyperlinkSettingInfo"), MessageBoxButtons.OKCancel, MessageBoxIcon.Information, Languages.Languages.GetString("DlgHyperlinkSettingTitle"), _
                    Options.RecallHyperlinkInfo, DialogResult.Cancel, False) = DialogResult.OK Then
                UserConfigForm.DoDialog(ownerForm)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses and processes a command synchronously on the caller's thread. Returns the resulting
    ''' manager when processing reports True, and Nothing otherwise.
    ''' </summary>
    Public Function ProcessDdeCommand(ByVal cmd As String) As MainManager

        Dim result As MainManager
        If ProcessDdeInfo(ParseCommand(cmd), result) Then Return result

    End Function

End Class
