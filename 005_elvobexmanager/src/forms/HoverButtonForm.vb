Option Compare Text

Imports elvobex.manager.controls

Namespace forms

    Partial Friend Class HoverButtonForm
        Inherits System.Windows.Forms.Form

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.

        End Sub

        ' All the variables:
        Protected MyBarVisible As Boolean
        Protected mm As MainManager    'Wird in HandleEvent gesetzt
        Protected WithEvents AttachUiManager As elvobex.manager.AttachUiManager    'Wird in HandleEvent(StartApp) gesetzt
        Protected Const StdTargetNone As String = "<NONE>" 'for the TargetBox
        Protected Const StdTargetCreate As String = "<CREATE>" 'for the TargetBox
        Protected IgnoreEvents As Boolean          'temporarily ignore events

        Protected MyMouseDown As Boolean
        Protected MouseX As Integer
        Protected MouseY As Integer

#Region " HandleEvent-Calls "

        ' Wird die am Anfang des Programms aufgerufen, um sich als Event-Sink zu registrieren
        Public Sub HandleEvent(ByVal ev As NfEvent)
            Select Case ev.Type
                Case NfEvent.EventTypeEnum.StartApp
                    mm = ev.MainManager

                    ' This takes the 16x16 image from the icon resource for the tray before the
                    ' icon is shown.
                    NotifyIcon.Icon = New Icon(NotifyIcon.Icon, 16, 16)
                    NotifyIcon.Visible = True

                    ' PinButton and UnPinButton share the spot at (8, 8). Hiding PinButton leaves
                    ' UnPinButton showing.
                    PinButton.Hide()

                    ' The WithEvents handlers only start receiving events from this assignment on.
                    ' mm and AttachUiManager are Nothing before StartApp, so no handler or button
                    ' here may run earlier.
                    AttachUiManager = mm.DocOperations.DocListManager.AttachUiManager

                Case NfEvent.EventTypeEnum.StartDB
                    'nix

                Case NfEvent.EventTypeEnum.FinishDB
                    'nix
            End Select
        End Sub 'HandleEvent

#End Region

#Region " Recent docs combo box & stuff "

        ' Update the list of recent docs.
        ' AttachUiManager: The AttachWin which raised this event.
        Private Sub DocOps_UpdateRecentDocs() Handles AttachUiManager.UpdateRecentDocs
            With RecentDocsCombo
                .Items.Clear()
                For Each AttachDoc As DocInfoManager In AttachUiManager.DocHistory
                    Dim eintrag As Infragistics.Win.ValueListItem = elvobex.manager.AttachUiManager.DItoVLI(AttachDoc)
                    .Items.Add(eintrag)
                Next

                UpdateRecentDocSelection()
            End With

            InitTargetTypes()
        End Sub


        ' Set the correct selection in .Value
        Private Sub UpdateRecentDocSelection() Handles AttachUiManager.UpdateRecentDocSelection
            With RecentDocsCombo
                If CType(.Items, Infragistics.Shared.DisposableObjectCollectionBase).Count > 0 Then
                    .Value = AttachUiManager.CurrentDoc
                Else
                    ' With no recent docs there is nothing to select, so the combo is cleared.
                    .Value = ""
                End If
            End With

            InitTargetTypes()
        End Sub

        ' Recent documents list: The user selected something else.
        ' AttachUiManager: The AttachWin which was changed by the user.
        Private Sub HistorySelChangeNotify()
            ' Free text typed into the combo is not a DocInfoManager, so it leaves CurrentDoc
            ' unchanged.
            If TypeOf RecentDocsCombo.Value Is DocInfoManager Then
                AttachUiManager.CurrentDoc = CType(RecentDocsCombo.Value, DocInfoManager)
            End If
        End Sub

        Private Sub RecentDocsCombo_AfterCloseUp(ByVal sender As Object, ByVal e As EventArgs) Handles RecentDocsCombo.AfterCloseUp
            HistorySelChangeNotify()
        End Sub

        Private Sub RecentDocsCombo_AfterExitEditMode(ByVal sender As Object, ByVal e As EventArgs) Handles RecentDocsCombo.AfterExitEditMode
            HistorySelChangeNotify()
        End Sub

#End Region

#Region " Reference-Kram "

        ' Create Reference
        Private Sub CreateRefButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateRefButton.Click
            mm.DocOperations.AttachDoc(AttachUiManager.CurrentDoc, False)
        End Sub

#End Region

#Region " TargetType-ComboBox stuff "


        ' Initialize the TargetType list box:
        Protected Sub InitTargetTypes()
            Dim TargetTypeArray As Integer() = AttachUiManager.CurrentApp.GetTargetTypes()

            ' BeginUpdate/EndUpdate keep the combo from redrawing once for each item added.
            TargetTypeCombo.BeginUpdate()

            TargetTypeCombo.Items.Clear()

            For Each TargetType As Integer In TargetTypeArray
                Dim NewItem As New Infragistics.Win.ValueListItem
                NewItem.DataValue = TargetType
                NewItem.DisplayText = DocOperations.GetTargetTypeName(AttachUiManager.CurrentApp, CType(TargetType, GlobalDeclarations.TargetTypeEnum))

                TargetTypeCombo.Items.Add(NewItem)
            Next


            ' No types hides both the type combo and the target box. One type makes the drop-down
            ' button fully transparent, more than one shows it fully opaque.
            If TargetTypeArray.Length = 0 Then
                TargetTypeCombo.Visible = False
                TargetBox.Visible = False
            Else
                If TargetTypeArray.Length = 1 Then
                    TargetTypeCombo.ButtonAppearance.AlphaLevel = 0
                Else
                    TargetTypeCombo.ButtonAppearance.AlphaLevel = 255
                End If

                TargetTypeCombo.Visible = True
                TargetBox.Visible = True
            End If

            TargetTypeCombo.EndUpdate()

        End Sub


        ' Function to extend the standard set of TargetTypes
        Protected Sub AddDefaultEntriesToTargetList()
        End Sub


        ' Takes care of updating the items in the target-box as well as the buttons
        ' Automatically disables events during update.
        Protected Sub SetTargetBox(ByVal newItem As String)
            Dim LockDoc As DocInfoManager = AttachUiManager.CurrentDoc

            ' Nothing or whitespace shows <NONE> instead of a blank box.
            If newItem Is Nothing OrElse newItem.Trim = "" Then
                TargetBox.Text = StdTargetNone
            Else
                TargetBox.Text = newItem
            End If

            LockDoc = Nothing
        End Sub


        ' The current item was changed in the list of candidates:
        Private Sub DocOps_CurrentTargetChanged(ByVal origin As Object) Handles AttachUiManager.CurrentTargetChanged
            ' SetCurTargetType passes Me as origin, so changes this panel made itself are not
            ' echoed back.
            If origin Is Me Then Return

            ' TargetBox_Changed must skip the text set here.
            IgnoreEvents = True
            SetTargetBox(AttachUiManager.CurrentDoc.Target)
            IgnoreEvents = False
        End Sub


        ' The Target Type has been changed.
        Private Sub DocOps_CurrentTargetTypeChanged(ByVal origin As Object) Handles AttachUiManager.CurrentTargetTypeChanged
            If origin Is Me Then Return

            IgnoreEvents = True
            TargetTypeCombo.Value = CType(AttachUiManager.CurrentDoc.TargetType, Integer)
            IgnoreEvents = False
        End Sub

        Private Sub DocOps_TargetHistoryChanged() Handles AttachUiManager.TargetHistoryChanged
        End Sub

        ' The user changed something in the targetbox
        Private Sub TargetBox_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetBox.TextChanged
            Static oldTargetText As String

            If IgnoreEvents Then Return
            If TargetBox.Text = oldTargetText Then Return

            ' Emptied text is replaced by <NONE> with events off, so the nested TextChanged is
            ' ignored. oldTargetText then holds <NONE>.
            If TargetBox.Text = "" Then ' Falls Curr. Ziel bearbeitet wird, wird F-Eingabe -> null gesetzt
                IgnoreEvents = True
                TargetBox.Text = StdTargetNone
                IgnoreEvents = False
            End If

            oldTargetText = TargetBox.Text
        End Sub

        ' The user changed something else in the targetbox
        Private Sub TargetTypeCombo_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetTypeCombo.TextChanged, TargetTypeCombo.AfterCloseUp
            Static oldTargetTypeVal As String

            ' TextChanged and AfterCloseUp can both fire for one pick. The stored value makes the
            ' second call a no-op.
            If TargetTypeCombo.Value = oldTargetTypeVal Then Return
            If IgnoreEvents Then
                oldTargetTypeVal = CStr(TargetTypeCombo.Value)
                Return
            End If

            ' An empty text means nothing is picked, so no type is passed on.
            If TargetTypeCombo.Text <> "" Then
                AttachUiManager.SetCurTargetType(Me, CType(TargetTypeCombo.Value, GlobalDeclarations.TargetTypeEnum))
            End If

            oldTargetTypeVal = CStr(TargetTypeCombo.Value)
        End Sub

#End Region

        Private Sub CreateTargetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateTargetButton.Click
        End Sub

        Private Sub MinimizeToTrayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinimizeToTrayButton.Click
            ' The form stays alive. With ShowInTaskbar off, the tray icon is the only way to bring
            ' it back.
            Hide()
        End Sub


        Private Sub NotifyIcon_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseMove
            ' Only a hidden panel is moved back, so hovering over the tray icon never moves a
            ' panel the user has dragged elsewhere.
            If Not Visible Then
                'Position des Fensters an die Startposition verschieben:
                Dim wa As Rectangle = Screen.GetWorkingArea(Me)
                Top = wa.Top + wa.Height - Height
                ' Example: a working area of 1920x1040 at (0, 0) and a 224x152 panel give Top =
                ' 1040 - 152 = 888 and Left = CInt(1920 - 336) = 1584, so the panel sits on the
                ' bottom edge, one and a half panel widths in from the right.
                Left = CInt(wa.Left + wa.Width - Width * 1.5)
                Show()
            End If
        End Sub

        Private Sub PictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox.MouseDown
            MyMouseDown = True
            ' Screen coordinates are used because the panel moves under the cursor while dragging.
            ' Keeping this offset stops the grabbed point from jumping to the panel's corner.
            MouseX = System.Windows.Forms.Cursor.Position.X - Me.Location.X
            MouseY = System.Windows.Forms.Cursor.Position.Y - Me.Location.Y
        End Sub

        Private Sub PictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox.MouseMove
            Static MouseLocationOld As Point
            Dim MouseLocationCurr As New Point(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)

            ' MouseMove can fire while the cursor stays still. Unchanged positions are skipped.
            If MouseLocationCurr <> MouseLocationOld Then
                If MyMouseDown = True Then
                    Me.Location = New Point(System.Windows.Forms.Cursor.Position.X - MouseX, System.Windows.Forms.Cursor.Position.Y - MouseY)
                End If
                MouseLocationOld = System.Windows.Forms.Cursor.Position
            End If
        End Sub

        Private Sub PictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox.MouseUp
            MyMouseDown = False
        End Sub

    End Class
End Namespace
