<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserListForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents ListRefreshTimer As System.Windows.Forms.Timer
	Public WithEvents lbTitle As Infragistics.Win.Misc.UltraLabel
	Public WithEvents lbNote As Infragistics.Win.Misc.UltraLabel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim UltraGridBand999 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
    Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("User")
    Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Computer")
    Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Access")
    Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Lockout")
    Dim Appearance52 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.ListRefreshTimer = New System.Windows.Forms.Timer(Me.components)
    Me.lbTitle = New Infragistics.Win.Misc.UltraLabel()
    Me.lbNote = New Infragistics.Win.Misc.UltraLabel()
    Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.UserList = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.InboxControlStyler = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
    Me.UserListForm_Fill_Panel = New System.Windows.Forms.Panel()
    Me.cmdDone = New Infragistics.Win.Misc.UltraButton()
    Me.cmdHelp = New Infragistics.Win.Misc.UltraButton()
    Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    Me._UserListForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._UserListForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._UserListForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._UserListForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UserList, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.UserListForm_Fill_Panel.SuspendLayout()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ListRefreshTimer
    '
    Me.ListRefreshTimer.Interval = 5000
    '
    'lbTitle
    '
    Me.lbTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lbTitle.Cursor = System.Windows.Forms.Cursors.Default
    Me.lbTitle.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lbTitle.Location = New System.Drawing.Point(8, 9)
    Me.lbTitle.Name = "lbTitle"
    Me.lbTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lbTitle.Size = New System.Drawing.Size(464, 27)
    Me.lbTitle.TabIndex = 4
    Me.lbTitle.Text = "Die Struktur ist bei folgenden Benutzern geöffnet:"
    '
    'lbNote
    '
    Me.lbNote.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lbNote.Cursor = System.Windows.Forms.Cursors.Default
    Me.lbNote.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lbNote.Location = New System.Drawing.Point(8, 348)
    Me.lbNote.Name = "lbNote"
    Me.lbNote.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lbNote.Size = New System.Drawing.Size(464, 40)
    Me.lbNote.TabIndex = 0
    Me.lbNote.Text = "Hinweis: Benutzer, die auf Dateisystem-Ebene keinen Schreibzugriff haben, werden " & _
        "nicht erkannt."
    '
    'UltraGrid1
    '
    Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
    Me.UltraGrid1.Name = "UltraGrid1"
    Me.UltraGrid1.Size = New System.Drawing.Size(550, 80)
    Me.UltraGrid1.TabIndex = 0
    '
    'UserList
    '
    Me.UserList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.UserList.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
    UltraGridColumn5.Header.VisiblePosition = 0
    UltraGridColumn5.Width = 141
    UltraGridColumn6.Header.VisiblePosition = 1
    UltraGridColumn6.Width = 122
    UltraGridColumn7.Header.VisiblePosition = 2
    UltraGridColumn7.Width = 91
    UltraGridColumn8.Header.VisiblePosition = 3
    UltraGridColumn8.Width = 86
    UltraGridBand999.Columns.AddRange(New Object() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8})
    Me.UserList.DisplayLayout.BandsSerializer.Add(UltraGridBand999)
    Me.UserList.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
    Me.UserList.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
    Me.UserList.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
    Me.UserList.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
    Me.UserList.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
    Me.UserList.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
    Me.UserList.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
    Me.UserList.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    Me.UserList.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
    Me.UserList.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
    Me.UserList.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
    Me.UserList.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
    Me.UserList.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.UserList.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
    Me.UserList.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
    Me.UserList.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
    Me.UserList.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
    Me.UserList.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl
    Me.UserList.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
    Me.UserList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.UserList.Location = New System.Drawing.Point(11, 39)
    Me.UserList.Name = "UserList"
    Me.UserList.Size = New System.Drawing.Size(461, 296)
    Me.UserList.TabIndex = 5
    '
    'UserListForm_Fill_Panel
    '
    Me.UserListForm_Fill_Panel.Controls.Add(Me.cmdDone)
    Me.UserListForm_Fill_Panel.Controls.Add(Me.cmdHelp)
    Me.UserListForm_Fill_Panel.Controls.Add(Me.UserList)
    Me.UserListForm_Fill_Panel.Controls.Add(Me.lbTitle)
    Me.UserListForm_Fill_Panel.Controls.Add(Me.lbNote)
    Me.UserListForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
    Me.UserListForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.UserListForm_Fill_Panel.Location = New System.Drawing.Point(4, 24)
    Me.UserListForm_Fill_Panel.Name = "UserListForm_Fill_Panel"
    Me.UserListForm_Fill_Panel.Size = New System.Drawing.Size(490, 461)
    Me.InboxControlStyler.SetStyleSettings(Me.UserListForm_Fill_Panel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
    Me.UserListForm_Fill_Panel.TabIndex = 0
    '
    'cmdDone
    '
    Me.cmdDone.Location = New System.Drawing.Point(393, 426)
    Me.cmdDone.Name = "cmdDone"
    Me.cmdDone.Size = New System.Drawing.Size(87, 25)
    Me.cmdDone.TabIndex = 7
    Me.cmdDone.Text = "Done"
    '
    'cmdHelp
    '
    Me.cmdHelp.Location = New System.Drawing.Point(300, 426)
    Me.cmdHelp.Name = "cmdHelp"
    Me.cmdHelp.Size = New System.Drawing.Size(87, 25)
    Me.cmdHelp.TabIndex = 6
    Me.cmdHelp.Text = "Help"
    '
    'UltraToolbarsManager1
    '
    Me.UltraToolbarsManager1.DesignerFlags = 1
    Me.UltraToolbarsManager1.DockWithinContainer = Me
    Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
    Me.UltraToolbarsManager1.Office2007UICompatibility = False
    Me.UltraToolbarsManager1.Ribbon.ApplicationMenu.Visible = False
    Appearance52.FontData.BoldAsString = "False"
    Appearance52.TextHAlignAsString = "Left"
    Me.UltraToolbarsManager1.Ribbon.CaptionAreaAppearance = Appearance52
    Me.UltraToolbarsManager1.Ribbon.IsMinimized = True
    Me.UltraToolbarsManager1.Ribbon.QuickAccessToolbar.Visible = False
    Me.UltraToolbarsManager1.Ribbon.Visible = True
    Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
    '
    '_UserListForm_Toolbars_Dock_Area_Left
    '
    Me._UserListForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._UserListForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
    Me._UserListForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._UserListForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
    Me._UserListForm_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 4
    Me._UserListForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 24)
    Me._UserListForm_Toolbars_Dock_Area_Left.Name = "_UserListForm_Toolbars_Dock_Area_Left"
    Me._UserListForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(4, 461)
    Me._UserListForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_UserListForm_Toolbars_Dock_Area_Right
    '
    Me._UserListForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._UserListForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
    Me._UserListForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._UserListForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
    Me._UserListForm_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 4
    Me._UserListForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(494, 24)
    Me._UserListForm_Toolbars_Dock_Area_Right.Name = "_UserListForm_Toolbars_Dock_Area_Right"
    Me._UserListForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(4, 461)
    Me._UserListForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_UserListForm_Toolbars_Dock_Area_Top
    '
    Me._UserListForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._UserListForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
    Me._UserListForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
    Me._UserListForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
    Me._UserListForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
    Me._UserListForm_Toolbars_Dock_Area_Top.Name = "_UserListForm_Toolbars_Dock_Area_Top"
    Me._UserListForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(498, 24)
    Me._UserListForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_UserListForm_Toolbars_Dock_Area_Bottom
    '
    Me._UserListForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._UserListForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
    Me._UserListForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._UserListForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
    Me._UserListForm_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 4
    Me._UserListForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 485)
    Me._UserListForm_Toolbars_Dock_Area_Bottom.Name = "_UserListForm_Toolbars_Dock_Area_Bottom"
    Me._UserListForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(498, 4)
    Me._UserListForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
    '
    'UserListForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(498, 489)
    Me.Controls.Add(Me.UserListForm_Fill_Panel)
    Me.Controls.Add(Me._UserListForm_Toolbars_Dock_Area_Left)
    Me.Controls.Add(Me._UserListForm_Toolbars_Dock_Area_Right)
    Me.Controls.Add(Me._UserListForm_Toolbars_Dock_Area_Top)
    Me.Controls.Add(Me._UserListForm_Toolbars_Dock_Area_Bottom)
    Me.Cursor = System.Windows.Forms.Cursors.Default
    Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Location = New System.Drawing.Point(3, 22)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "UserListForm"
    Me.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.InboxControlStyler.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
    Me.Text = "Benutzerliste"
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UserList, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).EndInit()
    Me.UserListForm_Fill_Panel.ResumeLayout(False)
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
	Friend WithEvents UserList As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents InboxControlStyler As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
	Friend WithEvents cmdHelp As Infragistics.Win.Misc.UltraButton
  Friend WithEvents cmdDone As Infragistics.Win.Misc.UltraButton
	Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
	Friend WithEvents UserListForm_Fill_Panel As System.Windows.Forms.Panel
	Friend WithEvents _UserListForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _UserListForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _UserListForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
	Friend WithEvents _UserListForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
#End Region 
End Class
