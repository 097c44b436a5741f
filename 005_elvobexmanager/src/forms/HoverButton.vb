' Drives a floating desktop button and a tray notify icon, each of which opens the active
' manager's attach box. Pressing the mouse records the cursor's offset from the form. Moving the
' mouse drags the form while the button is held, and releasing it acts as a click only if no drag
' happened. Hit testing reads pixels of the current background image: transparent pixels are
' outside, two gray colors are excluded, and a fixed rectangle is the minimize area. The Options
' flags decide which surface is visible, and every mode switch runs DoHideHoverOrIcon, then
' changes the flags, then runs DoShowHoverOrIcon.
Namespace forms
Friend Class HoverButton

    ''' <summary>
    ''' MyMouseDown is set on MouseDown and cleared on MouseUp and MouseLeave. MyWindowDragged
    ''' becomes True once the form moves while the button is held, so MouseUp treats that release as
    ''' the end of a drag rather than a click.
    ''' </summary>
    Protected MyMouseDown As Boolean
    Protected MyWindowDragged As Boolean

    ''' <summary>
    ''' These hold the cursor's offset from the form's top-left corner at mouse down. For example, a
    ''' cursor at (500,300) over a form at (480,290) gives (20,10), so dragging keeps that point
    ''' under the cursor.
    ''' </summary>
    Protected MouseX As Integer
    Protected MouseY As Integer

    Protected hCurWnd As IntPtr 'handle of the window that was fg when the nf icon was clicked

    ''' <summary>
    ''' After the first ShowXxxImage call, exactly one of these is True, which lets each shower skip
    ''' a repeated image swap and repaint.
    ''' </summary>
    Protected bNormalImage As Boolean
    Protected bHoverImage As Boolean
    Protected bPressedImage As Boolean

    ''' <summary>
    ''' These work the same way as the image flags, but for the tray icon image.
    ''' </summary>
    Protected bNormalNotify As Boolean
    Protected bHoverNotify As Boolean
    Protected bPressedNotify As Boolean

    ''' <summary>
    ''' This is captured on a left click of the tray icon before the attach box opens, so the double
    ''' click that follows can tell whether that first click opened the box.
    ''' </summary>
    Protected wasAttachBoxVisible As Boolean

    Protected CurrentBkg As Bitmap
    Protected CurrentBkgPos As Point

    ''' <summary>
    ''' NotifyHoverTimer is restarted on every tray mouse move, and its tick returns the icon to
    ''' normal, because NotifyIcon raises no MouseLeave event.
    ''' </summary>
    Protected WithEvents NotifyHoverTimer As New Timer
    Protected WithEvents NotifyRenewTimer As New Timer

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

#Region "Overrides"
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        MyBase.OnClosed(e)
        ' The saved position is read back in Load, where (0,0) means no position has been saved
        ' yet.
        My.Settings.HoverButtonPos = Me.Location
    End Sub
#End Region

#Region "Icon shower functions"

    ''' <summary>
    ''' Each shower exits early if its state is already flagged, sets its own flag and clears the
    ''' other two, and repaints only while the form is visible.
    ''' </summary>
    Protected Sub ShowNormalNotify()
        If bNormalNotify Then Exit Sub

        NotifyIcon.Icon = Images.NotifyPassive
        bNormalNotify = True
        bHoverNotify = False
        bPressedNotify = False

        If Me.Visible Then
            Me.Refresh()
        End If
    End Sub

    Protected Sub ShowPressedNotify()
        If bPressedNotify Then Exit Sub

        NotifyIcon.Icon = Images.NotifyActive
        bPressedNotify = True
        bHoverNotify = False
        bNormalNotify = False

        If Me.Visible Then
            Me.Refresh()
        End If
    End Sub

    Protected Sub ShowHotTrackNotify()
        If bHoverNotify Then Exit Sub

        NotifyIcon.Icon = Images.NotifyHotTrack
        bHoverNotify = True
        bPressedNotify = False
        bNormalNotify = False

        If Me.Visible Then
            Me.Refresh()
        End If
    End Sub

    Protected Sub ShowNormalImage()
        If bNormalImage Then Exit Sub

        Me.BackgroundImage = Images.HoverButtonPassive
        bNormalImage = True
        bHoverImage = False
        bPressedImage = False

        If Me.Visible Then
            Me.Refresh()
        End If
    End Sub

    Protected Sub ShowPressedImage()
        If bPressedImage Then Exit Sub

        Me.BackgroundImage = Images.HoverButtonActive
        bPressedImage = True
        bHoverImage = False
        bNormalImage = False

        If Me.Visible Then
            Me.Refresh()
        End If
    End Sub

    Protected Sub ShowHotTrackImage()
        If bHoverImage Then Exit Sub

        Me.BackgroundImage = Images.HoverButtonHotTrack
        bHoverImage = True
        bPressedImage = False
        bNormalImage = False

        If Me.Visible Then
            Me.Refresh()
        End If
    End Sub
#End Region

    Protected Sub LoadStrings()
        ' The text is cut to 63 characters because NotifyIcon.Text rejects anything longer.
        Me.NotifyIcon.Text = [lib].Util.Abbreviate(languages.Languages.GetString("HoverBtnTrayText", ""), 63)
        Me.Text = [lib].Util.Abbreviate(languages.Languages.GetString("HoverBtnTrayText", ""), 63)

        ' Each item is written back through its index in the Items collection, looked up with
        ' IndexOf.
        Me.ContextMenu.Items.Item(Me.ContextMenu.Items.IndexOf(Me.ShowInTaskbar_Item)).Text = languages.Languages.GetString("HoverBtnCMenuShowInTaskbar")
        Me.ContextMenu.Items.Item(Me.ContextMenu.Items.IndexOf(Me.HoverMode_Item)).Text = languages.Languages.GetString("HoverBtnCMenuHoverMode")
        Me.ContextMenu.Items.Item(Me.ContextMenu.Items.IndexOf(Me.Hide_Item)).Text = languages.Languages.GetString("HoverBtnCMenuHide")

    End Sub

#Region "Form events"
    Private Sub HoverButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyClass.Load
        ' The form is sized to the passive image so that mouse coordinates map one-to-one onto
        ' background pixels for hit testing.
        Me.Size = New Size(Images.HoverButtonPassive.Width, Images.HoverButtonPassive.Height)

        Me.NotifyIcon.Icon = Images.IconElvobex
        ' The icon goes through a bitmap so the given color can be made transparent, then comes
        ' back as an icon through an HICON. The clone survives disposal of the FromHandle wrapper,
        ' which does not own the handle, so DestroyIcon frees the handle afterwards.
        Dim Ic As Bitmap = Me.NotifyIcon.Icon.ToBitmap
        Ic.MakeTransparent(Color.FromArgb(0, 0, 255, 0))
        Dim hIc As IntPtr = Ic.GetHicon
        Using tmpIc As Icon = Icon.FromHandle(hIc)
            Me.NotifyIcon.Icon = CType(tmpIc.Clone(), Icon)
        End Using
        DestroyIcon(hIc)
        Ic.Dispose()

        LoadStrings()
        ShowNormalImage()
        ShowNormalNotify()

        Me.Location = My.Settings.HoverButtonPos
        ' A position of (0,0) is treated as unset and replaced by one near the top-right of the
        ' working area. For example, a work area with right edge 1920 and top 0 and a
        ' 50-pixel-wide form gives (1866,24).
        If Me.Location.X = 0 And Me.Location.Y = 0 Then
            Dim workArea As Rectangle = System.Windows.Forms.Screen.GetWorkingArea(Me)
            Me.Location = New Point(workArea.Right - Me.Size.Width - 4, workArea.Top + 24)
        End If
        Me.NotifyRenewTimer.Interval = 1000
        Me.NotifyRenewTimer.Start()
    End Sub
#End Region

#Region "Button Subs"

    ''' <summary>
    ''' If both mode flags are True, the form is shown and then hidden again, so the tray icon wins.
    ''' If neither flag is True, nothing becomes visible.
    ''' </summary>
    Public Sub DoShowHoverOrIcon()
        If Options.ElvobexDesktopButtonVisible Then
            If Options.HoverButtonVisible Then
                Me.NotifyIcon.Visible = False
                Me.Show()
            End If
            If Options.NotifyIconVisible Then
                Me.Hide()
                Me.NotifyIcon.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the surfaces whose flags are set get hidden, which is why callers run this before
    ''' changing the flags.
    ''' </summary>
    Public Sub DoHideHoverOrIcon()
        If Options.HoverButtonVisible Then
            Me.Hide()
        End If
        If Options.NotifyIconVisible Then
            Me.NotifyIcon.Visible = False
        End If
    End Sub

    Public Sub SetState()
        Dim ActP As MainManager = Hub.ActiveStructure
        ' Without an active structure, both surfaces are hidden. Otherwise, the tooltip and form
        ' text take that structure's title before the surface is shown.
        If ActP Is Nothing Then
            DoHideHoverOrIcon()
        Else
            Me.NotifyIcon.Text = [lib].Util.Abbreviate(languages.Languages.GetString("HoverBtnTrayText", ActP.GetTitle(True)), 63)
            Me.Text = [lib].Util.Abbreviate(languages.Languages.GetString("HoverBtnTrayText", ActP.GetTitle(True)), 63)

            DoShowHoverOrIcon()
        End If
    End Sub

#End Region

#Region "Mousemove handler"
    Private InProcessing As Boolean
    Private MouseLast As Point
    Private Sub MouseMoveHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseMove
        'buggy gui: there are situations (eg high cpu load or many other calls in the same thread) 
        'where the same MouseMove events are triggered in up to 9 or more 'queues'
        'so we only process the first one to come through, all the others 
        'while the first is still in progress
        If Me.InProcessing Then Exit Sub

        Me.InProcessing = True
        Try
            Me.CheckForHover(e.Location) 'change icon if mouse is over button area

            ' The X coordinate comes from the snapshot, while Y is read from the cursor a second
            ' time.
            Dim MousePos As Point = System.Windows.Forms.Cursor.Position
            Dim MousePos_Int As New Point(MousePos.X, System.Windows.Forms.Cursor.Position.Y)

            ' The move is processed only if the cursor has moved since the last processed event.
            ' The new location is the cursor position minus the MouseDown offset.
            If Me.MouseLast <> MousePos_Int Then
                If MyMouseDown Then
                    Me.Location = New Point(MousePos_Int.X - MouseX, MousePos_Int.Y - MouseY)
                    MyWindowDragged = True
                End If
                Me.MouseLast = System.Windows.Forms.Cursor.Position
            End If
        Finally
            Me.InProcessing = False
        End Try
    End Sub

    Protected Sub DoShowAttachBox()
        ' The foreground window is captured before the attach box can take focus, and its filter
        ' is passed to the attach box.
        Me.hCurWnd = [lib].WinAPI.GetForegroundWindow

        Dim cMgr = Hub.ActiveStructure
        If cMgr Is Nothing Then Exit Sub

        cMgr.DoShowAttachBox(Nothing, cMgr.DocOperations.ExternalDocDetector.GetWindowFilter(Me.hCurWnd), False, False, False)
    End Sub

    Private Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseUp
        MyMouseDown = False
        CheckForHover(e.Location) 'change icon if mouse is over button area

        ' A release that ends a drag only updates the hover image.
        If MyWindowDragged Then Exit Sub
        If IsOverButton(e.Location) Then
            If Hub.ActiveStructure Is Nothing Then Exit Sub
            ' The pressed image shows while the attach box opens, and then the normal image is
            ' restored.
            ShowPressedImage()
            If e.Button = Windows.Forms.MouseButtons.Left Then
                DoShowAttachBox()
                ShowNormalImage()
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                DoAdaptContextMenu()
            End If

        ElseIf IsOverMinimize(e.Location) Then

            If e.Button = Windows.Forms.MouseButtons.Right Then
                DoAdaptContextMenu()

            End If
            DoHideHoverOrIcon()
            Options.HoverButtonVisible = False
            Options.NotifyIconVisible = True
            DoShowHoverOrIcon()

        End If
    End Sub

    Private Sub MouseDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseDown
        MyMouseDown = True
        MyWindowDragged = False

        MouseX = System.Windows.Forms.Cursor.Position.X - Me.Location.X
        MouseY = System.Windows.Forms.Cursor.Position.Y - Me.Location.Y
    End Sub

    Private Sub HoverButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.MouseEnter

    End Sub

    Private Sub HoverButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.MouseLeave
        ' Leaving the form cancels any pending press or drag, so a later MouseUp is not taken as
        ' part of it.
        MyMouseDown = False
        MyWindowDragged = False
        ShowNormalImage()
    End Sub

    Protected Sub CheckForHover(ByVal l As Point)
        If IsOverButton(l) Then
            ShowHotTrackImage()
        Else
            ShowNormalImage()
        End If
    End Sub

    ''' <summary>
    ''' A point outside the bitmap returns transparent black, so IsOverSolidArea treats it as empty.
    ''' </summary>
    Protected Function MyGetPixel(ByVal bmp As Bitmap, ByVal l As Point) As Color
        Dim r As New Rectangle(0, 0, bmp.Width, bmp.Height)

        If r.Contains(l) Then
            Return bmp.GetPixel(l.X, l.Y)
        Else
            Return Color.FromArgb(0, 0, 0, 0)
        End If

    End Function

    Protected Function IsOverGrayArea(ByVal l As Point) As Boolean
        Dim bmp As Bitmap = TryCast(Me.BackgroundImage, Bitmap)
        ' With no bitmap, Exit Function returns the default value, False.
        If bmp Is Nothing Then Exit Function
        Dim px As Color = MyGetPixel(bmp, l)

        Select Case px
            Case Color.FromArgb(255, 175, 175, 175), Color.FromArgb(255, 216, 216, 216)
                Return True
            Case Else
                Return False
        End Select
    End Function

    Protected Function IsOverButton(ByVal l As Point) As Boolean
        ' A point counts as the button only if its pixel is non-transparent, is not one of the two
        ' gray colors, and lies outside the minimize rectangle.
        If IsOverSolidArea(l) AndAlso Not IsOverGrayArea(l) AndAlso Not IsOverMinimize(l) Then
            Return True
        End If
        Return False
    End Function

    Protected Function IsOverSolidArea(ByVal l As Point) As Boolean
        Dim bmp As Bitmap = TryCast(Me.BackgroundImage, Bitmap)
        ' Nothing converts to False for a Boolean return.
        If bmp Is Nothing Then Return Nothing
        Return Not (MyGetPixel(bmp, l) = Color.FromArgb(0, 0, 0, 0))

    End Function

    Protected Function IsOverMinimize(ByVal l As Point) As Boolean
        ' Rectangle.Contains excludes the right and bottom edges, so the matching client pixels
        ' are x 37 to 47 and y 6 to 15.
        Dim r As New Rectangle(37, 6, 11, 10)
        Return r.Contains(l)
    End Function

#End Region

#Region "Notify icon event subs"
    Private Sub NotifyIcon_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' The flag is reset first so that it stays False when there is no active structure.
            Me.wasAttachBoxVisible = False
            Dim MgrTmp As MainManager = Hub.ActiveStructure
            If Not MgrTmp Is Nothing Then
                Me.wasAttachBoxVisible = MgrTmp.IsAttachBoxVisible()
            End If

            ShowPressedNotify()
            DoShowAttachBox()
            ShowNormalNotify()

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            DoAdaptContextMenu()

        End If
    End Sub

    Private Sub NotifyIcon_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim cMgr As MainManager = Hub.ActiveStructure
            ' If the box was hidden before the first click of this double click, the box that
            ' click opened is closed again, and then the button switches to hover mode.
            If Not Me.wasAttachBoxVisible AndAlso Not cMgr Is Nothing Then
                cMgr.DoHideAttachBox()
            End If

            DoHideHoverOrIcon()
            Options.NotifyIconVisible = False
            Options.HoverButtonVisible = True
            DoShowHoverOrIcon()
        End If
    End Sub

    Private Sub NotifyIcon_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseMove
        ShowHotTrackNotify()
        ' Stopping and restarting the timer pushes the revert back to a full second after the
        ' latest move.
        Me.NotifyHoverTimer.Stop()
        Me.NotifyHoverTimer.Interval = 1000
        Me.NotifyHoverTimer.Enabled = True
        Me.NotifyHoverTimer.Start()
    End Sub

    Private Sub NotifyHoverTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyHoverTimer.Tick
        Me.NotifyHoverTimer.Stop()
        Me.NotifyHoverTimer.Enabled = False
        ShowNormalNotify()
    End Sub
#End Region

#Region "Construction"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.NotifyIcon.Icon = Images.NotifyPassive

    End Sub
#End Region

#Region "Event Handler"
    Friend Sub HandleEvent(ByVal ev As controls.NfEvent)
        Select Case ev.Type
            Case manager.controls.NfEvent.EventTypeEnum.FinishApp
                ' On FinishApp, both timers are disposed. On ConfigChange, the surface is shown or
                ' hidden to match the desktop-button option.
                Me.NotifyHoverTimer.Dispose()
                Me.NotifyRenewTimer.Dispose()
            Case manager.controls.NfEvent.EventTypeEnum.ConfigChange
                If Options.ElvobexDesktopButtonVisible Then
                    Me.DoShowHoverOrIcon()
                Else
                    Me.DoHideHoverOrIcon()
                End If
        End Select
    End Sub
#End Region

    Private Sub DoAdaptContextMenu()
        Dim ProjectNames As Dictionary(Of Integer, String) = Hub.ProjectNames
        Dim ML As New List(Of ToolStripItem)
        ' When both mode flags have the same value, the two mode items keep whatever visibility
        ' they had before.
        If Not Options.HoverButtonVisible And Options.NotifyIconVisible Then
            Me.ShowInTaskbar_Item.Visible = False
            Me.HoverMode_Item.Visible = True
        ElseIf Options.HoverButtonVisible And Not Options.NotifyIconVisible Then
            Me.ShowInTaskbar_Item.Visible = True
            Me.HoverMode_Item.Visible = False
        End If

        Dim TsI As ToolStripItem
        ' Every item whose Tag is not "ConstantMenuItem" (case-insensitive) is collected,
        ' including items with no tag. They are removed in a second loop because a collection
        ' cannot be changed while For Each walks it.
        For Each TsI In Me.ContextMenu.Items
            If String.Compare(TsI.Tag, "ConstantMenuItem", True) <> 0 Then
                ML.Add(TsI)
            End If
        Next TsI

        For Each TsI In ML
            Me.ContextMenu.Items.Remove(TsI)
        Next

        If Not ProjectNames Is Nothing Then
            Me.Separator_Item.Visible = True
            ' Each project is appended with its integer key as a string Tag, which ItemClicked
            ' parses back to activate that project.
            For Each i As Integer In ProjectNames.Keys
                TsI = Me.ContextMenu.Items.Add(ProjectNames(i))
                TsI.Tag = i.ToString
            Next i
        Else
            Me.Separator_Item.Visible = False
        End If

    End Sub

    Private Sub ContextMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenu.ItemClicked

        ' The ShowInTaskbar and HoverMode items fall through to the tag check below. Hide and
        ' Separator return early.
        If String.Compare(e.ClickedItem.Name, "ShowInTaskbar_Item", True) = 0 Then
            Me.DoHideHoverOrIcon()
            Options.HoverButtonVisible = False
            Options.NotifyIconVisible = True
            Me.DoShowHoverOrIcon()
        ElseIf String.Compare(e.ClickedItem.Name, "HoverMode_Item", True) = 0 Then
            Me.DoHideHoverOrIcon()
            Options.NotifyIconVisible = False
            Options.HoverButtonVisible = True
            Me.DoShowHoverOrIcon()
        ElseIf String.Compare(e.ClickedItem.Name, "Hide_Item", True) = 0 Then
            Options.ElvobexDesktopButtonVisible = False
            Me.DoHideHoverOrIcon()
            Exit Sub
        ElseIf String.Compare(e.ClickedItem.Name, "Separator_Item", True) = 0 Then
            Exit Sub
        End If

        Dim id As Integer
        ' Only tags that parse as integers, which are the project entries, reach this point.
        ' Holding Shift activates the project without opening the attach box.
        If Integer.TryParse(e.ClickedItem.Tag, id) Then

            Hub(id).Activate()

            If Control.ModifierKeys <> Keys.Shift Then
                Me.DoShowAttachBox()
            End If
        End If
    End Sub

#Region "Timer"
#End Region

End Class
End Namespace
