' Drives the search panel that sits above a search result list: it gathers the typed text and the
' option boxes into one call to the list's write cursor and then retitles the active list tab with
' the text and the hit count. Option and text edits all funnel into OnSearchChanged, which clears
' the started flag that StartSearch sets, so SearchStarted tells whether the current input has
' been run. The list control must be handed in through SetListControl and DB is only filled on the
' StartApp event. StartSearch also needs SetSearchStartNode beforehand whenever a search should be
' limited to one branch. With text comparison on, the string equality tests below ignore case.
Option Compare Text

Imports elvobex.manager.db
Imports elvobex.lib
Imports elvobex.lib.util
Imports elvobex.manager.db.Search
Imports elvobex.manager.languages
Imports elvobex.manager.controls.ListControl.ListModesEnum
Imports mHelpers = elvobex.manager.modHelpers

Namespace controls
Friend Class SearchControl
    Inherits NfControl

    '#######################################
    '###  Events
    '#######################################

#Region "Controls Events"

#Region "search"

    ''' <summary>
    ''' Enter (character code 13) starts a search only when the field holds more than blanks, so an
    ''' empty Enter never reaches StartSearch.
    ''' </summary>
    Private Sub FindWhatEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FindWhatEdit.KeyPress
        If (Asc(e.KeyChar) = 13) And FindWhatEdit.Text.Trim <> "" Then
            StartSearch()
        End If
    End Sub
    Private Sub StartSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Search.Click
        StartSearch()
    End Sub
    Private Sub NewSearchTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewSearchTab.Click
        ' Asks the active structure control to open a fresh search tab; both arguments are passed
        ' as False.
        mm.ActiveStructureControl.DoSearch(False, False)
    End Sub

#Region "search_options"

    ''' <summary>
    ''' Keeps at least one of the structure data and documents boxes ticked by re-checking the one
    ''' just cleared. The ref-list and date-range options only make sense for structure data, so
    ''' they are enabled only while it is ticked.
    ''' </summary>
    Private Sub SearchOptionStructuredata_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionStructuredata.CheckedChanged

        OnSearchChanged()
        ' Re-checking here raises this handler again, which then sees the box ticked and enables
        ' the dependent options.
        If Not SearchOptionStructuredata.Checked AndAlso Not SearchOptionDocuments.Checked Then
            SearchOptionStructuredata.Checked = True
        End If
        If SearchOptionStructuredata.Checked Then
            SearchOptionFindInRefList.Enabled = True
            SearchOptionFindInDateRange.Enabled = True
        Else
            SearchOptionFindInRefList.Enabled = False
            SearchOptionFindInDateRange.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the structure data handler: clearing documents while structure data is also clear
    ''' re-checks documents, so a search never has neither target.
    ''' </summary>
    Private Sub SearchOptionDocuments_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionDocuments.CheckedChanged
        OnSearchChanged()
        If Not SearchOptionDocuments.Checked AndAlso Not SearchOptionStructuredata.Checked Then
            SearchOptionDocuments.Checked = True
        End If

        If Options.SearchEngine = SearchEngineTypeEnum.JetEngine Then
        End If
    End Sub
    ''' <summary>
    ''' Repeats the reason tooltip that LoadStrings attached to this label, as a message box.
    ''' </summary>
    Private Sub SearchDocumentsDisabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDocumentsDisabled.Click
        AppServices.MsgBox2(mm.Form, SearchListToolTipManager.GetUltraToolTip(SearchDocumentsDisabled).ToolTipText, MsgBoxStyle.Exclamation, Nothing)

    End Sub
    ''' <summary>
    ''' The date pickers follow the date-range box, so a range is only editable when it will be
    ''' used.
    ''' </summary>
    Private Sub SearchOptionFindInDateRange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionFindInDateRange.CheckedChanged
        OnSearchChanged()
        If (SearchOptionFindInDateRange.Checked = True) Then
            FromDate.Enabled = True
            ToDate.Enabled = True
        Else
            FromDate.Enabled = False
            ToDate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' When the structure data handler disables the date-range box, the pickers must switch off too
    ''' even though the box may still be ticked. Requiring both Enabled and Checked keeps them in
    ''' step with the box in every combination.
    ''' </summary>
    Private Sub SearchOptionFindInDateRange_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchOptionFindInDateRange.EnabledChanged
        If (SearchOptionFindInDateRange.Enabled = True) AndAlso SearchOptionFindInDateRange.Checked Then
            FromDate.Enabled = True
            ToDate.Enabled = True

        Else
            FromDate.Enabled = False
            ToDate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' For StartApp and StartDB the base handler runs before this control's own work; for every
    ''' other event it runs afterwards. StartApp wires DB to the shared database and applies
    ''' styling, FinishApp drops DB and the cursor again.
    ''' </summary>
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        Dim skipBaseEventHandling As Boolean

        If (ev.Type = NfEvent.EventTypeEnum.StartApp) Or (ev.Type = NfEvent.EventTypeEnum.StartDB) Then
            skipBaseEventHandling = True
        End If

        If (skipBaseEventHandling) Then
            MyBase.HandleEvent(ev)
        End If

        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                DB                          =   mm.db
                mm.Form.EnableStyling(Me)
                mm.Form.InboxControlStyler.ApplyAppStyling   =   CType(0, Infragistics.Win.AppStyling.Runtime.ApplyAppStyling)

            Case NfEvent.EventTypeEnum.FinishApp
                DB                          =   Nothing
                Me.Cursor                   =   Nothing

        End Select

        If (Not skipBaseEventHandling) Then
            MyBase.HandleEvent(ev)
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
#End Region
#End Region

#End Region
    '#######################################
    '###   public declarations & properties
    '#######################################

#Region "public_declarations_and_properties"

#Region "event_declaration"

    ''' <summary>
    ''' Called by every option, date and text change handler, so SearchStarted drops back to False
    ''' as soon as the input differs from the last search.
    ''' </summary>
    Protected Sub OnSearchChanged()
        mySearchStarted = False
    End Sub
#End Region

    ''' <summary>
    ''' Zero means no branch restriction; any other value makes StartSearch search only this node
    ''' and the nodes below it.
    ''' </summary>
    Private SearchStartNodeID As Integer = 0
    ''' <summary>
    ''' Set after the first PerformSearch call and never reset here, so it tells whether any search
    ''' has run on this control.
    ''' </summary>
    Private SearchPerformed_i As Boolean = False

#Region "read_access_properties"
    ''' <summary>
    ''' Holds the trimmed text after apostrophes have been doubled, or "%" for a date-only search,
    ''' not the raw field text.
    ''' </summary>
    Protected searchStr As String
    Protected DB As DbMain
    Protected mySearchStarted As Boolean
    Public ReadOnly Property SearchStarted() As Boolean
        Get
            Return mySearchStarted
        End Get
    End Property
    Protected myListControl As ListControl
    Public ReadOnly Property SearchString() As String
        Get
            Return searchStr
        End Get
    End Property
    ''' <summary>
    ''' Filled by StartSearch from searchStr split at single spaces; two spaces in a row give an
    ''' empty entry.
    ''' </summary>
    Protected searchWordsArray() As String
    Public ReadOnly Property SearchWords() As String()
        Get
            Return searchWordsArray
        End Get
    End Property
    ''' <summary>
    ''' Returns the list handed to SetListControl; StartSearch uses it for the cursor and the
    ''' after-search call, so it must be set before the first search.
    ''' </summary>
    Public ReadOnly Property [ListControl]() As SearchListControl
        Get
            Return myListControl
        End Get
    End Property
	Public Sub SetListControl(ctrl As ListControl)
		myListControl	=	ctrl
	End Sub
    Public ReadOnly Property SearchPerformed() As Boolean
        Get
            Return SearchPerformed_i
        End Get
    End Property
#End Region
#Region "other"

    Public Function SetFocusOnSearchField() As Boolean
        Return FindWhatEdit.Focus()
    End Function
    Public Sub SetSearchStartNode(ByVal value As Integer)
        SearchStartNodeID = value
    End Sub
    Public Function GetSearchStartNode() As Object
        Return SearchStartNodeID
    End Function
#End Region
#End Region

    '#######################################
    '###   protected declarations
    '#######################################

#Region "protected_declarations"

#Region "read_access_properties"
#End Region
#Region "methods"
#Region "application_logic"
    ''' <summary>
    ''' Fills every caption and tooltip from the language tables, by number or by key. For the
    ''' search service engine it also checks, in order, user full-text rights, indexing access to
    ''' the document folder and whether indexing runs there. The first failing check disables the
    ''' documents option and shows the label with a tooltip naming that reason, so only one reason
    ''' is ever shown.
    ''' </summary>
    Protected Sub LoadStrings()
        SearchOptionAllWords.Text = Languages.GetString(743)
        SearchOptionMinOneWord.Text = Languages.GetString(744)
        SearchOptionExactPhrase.Text = Languages.GetString(745)
        SearchOptionWholeWords.Text = Languages.GetString(748)
        SearchOptionStructuredata.Text = Languages.GetString("SearchTabOptionStructuredata")
        SearchOptionDocuments.Text = Languages.GetString("SearchTabOptionDocuments")
        FindInLabel.Text = Languages.GetString("SearchTabFindInText")
        FindWhatLabel.Text = Languages.GetString(746)
        Search.Text = Languages.GetString(749)
        NewSearchTab.Text = Languages.GetString(750)
        SearchDocumentsDisabled.Text = Languages.GetString("NoDocSearchLabel")

        SearchOptionFindInRefList.Text = Languages.GetString("SearchTabOptionFindInRefList")
        FromDateLabel.Text = Languages.GetString("FromText")
        ToDateLabel.Text = Languages.GetString("ToText")
        lbTimeSpan.Text = Languages.GetString("SearchTabTimespan")

        If (Options.SearchEngine = SearchEngineTypeEnum.MSSearchServiceAPI) Then
            If mm.UserAccess.AllowFullTextSearch = False Then
                SearchOptionDocuments.Enabled = False
                SearchDocumentsDisabled.Visible = True
                Me.SearchListToolTipManager.SetUltraToolTip(SearchDocumentsDisabled, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("NoDocSearchTipText4"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
            ElseIf DbMain.IndexingService.AccessAllowed(mm.DocOperations.DocFolder) = False Then
                SearchOptionDocuments.Enabled = False
                SearchDocumentsDisabled.Visible = True
                Me.SearchListToolTipManager.SetUltraToolTip(SearchDocumentsDisabled, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("NoDocSearchTipText1"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
            ElseIf DbMain.IndexingService.IsRunning(mm.DocOperations.DocFolder) = False Then
                SearchOptionDocuments.Enabled = False
                SearchDocumentsDisabled.Visible = True
                Me.SearchListToolTipManager.SetUltraToolTip(SearchDocumentsDisabled, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("NoDocSearchTipText2"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
            End If
        ElseIf Options.SearchEngine = SearchEngineTypeEnum.JetEngine Then
        End If
        ' These tooltips are set for every engine, after the documents availability checks.
        Me.SearchListToolTipManager.SetUltraToolTip(SearchOptionAllWords, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString(1021), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(SearchOptionMinOneWord, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString(1022), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(SearchOptionExactPhrase, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString(1023), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(SearchOptionWholeWords, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString(1024), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(SearchOptionDocuments, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("tt_search_indocs"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(SearchOptionFindInDateRange, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("tt_search_date"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(FromDateLabel, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("tt_search_date"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(FromDate, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("tt_search_date"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(ToDateLabel, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("tt_search_date"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(ToDate, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString("tt_search_date"), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))

        Me.SearchListToolTipManager.SetUltraToolTip(Search, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString(1025), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
        Me.SearchListToolTipManager.SetUltraToolTip(NewSearchTab, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(Languages.GetString(1026), Infragistics.Win.ToolTipImage.Info, "", Infragistics.Win.DefaultableBoolean.True))
    End Sub

#End Region
#Region "layout"
	''' <summary>
	''' The base OnLoad runs first, then the panel colour is chosen: a fixed grey-beige without app
	''' styling, the parent's colour with it. Captions are loaded last, once the tooltip manager is
	''' configured, because LoadStrings attaches tooltips through it.
	''' </summary>
	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
		MyBase.OnLoad(e)

        If (AppMain.UsingAppStyling = False) Then
            Panel.BackColor	=	Color.FromArgb(231, 229, 225)
        Else
            Panel.BackColor =   Me.Parent.BackColor
        End If

		Me.SearchListToolTipManager.AutoPopDelay			=	0
		Me.SearchListToolTipManager.InitialDelay			=	1
		Me.SearchListToolTipManager.DisplayStyle			=	Infragistics.Win.ToolTipDisplayStyle.Default

        LoadStrings()
	End Sub
#End Region
#End Region
#End Region

#Region "Control Events"

    ''' <summary>
    ''' Builds all search parameters from the controls and runs them through the list's write
    ''' cursor. The started flag is set before any check, so even an empty search that exits early
    ''' counts as started. The Finally block hides the hourglass on every path, including the early
    ''' Exit Sub and any exception.
    ''' </summary>
    Public Sub StartSearch()
        Dim quotedSearchStr As String
        Dim searchOpt As GlobalDeclarations.nfSearchOptEnum
        Dim searchIn As GlobalDeclarations.nfSearchInOptEnum
        Dim searchWholeWord As Boolean
        Dim searchDateRangeCriteria As SearchDateRange = Nothing
        Dim searchWithContent As Boolean = True
        Dim searchNodeIDList As NodeIdList = Nothing
        mySearchStarted = True
        searchStr = FindWhatEdit.Text.Trim
        Try
            AppServices.HourglassShow()

            '### For SearchString Replace("'", "''") is necessary to insert apostrophe (single quotes) in MS SQL SEARCH.
            '### Example lionel's punch contains apostrophe. Therefore replace with lionel''s punch.
            searchStr = searchStr.Replace("'", "''")

            quotedSearchStr = searchStr

            ' Empty text with no date range means nothing to search. Empty text with a date range
            ' becomes the wildcard "%", so every record in the range matches.
            If searchStr = "" And Not SearchOptionFindInDateRange.Checked Then
                Exit Sub
            ElseIf (searchStr = "") And SearchOptionFindInDateRange.Checked Then
                searchStr = "%"
                quotedSearchStr = searchStr
            ElseIf (mm.db.IsFileConnection) Then
                '### Mark all characters which has particular meaning for Text-Cursors with at least one backslash.
                '### In erter to differentiate between quotes inside of words and quotes as part of a marker 
                '### search string quote characters that are at the start or end of words will be masked by a backslash 
                '### and not backslash pair 
                quotedSearchStr = elvobex.manager.db.Cursor.MaskSearchStringForJETSQL(searchStr)
            End If

            ' Maps the three mutually exclusive word options to And, Or and Like; the whole-word
            ' flag is read separately.
            If (SearchOptionAllWords.Checked) Then
                searchOpt = GlobalDeclarations.nfSearchOptEnum.And
            ElseIf (SearchOptionMinOneWord.Checked) Then
                searchOpt = GlobalDeclarations.nfSearchOptEnum.Or
            ElseIf (SearchOptionExactPhrase.Checked) Then
                searchOpt = GlobalDeclarations.nfSearchOptEnum.Like
            End If
            searchWholeWord = SearchOptionWholeWords.Checked
            ' Both boxes ticked gives nodes_docs. The final Else falls back to nodes, although the
            ' checkbox handlers keep at least one box ticked.
            If SearchOptionStructuredata.Checked And Not SearchOptionDocuments.Checked Then
                searchIn = GlobalDeclarations.nfSearchInOptEnum.nodes
            ElseIf Not SearchOptionStructuredata.Checked And SearchOptionDocuments.Checked Then
                searchIn = GlobalDeclarations.nfSearchInOptEnum.docs
            ElseIf SearchOptionStructuredata.Checked And SearchOptionDocuments.Checked Then
                searchIn = GlobalDeclarations.nfSearchInOptEnum.nodes_docs
            Else
                searchIn = GlobalDeclarations.nfSearchInOptEnum.nodes
            End If

            ' Ref-list and date filters only apply to structure data; a documents-only search
            ' keeps searchWithContent True and passes no date range.
            If SearchOptionStructuredata.Checked Then
                searchWithContent = Me.SearchOptionFindInRefList.Checked
                If Me.SearchOptionFindInDateRange.Checked Then
                    ' The picker values are joined to a time as text and parsed back with CDate.
                    ' This makes the range run from midnight of the start day to 23:59:59 of the
                    ' end day. For 3 to 5 March, records from all three days fall inside,
                    ' including late on the 5th.
                    searchDateRangeCriteria = New SearchDateRange(CDate(FromDate.Value + " " + TimeSerial(0, 0, 0)), CDate(ToDate.Value + " " + TimeSerial(23, 59, 59)))
                End If
            End If

            ' Always False here, so each search runs fresh rather than narrowing the previous
            ' result.
            Dim filterListByLastResult As Boolean = False
            ' The branch list starts with the start node itself, and GetNodeIDsInBranch adds the
            ' rest of the branch to it. With no start node, Nothing is passed instead of a list.
            If Me.SearchStartNodeID <> 0 Then
                searchNodeIDList = New NodeIdList()
                searchNodeIDList.Add(SearchStartNodeID)
                mm.Form.db.TreeModel.GetNodeIDsInBranch(SearchStartNodeID, searchNodeIDList)
            End If
			Me.searchWordsArray	=	searchStr.Split(" "c)
            Me.ListControl.GetWriteCursor.PerformSearch(quotedSearchStr, searchOpt, filterListByLastResult, searchWholeWord, searchIn, mm.DocOperations.DocFolder, searchNodeIDList, searchWithContent, searchDateRangeCriteria)
            Me.SearchPerformed_i = True

            ' The tab shows the original field text, not the escaped string, shortened by
            ' AbbreviateCenter, in quotes followed by the hit count. Twelve hits for invoice give
            ' "invoice" (12).
            mm.Form.ListTabControl.ListTab.ActiveTab.Text = """" & Util.AbbreviateCenter(FindWhatEdit.Text.Trim, "20") & """ (" & CStr(Util.CInt2(Me.ListControl.GetWriteCursor.RecordCount)) & ")"

            ' ShowHideSearchPanel toggles, so a search with hits flips the option panel's
            ' visibility; with no hits the panel stays as it is.
            If (Util.CInt2(Me.ListControl.GetWriteCursor.RecordCount) > 0) Then
                ShowHideSearchPanel()
            End If
            Me.ListControl.AfterSearch()
        Finally
            AppServices.HourglassHide()
        End Try
    End Sub

#End Region

#Region "Search_In_Current_Branch"

    Private Sub ShowHideSearchPanelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowHideSearchPanelButton.Click
        ShowHideSearchPanel()
    End Sub

    ''' <summary>
    ''' The control's height changes by the panel's height, so the control grows or shrinks instead
    ''' of leaving a gap. With height 300 and panel height 120, hiding gives 180 and showing again
    ''' gives 300. Hiding is done before shrinking and growing before showing, so the panel never
    ''' shows in a control too small for it.
    ''' </summary>
    Private Sub ShowHideSearchPanel()
        If Panel.Visible = True Then
            Panel.Visible = False
            Me.Height = Me.Height - Panel.Height
        Else
            Me.Height = Me.Height + Panel.Height
            Panel.Visible = True
        End If
    End Sub


#End Region
#Region "Obsolet"
    ''' <summary>
    ''' Though grouped as obsolete, these handlers are still wired and reset the started flag on
    ''' each text or whole-word change.
    ''' </summary>
    Private Sub FindWhatEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindWhatEdit.ValueChanged
        OnSearchChanged()
    End Sub

    Private Sub SearchOptionWholeWords_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionWholeWords.CheckedChanged
        OnSearchChanged()
    End Sub
#End Region
#Region "Optionen für Datum"
    ''' <summary>
    ''' Changing either date invalidates the last search, since the range is read anew in
    ''' StartSearch.
    ''' </summary>
    Private Sub FromDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FromDate.ValueChanged
        OnSearchChanged()
    End Sub

    Private Sub ToDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToDate.ValueChanged
        OnSearchChanged()
    End Sub
#End Region
#Region "Search Options"
    ''' <summary>
    ''' Each word-option change also clears the started flag, so SearchStarted is False until the
    ''' next StartSearch.
    ''' </summary>
    Private Sub SearchOptionMinOneWord_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionMinOneWord.CheckedChanged
        OnSearchChanged()
    End Sub
    Private Sub SearchOptionExactPhrase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionExactPhrase.CheckedChanged
        OnSearchChanged()
    End Sub
    Private Sub SearchOptionAllWords_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionAllWords.CheckedChanged
        OnSearchChanged()
    End Sub
    Private Sub SearchOptionFindInRefList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchOptionFindInRefList.CheckedChanged
        OnSearchChanged()
    End Sub
#End Region
End Class
End Namespace
