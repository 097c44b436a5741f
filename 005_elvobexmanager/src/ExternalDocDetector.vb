' Tracks the foreground window of other processes, its title and, for MDI applications, the title
' of the top document window. This data lives in shared fields that every instance updates under
' one class-wide lock. GetWindowFilter turns the foreground process or window title into a file
' filter pattern. GetAppInterface picks the IApplication that handles a given process by searching
' the document applications, then the provider browsers, and falling back to the default app.
' HandleEvent stores the MainManager on StartApp and clears the tracked window state on StartDB.
Option Compare Text
Option Explicit On 

Imports System.IO
Imports System.Diagnostics.Process
Imports elvobex.lib
Imports elvobex.manager.apps
Imports elvobex.manager.controls

Class ExternalDocDetector
    Protected mm As MainManager
    Protected DocOps As DocOperations

    ''' <summary>
    ''' Shared across all instances; written only by RetrieveActiveWindowInfos under ClassLockObj
    ''' and cleared on StartDB.
    ''' </summary>
    Protected Shared MyLastActiveWindow As IntPtr
    Protected Shared MyLastActiveWindowTitle As String
    Protected Shared MyLastActiveMDIWindowTitle As String

    Protected Shared ClassLockObj As New Object

    Function GetWindowFilter(ByVal hWnd As IntPtr) As String
        hWnd = WinAPI.GetForegroundWindow

        Dim lpdwProcessId As Integer
        WinAPI.GetWindowThreadProcessId(hWnd, lpdwProcessId)
        Dim objProcess As Process
        Try
            objProcess = System.Diagnostics.Process.GetProcessById(lpdwProcessId)
        Catch ex As Exception
            Return Nothing
        End Try
        ' Known applications get fixed extension patterns; for any other process the window title
        ' is split on spaces into a semicolon-separated list.
        Select Case objProcess.ProcessName.ToLower
            Case "excel" : Return "*.xls"
            Case "winword" : Return "*.doc;*.rtf"
            Case "acrobat", "acroread" : Return "*.pdf"
            Case Else
                RetrieveActiveWindowInfos(False)
                ' The MDI document title is preferred when one was found, since it names the
                ' active document rather than the application frame.
                If LastActiveMDIWindowTitle = "" Then
                    Return Util.RemoveNonCharacters(LastActiveWindowTitle).Replace(" ", ";")
                Else
                    Return Util.RemoveNonCharacters(LastActiveMDIWindowTitle).Replace(" ", ";")
                End If
        End Select
    End Function

    Protected Sub RetrieveActiveWindowInfos(ByRef windowTitleChanged As Boolean)
        SyncLock ClassLockObj
            windowTitleChanged = False
            Dim newWindow As IntPtr = WinAPI.GetForegroundWindow
            Dim lpdwProcessId As Integer
            WinAPI.GetWindowThreadProcessId(newWindow, lpdwProcessId)
            ' Windows belonging to this process are ignored, so switching to the manager itself
            ' keeps the previously tracked window.
            If lpdwProcessId <> GetCurrentProcess.Id Then
                Dim newWindowTitle As String = Util.GetWindowTitle(newWindow)
                If Not newWindow.Equals(MyLastActiveWindow) OrElse
                        newWindowTitle <> MyLastActiveWindowTitle Then

                    Dim winClass As String
                    winClass = Util.GetWindowClass(newWindow)
                    ' Windows of class "DV2ControlHost" are skipped even when they have focus, so
                    ' they never replace the tracked window.
                    If Not winClass.Equals("DV2ControlHost") Then
                        MyLastActiveWindow = newWindow
                        MyLastActiveWindowTitle = newWindowTitle
                        MyLastActiveMDIWindowTitle = ""
                        windowTitleChanged = True
                    End If
                End If
            End If

            ' The MDI lookup runs only after a change, so an unchanged window keeps its earlier
            ' document title; the Return also releases the lock.
            If Not windowTitleChanged Then Return

            Dim hWndMDIClient As New IntPtr(WinAPI.FindWindowEx(newWindow.ToInt32, 0, "MDIClient", Nothing))
            If Not hWndMDIClient.Equals(IntPtr.Zero) Then
                Dim hWndWorkspace As IntPtr
                ' An "EzMdiContainer" nested inside the MDI client is used as the document parent
                ' when present.
                hWndWorkspace = New IntPtr(WinAPI.FindWindowEx(hWndMDIClient.ToInt32, 0, "EzMdiContainer", Nothing))
                If Not hWndWorkspace.Equals(IntPtr.Zero) Then
                    hWndMDIClient = hWndWorkspace
                End If

                Dim hWndActiveDoc As IntPtr
                hWndActiveDoc = WinAPI.GetTopWindow(hWndMDIClient)
                If Not hWndActiveDoc.Equals(IntPtr.Zero) Then
                    Dim activeDocText As String
                    activeDocText = Util.GetWindowTitle(hWndActiveDoc)
                    MyLastActiveMDIWindowTitle = activeDocText
                End If
            End If
        End SyncLock
    End Sub

    Friend Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
                DocOps = mm.DocOperations

            Case NfEvent.EventTypeEnum.StartDB
                MyLastActiveWindow = IntPtr.Zero
                MyLastActiveWindowTitle = ""
                MyLastActiveMDIWindowTitle = ""
            Case NfEvent.EventTypeEnum.FinishDB
            Case NfEvent.EventTypeEnum.FinishApp
        End Select
    End Sub

    Protected Function GetAppInterfaceByProcName(ByVal processName As String,
                    ByVal dict As System.Collections.IDictionary) As IApplication
        Dim en As IDictionaryEnumerator = dict.GetEnumerator
        Dim de As DictionaryEntry
        Dim app As IApplication
        ' Returns the first application whose IsAppSupported accepts the name, in the dictionary's
        ' enumeration order, and Nothing when none does.
        While en.MoveNext()
            de = CType(en.Current, DictionaryEntry)
            app = CType(de.Value, IApplication)
            If CType(app, IProcess).IsAppSupported(processName) Then
                Return app
            End If
        End While
    End Function

    ''' <summary>
    ''' Returns the right provider for the current process
    ''' </summary>
    Public Function GetAppInterface(ByVal processObj As Process) As IApplication
        Dim defaultApp As IApplication = DocOps.DefaultApp
        If processObj Is Nothing Then Return defaultApp

        Dim processName As String = CStr(GetProcessName(processObj))
        If processName.Equals("acrobat.exe") AndAlso NormDebug Then System.Diagnostics.Debugger.Break()

        ' Document applications take precedence over provider browsers when both claim the same
        ' process name.
        Dim app As IApplication = GetAppInterfaceByProcName(processName, DocOps.DocApplications)

        If app Is Nothing Then app = GetAppInterfaceByProcName(processName, DocOps.ProviderBrowsers)
        If app IsNot Nothing Then Return app

        Return DocOps.DefaultApp
    End Function

    Public Shared Function GetProcessName(ByVal procObj As System.Diagnostics.Process)
        Dim ms As String

        Try
            ' Normally yields the executable file name with its extension, such as "excel.exe";
            ' when reading MainModule throws, it falls back to ProcessName, which has no
            ' extension.
            ms = New FileInfo(procObj.MainModule.FileName).Name
        Catch ex As Exception
            ms = procObj.ProcessName
        End Try

        Return ms
    End Function

    Public Shared ReadOnly Property LastActiveWindow() As IntPtr
        Get
            Return MyLastActiveWindow
        End Get
    End Property

    Public Shared ReadOnly Property LastActiveWindowTitle() As String
        Get
            Return MyLastActiveWindowTitle
        End Get
    End Property

    Public Shared ReadOnly Property LastActiveMDIWindowTitle() As String
        Get
            Return MyLastActiveMDIWindowTitle
        End Get
    End Property
End Class
