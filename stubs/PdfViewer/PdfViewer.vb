' Stand-in for the Elvobex PDF viewer (nfpdf.exe), a host program that is not rebuilt: a window
' that names the document it was started with (its arguments), and the viewer's DDE server
' "NFPDFViewer", whose topic is a document's path and whose command GoToPage:n shows page n of
' it. The manager finds the viewer through its App Paths key nfpdf.exe (see README).
Public Class PdfViewer
    Inherits Form

    Private ReadOnly shown As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Shared Sub Main(ByVal args() As String)
        ' The shell hands on a quoted path as it was written (quotes and all).
        Application.Run(New PdfViewer(String.Join(" ", args).Trim(""""c)))
    End Sub

    Public Sub New(ByVal docPath As String)
        Text = "PDF viewer"
        Controls.Add(shown)
        ShowPage(docPath, 1)
        Call New ViewerDdeServer(Me).Register()
    End Sub

    Private Sub ShowPage(ByVal docPath As String, ByVal page As Integer)
        shown.Text = If(docPath = "", "(no document)", docPath & vbCrLf & "page " & page)
    End Sub

    Private Class ViewerDdeServer
        Inherits NDde.Server.DdeServer

        Private ReadOnly viewer As PdfViewer

        Public Sub New(ByVal viewer As PdfViewer)
            MyBase.New("NFPDFViewer", New NDde.Advanced.DdeMessageLoop())
            Me.viewer = viewer
        End Sub

        Protected Overrides Function OnExecute(ByVal conversation As NDde.Server.DdeConversation, ByVal command As String) As ExecuteResult
            Dim page As Integer = 1
            If command <> "" AndAlso Not (command.StartsWith("GoToPage:") AndAlso Integer.TryParse(command.Substring(9), page)) Then Return ExecuteResult.NotProcessed
            viewer.Invoke(New Action(Sub() viewer.ShowPage(conversation.Topic, page)))
            Return ExecuteResult.Processed
        End Function
    End Class
End Class
