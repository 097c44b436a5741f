Namespace controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchControl
    Inherits NfControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SearchListToolTipManager = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.Panel = New System.Windows.Forms.Panel
        Me.lbTimeSpan = New System.Windows.Forms.Label
        Me.SearchDocumentsDisabled = New System.Windows.Forms.Label
        Me.ToDate = New Infragistics.Win.UltraWinSchedule.UltraCalendarCombo
        Me.SearchOptionFindInDateRange = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.FromDate = New Infragistics.Win.UltraWinSchedule.UltraCalendarCombo
        Me.ToDateLabel = New System.Windows.Forms.Label
        Me.FromDateLabel = New System.Windows.Forms.Label
        Me.SearchOptionFindInRefList = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.FindWhatEdit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.SearchOptionDocuments = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.SearchOptionStructuredata = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.SearchOptionWholeWords = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.NewSearchTab = New Infragistics.Win.Misc.UltraButton
        Me.Search = New Infragistics.Win.Misc.UltraButton
        Me.FindInText = New System.Windows.Forms.Label
        Me.SearchOptionExactPhrase = New System.Windows.Forms.RadioButton
        Me.SearchOptionMinOneWord = New System.Windows.Forms.RadioButton
        Me.SearchOptionAllWords = New System.Windows.Forms.RadioButton
        Me.FindInLabel = New System.Windows.Forms.Label
        Me.FindWhatLabel = New System.Windows.Forms.Label
        Me.ShowHideSearchPanelButton = New Infragistics.Win.Misc.UltraButton
        Me.Panel.SuspendLayout()
        CType(Me.ToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FindWhatEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SearchListToolTipManager
        '
        Me.SearchListToolTipManager.ContainingControl = Me
        '
        'Panel
        '
        Me.Panel.Controls.Add(Me.lbTimeSpan)
        Me.Panel.Controls.Add(Me.SearchDocumentsDisabled)
        Me.Panel.Controls.Add(Me.ToDate)
        Me.Panel.Controls.Add(Me.SearchOptionFindInDateRange)
        Me.Panel.Controls.Add(Me.FromDate)
        Me.Panel.Controls.Add(Me.ToDateLabel)
        Me.Panel.Controls.Add(Me.FromDateLabel)
        Me.Panel.Controls.Add(Me.SearchOptionFindInRefList)
        Me.Panel.Controls.Add(Me.FindWhatEdit)
        Me.Panel.Controls.Add(Me.SearchOptionDocuments)
        Me.Panel.Controls.Add(Me.SearchOptionStructuredata)
        Me.Panel.Controls.Add(Me.SearchOptionWholeWords)
        Me.Panel.Controls.Add(Me.NewSearchTab)
        Me.Panel.Controls.Add(Me.Search)
        Me.Panel.Controls.Add(Me.FindInText)
        Me.Panel.Controls.Add(Me.SearchOptionExactPhrase)
        Me.Panel.Controls.Add(Me.SearchOptionMinOneWord)
        Me.Panel.Controls.Add(Me.SearchOptionAllWords)
        Me.Panel.Controls.Add(Me.FindInLabel)
        Me.Panel.Controls.Add(Me.FindWhatLabel)
        Me.Panel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel.Location = New System.Drawing.Point(0, 11)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(635, 147)
        Me.Panel.TabIndex = 32
        '
        'lbTimeSpan
        '
        Me.lbTimeSpan.AutoSize = True
        Me.lbTimeSpan.Location = New System.Drawing.Point(201, 101)
        Me.lbTimeSpan.Name = "lbTimeSpan"
        Me.lbTimeSpan.Size = New System.Drawing.Size(65, 14)
        Me.lbTimeSpan.TabIndex = 21
        Me.lbTimeSpan.Text = "Im Zeitraum:"
        '
        'SearchDocumentsDisabled
        '
        Me.SearchDocumentsDisabled.AutoSize = True
        Me.SearchDocumentsDisabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SearchDocumentsDisabled.Font = New System.Drawing.Font("Arial", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchDocumentsDisabled.ForeColor = System.Drawing.Color.DimGray
        Me.SearchDocumentsDisabled.Location = New System.Drawing.Point(304, 69)
        Me.SearchDocumentsDisabled.Name = "SearchDocumentsDisabled"
        Me.SearchDocumentsDisabled.Size = New System.Drawing.Size(74, 14)
        Me.SearchDocumentsDisabled.TabIndex = 16
        Me.SearchDocumentsDisabled.Text = "(deaktiviert)"
        Me.SearchDocumentsDisabled.Visible = False
        '
        'ToDate
        '
        Me.ToDate.BackColor = System.Drawing.SystemColors.Window
        Me.ToDate.Enabled = False
        Me.ToDate.Location = New System.Drawing.Point(369, 118)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.NonAutoSizeHeight = 21
        Me.ToDate.Size = New System.Drawing.Size(85, 21)
        Me.ToDate.TabIndex = 12
        '
        'SearchOptionFindInDateRange
        '
        Me.SearchOptionFindInDateRange.Location = New System.Drawing.Point(204, 118)
        Me.SearchOptionFindInDateRange.Name = "SearchOptionFindInDateRange"
        Me.SearchOptionFindInDateRange.Size = New System.Drawing.Size(14, 22)
        Me.SearchOptionFindInDateRange.TabIndex = 10
        '
        'FromDate
        '
        Me.FromDate.BackColor = System.Drawing.SystemColors.Window
        Me.FromDate.Enabled = False
        Me.FromDate.Location = New System.Drawing.Point(250, 118)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.NonAutoSizeHeight = 21
        Me.FromDate.Size = New System.Drawing.Size(85, 21)
        Me.FromDate.TabIndex = 11
        '
        'ToDateLabel
        '
        Me.ToDateLabel.AutoSize = True
        Me.ToDateLabel.Location = New System.Drawing.Point(341, 121)
        Me.ToDateLabel.Name = "ToDateLabel"
        Me.ToDateLabel.Size = New System.Drawing.Size(22, 14)
        Me.ToDateLabel.TabIndex = 20
        Me.ToDateLabel.Text = "Bis"
        '
        'FromDateLabel
        '
        Me.FromDateLabel.AutoSize = True
        Me.FromDateLabel.Location = New System.Drawing.Point(219, 121)
        Me.FromDateLabel.Name = "FromDateLabel"
        Me.FromDateLabel.Size = New System.Drawing.Size(27, 14)
        Me.FromDateLabel.TabIndex = 19
        Me.FromDateLabel.Text = "Von"
        '
        'SearchOptionFindInRefList
        '
        Me.SearchOptionFindInRefList.Checked = True
        Me.SearchOptionFindInRefList.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SearchOptionFindInRefList.Location = New System.Drawing.Point(536, 83)
        Me.SearchOptionFindInRefList.Name = "SearchOptionFindInRefList"
        Me.SearchOptionFindInRefList.Size = New System.Drawing.Size(201, 22)
        Me.SearchOptionFindInRefList.TabIndex = 9
        Me.SearchOptionFindInRefList.Text = "Verweiszeilen"
        Me.SearchOptionFindInRefList.Visible = False
        '
        'FindWhatEdit
        '
        Me.FindWhatEdit.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.FindWhatEdit.Location = New System.Drawing.Point(95, 32)
        Me.FindWhatEdit.Name = "FindWhatEdit"
        Me.FindWhatEdit.Size = New System.Drawing.Size(229, 21)
        Me.FindWhatEdit.TabIndex = 0
        '
        'SearchOptionDocuments
        '
        Me.SearchOptionDocuments.Location = New System.Drawing.Point(204, 65)
        Me.SearchOptionDocuments.Name = "SearchOptionDocuments"
        Me.SearchOptionDocuments.Size = New System.Drawing.Size(120, 22)
        Me.SearchOptionDocuments.TabIndex = 7
        Me.SearchOptionDocuments.Text = "In Dokumenten"
        '
        'SearchOptionStructuredata
        '
        Me.SearchOptionStructuredata.Checked = True
        Me.SearchOptionStructuredata.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SearchOptionStructuredata.Location = New System.Drawing.Point(536, 65)
        Me.SearchOptionStructuredata.Name = "SearchOptionStructuredata"
        Me.SearchOptionStructuredata.Size = New System.Drawing.Size(120, 22)
        Me.SearchOptionStructuredata.TabIndex = 8
        Me.SearchOptionStructuredata.Text = "Struktur"
        Me.SearchOptionStructuredata.Visible = False
        '
        'SearchOptionWholeWords
        '
        Me.SearchOptionWholeWords.Location = New System.Drawing.Point(26, 118)
        Me.SearchOptionWholeWords.Name = "SearchOptionWholeWords"
        Me.SearchOptionWholeWords.Size = New System.Drawing.Size(120, 22)
        Me.SearchOptionWholeWords.TabIndex = 6
        Me.SearchOptionWholeWords.Text = "Nur ganze Wörter"
        '
        'NewSearchTab
        '
        Me.NewSearchTab.Location = New System.Drawing.Point(447, 28)
        Me.NewSearchTab.Name = "NewSearchTab"
        Me.NewSearchTab.Size = New System.Drawing.Size(93, 25)
        Me.NewSearchTab.TabIndex = 15
        Me.NewSearchTab.Text = "Neue Suche"
        '
        'Search
        '
        Me.Search.Location = New System.Drawing.Point(334, 28)
        Me.Search.Name = "Search"
        Me.Search.Size = New System.Drawing.Size(93, 25)
        Me.Search.TabIndex = 14
        Me.Search.Text = "Los"
        '
        'FindInText
        '
        Me.FindInText.AutoSize = True
        Me.FindInText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FindInText.Location = New System.Drawing.Point(92, 11)
        Me.FindInText.Name = "FindInText"
        Me.FindInText.Size = New System.Drawing.Size(78, 13)
        Me.FindInText.TabIndex = 16
        Me.FindInText.Text = "Gesamtstruktur"
        '
        'SearchOptionExactPhrase
        '
        Me.SearchOptionExactPhrase.AutoSize = True
        Me.SearchOptionExactPhrase.Location = New System.Drawing.Point(26, 101)
        Me.SearchOptionExactPhrase.Name = "SearchOptionExactPhrase"
        Me.SearchOptionExactPhrase.Size = New System.Drawing.Size(128, 18)
        Me.SearchOptionExactPhrase.TabIndex = 5
        Me.SearchOptionExactPhrase.TabStop = True
        Me.SearchOptionExactPhrase.Text = "Genaue Zeichenkette"
        Me.SearchOptionExactPhrase.UseVisualStyleBackColor = True
        '
        'SearchOptionMinOneWord
        '
        Me.SearchOptionMinOneWord.AutoSize = True
        Me.SearchOptionMinOneWord.Location = New System.Drawing.Point(26, 83)
        Me.SearchOptionMinOneWord.Name = "SearchOptionMinOneWord"
        Me.SearchOptionMinOneWord.Size = New System.Drawing.Size(93, 18)
        Me.SearchOptionMinOneWord.TabIndex = 4
        Me.SearchOptionMinOneWord.TabStop = True
        Me.SearchOptionMinOneWord.Text = "Mind. ein Wort"
        Me.SearchOptionMinOneWord.UseVisualStyleBackColor = True
        '
        'SearchOptionAllWords
        '
        Me.SearchOptionAllWords.AutoSize = True
        Me.SearchOptionAllWords.Checked = True
        Me.SearchOptionAllWords.Location = New System.Drawing.Point(26, 65)
        Me.SearchOptionAllWords.Name = "SearchOptionAllWords"
        Me.SearchOptionAllWords.Size = New System.Drawing.Size(79, 18)
        Me.SearchOptionAllWords.TabIndex = 3
        Me.SearchOptionAllWords.TabStop = True
        Me.SearchOptionAllWords.Text = "Alle Wörter"
        Me.SearchOptionAllWords.UseVisualStyleBackColor = True
        '
        'FindInLabel
        '
        Me.FindInLabel.AutoSize = True
        Me.FindInLabel.Location = New System.Drawing.Point(23, 11)
        Me.FindInLabel.Name = "FindInLabel"
        Me.FindInLabel.Size = New System.Drawing.Size(60, 14)
        Me.FindInLabel.TabIndex = 1
        Me.FindInLabel.Text = "Suche wo:"
        '
        'FindWhatLabel
        '
        Me.FindWhatLabel.AutoSize = True
        Me.FindWhatLabel.Location = New System.Drawing.Point(23, 37)
        Me.FindWhatLabel.Name = "FindWhatLabel"
        Me.FindWhatLabel.Size = New System.Drawing.Size(66, 14)
        Me.FindWhatLabel.TabIndex = 2
        Me.FindWhatLabel.Text = "Suche was:"
        '
        'ShowHideSearchPanelButton
        '
        Me.ShowHideSearchPanelButton.AcceptsFocus = False
        Me.ShowHideSearchPanelButton.ButtonStyle = CType(4, Infragistics.Win.UIElementButtonStyle)
        Me.ShowHideSearchPanelButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.ShowHideSearchPanelButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ShowHideSearchPanelButton.Location = New System.Drawing.Point(0, 0)
        Me.ShowHideSearchPanelButton.Margin = New System.Windows.Forms.Padding(0)
        Me.ShowHideSearchPanelButton.Name = "ShowHideSearchPanelButton"
        Me.ShowHideSearchPanelButton.ShowFocusRect = False
        Me.ShowHideSearchPanelButton.ShowOutline = False
        Me.ShowHideSearchPanelButton.Size = New System.Drawing.Size(635, 10)
        Me.ShowHideSearchPanelButton.TabIndex = 35
        Me.ShowHideSearchPanelButton.TabStop = False
        Me.ShowHideSearchPanelButton.Text = "···"
        '
        'SearchControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ShowHideSearchPanelButton)
        Me.Controls.Add(Me.Panel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SearchControl"
        Me.Size = New System.Drawing.Size(635, 158)
        Me.Panel.ResumeLayout(False)
        Me.Panel.PerformLayout()
        CType(Me.ToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FindWhatEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SearchListToolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents lbTimeSpan As System.Windows.Forms.Label
    Friend WithEvents SearchDocumentsDisabled As System.Windows.Forms.Label
    Friend WithEvents ToDate As Infragistics.Win.UltraWinSchedule.UltraCalendarCombo
    Friend WithEvents SearchOptionFindInDateRange As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents FromDate As Infragistics.Win.UltraWinSchedule.UltraCalendarCombo
    Friend WithEvents ToDateLabel As System.Windows.Forms.Label
    Friend WithEvents FromDateLabel As System.Windows.Forms.Label
    Friend WithEvents SearchOptionFindInRefList As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents FindWhatEdit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents SearchOptionDocuments As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents SearchOptionStructuredata As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents SearchOptionWholeWords As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents NewSearchTab As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Search As Infragistics.Win.Misc.UltraButton
    Friend WithEvents FindInText As System.Windows.Forms.Label
    Friend WithEvents SearchOptionExactPhrase As System.Windows.Forms.RadioButton
    Friend WithEvents SearchOptionMinOneWord As System.Windows.Forms.RadioButton
    Friend WithEvents SearchOptionAllWords As System.Windows.Forms.RadioButton
    Friend WithEvents FindInLabel As System.Windows.Forms.Label
    Friend WithEvents FindWhatLabel As System.Windows.Forms.Label
    Friend WithEvents ShowHideSearchPanelButton As Infragistics.Win.Misc.UltraButton

End Class
End Namespace
