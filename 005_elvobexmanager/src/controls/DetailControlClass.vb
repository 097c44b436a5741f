Option Compare Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports elvobex.lib.Util
Imports elvobex.manager.forms
Imports elvobex.lib
Imports elvobex.manager.languages
Imports Infragistics.Win.UltraWinToolbars

Namespace controls
Partial Friend Class DetailControlClass
    Inherits NfControl

    ''' <summary>
    ''' Field identifiers used by the default FieldValue property and as indexes into InitialValue,
    ''' so nfFieldDate reads and writes InitialValue(4).
    ''' </summary>
    Public Enum nfSubform2FieldEnum
        nfFieldTarget = 1
        nfFieldTargetType = 2
        nfFieldEditor = 3
        nfFieldDate = 4
        nfFieldTitle = 5
        nfFieldKeywords = 6
        nfFieldFile = 7
    End Enum

    ''' <summary>
    ''' Carries a note together with its text format so the editor field can be set through the same
    ''' Object-typed FieldValue path as the plain text fields.
    ''' </summary>
    Protected Class FormattedText
        Public Text As String
        Public Format As GlobalDeclarations.TextFormatEnum

        Public Sub New(ByVal text As String, ByVal format As GlobalDeclarations.TextFormatEnum)
            Me.Text = text
            Me.Format = format
        End Sub
    End Class

    ''' <summary>
    ''' Set only in HandleEvent for StartApp; until then the IsBlankNode setter does nothing.
    ''' </summary>
    Protected Initialized As Boolean

    ''' <summary>
    ''' Document information of the loaded record. LoadFormFields replaces it on every load, and
    ''' most target, toolbar and layout methods read it without a null check.
    ''' </summary>
    Public di As DocInfoManager

    Private AnnotListUpdated As Boolean
    Private InternalRefAction As Boolean
    Private Const DocInvalid As Short = -1

    Private bNodeLocked As Boolean


    ''' <summary>
    ''' Values last loaded into each field, indexed by nfSubform2FieldEnum. txtDate_ValueChanged
    ''' uses the date entry to revert an edit that could not be locked.
    ''' </summary>
    Private InitialValue(10) As Object

    Private LetzteWahl As Short
    Private NeueAnbindung As Boolean

    Private bLocked As Boolean
    ''' <summary>
    ''' True while LoadFormFields runs; EnsureLocked then refuses to lock.
    ''' </summary>
    Private bLoading As Boolean
    ''' <summary>
    ''' When True, SetInitialValue compares instead of storing; see SetInitialValue.
    ''' </summary>
    Private bReload As Boolean
    Private bReloadSuccess As Boolean
    ''' <summary>
    ''' When True, the Resize handler and so DoLayout skip all layout work.
    ''' </summary>
    Protected myIgnoreResize As Boolean

    Public ListControl As ListControl
    Public Record As manager.db.StructureRecord
    Public Manager As manager.gui.DetailManager


    ''' <summary>
    ''' Captured from txtTitle in StartApp, before any field is grayed, so LockFields can restore
    ''' the ungrayed background.
    ''' </summary>
    Protected NormalBgColor As System.Drawing.Color
    Protected LockedBgColor As System.Drawing.Color

    Private selRekursion As Boolean


    Private lastAnmerkungLaenge As Integer

    ''' <summary>
    ''' User choice to keep the file row open. It is loaded from and saved to
    ''' Options.ReferenceShowFileName, and Row1Visible follows it only while the record has a file.
    ''' </summary>
    Public Row1Persistent As Boolean
    Private Row1Visible As Boolean
    Private Row3Visible As Boolean
    Private Row4Visible As Boolean
    Private myIsBlankNode As Boolean

    Private myEnableAttachButton As Boolean
    Private hWndFocus As Integer
    Public IsLocked As Boolean

    ''' <summary>
    ''' WithEvents, so assigning it in StartApp is what connects CurrentRowChanged and
    ''' PleaseRefreshData to this control.
    ''' </summary>
    Protected WithEvents CurrentRecordManager As CurrentRecordManager

    ''' <summary>
    ''' WithEvents, so assigning mm.db in StartApp connects the record events, and clearing it in
    ''' FinishApp disconnects them.
    ''' </summary>
    Protected WithEvents DB As manager.db.DbMain

    ''' <summary>
    ''' Copies of the main form's DetailDocBar and DetailNoDocBar made in StartApp. SetToolbarState
    ''' shows at most one of them.
    ''' </summary>
    Protected MyDocBar As UltraToolbar
    Protected MyNoDocBar As UltraToolbar
    Protected MyIsCovered As Boolean

    Public Function GoToTarget(ByVal DocType As GlobalDeclarations.DocTypeEnum, ByVal DocPath As String, ByVal TargetType As GlobalDeclarations.TargetTypeEnum, ByVal Target As String) As Object
        Dim hasTarget As Boolean = DocType = GlobalDeclarations.DocTypeEnum.doctypeAttachment And Trim(DocPath) <> "" And TargetType = GlobalDeclarations.TargetTypeEnum.targettypeTarget
    End Function


    ''' <summary>
    ''' Per-field dirty flags. They are set by the change handlers, cleared by InitControl and read
    ''' by Changed and SaveCurrentRecord.
    ''' </summary>
    Public KeywordsChanged, CommentEditorChanged, FileChanged, TargetTypeChanged, TargetChanged, DateChanged, TitleChanged As Boolean
    ''' <summary>
    ''' Second flags for target and file, consumed and cleared by the LostFocus handlers, which
    ''' refresh the target list once per edit.
    ''' </summary>
    Public TargetChanged2, FileChanged2 As Boolean

    Public ReadOnly EditorManager As manager.gui.EditorManager


    Private cbTargetEscPressed As Boolean
    ''' <summary>
    ''' TrapChanges gates the change handlers: while False, programmatic assignments do not mark
    ''' fields dirty or ask for a lock. ChangingData is True while this control itself writes to the
    ''' record, so the DB events that write raises are ignored.
    ''' </summary>
    Protected TrapChanges, ChangingData As Boolean

    Public Sub New()

        MyBase.New()

        ' Both managers take mm from the base control and are built before InitializeComponent
        ' creates the child controls.
        Manager = New manager.gui.DetailManager(mm)
        EditorManager = New manager.gui.EditorManager(mm)

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' True when any field other than the two LostFocus helper flags was edited since the last
    ''' InitControl; SaveCurrentRecord writes nothing without it.
    ''' </summary>
    Public ReadOnly Property Changed() As Boolean
        Get
            Changed = CommentEditorChanged Or FileChanged Or TargetTypeChanged Or _
                TargetChanged Or KeywordsChanged Or _
                DateChanged Or TitleChanged
        End Get
    End Property

    ''' <summary>
    ''' Default property, so Me(Field) = Value sets a field. TrapChanges is switched off around the
    ''' assignment and restored to its earlier value, which keeps loaded or synced values from
    ''' counting as user edits.
    ''' </summary>
    <AppEvents()> _
    Default Public WriteOnly Property FieldValue(ByVal Field As nfSubform2FieldEnum) As Object
        Set(ByVal Value As Object)
            Dim oldTrapChanges As Boolean = TrapChanges
            TrapChanges = False

            Select Case Field
                Case nfSubform2FieldEnum.nfFieldDate
                    ' The date is cleared first. Nothing leaves it empty, and a value CDate cannot
                    ' convert is swallowed by the empty Catch, which also leaves it empty.
                    Try
                        txtDate.Value = Nothing
                        If Value IsNot Nothing Then
                            txtDate.Value = CDate(Value).ToShortDateString
                        End If
                    Catch ex As Exception
                    End Try
                Case nfSubform2FieldEnum.nfFieldKeywords
                    txtKeywords.Text = CStr(Value)
                Case nfSubform2FieldEnum.nfFieldFile
                    txtFile.Text = CStr(Value)
                Case nfSubform2FieldEnum.nfFieldTarget
                    cbTarget.Text = CStr(Value)
                    FillTargetType()
                    cbTarget.Text = CStr(Value)
                Case nfSubform2FieldEnum.nfFieldEditor
                    ' Expects a FormattedText; any other non-null type makes CType throw.
                    Dim content As FormattedText = CType(Value, FormattedText)
                    EditorManager.AssignContent(content.Text, content.Format)
                Case nfSubform2FieldEnum.nfFieldTitle
                    txtTitle.Text = CStr(Value)
                Case nfSubform2FieldEnum.nfFieldTargetType
                    ' The list is refilled for the current di before selecting, so the chosen type
                    ' string must be one of its items.
                    FillTargetType()
                    TargetTypeField = CType(Value, GlobalDeclarations.TargetTypeEnum)
            End Select

            TrapChanges = oldTrapChanges
        End Set
    End Property

    Public WriteOnly Property EnableFind() As Boolean
        Set(ByVal Value As Boolean)
            ' Enables or disables the node-selected tools in the main menus.
            mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.enableReasonNodeSelected, Value)
        End Set
    End Property

    Public Property IsBlankNode() As Boolean
        Get

            IsBlankNode = myIsBlankNode
        End Get
        Set(ByVal Value As Boolean)
            ' Ignored before StartApp and when unchanged, so the toolbars are only switched on a
            ' real change. A blank node has no document, so the file row button is hidden.
            If Not Initialized Then Exit Property
            If myIsBlankNode = Value Then Exit Property
            myIsBlankNode = Value
            SetToolbarState()
            cmdRow1.Visible = Not myIsBlankNode
        End Set
    End Property

    ''' <summary>
    ''' Shows the no-document bar for a blank node and the document bar otherwise, and hides both
    ''' while the control is covered. Data collects one letter per step reached, so an
    ''' IndexOutOfRangeException carries in its Data how far the method got. For example, "ABCG"
    ''' means it failed while hiding the no-document bar of a node with a document.
    ''' </summary>
    Protected Sub SetToolbarState()
        Dim Data As String = "A"
        Try


            If MyIsCovered Then
                Data &= "I"
                MyNoDocBar.Visible = False

                Data &= "J"
                MyDocBar.Visible = False
                Data &= "K"
            Else
                Data &= "B"
                SuspendLayout()
                Try
                    Data &= "C"
                    If myIsBlankNode Then
                        Data &= "D"
                        MyNoDocBar.Visible = True
                        Data &= "E"
                        MyDocBar.Visible = False

                    Else
                        Data &= "G"
                        MyNoDocBar.Visible = False
                        Data &= "F"
                        Try
                            MyDocBar.Visible = True
                        Catch ex As System.IndexOutOfRangeException
                        End Try
                    End If
                Finally
                    ResumeLayout()
                End Try
                Data &= "H"
            End If
        Catch ex As System.IndexOutOfRangeException
            ex.Data.Add("SetToolbarState Tag", Data)
            StructureOperations.HandleDBException(ex, mm)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the collapse image when the row is open and the expand image when it is closed, for
    ''' both the normal and the hot-track appearance.
    ''' </summary>
    Private Sub SetExpandButtonState(ByVal newState As Boolean, ByVal button As Infragistics.Win.Misc.UltraButton)

        With button

            If newState Then
                .Appearance.Image = Images.BmpCollapseUI
                .HotTrackAppearance.Image = Images.BmpCollapseUI
            Else
                .Appearance.Image = Images.BmpExpandUI
                .HotTrackAppearance.Image = Images.BmpExpandUI
            End If
        End With
    End Sub


    ''' <summary>
    ''' False when there is no provider, or when DocPath and Target are both empty, because only
    ''' then is their concatenation empty.
    ''' </summary>
    Protected Function HasFile() As Boolean

        HasFile = Not (di.ProviderID = GlobalDeclarations.ProviderEnum.providerNone Or _
            di.DocPath & di.Target = "")

    End Function

    ''' <summary>
    ''' The file row is open only when the user wants it persistent and the record has a file.
    ''' DoLayout runs only when that result differs from the current state.
    ''' </summary>
    Protected Sub SetRow1State()
        Dim newRow1Visible As Boolean


        newRow1Visible = Row1Persistent And HasFile()

        If Row1Visible = newRow1Visible Then Exit Sub

        Row1Visible = newRow1Visible

        DoLayout()

    End Sub

    ''' <summary>
    ''' The getter parses the combo text into a target type and stores it as the remembered type for
    ''' this document application and document type in AttachUiManager. Reading the property
    ''' therefore has that side effect. Without di it returns the enum's default value.
    ''' </summary>
    Public Property TargetTypeField() As GlobalDeclarations.TargetTypeEnum

        Get
            Dim DocType As GlobalDeclarations.DocTypeEnum
            Dim targetType As GlobalDeclarations.TargetTypeEnum

            If di Is Nothing Then Exit Property

            DocType = di.DocType
            targetType = di.GetTargetTypeFromString(cbTargetType.Text)


            mm.DocOperations.DocListManager.AttachUiManager(di.DocApplication, _
                di.DocType) = targetType

            Return targetType
        End Get
        Set(ByVal Value As GlobalDeclarations.TargetTypeEnum)
            ' A requested targettypeNone is replaced by the type remembered for this application
            ' and document type, so a record without a type shows the last one used.
            If Value = GlobalDeclarations.TargetTypeEnum.targettypeNone AndAlso Not di Is Nothing Then
                Value = mm.DocOperations.DocListManager.AttachUiManager(di.DocApplication, _
                    di.DocType)
            End If
            If Not di Is Nothing Then
                ' The first item is selected before the text is set, so a type string that matches
                ' no item still leaves a valid selection behind.
                Me.cbTargetType.Value = Me.cbTargetType.Items.Item(0).DisplayText()


                Me.cbTargetType.Text = di.GetTargetTypeString(Value)

            End If

        End Set
    End Property


    ''' <summary>
    ''' Toggling persistence together with visibility makes the user's choice survive record changes
    ''' and, through FinishApp, restarts.
    ''' </summary>
    Private Sub cmdRow1_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRow1.Click
        Row1Visible = Not Row1Visible
        Row1Persistent = Not Row1Persistent
        DoLayout()
    End Sub

    Private Sub cmdRow3_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRow3.Click
        Row3Visible = Not Row3Visible
        DoLayout()
    End Sub

    Private Sub cmdRow4_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRow4.Click
        Row4Visible = Not Row4Visible
        DoLayout()
    End Sub


    ''' <summary>
    ''' Sets the localized captions, icons and tooltips of the toolbar tools and labels. The field
    ''' tooltips are set only when the language has those strings.
    ''' </summary>
    Private Sub DetailControl_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        With Me.ToolBars.Tools("ID_ItemFileAttach").SharedProps
            .Caption = Languages.GetString(730)
        End With

        With Me.ToolBars.Toolbars("DetailNoDocBar").Tools("ID_AttachJuris").InstanceProps
            .Caption = Languages.GetString("CmdAttachJuris2")

        End With
        With Me.ToolBars.Toolbars("DetailNoDocBar").Tools("ID_AttachJuris").InstanceProps.AppearancesSmall
            .Appearance.TextTrimming = Infragistics.Win.TextTrimming.None
            .Appearance.Image = Images.IconJuris.ToBitmap
        End With

        With Me.ToolBars.Tools("ID_TextFind").SharedProps
            .Caption = Languages.GetString(728)
        End With

        InfragisticsHelper.SetToolIcon(ToolBars, "ID_TextFind", Images.IconFind)
        With Me.ToolBars.Tools("ID_ItemDetach").SharedProps
            .Caption = Languages.GetString(732)
        End With

        With Me.ToolBars.Toolbars("DetailDocBar").Tools("ID_ItemFileOpen").InstanceProps
            .Caption = Languages.GetString(729)
        End With

        With Me.ToolBars.Toolbars("DetailDocBar").Tools("ID_ViewOriginal").InstanceProps
            .Caption = Languages.GetString("CmdViewOriginal2")
        End With

        With Me.ToolBars.Toolbars("DetailDocBar").Tools("ID_ItemFilePrint").InstanceProps
            .Caption = Languages.GetString("BtnPrintAttachedFile2")
        End With

        With Me.ToolBars.Toolbars("DetailDocBar").Tools("ID_ManageDocument").InstanceProps
            .Caption = Languages.GetString("BtnDocList")
        End With


        lbFile.Text = Languages.GetString(735)
        lbTarget.Text = Languages.GetString(736)
        lbDate.Text = Languages.GetString(205)
        lbTitle.Text = Languages.GetString(733)
        lbKeywords.Text = Languages.GetString(734)


        Me.ToolTip1.SetToolTip(Me.cmdRow1, Languages.GetString(737))
        Me.ToolTip1.SetToolTip(Me.cmdRow4, Languages.GetString(738))
        If Languages.HasString(1014) Then Me.ToolTip1.SetToolTip(Me.txtDate, Languages.GetString(1014))
        If Languages.HasString(1015) Then Me.ToolTip1.SetToolTip(Me.txtTitle, Languages.GetString(1015))
        If Languages.HasString(1016) Then Me.ToolTip1.SetToolTip(Me.txtFile, Languages.GetString(1016))
        If Languages.HasString(1017) Then Me.ToolTip1.SetToolTip(Me.cbTargetType, Languages.GetString(1017))
        If Languages.HasString(1018) Then Me.ToolTip1.SetToolTip(Me.cbTarget, Languages.GetString(1018))
        If Languages.HasString(1020) Then Me.ToolTip1.SetToolTip(Me.txtKeywords, Languages.GetString(1020))

    End Sub

    ''' <summary>
    ''' Clears every dirty flag and turns change tracking on. LoadFormFields calls it after loading,
    ''' so the values just loaded are the new clean state.
    ''' </summary>
    Public Sub InitControl()

        TrapChanges = True

        CommentEditorChanged = False
        FileChanged = False
        FileChanged2 = False
        TargetTypeChanged = False
        TargetChanged = False
        TargetChanged2 = False
        DateChanged = False
        TitleChanged = False
        KeywordsChanged = False

    End Sub

    ''' <summary>
    ''' The Resize handler is called directly to redo the row layout without a real size change, and
    ''' the expander images are then brought in line with the row flags.
    ''' </summary>
    Public Sub DoLayout()

        Dim Ereignis As System.EventArgs = New System.EventArgs()
        Dim Ereignisabsender As System.Object = Me

        DetailControl_Resize(Ereignisabsender, Ereignis)
        SetExpandButtonState(Row1Visible, cmdRow1)
        SetExpandButtonState(Row3Visible, cmdRow3)
        SetExpandButtonState(Row4Visible, cmdRow4)

    End Sub

    Private Sub txtFile_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFile.TextChanged
        If TrapChanges Then
            FileChanged = True
            FileChanged2 = True
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the other edit handlers: without a write lock, the edit is undone with
    ''' tracking off, so the undo itself neither marks the field dirty nor asks for a lock again.
    ''' </summary>
    Private Sub txtKeywords_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKeywords.TextChanged
        If Not TrapChanges Then Exit Sub

        If Not EnsureLocked Then
            TrapChanges = False
            txtKeywords.Undo()
            TrapChanges = True
            Exit Sub
        End If
        KeywordsChanged = True
    End Sub
    Public ReadOnly Property IsCovered() As Boolean
        Get
            IsCovered = MyIsCovered
        End Get
    End Property

    ''' <summary>
    ''' Puts the cover panel over everything, disables the empty-field tools when the detail view is
    ''' shown, and locks and grays the fields. It returns at once if the control is already covered.
    ''' </summary>
    Protected Sub Cover()
        If MyIsCovered Then Exit Sub

        pnCoverAll.BringToFront()
        If Me.mm.Form.ShowDetailView Then Me.mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.toolEnableReasonLeereFelder, False)
        pnCoverAll.Visible = True
        MyIsCovered = True
        LockFields(True, True)
        SetToolbarState()
    End Sub
    ''' <summary>
    ''' The toolbars and layout are updated while the cover panel is still visible, and only then is
    ''' the panel hidden.
    ''' </summary>
    Protected Sub Unveil()
        If Not MyIsCovered Then Exit Sub

        If Me.mm.Form.ShowDetailView Then Me.mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.toolEnableReasonLeereFelder, True)
        MyIsCovered = False
        SetToolbarState()
        DoLayout()
        pnCoverAll.Visible = False
    End Sub

    ''' <summary>
    ''' Sets read-only state and background on all fields and switches the borders between two
    ''' styles. Border style 4 on txtFile marks the grayed look as already applied, so borders
    ''' change only when the requested state differs. On Error Resume Next skips any assignment that
    ''' fails and carries on with the rest.
    ''' </summary>
    Public Sub LockFields(ByRef Locked As Boolean, ByRef GrayOut As Boolean)

        Dim bgclr As System.Drawing.Color
        Dim fileOk As Boolean

        fileOk = (txtFile.BorderStyle = 4)
        IsLocked = Locked

        If GrayOut Then
            bgclr = LockedBgColor
        Else
            bgclr = NormalBgColor
        End If

        On Error Resume Next
        txtKeywords.ReadOnly = Locked
        txtTitle.ReadOnly = Locked
        txtDate.ReadOnly = Locked
        cbTarget.ReadOnly = Locked
        cbTargetType.ReadOnly = Locked
        Editor.ReadOnlyMode() = Locked
        txtKeywords.Appearance.BackColor = bgclr
        txtTitle.Appearance.BackColor = bgclr
        txtFile.Appearance.BackColor = bgclr
        txtDate.Appearance.BackColor = bgclr
        txtKeywords.Appearance.BackColor = bgclr
        Editor.BackColor = bgclr
        cbTarget.Appearance.BackColor = bgclr

        ' During the border switch the cover panel is in front; afterwards it is hidden and sent
        ' back again, unless the control is covered.
        If GrayOut Then
            If Not fileOk Then
                pnCoverAll.BringToFront()
                pnCoverAll.Visible = True
                txtFile.BorderStyle = 4
                cbTargetType.BorderStyle = 4
                cbTarget.BorderStyle = 4
                txtTitle.BorderStyle = 4
                txtKeywords.BorderStyle = 4
                txtDate.BorderStyle = 4
                If Not IsCovered Then
                    pnCoverAll.Visible = False
                    pnCoverAll.SendToBack()
                End If
            End If
        Else
            If fileOk Then
                pnCoverAll.BringToFront()
                pnCoverAll.Visible = True
                txtFile.BorderStyle = 1
                cbTargetType.BorderStyle = 1
                cbTarget.BorderStyle = 1
                txtDate.BorderStyle = 1
                txtTitle.BorderStyle = 1
                txtKeywords.BorderStyle = 1
                If Not IsCovered Then
                    pnCoverAll.Visible = False
                    pnCoverAll.SendToBack()

                End If
            End If
        End If

    End Sub

    Public Property IgnoreResize() As Boolean
        Get
            IgnoreResize = myIgnoreResize
        End Get
        Set(ByVal Value As Boolean)
            myIgnoreResize = Value
        End Set
    End Property

    ''' <summary>
    ''' Lays out the rows top to bottom. The cover panel always fills the control, and the row
    ''' layout is skipped while covered.
    ''' </summary>
    Private Sub DetailControl_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If myIgnoreResize Then Exit Sub
        ' Setting Width or Height raises Resize again, so this pass stops. The minimum size is 300
        ' by 200 while the detail view is shown (hidden, the splitter leaves it no height).
        If (Me.Width < 300 Or Me.Height < 200) AndAlso (mm Is Nothing OrElse mm.Form.ShowDetailView) Then
            If Me.Width < 300 Then Me.Width = 300
            If Me.Height < 200 Then Me.Height = 200
            Exit Sub
        End If


        If mm Is Nothing Then Exit Sub

        ' When the detail view is hidden, the splitter is pushed to the container's full height
        ' and the method returns. Moving the splitter resizes the control again.
        With mm.Form
            If Not .ShowDetailView Then
                If .SplitContainer2.Height <> .SplitContainer2.SplitterDistance Then
                    .SplitContainer2.SplitterDistance = .SplitContainer2.Height
                    Exit Sub
                End If
            End If
        End With

        Me.SuspendLayout()


        Try

            pnCoverAll.Left = 0
            pnCoverAll.Top = 0
            pnCoverAll.Width = Me.Width
            pnCoverAll.Height = Me.Height

            If MyIsCovered Then
                Exit Sub
            End If

            pnRow4.Visible = Row4Visible


            If Row1Visible Then
                pnRow1.Visible = True
                cmdRow1.BackColor = pnRow1.BackColor


                ' The target combo gets 3000 twips when the file label shows string 908, otherwise
                ' 1815 twips, converted to pixels.
                If lbFile.Text = Languages.GetString(908) Then
                    cbTarget.Width = VB6.TwipsToPixelsX(3000)
                Else
                    cbTarget.Width = VB6.TwipsToPixelsX(1815)
                End If
                ' With the file row open, the title row starts 4 pixels below it. For example, a
                ' file row at Top 8 with Height 40 puts pnRow3 at 52.
                Me.pnRow3.Top = pnRow1.Top + pnRow1.Height + 4

            Else
                Me.pnRow3.Top = pnRow1.Top + 2
                pnRow1.Visible = False
                cmdRow1.BackColor = Me.BackColor

            End If
            ' The editor fills the space between the title row and the keywords row. With pnRow3
            ' at 52 and Height 30, the editor's Top is 86; with pnRow4 at Top 300, its Height is
            ' 210. When the keywords row is hidden, its height plus 12 is added, so a 40-pixel row
            ' gives 262.
            Me.Editor.Top = Me.pnRow3.Top + Me.pnRow3.Height + 4
            Me.Editor.Height = Me.pnRow4.Top - Me.Editor.Top - 4
            If Not Me.pnRow4.Visible Then
                Me.Editor.Height = Me.Editor.Height + Me.pnRow4.Height + 12
            End If
            ' Each expander button is right-aligned 15 twips in from the control's edge, computed
            ' in twips and converted back to pixels.
            cmdRow1.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - VB6.PixelsToTwipsX(cmdRow1.Width) - 15)
            If Not Row1Visible Then
                cmdRow1.Top = VB6.TwipsToPixelsY(50)
            End If
            cmdRow4.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - VB6.PixelsToTwipsX(cmdRow4.Width) - 15)
            If Me.Row4Visible Then
                Me.cmdRow4.Top = Me.pnRow4.Top
            Else
                ' With the keywords row closed, its button sits at the editor's bottom edge
                ' instead.
                Me.cmdRow4.Top = Me.Editor.Top + Me.Editor.Height - Me.cmdRow4.Height
            End If
            cmdRow3.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - VB6.PixelsToTwipsX(cmdRow3.Width) - 15)
        Catch ex As System.Exception
            ' Any layout error is shown in a message box, and the Finally still resumes layout.
            AppServices.MsgBox2(Me.mm.Form, "Subform2.Resize: " & Err.Number & " " & Err.Description, MsgBoxStyle.OkOnly, Nothing)
        Finally
            Me.ResumeLayout()
        End Try

    End Sub

    Private Function Change(ByVal lParam1 As String, ByVal lParam2 As String, ByRef StartSearch As Integer) As String


        Dim Result As String
        Dim ChangeLen As Integer

        If Len(lParam1) > Len(lParam2) Then
            Dim t As String = lParam1
            lParam1 = lParam2
            lParam2 = t

        End If

        ChangeLen = Len(lParam2) - Len(lParam1)

        Result = Mid(lParam2, StartSearch - ChangeLen, ChangeLen)


        Return Result

    End Function

    ''' <summary>
    ''' After locking, the title is written straight into the record. ChangingData keeps the
    ''' RecordFieldChanged event for the title from writing it back into the text box, and a failing
    ''' write is ignored.
    ''' </summary>
    Private Sub txtTitle_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTitle.TextChanged

        If Not TrapChanges Then Exit Sub

        If Not EnsureLocked Then
            TrapChanges = False
            txtTitle.Undo()
            TrapChanges = True
            Exit Sub
        End If


        TitleChanged = True
        ChangingData = True

        Try
            Record.Title = Me.txtTitle.Text
        Catch ex As System.Exception
        End Try
        ChangingData = False
    End Sub

    ''' <summary>
    ''' The date is written into the record only when focus leaves and the date was edited, not on
    ''' every keystroke.
    ''' </summary>
    Private Sub txtDate_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.LostFocus
        If DateChanged Then
            ChangingData = True
            Try
                Me.Record.RefDate = txtDate.Value
            Catch ex As System.Exception
            End Try
            ChangingData = False
        End If

    End Sub


    ''' <summary>
    ''' A date edit without a lock restores the loaded date from InitialValue(4), which is the
    ''' nfFieldDate slot. A successful edit restarts the record manager's unlock timer.
    ''' </summary>
    Private Sub txtDate_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDate.ValueChanged

        If Not TrapChanges Then Exit Sub

        If Not EnsureLocked Then
            TrapChanges = False
            txtDate.Value = InitialValue(4)
            TrapChanges = True
            Exit Sub
        End If

        mm.CurrentRecordManager.RestartUnlockTimer()

        DateChanged = True

    End Sub

    ''' <summary>
    ''' Rebuilds the target type list from the types the document application offers. If none are
    ''' offered, it adds the "none" name. If the document's current type string is not in the list,
    ''' the first item is selected. BeginUpdate and EndUpdate around the work avoid a repaint per
    ''' item.
    ''' </summary>
    Public Sub FillTargetType()
        Dim DocType As GlobalDeclarations.DocTypeEnum = di.DocType
        Me.cbTargetType.BeginUpdate()
        Try

            cbTargetType.Items.Clear()
            Dim targets() As Integer = Me.di.DocApplication.GetTargetTypes
            Dim targetType As GlobalDeclarations.TargetTypeEnum
            For Each i As Integer In targets
                targetType = CType(i, GlobalDeclarations.TargetTypeEnum)
                cbTargetType.Items.Add(DocOperations.GetTargetTypeName(Me.di.DocApplication, targetType))
            Next
            If cbTargetType.Items.Count = 0 Then cbTargetType.Items.Add(GlobalDeclarations.TargetTypeNameNone)
            Dim f As Boolean
            Dim l As Infragistics.Win.ValueListItem
            With cbTargetType
                For Each l In .Items
                    Dim s As String
                    s = l.DisplayText
                    If s = Me.di.TargetTypeString Then
                        f = True
                        Exit For
                    End If
                Next
                If Not f Then .Value = .Items(0).DisplayText
            End With

        Finally
            cbTargetType.EndUpdate()
        End Try

    End Sub


    ''' <summary>
    ''' The state icon is hidden for external providers; otherwise it follows IsArchived.
    ''' </summary>
    Public Sub AdaptLayoutToContents()
        ' The document commands (open, detach...) follow the document of the record shown.
        mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.AttachedDoc, di.ProviderID <> GlobalDeclarations.ProviderEnum.providerNone)

        Select Case di.ProviderID

            Case GlobalDeclarations.ProviderEnum.providerExternal

                ShowDocStateIcon = False
                If lbFile.Text <> Languages.GetString(908) Then

                End If
            Case Else
                If lbFile.Text <> Languages.GetString(735) Then

                End If
                ShowDocStateIcon = IsArchived()
        End Select


        ' The target can only be typed for Windows documents.
        cbTarget.ReadOnly = Not di.ProviderID = GlobalDeclarations.ProviderEnum.providerWindowsDoc

        ' The open command's caption switches to the offline wording when di asks for an offline
        ' button.
        If di.ShowOfflineButton Then
            With Me.ToolBars.Toolbars("DetailDocBar").Tools("ID_ItemFileOpen").InstanceProps
                .Caption = Languages.GetString("CmdOpenDocOffline2")
            End With
        Else
            With Me.ToolBars.Toolbars("DetailDocBar").Tools("ID_ItemFileOpen").InstanceProps
                .Caption = Languages.GetString(729)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns False while loading, and also when the fields are locked read-only, without asking
    ''' for a lock. Otherwise it asks the record manager for a write lock; undoName is handed
    ''' through with that request.
    ''' </summary>
    Protected Function EnsureLocked(Optional ByVal undoName As String = Nothing) As Boolean


        If bLoading Then Exit Function


        If IsLocked Then Exit Function

        Return mm.CurrentRecordManager.LockForEditWrite(Me, undoName)
    End Function


    Public Sub HandleDBException(ByVal ex As Exception)
        StructureOperations.HandleDBException(ex, mm)
    End Sub

    ''' <summary>
    ''' Raised by DB before a record is saved. Flushing pending edits here puts them into the same
    ''' update.
    ''' </summary>
    Private Sub Record_RecordBeforeUpdate(ByVal rec As manager.db.StructureRecord) Handles DB.RecordBeforeUpdate
        If rec Is Record Then SaveCurrentRecord()
    End Sub

    Public Function TryLockNode() As Boolean
        Return EnsureLocked()
    End Function

    ''' <summary>
    ''' Writes only the flagged fields, and only when the record is ExtendedOK, exists, holds a
    ''' write lock and has changes. Target, type and title go through di.SaveToDB; date and note go
    ''' straight to the record. Errors go to HandleDBException, and the Finally always clears
    ''' ChangingData and InternalRefAction.
    ''' </summary>
    Protected Sub SaveCurrentRecord()

        Try



            If Record Is Nothing Then Exit Sub
            If Not CType(Record, db.Record).ExtendedOK Then Exit Sub
            If Not Record.HasRecord() Then Exit Sub
            If Not CType(Record, db.Record).IsLockedForWrite() Then Exit Sub
            If Not Changed Then Exit Sub

            InternalRefAction = True

            ChangingData = True

            If TargetChanged Or TargetTypeChanged Or TitleChanged Then
                ' Reading TargetTypeField also stores the type as the remembered one for this
                ' document application and type.
                di.TargetType = TargetTypeField
                di.Target = cbTarget.Text
                If TitleChanged Then di.SpecialDisplayName = txtTitle.Text
                di.SaveToDB(Record)
            End If
            If DateChanged Then
                Record.RefDate = txtDate.Value
            End If

            If CommentEditorChanged Then
                Record.Note = EditorManager.GetContent
                Record.TextFormat = EditorManager.GetFormat
            End If

        Catch ex As Exception
            HandleDBException(ex)
        Finally
            ChangingData = False
            InternalRefAction = False
        End Try

    End Sub


    ''' <summary>
    ''' Field is ByRef but only read; it indexes InitialValue.
    ''' </summary>
    Public Function GetInitialValue(ByRef Field As nfSubform2FieldEnum) As Object

        GetInitialValue = InitialValue(Field)

    End Function

    Public Sub InternalSetInitialValue(ByRef Field As nfSubform2FieldEnum, ByRef Value As Object)
        InitialValue(Field) = Value
    End Sub

    ''' <summary>
    ''' Loads Record into the control. A missing or not-OK record covers the control; an OK record
    ''' is read-locked, unveiled and locked according to the user's rights before the fields are
    ''' filled. A database error leaves RecOK False, so the control is covered.
    ''' </summary>
    <AppEvents()> _
    Protected Sub LoadCurrentRecord()
        Dim RecOK, WriteLocked, Attachment As Boolean

        If Record Is Nothing Then Exit Sub

        Try

            If Not Me.Record.HasRecord Then
                RecOK = False
                ' Skips the read lock and goes straight to covering.
                GoTo 2
            End If
            Me.CurrentRecordManager.LockForEditRead()
            RecOK = CType(Record, db.Record).RecOK

            If RecOK Then
                WriteLocked = Record.ReadOnlyCombined()
                ' Records that are a file in a mail or a softlink count as attachments, and
                ' LoadCurrentRecord then locks and grays their fields.
                Attachment = Record.TargetType = GlobalDeclarations.TargetTypeEnum.targettypeFileInMail OrElse Record.TargetType = GlobalDeclarations.TargetTypeEnum.targettypeSoftlink

            End If
        Catch ex As Exception
            HandleDBException(ex)
        End Try
2:
        If Not RecOK Then Cover() : Exit Sub
        Unveil()
        ' The read-only tools stay enabled unless the record is write-locked for a user who may
        ' not edit read-only records.
        mm.Menus.EnableTools(GlobalDeclarations.EnableReasonEnum.toolEnableReasonReadOnly, Not _
           (WriteLocked And Not mm.UserAccess.EditReadOnly))

        ' Precedence: a read-only user gets locked fields without gray. Write-locked records
        ' (unless the user may edit read-only records) and attachments get locked fields, grayed
        ' only for attachments. Everyone else can edit.
        If mm.UserAccess.ReadOnly() Then
            LockFields(True, False)
        ElseIf (WriteLocked AndAlso Not mm.UserAccess.EditReadOnly) OrElse Attachment Then
            LockFields(True, Attachment)
        Else
            LockFields(False, False)
        End If
        LoadFormFields(False)
        SetRow1State()

        InternalRefAction = False
    End Sub

    ''' <summary>
    ''' Builds a new di from Record and puts every field through SetInitialValue with tracking off
    ''' and bLoading set. The Finally always runs InitControl, which makes the loaded values clean
    ''' and turns tracking back on; it also adapts the layout and clears bLoading, even after a
    ''' database error.
    ''' </summary>
    <AppEvents()> _
    Private Sub LoadFormFields(ByVal reloading As Boolean)
        Dim NeededFi As manager.db.StructureRecord

        InternalRefAction = True
        AnnotListUpdated = False

        TrapChanges = False
        bLoading = True
        Try
            di = New DocInfoManager(mm)
            ' Date and note come from NeededFi, the softlink's resolved record when there is one.
            ' Record is used when resolution returns nothing or di still reports a softlink.
            NeededFi = Me.mm.db.TreeModel.ResolveSoftlink(Record, di)
            If NeededFi Is Record Then
                di.ReadFromDb(NeededFi)
            End If
            If (NeededFi Is Nothing) OrElse (di.TargetType = GlobalDeclarations.TargetTypeEnum.targettypeSoftlink) Then
                NeededFi = Record
            End If

            ' The document fields are always read from Record itself, so a softlink shows its own
            ' target and type, together with the date and note of the record it points to.
            di = New DocInfoManager(Me.mm)
            di.ReadFromDb(Record)


            IsBlankNode = di.DocType = GlobalDeclarations.DocTypeEnum.doctypeNone

            SetInitialValue(nfSubform2FieldEnum.nfFieldFile, di.DocPath)
            SetInitialValue(nfSubform2FieldEnum.nfFieldTarget, di.Target)
            ' In parentheses the date goes by value: SetInitialValue takes it ByRef and would
            ' write it back into the record, which may hold only a read lock.
            SetInitialValue(nfSubform2FieldEnum.nfFieldDate, (NeededFi.RefDate))
            SetInitialValue(nfSubform2FieldEnum.nfFieldEditor, New FormattedText(NeededFi.Note, NeededFi.TextFormat))
            If di.TargetType = GlobalDeclarations.TargetTypeEnum.targettypeFileInMail Then
                ' For a file in a mail, the read lock the resolved record holds is released once
                ' its values have been read.
                CType(NeededFi, db.Record).ReadOnlyUnlock()
            End If
            SetInitialValue(nfSubform2FieldEnum.nfFieldTitle, Me.di.DisplayName)
            SetInitialValue(nfSubform2FieldEnum.nfFieldTargetType, Me.di.TargetType)

            ' Without a provider, the attach button shows the plain attach icon; otherwise it
            ' shows the picture for the attached document.
            If Me.di.ProviderID = GlobalDeclarations.ProviderEnum.providerNone Then

                InfragisticsHelper.SetToolIcon(ToolBars, "ID_AttachMenu", Images.IconDocumentAttach)
            Else
                Dim imageKey As String = Nothing
                ToolBars.Tools("ID_AttachMenu").SharedProps.AppearancesSmall.Appearance.Image = _
                    mm.StructureOperations.GetPictureFromDi(di, False, False, di.IsResolvedSoftlink, False, Nothing, imageKey)

            End If

            Dim btn As ToolBase = ToolBars.Tools("ID_ViewOriginal")
            ' The view-original tooltip describes the source only when there is a source provider
            ' and a non-blank source path.
            If di.SourceProviderID <> GlobalDeclarations.ProviderEnum.providerNone AndAlso Not Util.IsBlank(di.SourcePath) Then
                btn.SharedProps.ToolTipText = di.GetSourceDescription
            Else
                btn.SharedProps.ToolTipText = Nothing
            End If


        Catch ex As Exception
            HandleDBException(ex)
        Finally

            InitControl()
            If Not reloading Then TrapChanges = True
            AdaptLayoutToContents()

            bLoading = False
        End Try

    End Sub

    Public ReadOnly Property IsArchived() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Picks the state icon and tooltip: a node or note icon when there is no document, a locked
    ''' image for Windows documents under the auto folder (the prefix test ignores case), the normal
    ''' icon for other Windows documents, and the remote icon for any other provider.
    ''' </summary>
    Protected Sub SetDocState()
        If di.DocType = GlobalDeclarations.DocTypeEnum.doctypeNone Then

            If di.StructElem Then
                Me.picDocState.Image = Images.picNodeIcon.GetImage(Nothing)
            Else
                Me.picDocState.Image = Images.picNoteIcon.GetImage(Nothing)
            End If
            Me.ToolTip1.SetToolTip(Me.picDocState, Languages.GetString("DocStateNoDoc"))

        Else

            Select Case di.ProviderID

                Case GlobalDeclarations.ProviderEnum.providerWindowsDoc
                    If di.GlobalDocPath.StartsWith(mm.DocOperations.AutoFolderName, StringComparison.CurrentCultureIgnoreCase) Then
                        picDocState.Image = Images.BmpDocLocked
                        Me.ToolTip1.SetToolTip(picDocState, Languages.GetString("DocStateAutoArchiv"))
                    Else
                        Me.ToolTip1.SetToolTip(Me.picDocState, Languages.GetString("DocStateNormal"))
                        Me.picDocState.Image = Images.IconDocumentCheckout.ToBitmap
                    End If
                Case Else
                    Me.picDocState.Image = Images.IconAttachURL.ToBitmap

                    Me.ToolTip1.SetToolTip(Me.picDocState, Languages.GetString("DocStateRemote"))
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Normally stores the value as the field's initial value and shows it. While bReload is set,
    ''' an equal value is skipped and a different one clears bReloadSuccess and is shown, but the
    ''' stored initial value is left unchanged.
    ''' </summary>
    <AppEvents()> _
    Public Sub SetInitialValue(ByRef Field As nfSubform2FieldEnum, ByVal Value As Object)

        If bReload Then
            If Value <> InitialValue(Field) Then
                bReloadSuccess = False
            Else
                Exit Sub
            End If
        Else
            InitialValue(Field) = Value
        End If

        Me(Field) = Value
    End Sub

    <AppEvents()> _
    Protected Sub SetRecord(ByVal newRecord As manager.db.StructureRecord)
        Record = newRecord

        If Record Is Nothing Then
            If Not IsCovered Then Cover()
            Exit Sub
        End If

        LoadCurrentRecord()
    End Sub

    ''' <summary>
    ''' Selecting a child row clears the record and so covers the control.
    ''' </summary>
    <AppEvents()> _
    Private Sub CurrentRecordManager_CurrentRowChanged(ByVal rec As manager.db.StructureRecord, ByVal itemGuid As GuidString, ByVal isChildRow As Boolean) Handles CurrentRecordManager.CurrentRowChanged
        If isChildRow Then
            SetRecord(Nothing)
        Else
            SetRecord(rec)
        End If
    End Sub

    Private Sub CurrentRecordManager_PleaseRefreshData() Handles CurrentRecordManager.PleaseRefreshData
        LoadCurrentRecord()
    End Sub

    ''' <summary>
    ''' A type change marks TargetChanged, which SaveCurrentRecord treats like a type change.
    ''' InternalRefAction stops here while loading or saving.
    ''' </summary>
    Private Sub cbTargetType_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTargetType.ValueChanged
        If Not TrapChanges Then Exit Sub

        If Not EnsureLocked() Then
            TrapChanges = False
            cbTargetType.Undo()
            TrapChanges = True
            Exit Sub
        End If

        TargetChanged = True

        If InternalRefAction Then Exit Sub

        Dim targetType As GlobalDeclarations.TargetTypeEnum = TargetTypeField
        If targetType = GlobalDeclarations.TargetTypeEnum.targettypeTarget Then
            GoToTarget(di.DocType, txtFile.Text, targetType, cbTarget.Text)
            FillTargetList()
        End If
    End Sub

    ''' <summary>
    ''' Before the target list drops down, a read-only target gets an empty list, and an attachment
    ''' has its list refilled.
    ''' </summary>
    Private Sub cbTarget_BeforeEditorButtonDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles cbTarget.BeforeEditorButtonDropDown
        Dim DocType As GlobalDeclarations.DocTypeEnum = di.DocType

        If cbTarget.ReadOnly Then
            cbTarget.Items.Clear()
            Exit Sub
        End If

        If DocType = GlobalDeclarations.DocTypeEnum.doctypeAttachment Then
            FillTargetList()
        End If
    End Sub

    Private Sub cbTarget_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTarget.LostFocus
        If TargetChanged2 Then
            GoToTarget(di.DocType, txtFile.Text, TargetTypeField, cbTarget.Text)
            FillTargetList()
            TargetChanged2 = False
        End If
    End Sub

    Private Sub txtFile_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If FileChanged2 Then
            FileChanged2 = False
            FillTargetList()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the typed target text across clearing the list, and picks the first item only when the
    ''' text is blank and the list has items.
    ''' </summary>
    Public Sub FillTargetList()
        Dim currentText As String = cbTarget.Text

        cbTarget.Items.Clear()

        If di.DocType = GlobalDeclarations.DocTypeEnum.doctypeAttachment And Not Trim(txtFile.Text) = "" Then
            Dim targetType As GlobalDeclarations.TargetTypeEnum = TargetTypeField
        End If

        cbTarget.Text = currentText
        If Trim(cbTarget.Text) = "" And cbTarget.Items.All.Length > 0 Then
            cbTarget.Value = cbTarget.Items(0).DisplayText
        End If
    End Sub

    ''' <summary>
    ''' Marks both target flags: TargetChanged for saving and TargetChanged2 for the LostFocus
    ''' refresh.
    ''' </summary>
    Private Sub cbTarget_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTarget.ValueChanged
        If Not TrapChanges Then Exit Sub

        If Not EnsureLocked() Then
            TrapChanges = False
            cbTarget.Undo()
            TrapChanges = True
            Exit Sub
        End If

        TargetChanged = True
        TargetChanged2 = True
    End Sub

    ''' <summary>
    ''' Refuses while locked and asks before replacing an existing document. Pending edits are saved
    ''' with Record.Update before the write lock is taken under the attach command's name. After the
    ''' dialog, the record is updated and reloaded even if the dialog was cancelled.
    ''' </summary>
    Public Sub DoAttachDoc(Optional ByRef Provider As GlobalDeclarations.ProviderEnum = GlobalDeclarations.ProviderEnum.providerDefault)
        If IsLocked Then Exit Sub

        If di.DocType <> GlobalDeclarations.DocTypeEnum.doctypeNone Then
            If AppServices.MsgBox2(mm.Form, Languages.GetString("DlgReplaceAttachmentWarning"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Nothing) <> MsgBoxResult.Yes Then Exit Sub
        End If

        Record.Update(False, False)

        If Not EnsureLocked(Languages.GetString("CmdAttachDoc")) Then
            Exit Sub
        End If

        If Provider = GlobalDeclarations.ProviderEnum.providerNone Then
            di = New DocInfoManager(mm)
            di.DocType = GlobalDeclarations.DocTypeEnum.doctypeNone
            di.ProviderID = GlobalDeclarations.ProviderEnum.providerNone
        Else
            If mm.DocOperations.DoAttachDialog(di, Provider) Then
                di.SaveToDB(Record)
            End If
            Record.Update(False, False)
            LoadCurrentRecord()
        End If
    End Sub

    ''' <summary>
    ''' The base control and both managers see every event before this control does.
    ''' </summary>
    <AppEvents()> _
    Public Overrides Sub HandleEvent(ByVal ev As NfEvent)
        MyBase.HandleEvent(ev)
        Manager.HandleEvent(ev)
        EditorManager.HandleEvent(ev)

        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                Editor.AccessibleName = "Editor"
                Editor.AccessibleRole = System.Windows.Forms.AccessibleRole.Text

                Dim mainToolBars As UltraToolbarsManager = mm.Form.ToolBars
                Dim ownToolBars As UltraToolbarsManager = ToolBars
                ' Each control gets its own copies of the two detail bars from the main form's
                ' toolbars.
                MyDocBar = InfragisticsHelper.CloneToolBar(mainToolBars, ownToolBars, "DetailDocBar")
                MyNoDocBar = InfragisticsHelper.CloneToolBar(mainToolBars, ownToolBars, "DetailNoDocBar")

                Me.SuspendLayout()
                Try
                    ' The field is set directly because the IsBlankNode setter does nothing before
                    ' Initialized.
                    myIsBlankNode = True
                    MyNoDocBar.Visible = True
                    MyDocBar.Visible = False
                Finally
                    Me.ResumeLayout()
                End Try

                ' The row choices are restored from the options here and written back in
                ' FinishApp.
                Row1Persistent = GlobalDeclarations.Options.ReferenceShowFileName
                Row4Visible = GlobalDeclarations.Options.ReferenceShowKeywords
                Row1Visible = False
                SetExpandButtonState(Row1Visible, cmdRow1)
                SetExpandButtonState(Row4Visible, cmdRow4)

                Initialized = True

                DB = mm.db
                Me.CurrentRecordManager = mm.CurrentRecordManager

                picDocState.Image = Images.BmpDocLocked
                Me.ToolTip1.SetToolTip(picDocState, Languages.GetString("DocStateAutoArchiv"))

                ' Captured before any LockFields call, while the title still has its normal
                ' background.
                NormalBgColor = txtTitle.Appearance.BackColor
                LockedBgColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                pnCoverAll.BringToFront()
                pnCoverAll.Visible = True
                pnCoverAll.Visible = False

            Case NfEvent.EventTypeEnum.FinishDB
                Record = Nothing

            Case NfEvent.EventTypeEnum.FinishApp
                DB = Nothing
                ' The current row choices are saved to the options on exit.
                If Row4Visible Then
                    GlobalDeclarations.Options.ReferenceShowKeywords = True
                Else
                    GlobalDeclarations.Options.ReferenceShowKeywords = False
                End If
                If Row1Persistent Then
                    GlobalDeclarations.Options.ReferenceShowFileName = True
                Else
                    GlobalDeclarations.Options.ReferenceShowFileName = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors date and title changes made elsewhere into the fields. The record is matched by
    ''' object or by GUID, and the values go through the default property, so they are not marked
    ''' dirty. Writes made by this control are skipped through ChangingData.
    ''' </summary>
    Private Sub DB_RecordFieldChanged(ByVal rec As manager.db.StructureRecord, ByVal field As String) _
        Handles DB.RecordFieldChanged

        If ChangingData Then Exit Sub

        If rec Is Record OrElse (Record IsNot Nothing AndAlso Record.HasRecord AndAlso rec.GUID.Equals(Record.GUID)) Then


            Try

                ' Under Option Compare Text, the field names match regardless of case.
                Select Case field

                    Case "RefDate"
                        Me(nfSubform2FieldEnum.nfFieldDate) = rec.RefDate
                    Case "Title"
                        Me(nfSubform2FieldEnum.nfFieldTitle) = rec.Title
                End Select
            Catch ex As Exception

            End Try

        End If

    End Sub


    ''' <summary>
    ''' Reloads when another record object with the same GUID was updated. Updates of the very
    ''' object shown are skipped, because this control's own edits already reach that object
    ''' directly.
    ''' </summary>
    Private Sub DB_RecordUpdated(ByVal rec As manager.db.StructureRecord) Handles DB.RecordUpdated

        If ChangingData Then Exit Sub

        If Record Is Nothing Then Exit Sub

        If rec Is Record Then Exit Sub

        If Not Record.HasRecord Then Exit Sub

        If Record.GUID Is Nothing Then Exit Sub
        If Not rec.GUID.Equals(Record.GUID) Then Exit Sub

        LoadCurrentRecord()

    End Sub


    ''' <summary>
    ''' Setting cancel to True rejects the editor change when no write lock can be had. A successful
    ''' change restarts the unlock timer and marks the note dirty.
    ''' </summary>
    Private Sub Editor_TextChanged(ByRef cancel As Boolean) Handles Editor.TextChanged


        If cancel = True Then
            Exit Sub
        End If

        If Not Me.EnsureLocked Then
            cancel = True
            Exit Sub
        End If

        mm.CurrentRecordManager.RestartUnlockTimer()


        CommentEditorChanged = True


    End Sub

    ''' <summary>
    ''' A resync of the shown record reloads only the fields, without new locking or cover
    ''' decisions.
    ''' </summary>
    Private Sub DB_RecordResynced(ByVal rec As manager.db.StructureRecord) Handles DB.RecordResynced

        If rec IsNot Record Then Exit Sub

        LoadFormFields(True)

    End Sub

    Private Sub DB_RecordNotLockable(ByVal rec As manager.db.StructureRecord, ByVal lockEx As System.Exception) Handles DB.RecordNotLockable

        If rec IsNot Record Then Exit Sub

    End Sub

    ''' <summary>
    ''' Shows the change log of the current record in a modal dialog.
    ''' </summary>
    Public Sub DoShowLog()
        Dim fLog As LogForm

        fLog = New LogForm

        With fLog
            .SetInfo(mm, Record)
            .ReadLog()
        End With

        AppServices.ShowModalDialog(mm.Form, fLog)

        fLog = Nothing

        GC.Collect()


    End Sub


    ''' <summary>
    ''' Refuses while locked and asks for confirmation. Pending edits are saved, a write lock is
    ''' taken under the detach command's name, and every document field of di is cleared. The result
    ''' is saved, the record updated and then reloaded, which shows the no-document state.
    ''' </summary>
    Public Sub DoDetach()
        If IsLocked Then Exit Sub

        If AppServices.MsgBox2(mm.Form, Languages.GetString("PromptDetachDoc"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Languages.GetString("CmdDetachDoc")) <> MsgBoxResult.Yes Then Exit Sub
        Record.Update(False, False)

        If Not EnsureLocked(Languages.GetString("CmdDetachDoc")) Then
            Exit Sub
        End If


        di.ProviderID = GlobalDeclarations.ProviderEnum.providerNone
        di.DocType = GlobalDeclarations.DocTypeEnum.doctypeNone
        di.DocPath = ""
        di.Target = ""
        di.TargetType = GlobalDeclarations.TargetTypeEnum.targettypeNone

        di.SaveToDB(Record)

        Record.Update(False, False)

        LoadCurrentRecord()


    End Sub

    ''' <summary>
    ''' Every tool click is forwarded by key to the main menus, so the cloned bars run the same
    ''' commands as the main form's.
    ''' </summary>
    Private Sub ToolBars_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles ToolBars.ToolClick
        mm.Menus.DoCommand(e.Tool.Key, True)
    End Sub

    ''' <summary>
    ''' An empty string counts as a valid (empty) date. Otherwise a failed TryParse leaves d at
    ''' Date.MinValue, which is rejected with the localized message; for example "31.02." fails and
    ''' "3.2.2019" passes under a German culture.
    ''' </summary>
    Private Function ValidDate(ByVal s As String, ByRef errorMessage As String) As Boolean
        If s = "" Then errorMessage = "" : Return True
        Dim d As Date
        Date.TryParse(s, d)
        If d = Date.MinValue Then errorMessage = Languages.GetString("ErrInvalidDate") : Return False
        errorMessage = ""
        Return True
    End Function


    ''' <summary>
    ''' The text is trimmed first, so a date of only blanks counts as empty. An invalid date cancels
    ''' validation, keeps focus in the box, selects its text and shows the error; txtDate_Validated
    ''' clears it again.
    ''' </summary>
    Private Sub txtDate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDate.Validating
        Dim errorMessage As String = Nothing

        Me.txtDate.Text = Trim(Me.txtDate.Text)
        If Not ValidDate(Me.txtDate.Text, errorMessage) Then
            e.Cancel = True
            Me.txtDate.Select(0, Me.txtDate.Text.Length)
            ErrorProvider1.SetError(Me.txtDate, errorMessage)
        End If
    End Sub


    Private Sub txtDate_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.Validated
        ErrorProvider1.SetError(Me.txtDate, "")
    End Sub

    ''' <summary>
    ''' Showing or hiding the state icon moves the title row's visible controls by 18 pixels and
    ''' narrows or widens the title by the same amount. For example, a 200-pixel title becomes 218
    ''' when the icon is hidden.
    ''' </summary>
    Protected Property ShowDocStateIcon() As Boolean
        Get
            Return picDocState.Visible
        End Get
        Set(ByVal Value As Boolean)

            If Value = picDocState.Visible Then Exit Property


            pnRow3.SuspendLayout()

            ' Because only visible controls are shifted, the icon is hidden before the shift and
            ' shown after it, so the icon itself never moves.
            If picDocState.Visible Then
                picDocState.Visible = False

                ShiftAllControls(pnRow3.Controls, -18)

                Me.txtTitle.Width = Me.txtTitle.Width + 18
            Else
                Me.txtTitle.Width = Me.txtTitle.Width - 18

                ShiftAllControls(pnRow3.Controls, 18)

                picDocState.Visible = True
            End If


            pnRow3.ResumeLayout()
        End Set
    End Property

    ''' <summary>
    ''' Moves each visible control horizontally by valuePx; hidden controls keep their position.
    ''' </summary>
    Protected Sub ShiftAllControls(ByVal controls As ICollection, ByVal valuePx As Integer)
        Dim ctrl As Control

        For Each ctrl In controls

            If ctrl.Visible Then
                ctrl.Left = ctrl.Left + valuePx
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prints the note editor's content.
    ''' </summary>
    Public Sub DoPrint()
        With Me
            .Editor.Print()
        End With
    End Sub

End Class
End Namespace
