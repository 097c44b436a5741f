<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HTMLEditor
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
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

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim UndoRedo As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("UndoRedo")
    Dim btnUndo_UndoRedo As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnUndo")
    Dim btnRedo_UndoRedo As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnRedo")
    Dim Combos As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Combos")
    Dim cmbHeader_Combos As Infragistics.Win.UltraWinToolbars.ComboBoxTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool("cmbHeader")
    Dim cmbFont_Combos As Infragistics.Win.UltraWinToolbars.FontListTool = New Infragistics.Win.UltraWinToolbars.FontListTool("cmbFont")
    Dim cmbFontSize_Combos As Infragistics.Win.UltraWinToolbars.ComboBoxTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool("cmbFontSize")
    Dim CharacterFormat As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("CharacterFormat")
    Dim btnBold_CharacterFormat As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnBold", "")
    Dim btnItalic_CharacterFormat As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnItalic", "")
    Dim btnUnderline_CharacterFormat As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnUnderline", "")
    Dim Color_CharacterFormat As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Color")
    Dim btnFontColor_Color As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnFontColor")
    Dim btnBackColor_Color As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnBackColor")
    Dim Justify As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Justify")
    Dim btnJustifyLeft_Justify As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyLeft", "")
    Dim btnJustifyCenter_Justify As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyCenter", "")
    Dim btnJustifyRight_Justify As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyRight", "")
    Dim btnJustifyFull_Justify As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyFull", "")
    Dim Lists As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Lists")
    Dim btnNumberedList_Lists As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnNumberedList", "")
    Dim btnBulletList_Lists As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnBulletList", "")
    Dim btnDecreaseIndent_Lists As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnDecreaseIndent")
    Dim btnIncreaseIndent_Lists As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnIncreaseIndent")
    Dim Special As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("Special")
    Dim btnInsertLink_Special As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnInsertLink")
    Dim btnShowHtmlSource_Special As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnShowHtmlSource")
    Dim btnShowStyleDialog_Special As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnShowStyleDialog")
    Dim btnRemoveFormating_Special As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnRemoveFormating")
    Dim txtActiveElement_Special As Infragistics.Win.UltraWinToolbars.TextBoxTool = New Infragistics.Win.UltraWinToolbars.TextBoxTool("txtActiveElement")
    Dim View As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar("View")
    Dim btnZoomIn_View As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnZoomIn")
    Dim btnZoomOut_View As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnZoomOut")
    Dim btnUndo_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnUndo")
    Dim btnRedo_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnRedo")
    Dim cmbHeader_Tool As Infragistics.Win.UltraWinToolbars.ComboBoxTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool("cmbHeader")
    Dim ValueList1 As Infragistics.Win.ValueList = New Infragistics.Win.ValueList(0)
    Dim cmbFontSize_Tool As Infragistics.Win.UltraWinToolbars.ComboBoxTool = New Infragistics.Win.UltraWinToolbars.ComboBoxTool("cmbFontSize")
    Dim ValueList2 As Infragistics.Win.ValueList = New Infragistics.Win.ValueList(0)
    Dim btnFontColor_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnFontColor")
    Dim btnBackColor_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnBackColor")
    Dim btnIncreaseIndent_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnIncreaseIndent")
    Dim btnDecreaseIndent_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnDecreaseIndent")
    Dim btnInsertLink_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnInsertLink")
    Dim btnShowHtmlSource_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnShowHtmlSource")
    Dim btnShowStyleDialog_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnShowStyleDialog")
    Dim btnRemoveFormating_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnRemoveFormating")
    Dim btnZoomIn_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnZoomIn")
    Dim btnZoomOut_Tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("btnZoomOut")
    Dim cmbFont_Tool As Infragistics.Win.UltraWinToolbars.FontListTool = New Infragistics.Win.UltraWinToolbars.FontListTool("cmbFont")
    Dim btnBold_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnBold", "")
    Dim btnItalic_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnItalic", "")
    Dim btnUnderline_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnUnderline", "")
    Dim btnJustifyLeft_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyLeft", "")
    Dim btnJustifyCenter_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyCenter", "")
    Dim btnJustifyRight_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyRight", "")
    Dim btnJustifyFull_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnJustifyFull", "")
    Dim btnNumberedList_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnNumberedList", "")
    Dim btnBulletList_Tool As Infragistics.Win.UltraWinToolbars.StateButtonTool = New Infragistics.Win.UltraWinToolbars.StateButtonTool("btnBulletList", "")
    Dim txtActiveElement_Tool As Infragistics.Win.UltraWinToolbars.TextBoxTool = New Infragistics.Win.UltraWinToolbars.TextBoxTool("txtActiveElement")
    Me.contextMenu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.cmnuCut = New System.Windows.Forms.ToolStripMenuItem
    Me.cmnuCopy = New System.Windows.Forms.ToolStripMenuItem
    Me.cmnuPasteOrig = New System.Windows.Forms.ToolStripMenuItem
    Me.cmnuPasteNormalized = New System.Windows.Forms.ToolStripMenuItem
    Me.cmnuPastePlainText = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
    Me.cmnuPrint = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
    Me.cmnuZoomIn = New System.Windows.Forms.ToolStripMenuItem
    Me.cmnuZoomOut = New System.Windows.Forms.ToolStripMenuItem
    Me.mWB = New System.Windows.Forms.WebBrowser
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me._HTMLEditor_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me.EditBars = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    Me._HTMLEditor_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me._HTMLEditor_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me.contextMenu1.SuspendLayout()
    CType(Me.EditBars, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'contextMenu1
    '
    Me.contextMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuCut, Me.cmnuCopy, Me.cmnuPasteOrig, Me.cmnuPasteNormalized, Me.cmnuPastePlainText, Me.ToolStripSeparator6, Me.cmnuPrint, Me.ToolStripSeparator8, Me.cmnuZoomIn, Me.cmnuZoomOut})
    Me.contextMenu1.Name = "contextMenu1"
    Me.contextMenu1.Size = New System.Drawing.Size(195, 192)
    '
    'cmnuCut
    '
    Me.cmnuCut.Name = "cmnuCut"
    Me.cmnuCut.Size = New System.Drawing.Size(194, 22)
    Me.cmnuCut.Text = "Cut"
    '
    'cmnuCopy
    '
    Me.cmnuCopy.Name = "cmnuCopy"
    Me.cmnuCopy.Size = New System.Drawing.Size(194, 22)
    Me.cmnuCopy.Text = "Copy"
    '
    'cmnuPasteOrig
    '
    Me.cmnuPasteOrig.Name = "cmnuPasteOrig"
    Me.cmnuPasteOrig.Size = New System.Drawing.Size(194, 22)
    Me.cmnuPasteOrig.Text = "Paste"
    '
    'cmnuPasteNormalized
    '
    Me.cmnuPasteNormalized.Name = "cmnuPasteNormalized"
    Me.cmnuPasteNormalized.Size = New System.Drawing.Size(194, 22)
    Me.cmnuPasteNormalized.Text = "Paste partly formatted"
    '
    'cmnuPastePlainText
    '
    Me.cmnuPastePlainText.Name = "cmnuPastePlainText"
    Me.cmnuPastePlainText.Size = New System.Drawing.Size(194, 22)
    Me.cmnuPastePlainText.Text = "Paste as Plain Text"
    '
    'ToolStripSeparator6
    '
    Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
    Me.ToolStripSeparator6.Size = New System.Drawing.Size(191, 6)
    '
    'cmnuPrint
    '
    Me.cmnuPrint.Name = "cmnuPrint"
    Me.cmnuPrint.Size = New System.Drawing.Size(194, 22)
    Me.cmnuPrint.Text = "Print..."
    '
    'ToolStripSeparator8
    '
    Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
    Me.ToolStripSeparator8.Size = New System.Drawing.Size(191, 6)
    '
    'cmnuZoomIn
    '
    Me.cmnuZoomIn.Name = "cmnuZoomIn"
    Me.cmnuZoomIn.Size = New System.Drawing.Size(194, 22)
    Me.cmnuZoomIn.Text = "Zoom in"
    '
    'cmnuZoomOut
    '
    Me.cmnuZoomOut.Name = "cmnuZoomOut"
    Me.cmnuZoomOut.Size = New System.Drawing.Size(194, 22)
    Me.cmnuZoomOut.Text = "Zoom out"
    '
    'mWB
    '
    Me.mWB.AllowWebBrowserDrop = False
    Me.mWB.ContextMenuStrip = Me.contextMenu1
    Me.mWB.Dock = System.Windows.Forms.DockStyle.Fill
    Me.mWB.IsWebBrowserContextMenuEnabled = False
    Me.mWB.Location = New System.Drawing.Point(0, 212)
    Me.mWB.MinimumSize = New System.Drawing.Size(20, 20)
    Me.mWB.Name = "mWB"
    Me.mWB.Size = New System.Drawing.Size(849, 129)
    Me.mWB.TabIndex = 2
    '
    '_HTMLEditor_Toolbars_Dock_Area_Left
    '
    Me._HTMLEditor_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._HTMLEditor_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
    Me._HTMLEditor_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._HTMLEditor_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
    Me._HTMLEditor_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 212)
    Me._HTMLEditor_Toolbars_Dock_Area_Left.Name = "_HTMLEditor_Toolbars_Dock_Area_Left"
    Me._HTMLEditor_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 129)
    Me._HTMLEditor_Toolbars_Dock_Area_Left.ToolbarsManager = Me.EditBars
    '
    'EditBars
    '
    Me.EditBars.AlwaysShowMenusExpanded = Infragistics.Win.DefaultableBoolean.[True]
    Me.EditBars.DesignerFlags = 1
    Me.EditBars.DockWithinContainer = Me
    Me.EditBars.LockToolbars = True
    Me.EditBars.Office2007UICompatibility = False
    Me.EditBars.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None
    Me.EditBars.ShowFullMenusDelay = 500
    Me.EditBars.ShowQuickCustomizeButton = False
    UndoRedo.DockedColumn = 0
    UndoRedo.DockedRow = 0
    btnUndo_UndoRedo.InstanceProps.IsFirstInGroup = True
    UndoRedo.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnUndo_UndoRedo, btnRedo_UndoRedo})
    UndoRedo.Text = "UndoRedo"
    Combos.DockedColumn = 0
    Combos.DockedRow = 1
    Combos.FloatingLocation = New System.Drawing.Point(375, 210)
    Combos.FloatingSize = New System.Drawing.Size(336, 42)
    Combos.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {cmbHeader_Combos, cmbFont_Combos, cmbFontSize_Combos})
    Combos.Text = "Combos"
    CharacterFormat.DockedColumn = 0
    CharacterFormat.DockedRow = 2
    btnBold_CharacterFormat.InstanceProps.IsFirstInGroup = True
    CharacterFormat.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnBold_CharacterFormat, btnItalic_CharacterFormat, btnUnderline_CharacterFormat})
    CharacterFormat.Text = "CharacterFormat"
    Color_CharacterFormat.DockedColumn = 0
    Color_CharacterFormat.DockedRow = 3
    btnFontColor_Color.InstanceProps.IsFirstInGroup = True
    Color_CharacterFormat.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnFontColor_Color, btnBackColor_Color})
    Color_CharacterFormat.Text = "Color"
    Justify.DockedColumn = 0
    Justify.DockedRow = 4
    btnJustifyLeft_Justify.InstanceProps.IsFirstInGroup = True
    Justify.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnJustifyLeft_Justify, btnJustifyCenter_Justify, btnJustifyRight_Justify, btnJustifyFull_Justify})
    Justify.Text = "Justify"
    Lists.DockedColumn = 0
    Lists.DockedRow = 5
    btnNumberedList_Lists.InstanceProps.IsFirstInGroup = True
    Lists.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnNumberedList_Lists, btnBulletList_Lists, btnDecreaseIndent_Lists, btnIncreaseIndent_Lists})
    Lists.Text = "Lists"
    Special.DockedColumn = 0
    Special.DockedRow = 6
    btnInsertLink_Special.InstanceProps.IsFirstInGroup = True
    Special.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnInsertLink_Special, btnShowHtmlSource_Special, btnShowStyleDialog_Special, btnRemoveFormating_Special, txtActiveElement_Special})
    Special.Text = "Special"
    View.DockedColumn = 0
    View.DockedRow = 7
    btnZoomIn_View.InstanceProps.IsFirstInGroup = True
    View.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnZoomIn_View, btnZoomOut_View})
    View.Text = "View"
    Me.EditBars.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UndoRedo, Combos, CharacterFormat, Color_CharacterFormat, Justify, Lists, Special, View})
    btnUndo_Tool.SharedProps.Caption = "btnUndo"
    btnUndo_Tool.SharedProps.Category = "UndoRedo"
    btnRedo_Tool.SharedProps.Caption = "btnRedo"
    btnRedo_Tool.SharedProps.Category = "UndoRedo"
    cmbHeader_Tool.SharedProps.Caption = "cmbHeader"
    cmbHeader_Tool.SharedProps.Category = "UndoRedo"
    cmbHeader_Tool.ValueList = ValueList1
    cmbFontSize_Tool.SharedProps.Caption = "cmbFontSize"
    cmbFontSize_Tool.SharedProps.Category = "Combos"
    cmbFontSize_Tool.ValueList = ValueList2
    btnFontColor_Tool.SharedProps.Caption = "btnFontColor"
    btnFontColor_Tool.SharedProps.Category = "CharacterFormat"
    btnBackColor_Tool.SharedProps.Caption = "btnBackColor"
    btnBackColor_Tool.SharedProps.Category = "CharacterFormat"
    btnIncreaseIndent_Tool.SharedProps.Caption = "btnIncreaseIndent"
    btnIncreaseIndent_Tool.SharedProps.Category = "ParagraphFormat"
    btnDecreaseIndent_Tool.SharedProps.Caption = "btnDecreaseIndent"
    btnDecreaseIndent_Tool.SharedProps.Category = "ParagraphFormat"
    btnInsertLink_Tool.SharedProps.Caption = "btnInsertLink"
    btnInsertLink_Tool.SharedProps.Category = "Special"
    btnShowHtmlSource_Tool.SharedProps.Caption = "btnShowHtmlSource"
    btnShowHtmlSource_Tool.SharedProps.Category = "Special"
    btnShowStyleDialog_Tool.SharedProps.Caption = "btnShowStyleDialog"
    btnShowStyleDialog_Tool.SharedProps.Category = "Special"
    btnRemoveFormating_Tool.SharedProps.Caption = "btnRemoveFormating"
    btnRemoveFormating_Tool.SharedProps.Category = "Special"
    btnZoomIn_Tool.SharedProps.Caption = "btnZoomIn"
    btnZoomIn_Tool.SharedProps.Category = "View"
    btnZoomOut_Tool.SharedProps.Caption = "btnZoomOut"
    btnZoomOut_Tool.SharedProps.Category = "View"
    cmbFont_Tool.AutoComplete = False
    cmbFont_Tool.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
    cmbFont_Tool.SharedProps.Caption = "cmbFont"
    cmbFont_Tool.SharedProps.Category = "Combos"
    btnBold_Tool.SharedProps.Caption = "btnBold"
    btnBold_Tool.SharedProps.Category = "CharacterFormat"
    btnItalic_Tool.SharedProps.Caption = "btnItalic"
    btnItalic_Tool.SharedProps.Category = "CharacterFormat"
    btnUnderline_Tool.SharedProps.Caption = "btnUnderline"
    btnUnderline_Tool.SharedProps.Category = "CharacterFormat"
    btnJustifyLeft_Tool.SharedProps.Caption = "btnJustifyLeft"
    btnJustifyLeft_Tool.SharedProps.Category = "ParagraphFormat"
    btnJustifyCenter_Tool.SharedProps.Caption = "btnJustifyCenter"
    btnJustifyCenter_Tool.SharedProps.Category = "ParagraphFormat"
    btnJustifyRight_Tool.SharedProps.Caption = "btnJustifyRight"
    btnJustifyRight_Tool.SharedProps.Category = "ParagraphFormat"
    btnJustifyFull_Tool.SharedProps.Caption = "btnJustifyFull"
    btnJustifyFull_Tool.SharedProps.Category = "ParagraphFormat"
    btnNumberedList_Tool.SharedProps.Caption = "btnNumberedList"
    btnNumberedList_Tool.SharedProps.Category = "ParagraphFormat"
    btnBulletList_Tool.SharedProps.Caption = "btnBulletList"
    btnBulletList_Tool.SharedProps.Category = "ParagraphFormat"
    txtActiveElement_Tool.SharedProps.Caption = "txtActiveElement"
    txtActiveElement_Tool.SharedProps.Category = "Special"
    Me.EditBars.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {btnUndo_Tool, btnRedo_Tool, cmbHeader_Tool, cmbFontSize_Tool, btnFontColor_Tool, btnBackColor_Tool, btnIncreaseIndent_Tool, btnDecreaseIndent_Tool, btnInsertLink_Tool, btnShowHtmlSource_Tool, btnShowStyleDialog_Tool, btnRemoveFormating_Tool, btnZoomIn_Tool, btnZoomOut_Tool, cmbFont_Tool, btnBold_Tool, btnItalic_Tool, btnUnderline_Tool, btnJustifyLeft_Tool, btnJustifyCenter_Tool, btnJustifyRight_Tool, btnJustifyFull_Tool, btnNumberedList_Tool, btnBulletList_Tool, txtActiveElement_Tool})
    '
    '_HTMLEditor_Toolbars_Dock_Area_Right
    '
    Me._HTMLEditor_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._HTMLEditor_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
    Me._HTMLEditor_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._HTMLEditor_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
    Me._HTMLEditor_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(849, 212)
    Me._HTMLEditor_Toolbars_Dock_Area_Right.Name = "_HTMLEditor_Toolbars_Dock_Area_Right"
    Me._HTMLEditor_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 129)
    Me._HTMLEditor_Toolbars_Dock_Area_Right.ToolbarsManager = Me.EditBars
    '
    '_HTMLEditor_Toolbars_Dock_Area_Top
    '
    Me._HTMLEditor_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._HTMLEditor_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
    Me._HTMLEditor_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
    Me._HTMLEditor_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
    Me._HTMLEditor_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
    Me._HTMLEditor_Toolbars_Dock_Area_Top.Name = "_HTMLEditor_Toolbars_Dock_Area_Top"
    Me._HTMLEditor_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(849, 212)
    Me._HTMLEditor_Toolbars_Dock_Area_Top.ToolbarsManager = Me.EditBars
    '
    '_HTMLEditor_Toolbars_Dock_Area_Bottom
    '
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 341)
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.Name = "_HTMLEditor_Toolbars_Dock_Area_Bottom"
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(849, 0)
    Me._HTMLEditor_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.EditBars
    '
    'HTMLEditor
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.mWB)
    Me.Controls.Add(Me._HTMLEditor_Toolbars_Dock_Area_Left)
    Me.Controls.Add(Me._HTMLEditor_Toolbars_Dock_Area_Right)
    Me.Controls.Add(Me._HTMLEditor_Toolbars_Dock_Area_Top)
    Me.Controls.Add(Me._HTMLEditor_Toolbars_Dock_Area_Bottom)
    Me.Name = "HTMLEditor"
    Me.Size = New System.Drawing.Size(849, 341)
    Me.contextMenu1.ResumeLayout(False)
    CType(Me.EditBars, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Protected Friend WithEvents mWB As System.Windows.Forms.WebBrowser
  Friend WithEvents contextMenu1 As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents cmnuCut As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmnuCopy As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmnuPasteOrig As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmnuPastePlainText As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmnuPasteNormalized As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmnuPrint As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmnuZoomIn As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmnuZoomOut As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents EditBars As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
  Friend WithEvents _HTMLEditor_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _HTMLEditor_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _HTMLEditor_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _HTMLEditor_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
End Class
