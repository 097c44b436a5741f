' Shows an exception in a modal dialog: a header and message, with a collapsible detail box
' holding a text report of the exception chain, the current thread, each exception's Data entries
' and the stack traces. DoDialog fills the protected fields first. InitDialog then builds the
' report and labels, and SetState sizes the form. The ShowDetail property and the detail button
' call SetState again to collapse or expand the form. Optional DebugInfoClass hooks add text
' before and after the report, and the buttons close the dialog, open help, mail the report or end
' the process.
Imports System.Windows.Forms
Imports elvobex.lib.languages
Imports elvobex.lib.ex

'*****************************************************************************************************************************************
' Important: this file should _not_ contain a reference to the elvobex.lib.ErrorDisplay class to avoid dependencies to the nfAPP lib.
' This file defines the 'ErrorDisplayForm', which may be used directly. It is also the form class for the 'ErrorDisplay' class in nfAPP.
'*****************************************************************************************************************************************

Partial Public Class ErrorDisplayForm

  ''' <summary>
  ''' Shared by every instance. When HelpFile is blank the help button is hidden, and HelpCtx is
  ''' passed to help as a topic ID string.
  ''' </summary>
  Public Shared HelpFile As String
  Public Shared HelpCtx As Integer

  ''' <summary>
  ''' Both heights are taken from the designer layout in InitDialog, and the collapsed height is
  ''' their difference.
  ''' </summary>
  Protected myFullHeight As Integer
  Protected myDetailHeight As Integer

  Protected myShowDetail As Boolean
  Protected myInitialShowDetail As Boolean
  Protected myCritical As Boolean
  Protected myTerminateButton As Boolean
  Protected Ex As Exception
  Protected DebugInfo As DebugInfoClass

  ''' <summary>
  ''' The fields must be set before InitDialog, which reads them, and ex must not be Nothing because
  ''' its Message is read. The Using block disposes the form once the modal call returns.
  ''' </summary>
  Public Shared Sub DoDialog(ByVal owner As IWin32Window, ByVal ex As Exception, ByVal DebugInfo As DebugInfoClass, ByVal initialShowDetail As Boolean, ByVal bCritical As Boolean, ByVal bTerminateButton As Boolean)
    Using dialog As New ErrorDisplayForm
      dialog.DebugInfo = DebugInfo
      dialog.Ex = ex
      dialog.myInitialShowDetail = initialShowDetail
      dialog.myCritical = bCritical
      dialog.myTerminateButton = bTerminateButton
      dialog.InitDialog()
      AppServices.ShowModalDialog(owner, dialog)
    End Using
  End Sub

  Protected Sub New()
    InitializeComponent()
  End Sub

  Protected Sub InitDialog()
    myFullHeight = Me.Height
    myDetailHeight = Me.RichTextBox.Height
    myShowDetail = myInitialShowDetail

    ' The report is written first, and then the caret is moved to the start so the box opens at
    ' the top of the report.
    WriteExceptionToRtfBox(Ex)

    RichTextBox.SelectionStart() = 0
    RichTextBox.SelectionLength() = 0

    ' A height of 0 in MaximumSize leaves the height unbounded, so only the widths are capped and
    ' the labels wrap within the panel width minus 70 and 30 pixels.
    ErrorPanel.MaximumSize = New System.Drawing.Size(ErrorPanel.Size.Width, 0)
    lbErrorDescr.MaximumSize = New System.Drawing.Size(ErrorPanel.Size.Width - 70, 0)
    lbErrHeader.MaximumSize = New System.Drawing.Size(ErrorPanel.Size.Width - 30, 0)

    Me.Text = GetString("ErrDialogTitle")
    btExit.Text = GetString("ErrDialogExit")
    cmdHelp.Text = GetString("ErrDialogHelp")

    btExit.Image = Util.GetSmallImage(System.Drawing.SystemIcons.Error.ToBitmap())

    ' Critical errors get the error icon and the fatal header text, and all other errors get the
    ' warning icon.
    If myCritical Then
      Me.Icon = System.Drawing.SystemIcons.Error
      IconBox.Image = System.Drawing.SystemIcons.Error.ToBitmap
      lbErrHeader.Text = GetString("ErrDialogIntroFatal")
    Else
      Me.Icon = System.Drawing.SystemIcons.Warning
      IconBox.Image = System.Drawing.SystemIcons.Warning.ToBitmap
      lbErrHeader.Text = GetString("ErrDialogIntro")
    End If

    ToolTip1.SetToolTip(DetailButton, GetString("ErrTipDetail"))
    ToolTip1.SetToolTip(EmailButton, GetString("ErrTipEmail"))
    ToolTip1.SetToolTip(btExit, GetString("ErrTipExit"))
    ToolTip1.SetToolTip(OkButton, GetString("ErrTipClose"))
    ToolTip1.SetToolTip(cmdHelp, GetString("ErrTipHelp"))
    cmdHelp.Visible = Not Util.IsBlank(HelpFile)

    lbErrorDescr.Text = Ex.Message

    OkButton.Text = GetString("ErrDialogClose")

    btExit.Visible = myTerminateButton

    ' Applies the initial collapsed or expanded state taken from myInitialShowDetail.
    SetState()

  End Sub

  Public Property ShowDetail() As Boolean
    Get
      Return myShowDetail
    End Get
    Set(value As Boolean)
      myShowDetail = value
      SetState()
    End Set
  End Property

  ''' <summary>
  ''' Example: a full height of 500 and a detail box 300 high give a collapsed form 200 high, and
  ''' expanding restores 500. This relies on InitDialog having set both heights.
  ''' </summary>
  Public Sub SetState()
    If myShowDetail Then
      DetailButton.Text = GetString("ErrDialogBtnNoDetail")
      Me.Height = myFullHeight
      RichTextBox.Visible = True
    Else
      DetailButton.Text = GetString("ErrDialogBtnDetail")
      RichTextBox.Visible = False
      Me.Height = myFullHeight - myDetailHeight
    End If
  End Sub

  ''' <summary>
  ''' Recurses into InnerException before writing the current exception, so the innermost exception
  ''' comes first and each outer one follows a NEXT EXCEPTION separator. Only the level 0 call adds
  ''' the debug prefix, the stack bottom and the debug suffix.
  ''' </summary>
  Public Sub WriteExceptionToRtfBox(ByVal ex As Exception, Optional ByVal level As Integer = 0)
    With RichTextBox

      If level = 0 And Not DebugInfo Is Nothing Then
        DebugInfo.PrependInfo(RichTextBox)
        .AppendText(vbNewLine)
      End If

      If Not ex.InnerException Is Nothing Then
        WriteExceptionToRtfBox(ex.InnerException, level + 1)
      End If

      If Not ex.InnerException Is Nothing Then
        .AppendText(vbNewLine)
        .AppendText("-------- NEXT EXCEPTION --------" + vbNewLine)
        .AppendText(vbNewLine)
      End If

      .AppendText(TypeName(ex) + vbNewLine)
      .AppendText(vbNewLine)
      .AppendText(ex.Message + vbNewLine)
      .AppendText(vbNewLine)
      .AppendText("Source: " + ex.Source + vbNewLine)

      .AppendText("Thread: ")
      Try
        ' The thread ID is written in hex, so ID 10 gives "(ID &HA)". Any failure here just leaves
        ' the Thread line unfinished.
        .AppendText(System.Threading.Thread.CurrentThread.Name + " (ID &H" + Hex(System.Threading.Thread.CurrentThread.ManagedThreadId) + ")" + vbNewLine)
      Catch
      End Try


      ' An entry whose key or value fails to convert is skipped, and the remaining entries are
      ' still written.
      For Each o As DictionaryEntry In ex.Data
        Try
          .AppendText(Util.CStr2(o.Key) + ": " + Util.CStr2(o.Value) + vbNewLine)
        Catch
        End Try
      Next
      .AppendText(vbNewLine)
      .AppendText("Exception stack trace:" + vbNewLine)
      .AppendText(ex.StackTrace + vbNewLine)

      If level = 0 Then

        .AppendText(vbNewLine)
        .AppendText("-------- STACK BOTTOM --------" + vbNewLine)
        .AppendText(vbNewLine)

        ' Splitting on CR leaves each LF at the start of the next piece, so joining again with CR
        ' restores the original line breaks.
        Dim host = Environment.StackTrace.ToString().Split(vbCr)
        Dim i As Integer = host.Length - 1
        ' Scans from the outermost frame inward for the first handler frame, and index 0 is never
        ' tested. Example: with 6 pieces and a match at index 3, i becomes 4, so pieces 4 and 5
        ' (the callers of that handler) are appended. With no match, i ends at 1 and every piece
        ' but the first is written.
        Do While i > 0
          If host(i).Contains("HandleDBException") Then
            Exit Do
          End If
          If host(i).Contains("DebugDisplayException") Then
            Exit Do
          End If
          i = i - 1
        Loop
        i = i + 1

        .AppendText(String.Join(vbCr, host, i, host.Length - i))

        If Not DebugInfo Is Nothing Then
          .AppendText(vbNewLine)
          DebugInfo.AppendInfo(RichTextBox)
        End If

      End If
    End With
  End Sub

  ''' <summary>
  ''' Hooks for callers to add their own text: PrependInfo runs once before the report, and
  ''' AppendInfo runs once after the stack bottom.
  ''' </summary>
  Public MustInherit Class DebugInfoClass
    Public MustOverride Sub PrependInfo(ByVal rtf As RichTextBox)
    Public MustOverride Sub AppendInfo(ByVal rtf As RichTextBox)
  End Class

  Private Sub DetailButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailButton.Click
    ShowDetail = Not ShowDetail
  End Sub

  Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
    Me.Close()
  End Sub

  Private Sub btExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btExit.Click
    ' Ends the process at once with exit code -1, so no Finally blocks, close handlers or other
    ' cleanup run.
    WinAPI.TerminateProcess(WinAPI.GetCurrentProcess(), -1)
  End Sub

  Private Sub EmailButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailButton.Click
    Try
      Dim session As MSMAPI.MAPISession
      Dim message As MSMAPI.MAPIMessages
      Dim signedOn As Boolean = False
      Try
        session = New MSMAPI.MAPISession
        session.DownLoadMail = True
        session.SignOn()
        ' signedOn tells the Finally block whether it still has to sign off.
        signedOn = True

        message = New MSMAPI.MAPIMessages

        message.SessionID = session.SessionID
        message.Compose()
        message.RecipDisplayName = "support@helpdesk.example"
        message.RecipType = MSMAPI.RecipTypeConstants.mapToList
        message.MsgSubject = "Support Request For Error Message"
        ' The body is the whole report, even while the detail box is collapsed.
        message.MsgNoteText = RichTextBox.Text
        message.Send(True)

        message = Nothing
        ' Cleared before SignOff so that a failing SignOff is not tried again in Finally.
        signedOn = False
        session.SignOff()

      Catch ex As Exception
        ' Any failure, from sign-on through sending, is shown in a message box and not raised
        ' further.
        MsgBox(TypeName(ex) + ": " + ex.Message, MsgBoxStyle.OkOnly, "Error Preparing E-Mail")
      Finally
        If signedOn Then
          Try
            session.SignOff()
          Catch
          End Try
        End If
      End Try

    Finally
      ' Runs whether or not the mail was sent.
      GC.Collect()
    End Try
  End Sub

  Protected Sub DoShowHelp()
    Try
      ' Errors from showing help are ignored. The help button, the title-bar help button and the
      ' help request all route here.
      Help.ShowHelp(Me, HelpFile, HelpNavigator.TopicId, CStr(HelpCtx))
    Catch
    End Try
  End Sub

  Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
    DoShowHelp()
  End Sub

  Private Sub ErrorDisplayForm_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
    DoShowHelp()
  End Sub

  Private Sub ErrorDisplayForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
    DoShowHelp()
  End Sub

End Class

Namespace ex

''' <summary>
''' Has only the default constructor, so it carries no custom message or inner exception.
''' </summary>
Public Class DontCatch
  Inherits Exception
End Class

''' <summary>
''' Base for the library's own exceptions. Each constructor passes its arguments unchanged to
''' ApplicationException.
''' </summary>
<Serializable()> Public Class NfException
  Inherits ApplicationException

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Text As String)
    MyBase.New(Text)
  End Sub

  Public Sub New(ByVal Text As String, ByVal InnerException As Exception)
    MyBase.New(Text, InnerException)
  End Sub

End Class

''' <summary>
''' Derives from NfException, so a handler for NfException also catches this type.
''' </summary>
<Serializable()> Public Class InternalException
  Inherits NfException

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Text As String)
    MyBase.New(Text)
  End Sub

  Public Sub New(ByVal Text As String, ByVal InnerException As Exception)
    MyBase.New(Text, InnerException)
  End Sub

End Class

''' <summary>
''' Has the same forwarding constructors as InternalException. The two differ only by type, which
''' lets handlers tell them apart.
''' </summary>
<Serializable()> Public Class UserInteractiveException
  Inherits NfException

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal Text As String)
    MyBase.New(Text)
  End Sub

  Public Sub New(ByVal Text As String, ByVal InnerException As Exception)
    MyBase.New(Text, InnerException)
  End Sub

End Class

End Namespace
