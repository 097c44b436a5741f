Option Compare Text
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports System.Reflection
Imports System.IO
Imports System.ComponentModel
Imports Elvobex.Lib.Statics
Imports Elvobex.Lib
Imports Elvobex.Lib.ex
Imports elvobex.manager.controls

Friend Class HTMLEditor
  ''' <summary>
  ''' Bound in OnDocumentCompleted once the document has a body. Because the field is WithEvents,
  ''' assigning a new document re-hooks mDoc_MouseMove and mDoc_Click onto it.
  ''' </summary>
  Protected Friend WithEvents mDoc As System.Windows.Forms.HtmlDocument
  ''' <summary>
  ''' The same document through the MSHTML interface, used for queryCommandState and
  ''' queryCommandValue, selections and text ranges. Every Can and Is property returns False while
  ''' it is Nothing.
  ''' </summary>
  Protected Friend WithEvents mDOMDoc As mshtml.IHTMLDocument2
  ''' <summary>
  ''' Rebound by OnDocumentCompleted and RefreshDocument, which moves the KeyDown and DoubleClick
  ''' handlers to the current body. Zoom writes its inline style here.
  ''' </summary>
  Protected Friend WithEvents mBody As System.Windows.Forms.HtmlElement
  ''' <summary>
  ''' The element under the mouse or caret, set by SetActiveElement. Each assignment moves the
  ''' WithEvents link handlers (Click, MouseMove, MouseLeave) to the new element.
  ''' </summary>
  Protected Friend WithEvents mActiveElement As System.Windows.Forms.HtmlElement
  ''' <summary>
  ''' The style parsed from the database CSS. It is the fallback colour of the selection colour
  ''' getters and the starting point of the style dialog.
  ''' </summary>
  Private mDefaultStyle As Style
  ''' <summary>
  ''' Temp CSS file that the generated document links to. It is written at start-up, rewritten on
  ''' StartDB and in SetDefaultStyle, and deleted on FinishApp.
  ''' </summary>
  Private StyleSheetPath As String
  ''' <summary>
  ''' Zoom in percent. StartDB resets it to 100, and ZoomIn and ZoomOut move it in steps of 20
  ''' within 40 to 600, e.g. 100, 80, 60, 40 going down.
  ''' </summary>
  Private zoomFactor As Integer = 100
#Region "Public Declarations"
  ''' <summary>
  ''' Maps the ARGB value of each non-system known colour to its name, so colours read back from the
  ''' document can be returned as named Color values.
  ''' </summary>
  Public KnownColorsDic As Dictionary(Of Int32, String)
  ''' <summary>
  ''' Markup of the body captured just before a command or key press. It is compared with the markup
  ''' afterwards to decide whether OnTextChanged runs.
  ''' </summary>
  Private currentHtml As String
  ''' <summary>
  ''' Last font name shown in cmbFont, reused by UpdateState when the selection reports no name.
  ''' </summary>
  Private lastFontName As String = ""
  ''' <summary>
  ''' Holds a combo index rather than a size: UpdateState stores cmbFontSize.SelectedIndex here. It
  ''' starts at 0, so the first fallback selects "1 (8pt)".
  ''' </summary>
  Private lastFontSize As FontSizeEnum = CInt(Nothing)
  ''' <summary>
  ''' Raised after mouse moves, clicks and key presses in the document.
  ''' </summary>
  Public Event HTMLEditorEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs)
  ''' <summary>
  ''' Raised at every DocumentCompleted, whether or not a body was bound.
  ''' </summary>
  Public Event Ready()
  ''' <summary>
  ''' Handlers set cancel to True to have OnTextChanged undo the edit.
  ''' </summary>
  Public Event TextChanged(ByRef cancel As Boolean)
#End Region

#Region "Protected Declarations"
  ' An editor whose text has not been set yet (the browser still loading; under Mono it never
  ' loads) holds the one empty paragraph of ClearText.
  Protected myTextFormat As TextFormat = TextFormat.HtmlFromEdit
  ' A browser without an engine has no document: the body's markup is held here instead.
  Private heldHtml As String = ""
	''' <summary>
	''' StructIsReadOnly backs ReadOnlyMode. Dirty is set by an accepted edit and cleared whenever
	''' text is loaded or cleared; while it is False and the format is Original, the next edit shows
	''' the original-HTML warning.
	''' </summary>
	Protected StructIsReadOnly As Boolean = False, Dirty As Boolean
	Private Const DefaultFormat As TextFormat = TextFormat.HtmlFromEdit
	''' <summary>
	''' Reassigned by every HandleEvent call. DoToolbarLayout returns while it is Nothing; the other
	''' members that use it expect HandleEvent to have run first.
	''' </summary>
	Protected mm As MainManager

	''' <summary>
	''' At most one search window: Find creates it, and FormClosed sets the field back to Nothing.
	''' </summary>
	Private WithEvents searchForm As frmSearch

#Region "Value setting after Store initilzation"
	''' <summary>
	''' Written by SetTextAsync and applied by OnWaitForEditorCallback. A newer pending value
	''' overwrites an older one, so only the last value is applied.
	''' </summary>
	Protected pendingValue As String
	''' <summary>
	''' Also the stop signal of the WaitForEditor polling loop. SetText and FinishDB clear it.
	''' </summary>
	Protected isValuePending As Boolean
	Protected pendingValueFormat As TextFormat
#End Region

#Region "Control Initialization"
	''' <summary>
	''' True from StartDB to FinishDB. SetText throws while it is False.
	''' </summary>
	Protected myIsInitialized As Boolean
#End Region

#Region "Toolbar Tools"
  ''' <summary>
  ''' Each tool is looked up by its designer key in InitToolbars. The same keys are matched in the
  ''' EditBars event handlers.
  ''' </summary>
  Protected btnUndo As ToolBase
  Protected btnRedo As ToolBase
  Protected cmbHeader As ComboBoxTool
  Protected cmbFont As FontListTool
  Protected cmbFontSize As ComboBoxTool
  Protected btnBold As StateButtonTool
  Protected btnItalic As StateButtonTool
  Protected btnUnderline As StateButtonTool
  Protected btnFontColor As ToolBase
  Protected btnBackColor As ToolBase
  Protected btnJustifyLeft As StateButtonTool
  Protected btnJustifyCenter As StateButtonTool
  Protected btnJustifyRight As StateButtonTool
  Protected btnJustifyFull As StateButtonTool
  Protected btnNumberedList As StateButtonTool
  Protected btnBulletList As StateButtonTool
  Protected btnIncreaseIndent As ToolBase
  Protected btnDecreaseIndent As ToolBase
  Protected btnInsertLink As ToolBase
  Protected btnShowHtmlSource As ToolBase
  Protected btnShowStyleDialog As ToolBase
  Protected btnRemoveFormating As ToolBase
  Protected txtActiveElement As ToolBase
  Protected btnZoomIn As ToolBase
  Protected btnZoomOut As ToolBase
#End Region
#End Region

#Region "Content"
  Public ReadOnly Property IsInitialized() As Boolean
    Get
      Return myIsInitialized
    End Get
  End Property

  ''' <summary>
  ''' Plain text is returned only while the format is PlainText. Otherwise the result is the body
  ''' markup from BodyHtml.
  ''' </summary>
  Public Function GetContent() As String
    If myTextFormat = TextFormat.PlainText Then
      Return GetPlainText()
    End If
    Return GetHtml()
  End Function

  ''' <summary>
  ''' BodyHtml strips non-breaking-space entities unless the format is Original, and it returns the
  ''' held markup when the browser has no document.
  ''' </summary>
  Public Function GetHtml() As String
    Return BodyHtml
  End Function

  ''' <summary>
  ''' The body's InnerText, or an empty string when there is no body.
  ''' </summary>
  Public Function GetPlainText() As String
    Return BodyText
  End Function

  ''' <summary>
  ''' Runs without force, so layout waits until the full structure UI is present.
  ''' </summary>
  Private Sub HTMLEditor_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
    DoToolbarLayout(False)
  End Sub

  ''' <summary>
  ''' Packs the visible toolbars left to right into docked rows. A toolbar's width is 1 plus, for
  ''' each visible tool, its resolved width plus 1. When adding it would pass the control's width,
  ''' it starts a new row at column 0. Example with a width of 300 and toolbars of 120, 150 and 90:
  ''' row 0 column 1 (total 120), row 0 column 2 (270), then 360 &gt; 300 gives row 1 column 0
  ''' (total 90).
  ''' </summary>
  Protected Sub DoToolbarLayout(Optional ByVal force As Boolean = False)
    ' Changing dock positions can resize the control and call back in through SizeChanged; the
    ' flag makes such nested calls return at once.
    Static inLayout As Boolean 'To prevent recursive calls
    If inLayout Then Exit Sub
    Dim toolbarWidth, column, row, rowWidth As Integer
    Try
      inLayout = True
      ' These early exits still pass through the outer Finally, so inLayout is reset.
      If mm Is Nothing Then Exit Sub
      If Not mm.FullStructureUiPresent AndAlso Not force Then Exit Sub
      If Not EditBars.Visible Then Exit Sub
      ' EndUpdate sits in a Finally, so an exception during layout does not leave the toolbars
      ' stuck in update mode.
      EditBars.BeginUpdate()
      Try
        Dim availableWidth As Integer = Me.Width
        For i As Integer = 0 To EditBars.Toolbars.Count - 1
          Dim tb As UltraToolbar = EditBars.Toolbars(i)
          toolbarWidth = 1
          For Each t As ToolBase In tb.Tools
            If t.SharedProps.Visible Then
              toolbarWidth += t.WidthResolved + 1
            End If
          Next
          ' A toolbar that is wider than the control on its own still gets a row of its own.
          If rowWidth + toolbarWidth > availableWidth Then
            row += 1
            column = 0
            rowWidth = 0
            ' Dock positions are written only when they change.
            If tb.DockedRow <> row Then
              tb.DockedRow = row
            End If
            If tb.DockedColumn <> column Then
              tb.DockedColumn = column
            End If
          Else
            column += 1
            If tb.DockedRow <> row Then
              tb.DockedRow = row
            End If
            If tb.DockedColumn <> column Then
              tb.DockedColumn = column
            End If
          End If
          rowWidth += toolbarWidth
        Next
      Finally
        EditBars.EndUpdate()
      End Try
    Finally
      inLayout = False
    End Try
  End Sub

  <AppEvents()> _
  Public Sub SetPlainText(ByVal plainText As String)
    SetText(plainText, TextFormat.PlainText)
  End Sub

  <AppEvents()> _
  Public Sub SetText(ByVal text As String, ByVal format As TextFormat)
    Dim treeHadFocus As Boolean = mm.IsFocusOnTree()
    If Not IsInitialized Then
      Throw New ProgrammingError("HTMLEditor.SetText was called before the control was initialized")
    End If
    ' A direct call supersedes any queued value and makes a running WaitForEditor loop stop.
    isValuePending = False
    If ReadyState = WebBrowserReadyState.Complete OrElse mWB.Document Is Nothing Then
      ' The title comes from the tree's active node, so an active node must exist when text is
      ' set.
      DocumentTitle = mm.ActiveStructureControl.TreeView.ActiveNode.Text
      SynchronousSetText(text, format)
      If Not StructIsReadOnly Then
        ' Switching to browse mode and back re-applies the stylesheet. It is skipped in read-only
        ' mode, where the body is not editable.
        RefreshDocument()
      End If
      Dirty = False
      If treeHadFocus Then
        mm.ActiveStructureControl.TreeView.Focus()
      ElseIf mm.Form.ActiveListControl IsNot Nothing Then
        mm.Form.ActiveListControl.Focus()
      End If
    Else
      SetTextAsync(text, format)
    End If
  End Sub

  ''' <summary>
  ''' Only acts when the body's editable state differs from the requested mode. StructIsReadOnly is
  ''' assigned last inside the Try, so if toggling contenteditable or the toolbar throws, the flag
  ''' keeps its old value.
  ''' </summary>
  Public Property ReadOnlyMode() As Boolean
    Get
      Return StructIsReadOnly
    End Get
    Set(ByVal value As Boolean)
      If value Then
        If value = StructIsReadOnly Then Exit Property
        If mBody IsNot Nothing AndAlso mBody.DomElement.isContentEditable Then
          Try
            mBody.DomElement.contenteditable = False
            EditBars.Enabled = False
            EditBars.Visible = False
            StructIsReadOnly = True
          Catch ex As Exception
          End Try
        End If
      ElseIf mBody IsNot Nothing AndAlso Not mBody.DomElement.isContentEditable Then
        Try
          mBody.DomElement.contentEditable = True
          EditBars.Enabled = True
          EditBars.Visible = True
          StructIsReadOnly = False
        Catch ex As Exception
        End Try
      End If
    End Set
  End Property

  ''' <summary>
  ''' The format is stored before writing, because the BodyHtml setter reads it to decide whether to
  ''' strip non-breaking spaces. An empty text (with Option Compare Text, Nothing also equals "")
  ''' becomes the single empty paragraph of ClearText. Plain text is written as InnerText, or
  ''' HTML-encoded into heldHtml, and is then recorded as HtmlFromEdit because the body now holds
  ''' markup.
  ''' </summary>
  Protected Sub SynchronousSetText(ByVal text As String, ByVal format As TextFormat)
    myTextFormat = format
    If text = "" Then
      ClearText()
    Else
      Select Case format
        Case TextFormat.HtmlFromEdit, TextFormat.Original
          BodyHtml = text
        Case TextFormat.PlainText
          BodyText = text
          myTextFormat = TextFormat.HtmlFromEdit
      End Select
    End If
  End Sub

  <AppEvents()> _
  Public Sub SetHtml(ByVal htmlText As String, ByVal isOrig As Boolean)
    If isOrig Then
      SetText(htmlText, TextFormat.Original)
    Else
      SetText(htmlText, TextFormat.HtmlFromEdit)
    End If
  End Sub

  ''' <summary>
  ''' The value is stored before the waiter starts, so the first callback already sees it.
  ''' </summary>
  Protected Sub SetTextAsync(ByVal Value As String, ByVal textFormat As TextFormat)
    pendingValue = Value
    pendingValueFormat = textFormat
    isValuePending = True
    WaitForEditorAsync()
  End Sub

  ''' <summary>
  ''' Must run on the UI thread, because SynchronizationContext.Current is captured here and
  ''' WaitForEditor posts its callbacks back through it. BeginInvoke runs WaitForEditor on a pool
  ''' thread. Each call starts its own loop, and every loop ends once isValuePending turns False.
  ''' </summary>
  Protected Sub WaitForEditorAsync()
    Dim callback As Threading.SendOrPostCallback
    Dim context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
    callback = New Threading.SendOrPostCallback(AddressOf OnWaitForEditorCallback)
    Dim waitDelegate As WaitForEditorDelegate = New WaitForEditorDelegate(AddressOf WaitForEditor)
    waitDelegate.BeginInvoke(context, callback, Nothing, Nothing)
  End Sub

  <NonGuiThread()> _
  Private Sub WaitForEditor(ByVal synContext As Threading.SynchronizationContext, ByVal callbackMethod As Threading.SendOrPostCallback)
    Do
      Dim done As Boolean = Not isValuePending
      If Not done Then
        synContext.Post(callbackMethod, Nothing)
      Else
        synContext.OperationCompleted()
        Exit Sub
      End If
      Threading.Thread.Sleep(100)
    Loop
  End Sub

  <AppEvents()> _
  Private Sub OnWaitForEditorCallback(ByVal value As Object)
    If isValuePending Then
      If ReadyState <> WebBrowserReadyState.Complete Then Exit Sub
      If Not mm.FullStructureUiPresent Then Exit Sub
      SetText(pendingValue, pendingValueFormat)
    End If
  End Sub
#End Region

#Region "Windows Form Designer generated code "

#Region "HTML-Editor Class Initializing and Disposing"
	''' <summary>
	''' Order matters: InitializeComponent creates EditBars and the browser, InitToolbars fetches
	''' the tools that the font combos use, and the stylesheet file is written before the first
	''' document that links to it is loaded.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		InitToolbars()
		InitKnowColorsDic()
    InitBrowserForAppStart()
    InitFontCombo()
    InitFontSizeCombo()
	End Sub

	''' <summary>
	''' A CType throws if the tool under a key has another type, so keys and tool types must match
	''' the designer.
	''' </summary>
	Protected Sub InitToolbars()
		Dim tls As RootToolsCollection = EditBars.Tools

		btnUndo = tls("btnUndo")
		btnRedo = tls("btnRedo")
		cmbHeader = CType(tls("cmbHeader"), ComboBoxTool)
		cmbFont = CType(tls("cmbFont"), FontListTool)
		cmbFontSize = CType(tls("cmbFontSize"), ComboBoxTool)
		btnBold = CType(tls("btnBold"), StateButtonTool)
		btnItalic = CType(tls("btnItalic"), StateButtonTool)
		btnUnderline = CType(tls("btnUnderline"), StateButtonTool)
		btnFontColor = tls("btnFontColor")
		btnBackColor = tls("btnBackColor")
		btnJustifyLeft = CType(tls("btnJustifyLeft"), StateButtonTool)
		btnJustifyCenter = CType(tls("btnJustifyCenter"), StateButtonTool)
		btnJustifyRight = CType(tls("btnJustifyRight"), StateButtonTool)
		btnJustifyFull = CType(tls("btnJustifyFull"), StateButtonTool)
		btnNumberedList = CType(tls("btnNumberedList"), StateButtonTool)
		btnBulletList = CType(tls("btnBulletList"), StateButtonTool)
		btnIncreaseIndent = tls("btnIncreaseIndent")
		btnDecreaseIndent = tls("btnDecreaseIndent")
		btnInsertLink = tls("btnInsertLink")
    btnShowHtmlSource = tls("btnShowHtmlSource")
    btnShowStyleDialog = tls("btnShowStyleDialog")
    btnRemoveFormating = tls("btnRemoveFormating")
    txtActiveElement = tls("txtActiveElement")
    btnZoomIn = tls("btnZoomIn")
    btnZoomOut = tls("btnZoomOut")

		CType(cmbHeader.SharedProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).MinWidth = 35
		CType(cmbHeader.SharedProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).Width = 70
		CType(cmbFont.SharedProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).MinWidth = 50
		CType(cmbFont.SharedProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).Width = 100
		CType(cmbFontSize.SharedProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).MinWidth = 30
		CType(cmbFontSize.SharedProps, Infragistics.Win.UltraWinToolbars.ToolPropsBase).Width = 62
		tls = Nothing
	End Sub

  ''' <summary>
  ''' Navigation and drops are turned off so the browser stays on the generated document. A random
  ''' number in the file name gives the temp CSS a varying name; it starts from a default Style and
  ''' is replaced on StartDB. Setting DocumentText loads asynchronously, and DocumentCompleted then
  ''' binds mDoc and mBody.
  ''' </summary>
  Private Sub InitBrowserForAppStart()
    mWB.AllowNavigation = False
    mWB.AllowWebBrowserDrop = False
    Dim s As Style
    s = New Style

    Dim r As Random = New Random
    Dim Zufallszahl As Integer = r.Next
    StyleSheetPath = FileIO.SpecialDirectories.Temp & "\nfstyle" & Zufallszahl.ToString & ".css"
    Using sw As StreamWriter = New StreamWriter(StyleSheetPath)
      sw.Write(Style.GetStyleSheetString(s))
      sw.Close()
    End Using
    mWB.DocumentText = GetDocumentText()
    ' Without a document (a browser without an engine) the editor cannot be used; the program
    ' goes on without it.
    If mWB Is Nothing OrElse mWB.Document Is Nothing Then
      AppServices.MsgBox2(Nothing, languages.Languages.GetString("AlertInitializeIe"), MsgBoxStyle.Critical, _
        languages.Languages.GetString("AlertInitializeIeTitle"))
      Return
    End If
    mWB.Document.ExecCommand("EditMode", False, Nothing)
    mWB.DocumentText = GetDocumentText()

  End Sub

  ''' <summary>
  ''' Builds a page with a UTF-8 meta tag, a link to the temp stylesheet and a body of one paragraph
  ''' holding a non-breaking space. The path is inserted without escaping.
  ''' </summary>
  Private Function GetDocumentText() As String
    Dim r As String = "<html><head><meta http-equiv=""content-type"" content=""text/html; charset=UTF-8""><link rel= StyleSheet href= """ & _
                      StyleSheetPath & """></head><body><p>&nbsp;</p></body></html>"
    Return r
  End Function

#End Region
#End Region

#Region " Event Handling "
  <AppEvents()> _
   Public Sub HandleEvent(ByVal ev As NfEvent)
    mm = ev.MainManager
    Select Case ev.Type
      Case NfEvent.EventTypeEnum.StartApp
        InitUI()
      Case NfEvent.EventTypeEnum.StartDB
        WaitForBrowserInit()
        If mBody IsNot Nothing Then
          mBody.Style = ""
        End If
        zoomFactor = 100
        InitBrowserForStructure()
        myIsInitialized = True
        DoToolbarLayout(True)
      Case NfEvent.EventTypeEnum.FinishDB
        isValuePending = False
        myIsInitialized = False
      Case NfEvent.EventTypeEnum.FinishApp
        If File.Exists(StyleSheetPath) Then
          File.Delete(StyleSheetPath)
        End If
    End Select
  End Sub
#End Region

#Region "Control Users Interface"


  ''' <summary>
  ''' Menu and tooltip texts come from the language resources. The ampersand is removed from the
  ''' zoom tooltips because the menu texts carry it as a mnemonic.
  ''' </summary>
  Public Sub InitUI()
    Dim lang As String = Threading.Thread.CurrentThread.CurrentUICulture.Name.ToLower
    Dim useGerman As Boolean = lang.StartsWith("de")
    cmnuCut.Text = languages.Languages.GetString("htmlEditorCmnuCut")
    cmnuCopy.Text = languages.Languages.GetString("htmlEditorCmnuCopy")
    cmnuPasteOrig.Text = languages.Languages.GetString("htmlEditorCmnuPaste")
    cmnuPastePlainText.Text = languages.Languages.GetString("htmlEditorCmnuPastePlainText")
    cmnuPasteNormalized.Text = languages.Languages.GetString("htmlEditorCmnuPastePartlyFromatted")
    cmnuPasteNormalized.Image = Images.IconPaste.ToBitmap
    cmnuCut.Image = Images.IconCut.ToBitmap
    cmnuCopy.Image = Images.IconCopy.ToBitmap
    cmnuZoomIn.Text = languages.Languages.GetString("htmlEditorCmnuZoomIn")
    cmnuZoomOut.Text = languages.Languages.GetString("htmlEditorCmnuZoomOut")
    cmnuPrint.Text = languages.Languages.GetString("htmlEditorCmnuPrint")
    EditBars.ToolbarSettings.PaddingTop = 0
    EditBars.ToolbarSettings.PaddingBottom = 1
    With EditBars.Tools
      cmbFont.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorCmbFontToolTip")
      cmbHeader.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorCmbHeaderToolTip")
      cmbFontSize.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorCmbFontSizeToolTip")
      btnBold.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnBoldToolTip")
      btnItalic.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnItalicToolTip")
      btnUnderline.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnUnderlineToolTip")
      btnUndo.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnUndoToolTip")
      btnRedo.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnRedoToolTip")
      btnFontColor.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnFontColorToolTip")
      btnBackColor.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnBackgroundColorToolTip")
      btnJustifyLeft.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnJustifyLeftToolTip")
      btnJustifyCenter.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnJustifyCenterToolTip")
      btnJustifyRight.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnJustifyRightToolTip")
      btnJustifyFull.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnJustifyFullToolTip")
      btnNumberedList.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnNumberedListToolTip")
      btnBulletList.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnBulletListToolTip")
      btnIncreaseIndent.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnIncreaseIndentToolTip")
      btnDecreaseIndent.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnDecreaseIndentToolTip")
      btnInsertLink.SharedProps.ToolTipText = languages.Languages.GetString("htmlEditorBtnInsertLinkToolTip")
      btnRemoveFormating.SharedProps.Caption = languages.Languages.GetString("htmlEditorBtnRemoveFormating")
      btnZoomIn.SharedProps.ToolTipText = Replace(languages.Languages.GetString("htmlEditorCmnuZoomIn"), "&", "")
      btnZoomOut.SharedProps.ToolTipText = Replace(languages.Languages.GetString("htmlEditorCmnuZoomOut"), "&", "")
      btnShowHtmlSource.SharedProps.ToolTipText = "HTML"
      ' Index 0 is "Normal" and indices 1 to 6 are heading levels, matching the HeaderEnum values
      ' used by UpdateState and EditBars_ToolValueChanged.
      cmbHeader.ValueList.ValueListItems.Add("Normal")
      For i As Integer = 1 To 6
        cmbHeader.ValueList.ValueListItems.Add(languages.Languages.GetString("htmlEditorCmbHeaderToolTip") & " " & i.ToString)
      Next
    End With
  End Sub

  ''' <summary>
  ''' An empty database CSS is built from Windows defaults and saved back into the database.
  ''' Otherwise the stored CSS is parsed and then serialized again before it is written to the
  ''' linked temp file. The combos show the style's font family, and the size index is FontSize
  ''' minus 1, e.g. size 3 gives index 2, "3 (12pt)".
  ''' </summary>
  Public Sub InitBrowserForStructure()
    Dim f As Font, rel As Integer, s As Style
    Dim StyleString As String = mm.db.Properties.CSS
    If String.IsNullOrEmpty(StyleString) Then
      s = New Style() 'Style aus Windows-Standardwerten erzeugen
      StyleString = Style.GetStyleSheetString(s)
      mm.db.Properties.CSS = StyleString
    Else
      s = Style.GetStyleFromStyleSheetString(StyleString)
    End If
    StyleString = Style.GetStyleSheetString(s)
    Using sw As StreamWriter = New StreamWriter(StyleSheetPath)
      sw.Write(StyleString)
      sw.Close()
    End Using
    mDefaultStyle = s
    f = mDefaultStyle.Font
    rel = CInt(mDefaultStyle.FontSize)
    cmbFont.Value = f.FontFamily.Name
    cmbFontSize.SelectedIndex = rel - 1
  End Sub

  ''' <summary>
  ''' The fields are bound only when a body exists. Ready is raised in either case, so listeners
  ''' cannot assume mBody is set.
  ''' </summary>
  Protected Sub OnDocumentCompleted()
    If mWB.Document IsNot Nothing AndAlso mWB.Document.Body IsNot Nothing Then
      mDoc = mWB.Document
      mBody = mWB.Document.Body
      Me.mDOMDoc = TryCast(mWB.Document.DomDocument, mshtml.IHTMLDocument2)
    End If
    RaiseEvent Ready()
  End Sub

  Private Sub mWB_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles mWB.DocumentCompleted
    OnDocumentCompleted()
  End Sub

  Private Sub InitFontCombo()
    EditBars.ShowFontNamesInFont = True
    cmbFont.AutoComplete = True
  End Sub

  ''' <summary>
  ''' Seven entries for HTML font sizes 1 to 7. Everywhere in the editor, a combo index is the size
  ''' minus 1.
  ''' </summary>
  Private Sub InitFontSizeCombo()
    cmbFontSize.ValueList.ValueListItems.Add("1 (8pt)")
    cmbFontSize.ValueList.ValueListItems.Add("2 (10pt)")
    cmbFontSize.ValueList.ValueListItems.Add("3 (12pt)")
    cmbFontSize.ValueList.ValueListItems.Add("4 (14pt)")
    cmbFontSize.ValueList.ValueListItems.Add("5 (18pt)")
    cmbFontSize.ValueList.ValueListItems.Add("6 (24pt)")
    cmbFontSize.ValueList.ValueListItems.Add("7 (36pt)")
  End Sub

  ''' <summary>
  ''' System colours are skipped. When two names share one ARGB value, such as Aqua and Cyan, only
  ''' the name met first in the enum is stored.
  ''' </summary>
  Private Sub InitKnowColorsDic()
    Dim KnownColorNames() As String = System.Enum.GetNames(GetType(System.Drawing.KnownColor))
    Dim c As Drawing.Color
    KnownColorsDic = New Dictionary(Of Integer, String)
    For Each colorName As String In KnownColorNames
      c = Drawing.Color.FromName(colorName)
      If Not c.IsSystemColor AndAlso Not KnownColorsDic.ContainsKey(c.ToArgb) Then
        KnownColorsDic.Add(c.ToArgb, c.Name)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Walks from the clicked element up through its parents, reading href at each step, so p ends
  ''' with the href of the nearest enclosing anchor. Reaching body means no link, and nothing
  ''' happens. When editable, only Ctrl+click follows the link; in read-only mode a plain click
  ''' does. Navigate with True opens a new window, and any exception is swallowed.
  ''' </summary>
  Private Sub mActiveElement_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mActiveElement.Click
    Try
      If e.CtrlKeyPressed = True Then
        mWB.Document.ExecCommand("Unselect", False, Nothing)
      End If
      Dim elemParent As HtmlElement = mActiveElement
      Dim p As String
      Dim a As String
      Do
        a = elemParent.TagName
        If a.ToLower = "body" Then Exit Sub
        p = elemParent.GetAttribute("href")
        elemParent = elemParent.Parent
      Loop Until a.ToLower = "a"
      If Not Me.ReadOnlyMode Then
        If e.CtrlKeyPressed = True Then
          mWB.Document.ExecCommand("Unselect", False, Nothing)
          mWB.Navigate(p, True)
        End If
      Else
        mWB.Navigate(p, True)
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' In editable mode only, it looks for an enclosing anchor and shows a hand cursor plus a tooltip
  ''' with the localized hint and the href, 5 pixels right of and above the mouse. Reaching body
  ''' returns without a tooltip. If the walk throws, the tooltip still appears with an empty href.
  ''' </summary>
  Private Sub mActiveElement_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mActiveElement.MouseMove
    Try
      Dim ParentElement As HtmlElement
      Dim p As String
      Dim a As String
      If Me.ReadOnlyMode Then Exit Sub
      ParentElement = mActiveElement
      p = ""
      Try
        Do
          a = ParentElement.TagName
          If a.ToLower = "body" Then Exit Sub
          If ParentElement.TagName.ToLower.Equals("a") Then
            p = ParentElement.GetAttribute("href")
            Exit Do
          End If
          ParentElement = ParentElement.Parent
        Loop
      Catch
      End Try
      Me.Cursor = Cursors.Hand
      ToolTip1.Show(languages.Languages.GetString("htmlEditorLinkFollowToolTip") & Chr(13) & Chr(10) & p, _
                    mm.Form.DetailControl.Editor, New Point(e.MousePosition.X + 5, e.MousePosition.Y - 5))
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Restores the cursor and hides the tooltip only when the element that was left lies inside an
  ''' anchor.
  ''' </summary>
  Private Sub mActiveElement_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mActiveElement.MouseLeave
    Try
      Dim ParentElement As HtmlElement
      Dim a As String
      ParentElement = mActiveElement
      Do
        a = ParentElement.TagName
        If a.ToLower = "body" Then Exit Sub
        ParentElement = ParentElement.Parent
      Loop Until a.ToLower = "a"
      Me.Cursor = Cursors.Default
      ToolTip1.Hide(mm.Form.DetailControl.Editor)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Updating mActiveElement here is what attaches the link handlers above to whatever element the
  ''' mouse is over.
  ''' </summary>
  Private Sub mDoc_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mDoc.MouseMove
    Try
      SetActiveElement(e.MousePosition)
      RaiseEvent HTMLEditorEvent(sender, e)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Ctrl+Shift+Alt with key code 72 (H) opens the source view instead of editing. For any other
  ''' key, the active element follows the caret, the markup is captured for the comparison in
  ''' mBody_KeyUp, and the toolbar is refreshed.
  ''' </summary>
  Private Sub mBody_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mBody.KeyDown
    If e.KeyPressedCode = 72 AndAlso _
       e.ShiftKeyPressed = True AndAlso _
       e.CtrlKeyPressed = True AndAlso _
       e.AltKeyPressed = True Then
      DoShowHtmlSource()
      Exit Sub
    End If
    Dim p As Point
    WindowsAPI.GetCaretPosition(p)
    SetActiveElement(p)
    currentHtml = mWB.Document.Body.InnerHtml
    UpdateState()
    RaiseEvent HTMLEditorEvent(sender, e)
  End Sub

  ''' <summary>
  ''' If the snapshot or the body cannot be read, the exception leaves textchanged False and nothing
  ''' is reported.
  ''' </summary>
  Private Sub mBody_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mBody.KeyUp
    Dim textchanged As Boolean
    Try
      textchanged = Not currentHtml.Equals(mWB.Document.Body.InnerHtml)
    Catch ex As Exception
    End Try
    If textchanged Then
      OnTextChanged()

    End If
  End Sub

  Private Sub mDoc_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mDoc.Click
    Try
      SetActiveElement(e.MousePosition)
      UpdateState()
      RaiseEvent HTMLEditorEvent(sender, e)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' p is taken as a point in the document's client coordinates.
  ''' </summary>
  Private Sub SetActiveElement(ByVal p As Point)
    Me.mActiveElement = mWB.Document.GetElementFromPoint(p)
  End Sub

  ''' <summary>
  ''' UpdateState runs before the re-entrancy guard, so a nested call from the Undo below still
  ''' refreshes the toolbar but returns before prompting again. The first edit of unchanged Original
  ''' markup asks for confirmation, and Cancel counts as cancelled. Otherwise TextChanged handlers
  ''' may cancel. A cancelled edit is undone; an accepted one sets Dirty and turns PlainText into
  ''' HtmlFromEdit.
  ''' </summary>
  Protected Sub OnTextChanged(Optional ByRef cancelled As Boolean = False)
    UpdateState()

    Static re As Boolean 'Flag break recursiv calls
    If re Then Exit Sub
    re = True
    Try
      If Dirty = False AndAlso myTextFormat = TextFormat.Original AndAlso _
        MessageBoxForm.DoDialog(mm.Form, _
          CStr(languages.Languages.GetString2("DlgHtmlEditOrigWarning", False)), _
           MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
           CStr(languages.Languages.GetString2("DlgHtmlEditOrigWarningTitle", False)), _
           GlobalDeclarations.Options.RecallHtmlChangeWarning, DialogResult.OK, _
           False) = DialogResult.Cancel Then
        cancelled = True
      Else
        RaiseEvent TextChanged(cancelled)
      End If
      If cancelled Then
        Undo()
      Else
        Dirty = True
        If myTextFormat = TextFormat.PlainText Then
          myTextFormat = TextFormat.HtmlFromEdit
        End If
      End If
    Finally
      re = False
    End Try
  End Sub

  ''' <summary>
  ''' Reads three forms of colour value. "#RRGGBB" is hex with red in the high byte, e.g. "#FF8000"
  ''' gives 255, 128, 0. A decimal number has red in the low byte, e.g. 255 gives pure red and 32768
  ''' gives green 128. Anything else is treated as a colour name. FromArgb with three values yields
  ''' alpha 255.
  ''' </summary>
  Private Function ConvertToColor(ByVal clrs As String) As Color
    Dim r, g, b As Integer
    Dim c As Color

    If clrs.StartsWith("#") Then
			'Convert RGB String
			Dim RGBClrs As Integer = Convert.ToInt32(clrs.Substring(1), 16)

			r = (RGBClrs >> 16) And 255
			g = (RGBClrs >> 8) And 255
			b = (RGBClrs) And 255
		ElseIf IsNumeric(clrs) Then
			Dim lclrs As Integer = Convert.ToInt32(clrs)
			r = (lclrs) And 255
			g = (lclrs >> 8) And 255
			b = (lclrs >> 16) And 255
		Else
			If clrs <> "" Then
				Return Color.FromName(clrs)
			Else
				Return Color.FromName("clrs")
			End If
		End If
		c = Color.FromArgb(r, g, b)
		Return c

	End Function

	''' <summary>
	''' Returns True and replaces color only when the dialog ends with OK. Otherwise it returns
	''' False and leaves color as it was. The dialog offers solid basic colours only.
	''' </summary>
	Private Function ShowColorDialog(ByRef color As Color) As Boolean
		Dim cd As ColorDialog = New ColorDialog
		With cd
			.SolidColorOnly = True
			.AllowFullOpen = False
			.AnyColor = False
			.FullOpen = False
		End With
    If AppServices.ShowModalDialog(mm.Form, cd) = DialogResult.OK Then
      color = cd.Color
      Return True
    End If
  End Function

  ''' <summary>
  ''' The dialog starts from mDefaultStyle, not from st; st is replaced only on OK.
  ''' </summary>
  Private Function ShowStyleDialog(ByRef st As Style) As Boolean
    Dim s As frmStyleDialog = New frmStyleDialog(mDefaultStyle)
    If AppServices.ShowModalDialog(mm.Form, s) = Windows.Forms.DialogResult.OK Then
      st = s.Style
      Return True
    End If
  End Function

  ''' <summary>
  ''' All three ByRef values are replaced only on OK.
  ''' </summary>
  Private Function ShowFontDialog(ByRef f As Font, ByRef size As FontSizeEnum, ByRef c As Color) As Boolean
    Dim fd As frmFont = New frmFont(f, size, c)
    If AppServices.ShowModalDialog(mm.Form, fd) = DialogResult.OK Then
      f = fd.FontObj
      c = fd.Color
      size = fd.FontSize
      Return True
    End If
  End Function

  ''' <summary>
  ''' While True, EditBars_ToolClick returns at once, so setting Checked in UpdateState does not run
  ''' the formatting commands again.
  ''' </summary>
  Private EditBarsHandleNoEvents As Boolean = False
  ''' <summary>
  ''' Copies the selection's command states into the toolbar. A size reported as 0 means none, and
  ''' the last index is shown again; e.g. size 4 selects index 3 and stores it. A font name not in
  ''' the list makes the SelectedItem assignment throw. Then an empty name shows the last name, and
  ''' any other name clears the selection and shows the raw text. The header combo changes only when
  ''' a known header is reported.
  ''' </summary>
  Private Sub UpdateState()
    EditBarsHandleNoEvents = True

    btnBold.Checked = IsBold
    btnItalic.Checked = IsItalic
    btnUnderline.Checked = IsUnderline
        btnJustifyLeft.Checked = IsJustifyLeft
    btnJustifyCenter.Checked = IsJustifyCenter
        btnJustifyRight.Checked = IsJustifyRight
    btnJustifyFull.Checked = IsJustifyFull
    btnNumberedList.Checked = IsOrderedList
    btnBulletList.Checked = IsBulletList
    EditBarsHandleNoEvents = False

    btnUndo.SharedProps.Enabled = CanUndo
    btnRedo.SharedProps.Enabled = CanRedo

    If SelectionFontSize <> Nothing Then
      cmbFontSize.SelectedIndex = SelectionFontSize - 1
      lastFontSize = cmbFontSize.SelectedIndex
    Else
      cmbFontSize.SelectedIndex = lastFontSize
    End If
    Dim fontName As String = Me.SelectionFontName
    Dim header As HeaderEnum
    Dim fontSelected As Boolean
    Try
      cmbFont.SelectedItem = fontName
      lastFontName = CStr(cmbFont.SelectedItem)
      fontSelected = True
    Catch ex As Exception
    End Try
    If Not fontSelected Then
      If String.IsNullOrEmpty(fontName) And Not String.IsNullOrEmpty(lastFontName) Then
        cmbFont.SelectedItem = lastFontName
      Else
        cmbFont.SelectedIndex = -1
        cmbFont.Text = fontName
      End If
    End If

    header = SelectionHeader
    If header <> HeaderEnum.NoValue Then
      cmbHeader.SelectedIndex = header
    End If
  End Sub

  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property DefaultBodyStyle() As Style
    Get
      Return mDefaultStyle
    End Get
  End Property

#Region "Browser Delegate"
  ''' <summary>
  ''' Without a browser it returns the default value, Uninitialized.
  ''' </summary>
  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property ReadyState() As System.Windows.Forms.WebBrowserReadyState
    Get
      If mWB IsNot Nothing Then
        Return mWB.ReadyState
      End If
    End Get
  End Property
	<System.ComponentModel.DesignerSerializationVisibility( _
		System.ComponentModel.DesignerSerializationVisibility.Hidden), _
	 Browsable(False)> _
	Public ReadOnly Property Document() As System.Windows.Forms.HtmlDocument
		Get
			Return mWB.Document
		End Get
	End Property
	
	<System.ComponentModel.DesignerSerializationVisibility( _
		System.ComponentModel.DesignerSerializationVisibility.Hidden), _
	 Browsable(False)> _
	Public ReadOnly Property ActiveElement() As System.Windows.Forms.HtmlElement
		Get
			If Me.mActiveElement IsNot Nothing Then
				Return mActiveElement
			Else
				Return Nothing
			End If
		End Get
	End Property
	''' <summary>
	''' Setting it reloads the browser asynchronously, and DocumentCompleted then rebinds the body.
	''' </summary>
	<System.ComponentModel.DesignerSerializationVisibility( _
		System.ComponentModel.DesignerSerializationVisibility.Hidden), _
	 Browsable(False)> _
	Public Property DocumentText() As String
		Get
			Return mWB.DocumentText
		End Get
		Set(ByVal Value As String)
			mWB.DocumentText = Value
		End Set
	End Property
#End Region
#Region "Document Properties"
  ''' <summary>
  ''' Reads Nothing and ignores writes until OnDocumentCompleted has bound mDoc.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
   System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> Public Property DocumentTitle() As String
    Get
      If mDoc IsNot Nothing Then
        Return mDoc.Title()
      End If
    End Get
    Set(ByVal Value As String)
      If mDoc IsNot Nothing Then
        mDoc.Title = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Get: uses the body markup, with non-breaking-space entities stripped unless the format is
  ''' Original; otherwise it returns heldHtml, also while a document has no body yet. Set: with no
  ''' document the value is held; with a body it is written and scrolled to the top; with a document
  ''' but no body the value is dropped.
  ''' </summary>
  <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Protected Property BodyHtml() As String
    Get
      If Me.mWB.Document IsNot Nothing AndAlso Me.mWB.Document.Body IsNot Nothing Then
        If myTextFormat <> TextFormat.Original Then
          Return HtmlPasteHelper.RemoveNbsps(Me.mWB.Document.Body.InnerHtml)
        Else
          Return Me.mWB.Document.Body.InnerHtml
        End If
      End If
      Return heldHtml
    End Get
    Set(ByVal Value As String)
      If Me.mWB.Document Is Nothing Then
        heldHtml = Value
      ElseIf Me.mWB.Document.Body IsNot Nothing Then
        If myTextFormat <> TextFormat.Original Then
          Me.mWB.Document.Body.InnerHtml = HtmlPasteHelper.RemoveNbsps(Value)
        Else
          Me.mWB.Document.Body.InnerHtml = Value
        End If
        Try
          ScrollTop()
        Catch ex As Exception
        End Try
      End If
    End Set
  End Property

  ''' <summary>
  ''' Setting InnerText makes the browser escape the text. Without a document the text is
  ''' HTML-encoded into heldHtml, so BodyHtml later returns it as markup that shows the same
  ''' characters. A document without a body drops the value.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
   System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    System.ComponentModel.Browsable(False)> Protected Property BodyText() As String
    Get
      If Me.mWB.Document IsNot Nothing AndAlso Me.mWB.Document.Body IsNot Nothing Then
        Return Me.mWB.Document.Body.InnerText
      End If
      Return String.Empty
    End Get
    Set(ByVal value As String)
      If Me.mWB.Document IsNot Nothing AndAlso Me.mWB.Document.Body IsNot Nothing Then
        currentHtml = Me.mWB.Document.Body.InnerHtml
        Me.mWB.Document.Body.InnerText = value
        Try
          ScrollTop()
        Catch ex As Exception
        End Try
        Dim textchanged As Boolean = Not currentHtml.Equals(Me.mWB.Document.Body.InnerHtml)
      ElseIf Me.mWB.Document Is Nothing Then
        heldHtml = Net.WebUtility.HtmlEncode(value)
      End If
    End Set
  End Property


  ''' <summary>
  ''' The Can properties ask MSHTML whether a command is enabled for the current selection, and they
  ''' give False before a DOM document is bound.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> Public ReadOnly Property CanUndo() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandEnabled("Undo")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> Public ReadOnly Property CanRedo() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandEnabled("Redo")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> Public ReadOnly Property CanCut() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandEnabled("Cut")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> Public ReadOnly Property CanCopy() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandEnabled("Copy")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CanPaste() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandEnabled("Paste")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CanDelete() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandEnabled("Delete")
      End If
    End Get
  End Property
  ''' <summary>
  ''' The Is properties ask MSHTML for the on or off state of a command at the selection, and they
  ''' give False before a DOM document is bound.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property IsJustifyLeft() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("JustifyLeft")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property IsJustifyRight() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("JustifyRight")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property IsJustifyCenter() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("JustifyCenter")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property IsJustifyFull() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("JustifyFull")
      End If
    End Get
  End Property
	<System.ComponentModel.DesignerSerializationVisibility( _
		 System.ComponentModel.DesignerSerializationVisibility.Hidden), _
		 Browsable(False)> _
		Public ReadOnly Property IsBold() As Boolean
		Get
			If Me.mDOMDoc IsNot Nothing Then
				Return Me.mDOMDoc.queryCommandState("Bold")
			End If
		End Get
	End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
  Public ReadOnly Property IsItalic() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("Italic")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     Browsable(False)> _
    Public ReadOnly Property IsUnderline() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("Underline")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
     System.ComponentModel.DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
  Public ReadOnly Property IsStrikeThrough() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("StrikeThrough")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
       System.ComponentModel.DesignerSerializationVisibility.Hidden), _
       Browsable(False)> _
    Public ReadOnly Property IsOrderedList() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("InsertOrderedList")
      End If
    End Get
  End Property
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
      Browsable(False)> _
    Public ReadOnly Property IsBulletList() As Boolean
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Return Me.mDOMDoc.queryCommandState("InsertUnorderedList")
      End If
    End Get
  End Property

#End Region
#Region "Container Properties"
  ''' <summary>
  ''' Setting it colours both the control and the document. Reading prefers the document's colour.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
      Browsable(False)> _
    Public Property EditorBackColor() As Color
    Get
      If Me.mWB.Document IsNot Nothing Then
        Return Me.mWB.Document.BackColor()
      End If
      Return MyBase.BackColor()
    End Get
    Set(ByVal Value As Color)
      MyBase.BackColor = Value
      If Me.mWB.Document IsNot Nothing Then
        mWB.Document.BackColor = Value
      End If
    End Set
  End Property
#End Region
#Region "Apply Style Methodes"
  ''' <summary>
  ''' Get: the ForeColor value goes through ConvertToColor and is looked up by ARGB. Only colours in
  ''' KnownColorsDic come back as themselves; any other colour, or no value, gives
  ''' mDefaultStyle.Color. Without a DOM document the result is Black. Set: the colour is sent as
  ''' "#RRGGBB" without alpha, e.g. Orange (255, 165, 0) becomes "#FFA500".
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
       System.ComponentModel.DesignerSerializationVisibility.Hidden), _
       Browsable(False)> _
    Public Property SelectionForeColor() As Color
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Dim clrs As String = Me.mDOMDoc.queryCommandValue("ForeColor").ToString
        If Not String.IsNullOrEmpty(clrs) Then
          Dim c As Integer = ConvertToColor(clrs).ToArgb
          If Me.KnownColorsDic.ContainsKey(c) Then
            Return Color.FromName(Me.KnownColorsDic.Item(c))
          Else
            Return mDefaultStyle.Color
          End If
        Else
          Return mDefaultStyle.Color
        End If
      Else
        Return Color.Black
      End If
    End Get
    Set(ByVal Value As Color)
      Dim clrs As String = String.Format("#{0:X2}{1:X2}{2:X2}", Value.R, Value.G, Value.B)
      currentHtml = mWB.Document.Body.InnerHtml
      mWB.Document.ExecCommand("ForeColor", False, clrs)
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Same lookup as the foreground colour, with mDefaultStyle.Color as fallback and White when no
  ''' DOM document is bound.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
         System.ComponentModel.DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
    Public Property SelectionBackColor() As Color
    Get
      If Me.mDOMDoc IsNot Nothing Then
        Dim clrs As String = Me.mDOMDoc.queryCommandValue("BackColor").ToString
        If Not String.IsNullOrEmpty(clrs) Then
          Dim c As Integer = ConvertToColor(clrs).ToArgb
          If Me.KnownColorsDic.ContainsKey(c) Then
            Return Color.FromName(Me.KnownColorsDic.Item(c))
          Else
            Return mDefaultStyle.Color
          End If
        Else
          Return mDefaultStyle.Color
        End If
      Else
        Return Color.White
      End If
    End Get
    Set(ByVal Value As Color)
      Dim clrs As String = String.Format("#{0:X2}{1:X2}{2:X2}", Value.R, Value.G, Value.B)
      Me.currentHtml = mWB.Document.Body.InnerHtml
      Me.mWB.Document.ExecCommand("BackColor", False, clrs)
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End Set
  End Property
  ''' <summary>
  ''' Get: "Normal" maps to Normal, and a value ending in a digit maps to that level, e.g. "Heading
  ''' 2" gives 2. Anything else gives NoValue, as do a missing value and an incomplete document;
  ''' exceptions are shown through the debug display. Set: FormatBlock takes localized block names,
  ''' so levels are applied only when CurrentCulture starts with "de" or "en". CStr of the enum
  ''' gives the digit.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
       System.ComponentModel.DesignerSerializationVisibility.Hidden), _
       Browsable(False)> _
    Public Property SelectionHeader() As HeaderEnum
    Get
      Dim header As HeaderEnum = HeaderEnum.NoValue
      Try 'Aktueller Textteil-Header feststellen
        If ReadyState = WebBrowserReadyState.Complete Then
          If mDOMDoc Is Nothing Then
            Throw New ProgrammingError("HTMLEditor.SelectionHeader: mDOMDoc is Nothing")
          End If
          Dim v As Object = mDOMDoc.queryCommandValue("FormatBlock")
          If v Is Nothing Then
            Return HeaderEnum.NoValue
          End If
          Dim s As String = v.ToString()
          If Not String.IsNullOrEmpty(s) Then
            If s.ToLower.Equals("normal") Then
              header = HeaderEnum.Normal
            ElseIf Char.IsDigit(CChar(s.ToLower.Substring(s.Length - 1, 1))) Then
              Dim i As Integer = CInt(s.ToLower.Substring(s.Length - 1, 1))
              header = CType(i, HeaderEnum)
            Else
              header = HeaderEnum.NoValue
            End If
          End If
        End If
      Catch ex As Exception
        AppServices.DebugDisplayException(mm.Form, ex, GlobalDeclarations.NormDebug, False, Nothing, True)
      End Try
      Return header
    End Get
    Set(ByVal value As HeaderEnum)
      If ReadyState = WebBrowserReadyState.Complete Then
        currentHtml = mWB.Document.Body.InnerHtml
        Select Case value
          Case HeaderEnum.Normal
            mDoc.ExecCommand("FormatBlock", False, "Normal")
          Case Else
            If System.Threading.Thread.CurrentThread.CurrentCulture.Name.ToLower.StartsWith("de") Then
              mDoc.ExecCommand("FormatBlock", False, "Überschrift " & CStr(value))
            ElseIf System.Threading.Thread.CurrentThread.CurrentCulture.Name.ToLower.StartsWith("en") Then
              mDoc.ExecCommand("FormatBlock", False, "Heading " & CStr(value))
            End If
        End Select
      End If
      ' The change check needs a non-empty snapshot; when the document was not complete,
      ' currentHtml keeps whatever an earlier command left in it.
      If Not String.IsNullOrEmpty(currentHtml) AndAlso currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Get: the HTML size 1 to 7 of the selection. It is 0 (Nothing) when the command reports no
  ''' value or the document is not complete, and callers treat 0 as no size. Set: the enum value is
  ''' passed straight to the FontSize command.
  ''' </summary>
  <System.ComponentModel.DesignerSerializationVisibility( _
      System.ComponentModel.DesignerSerializationVisibility.Hidden), _
      Browsable(False)> _
  Public Property SelectionFontSize() As FontSizeEnum
    Get
      If ReadyState = WebBrowserReadyState.Complete Then
        If Not String.IsNullOrEmpty(mDOMDoc.queryCommandValue("FontSize").ToString) Then
          Return CInt(mDOMDoc.queryCommandValue("FontSize").ToString)
        Else
          Return CType(Nothing, FontSizeEnum)
        End If
      End If
    End Get
    Set(ByVal value As FontSizeEnum)
      If ReadyState = WebBrowserReadyState.Complete Then
        currentHtml = mWB.Document.Body.InnerHtml
        mDoc.ExecCommand("FontSize", False, value)
        If Not String.IsNullOrEmpty(currentHtml) AndAlso currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
          OnTextChanged()
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' A DBNull command value, or an incomplete document, gives Nothing. The setter ignores Nothing.
  ''' </summary>
  Public Property SelectionFontName() As String
    Get
      If ReadyState = WebBrowserReadyState.Complete Then
        If Not IsDBNull(mDOMDoc.queryCommandValue("FontName")) Then
          Return CStr(mDOMDoc.queryCommandValue("FontName"))
        Else
          Return Nothing
        End If
      End If
    End Get
    Set(ByVal value As String)
      If value IsNot Nothing And ReadyState = WebBrowserReadyState.Complete Then
        currentHtml = mWB.Document.Body.InnerHtml
        mWB.Document.ExecCommand("FontName", False, value)
        If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
          OnTextChanged()
        End If
      End If
    End Set
  End Property


  ''' <summary>
  ''' First the stored database CSS is written to the linked file, the document is refreshed and
  ''' that CSS is parsed as the dialog's starting point. On OK the new style is serialized into the
  ''' database and the file, and the document is refreshed again. If the path is empty, a fixed file
  ''' name is used. mDefaultStyle takes the new style only when a body exists.
  ''' </summary>
  Public Sub SetDefaultStyle()
    Dim s As Style
    Using sw As StreamWriter = New StreamWriter(StyleSheetPath)
      sw.Write(mm.db.Properties.CSS)
      sw.Close()
    End Using
    RefreshDocument()
    mDefaultStyle = Style.GetStyleFromStyleSheetString(mm.db.Properties.CSS)
    s = mDefaultStyle
    If ShowStyleDialog(s) Then
      If String.IsNullOrEmpty(StyleSheetPath) Then
        StyleSheetPath = FileIO.SpecialDirectories.Temp & "\nfstyle.css"
      End If
      mm.db.Properties.CSS = Style.GetStyleSheetString(s)
      Using sw As StreamWriter = New StreamWriter(StyleSheetPath)
        sw.Write(Style.GetStyleSheetString(s))
        sw.Close()
      End Using
      If mWB.Document IsNot Nothing AndAlso mWB.Document.Body IsNot Nothing Then
        mDefaultStyle = s
        'Switch Browse and Edit mode to refresh document and apply all style changes
        RefreshDocument()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Collects the selection's font name (default Times New Roman), HTML size (default 3), colour
  ''' (default Black) and style flags. The Font is built at a fixed 12 pt only to seed the dialog;
  ''' the size travels separately. After OK, name, size and colour are applied, and Bold, Italic,
  ''' Underline and StrikeThrough run only where the dialog's flag differs from the current state,
  ''' since those commands toggle. Each toggle does its own change check too. Focus returns to the
  ''' document in every case.
  ''' </summary>
  Public Sub SetFont()
    Dim f As Font
    Dim c As Color
    Dim n As String, s As FontSizeEnum
    Dim fst As FontStyle
    If SelectionFontName IsNot Nothing Then
      n = SelectionFontName
    Else
      n = "Times New Roman"
    End If
    If SelectionFontSize <> Nothing Then
      s = SelectionFontSize
    Else
      s = CType(3, FontSizeEnum)
    End If
    If Not SelectionForeColor.IsEmpty Then
      c = SelectionForeColor
    Else
      c = Color.Black
    End If

    fst = 0
    If IsBold Then
      fst = fst Or FontStyle.Bold
    End If
    If IsItalic Then
      fst = fst Or FontStyle.Italic
    End If
    If IsUnderline Then
      fst = fst Or FontStyle.Underline
    End If
    If IsStrikeThrough Then
      fst = fst Or FontStyle.Strikeout
    End If
    f = New Font(n, 12.0!, fst)

    If ShowFontDialog(f, s, c) Then
      currentHtml = mWB.Document.Body.InnerHtml
      mDoc.ExecCommand("FontName", False, f.Name)
      mDoc.ExecCommand("FontSize", False, s)
      mDoc.ExecCommand("ForeColor", False, String.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B))
      If ((f.Style And FontStyle.Bold) = FontStyle.Bold) Xor Me.IsBold Then
        Bold()
      End If
      If ((f.Style And FontStyle.Italic) = FontStyle.Italic) Xor Me.IsItalic Then
        Italic()
      End If
      If ((f.Style And FontStyle.Underline) = FontStyle.Underline) Xor Me.IsUnderline Then
        Underline()
      End If
      If ((f.Style And FontStyle.Strikeout) = FontStyle.Strikeout) Xor Me.IsStrikeThrough Then
        StrikeThrough()
      End If
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End If
    ' Else: User pressed Cancel
    mDoc.Focus()
  End Sub
#End Region
#End Region

#Region "Concrete Editor Methods"
	<AppEvents()> _
	Public Sub RefreshDocument()
    If Not Me.ParentForm.Visible OrElse mWB.Document Is Nothing Then Exit Sub
    mWB.Document.ExecCommand("BrowseMode", False, Nothing)
    mWB.Document.ExecCommand("EditMode", False, Nothing)
    WaitForBrowserInit()
    Me.mBody = mWB.Document.Body
    UpdateState()
  End Sub

  <AppEvents()> _
	Public Sub WaitForBrowserInit()
		' Pumps messages until the document has a body, so other UI events can run meanwhile. It
		' returns once a body exists, or at once for a browser without a document (no engine).
		Do
			Application.DoEvents()
		Loop Until (mWB.Document Is Nothing) OrElse (mWB.Document.Body IsNot Nothing)
	End Sub

  Public Sub ScrollTop()
    If Me.mWB.Document.Body IsNot Nothing Then
      Me.mWB.Document.Body.ScrollTop = 0
    End If
  End Sub
  ''' <summary>
  ''' Strips the inline style attribute from every span in the whole document, not just the
  ''' selection. The RemoveFormat command then clears formatting in the selection, and the change
  ''' check reports the result.
  ''' </summary>
  Public Sub RemoveFormatting()
    Dim rng As mshtml.IHTMLTxtRange
    Dim selec As mshtml.IHTMLSelectionObject
    Dim e As mshtml.IHTMLElement
    selec = mDOMDoc.selection
    rng = selec.createRange()
    currentHtml = mWB.Document.Body.InnerHtml
    For Each e In mDOMDoc.all
      If e.tagName.ToLower.Equals("span") Then
        e.removeAttribute("style", 0)
      End If
    Next
    If mWB.Document IsNot Nothing Then
      mWB.Document.ExecCommand("RemoveFormat", False, Nothing)
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns "" when the selection type is None or the range has no text.
  ''' </summary>
  Public Function GetSelectionText() As String
    Dim selec As mshtml.IHTMLSelectionObject
    Dim rng As mshtml.IHTMLTxtRange
    selec = mDOMDoc.selection
    rng = TryCast(mDOMDoc.selection.createRange, mshtml.IHTMLTxtRange)
    If selec.type.ToLower.Equals("none") Or String.IsNullOrEmpty(rng.text) Then
      Return ""
    Else
      Return rng.text
    End If
  End Function

  ''' <summary>
  ''' The current colour seeds the variable, and the setter with its change check runs only when the
  ''' dialog returns OK.
  ''' </summary>
  Public Sub SetForeColor()
    Dim c As Color
    c = Me.SelectionForeColor
    If Me.ShowColorDialog(c) Then
      Me.SelectionForeColor = c
    End If
  End Sub

	Public Sub SetBackColor()
		Dim c As Color
		c = Me.SelectionBackColor
		If Me.ShowColorDialog(c) Then
			Me.SelectionBackColor = c
		End If
	End Sub

  ''' <summary>
  ''' Unlike ClearText, it reports the change through OnTextChanged. The format is reset first, so
  ''' clearing Original markup raises no warning.
  ''' </summary>
  Public Sub ClearContents()
    Dirty = False
    myTextFormat = TextFormat.HtmlFromEdit
    currentHtml = mWB.Document.Body.InnerHtml
    If Me.mWB.Document.Body IsNot Nothing Then
      currentHtml = mWB.Document.Body.InnerHtml
      Me.mWB.Document.Body.InnerHtml = "<p>&nbsp;</p>"
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End If
  End Sub
  <System.ComponentModel.DesignerSerializationVisibility( _
  System.ComponentModel.DesignerSerializationVisibility.Hidden), _
  System.ComponentModel.Browsable(False)> _
  Protected Sub ClearText()
    Dirty = False
    myTextFormat = TextFormat.HtmlFromEdit
    If Me.mWB.Document Is Nothing Then
      heldHtml = "<p>&nbsp;</p>"
    ElseIf Me.mWB.Document.Body IsNot Nothing Then
      Me.mWB.Document.Body.InnerHtml = "<p>&nbsp;</p>"
    End If
  End Sub

#End Region
#Region "Command Methods"
  ''' <summary>
  ''' Also called by OnTextChanged to roll back a cancelled edit. The OnTextChanged this Undo
  ''' triggers then returns early because of the re-entrancy guard.
  ''' </summary>
  Public Sub Undo()
    Dim doc As System.Windows.Forms.HtmlDocument = mWB.Document
    If doc IsNot Nothing Then
      currentHtml = mWB.Document.Body.InnerHtml
      doc.ExecCommand("Undo", False, Nothing)
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End If
  End Sub

  Public Sub Redo()
    Dim doc As System.Windows.Forms.HtmlDocument = mWB.Document
    If doc IsNot Nothing Then
      currentHtml = mWB.Document.Body.InnerHtml
      doc.ExecCommand("Redo", False, Nothing)
      If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
        OnTextChanged()
      End If
    End If
  End Sub
  Public Sub InsertParagraph()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("InsertParagraph", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  ''' <summary>
  ''' Inserts a horizontal rule, not a line break.
  ''' </summary>
  Public Sub InsertBreak()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("InsertHorizontalRule", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  ''' <summary>
  ''' Runs through the DOM interface with Missing for the omitted value. There is no change check
  ''' because the markup does not change.
  ''' </summary>
  Public Sub SelectAll()
    mDOMDoc.execCommand("SelectAll", False, System.Reflection.Missing.Value)
  End Sub
  Public Sub Cut()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Cut", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  Public Function GetTextFormat() As TextFormat
    Return myTextFormat
  End Function
  ''' <summary>
  ''' Original runs the browser's own Paste, after a warning unless the content is already Original.
  ''' Normalized asks first and then cleans the clipboard HTML. PlainText inserts the text as
  ''' literal characters. If the markup changed, Dirty is forced True so OnTextChanged skips its
  ''' Original warning, and the previous value comes back on cancel. An accepted Original paste
  ''' marks the whole content Original.
  ''' </summary>
  Public Sub Paste(ByVal method As HtmlPasteMethodEnum)
    currentHtml = mWB.Document.Body.InnerHtml
    Select Case method
      Case HtmlPasteMethodEnum.Original
        If myTextFormat <> TextFormat.Original Then
          If MessageBoxForm.DoDialog(mm.Form, _
          CStr(languages.Languages.GetString2("DlgHtmlPasteOrigWarning", False)), _
          MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, _
          CStr(languages.Languages.GetString2("DlgHtmlPasteOrigWarningTitle", False)), _
          GlobalDeclarations.Options.RecallHtmlOrigWarning, DialogResult.OK, _
          False) = DialogResult.Cancel Then
            Exit Sub
          End If
        End If
        mWB.Document.ExecCommand("Paste", False, Nothing)
      Case HtmlPasteMethodEnum.Normalized
        If MessageBoxForm.DoDialog(mm.Form, _
          CStr(languages.Languages.GetString2("DlgHtmlPasteNormalizedWarning", False)), _
          MessageBoxButtons.OKCancel, MessageBoxIcon.Information, _
          CStr(languages.Languages.GetString2("DlgHtmlPasteNormalizedWarningTitle", False)), _
          GlobalDeclarations.Options.RecallHtmlNormalizeWarning, DialogResult.OK, _
          False) = DialogResult.Cancel Then Exit Sub
        PasteNormalized()
      Case HtmlPasteMethodEnum.PlainText
        InsertClipboardPlainText()
    End Select
    mDoc.Focus()
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      Dim dirtyState As Boolean = Me.Dirty
      Me.Dirty = True
      Dim cancelled As Boolean
      OnTextChanged(cancelled)
      If cancelled Then
        Me.Dirty = dirtyState
      End If
      If method = HtmlPasteMethodEnum.Original And Not cancelled Then
        myTextFormat = TextFormat.Original
      End If
    End If
  End Sub
  ''' <summary>
  ''' Takes clipboard HTML through HtmlPasteHelper and falls back to plain clipboard text. When the
  ''' selection's non-empty text has the same length as the body's text, an empty paragraph is
  ''' inserted before the first child and everything is selected again before pasting. Errors appear
  ''' in a message titled with the menu text. The alert runs in Finally, so it also follows a failed
  ''' paste.
  ''' </summary>
  Private Sub PasteNormalized()
		Dim s As String, c As String
    Dim clipboardContentsObtainedUsingWbHack As Boolean
    s = HtmlPasteHelper.ConvertClipboardContentsUsingWB(TextFormat.HtmlFromEdit, clipboardContentsObtainedUsingWbHack)
    If String.IsNullOrEmpty(s) Then
      s = Clipboard.GetText
    End If

    Try
      c = HtmlPasteHelper.PrepareHtml(s)
      Dim selec As mshtml.IHTMLSelectionObject
      Dim Rng As mshtml.IHTMLTxtRange
      selec = mDOMDoc.selection
      Rng = selec.createRange()
      If Not String.IsNullOrEmpty(Rng.text) AndAlso Rng.text.Length = mBody.InnerText.Length Then
				mBody.FirstChild.InsertAdjacentElement(HtmlElementInsertionOrientation.BeforeBegin, mWB.Document.CreateElement("p"))
				SelectAll()
        selec = mDOMDoc.selection
        Rng = selec.createRange()
      End If
      Rng.pasteHTML(c)
    Catch ex As Exception
      AppServices.MsgBox2(Nothing, ex.Message, MsgBoxStyle.Exclamation, Replace(cmnuPasteNormalized.Text, "&", ""))
    Finally
      If clipboardContentsObtainedUsingWbHack Then
        AlertVistaUacPasteBug()
      End If
    End Try
  End Sub
  ''' <summary>
  ''' The same plain-text insert as Paste, but without a dialog.
  ''' </summary>
  Public Sub PastePlainText()
     currentHtml = mWB.Document.Body.InnerHtml
    InsertClipboardPlainText()
    mDoc.Focus()
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  ''' <summary>
  ''' Assigning the range's text inserts the clipboard text as characters, not markup. If the
  ''' selection yields no text range, TryCast gives Nothing and the exception is swallowed, so
  ''' nothing is inserted.
  ''' </summary>
  Private Sub InsertClipboardPlainText()
    Dim rng As mshtml.IHTMLTxtRange
    Try
      rng = TryCast(mDOMDoc.selection.createRange(), mshtml.IHTMLTxtRange)
      rng.text = Clipboard.GetText(TextDataFormat.Text)
    Catch ex As Exception
    End Try
  End Sub
  Public Sub Copy()
    mWB.Document.ExecCommand("Copy", False, Nothing)
  End Sub
  Public Sub Delete()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Delete", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  Public Sub OrderedList()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("InsertOrderedList", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  Public Sub UnorderedList()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("InsertUnorderedList", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub

  Public Sub JustifyLeft()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("JustifyLeft", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  Public Sub JustifyRight()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("JustifyRight", False, Nothing)
    If currentHtml.Equals(mWB.Document.Body.InnerHtml) = False Then
      OnTextChanged()
    End If
  End Sub
  Public Sub JustifyCenter()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("JustifyCenter", False, Nothing)
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If

  End Sub
  Public Sub JustifyFull()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("JustifyFull", False, Nothing)
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If

  End Sub
  ''' <summary>
  ''' The button mirrors the state after the toggle, not the button's own click state.
  ''' </summary>
  Public Sub Bold()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Bold", False, Nothing)
    If Me.IsBold Then btnBold.Checked = True Else btnBold.Checked = False
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If

  End Sub
  Public Sub Italic()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Italic", False, Nothing)
    If Me.IsItalic Then btnItalic.Checked = True Else btnItalic.Checked = False
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If
  End Sub
  Public Sub Underline()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Underline", False, Nothing)
     If Me.IsUnderline Then btnUnderline.Checked = True Else btnUnderline.Checked = False
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If

  End Sub
  Public Sub StrikeThrough()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("StrikeThrough", False, Nothing)
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If
  End Sub
  Public Sub Indent()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Indent", False, Nothing)
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If
  End Sub
  Public Sub Outdent()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("Outdent", False, Nothing)
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If

  End Sub
  ''' <summary>
  ''' Passing True lets the browser show its own link dialog.
  ''' </summary>
  Public Sub InsertLink()
    currentHtml = mWB.Document.Body.InnerHtml
    mWB.Document.ExecCommand("CreateLink", True, Nothing)
    If Not currentHtml.Equals(mWB.Document.Body.InnerHtml) Then
      OnTextChanged()
    End If

  End Sub
#End Region
#Region "Extended Helper Methodes"
  ''' <summary>
  ''' A second call brings the existing search window to the front instead of opening another.
  ''' </summary>
  Public Sub Find()
    If searchForm Is Nothing Then
      searchForm = New frmSearch(Me)
      searchForm.Show(mm.Form)
    Else
      searchForm.Focus()
    End If
  End Sub
  ''' <summary>
  ''' Appends a zoom declaration to the body's inline style. The last declaration is the one in
  ''' effect, and StartDB clears the style. Errors, e.g. with no body bound, are swallowed.
  ''' </summary>
  Protected Sub Zoom(ByVal factor As Integer)

    Try
      Dim s As String = mBody.Style
      s &= "; zoom: " & factor.ToString & "%;"
      mBody.Style = s
    Catch ex As Exception
    End Try
  End Sub
#End Region
#Region "Search"
  ''' <summary>
  ''' When the selection is empty (equal to its collapsed copy), the search covers the whole body.
  ''' Otherwise the selection is moved one character in the search direction, so the current match
  ''' is not found again. Flags 2 and 4 are MSHTML's whole-word and match-case options. The sign of
  ''' the large count sets the direction. A hit is selected and scrolled into view: to the top when
  ''' searching backwards, to the bottom when searching forwards.
  ''' </summary>
  Public Function Search(ByVal text As String, ByVal forward As Boolean, _
      ByVal matchWholeWord As Boolean, ByVal matchCase As Boolean) As Boolean
    If mDOMDoc Is Nothing OrElse mBody Is Nothing Then
      Return False
    End If

    Dim rng As mshtml.IHTMLTxtRange

    Dim b As mshtml.IHTMLBodyElement = DirectCast(mBody.DomElement, mshtml.IHTMLBodyElement)
        If mDOMDoc.selection IsNot Nothing Then
        rng = CType(mDOMDoc.selection.createRange(), mshtml.IHTMLTxtRange)
        Dim dupRange As mshtml.IHTMLTxtRange = rng.duplicate()
        dupRange.collapse(True)
        If rng.isEqual(dupRange) Then
            rng = b.createTextRange()
        ElseIf forward Then
            rng.moveStart("character", 1)
        Else
            rng.moveEnd("character", -1)
        End If
    Else
      rng = b.createTextRange()
    End If

    Dim flags As Integer = 0
    If matchWholeWord Then flags += 2
    If matchCase Then flags += 4

    Dim found As Boolean = rng.findText(text, CInt(IIf(forward, 999999, -999999)), flags)
    If found Then
      rng.select()
      rng.scrollIntoView(Not forward)
    End If
    Return found
  End Function

  ''' <summary>
  ''' Searches forward from the start of the body, case-insensitively and without the whole-word
  ''' option, and selects the first hit.
  ''' </summary>
  Public Function Search(ByVal text As String) As Boolean
    If mDOMDoc Is Nothing OrElse mBody Is Nothing Then
      Return False
    End If

    Dim rng As mshtml.IHTMLTxtRange

    Dim b As mshtml.IHTMLBodyElement = DirectCast(mBody.DomElement, mshtml.IHTMLBodyElement)
    rng = b.createTextRange()

    Dim found As Boolean = rng.findText(text, 1073741823, 0)
    If found Then
      rng.select()
      rng.scrollIntoView(True)
    End If
    Return found
  End Function
#End Region
  ''' <summary>
  ''' True asks the browser to show its print dialog.
  ''' </summary>
  Public Sub Print()
    If mWB.Document IsNot Nothing Then
      mWB.Document.ExecCommand("Print", True, Nothing)
    End If
  End Sub
#Region "Toolbar Methods"
  ''' <summary>
  ''' Enter in the font combo applies the selected font. Enter in the size combo accepts a typed
  ''' number from 1 to 7 and selects index n minus 1, e.g. "5" gives "5 (18pt)", and
  ''' ToolValueChanged then applies it. Other numbers clear the text. If the active tool cannot be
  ''' read, s stays Nothing and nothing matches.
  ''' </summary>
  Private Sub EditBars_ToolKeyPress(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolKeyPressEventArgs) Handles EditBars.ToolKeyPress
    Dim s As String
    Try
      s = EditBars.ActiveTool.Key
    Catch ex As Exception
    End Try
    Select Case s
      Case "cmbFont"
        If e.KeyChar = ChrW(Keys.Enter) Then
          Try
            If cmbFont.SelectedItem IsNot Nothing Then
              Me.SelectionFontName = cmbFont.SelectedItem.ToString
            End If
          Catch
          End Try
        End If
      Case "cmbFontSize"
        If e.KeyChar = ChrW(Keys.Enter) Then
          If IsNumeric(cmbFontSize.Text) Then
            If 1 <= CInt(cmbFontSize.Text) And CInt(cmbFontSize.Text) <= 7 Then
              cmbFontSize.SelectedIndex = CInt(cmbFontSize.Text) - 1
            Else
              cmbFontSize.Text = ""
            End If
            mDoc.Focus()
          End If
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Each combo applies its value only when it differs from what the selection already has, so the
  ''' value changes that UpdateState makes while mirroring the selection return at once. Header
  ''' index 0 means Normal and 1 to 6 are heading levels.
  ''' </summary>
  Private Sub EditBars_ToolValueChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs) Handles EditBars.ToolValueChanged
    Select Case e.Tool.Key
      Case "cmbFont"
        If cmbFont.SelectedIndex = -1 Then Exit Sub
        If Not Me.SelectionFontName Is Nothing Then
          If cmbFont.Text = Me.SelectionFontName Then Exit Sub
        End If
        If mWB.Document IsNot Nothing Then
          Me.SelectionFontName = cmbFont.SelectedItem.ToString
          mWB.Document.Focus()
        End If
      Case "cmbHeader"
        If cmbHeader.SelectedIndex = -1 Then Exit Sub
        Dim sh As HeaderEnum = SelectionHeader
        If sh <> HeaderEnum.NoValue Then
          If cmbHeader.SelectedIndex = CInt(sh) Then Exit Sub
        End If
        Select Case cmbHeader.SelectedIndex
          Case 0
                SelectionHeader = HeaderEnum.Normal
          Case 1 To 6
            SelectionHeader = CType(cmbHeader.SelectedIndex, HeaderEnum)
        End Select
        mWB.Document.Focus()
      Case "cmbFontSize"
        If cmbFontSize.SelectedIndex = -1 Then Exit Sub
        If Me.SelectionFontSize <> Nothing Then
          If cmbFontSize.SelectedIndex = Me.SelectionFontSize - 1 Then Exit Sub
        End If
        If mWB.Document IsNot Nothing Then
          Me.SelectionFontSize = cmbFontSize.SelectedIndex + 1
          mWB.Document.Focus()
        End If
    End Select
  End Sub
  ''' <summary>
  ''' Ignored while UpdateState is setting states, and guarded against nested clicks. The justify
  ''' buttons act as a group: after a justify command the other three are unchecked.
  ''' </summary>
  Private Sub EditBars_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles EditBars.ToolClick
    Static doingEditBarsClick As Boolean 'To prevent recursive calls
    If EditBarsHandleNoEvents Then Exit Sub
    If doingEditBarsClick Then Exit Sub
    Try
      doingEditBarsClick = True
      Select Case e.Tool.Key
        Case "btnUndo"
          Undo()
          btnUndo.SharedProps.Enabled = CanUndo
          btnRedo.SharedProps.Enabled = CanRedo
        Case "btnRedo"
          Redo()
          btnUndo.SharedProps.Enabled = CanUndo
          btnRedo.SharedProps.Enabled = CanRedo
        Case "btnBold"
          Bold()
        Case "btnItalic"
          Italic()
        Case "btnUnderline"
          Underline()
        Case "btnFontColor"
          SetForeColor()
        Case "btnBackColor"
          SetBackColor()
        Case "btnJustifyLeft"
          JustifyLeft()
          btnJustifyRight.Checked = False
          btnJustifyCenter.Checked = False
          btnJustifyFull.Checked = False
        Case "btnJustifyCenter"
          JustifyCenter()
          btnJustifyRight.Checked = False
          btnJustifyLeft.Checked = False
          btnJustifyFull.Checked = False
        Case "btnJustifyRight"
          JustifyRight()
          btnJustifyLeft.Checked = False
          btnJustifyCenter.Checked = False
          btnJustifyFull.Checked = False
        Case "btnJustifyFull"
          JustifyFull()
          btnJustifyRight.Checked = False
          btnJustifyCenter.Checked = False
          btnJustifyLeft.Checked = False
        Case "btnNumberedList"
          OrderedList()
        Case "btnBulletList"
          UnorderedList()
        Case "btnIncreaseIndent"
          Indent()
        Case "btnDecreaseIndent"
          Outdent()
        Case "btnInsertLink"
          InsertLink()
        Case "btnZoomIn"
          Me.ZoomIn()
        Case "btnZoomOut"
          Me.ZoomOut()
        Case "btnShowHtmlSource"
          DoShowHtmlSource()
        Case "btnRemoveFormating"
          RemoveFormatting()
        Case "btnShowStyleDialog"
          SetDefaultStyle()
      End Select
    Finally
      doingEditBarsClick = False
    End Try
  End Sub
#End Region
#Region "Context menue methodes and Öffentliche Methoden"
  ''' <summary>
  ''' Shows the whole document text, head included, read-only in a new modal form with the caret at
  ''' the end.
  ''' </summary>
  Public Sub DoShowHtmlSource()
    Dim f As New Form
    Dim t As New TextBox
    t.Multiline = True
    t.Dock = DockStyle.Fill
    t.ScrollBars = ScrollBars.Both
    f.Controls.Add(t)
    f.Size = New Size(640, 480)
    f.Icon = Images.IconElvobex
    f.Text = "HTML Source Code"
    t.Text = mWB.DocumentText
    t.SelectionStart = t.Text.Length
    t.ReadOnly = True
    AppServices.ShowModalDialog(mm.Form, f)
  End Sub
  Private Sub cmnuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuCut.Click
    Cut()
  End Sub

  Private Sub cmnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuCopy.Click
    Copy()
  End Sub


  Private Sub cmnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuPasteOrig.Click
    Paste(HtmlPasteMethodEnum.Original)
  End Sub
  Private Sub PastePartlyFormattedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuPasteNormalized.Click
    Paste(HtmlPasteMethodEnum.Normalized)
  End Sub

  Private Sub cmnuPastePlainText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuPastePlainText.Click
    Paste(HtmlPasteMethodEnum.PlainText)
  End Sub

  ''' <summary>
  ''' Paste items follow the clipboard: with no text-like format all are off; with only plain or
  ''' Unicode text only plain-text paste is on; with RTF or HTML all three are on. Read-only mode
  ''' turns off every paste item and Cut, while Copy follows CanCopy.
  ''' </summary>
  Private Sub contextMenu1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles contextMenu1.Opening
    cmnuCopy.Enabled = CanCopy
    cmnuCut.Enabled = CanCut
    If Not (System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Text) Or System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Rtf) Or System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Html) Or System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.UnicodeText)) Then
      cmnuPasteOrig.Enabled = False
      cmnuPastePlainText.Enabled = False
      cmnuPasteNormalized.Enabled = False
    Else
      If Not (System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Rtf) Or System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Html)) Then
        cmnuPasteOrig.Enabled = False
        cmnuPastePlainText.Enabled = True
        cmnuPasteNormalized.Enabled = False
      Else
        cmnuPasteOrig.Enabled = True
        cmnuPastePlainText.Enabled = True
        cmnuPasteNormalized.Enabled = True
      End If
    End If
    If ReadOnlyMode = True Then
      cmnuPasteOrig.Enabled = False
      cmnuPasteNormalized.Enabled = False
      cmnuPastePlainText.Enabled = False
      cmnuCut.Enabled = False
    End If

  End Sub

  ''' <summary>
  ''' Ctrl+F opens the search window and Ctrl+A selects all.
  ''' </summary>
  Private Sub mWB_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles mWB.PreviewKeyDown
    If e.Control And e.KeyCode = Keys.F Then Find()
    If e.Control And e.KeyCode = Keys.A Then SelectAll()
  End Sub

  Private Sub searchForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles searchForm.FormClosed
    searchForm = Nothing
  End Sub

  Private Sub mBody_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles mBody.DoubleClick
     mDoc.Body.Focus()
  End Sub
  ''' <summary>
  ''' Shows the active element's tag name. HTMLEditor_Load hides this tool, so normally nothing
  ''' changes.
  ''' </summary>
  Private Sub HTMLEditor_HTMLEditorEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.HtmlElementEventArgs) Handles Me.HTMLEditorEvent
    If txtActiveElement.SharedProps.Visible Then
      txtActiveElement.SharedProps.Caption = mActiveElement.TagName
    End If
  End Sub

  Private Sub cmbLineSpacing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
  End Sub
  ''' <summary>
  ''' Hidden tools add nothing to the widths that DoToolbarLayout sums.
  ''' </summary>
  Private Sub HTMLEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    SetImages()
    txtActiveElement.SharedProps.Visible = False
    btnShowStyleDialog.SharedProps.Visible = False
  End Sub
  Protected Sub SetImages()
    btnJustifyCenter.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtCenter
    btnItalic.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtItalic
    btnFontColor.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtColor
    btnBold.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtBold
    btnBackColor.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtBgColor
    btnJustifyFull.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtJustify
    btnJustifyLeft.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtLeft
    btnJustifyRight.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtRight
    btnUnderline.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtUnderline
    btnUndo.SharedProps.AppearancesSmall.Appearance.Image = Images.IconUndo.ToBitmap
    btnRedo.SharedProps.AppearancesSmall.Appearance.Image = Images.IconRedo.ToBitmap
    btnShowHtmlSource.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtHtmlSource
    btnShowStyleDialog.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtStyles
    btnRemoveFormating.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtRemoveStyle
    btnIncreaseIndent.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtIndent
    btnDecreaseIndent.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtOutdent
    btnInsertLink.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtHyperlink
    btnBulletList.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtUL
    btnNumberedList.SharedProps.AppearancesSmall.Appearance.Image = Images.IconEdtOL
    btnZoomIn.SharedProps.AppearancesSmall.Appearance.Image = Images.IconZoomIn.ToBitmap
    btnZoomOut.SharedProps.AppearancesSmall.Appearance.Image = Images.IconZoomOut.ToBitmap

    cmnuPrint.Image = Images.IconPrint.ToBitmap
    cmnuZoomIn.Image = Images.IconZoomIn.ToBitmap
    cmnuZoomOut.Image = Images.IconZoomOut.ToBitmap
    cmnuZoomIn.ShortcutKeys = Keys.Control Or Keys.Add
    cmnuZoomOut.ShortcutKeys = Keys.Control Or Keys.Subtract

  End Sub

  ''' <summary>
  ''' Acts only while the detail view is shown and not covered. It returns True whenever the detail
  ''' view is shown, even at the 600% limit, and False otherwise, including when the view is
  ''' covered.
  ''' </summary>
  Public Function ZoomIn() As Boolean
    If mm.Form.ShowDetailView = True Then
      If mm.Form.DetailControl.IsCovered = True Then Exit Function
      If zoomFactor < 600 Then


        zoomFactor += 20
        Zoom(zoomFactor)
      End If
      Return True
    End If
  End Function

  ''' <summary>
  ''' Mirrors ZoomIn with a lower limit of 40%: 60 is the last value that steps down.
  ''' </summary>
  Public Function ZoomOut() As Boolean
    If mm.Form.ShowDetailView = True Then
      If mm.Form.DetailControl.IsCovered = True Then Exit Function

      If zoomFactor > 40 Then


        zoomFactor -= 20
        Zoom(zoomFactor)
      End If
      Return True
    End If
  End Function

  Private Sub cmnuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuPrint.Click
    Print()
  End Sub

  Private Sub cmnuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuZoomIn.Click
    ZoomIn()
  End Sub

  Private Sub cmnuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmnuZoomOut.Click
    ZoomOut()
  End Sub
#End Region

  ''' <summary>
  ''' The option passed along lets the user turn off this message.
  ''' </summary>
  Protected Sub AlertVistaUacPasteBug()
    MessageBoxForm.DoDialog(mm.Form, languages.Languages.GetString("AlertVistaUacPasteBug"), MessageBoxButtons.OK, _
     MessageBoxIcon.Information, languages.Languages.GetString("AlertVistaUacPasteBugTitle"), _
     GlobalDeclarations.Options.RecallVistaPasteBugWarning, DialogResult.OK, False)
  End Sub

  ''' <summary>
  ''' GetCaretPos fills p with the caret position in client coordinates of the window that owns the
  ''' caret.
  ''' </summary>
  Private Class WindowsAPI
    Public Declare Unicode Function GetCaretPosition Lib "user32.dll" Alias "GetCaretPos" (ByRef p As Point) As Boolean
  End Class

  ''' <summary>
  ''' Matches WaitForEditor so it can be started through BeginInvoke.
  ''' </summary>
  Private Delegate Sub WaitForEditorDelegate(ByVal synContext As Threading.SynchronizationContext, ByVal callbackMethod As Threading.SendOrPostCallback)

End Class
