' Stand-in for the MAPI mail controls (MSMAPI): a session and a message. There is no mail
' system here, so Send hands the message to the desktop's mail program as a mailto: address.
Namespace MSMAPI

    Public Enum RecipTypeConstants
        mapOrigList = 0
        mapToList = 1
        mapCcList = 2
        mapBccList = 3
    End Enum

    Public Class MAPISession
        Public Property DownLoadMail() As Boolean
        Public Property SessionID() As Integer

        Public Sub SignOn()
            SessionID = 1
        End Sub

        Public Sub SignOff()
            SessionID = 0
        End Sub
    End Class

    Public Class MAPIMessages
        Public Property SessionID() As Integer
        Public Property RecipDisplayName() As String = ""
        Public Property RecipType() As RecipTypeConstants
        Public Property MsgSubject() As String = ""
        Public Property MsgNoteText() As String = ""

        Public Sub Compose()
            If SessionID = 0 Then Throw New InvalidOperationException("No MAPI session is signed on.")
            RecipDisplayName = ""
            MsgSubject = ""
            MsgNoteText = ""
        End Sub

        Public Sub Send(Optional ByVal dialog As Boolean = False)
            Dim address As String = "mailto:" & Uri.EscapeDataString(RecipDisplayName) & _
                "?subject=" & Uri.EscapeDataString(MsgSubject) & "&body=" & Uri.EscapeDataString(MsgNoteText)
            Process.Start("xdg-open", address)
        End Sub
    End Class

End Namespace
