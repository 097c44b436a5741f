<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseForm))
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.LicensePicture = New System.Windows.Forms.PictureBox
        Me.LicenseNotice1_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseNotice2_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseNotice3_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseKey_Label = New Infragistics.Win.Misc.UltraLabel
        Me.Surname_Label = New Infragistics.Win.Misc.UltraLabel
        Me.Firstname_Label = New Infragistics.Win.Misc.UltraLabel
        Me.Title_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseNo_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseType_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseUsingLimit_Label = New Infragistics.Win.Misc.UltraLabel
        Me.Firma_Label = New Infragistics.Win.Misc.UltraLabel
        Me.LicenseKey_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Firma_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Lastname_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Firstname_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Title_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.LicenseNo_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.LicenseType_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.LicenseUsingLimit_Edit = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Ok_Button = New Infragistics.Win.Misc.UltraButton
        Me.Cancel_Button = New Infragistics.Win.Misc.UltraButton
        Me.LicenseForm_InboxControlStyler = New Infragistics.Win.AppStyling.Runtime.InboxControlStyler(Me.components)
        Me.LicenseForm_Fill_Panel = New System.Windows.Forms.Panel
        Me.txtPrefix = New System.Windows.Forms.TextBox
        Me._LicenseForm_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._LicenseForm_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._LicenseForm_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._LicenseForm_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        CType(Me.LicensePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicenseKey_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Firma_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Lastname_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Firstname_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Title_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicenseNo_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicenseType_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicenseUsingLimit_Edit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LicenseForm_InboxControlStyler, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LicenseForm_Fill_Panel.SuspendLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LicensePicture
        '
        Me.LicensePicture.Image = CType(resources.GetObject("LicensePicture.Image"), System.Drawing.Image)
        Me.LicensePicture.Location = New System.Drawing.Point(23, 24)
        Me.LicensePicture.Name = "LicensePicture"
        Me.LicensePicture.Size = New System.Drawing.Size(120, 306)
        Me.LicensePicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.LicenseForm_InboxControlStyler.SetStyleSettings(Me.LicensePicture, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicensePicture.TabIndex = 0
        Me.LicensePicture.TabStop = False
        '
        'LicenseNotice1_Label
        '
        Me.LicenseNotice1_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseNotice1_Label.Location = New System.Drawing.Point(171, 21)
        Me.LicenseNotice1_Label.Name = "LicenseNotice1_Label"
        Me.LicenseNotice1_Label.Size = New System.Drawing.Size(387, 48)
        Me.LicenseNotice1_Label.TabIndex = 1
        Me.LicenseNotice1_Label.Text = "Lizenz zur Nutzung der Elvobex-Software"
        '
        'LicenseNotice2_Label
        '
        Me.LicenseNotice2_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseNotice2_Label.Location = New System.Drawing.Point(171, 70)
        Me.LicenseNotice2_Label.Name = "LicenseNotice2_Label"
        Me.LicenseNotice2_Label.Size = New System.Drawing.Size(387, 25)
        Me.LicenseNotice2_Label.TabIndex = 2
        Me.LicenseNotice2_Label.Text = "Bitte geben Sie Ihren Lizenzschlüssel ein."
        '
        'LicenseNotice3_Label
        '
        Me.LicenseNotice3_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseNotice3_Label.Location = New System.Drawing.Point(171, 95)
        Me.LicenseNotice3_Label.Name = "LicenseNotice3_Label"
        Me.LicenseNotice3_Label.Size = New System.Drawing.Size(387, 60)
        Me.LicenseNotice3_Label.TabIndex = 3
        Me.LicenseNotice3_Label.Text = "Sollte das Programm Ihre Lizenz nicht auf Anhieb erkennen, überprüfen Sie bitte di" & _
            "e Seriennummer und stellen Sie sicher, dass sie richtig eingegeben ist."
        '
        'LicenseKey_Label
        '
        Me.LicenseKey_Label.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseKey_Label.Location = New System.Drawing.Point(171, 170)
        Me.LicenseKey_Label.Name = "LicenseKey_Label"
        Me.LicenseKey_Label.Size = New System.Drawing.Size(125, 25)
        Me.LicenseKey_Label.TabIndex = 4
        Me.LicenseKey_Label.Text = "Lizenzschlüssel:"
        '
        'Surname_Label
        '
        Me.Surname_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Surname_Label.Location = New System.Drawing.Point(171, 302)
        Me.Surname_Label.Name = "Surname_Label"
        Me.Surname_Label.Size = New System.Drawing.Size(162, 23)
        Me.Surname_Label.TabIndex = 5
        Me.Surname_Label.Text = "Name oder Abteilung:"
        '
        'Firstname_Label
        '
        Me.Firstname_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Firstname_Label.Location = New System.Drawing.Point(348, 302)
        Me.Firstname_Label.Name = "Firstname_Label"
        Me.Firstname_Label.Size = New System.Drawing.Size(100, 23)
        Me.Firstname_Label.TabIndex = 6
        Me.Firstname_Label.Text = "Vorname:"
        '
        'Title_Label
        '
        Me.Title_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Title_Label.Location = New System.Drawing.Point(463, 302)
        Me.Title_Label.Name = "Title_Label"
        Me.Title_Label.Size = New System.Drawing.Size(95, 23)
        Me.Title_Label.TabIndex = 7
        Me.Title_Label.Text = "Titel"
        '
        'LicenseNo_Label
        '
        Me.LicenseNo_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseNo_Label.Location = New System.Drawing.Point(171, 355)
        Me.LicenseNo_Label.Name = "LicenseNo_Label"
        Me.LicenseNo_Label.Size = New System.Drawing.Size(162, 25)
        Me.LicenseNo_Label.TabIndex = 8
        Me.LicenseNo_Label.Text = "Lizenz-Nr.:"
        '
        'LicenseType_Label
        '
        Me.LicenseType_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseType_Label.Location = New System.Drawing.Point(348, 355)
        Me.LicenseType_Label.Name = "LicenseType_Label"
        Me.LicenseType_Label.Size = New System.Drawing.Size(100, 25)
        Me.LicenseType_Label.TabIndex = 9
        Me.LicenseType_Label.Text = "Lizenz-Typ:"
        '
        'LicenseUsingLimit_Label
        '
        Me.LicenseUsingLimit_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseUsingLimit_Label.Location = New System.Drawing.Point(463, 355)
        Me.LicenseUsingLimit_Label.Name = "LicenseUsingLimit_Label"
        Me.LicenseUsingLimit_Label.Size = New System.Drawing.Size(95, 25)
        Me.LicenseUsingLimit_Label.TabIndex = 10
        Me.LicenseUsingLimit_Label.Text = "Limit:"
        '
        'Firma_Label
        '
        Me.Firma_Label.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Firma_Label.Location = New System.Drawing.Point(171, 248)
        Me.Firma_Label.Name = "Firma_Label"
        Me.Firma_Label.Size = New System.Drawing.Size(100, 19)
        Me.Firma_Label.TabIndex = 11
        Me.Firma_Label.Text = "Firma:"
        '
        'LicenseKey_Edit
        '
        Me.LicenseKey_Edit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseKey_Edit.Location = New System.Drawing.Point(171, 191)
        Me.LicenseKey_Edit.Name = "LicenseKey_Edit"
        Me.LicenseKey_Edit.Size = New System.Drawing.Size(387, 23)
        Me.LicenseKey_Edit.TabIndex = 12
        '
        'Firma_Edit
        '
        Me.Firma_Edit.Location = New System.Drawing.Point(171, 265)
        Me.Firma_Edit.Name = "Firma_Edit"
        Me.Firma_Edit.Size = New System.Drawing.Size(387, 21)
        Me.Firma_Edit.TabIndex = 13
        '
        'Lastname_Edit
        '
        Me.Lastname_Edit.Location = New System.Drawing.Point(171, 319)
        Me.Lastname_Edit.Name = "Lastname_Edit"
        Me.Lastname_Edit.Size = New System.Drawing.Size(162, 21)
        Me.Lastname_Edit.TabIndex = 14
        '
        'Firstname_Edit
        '
        Me.Firstname_Edit.Location = New System.Drawing.Point(348, 319)
        Me.Firstname_Edit.Name = "Firstname_Edit"
        Me.Firstname_Edit.Size = New System.Drawing.Size(100, 21)
        Me.Firstname_Edit.TabIndex = 15
        '
        'Title_Edit
        '
        Me.Title_Edit.Location = New System.Drawing.Point(463, 319)
        Me.Title_Edit.Name = "Title_Edit"
        Me.Title_Edit.Size = New System.Drawing.Size(95, 21)
        Me.Title_Edit.TabIndex = 16
        '
        'LicenseNo_Edit
        '
        Me.LicenseNo_Edit.Location = New System.Drawing.Point(171, 373)
        Me.LicenseNo_Edit.Name = "LicenseNo_Edit"
        Me.LicenseNo_Edit.ReadOnly = True
        Me.LicenseNo_Edit.Size = New System.Drawing.Size(162, 21)
        Me.LicenseNo_Edit.TabIndex = 17
        Me.LicenseNo_Edit.TabStop = False
        '
        'LicenseType_Edit
        '
        Me.LicenseType_Edit.Location = New System.Drawing.Point(348, 373)
        Me.LicenseType_Edit.Name = "LicenseType_Edit"
        Me.LicenseType_Edit.ReadOnly = True
        Me.LicenseType_Edit.Size = New System.Drawing.Size(100, 21)
        Me.LicenseType_Edit.TabIndex = 18
        Me.LicenseType_Edit.TabStop = False
        '
        'LicenseUsingLimit_Edit
        '
        Me.LicenseUsingLimit_Edit.Location = New System.Drawing.Point(463, 373)
        Me.LicenseUsingLimit_Edit.Name = "LicenseUsingLimit_Edit"
        Me.LicenseUsingLimit_Edit.ReadOnly = True
        Me.LicenseUsingLimit_Edit.Size = New System.Drawing.Size(95, 21)
        Me.LicenseUsingLimit_Edit.TabIndex = 19
        Me.LicenseUsingLimit_Edit.TabStop = False
        '
        'Ok_Button
        '
        Me.Ok_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Ok_Button.Enabled = False
        Me.Ok_Button.Location = New System.Drawing.Point(372, 433)
        Me.Ok_Button.Name = "Ok_Button"
        Me.Ok_Button.Size = New System.Drawing.Size(90, 24)
        Me.Ok_Button.TabIndex = 20
        Me.Ok_Button.Text = "&Ok"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(468, 433)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(90, 24)
        Me.Cancel_Button.TabIndex = 21
        Me.Cancel_Button.Text = "&Abbrechen"
        '
        'LicenseForm_Fill_Panel
        '
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.txtPrefix)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Cancel_Button)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Ok_Button)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseUsingLimit_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseType_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseNo_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Title_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Firstname_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Lastname_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Firma_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseKey_Edit)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Firma_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseUsingLimit_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseType_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseNo_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Title_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Firstname_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.Surname_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseKey_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseNotice3_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseNotice2_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicenseNotice1_Label)
        Me.LicenseForm_Fill_Panel.Controls.Add(Me.LicensePicture)
        Me.LicenseForm_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LicenseForm_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LicenseForm_Fill_Panel.Location = New System.Drawing.Point(4, 24)
        Me.LicenseForm_Fill_Panel.Name = "LicenseForm_Fill_Panel"
        Me.LicenseForm_Fill_Panel.Size = New System.Drawing.Size(571, 469)
        Me.LicenseForm_InboxControlStyler.SetStyleSettings(Me.LicenseForm_Fill_Panel, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.LicenseForm_Fill_Panel.TabIndex = 0
        '
        'txtPrefix
        '
        Me.txtPrefix.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrefix.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPrefix.Location = New System.Drawing.Point(171, 400)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.ReadOnly = True
        Me.txtPrefix.Size = New System.Drawing.Size(387, 13)
        Me.LicenseForm_InboxControlStyler.SetStyleSettings(Me.txtPrefix, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        Me.txtPrefix.TabIndex = 20
        Me.txtPrefix.TabStop = False
        '
        '_LicenseForm_Toolbars_Dock_Area_Left
        '
        Me._LicenseForm_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseForm_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseForm_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._LicenseForm_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseForm_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 4
        Me._LicenseForm_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 24)
        Me._LicenseForm_Toolbars_Dock_Area_Left.Name = "_LicenseForm_Toolbars_Dock_Area_Left"
        Me._LicenseForm_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(4, 469)
        Me._LicenseForm_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.UltraToolbarsManager1.Office2007UICompatibility = False
        Me.UltraToolbarsManager1.Ribbon.ApplicationMenu.Visible = False
        Appearance2.FontData.BoldAsString = "False"
        Appearance2.TextHAlignAsString = "Left"
        Me.UltraToolbarsManager1.Ribbon.CaptionAreaAppearance = Appearance2
        Me.UltraToolbarsManager1.Ribbon.IsMinimized = True
        Me.UltraToolbarsManager1.Ribbon.QuickAccessToolbar.Visible = False
        Me.UltraToolbarsManager1.Ribbon.Visible = True
        '
        '_LicenseForm_Toolbars_Dock_Area_Right
        '
        Me._LicenseForm_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseForm_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseForm_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._LicenseForm_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseForm_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 4
        Me._LicenseForm_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(575, 24)
        Me._LicenseForm_Toolbars_Dock_Area_Right.Name = "_LicenseForm_Toolbars_Dock_Area_Right"
        Me._LicenseForm_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(4, 469)
        Me._LicenseForm_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_LicenseForm_Toolbars_Dock_Area_Top
        '
        Me._LicenseForm_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseForm_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseForm_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._LicenseForm_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseForm_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._LicenseForm_Toolbars_Dock_Area_Top.Name = "_LicenseForm_Toolbars_Dock_Area_Top"
        Me._LicenseForm_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(579, 24)
        Me._LicenseForm_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_LicenseForm_Toolbars_Dock_Area_Bottom
        '
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 4
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 493)
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.Name = "_LicenseForm_Toolbars_Dock_Area_Bottom"
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(579, 4)
        Me._LicenseForm_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'LicenseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(579, 497)
        Me.Controls.Add(Me.LicenseForm_Fill_Panel)
        Me.Controls.Add(Me._LicenseForm_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._LicenseForm_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._LicenseForm_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._LicenseForm_Toolbars_Dock_Area_Bottom)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.LicenseForm_InboxControlStyler.SetStyleSettings(Me, New Infragistics.Win.AppStyling.Runtime.InboxControlStyleSettings("", Infragistics.Win.DefaultableBoolean.[Default]))
        CType(Me.LicensePicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicenseKey_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Firma_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Lastname_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Firstname_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Title_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicenseNo_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicenseType_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicenseUsingLimit_Edit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LicenseForm_InboxControlStyler, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LicenseForm_Fill_Panel.ResumeLayout(False)
        Me.LicenseForm_Fill_Panel.PerformLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LicensePicture As System.Windows.Forms.PictureBox
    Friend WithEvents LicenseNotice1_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseNotice2_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseNotice3_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseKey_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Surname_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Firstname_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Title_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseNo_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseType_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseUsingLimit_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Firma_Label As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LicenseKey_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Firma_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Lastname_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Firstname_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Title_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents LicenseNo_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents LicenseType_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents LicenseUsingLimit_Edit As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Ok_Button As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Cancel_Button As Infragistics.Win.Misc.UltraButton
    Friend WithEvents LicenseForm_InboxControlStyler As Infragistics.Win.AppStyling.Runtime.InboxControlStyler
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents LicenseForm_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _LicenseForm_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LicenseForm_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LicenseForm_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _LicenseForm_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
End Class
