Option Compare Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseAssistantForm

#Region "Designer-Code"

    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents LicWiz_Notice1_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicWiz_Title_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicWizPicture As System.Windows.Forms.PictureBox
    Friend WithEvents LicWiz_ActivateMode As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents LicWiz_Notice2_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Cancel_Button As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Next_Button As Infragistics.Win.Misc.UltraButton
    Friend WithEvents LicenseAssistentForm_InboxControlStyler As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
    Friend WithEvents LicWiz_BasicMode As System.Windows.Forms.RadioButton
    Friend WithEvents LicWiz_DemoMode As System.Windows.Forms.RadioButton
    Friend WithEvents LicWiz_LicenseFileMode As System.Windows.Forms.RadioButton
    Friend WithEvents LicWiz_SNMode As System.Windows.Forms.RadioButton
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents LicenseAssistantForm_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _LicenseAssistantForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LicenseAssistantForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LicenseAssistantForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LicenseAssistantForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseAssistantForm))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.LicWiz_Notice1_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicWiz_Title_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicWizPicture = New System.Windows.Forms.PictureBox
        Me.LicWiz_ActivateMode = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.LicWiz_Notice2_Label = New Infragistics.Win.Misc.UltraLabel
        Me.Cancel_Button = New Infragistics.Win.Misc.UltraButton
        Me.Next_Button = New Infragistics.Win.Misc.UltraButton
        Me.LicenseAssistentForm_InboxControlStyler = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        Me.LicWiz_BasicMode = New System.Windows.Forms.RadioButton
        Me.LicWiz_DemoMode = New System.Windows.Forms.RadioButton
        Me.LicWiz_LicenseFileMode = New System.Windows.Forms.RadioButton
        Me.LicWiz_SNMode = New System.Windows.Forms.RadioButton
        Me.LicenseAssistantForm_Fill_Panel = New System.Windows.Forms.Panel
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        CType(Me.LicWizPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicWiz_ActivateMode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicenseAssistentForm_InboxControlStyler, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LicenseAssistantForm_Fill_Panel.SuspendLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LicWiz_Notice1_Label
        '
        Me.LicWiz_Notice1_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_Notice1_Label.Location = New System.Drawing.Point(169, 68)
        Me.LicWiz_Notice1_Label.Name = "LicWiz_Notice1_Label"
        Me.LicWiz_Notice1_Label.Size = New System.Drawing.Size(452, 34)
        Me.LicWiz_Notice1_Label.TabIndex = 5
        Me.LicWiz_Notice1_Label.Text = "Wählen Sie aus, wie Sie das Produkt nutzen möchten:"
        '
        'LicWiz_Title_Label
        '
        Me.LicWiz_Title_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_Title_Label.Location = New System.Drawing.Point(169, 23)
        Me.LicWiz_Title_Label.Name = "LicWiz_Title_Label"
        Me.LicWiz_Title_Label.Size = New System.Drawing.Size(452, 25)
        Me.LicWiz_Title_Label.TabIndex = 4
        Me.LicWiz_Title_Label.Text = "Willkommen zum Elvobex Manager"
        '
        'LicWizPicture
        '
        Me.LicWizPicture.Image = CType(resources.GetObject("LicWizPicture.Image"), System.Drawing.Image)
        Me.LicWizPicture.Location = New System.Drawing.Point(21, 21)
        Me.LicWizPicture.Name = "LicWizPicture"
        Me.LicWizPicture.Size = New System.Drawing.Size(120, 307)
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me.LicWizPicture, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicWizPicture.TabIndex = 3
        Me.LicWizPicture.TabStop = False
        '
        'LicWiz_ActivateMode
        '
        Me.LicWiz_ActivateMode.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.LicWiz_ActivateMode.CheckedIndex = 0
        ValueListItem1.DataValue = "UseNFBasic"
        ValueListItem1.DisplayText = "Elvobex Manager Basic"
        ValueListItem2.DataValue = "ActivateENT30DaysDemo"
        ValueListItem2.DisplayText = "Elvobex Manager ENTERPRISE 30-Tage-Demo"
        ValueListItem3.DataValue = "ActivateWithLicenseFile"
        ValueListItem3.DisplayText = "Aktivieren mit einer Lizenzdatei (nur für ENTERPRISE-VERSIONEN)"
        ValueListItem4.DataValue = "ActivateWithSN"
        ValueListItem4.DisplayText = "Aktivieren mit einer Serien-Nummer"
        Me.LicWiz_ActivateMode.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4})
        Me.LicWiz_ActivateMode.ItemSpacingVertical = 15
        Me.LicWiz_ActivateMode.Location = New System.Drawing.Point(195, 109)
        Me.LicWiz_ActivateMode.Name = "LicWiz_ActivateMode"
        Me.LicWiz_ActivateMode.Size = New System.Drawing.Size(426, 126)
        Me.LicWiz_ActivateMode.TabIndex = 30
        Me.LicWiz_ActivateMode.Text = "Elvobex Manager Basic"
        Me.LicWiz_ActivateMode.Visible = False
        '
        'LicWiz_Notice2_Label
        '
        Me.LicWiz_Notice2_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_Notice2_Label.Location = New System.Drawing.Point(169, 270)
        Me.LicWiz_Notice2_Label.Name = "LicWiz_Notice2_Label"
        Me.LicWiz_Notice2_Label.Size = New System.Drawing.Size(452, 58)
        Me.LicWiz_Notice2_Label.TabIndex = 31
        Me.LicWiz_Notice2_Label.Text = "Wählen Sie aus, wie Sie das Produkt nutzen möchten:"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(435, 359)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(90, 24)
        Me.Cancel_Button.TabIndex = 12
        Me.Cancel_Button.Text = "&Abbrechen"
        '
        'Next_Button
        '
        Me.Next_Button.Location = New System.Drawing.Point(531, 359)
        Me.Next_Button.Name = "Next_Button"
        Me.Next_Button.Size = New System.Drawing.Size(90, 24)
        Me.Next_Button.TabIndex = 10
        Me.Next_Button.Text = "&Weiter  >>"
        '
        'LicWiz_BasicMode
        '
        Me.LicWiz_BasicMode.AutoSize = True
        Me.LicWiz_BasicMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_BasicMode.Location = New System.Drawing.Point(195, 114)
        Me.LicWiz_BasicMode.Name = "LicWiz_BasicMode"
        Me.LicWiz_BasicMode.Size = New System.Drawing.Size(52, 18)
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me.LicWiz_BasicMode, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicWiz_BasicMode.TabIndex = 2
        Me.LicWiz_BasicMode.TabStop = True
        Me.LicWiz_BasicMode.Text = "Basic"
        Me.LicWiz_BasicMode.UseVisualStyleBackColor = True
        '
        'LicWiz_DemoMode
        '
        Me.LicWiz_DemoMode.AutoSize = True
        Me.LicWiz_DemoMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_DemoMode.Location = New System.Drawing.Point(195, 147)
        Me.LicWiz_DemoMode.Name = "LicWiz_DemoMode"
        Me.LicWiz_DemoMode.Size = New System.Drawing.Size(52, 18)
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me.LicWiz_DemoMode, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicWiz_DemoMode.TabIndex = 4
        Me.LicWiz_DemoMode.TabStop = True
        Me.LicWiz_DemoMode.Text = "Demo"
        Me.LicWiz_DemoMode.UseVisualStyleBackColor = True
        '
        'LicWiz_LicenseFileMode
        '
        Me.LicWiz_LicenseFileMode.AutoSize = True
        Me.LicWiz_LicenseFileMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_LicenseFileMode.Location = New System.Drawing.Point(195, 180)
        Me.LicWiz_LicenseFileMode.Name = "LicWiz_LicenseFileMode"
        Me.LicWiz_LicenseFileMode.Size = New System.Drawing.Size(80, 18)
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me.LicWiz_LicenseFileMode, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicWiz_LicenseFileMode.TabIndex = 6
        Me.LicWiz_LicenseFileMode.TabStop = True
        Me.LicWiz_LicenseFileMode.Text = "Lizenzdatei"
        Me.LicWiz_LicenseFileMode.UseVisualStyleBackColor = True
        '
        'LicWiz_SNMode
        '
        Me.LicWiz_SNMode.AutoSize = True
        Me.LicWiz_SNMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicWiz_SNMode.Location = New System.Drawing.Point(195, 213)
        Me.LicWiz_SNMode.Name = "LicWiz_SNMode"
        Me.LicWiz_SNMode.Size = New System.Drawing.Size(42, 18)
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me.LicWiz_SNMode, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicWiz_SNMode.TabIndex = 8
        Me.LicWiz_SNMode.TabStop = True
        Me.LicWiz_SNMode.Text = "S/N"
        Me.LicWiz_SNMode.UseVisualStyleBackColor = True
        '
        'LicenseAssistantForm_Fill_Panel
        '
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_SNMode)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_LicenseFileMode)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_DemoMode)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_BasicMode)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.Next_Button)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.Cancel_Button)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_Notice2_Label)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_ActivateMode)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_Notice1_Label)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWiz_Title_Label)
        Me.LicenseAssistantForm_Fill_Panel.Controls.Add(Me.LicWizPicture)
        Me.LicenseAssistantForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LicenseAssistantForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LicenseAssistantForm_Fill_Panel.Location = New System.Drawing.Point(4, 24)
        Me.LicenseAssistantForm_Fill_Panel.Name = "LicenseAssistantForm_Fill_Panel"
        Me.LicenseAssistantForm_Fill_Panel.Size = New System.Drawing.Size(639, 400)
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me.LicenseAssistantForm_Fill_Panel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicenseAssistantForm_Fill_Panel.TabIndex = 0
        '
        '_LicenseAssistantForm_Toolbars_Dock_Area_Left
        '
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 4
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 24)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.Name = "_LicenseAssistantForm_Toolbars_Dock_Area_Left"
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(4, 400)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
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
        '
        '_LicenseAssistantForm_Toolbars_Dock_Area_Right
        '
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 4
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(643, 24)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.Name = "_LicenseAssistantForm_Toolbars_Dock_Area_Right"
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(4, 400)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_LicenseAssistantForm_Toolbars_Dock_Area_Top
        '
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.Name = "_LicenseAssistantForm_Toolbars_Dock_Area_Top"
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(647, 24)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_LicenseAssistantForm_Toolbars_Dock_Area_Bottom
        '
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 4
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 424)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.Name = "_LicenseAssistantForm_Toolbars_Dock_Area_Bottom"
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(647, 4)
        Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'LicenseAssistantForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(647, 428)
        Me.Controls.Add(Me.LicenseAssistantForm_Fill_Panel)
        Me.Controls.Add(Me._LicenseAssistantForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._LicenseAssistantForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._LicenseAssistantForm_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._LicenseAssistantForm_Toolbars_Dock_Area_Bottom)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseAssistantForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.LicenseAssistentForm_InboxControlStyler.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.Text = "License-Assistent"
        CType(Me.LicWizPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicWiz_ActivateMode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicenseAssistentForm_InboxControlStyler, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LicenseAssistantForm_Fill_Panel.ResumeLayout(False)
        Me.LicenseAssistantForm_Fill_Panel.PerformLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region ' Designer-Code

#Region "Dispose"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (Not Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region ' Dispose

End Class 'LicenseAssistantForm
