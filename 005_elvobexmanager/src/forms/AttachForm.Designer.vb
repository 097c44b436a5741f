Namespace forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AttachForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. 
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AttachForm))
        Me.AllContainingPanel = New System.Windows.Forms.Panel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.StructureControl = New elvobex.manager.controls.StructureControl
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.Editor = New elvobex.manager.HTMLEditor
        Me.AttachPanel = New System.Windows.Forms.Panel
        Me.EditorPanel = New System.Windows.Forms.Panel
        Me.lbEditor = New System.Windows.Forms.Label
        Me.AttachControl = New elvobex.manager.controls.AttachControl
        Me.LinkBoxPanel = New System.Windows.Forms.Panel
        Me.LinkBox = New System.Windows.Forms.WebBrowser
        Me.pnRemove = New System.Windows.Forms.Panel
        Me.LinkInfoLabel = New System.Windows.Forms.Label
        Me.ClearButton = New Infragistics.Win.Misc.UltraButton
        Me.pnCommands = New System.Windows.Forms.Panel
        Me.CancelButton = New Infragistics.Win.Misc.UltraButton
        Me.LinkButton = New Infragistics.Win.Misc.UltraButton
        Me.InboxControlStyler = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._AttachForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._AttachForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._AttachForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._AttachForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.AllContainingPanel.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.AttachPanel.SuspendLayout()
        Me.EditorPanel.SuspendLayout()
        Me.LinkBoxPanel.SuspendLayout()
        Me.pnRemove.SuspendLayout()
        Me.pnCommands.SuspendLayout()
        CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AllContainingPanel
        '
        Me.AllContainingPanel.Controls.Add(Me.SplitContainer1)
        Me.AllContainingPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AllContainingPanel.Location = New System.Drawing.Point(4, 24)
        Me.AllContainingPanel.Name = "AllContainingPanel"
        Me.AllContainingPanel.Size = New System.Drawing.Size(597, 447)
        Me.InboxControlStyler.SetStyleSettings(Me.AllContainingPanel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.AllContainingPanel.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.StructureControl)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(597, 447)
        Me.SplitContainer1.SplitterDistance = 178
        Me.SplitContainer1.SplitterWidth = 2
        Me.InboxControlStyler.SetStyleSettings(Me.SplitContainer1, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.SplitContainer1.TabIndex = 5
        '
        'StructureControl
        '
        Me.StructureControl.ClickWillChangeTab = False
        Me.StructureControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StructureControl.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StructureControl.IsDialog = False
        Me.StructureControl.Location = New System.Drawing.Point(0, 0)
        Me.StructureControl.Name = "StructureControl"
        Me.StructureControl.Size = New System.Drawing.Size(174, 443)
        Me.StructureControl.TabIndex = 1
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Editor)
        Me.SplitContainer2.Panel1.Controls.Add(Me.AttachPanel)
        Me.InboxControlStyler.SetStyleSettings(Me.SplitContainer2.Panel1, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.LinkBoxPanel)
        Me.SplitContainer2.Panel2.Controls.Add(Me.pnRemove)
        Me.SplitContainer2.Panel2.Controls.Add(Me.pnCommands)
        Me.SplitContainer2.Panel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SplitContainer2.Size = New System.Drawing.Size(417, 447)
        Me.SplitContainer2.SplitterDistance = 289
        Me.SplitContainer2.SplitterWidth = 2
        Me.InboxControlStyler.SetStyleSettings(Me.SplitContainer2, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.SplitContainer2.TabIndex = 0
        '
        'Editor
        '
        Me.Editor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editor.Location = New System.Drawing.Point(0, 174)
        Me.Editor.Name = "Editor"
        Me.Editor.ReadOnlyMode = False
        Me.Editor.SelectionFontName = "Verdana"
        Me.Editor.Size = New System.Drawing.Size(413, 111)
        Me.Editor.TabIndex = 10
        '
        'AttachPanel
        '
        Me.AttachPanel.BackColor = System.Drawing.SystemColors.Control
        Me.AttachPanel.Controls.Add(Me.EditorPanel)
        Me.AttachPanel.Controls.Add(Me.AttachControl)
        Me.AttachPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.AttachPanel.Location = New System.Drawing.Point(0, 0)
        Me.AttachPanel.Name = "AttachPanel"
        Me.AttachPanel.Size = New System.Drawing.Size(413, 174)
        Me.InboxControlStyler.SetStyleSettings(Me.AttachPanel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.AttachPanel.TabIndex = 8
        '
        'EditorPanel
        '
        Me.EditorPanel.Controls.Add(Me.lbEditor)
        Me.EditorPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EditorPanel.Location = New System.Drawing.Point(0, 150)
        Me.EditorPanel.Name = "EditorPanel"
        Me.EditorPanel.Size = New System.Drawing.Size(413, 24)
        Me.InboxControlStyler.SetStyleSettings(Me.EditorPanel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.EditorPanel.TabIndex = 11
        '
        'lbEditor
        '
        Me.lbEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbEditor.AutoSize = True
        Me.lbEditor.Location = New System.Drawing.Point(3, 7)
        Me.lbEditor.Name = "lbEditor"
        Me.lbEditor.Size = New System.Drawing.Size(46, 14)
        Me.InboxControlStyler.SetStyleSettings(Me.lbEditor, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.lbEditor.TabIndex = 9
        Me.lbEditor.Text = "Notizen:"
        '
        'AttachControl
        '
        Me.AttachControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttachControl.Location = New System.Drawing.Point(0, 0)
        Me.AttachControl.Name = "AttachControl"
        Me.AttachControl.Size = New System.Drawing.Size(413, 174)
        Me.AttachControl.TabIndex = 10
        '
        'LinkBoxPanel
        '
        Me.LinkBoxPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LinkBoxPanel.Controls.Add(Me.LinkBox)
        Me.LinkBoxPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkBoxPanel.Location = New System.Drawing.Point(0, 37)
        Me.LinkBoxPanel.Name = "LinkBoxPanel"
        Me.LinkBoxPanel.Size = New System.Drawing.Size(413, 77)
        Me.InboxControlStyler.SetStyleSettings(Me.LinkBoxPanel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LinkBoxPanel.TabIndex = 11
        '
        'LinkBox
        '
        Me.LinkBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkBox.Location = New System.Drawing.Point(0, 0)
        Me.LinkBox.MinimumSize = New System.Drawing.Size(20, 22)
        Me.LinkBox.Name = "LinkBox"
        Me.LinkBox.ScrollBarsEnabled = False
        Me.LinkBox.Size = New System.Drawing.Size(409, 73)
        Me.InboxControlStyler.SetStyleSettings(Me.LinkBox, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LinkBox.TabIndex = 9
        '
        'pnRemove
        '
        Me.pnRemove.Controls.Add(Me.LinkInfoLabel)
        Me.pnRemove.Controls.Add(Me.ClearButton)
        Me.pnRemove.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnRemove.Location = New System.Drawing.Point(0, 0)
        Me.pnRemove.Name = "pnRemove"
        Me.pnRemove.Size = New System.Drawing.Size(413, 37)
        Me.InboxControlStyler.SetStyleSettings(Me.pnRemove, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.pnRemove.TabIndex = 9
        '
        'LinkInfoLabel
        '
        Me.LinkInfoLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkInfoLabel.Location = New System.Drawing.Point(3, 4)
        Me.LinkInfoLabel.Name = "LinkInfoLabel"
        Me.LinkInfoLabel.Size = New System.Drawing.Size(267, 30)
        Me.InboxControlStyler.SetStyleSettings(Me.LinkInfoLabel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LinkInfoLabel.TabIndex = 13
        Me.LinkInfoLabel.Text = "Klicken Sie (X), um einen anderen Strukturpunkt beim gleichen Elternpunkt zu wähl" & _
            "en."
        '
        'ClearButton
        '
        Me.ClearButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClearButton.BackColorInternal = System.Drawing.SystemColors.Control
        Me.ClearButton.ButtonStyle = CType(2, Infragistics.Win.UIElementButtonStyle)
        Me.ClearButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClearButton.ImageTransparentColor = System.Drawing.Color.Empty
        Me.ClearButton.Location = New System.Drawing.Point(277, 5)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(125, 24)
        Me.ClearButton.TabIndex = 12
        Me.ClearButton.Text = "Alle entfernen"
        '
        'pnCommands
        '
        Me.pnCommands.Controls.Add(Me.CancelButton)
        Me.pnCommands.Controls.Add(Me.LinkButton)
        Me.pnCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnCommands.Location = New System.Drawing.Point(0, 114)
        Me.pnCommands.Name = "pnCommands"
        Me.pnCommands.Size = New System.Drawing.Size(413, 38)
        Me.InboxControlStyler.SetStyleSettings(Me.pnCommands, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.pnCommands.TabIndex = 10
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.BackColorInternal = System.Drawing.SystemColors.Control
        Me.CancelButton.ButtonStyle = CType(2, Infragistics.Win.UIElementButtonStyle)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.ImageTransparentColor = System.Drawing.Color.Silver
        Me.CancelButton.Location = New System.Drawing.Point(141, 6)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(97, 25)
        Me.CancelButton.TabIndex = 12
        Me.CancelButton.Text = "Ab&brechen"
        '
        'LinkButton
        '
        Me.LinkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkButton.BackColorInternal = System.Drawing.SystemColors.Control
        Me.LinkButton.ButtonStyle = CType(2, Infragistics.Win.UIElementButtonStyle)
        Me.LinkButton.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkButton.ImageTransparentColor = System.Drawing.Color.Silver
        Me.LinkButton.Location = New System.Drawing.Point(244, 6)
        Me.LinkButton.Name = "LinkButton"
        Me.LinkButton.Size = New System.Drawing.Size(158, 25)
        Me.LinkButton.TabIndex = 12
        Me.LinkButton.Text = "Anbindungen erstellen"
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.UltraToolbarsManager1.Office2007UICompatibility = False
        Me.UltraToolbarsManager1.Ribbon.ApplicationMenu.Visible = False
        Appearance1.FontData.BoldAsString = "False"
        Appearance1.TextHAlignAsString = "Left"
        Me.UltraToolbarsManager1.Ribbon.CaptionAreaAppearance = Appearance1
        Me.UltraToolbarsManager1.Ribbon.IsMinimized = True
        Me.UltraToolbarsManager1.Ribbon.QuickAccessToolbar.Visible = False
        Me.UltraToolbarsManager1.Ribbon.Visible = True
        Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
        '
        '_AttachForm_Toolbars_Dock_Area_Left
        '
        Me._AttachForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._AttachForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._AttachForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._AttachForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._AttachForm_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 4
        Me._AttachForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 24)
        Me._AttachForm_Toolbars_Dock_Area_Left.Name = "_AttachForm_Toolbars_Dock_Area_Left"
        Me._AttachForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(4, 447)
        Me._AttachForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_AttachForm_Toolbars_Dock_Area_Right
        '
        Me._AttachForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._AttachForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._AttachForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._AttachForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._AttachForm_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 4
        Me._AttachForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(601, 24)
        Me._AttachForm_Toolbars_Dock_Area_Right.Name = "_AttachForm_Toolbars_Dock_Area_Right"
        Me._AttachForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(4, 447)
        Me._AttachForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_AttachForm_Toolbars_Dock_Area_Top
        '
        Me._AttachForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._AttachForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._AttachForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._AttachForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._AttachForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._AttachForm_Toolbars_Dock_Area_Top.Name = "_AttachForm_Toolbars_Dock_Area_Top"
        Me._AttachForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(605, 24)
        Me._AttachForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_AttachForm_Toolbars_Dock_Area_Bottom
        '
        Me._AttachForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._AttachForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._AttachForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._AttachForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._AttachForm_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 4
        Me._AttachForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 471)
        Me._AttachForm_Toolbars_Dock_Area_Bottom.Name = "_AttachForm_Toolbars_Dock_Area_Bottom"
        Me._AttachForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(605, 4)
        Me._AttachForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'AttachForm
        '
        Me.AcceptButton = Me.LinkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(605, 475)
        Me.Controls.Add(Me.AllContainingPanel)
        Me.Controls.Add(Me._AttachForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._AttachForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._AttachForm_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._AttachForm_Toolbars_Dock_Area_Bottom)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(100, 100)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AttachForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.InboxControlStyler.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Text = "AttachForm"
        Me.AllContainingPanel.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.AttachPanel.ResumeLayout(False)
        Me.EditorPanel.ResumeLayout(False)
        Me.EditorPanel.PerformLayout()
        Me.LinkBoxPanel.ResumeLayout(False)
        Me.pnRemove.ResumeLayout(False)
        Me.pnCommands.ResumeLayout(False)
        CType(Me.InboxControlStyler, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AllContainingPanel As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents StructureControl As elvobex.manager.controls.StructureControl
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents AttachPanel As System.Windows.Forms.Panel
    Friend WithEvents EditorPanel As System.Windows.Forms.Panel
    Friend WithEvents lbEditor As System.Windows.Forms.Label
    Friend WithEvents AttachControl As elvobex.manager.controls.AttachControl
    Friend WithEvents LinkBoxPanel As System.Windows.Forms.Panel
    Friend WithEvents LinkBox As System.Windows.Forms.WebBrowser
    Friend WithEvents pnRemove As System.Windows.Forms.Panel
    Friend WithEvents LinkInfoLabel As System.Windows.Forms.Label
    Friend WithEvents ClearButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents pnCommands As System.Windows.Forms.Panel
    Friend WithEvents LinkButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Editor As elvobex.manager.HTMLEditor
    Friend WithEvents CancelButton As Infragistics.Win.Misc.UltraButton
    Friend WithEvents InboxControlStyler As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _AttachForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _AttachForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _AttachForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _AttachForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
End Class
End Namespace
