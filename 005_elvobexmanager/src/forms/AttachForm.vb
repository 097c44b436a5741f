Option Compare Text

Imports System.IO
Imports elvobex.manager.controls
Imports elvobex.manager.languages.Languages

Namespace forms
''' <summary>
''' Win32 Dialogfenster zum Erstellen von Anbindungen für Anlagen.
''' </summary>
''' <remarks></remarks>
Friend Partial Class AttachForm
    Implements controls.StructureControl.ICheckTreeListener

    ''' <summary>
    ''' Zeigt an, ob das Formular geschlossen werden darf (True) oder
    ''' die Closing-Anforderung abgefangen und in Close->Hide umgewandelt
    ''' werden soll.
    ''' </summary>
    ''' <remarks></remarks>
    Public CanClose As Boolean

#Region "Initialisierung und grundlegende Ereignisse"

    ''' <summary>
    ''' Das Hauptmanagerobjekt.
    ''' </summary>
    ''' <remarks></remarks>
    Protected mm As MainManager

    ''' <summary>
    ''' Zeigt an, ob Checked-Ereignisse unterdrückt werden sollen. Dieser Wert wird auf
    ''' True gesetzt, solange Checked-Ereignisse beim Erzeugen der ursprünglichen Auswahl
    ''' unterdrückt werden sollen.
    ''' </summary>
    ''' <remarks></remarks>
    Protected suppressCheckEvents As Boolean

    ''' <summary>
    ''' Diese DocInfo wird gelöscht, wenn ein Dialog geschlossen wird.
    ''' </summary>
    ''' <remarks></remarks>
    Protected deleteFileOnClose As DocInfoManager

    ''' <summary>
    ''' Die DocInfo, die im Dokument oder für einen Refresh bearbeitet wurde. Hier liegen
    ''' die Änderungen, die beim Drücken des Anbindungen-Buttons in die DB eingetragen werden.
    ''' </summary>
    ''' <remarks></remarks>
    Protected originalDi As DocInfoManagerBase

    ''' <summary>
    ''' Gibt an, ob eine Datei verschoben werden muss.
    ''' </summary>
    ''' <remarks></remarks>
    Protected isMove As Boolean

    ''' <summary>
    ''' Gibt an, ob die Fensterinhalte schon geladen wurden.
    ''' </summary>
    ''' <remarks></remarks>
    Protected WindowContentsLoaded As Boolean

    ''' <summary>
    ''' Erstellt eine neue AttachForm. Es wird ein StructureControl erzeugt, das im
    ''' Dialogmodus angezeigt wird.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' In dialog mode the form receives check changes through ICheckTreeListener.
        Me.StructureControl.IsDialog = True
        StructureControl.SetCheckTreeListener(Me)
    End Sub

    Protected Overrides Sub InitLayout()
        MyBase.InitLayout()
    End Sub

    ''' <summary>
    ''' Initialisiert die Laufzeitkomponenten des Formulars.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitForm()
        ' InitForm restores the saved selection only once per form instance.
        If WindowContentsLoaded Then Return

        Dim mys = My.Settings

        AttachControl.TitleBox.Value = mys.AttachBoxTitle
        Dim cnids As NodeIdList = NodeIdList.FromString(mys.AttachBoxNodes)
        For Each i As Integer In cnids
            ' Each restored check would otherwise rebuild the link list. The flag is reset in
            ' Finally so that a failing node does not leave events suppressed.
            suppressCheckEvents = True
            Try
                StructureControl.DoCheckNode(i)
            Finally
                suppressCheckEvents = False
            End Try
        Next

        Application.DoEvents()
        WindowContentsLoaded = True
    End Sub

    ''' <summary>
    ''' Fängt onclosing-Events ab. Wird CanClose auf False gesetzt, dann wird die
    ''' Closing-Anfrage in Hide umgewandelt.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' When CanClose is False, the form is hidden instead of closed and the instance stays
        ' reusable. Hiding it raises VisibleChanged, which deletes the temporary document.
        If Me.CanClose Then
            MyBase.OnClosing(e)
        Else
            e.Cancel = True
            Hide()
        End If
    End Sub

    ''' <summary>
    ''' Alle Knoten löschen und Baum neu aufbauen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshTree()
        ' The checked-node list is cleaned before the tree is rebuilt from scratch.
        StructureControl.PerformCheckedNodeListCleanup()
        StructureControl.DoRefresh(Nothing, 0, False, "", True, 0)
    End Sub

    Private Sub AttachForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = Images.IconAttachWindow
        Me.DoubleBuffered = True
    End Sub

#End Region

#Region "Management von Dokumentinhalten"

    ''' <summary>
    ''' Löscht das Dokument, wenn die Datei temporär ist.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub DeleteFile()
        If deleteFileOnClose IsNot Nothing Then mm.DocOperations.RemoveTempDoc(deleteFileOnClose)
        deleteFileOnClose = Nothing
    End Sub

    ''' <summary>
    ''' Setzt die Zieldatei, die angebunden werden soll.
    ''' </summary>
    ''' <param name="di">Datan der Datei.</param>
    ''' <param name="deleteOnClose">Zeigt an, ob die Datei beim Schliessen gelöscht werden soll
    ''' (True).</param>
    ''' <remarks></remarks>
    <elvobex.lib.AppEventsAttribute()> _
    Public Sub SetTarget(ByVal di As DocInfoManager, ByVal deleteOnClose As Boolean, _
                         ByVal transportMove As Boolean)
        ' Any temporary document from the previous target is removed before a new target replaces
        ' it.
        DeleteFile()
        isMove = transportMove

        ' When deleteOnClose is False, deleteFileOnClose stays Nothing because DeleteFile has just
        ' cleared it.
        If deleteOnClose Then deleteFileOnClose = di
        AttachControl.SetInfo(di)

        ' If the editor is not yet initialized, the comment is loaded later in AttachForm_Shown
        ' from originalDi.
        If Editor.IsInitialized Then ShowComment(di)

        originalDi = di
    End Sub

    ''' <summary>Shows the document's comment in the editor, in its stored text format.</summary>
    Private Sub ShowComment(ByVal di As DocInfoManagerBase)
        If di.AddTextFormat = TextFormatEnum.TextHTML Then
            Editor.SetHtml(di.AddComment, False)
        ElseIf di.AddTextFormat = TextFormatEnum.TextHTMLWithWebPages Then
            Editor.SetHtml(di.AddComment, True)
        Else
            Editor.SetPlainText(di.AddComment)
        End If
    End Sub

    Private Sub AttachForm_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin

    End Sub

    ''' <summary>
    ''' Aktiviert das Fenster und initialisiert den Editor, falls nötig.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    <elvobex.lib.AppEventsAttribute()> _
    Private Sub AttachForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Activate()

        If Not Editor.IsInitialized Then
            ' The editor is started with the same StartApp and StartDB sequence as the form.
            ' DoEvents lets pending messages from the first step be processed before the second.
            Editor.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.StartApp, mm, Nothing, Nothing))
            Application.DoEvents()
            Editor.HandleEvent(New NfEvent(NfEvent.EventTypeEnum.StartDB, mm, Nothing, Nothing))

            If originalDi IsNot Nothing Then ShowComment(originalDi)
        End If

    End Sub

#End Region

#Region "Laden von Strings"

    ''' <summary>
    ''' Lädt alle Strings aus the Language-Klasse.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadStrings()
        LinkInfoLabel.Text = GetString("AttachBoxInfo")
        Me.Text = GetString("AttachBoxTitle")
        lbEditor.Text = GetString("AttachBoxNotes")
        LinkButton.Text = GetString("AttachBoxButton")
        CancelButton.Text = GetString(120)
        ClearButton.Text = GetString("AttachBoxClearButton")
    End Sub

#End Region

#Region "Management von Anzeigefeldern, Hinzufügen und Löschen von Knoten"

    ''' <summary>
    ''' Behandelt Ereignisse.
    ''' </summary>
    ''' <param name="ev"></param>
    ''' <remarks></remarks>
    <elvobex.lib.AppEventsAttribute()> _
    Public Sub HandleEvent(ByVal ev As NfEvent)
        ' Other methods use mm, so at least one event must arrive before them.
        mm = ev.MainManager

        ' Event-Weiterleitung an die Steuerelemente
        Editor.HandleEvent(ev)
        StructureControl.HandleEvent(ev)
        AttachControl.HandleEvent(ev)

        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                LoadStrings()
                LoadWindowSettings()
            Case NfEvent.EventTypeEnum.StartDB
                RefreshNodeList()
                LinkInfoLabel.Visible = False
            Case NfEvent.EventTypeEnum.FinishDB
                PersistWindowSettings()
                mm.DoHideAttachBox()
            Case NfEvent.EventTypeEnum.FinishApp
                Me.Dispose()
            Case Else
                ' Do nothing
        End Select
    End Sub

    Public Sub RefreshNodeList()
        SetLinkButtonState()

        Dim count As Integer
        Dim sw As New StringWriter
        sw.WriteLine("<html><head>")
        sw.WriteLine("<style type='text/css'>")
        sw.WriteLine("* { font-family:Arial; font-size:8pt; margin:0px; }")
        sw.WriteLine("</style></head><body bgcolor='#ffffff'>")


        ' Each entry maps a checked node ID (Key) to its path as a list of NodeInfo (Value). Both
        ' are resolved late-bound because dls is an Object.
        For Each dls As Object In StructureControl.CheckedNodeIDs
            count += 1
            Dim depth As Integer = 0
            sw.WriteLine("<p>")
            Dim lniList As List(Of elvobex.manager.controls.StructureControl.NodeInfo) = dls.Value
            For i As Integer = 0 To lniList.Count - 1
                Dim ni As elvobex.manager.controls.StructureControl.NodeInfo = lniList(i)
                ' Titles are escaped so that they cannot break the markup or the href. Node IDs
                ' are integers and go in unescaped.
                sw.Write("<a href = 'nodeid:" & ni.NodeID & "'>" & HtmlText(ni.Title) & "</a>")
                If i <> lniList.Count - 1 Then
                    If i = lniList.Count - 2 Then
                        ' The NodeID of the second-last path element, which is the parent of the
                        ' checked point, goes into the delete link. For the path 3/7/42 it is 7. A
                        ' one-element path leaves 0, and the delete handler then selects nothing.
                        depth = ni.NodeID
                    End If
                    sw.Write("/")
                End If
            Next
            sw.Write(" <a href = 'delete:" & dls.Key & ";" & depth & "'>" _
                     & "(X)</a>")
            sw.WriteLine("</p>")
        Next

        sw.WriteLine("</body></html>")

        ' The info label is shown only when at least one path is listed.
        If count = 0 Then
            LinkInfoLabel.Visible = False
        Else
            LinkInfoLabel.Visible = True
        End If

        LinkBox.DocumentText = sw.ToString

    End Sub

    Private Shared Function HtmlText(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        ' The ampersand must be replaced first. Otherwise the entities produced by the later
        ' replacements would be escaped a second time.
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;") _
                   .Replace("""", "&quot;").Replace("'", "&#39;")
    End Function

    Protected Sub CheckedNodeChanged()
        If suppressCheckEvents Then Return
        RefreshNodeList()
    End Sub

    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        StructureControl.ClearAllChecks()
    End Sub

    Private Sub ICheckTreeListener_CheckedNodeChanged() Implements controls.StructureControl.ICheckTreeListener.CheckedNodeChanged
        Me.CheckedNodeChanged()
    End Sub

    Private Sub LinkBox_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) _
        Handles LinkBox.Navigating
        ' Only the nodeid and delete schemes are handled here. Every other URL loads normally,
        ' including the document that LinkBox.DocumentText loads.
        If e.Url.Scheme = "nodeid" Or e.Url.Scheme = "delete" Then
            e.Cancel = True
        Else
            Return
        End If

        If e.Url.Scheme = "nodeid" Then
            Dim selectedNode As Integer = 0
            Try
                ' For "nodeid:42" the AbsolutePath is "42". A value that does not convert leaves
                ' 0, so no node is selected.
                selectedNode = e.Url.AbsolutePath
            Catch
            End Try

            If selectedNode <> 0 Then
                Try
                    StructureControl.SelectNode(selectedNode, False, True, Nothing)
                Catch ex As Exception
                End Try
            End If
        ElseIf e.Url.Scheme = "delete" Then
            ' The path has the form "checkedKey;parentId". For example, "delete:42;7" unchecks 42
            ' and then selects 7.
            Dim checkedNode As Integer = e.Url.AbsolutePath.Split(";"c)(0)
            Dim selectedNode As Integer = e.Url.AbsolutePath.Split(";"c)(1)

            StructureControl.DoUncheckNode(checkedNode)
            If selectedNode <> 0 Then StructureControl.SelectNode(selectedNode, False, True, Nothing)
        End If
    End Sub

#End Region

#Region "Fensterkoordinaten speichern und wiederherstellen"

    ''' <summary>
    ''' Speicherte die Koordinaten des Fensters.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub PersistWindowSettings()
        Dim mys = My.Settings
        ' When the window is maximized or minimized, RestoreBounds is stored so that the next
        ' restore yields the normal-size window.
        mys.AttachBoxWindowState = Me.WindowState
        If Me.WindowState = FormWindowState.Normal Then
            mys.AttachBoxLocation = Me.Location
            mys.AttachBoxSize = Me.Size
        Else
            mys.AttachBoxLocation = Me.RestoreBounds.Location
            mys.AttachBoxSize = Me.RestoreBounds.Size
        End If
        mys.AttachBoxSplitter1 = SplitContainer1.SplitterDistance
        mys.AttachBoxSplitter2 = SplitContainer2.SplitterDistance

        ' The checked nodes and the title are saved only after InitForm has restored them. Saving
        ' earlier would overwrite the stored selection with an empty one.
        If WindowContentsLoaded Then
            mys.AttachBoxNodes = New NodeIdList(StructureControl.CheckedNodeIDs.Keys).ToString
            mys.AttachBoxTitle = AttachControl.TitleBox.Value
        End If
    End Sub

    ''' <summary>
    ''' Lädt die Fensterkoordinaten aus den Anwendungseinstellungen.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LoadWindowSettings()
        Dim mys = My.Settings
        ' The bounds are set before the window state so that the saved normal bounds become the
        ' restore bounds. StartPosition is Manual, so the location is applied.
        Me.SetBounds(mys.AttachBoxLocation.X, mys.AttachBoxLocation.Y, mys.AttachBoxSize.Width, mys.AttachBoxSize.Height)
        Me.WindowState = mys.AttachBoxWindowState
        SplitContainer1.SplitterDistance = mys.AttachBoxSplitter1
        SplitContainer2.SplitterDistance = mys.AttachBoxSplitter2
    End Sub

#End Region

#Region "Anbindungen verwalten"

    ''' <summary>
    ''' Erzeugt die Anbindungen. Macht den Dialog unsichtbar.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DoCreateReferences()
        If Not mm.db.EnableTreeOps Then Return
        mm.DoPersistData()

        ' Holding Shift while linking leaves the file in place. isMove stays False until the next
        ' SetTarget.
        If isMove And ((Control.ModifierKeys And Keys.Shift) <> 0) Then
            isMove = False
        End If

        Try
            ' Disabling the button blocks a second click while the operation runs.
            LinkButton.Enabled = False

            ' 1. Daten vorbereiten - die eigenen Änderungen übernehmen
            Dim di As DocInfoManager = AttachControl.GetInfo
            Dim dil As New DocInfoList
            dil.Add(di)
            mm.DocOperations.RefreshConnectedFiles(dil, isMove)

            ' 2. Strukturoperation vorbereiten
            Dim op As StructureOperation
            With StructureControl
                ' This Return still runs the Finally block, so the button state is recomputed.
                ' RefreshConnectedFiles has already run at this point.
                If .CheckedNodeIDs.Count = 0 Then Return
                op = mm.StructureOperations.CreateOp(OperationTypeEnum.CreateDocRefs)
                ' Each checked node becomes a parent under which a reference is created.
                op.TargetParentIDs = New List(Of Integer)(.CheckedNodeIDs.Keys)
                op.OpType = OperationTypeEnum.CreateDocRefs
                op.OpWaitName = CType(GetString2("CmdRefGeneric", False, False), String)
                op.TransportMove = isMove

                ' The notes are taken from the editor at link time, not from the target set by
                ' SetTarget.
                di.AddComment = Editor.GetContent
                di.AddTextFormat = gui.EditorManager.GetTextFormat(Editor)
                op.OpNewNodeDelegate = di

                ' 3. Operation durchführen
                Dim rv As Boolean = op.PerformOperation
                ' The dialog hides only when the operation succeeds. Otherwise it stays open with
                ' the current selection.
                If rv Then
                    Me.Hide()
                    mm.Form.ListTabControl.SiblingListControl.Requery(True)
                End If
            End With
        Finally
            ' Runs on success, early return and exception alike. It re-enables the button only
            ' when tree operations are allowed and at least one node is checked.
            SetLinkButtonState()
        End Try
    End Sub

    Protected Sub SetLinkButtonState()
        LinkButton.Enabled _
            = mm.db.EnableTreeOps AndAlso StructureControl.CheckedNodeIDs.Count > 0
    End Sub

    Private Sub LinkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkButton.Click
        DoCreateReferences()
    End Sub

    Private Sub AttachForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Every hide, whether from Cancel, closing or a successful link, removes the temporary
        ' document if one was registered.
        If Not Me.Visible Then
            DeleteFile()
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub
#End Region

End Class
End Namespace
