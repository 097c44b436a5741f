' Stand-in for Internet Explorer (the SHDocVw library, and CreateObject("InternetExplorer.Application")).
' There is no browser to drive here: navigating hands the address to the desktop's browser
' (xdg-open) and keeps it as the location. A page is loaded at once, in no window, and has no
' document to script.
Namespace SHDocVw

    Public Enum tagREADYSTATE
        READYSTATE_UNINITIALIZED = 0
        READYSTATE_COMPLETE = 4
    End Enum

    Public Class WebBrowser
        Public Property Visible As Boolean
        Public ReadOnly Property LocationURL As String = ""

        Public Sub Navigate(ByVal URL As String, Optional ByVal Flags As Object = Nothing, Optional ByVal TargetFrameName As Object = Nothing,
                            Optional ByVal PostData As Object = Nothing, Optional ByVal Headers As Object = Nothing)
            _LocationURL = URL
            Process.Start("xdg-open", """" & URL & """")
        End Sub
    End Class

    <Runtime.InteropServices.ProgId("InternetExplorer.Application")>
    Public Class InternetExplorer
        Inherits WebBrowser

        Public ReadOnly Property HWND As Integer
        Public ReadOnly Property Busy As Boolean
        Public ReadOnly Property ReadyState As tagREADYSTATE = tagREADYSTATE.READYSTATE_COMPLETE
        Public ReadOnly Property Document As Object

        Public ReadOnly Property LocationName As String
            Get
                Return LocationURL
            End Get
        End Property

        ''' <summary>There is no home page to go to.</summary>
        Public Sub GoHome()
        End Sub
    End Class

End Namespace
