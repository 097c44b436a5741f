' A Windows Forms control for picking a document from a history list, setting its target type,
' target, title and date, and returning these as a DocInfoManager. LoadHistoryList fills
' RecentDocsCombo from AttachUiManager.DocHistory in reverse order, keeps only entries matching
' the filter regex, and gives the same ValueList to the toolbar's "ID_RecentDocs" combo. Picking
' an entry sets AttachUiManager.CurrentDoc, and events raised by AttachUiManager update the
' selection, target and target type. The list first loads on paint once mm exists. Option Compare
' Text makes every = and <> string test below case-insensitive.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars

Namespace controls
Partial Class AttachControl
    Inherits NfControl

    'Events
    Protected IgnoreEvents As Boolean
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public ReadOnly Property IsModal() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive its events; it is only assigned
    ''' inside LoadHistoryList, so no events arrive before the first load.
    ''' </summary>
    Protected WithEvents AttachUiManager As AttachUiManager
    ''' <summary>
    ''' Set at the end of a completed LoadHistoryList so that OnPaint stops reloading on every
    ''' repaint.
    ''' </summary>
    Protected HistoryListLoaded As Boolean
    ''' <summary>
    ''' When Nothing, no filtering is applied; otherwise it is built from the filter text by
    ''' CreateFileRegExp.
    ''' </summary>
    Protected myFilter As Regex
    ''' <summary>
    ''' Snapshot of the previously shown document, used by UpdateRecentDocSelection to decide
    ''' whether the target types must be rebuilt.
    ''' </summary>
    Protected prevDI As DocInfoManager

    'Resources
    Protected Const StdTargetNone As String = "<NONE>"
    Protected Const StdTargetCreate As String = "<CREATE>"

    ''' <summary>
    ''' Captured by SetInfo; GetInfo writes the provider and source path back only while the
    ''' selected document path still equals origPath.
    ''' </summary>
    Protected sourceProvider As GlobalDeclarations.ProviderEnum
    Protected sourcePath As String
    Protected origPath As String

    './Externe Schnittstellen, Fernsteuerung
    Private Sub DocOps_UpdateRecentDocs() Handles AttachUiManager.UpdateRecentDocs
        LoadHistoryList()
    End Sub
    ''' <summary>
    ''' Target type is only overwritten when nonzero and the target only when nonempty, so the
    ''' current UI values otherwise stay as they are.
    ''' </summary>
    Public Sub SetInfo(ByVal di As DocInfoManager) 'set the values for target, datum, title, etc. from a DocInfoManager
        sourceProvider = di.SourceProviderID
        sourcePath = di.SourcePath
        origPath = di.DocPath
        If di.TargetType <> 0 Then TargetTypeCombo.Text = di.TargetTypeString
        If di.Target <> "" Then TargetBox.Text = di.Target
        If di.AddDate = Nothing Then
            DateBox.Value = Nothing
        Else
            DateBox.Value = di.AddDate
        End If
    End Sub
    Public Function GetInfo() As DocInfoManager
        Dim DI As DocInfoManager
        ' Starts from the selected history entry, or a new DocInfoManager when none is selected,
        ' then overlays the values from the UI.
        DI = GetCurrentDI.CreateClone(False)
        DI.TargetType = TargetTypeCombo.Value
        DI.Target = TargetBox.Text
        ' A blank or whitespace target forces TargetType 0, the value SetInfo treats as having no
        ' target type.
        If DI.Target Is Nothing OrElse DI.Target.Trim = "" Then
            DI.TargetType = 0
        End If
        DI.SpecialDisplayName = TitleBox.Text
        If DateBox.Value Is Nothing Then
            DI.AddDate = Nothing
        Else
            DI.AddDate = DateBox.Value
        End If
        ' If the user picked a different document than the one given to SetInfo, the clone keeps
        ' its own source values.
        If elvobex.lib.Util.NormalizePath(DI.DocPath) = elvobex.lib.Util.NormalizePath(origPath) Then
            DI.SourcePath = sourcePath
            DI.SourceProviderID = sourceProvider
        End If
        Return DI
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            ' A failing load is only traced, so painting goes on; HistoryListLoaded stays False
            ' and the next paint tries again.
            If Not Me.DesignMode AndAlso Not HistoryListLoaded Then LoadHistoryList()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
        MyBase.OnPaint(e)
    End Sub

    Public Sub RefreshCurrentDoc()
        LoadHistoryList()
    End Sub
    Protected Sub LoadHistoryList()
        ' Before mm is assigned there is nothing to load, and HistoryListLoaded stays False.
        If Me.DesignMode OrElse mm Is Nothing Then Exit Sub
        AttachUiManager = mm.DocOperations.DocListManager.AttachUiManager
        With RecentDocsCombo
            .Items.Clear()
            Dim DI As DocInfoManager
            Dim VLI As ValueListItem
            Dim i As Integer
            ' Walks from last to first: with history A, B, C and no filter, the list shows C, B,
            ' A.
            For i = AttachUiManager.DocHistory.Count - 1 To 0 Step -1
                DI = CType(AttachUiManager.DocHistory(i), DocInfoManager)
                VLI = AttachUiManager.DItoVLI(DI)

                ' The filter is matched against the display text, whereas InternalShowCurrentDoc
                ' matches it against DocName.
                If myFilter Is Nothing OrElse myFilter.IsMatch(VLI.DisplayText) Then .Items.Add(VLI)
            Next
            UpdateRecentDocSelection()
            ' If only free text or nothing is selected after syncing, the first listed item is
            ' selected and sent to AttachUiManager.CurrentDoc.
            If TypeOf .Value Is String Or .Value Is Nothing Then
                If .Items.Count > 0 Then
                    .Value = .Items(0)
                    HistorySelChangeNotify()
                End If
            End If
        End With
        ' Both combos share the list, so the toolbar shows the same filtered items.
        CType(mm.Form.ToolBars.Tools("ID_RecentDocs"), ComboBoxTool).ValueList = RecentDocsCombo.Items.ValueList
        HistoryListLoaded = True
    End Sub
    Public Sub SetFilter(ByVal newFilter As String)
        FilterCombo.Text = newFilter
        InternalSetFilter(newFilter)
    End Sub
    Protected Sub InternalSetFilter(ByVal newFilter As String)
        ' The list is reloaded at once so the new filter takes effect.
        myFilter = elvobex.lib.Util.CreateFileRegExp(newFilter)
        LoadHistoryList()
    End Sub
    Protected Sub LoadStrings()
        AddDocButton.Text = elvobex.manager.languages.Languages.GetString("AttachControlButton")
        DateLabel.Text = elvobex.manager.languages.Languages.GetString("AttachControlDate")
        DocumentLabel.Text = elvobex.manager.languages.Languages.GetString("AttachControlDoc")
        FilterLabel.Text = elvobex.manager.languages.Languages.GetString("AttachControlFilter")
        TargetLabel.Text = elvobex.manager.languages.Languages.GetString("AttachControlTarget")
        TitleLabel.Text = elvobex.manager.languages.Languages.GetString("AttachControlTitle")
    End Sub
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                LoadStrings()
        End Select
    End Sub
    Private Sub FilterCombo_AfterExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterCombo.AfterCloseUp, FilterCombo.AfterExitEditMode
        InternalSetFilter(FilterCombo.Text)
    End Sub
    Private Sub AddDocButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDocButton.Click
        ' The filter is cleared first so that a newly chosen document is not hidden from the list.
        SetFilter("")
        AttachUiManager.DoManualChooseDoc()
    End Sub
    Protected Function GetCurrentDI() As DocInfoManager
        Dim DI As DocInfoManager = Nothing
        Try
            ' Any failure here, such as no selected item, is swallowed, and a new DocInfoManager
            ' is returned instead, so callers never receive Nothing.
            DI = RecentDocsCombo.SelectedItem.DataValue
        Catch ex As Exception

        End Try
        If DI Is Nothing Then DI = New DocInfoManager(mm)
        Return DI
    End Function

    Private Sub HistorySelChangeNotify()
        ' Only real list entries are forwarded; typed text or an empty value leaves CurrentDoc
        ' unchanged.
        If TypeOf RecentDocsCombo.Value Is DocInfoManager Then AttachUiManager.CurrentDoc = CType(RecentDocsCombo.Value, DocInfoManager)
    End Sub

    Private Sub RecentDocsCombo_AfterCloseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecentDocsCombo.AfterCloseUp
        HistorySelChangeNotify()
    End Sub

    Private Sub RecentDocsCombo_AfterExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecentDocsCombo.AfterExitEditMode
        HistorySelChangeNotify()
    End Sub

    Private Sub DocOps_CurrentTargetChanged(ByVal origin As Object) Handles AttachUiManager.CurrentTargetChanged
        ' Changes this control raised itself are skipped; IgnoreEvents is raised while the box is
        ' updated.
        If origin Is Me Then Exit Sub
        IgnoreEvents = True
        SetTargetBox(AttachUiManager.CurrentDoc.Target)
        IgnoreEvents = False
    End Sub

    Private Sub DocOps_CurrentTargetTypeChanged(ByVal origin As Object) Handles AttachUiManager.CurrentTargetTypeChanged
        If origin Is Me Then Exit Sub
        IgnoreEvents = True
        TargetTypeCombo.Value = CInt(AttachUiManager.CurrentDoc.TargetType)
        IgnoreEvents = False
    End Sub

    Protected Sub InternalShowCurrentDoc()
        Dim DI As DocInfoManager = AttachUiManager.CurrentDoc
        With RecentDocsCombo
            ' A document without a global path clears the selection; with a filter, the text is
            ' only set when DocName matches, otherwise the previous text stays.
            If String.IsNullOrEmpty(DI.GlobalDocPath) Then
                .Value = ""
            Else
                If .Items.Count > 0 Then
                    If myFilter Is Nothing Then
                        .Text = AttachUiManager.CurrentDoc.ToString
                    ElseIf myFilter.IsMatch(DI.DocName) Then
                        .Text = AttachUiManager.CurrentDoc.ToString
                    End If
                Else
                    .Value = ""
                End If
            End If
        End With
    End Sub

    Private Sub UpdateRecentDocSelection() Handles AttachUiManager.UpdateRecentDocSelection
        InternalShowCurrentDoc()
        Dim di As DocInfoManager = GetCurrentDI()
        ' Compares paths ignoring case: re-selecting the same document keeps the chosen target
        ' type, while another provider or path rebuilds the types and resets them to the first.
        If prevDI Is Nothing OrElse di.ProviderID <> prevDI.ProviderID OrElse String.Compare(di.DocPath, prevDI.DocPath, True) <> 0 Then InitTargetTypes()
        prevDI = di.CreateClone(True)
        ' Falls back to DocName when there is no display name.
        If di.DisplayName <> "" Then
            TitleBox.Value = di.DisplayName
        Else
            TitleBox.Value = di.DocName
        End If
    End Sub

    Protected Sub InitTargetTypes()
        Dim DI As DocInfoManager = GetCurrentDI()
        Dim parent As elvobex.manager.apps.IApplication = DI.DocApplication
        ' The available target types come from the document's application.
        Dim TargetTypes() As Integer = parent.GetTargetTypes
        Dim vli As ValueListItem
        TargetTypeCombo.BeginUpdate()
        TargetTypeCombo.Items.Clear()
        For Each TargetType As Integer In TargetTypes
            vli = New ValueListItem
            vli.DataValue = TargetType
            vli.DisplayText = elvobex.manager.DocOperations.GetTargetTypeName(parent, CType(TargetType, GlobalDeclarations.TargetTypeEnum))
            TargetTypeCombo.Items.Add(vli)
        Next
        ' With no target types the whole target row is hidden.
        If TargetTypes.Length = 0 Then
            TargetTypeCombo.Visible = False
            TargetBox.Visible = False
            TargetLabel.Visible = False
        Else
            ' With exactly one type the dropdown button is drawn fully transparent, as there is
            ' nothing to choose; the first type is always preselected.
            If TargetTypes.Length = 1 Then TargetTypeCombo.ButtonAppearance.AlphaLevel = 0 Else TargetTypeCombo.ButtonAppearance.AlphaLevel = 255
            TargetTypeCombo.Visible = True
            TargetBox.Visible = True
            TargetLabel.Visible = True
            TargetTypeCombo.SelectedItem = TargetTypeCombo.Items(0)
        End If
        TargetTypeCombo.EndUpdate()
    End Sub

    Protected Sub SetTargetBox(ByVal newItem As String)
        ' Rebuilding the types resets the type selection to the first entry before the text is
        ' set.
        InitTargetTypes()
        Dim DI As DocInfoManager = AttachUiManager.CurrentDoc
        ' Nothing or a blank target shows the "<NONE>" placeholder.
        If newItem Is Nothing OrElse newItem.Trim = "" Then
            TargetBox.Text = StdTargetNone
        Else
            TargetBox.Text = newItem
        End If
        DI = Nothing
    End Sub

    Private Sub FilterCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FilterCombo.KeyPress
        ' Enter applies the filter, as leaving edit mode or closing the dropdown does.
        If e.KeyChar = ControlChars.Cr Then
            InternalSetFilter(FilterCombo.Text)
        End If
    End Sub

    Private Sub AttachControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Restricts the combo's value to items in its list.
        Me.RecentDocsCombo.LimitToList = True
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub RecentDocsCombo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecentDocsCombo.ValueChanged
        ' The combo's background mirrors the colour of the selected item's appearance.
        If Not Me.RecentDocsCombo.SelectedItem Is Nothing Then RecentDocsCombo.Appearance.BackColor = RecentDocsCombo.SelectedItem.Appearance.BackColor
    End Sub
End Class
End Namespace
