Namespace controls
Partial Class DetailControlClass
    Inherits NfControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer


    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Editor As HTMLEditor
    Friend WithEvents pnRow1 As System.Windows.Forms.Panel
    Friend WithEvents cbTargetType As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cmdRow1 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdRow3 As Infragistics.Win.Misc.UltraButton
    Friend WithEvents pnRow3 As System.Windows.Forms.Panel
    Public WithEvents lbTitle As System.Windows.Forms.Label
    Public WithEvents lbDate As System.Windows.Forms.Label
    Friend WithEvents pnRow4 As System.Windows.Forms.Panel
    Public WithEvents lbKeywords As System.Windows.Forms.Label
    Public WithEvents lbFile As System.Windows.Forms.Label
    Public WithEvents lbTarget As System.Windows.Forms.Label
    Friend WithEvents cbTarget As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents ToolBars As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents _DetailControlClass_Toolbars_Dock_Area_Left As ErrorCatchingTooblarArea
    Friend WithEvents _DetailControlClass_Toolbars_Dock_Area_Right As ErrorCatchingTooblarArea
    Friend WithEvents _DetailControlClass_Toolbars_Dock_Area_Top As ErrorCatchingTooblarArea
    Friend WithEvents cmdRow4 As Infragistics.Win.Misc.UltraButton
    Public WithEvents pnCoverAll As System.Windows.Forms.Panel
    Public WithEvents txtTitle As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Public WithEvents txtKeywords As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Public WithEvents txtFile As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents picDocState As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Public WithEvents txtDate As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents _DetailControlClass_Toolbars_Dock_Area_Bottom As ErrorCatchingTooblarArea
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Die Prozedur kann mit dem Windows Form-Designer modifiziert werden.  Die Verwendung des 
    'Code-Editors ist zum Ändern nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DetailControlClass))
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("DetailFind")
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Editor = New HTMLEditor
        Me.pnRow1 = New System.Windows.Forms.Panel
        Me.lbFile = New System.Windows.Forms.Label
        Me.txtFile = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cbTarget = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cbTargetType = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lbTarget = New System.Windows.Forms.Label
        Me.cmdRow1 = New Infragistics.Win.Misc.UltraButton
        Me.cmdRow3 = New Infragistics.Win.Misc.UltraButton
        Me.pnRow3 = New System.Windows.Forms.Panel
        Me.txtDate = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.picDocState = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.txtTitle = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lbTitle = New System.Windows.Forms.Label
        Me.lbDate = New System.Windows.Forms.Label
        Me.pnRow4 = New System.Windows.Forms.Panel
        Me.txtKeywords = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lbKeywords = New System.Windows.Forms.Label
        Me.ToolBars = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.cmdRow4 = New Infragistics.Win.Misc.UltraButton
        Me.pnCoverAll = New System.Windows.Forms.Panel
        Me._DetailControlClass_Toolbars_Dock_Area_Left = New ErrorCatchingTooblarArea
        Me._DetailControlClass_Toolbars_Dock_Area_Right = New ErrorCatchingTooblarArea
        Me._DetailControlClass_Toolbars_Dock_Area_Top = New ErrorCatchingTooblarArea
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom = New ErrorCatchingTooblarArea
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.pnRow1.SuspendLayout()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbTarget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbTargetType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnRow3.SuspendLayout()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnRow4.SuspendLayout()
        CType(Me.txtKeywords, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToolBars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanel.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Editor
        '
        Me.Editor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Editor.Location = New System.Drawing.Point(3, 58)
        Me.Editor.Name = "Editor"
        Me.Editor.ReadOnlyMode = False
        Me.Editor.SelectionFontName = "Verdana"
        Me.Editor.Size = New System.Drawing.Size(691, 237)
        Me.Editor.TabIndex = 1
        '
        'pnRow1
        '
        Me.pnRow1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnRow1.Controls.Add(Me.lbFile)
        Me.pnRow1.Controls.Add(Me.txtFile)
        Me.pnRow1.Controls.Add(Me.cbTarget)
        Me.pnRow1.Controls.Add(Me.cbTargetType)
        Me.pnRow1.Controls.Add(Me.lbTarget)
        Me.pnRow1.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.pnRow1.Location = New System.Drawing.Point(0, 2)
        Me.pnRow1.Name = "pnRow1"
        Me.pnRow1.Size = New System.Drawing.Size(702, 24)
        Me.pnRow1.TabIndex = 42
        '
        'lbFile
        '
        Me.lbFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbFile.Location = New System.Drawing.Point(3, 4)
        Me.lbFile.Name = "lbFile"
        Me.lbFile.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.lbFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbFile.Size = New System.Drawing.Size(41, 14)
        Me.lbFile.TabIndex = 25
        Me.lbFile.Text = "File: "
        '
        'txtFile
        '
        Me.txtFile.AlwaysInEditMode = True
        Me.txtFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.BackColor = System.Drawing.SystemColors.Window
        Appearance1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFile.Appearance = Appearance1
        Me.txtFile.BackColor = System.Drawing.SystemColors.Window
        Me.txtFile.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.txtFile.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtFile.Location = New System.Drawing.Point(48, 4)
        Me.txtFile.MaxLength = 200
        Me.txtFile.Name = "txtFile"
        Me.txtFile.ReadOnly = True
        Me.txtFile.Size = New System.Drawing.Size(382, 17)
        Me.txtFile.TabIndex = 5
        '
        'cbTarget
        '
        Me.cbTarget.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.BackColor = System.Drawing.Color.White
        Appearance2.BackColor2 = System.Drawing.Color.White
        Appearance2.BackColorDisabled = System.Drawing.Color.White
        Appearance2.BackColorDisabled2 = System.Drawing.Color.White
        Me.cbTarget.Appearance = Appearance2
        Me.cbTarget.BackColor = System.Drawing.Color.White
        Me.cbTarget.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.cbTarget.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbTarget.Location = New System.Drawing.Point(566, 4)
        Me.cbTarget.Name = "cbTarget"
        Me.cbTarget.ShowInkButton = CType(1, Infragistics.Win.ShowInkButton)
        Me.cbTarget.Size = New System.Drawing.Size(128, 17)
        Me.cbTarget.SyncWithCurrencyManager = False
        Me.cbTarget.TabIndex = 7
        Me.cbTarget.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cbTargetType
        '
        Me.cbTargetType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbTargetType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.cbTargetType.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cbTargetType.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cbTargetType.Location = New System.Drawing.Point(486, 4)
        Me.cbTargetType.Name = "cbTargetType"
        Me.cbTargetType.ShowInkButton = CType(1, Infragistics.Win.ShowInkButton)
        Me.cbTargetType.Size = New System.Drawing.Size(72, 17)
        Me.cbTargetType.SyncWithCurrencyManager = False
        Me.cbTargetType.TabIndex = 6
        Me.cbTargetType.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'lbTarget
        '
        Me.lbTarget.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbTarget.AutoSize = True
        Me.lbTarget.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbTarget.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTarget.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbTarget.Location = New System.Drawing.Point(438, 4)
        Me.lbTarget.Name = "lbTarget"
        Me.lbTarget.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.lbTarget.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbTarget.Size = New System.Drawing.Size(47, 16)
        Me.lbTarget.TabIndex = 24
        Me.lbTarget.Text = "Position:"
        '
        'cmdRow1
        '
        Me.cmdRow1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance3.Image = CType(resources.GetObject("Appearance3.Image"), Object)
        Me.cmdRow1.Appearance = Appearance3
        Me.cmdRow1.ButtonStyle = CType(4, Infragistics.Win.UIElementButtonStyle)
        Me.cmdRow1.ImageSize = New System.Drawing.Size(13, 13)
        Me.cmdRow1.Location = New System.Drawing.Point(689, 2)
        Me.cmdRow1.Name = "cmdRow1"
        Me.cmdRow1.Size = New System.Drawing.Size(21, 21)
        Me.cmdRow1.TabIndex = 4
        Me.cmdRow1.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.cmdRow1.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdRow3
        '
        Me.cmdRow3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        Me.cmdRow3.Appearance = Appearance4
        Me.cmdRow3.ButtonStyle = CType(4, Infragistics.Win.UIElementButtonStyle)
        Me.cmdRow3.ImageSize = New System.Drawing.Size(13, 13)
        Me.cmdRow3.Location = New System.Drawing.Point(689, 26)
        Me.cmdRow3.Name = "cmdRow3"
        Me.cmdRow3.Size = New System.Drawing.Size(21, 21)
        Me.cmdRow3.TabIndex = 8
        Me.cmdRow3.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.cmdRow3.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        Me.cmdRow3.Visible = False
        '
        'pnRow3
        '
        Me.pnRow3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnRow3.Controls.Add(Me.txtDate)
        Me.pnRow3.Controls.Add(Me.picDocState)
        Me.pnRow3.Controls.Add(Me.txtTitle)
        Me.pnRow3.Controls.Add(Me.lbTitle)
        Me.pnRow3.Controls.Add(Me.lbDate)
        Me.pnRow3.Location = New System.Drawing.Point(0, 26)
        Me.pnRow3.Name = "pnRow3"
        Me.pnRow3.Size = New System.Drawing.Size(702, 24)
        Me.pnRow3.TabIndex = 47
        '
        'txtDate
        '
        Me.txtDate.AlwaysInEditMode = True
        Appearance5.BackColor = System.Drawing.SystemColors.Window
        Appearance5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDate.Appearance = Appearance5
        Me.txtDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtDate.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.txtDate.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtDate.Location = New System.Drawing.Point(63, 4)
        Me.txtDate.MaxLength = 200
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(71, 17)
        Me.txtDate.TabIndex = 8
        '
        'picDocState
        '
        Appearance6.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.BackwardDiagonal
        Appearance6.BorderColor = System.Drawing.SystemColors.GrayText
        Appearance6.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance6.ImageVAlign = Infragistics.Win.VAlign.Bottom
        Me.picDocState.Appearance = Appearance6
        Me.picDocState.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.picDocState.BorderShadowColor = System.Drawing.Color.Empty
        Me.picDocState.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.picDocState.Location = New System.Drawing.Point(4, 4)
        Me.picDocState.Name = "picDocState"
        Me.picDocState.ScaleImage = Infragistics.Win.ScaleImage.Never
        Me.picDocState.Size = New System.Drawing.Size(17, 17)
        Me.picDocState.TabIndex = 52
        '
        'txtTitle
        '
        Me.txtTitle.AlwaysInEditMode = True
        Me.txtTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance7.BackColor = System.Drawing.SystemColors.Window
        Appearance7.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTitle.Appearance = Appearance7
        Me.txtTitle.BackColor = System.Drawing.SystemColors.Window
        Me.txtTitle.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.txtTitle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtTitle.Location = New System.Drawing.Point(173, 4)
        Me.txtTitle.MaxLength = 200
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(521, 17)
        Me.txtTitle.TabIndex = 9
        '
        'lbTitle
        '
        Me.lbTitle.AutoSize = True
        Me.lbTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbTitle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbTitle.Location = New System.Drawing.Point(138, 4)
        Me.lbTitle.Name = "lbTitle"
        Me.lbTitle.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.lbTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbTitle.Size = New System.Drawing.Size(29, 16)
        Me.lbTitle.TabIndex = 38
        Me.lbTitle.Text = "Title:"
        '
        'lbDate
        '
        Me.lbDate.AutoSize = True
        Me.lbDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbDate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbDate.Location = New System.Drawing.Point(21, 4)
        Me.lbDate.Name = "lbDate"
        Me.lbDate.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.lbDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbDate.Size = New System.Drawing.Size(32, 16)
        Me.lbDate.TabIndex = 37
        Me.lbDate.Text = "Date:"
        '
        'pnRow4
        '
        Me.pnRow4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnRow4.Controls.Add(Me.txtKeywords)
        Me.pnRow4.Controls.Add(Me.lbKeywords)
        Me.pnRow4.Location = New System.Drawing.Point(0, 300)
        Me.pnRow4.Name = "pnRow4"
        Me.pnRow4.Size = New System.Drawing.Size(694, 24)
        Me.pnRow4.TabIndex = 48
        '
        'txtKeywords
        '
        Me.txtKeywords.AlwaysInEditMode = True
        Me.txtKeywords.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance8.BackColor = System.Drawing.SystemColors.Window
        Appearance8.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtKeywords.Appearance = Appearance8
        Me.txtKeywords.BackColor = System.Drawing.SystemColors.Window
        Me.txtKeywords.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.txtKeywords.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtKeywords.Location = New System.Drawing.Point(79, 3)
        Me.txtKeywords.MaxLength = 200
        Me.txtKeywords.Name = "txtKeywords"
        Me.txtKeywords.Size = New System.Drawing.Size(615, 17)
        Me.txtKeywords.TabIndex = 3
        '
        'lbKeywords
        '
        Me.lbKeywords.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbKeywords.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbKeywords.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbKeywords.Location = New System.Drawing.Point(3, 4)
        Me.lbKeywords.Name = "lbKeywords"
        Me.lbKeywords.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.lbKeywords.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbKeywords.Size = New System.Drawing.Size(77, 17)
        Me.lbKeywords.TabIndex = 34
        Me.lbKeywords.Text = "Keywords:"
        '
        'ToolBars
        '
        Me.ToolBars.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.[True]
        Me.ToolBars.DesignerFlags = 1
        Me.ToolBars.DockWithinContainer = Me
        Me.ToolBars.LockToolbars = True
        Me.ToolBars.MdiMergeable = False
        Me.ToolBars.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
        Me.ToolBars.ShowFullMenusDelay = 500
        Me.ToolBars.ShowQuickCustomizeButton = False
        Me.ToolBars.ShowShortcutsInToolTips = True
        Me.ToolBars.Style = CType(2, Infragistics.Win.UltraWinToolbars.ToolbarStyle)
        Me.ToolBars.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        Me.ToolBars.ToolbarSettings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        Me.ToolBars.ToolbarSettings.PaddingBottom = 5
        Me.ToolBars.ToolbarSettings.PaddingLeft = 5
        Me.ToolBars.ToolbarSettings.PaddingRight = 5
        Me.ToolBars.ToolbarSettings.PaddingTop = 5
        Me.ToolBars.ToolbarSettings.ToolDisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways
        Me.ToolBars.ToolbarSettings.ToolSpacing = 3
        ButtonTool1.SharedPropsInternal.Caption = "&Find..."
        Me.ToolBars.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1})
        '
        'MainPanel
        '
        Me.MainPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.MainPanel.Controls.Add(Me.cmdRow4)
        Me.MainPanel.Controls.Add(Me.cmdRow3)
        Me.MainPanel.Controls.Add(Me.cmdRow1)
        Me.MainPanel.Controls.Add(Me.pnRow4)
        Me.MainPanel.Controls.Add(Me.pnRow3)
        Me.MainPanel.Controls.Add(Me.pnRow1)
        Me.MainPanel.Controls.Add(Me.Editor)
        Me.MainPanel.Controls.Add(Me.pnCoverAll)
        Me.MainPanel.Cursor = System.Windows.Forms.Cursors.Default
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(718, 333)
        Me.MainPanel.TabIndex = 0
        '
        'cmdRow4
        '
        Me.cmdRow4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance9.Image = CType(resources.GetObject("Appearance9.Image"), Object)
        Me.cmdRow4.Appearance = Appearance9
        Me.cmdRow4.ButtonStyle = CType(4, Infragistics.Win.UIElementButtonStyle)
        Me.cmdRow4.ImageSize = New System.Drawing.Size(13, 13)
        Me.cmdRow4.Location = New System.Drawing.Point(689, 299)
        Me.cmdRow4.Name = "cmdRow4"
        Me.cmdRow4.Size = New System.Drawing.Size(21, 21)
        Me.cmdRow4.TabIndex = 2
        Me.cmdRow4.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.cmdRow4.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        Me.cmdRow4.Visible = False
        '
        'pnCoverAll
        '
        Me.pnCoverAll.BackColor = System.Drawing.SystemColors.Control
        Me.pnCoverAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnCoverAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnCoverAll.Location = New System.Drawing.Point(343, 150)
        Me.pnCoverAll.Name = "pnCoverAll"
        Me.pnCoverAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnCoverAll.Size = New System.Drawing.Size(33, 33)
        Me.pnCoverAll.TabIndex = 50
        Me.pnCoverAll.Text = "Frame1"
        '
        '_DetailControlClass_Toolbars_Dock_Area_Left
        '
        Me._DetailControlClass_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DetailControlClass_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._DetailControlClass_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._DetailControlClass_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DetailControlClass_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._DetailControlClass_Toolbars_Dock_Area_Left.Name = "_DetailControlClass_Toolbars_Dock_Area_Left"
        Me._DetailControlClass_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 333)
        Me._DetailControlClass_Toolbars_Dock_Area_Left.ToolbarsManager = Me.ToolBars
        '
        '_DetailControlClass_Toolbars_Dock_Area_Right
        '
        Me._DetailControlClass_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DetailControlClass_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._DetailControlClass_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._DetailControlClass_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DetailControlClass_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(718, 0)
        Me._DetailControlClass_Toolbars_Dock_Area_Right.Name = "_DetailControlClass_Toolbars_Dock_Area_Right"
        Me._DetailControlClass_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 333)
        Me._DetailControlClass_Toolbars_Dock_Area_Right.ToolbarsManager = Me.ToolBars
        '
        '_DetailControlClass_Toolbars_Dock_Area_Top
        '
        Me._DetailControlClass_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DetailControlClass_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._DetailControlClass_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._DetailControlClass_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DetailControlClass_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._DetailControlClass_Toolbars_Dock_Area_Top.Name = "_DetailControlClass_Toolbars_Dock_Area_Top"
        Me._DetailControlClass_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(718, 0)
        Me._DetailControlClass_Toolbars_Dock_Area_Top.ToolbarsManager = Me.ToolBars
        '
        '_DetailControlClass_Toolbars_Dock_Area_Bottom
        '
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 333)
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.Name = "_DetailControlClass_Toolbars_Dock_Area_Bottom"
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(718, 0)
        Me._DetailControlClass_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.ToolBars
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'DetailControlClass
        '
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me._DetailControlClass_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._DetailControlClass_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._DetailControlClass_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._DetailControlClass_Toolbars_Dock_Area_Bottom)
        Me.Name = "DetailControlClass"
        Me.Size = New System.Drawing.Size(718, 333)
        Me.pnRow1.ResumeLayout(False)
        Me.pnRow1.PerformLayout()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbTarget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbTargetType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnRow3.ResumeLayout(False)
        Me.pnRow3.PerformLayout()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnRow4.ResumeLayout(False)
        Me.pnRow4.PerformLayout()
        CType(Me.txtKeywords, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToolBars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanel.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
