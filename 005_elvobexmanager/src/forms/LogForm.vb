' Shows a record's access log in a read-only rich text box, filtered by two shared options.
' Callers pass the record to SetInfo before ReadLog, which turns each kept log entry into one line
' of text. Each button flips its option, relabels both buttons through SetState, then rebuilds the
' text.
Option Compare Text
Option Explicit On

Namespace forms
Friend Class LogForm
    Inherits System.Windows.Forms.Form
    Public mm As MainManager
    Public title As String
    Public guid As String
    Public Record As db.StructureRecord
    Public NodeID As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Keeps the record's node ID so ReadLog can compare it with each entry's node.
    ''' </summary>
    Public Sub SetInfo(ByVal mm As MainManager, ByVal Record As db.StructureRecord)
        Me.mm = mm
        title = Record.Title
        Me.Record = Record
        guid = Record.GUID.ToString("B")
        NodeID = Record.NodeID
    End Sub

    Public Sub ReadLog()
        Me.Text = "Log for: '" & Record.Title & "'"

        With LogRTF
            Dim MyLog As Array, index As Integer
            .Clear()
            ' The first index picks a field (0 date, 1 action, 2 mode, 3 user, 4 node) and the
            ' second picks the entry; with no log the box stays empty.
            MyLog = CType(Record.Log, Array)
            If MyLog Is Nothing Then Exit Sub

            For index = MyLog.GetLowerBound(1) To MyLog.GetUpperBound(1)
                ' An entry is dropped if write-only display is on and its mode is 0, or if shared
                ' display is off and its node differs; e.g. with NodeID 5 and shared display off,
                ' a node 7 entry is skipped.
                If (Not Options.LogDisplayWriteOnly OrElse CInt(MyLog(2, index)) <> 0) And Not (Not Options.LogDisplaySharedNodes AndAlso MyLog(4, index) <> NodeID) Then
                    .AppendText("Date: " & MyLog(0, index))
                    .AppendText(" Action: " & CType(MyLog(1, index), db.LogFile.LogActionEnum).ToString)
                    .AppendText(" Mode: " & CType(MyLog(2, index), db.LogFile.LogModeEnum).ToString.ToUpper)
                    .AppendText(" User: " & MyLog(3, index))
                    If MyLog(4, index) = NodeID Then
                        .AppendText(" <THIS NODE>")
                    Else
                        .AppendText(" <OTHER NODE>")
                    End If
                    .AppendText(vbNewLine)
                End If
            Next
        End With
    End Sub

    Private Sub LogForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LogRTF.ReadOnly = True
        LogRTF.Font = New Font("Arial", 9, FontStyle.Bold)
        SetState()
    End Sub

    ''' <summary>
    ''' Each label names the view a click switches to, not the current one.
    ''' </summary>
    Public Sub SetState()
        If Options.LogDisplayWriteOnly Then
            ReadWriteButton.Text = "Show All Access"
        Else
            ReadWriteButton.Text = "Show Change Log"
        End If

        If Options.LogDisplaySharedNodes Then
            SharedButton.Text = "This Node Only"
        Else
            SharedButton.Text = "All Shared Nodes"
        End If
    End Sub

    Private Sub ReadWriteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadWriteButton.Click
        Options.LogDisplayWriteOnly = Not Options.LogDisplayWriteOnly
        SetState()
        ReadLog()
    End Sub

    Private Sub SharedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SharedButton.Click
        Options.LogDisplaySharedNodes = Not Options.LogDisplaySharedNodes
        SetState()
        ReadLog()
    End Sub
End Class
End Namespace
