' Stand-in for Acrobat (the Acrobat automation library; the AcroExch.App, AcroExch.AVDoc and
' AcroExch.Rect ProgIds). There is no Acrobat here: opening a document hands it on to the
' desktop's viewer (xdg-open), and the documents opened this way are the application's
' documents, the last one active. Page views only remember the page they were sent to.
Namespace Acrobat

    <Runtime.InteropServices.ProgId("AcroExch.App")>
    Public Class CAcroApp
        Friend Shared ReadOnly Docs As New List(Of CAcroAVDoc)

        Public Function GetActiveDoc() As Object
            If Docs.Count = 0 Then Return Nothing
            Return Docs(Docs.Count - 1)
        End Function

        Public Function GetAVDoc(ByVal nIndex As Integer) As Object
            Return Docs(nIndex)
        End Function

        Public Function GetNumAVDocs() As Integer
            Return Docs.Count
        End Function

        Public Function Show() As Boolean
            Return True
        End Function
    End Class

    Public Class CAcroAVDoc
        Private ReadOnly pageView As New CAcroAVPageView
        Private pdDoc As CAcroPDDoc

        ''' <summary>Opens the file in the desktop's viewer.</summary>
        Public Function Open(ByVal szFullPath As String, ByVal szTempTitle As String) As Boolean
            If Not IO.File.Exists(szFullPath) Then Return False
            Try
                Process.Start("xdg-open", """" & IO.Path.GetFullPath(szFullPath) & """")
            Catch ex As ComponentModel.Win32Exception
                Return False
            End Try
            pdDoc = New CAcroPDDoc(IO.Path.GetFullPath(szFullPath))
            CAcroApp.Docs.Remove(Me)
            CAcroApp.Docs.Add(Me)
            Return True
        End Function

        Public Function IsValid() As Boolean
            Return pdDoc IsNot Nothing
        End Function

        Public Function GetPDDoc() As Object
            Return pdDoc
        End Function

        Public Function GetAVPageView() As Object
            Return pageView
        End Function

        Public Function BringToFront() As Boolean
            Return True
        End Function

        Public Function SetTextSelection(ByVal iAcroPDTextSelect As Object) As Boolean
            Return True
        End Function
    End Class

    <Runtime.InteropServices.ProgId("AcroExch.AVDoc")>
    Public Class AcroAVDoc
        Inherits CAcroAVDoc
    End Class

    Public Class CAcroAVPageView
        Private page As Integer

        Public Function [GoTo](ByVal nPage As Integer) As Boolean
            page = nPage
            Return True
        End Function

        Public Function GetPageNum() As Integer
            Return page
        End Function
    End Class

    Public Class CAcroPDDoc
        Private ReadOnly file As String

        Friend Sub New(ByVal file As String)
            Me.file = file
        End Sub

        Public Function GetFileName() As String
            Return file
        End Function

        ''' <summary>Only the folder of the file (Location) is known.</summary>
        Public Function GetInfo(ByVal szInfoKey As String) As String
            Return If(szInfoKey = "Location", IO.Path.GetDirectoryName(file), "")
        End Function

        Public Function CreateTextSelect(ByVal nPage As Integer, ByVal iAcroRect As Object) As Object
            Return iAcroRect
        End Function
    End Class

    <Runtime.InteropServices.ProgId("AcroExch.Rect")>
    Public Class CAcroRect
        Public Property Left As Short
        Public Property Top As Short
        Public Property right As Short
        Public Property bottom As Short
    End Class

End Namespace
