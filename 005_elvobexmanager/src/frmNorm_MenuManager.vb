' Handles application-wide keyboard shortcuts, keeps the find text in step with its toolbar box,
' and manages the list of recently used structures. HandleGlobalKey maps key combinations to
' commands, form actions or list-control actions, and returns True only when it consumed the key.
' MRUManager holds a list in memory that it loads from Options.MRU on start and on configuration
' changes. When structures are opened it reorders or trims that list, and after each change it
' writes the string form back to Options.MRU. Project is a thin facade that forwards most members
' to the MainManager it wraps, and it can borrow a form while that manager has none.
Imports ICSharpCode.SharpZipLib

Imports Infragistics.Win.UltraWinToolbars

Imports elvobex.lib
Imports elvobex.lib.ex

Imports elvobex.manager.controls
Imports elvobex.manager.db


Partial Friend Class MenuManager

    Public FindWhatStr As String
    Protected WithEvents FindWhatTool As ComboBoxTool

    ''' <summary>
    ''' Values are distinct bits, so modifier sets combine with Or; for example Ctrl Or Shift is 3.
    ''' </summary>
    Public Enum mk As Integer
        None = 0
        Shift = 1
        Ctrl = 2
        Alt = 4
    End Enum

    ''' <summary>
    ''' Wird auch für die globalen Verknüpfungen (Tastaturkürzel) verwendet.
    ''' </summary>
    Public Function HandleGlobalKey(ByVal e As KeyEventArgs) As Boolean
        ' This combination only shows a sample error through the normal database error handler. It
        ' is checked before the UI and connection test and does not return, so processing
        ' continues.
        If IsKeyCombo(e, Keys.E, mk.Ctrl Or mk.Shift Or mk.Alt) Then
            StructureOperations.HandleDBException(New Exception("This is what an error message would look like if there were an error."), mm)
        End If
        ' Every shortcut below needs the full structure UI and an open connection; otherwise the
        ' key is reported as unhandled.
        If Not mm.FullStructureUiPresent OrElse Not mm.db.ConnectionOpen Then Return False


        ' Seitenwechsel in der Bildschirmansicht (Desktop & Explorer)
        If IsKeyCombo(e, Keys.Tab, mk.Ctrl) Then
            mm.Form.SwitchTab(False)
            Return True
        End If
        If IsKeyCombo(e, Keys.Tab, mk.Ctrl Or mk.Shift) Then
            mm.Form.SwitchTab(True)
            Return True
        End If

        ' Strukturwechsel
        If IsKeyCombo(e, Keys.Tab, mk.Ctrl Or mk.Alt) OrElse IsKeyCombo(e, Keys.F6, mk.Shift) Then
            mm.Form.SwitchPane()
            Return True

        ElseIf IsKeyCombo(e, Keys.L, mk.Ctrl Or mk.Shift Or mk.Alt) Then
            mm.StructureOperations.DoLockNodeForDebug()

        ElseIf IsKeyCombo(e, Keys.Delete, mk.None) AndAlso (mm.Form.ListTabControl.ContainsFocus AndAlso mm.Form.ActiveListControl IsNot Nothing AndAlso Not mm.Form.ActiveListControl.IsEditing AndAlso Not mm.UserAccess.ReadOnly) Then
            mm.Form.ActiveListControl.DoDelete()
            ' After deleting in a search list the key is still reported as unhandled, so it
            ' continues to the focused control.
            If TypeOf mm.Form.ActiveListControl Is SearchListControl Then Return False
            Return True

        ElseIf IsKeyCombo(e, Keys.P, mk.Ctrl Or mk.Shift Or mk.Alt) Then
            DoCommand("ID_Password", True)
            Return True
        ElseIf IsKeyCombo(e, Keys.A, mk.Ctrl Or mk.Shift Or mk.Alt) Then
            DoCommand("ID_MultilinkGlobal", True)
            Return True
        ElseIf IsKeyCombo(e, Keys.F12, mk.Shift) Then
            DoCommand("ID_FastAttachFileBox", True)
            Return True
        ElseIf IsKeyCombo(e, Keys.F9, mk.Ctrl) Then
            DoCommand("ID_NodeNewSub", True)
            Return True

        ElseIf IsKeyCombo(e, Keys.Up, mk.Ctrl) Then
            DoCommand("ID_MoveUp", True)
            Return True
        ElseIf IsKeyCombo(e, Keys.Down, mk.Ctrl) Then
            DoCommand("ID_MoveDown", True)
            Return True
        ElseIf IsKeyCombo(e, Keys.W, mk.Ctrl) Then
            mm.Form.ListTabControl.DoShowViewMenu()
            Return True

        ElseIf IsKeyCombo(e, Keys.K, mk.Ctrl) AndAlso IsEnabled("ID_MenuCategories") Then
            mm.ActiveStructureControl.DoShowCategoriesMenu()
            Return True
        ElseIf IsKeyCombo(e, Keys.T, mk.Ctrl) Then
            mm.Form.ActiveListControl.DoShowSendToMenu()
            Return True
        ElseIf IsKeyCombo(e, Keys.R, mk.Ctrl) Then
            DoCommand("ID_ShowSharedItems", True)
            Return True
        ElseIf IsKeyCombo(e, Keys.H, mk.Ctrl) Then
            mm.Form.ListTabControl.DoShowTabTemp("History")
            Return True
        ElseIf IsKeyCombo(e, Keys.H, mk.Ctrl Or mk.Shift) Then
            mm.Form.ListTabControl.DoShowTabTemp("ExtHistory")
            Return True
        ElseIf IsKeyCombo(e, Keys.H, mk.Ctrl Or mk.Shift Or mk.Alt) Then
            mm.Form.DetailControl.Editor.DoShowHtmlSource()
            Return True

        ElseIf IsKeyCombo(e, Keys.Zoom, mk.None) OrElse IsKeyCombo(e, Keys.Oemplus, mk.Ctrl) OrElse IsKeyCombo(e, Keys.Add, mk.Ctrl) Then
            ' Zoom acts only when the detail view is visible and uncovered, and the editor's
            ' result decides whether the key counts as handled. Otherwise the method goes on to
            ' the list shortcuts.
            If mm.Form.ShowDetailView AndAlso Not mm.Form.DetailControl.IsCovered Then
                Return mm.Form.DetailControl.Editor.ZoomIn()
            End If
        ElseIf IsKeyCombo(e, Keys.Zoom, mk.Shift) OrElse IsKeyCombo(e, Keys.OemMinus, mk.Ctrl) OrElse IsKeyCombo(e, Keys.Subtract, mk.Ctrl) Then
            If mm.Form.ShowDetailView AndAlso Not mm.Form.DetailControl.IsCovered Then
                Return mm.Form.DetailControl.Editor.ZoomOut()
            End If
        End If

        ' The remaining shortcuts depend on the kind of active list, so they are skipped when no
        ' list control is active.
        Dim lc As ListControl = mm.Form.ActiveListControl
        If lc IsNot Nothing Then
            If IsKeyCombo(e, Keys.Left, mk.Ctrl) OrElse IsKeyCombo(e, Keys.Left, mk.Ctrl Or mk.Shift) Then
                ' Ctrl+Left chooses its command by list type. The sibling list is excluded from
                ' the first test so that it reaches its own promote branch, and a memory list
                ' supplies its own attach command.
                If TypeOf lc Is DbListControl AndAlso Not TypeOf lc Is SiblingListControl Then
                    DoCommand("ID_GotoThis", True)
                    Return True
                ElseIf TypeOf lc Is MemoryListControl Then
                    DoCommand(DirectCast(lc, MemoryListControl).GetAttachCommandId, True)
                    Return True
                ElseIf TypeOf lc Is SiblingListControl Then
                    DoCommand("ID_PromoteNodes", True)
                    Return True
                Else
                    Return False
                End If

            ElseIf e.KeyCode = Keys.B OrElse e.KeyCode = Keys.M OrElse e.KeyCode = Keys.V OrElse e.KeyCode = Keys.Q Then
                ' Ctrl with B, M, V or Q only refreshes the paste menu state. No True is returned,
                ' so the key goes on to its normal handling.
                If (e.Modifiers And Keys.Control) = Keys.Control Then UpdatePasteMenu(False, mm.IsFocusOnList())

            ElseIf IsKeyCombo(e, Keys.Left, mk.Ctrl Or mk.Alt) OrElse IsKeyCombo(e, Keys.Left, mk.Ctrl Or mk.Shift Or mk.Alt) Then
                DoCommand("ID_Multilink", True)
                Return True
            ElseIf IsKeyCombo(e, Keys.Right, mk.Ctrl) Then
                DoCommand("ID_DemoteNodes", True)
                Return True

            ElseIf IsKeyCombo(e, Keys.Return, mk.None) Then
                If mm.IsFocusOnList Then
                    ' In a search list, Enter opens the document only after a search has started,
                    ' so before that the key stays with the search control.
                    If Not TypeOf lc Is SearchListControl OrElse CType(lc, SearchListControl).SearchControl.SearchStarted Then
                        lc.DoOpenAttachedDoc(False)
                        Return True
                    End If
                ElseIf mm.IsFocusOnTree Then
                    mm.ActiveStructureControl.EmulateDoubleClick()
                    Return True
                End If
            ElseIf e.KeyCode = Keys.BrowserBack Then
                DoCommand("ID_Back", True)
                Return True
            ElseIf e.KeyCode = Keys.BrowserForward Then
                DoCommand("ID_Forward", True)
                Return True
            End If
        End If

        ' Den Explorer bevorzugt im Listenfocus haben. Rausgekommen beim F2-Problem
        If IsKeyCombo(e, Keys.F2, mk.None) AndAlso mm.IsFocusOnList AndAlso lc IsNot Nothing AndAlso TypeOf lc Is MemoryListControl Then
            Dim mlc As MemoryListControl = CType(lc, MemoryListControl)
            If mlc.ListType = MemoryListControl.ListEnum.Explorer Then
                mlc.DoRename()
            End If
        End If
    End Function
#Region "Combobox mit suchtext"
    Private Sub FindWhatTool_ToolValueChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs)
        ' Keeps the public find text equal to the toolbar box content after every change.
        FindWhatStr = CType(FindWhatTool, TextBoxTool).Text
    End Sub
#End Region

#Region "combobox recently used documents"
    Public Delegate Sub CommandTriggeredEventHandler(ByVal commandId As String)
    Protected Class CommandParam
        Public Cmd As Object
        Public FireCommandTriggered As Boolean
    End Class
    Private Sub RecentDocsTool_ToolValueChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs)
        mm.Form.UpdateRecentDocToolAppearance(CType(e.Tool, ComboBoxTool))
    End Sub


#End Region



End Class

''' <summary>
''' Verwaltet die "Zuletzt benutzt"-Liste.
''' </summary>
Friend Class MRUManager
    Protected mm As MainManager

    ''' <summary>
    ''' Index 0 is the newest entry, and adding keeps the list at most MRUMax long.
    ''' </summary>
    Protected MRU As List(Of MruEntry)
    ''' <summary>
    ''' Stays zero until StartApp is handled.
    ''' </summary>
    Protected MRUMax As Integer
    Public Sub New()
        MRU = New List(Of MruEntry)
    End Sub
    ''' <summary>
    ''' Liefert die "Zuletzt benutzt"-Liste als .NET-Liste mit Elementen vom Typ MruEntry.
    ''' </summary>
    Public Function GetList() As List(Of MruEntry)
        Return Me.MRU
    End Function
    ''' <summary>
    ''' Synchronisiert die MRU-Liste des Mru-Managers mit der übergebenen Liste.
    ''' </summary>
    Public Sub SetListString(ByVal list As IList)
        ' Replaces the whole list. Entries that cannot be parsed are dropped, and no length limit
        ' is applied here.
        MRU.Clear()
        For i As Integer = 0 To list.Count - 1
            Dim entry As MruEntry = MruEntry.FromString(CStr(list(i)))
            If entry IsNot Nothing Then
                MRU.Add(entry)
            End If
        Next
    End Sub
    ''' <summary>
    ''' With remove False, an existing entry moves to the top and a new one is inserted at the top.
    ''' With remove True, an existing entry is deleted and an unknown one is ignored. Either way the
    ''' result is stored back to Options.MRU.
    ''' </summary>
    Public Sub AddToMRU(ByVal poi As ProjectManager.ProjectOpenInfo, Optional ByVal name As String = Nothing, Optional ByVal remove As Boolean = False)
        If poi Is Nothing Then Exit Sub

        Dim entry As MruEntry = New MruEntry(poi, name)
        Dim DuplicateLocation As Integer = CheckForDuplicateMRU(entry)
        If DuplicateLocation <> -1 Then
            If remove Then
                MRU.RemoveAt(DuplicateLocation)
            Else
                ReorderMRUList(entry, DuplicateLocation)
            End If

        ElseIf Not remove Then
            AddMRUListElement(entry)
        End If

        Options.MRU = GetStringList()
    End Sub
    Private Function CheckForDuplicateMRU(ByVal entry As MruEntry) As Integer
        'gets Index of Any Duplicate MRU...returns -1 if no duplicate
        Dim s As String = entry.ToString
        If s Is Nothing Then Return -1

        For i As Integer = 0 To MRU.Count - 1
            If MRU(i) Is Nothing Then Continue For
            ' Entries match by their string form, ignoring case, so the same path in different
            ' letter case counts as one entry.
            If s.Equals(MRU(i).ToString, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function
    Private Sub AddMRUListElement(ByVal entry As MruEntry)
        MRU.Insert(0, entry)
        ' Example: with MRUMax 5 and five entries, adding a sixth inserts it at index 0 and drops
        ' the oldest entry at index 5.
        If (MRU.Count > MRUMax) Then MRU.RemoveAt(MRU.Count - 1)
    End Sub
    Private Sub ReorderMRUList(ByVal DuplicateMRU As MruEntry, ByVal DuplicateLocation As Integer)
        MRU.RemoveAt(DuplicateLocation)
        MRU.Insert(0, DuplicateMRU)
    End Sub
    ''' <summary>
    ''' Erzeugt eine String-Liste aus allen Einträgen der MRU-Liste unter Verwendung von `MruEntry`.ToString.
    ''' </summary>
    ''' <returns>Die Stringliste.</returns>
    Public Function GetStringList() As ArrayList
        Dim res As New ArrayList
        For Each entry As MruEntry In MRU
            res.Add(entry.ToString)
        Next
        Return res
    End Function
    Public Function GetMRUMax() As Integer
        Return MRUMax
    End Function
    Public Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type


            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
                ' StartApp stores the manager and loads both the list and its limit; a
                ' configuration change reloads only the list.
                SetListString(Options.MRU)
                MRUMax = AppOptions.MruMax

            Case NfEvent.EventTypeEnum.ConfigChange
                SetListString(Options.MRU)
        End Select
    End Sub
    Public Class MruEntry
        Public Soi As ProjectManager.ProjectOpenInfo
        Public Name As String

        Public Sub New(ByVal poi As ProjectManager.ProjectOpenInfo, Optional ByVal name As String = Nothing)
            Me.Soi = poi
            ' Only server entries keep a display name; for file entries the name argument is
            ' discarded.
            If TypeOf poi Is ServerManager.ServerOpenInfo Then
                Me.Name = name
            End If
        End Sub
        Public Overrides Function ToString() As String
            If TypeOf Soi Is ServerManager.ServerOpenInfo Then
                ' A server entry is written as asterisk, server string, asterisk, name, while a
                ' file entry is the plain string. FromString tells them apart by the leading
                ' asterisk.
                Return "*" & Soi.ToString & "*" & Name
            Else
                Return Soi.ToString
            End If
        End Function

        Public Shared Function FromString(ByVal value As String) As MruEntry
            Dim ret As New MruEntry(Nothing, Nothing)
            If String.IsNullOrEmpty(value) Then Return Nothing
            Try
                If value.StartsWith("*") Then
                    ' The last asterisk splits off the name, so the name cannot contain one while
                    ' the server part may. Example: *abc*Home gives idx 4, name Home and server
                    ' string abc. A lone asterisk makes Substring throw, which is caught and
                    ' yields Nothing.
                    Dim idx As Integer = value.LastIndexOf("*")
                    ret.Name = value.Substring(idx + 1)
                    Dim soiStr As String = value.Substring(1, idx - 1)
                    ret.Soi = ServerManager.ServerOpenInfo.FromString(soiStr)
                Else
                    ret.Soi = ProjectFileManager.FileOpenInfo.FromString(value)
                End If
                ' Unparseable open info rejects the entry, so SetListString skips it.
                If ret.Soi Is Nothing Then
                    Return Nothing
                End If
                Return ret
            Catch ex As Exception
                AppServices.DebugDisplayException(Nothing, ex, NormDebug, False, Nothing, True)
                Return Nothing
            End Try
        End Function

    End Class

End Class

Friend Class Project
    Inherits NfObject

    Protected myBorrowedGui As MainForm
    ReadOnly Property ProgressUI() As IProgressUI
        Get
            ' Returns a progress object that does nothing when no form is available, so callers
            ' need not test for Nothing.
            If Gui Is Nothing Then
                Return New EmptyProgressUI
            Else
                Return Gui.ProgressUI
            End If
        End Get
    End Property
    ReadOnly Property Gui() As MainForm
        Get
            ' The manager's own form wins, and the borrowed form is used only while the manager
            ' has none.
            Return If(mm.Form, myBorrowedGui)
        End Get
    End Property
    ReadOnly Property Db() As DbMain
        Get
            Return mm.db
        End Get
    End Property
    Public Function OpenStructure(ByVal poi As ProjectManager.ProjectOpenInfo) As Boolean
        ' Forces opening into the current window. Success means the manager returned a non-Nothing
        ' result.
        poi.NewWindow = False
        Dim ret As MainManager = mm.OpenProject(poi, Nothing)
        Return ret IsNot Nothing
    End Function
    Public Function CloseStructure() As Boolean
        Return mm.CloseStructure()
    End Function
    Public ReadOnly Property HasOwnGui
        Get
            Return mm.HasGui
        End Get
    End Property
    ''' <summary>
    ''' Informationen über Backups, Autosave etc in der INI-Datei der Struktur: /// Zukunftsmusik
    ''' </summary>
    Public ReadOnly Property StructOptions() As ProjectOptions
        Get
            Return mm.ProjectOpts
        End Get
    End Property
    Public ReadOnly Property CurrentPoi() As ProjectManager.ProjectOpenInfo
        Get
            Return mm.CurrentPoi
        End Get
    End Property
    Public ReadOnly Property StructureManager()
        Get
            Return mm.ActiveStructureManager
        End Get
    End Property
    Friend Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp

            Case NfEvent.EventTypeEnum.StartDB

            Case NfEvent.EventTypeEnum.FinishDB

            Case NfEvent.EventTypeEnum.FinishApp


        End Select

    End Sub
    ''' <summary>
    ''' Drops the borrowed form, so Gui reports only the manager's own form, or Nothing.
    ''' </summary>
    Public Sub UseYourOwnGuiNowLikeABigBoy()
        myBorrowedGui = Nothing
    End Sub
    Public Sub LendGui(ByVal value As MainForm)
        myBorrowedGui = value
    End Sub
    Public ReadOnly Property ServerManager() As ServerManager
        Get
            Return mm.ServerManager
        End Get
    End Property
    Public ReadOnly Property ProjectFileManager() As ProjectFileManager
        Get
            Return mm.ProjectFileManager
        End Get
    End Property
    Public Sub New(ByVal mm As MainManager)
        Me.mm = mm
    End Sub
    Public ReadOnly Property OwnGuiManager() As MainManager
        Get
            ' Without its own GUI the getter ends without a Return and yields Nothing.
            If HasOwnGui Then Return mm
        End Get
    End Property
    Public ReadOnly Property StructureOperations() As StructureOperations
        Get
            Return mm.StructureOperations
        End Get
    End Property
    Public ReadOnly Property DocOperations() As DocOperations
        Get
            Return mm.DocOperations
        End Get
    End Property
    Public Sub Dispose()
        ' Disposing only finishes the manager's UI through Close.
        Close()
    End Sub
    Public Sub Close()
        mm.FinishAppUI()
    End Sub
    Public Sub Show()
        AppMain.Hub.ShowProject(Me, mm)
    End Sub
    Public ReadOnly Property UserAccess() As UserAccessClass
        Get
            Return mm.UserAccess
        End Get
    End Property
    Public ReadOnly Property IsStructureLoaded() As Boolean
        Get
            Return mm.IsProjectLoaded
        End Get
    End Property
End Class
