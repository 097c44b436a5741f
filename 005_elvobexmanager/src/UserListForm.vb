' A window listing the users of the open database, with their computer, access level and lockout
' level, refreshed by a timer while it is shown. Application events drive it. StartApp sets up the
' grid and the localized strings. StartDB and FinishDB update the caption and restore or hide the
' window. FinishApp disposes it. FillList rebinds the grid and keeps the active row position.
' Closing only hides the form. HandleEvent must assign mm before any other member runs, since they
' all read mm.db.
Option Explicit On 

Imports System.ComponentModel
Imports elvobex.lib

Friend Class UserListForm
	Inherits System.Windows.Forms.Form

	Protected strUser As String
	Protected strComputer As String
	Protected strAccess As String
	Protected strRead As String
	Protected strWrite As String
	Protected strLockoutReaders As String
	Protected strUnknown As String
	Protected strLockoutNone As String
	Protected strLockoutWriters As String

	Protected mm As MainManager
	
	''' <summary>
	''' SetStrings registers the value lists under these keys and InitListLoad looks them up, so
	''' both must use the same constants.
	''' </summary>
	Private Const AccessValueListKey As String = "AccessLevel"
	Private Const LockoutValueListKey As String = "LockoutLevel"

  ''' <summary>
  ''' Records whether the form was open when a database closed, so the next StartDB can reopen it.
  ''' </summary>
  Protected wasVisible As Boolean

  Private Sub cmdDone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDone.Click
    Close()
  End Sub

  Private Sub cmdRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    FillList()
  End Sub

	''' <summary>
	''' Without an open connection the caption is only the localized title, otherwise the main
	''' manager's title is prefixed.
	''' </summary>
	Protected Sub SetUserListCaption()
		If Not mm.db.ConnectionOpen Then
			Text = languages.GetString(886)
		Else 
			Text = mm.GetTitle(True) & " - " & languages.GetString(886)
		End If
	End Sub

	Protected Sub SetStrings()
    lbTitle.Text = languages.GetString(887)
    cmdDone.Text = languages.GetString(888)
		cmdHelp.Text = languages.GetString("CmdHelp")
    lbNote.Text = languages.GetString(890)

    strUser = languages.GetString(891)
		strComputer = languages.GetString(892)
    strAccess = languages.GetString(893)
    strWrite = languages.GetString(894)
		strLockoutReaders = languages.GetString("DlgUserListLockoutReaders")
    strRead = languages.GetString(896)
    strUnknown = languages.GetString(897)
		strLockoutNone = languages.GetString("DlgUserListLockoutNone")
		strLockoutWriters = languages.GetString("DlgUserListLockoutWriters")

		' The value lists map the stored codes "Read", "Write" and "None" to localized text; the
		' lockout list shows the same codes with reader/writer wording.
		With UserList.DisplayLayout.ValueLists
			Dim vl As Infragistics.Win.ValueList

			vl = .Add(AccessValueListKey)
			vl.ValueListItems.Add("Read", strRead)
			vl.ValueListItems.Add("Write", strWrite)

			vl = .Add(LockoutValueListKey)
			vl.ValueListItems.Add("None", strLockoutNone)
			vl.ValueListItems.Add("Read", strLockoutReaders)
			vl.ValueListItems.Add("Write", strLockoutWriters)
		End With

    SetUserListCaption()
  End Sub

	''' <summary>
	''' Shows the form owned by the main manager's window, then loads the grid.
	''' </summary>
	Sub ActivateForm() 
		Visible = False
		Show(mm.Form)
		FillList()
	End Sub

	<AppEvents()> Sub HandleEvent(ByVal ev As controls.NfEvent)
		' mm is refreshed from every event, so StartApp sets it before SetStrings runs.
		mm=ev.MainManager
		Select Case ev.Type
      Case manager.controls.NfEvent.EventTypeEnum.StartApp
        ' executed when the application starts
				With UserList.DisplayLayout.Override
					.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
					.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
					.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
					.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None

					' disable highlighting the selected row
					.ActiveRowAppearance = .RowAppearance
					.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
				End With

        SetStrings()

      Case manager.controls.NfEvent.EventTypeEnum.StartDB
        ' executed when a database has been opened
        SetUserListCaption()

				If Me.wasVisible Then
					' the dialog was visible when the database was closed, so we
					' show it again
					ActivateForm()
				End If
				' Cleared after each StartDB so a later database open does not reopen the form
				' unless FinishDB records it again.
				wasVisible = False

      Case manager.controls.NfEvent.EventTypeEnum.FinishDB
        ' executed when a database has been closed
				SetUserListCaption()

				' Visible is read before hiding; otherwise the state would be lost.
				If Visible Then wasVisible = True
				Visible = False
			Case manager.controls.NfEvent.EventTypeEnum.FinishApp
				Dispose()
		End Select
	End Sub

  ''' <summary>
  ''' With no connection the grid keeps its previous rows. The active index is clamped to the new
  ''' row count: if row 5 was active and 3 rows come back, row 2 becomes active; with no active row,
  ''' rowindex stays 0 and the first row is chosen.
  ''' </summary>
  Protected Sub FillList()
		If Not mm.db.ConnectionOpen Then Exit Sub

    Dim activerow As Infragistics.Win.UltraWinGrid.UltraGridRow = UserList.ActiveRow
		Dim rowindex As Integer

    If Not activerow Is Nothing Then
      rowindex = activerow.Index
    End If

    UserList.BeginUpdate()

    UserList.DataSource = mm.db.UserList.GetList()

    ' Captions and value lists are applied again after every rebind because the columns come from
    ' the new data source.
    InitListLoad()

    If UserList.Rows.Count > 0 Then
      UserList.ActiveRow = UserList.Rows(Math.Min(rowindex, UserList.Rows.Count - 1))
    End If

    UserList.EndUpdate()
  End Sub

	Protected Sub InitListLoad()
		With UserList.DisplayLayout.Bands(0)
			' These column keys must match the fields of the items returned by GetList.
			.Columns("User").Header.Caption = strUser 
			.Columns("Computer").Header.Caption = strComputer 
			.Columns("Access").Header.Caption = strAccess 
			.Columns("Access").ValueList = UserList.DisplayLayout.ValueLists(AccessValueListKey)
			.Columns("Lockout").Header.Caption = languages.GetString("DlgUserListLockout")
			.Columns("Lockout").ValueList = UserList.DisplayLayout.ValueLists(LockoutValueListKey)
		End With
  End Sub

  Private Sub ListRefreshTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListRefreshTimer.Tick
    If Visible AndAlso mm.db.ConnectionOpen Then
      FillList()
    End If
  End Sub

	Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
    MainManager.DoShowHelp(Me, "ID_ManageUsers")
	End Sub

	Protected Overrides  Sub OnHelpButtonClicked(ByVal e As CancelEventArgs)
		' The title-bar help button opens the same help topic as cmdHelp.
		cmdHelp_Click(Nothing, Nothing)
	End Sub

	Protected Overrides  Sub OnClosing(ByVal e As CancelEventArgs)
		MyBase.OnClosing(e)

		' Closing is cancelled so the form only hides and can be reshown by ActivateForm; it is
		' released by Dispose on FinishApp.
		e.Cancel = True
		Hide()
	End Sub

  Private Sub UserListForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Icon = Images.IconElvobex
  End Sub

  Private Sub UserListForm_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
    ' The refresh timer runs only while the form is shown.
    ListRefreshTimer.Enabled = Visible
  End Sub

End Class
