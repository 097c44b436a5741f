Option Compare Text
Option Explicit On

Imports elvobex.manager.controls
Imports System.Text
Imports elvobex.lib
Imports System.Windows.Forms
Imports elvobex.manager.apps
Imports elvobex.manager.languages

Namespace apps

    ''' <summary>
    ''' Drives two cached Internet Explorer automation windows, myIE for general pages and myIEJuris
    ''' for pages under JurisDocBaseURL, and falls back to ShellExecute when IE use is off or no
    ''' window can be created. GetIESingleton is the only place windows are created. ResetIE drops a
    ''' cached window after an automation error so that the next forcing call builds a new one. The
    ''' Options flags URLUseIE, JurisUseIE, JurisSavePassword and JurisUseSSL choose each path.
    ''' </summary>
    Friend Class AppJuris
        Implements IApplication
        Implements IEventHandler
        Implements IBrowser

        ''' <summary>
        ''' Selects which of the two cached windows GetIESingleton and ResetIE work on.
        ''' </summary>
        Private Enum nfIETypeEnum
            nfIEInternet
            nfIEJuris
        End Enum

        Public Enum nfURLInfoEnum
            nfInfoURL
            nfInfoName
        End Enum
        Public Enum nfJurisInfoEnum
            nfInfoDocID
            nfInfoDBID
            nfInfoJurisName
        End Enum


        ''' <summary>
        ''' Cached windows shared by every method; Nothing means no live window is known, and the
        ''' next GetIESingleton call with bForceNew creates one.
        ''' </summary>
        Private myIE As SHDocVw.InternetExplorer
        Private myIEJuris As SHDocVw.InternetExplorer
        ''' <summary>
        ''' Set to True only when creating an IE instance fails, and never reset here, so from then
        ''' on GetIESingleton returns Nothing for both window kinds.
        ''' </summary>
        Private bUnconnectable As Boolean

        Private JurisLoginString As String

        ''' <summary>
        ''' Assigned only in HandleEvent; its Form owns the message boxes shown by OpenURL,
        ''' ShowInternet and ShowJuris, so those error paths need an event handled first.
        ''' </summary>
        Protected mm As MainManager
        Private Const JurisNewSystemBaseURL_Normal As String = "http://www.juris.de/jportal/portal/page/jurisw.psml"
        ''' <summary>
        ''' A non-blank Options.JurisDocPage overrides the built-in constant. OpenJurisNewSystemDoc
        ''' appends its query to this value, and DoJurisProxyLogin matches the current location
        ''' against it.
        ''' </summary>
        Public ReadOnly Property JurisDocBaseURL() As String
            Get
                If Not IsBlank(Options.JurisDocPage) Then
                    Return Options.JurisDocPage
                Else
                    Return JurisNewSystemBaseURL_Normal
                End If
            End Get
        End Property

        Public Sub HandleEvent(ByVal ev As NfEvent) Implements IEventHandler.HandleEvent
            mm = ev.MainManager
        End Sub

        ''' <summary>
        ''' Claims no process; IsDocSupported and GetTargetTypes likewise claim no document or
        ''' target type.
        ''' </summary>
        Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
            Return False
        End Function

        <NonGuiThread()> _
        Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
            Return False
        End Function

        Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
            ' Dim res(-1) yields a zero-length array, not Nothing.
            Dim res(-1) As Integer
            Return res
        End Function

        Public Function GetTargetTypeName( _
            ByVal targetType As GlobalDeclarations.TargetTypeEnum) _
            As String Implements IApplication.GetTargetTypeName

            ' Juris maps to the unknown-type name; any other value falls through and returns
            ' Nothing.
            Select Case targetType
                Case GlobalDeclarations.TargetTypeEnum.Juris
                    Return GlobalDeclarations.TargetTypeNameUnknown
            End Select

        End Function

        Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
            Dim juris As String
            ' DocPath wins when set, and Target is used only when DocPath is Nothing or empty; the
            ' chosen string goes to OpenJurisDoc as a document id.
            If String.IsNullOrEmpty(di.DocPath) Then
                juris = di.Target
            Else
                juris = di.DocPath
            End If
            Return OpenJurisDoc(juris)
        End Function
        ''' <summary>
        ''' Clearing the reference makes the next forcing GetIESingleton call create a new window
        ''' instead of reusing one whose connection failed.
        ''' </summary>
        Private Sub ResetIE(ByVal IE_Type As nfIETypeEnum)
            Select Case IE_Type
                Case AppJuris.nfIETypeEnum.nfIEInternet
                    myIE = Nothing
                Case AppJuris.nfIETypeEnum.nfIEJuris
                    myIEJuris = Nothing
            End Select
        End Sub

        ''' <summary>
        ''' Uses the cached IE window when Options.URLUseIE is set, otherwise ShellExecute. If no IE
        ''' window can be had, the user is warned, both URLUseIE and JurisUseIE are switched off,
        ''' and control jumps back to the ShellExecute path.
        ''' </summary>
        Public Function OpenURL(ByVal url As String) As Boolean
            If Options.URLUseIE Then GoTo UseIE

RetryWithDefault:
            ' With MSDN :ShellExecute we need to allow Foreground Windows for Elvobex
            Call WinAPI.AllowSetForegroundWindow(-1) ' ASFW_ANY = -1
            Dim progID As String = Nothing
            Dim DoWait As String = Nothing
            Dim bt As Integer = 0

            Dim retval As Long
            Dim success As Boolean
            Dim ex As System.ComponentModel.Win32Exception
            Dim code As Integer
            ' No owner window and no verb, so the default action for url runs; show command 1 is
            ' SW_SHOWNORMAL.
            retval = WinAPI.ShellExecute(bt, progID, url, DoWait, DoWait, 1)
            ' Read straight after the call; ShellExecute reports success with a value above 32, so
            ' 32 or less counts as failure and the code is turned into a system message through
            ' Win32Exception.
            code = Err.LastDllError
            If (retval <= 32) Then
                success = False
                ex = New System.ComponentModel.Win32Exception(code)
                AppServices.MsgBox2(mm.Form, ex.Message, MsgBoxStyle.Exclamation)
            Else
                success = True
            End If
            Return success

UseIE:
            Dim myNewIE As SHDocVw.InternetExplorer
            ' Forces a window to exist and brings it to front if it is visible; whether it is new
            ' does not matter here.
            myNewIE = GetIESingleton(AppJuris.nfIETypeEnum.nfIEInternet, True, False, True)
            If myNewIE Is Nothing Then
                AppServices.MsgBox2(mm.Form, GetString(951), MsgBoxStyle.Exclamation, GetString(949))
                GlobalDeclarations.Options.URLUseIE = False
                GlobalDeclarations.Options.JurisUseIE = False
                ' Both flags are cleared before the retry, so later document calls also go to the
                ' default browser instead of trying IE again.
                GoTo RetryWithDefault
            End If

            ' Any automation error from here drops the cached window through IEerror, and the
            ' function ends returning False.
            On Error GoTo IEerror
            myNewIE.Navigate(url)
            If Not myNewIE.Visible Then myNewIE.Visible = True
            Return True
IEerror:
            ResetIE(AppJuris.nfIETypeEnum.nfIEInternet)
        End Function

        ''' <summary>
        ''' Without IE, ShellExecute opens the address from GetString(960) with show command 10
        ''' (SW_SHOWDEFAULT), and the result is True whatever ShellExecute returns.
        ''' </summary>
        Public Function ShowInternet(ByVal bReload As Boolean) As Boolean

            Call WinAPI.AllowSetForegroundWindow(-1)

            Dim myNewIE As SHDocVw.InternetExplorer
            Dim bIsNew As Boolean

            If Not Options.URLUseIE Then
                WinAPI.ShellExecute(0, vbNullString, GetString(960), vbNullString, vbNullString, 10)
                Return True
            End If

            myNewIE = GetIESingleton(AppJuris.nfIETypeEnum.nfIEInternet, True, bIsNew, True)

            If myNewIE Is Nothing Then
                AppServices.MsgBox2(mm.Form, GetString(950), MsgBoxStyle.Exclamation, GetString(949))
                Return False
            End If

            On Error GoTo IEerror
            ' A reused window keeps its current page unless bReload is set; a newly created window
            ' always goes to the IE home page.
            If (bReload Or bIsNew) Then myNewIE.GoHome()
            Return True
IEerror:
            ResetIE(AppJuris.nfIETypeEnum.nfIEInternet)
        End Function

        Public Function ShowJuris(ByVal bReload As Boolean) As Boolean
            Dim bIsNew As Boolean

            If Options.JurisUseIE Then

                Dim myNewIEJuris As SHDocVw.InternetExplorer
                myNewIEJuris = GetIESingleton(AppJuris.nfIETypeEnum.nfIEJuris, True, bIsNew, True)

                If myNewIEJuris Is Nothing Then
                    AppServices.MsgBox2(mm.Form, GetString(950), MsgBoxStyle.Exclamation, GetString(949))
                    Return False
                End If

                ShowJuris = True

                ' A reused window without bReload is only activated, which GetIESingleton has
                ' already done, so no navigation follows.
                If Not bReload And Not bIsNew Then Return True

            Else
                ShowJuris = True
            End If

            ' Opens the start page; this result replaces the True assigned earlier.
            ShowJuris = OpenJurisDoc("")

        End Function
        ''' <summary>
        ''' Reads the location and title without creating or activating a window; when none is
        ''' cached it returns with every ByRef argument untouched.
        ''' </summary>
        Public Sub GetCurrentURLInfo( _
            ByRef url As String, _
            ByRef Title As String, _
            ByRef ErrMsg As String)

            If Not Options.URLUseIE Then
                ErrMsg = GetString(958)
                Return
            End If

            Dim myNewIE As SHDocVw.InternetExplorer
            myNewIE = GetIESingleton(AppJuris.nfIETypeEnum.nfIEInternet, False, False, False)
            If myNewIE Is Nothing Then Return

            ' If LocationName fails, url has already been set; the window is dropped and ErrMsg
            ' gets GetString(959).
            On Error GoTo IEerror
            url = myNewIE.LocationURL
            Title = myNewIE.LocationName
            Return
IEerror:
            ResetIE(AppJuris.nfIETypeEnum.nfIEInternet)
            ErrMsg = GetString(959)

        End Sub

        Public Sub GetCurrentJurisInfo( _
            ByRef DBID As String, _
            ByRef docId As String, _
            ByRef Title As String, _
            ByRef ErrMsg As String)

            GetCurrentJurisNewSystemInfo(DBID, docId, Title, ErrMsg)

        End Sub
        ''' <summary>
        ''' Never creates a window. ErrMsg is GetString(958) when IE is off, GetString(914) when the
        ''' URL is empty or has no usable doc.id, and GetString(959) when the window cannot be read;
        ''' with no cached window nothing is set.
        ''' </summary>
        Public Sub GetCurrentJurisNewSystemInfo( _
           ByRef DBID As String, _
           ByRef docId As String, _
           ByRef Title As String, _
           ByRef ErrMsg As String)

            Dim url As String
            If Not Options.JurisUseIE Then
                ErrMsg = GetString(958)
                Return
            End If
            Dim myNewIEJuris As SHDocVw.InternetExplorer
            myNewIEJuris = GetIESingleton(AppJuris.nfIETypeEnum.nfIEJuris, False, False, False)
            If myNewIEJuris Is Nothing Then Return

            Dim X, i As Long
            Dim temp As String


            On Error GoTo IEerror
            url = myNewIEJuris.LocationURL

            On Error GoTo holeerror
            If url = "" Then GoTo holeerror

            ' i lands on the first character after "doc.id=". The scan starts one past it, so the
            ' id has at least one character, and it stops at "%3A" in any case or at "&". Example:
            ' "p?doc.id=AB%3Ax" gives i=10, the scan stops at X=12, and docId is "AB".
            i = InStr(1, url, "doc.id=")
            If i >= 1 Then
                i += 7
                For X = (i + 1) To Len(url)
                    If X + 2 <= Len(url) Then
                        If UCase(Mid(url, CInt(X), 3)) = "%3A" Then Exit For
                    End If
                    If Mid(url, CInt(X), 1) = "&" Then Exit For
                Next X

                ' When neither stop sequence occurs, the loop leaves X at Len(url)+1 and the id
                ' runs to the end of the URL.
                If X <= Len(url) + 1 Then
                    If X - i > 0 Then
                        docId = Mid$(url, CInt(i), CInt(X - i))
                        ' DBID is always cleared; only docId and Title are derived.
                        DBID = ""
                        Title = ""

                        On Error GoTo IEerror
                        temp = myNewIEJuris.LocationName
                        On Error GoTo holeerror
                        ' An empty page title still counts as success: docId is kept, Title stays
                        ' empty and ErrMsg is not set.
                        If temp = "" Then Exit Sub
                        ' Title is the trimmed text after the first colon, so "Doc: Some Title"
                        ' gives "Some Title"; with no colon, or a colon in last place, Title stays
                        ' empty.
                        X = InStr(1, temp, ":")
                        If X > 0 And X < Len(temp) Then
                            On Error Resume Next
                            Title = Trim(Mid(temp, CInt(X + 1), CInt(Len(temp) - X)))
                            On Error GoTo holeerror
                        End If
                        Exit Sub
                    End If
                End If
            End If
' Reached both by jumps for an empty or unparsable URL and by falling through when "doc.id=" is
' absent.
holeerror:
            ErrMsg = GetString(914)
            Exit Sub

IEerror:
            ResetIE(AppJuris.nfIETypeEnum.nfIEJuris)
            ErrMsg = GetString(959)


        End Sub

        ' Gibt den Zeiger auf ein bestimmtes IE zurück
        '  - Wenn das Fenster existiert, ggf. aktivieren
        '  - Wenn keine gültige Referenz existiert, dann neu erzeugen
        '
        Private Function GetIESingleton(ByVal IE_Type As nfIETypeEnum, ByVal bActivate As Boolean, _
            ByRef bIsNew As Boolean, ByVal bForceNew As Boolean) As SHDocVw.InternetExplorer
            ' bIsNew reports whether this call created the window; bForceNew allows creation when
            ' none is cached; bActivate brings a visible window to front.
            bIsNew = False

            If bUnconnectable Then Return Nothing

            Dim myCurrIE As SHDocVw.InternetExplorer

            Select Case IE_Type
                Case AppJuris.nfIETypeEnum.nfIEInternet
                    myCurrIE = myIE
                Case AppJuris.nfIETypeEnum.nfIEJuris
                    myCurrIE = myIEJuris
            End Select

            On Error GoTo VerbindungVerloren

            ' Reading Busy probes the cached object; if it no longer answers, the handler clears
            ' it and resumes at NeueVerbindung, which treats it like a missing window.
            If myCurrIE IsNot Nothing Then
                Dim bBusy As Boolean = myCurrIE.Busy
            End If

NeueVerbindung:

            ' Without bForceNew a missing or dead window gives Nothing, and the cached field is
            ' not written.
            If myCurrIE Is Nothing And Not bForceNew Then Return Nothing

            On Error GoTo nichtverfügbar

            If myCurrIE Is Nothing Then
                ' If creation fails, nichtverfügbar stores Nothing in the field and sets
                ' bUnconnectable.
                myCurrIE = DirectCast(CreateObject("InternetExplorer.Application"), SHDocVw.InternetExplorer)
                bIsNew = True
            End If

            If bActivate Then
                ' Only a visible window is brought to front; a new window stays hidden until a
                ' caller sets Visible.
                If myCurrIE.Visible Then
                    Util.bringToFront(CType(myCurrIE.HWND, IntPtr))
                End If
            End If

RueckgabeZuweisung:

            ' Writing back caches a newly created window for later calls.
            Select Case IE_Type
                Case AppJuris.nfIETypeEnum.nfIEInternet
                    myIE = myCurrIE
                Case AppJuris.nfIETypeEnum.nfIEJuris
                    myIEJuris = myCurrIE
            End Select

            GetIESingleton = myCurrIE
            Exit Function

VerbindungVerloren:
            myCurrIE = Nothing
            Resume NeueVerbindung

nichtverfügbar:
            myCurrIE = Nothing
            bUnconnectable = True
            Resume RueckgabeZuweisung

        End Function
        ''' <summary>
        ''' Posts Data to url as an ASCII-encoded body, with characters outside ASCII becoming '?'.
        ''' The urlencoded Content-Type line comes first, followed by headerData, and Frame names
        ''' the target frame.
        ''' </summary>
        Public Function PostData(ByVal Browser As SHDocVw.WebBrowser, _
          ByVal url As String, _
          ByVal Data As String, _
          Optional ByVal Frame As String = "", _
          Optional ByVal headerData As String = "")

            Dim header As String
            Dim byteArray() As Byte

            header = "Content-Type: application/x-www-form-urlencoded" & vbCrLf & headerData
            byteArray = Encoding.ASCII.GetBytes(Data)
            Browser.Navigate(url, 0, Frame, byteArray, header)

        End Function

        ''' <summary>
        ''' An empty JurisDoc requests the start page.
        ''' </summary>
        Public Function OpenJurisDoc(ByVal JurisDoc As String) As Boolean

            OpenJurisDoc = OpenJurisNewSystemDoc(JurisDoc)

        End Function

        Public Function OpenJurisNewSystemDoc(ByVal JurisDoc As String) As Boolean
            Dim his As String

            Dim url As String
            Dim JurisLogin As String
            Dim JurisPassword As String

            JurisLogin = Options.JurisLogin
            JurisPassword = Options.JurisPassword

            ' An id such as "XYZ" gives base?doc.id=XYZ&showdoccase=1. With no id, his stays
            ' Nothing, which compares equal to "", so the start page with ?username= and
            ' JurisLogin is used.
            If Len(JurisDoc) > 0 Then
                his = "doc.id=%JurisDoc&showdoccase=1"
                his = Replace(his, "%JurisDoc", JurisDoc)
            End If

            If his <> "" Then
                url = String.Concat(JurisDocBaseURL, "?", his)
            Else
                url = String.Concat(JurisDocBaseURL, "?username=", JurisLogin)
            End If
            ' Every "http:" is rewritten to "https:", including one taken from JurisDocPage.
            If Options.JurisUseSSL Then
                url = url.Replace("http:", "https:")
            End If

            If Not Options.JurisUseIE Then
            Else
                GoTo UseMSIE
            End If
UseDefault:


            Trace.WriteLine("Opening Juris Page with default browser: " & url)
            OpenJurisNewSystemDoc = OpenURL(url)
            ' A start-page request reports success even if OpenURL failed; a document request
            ' returns OpenURL's result.
            If JurisDoc = "" Then OpenJurisNewSystemDoc = True

            Exit Function

' **********************************************
' Wenn erstmals eingesetzt, dann starten wir
' - sofern nur die Startseite angefordert ist - 
' die Proxy-Login-Seite, die in Javascript
' die Rechneradresse und das Passwort ermittelt
' und dann das Site-Passwort nachschiebt
' **********************************************
UseMSIE:
            Dim myNewIEJuris As SHDocVw.InternetExplorer
            Dim IEJurisFrame As SHDocVw.InternetExplorer
            myNewIEJuris = GetIESingleton(AppJuris.nfIETypeEnum.nfIEJuris, True, False, True)
            ' With no IE window available, the default browser path is used instead.
            If myNewIEJuris Is Nothing Then GoTo UseDefault
            On Error Resume Next
            On Error GoTo 0
            IEJurisFrame = myNewIEJuris

            On Error GoTo IEerror

            ' For a start-page request, the function returns True after the proxy login without
            ' navigating to url.
            If Not IsBlank(Options.JurisProxyLoginPage) Then
                Trace.WriteLine("Juris: Proxy auto-login URL available")
                DoJurisProxyLogin(IEJurisFrame)
                If IsBlank(JurisDoc) Then Return True
            End If

            Trace.WriteLine("Opening Juris Page with IE Browser: " & url)

            myNewIEJuris.Navigate(url)
            If Not myNewIEJuris.Visible Then myNewIEJuris.Visible = True

            If Not IsBlank(Options.JurisProxyLoginPage) Then
                ' Blocks the thread, yielding with Sleep(0), until the document page reports
                ' READYSTATE_COMPLETE.
                Do
                    System.Threading.Thread.Sleep(0)
                Loop While (myNewIEJuris.ReadyState <> SHDocVw.tagREADYSTATE.READYSTATE_COMPLETE)
                Trace.WriteLine("Juris: Proxy-Login - loaded page: " + myNewIEJuris.LocationURL)

            End If

            ' If the login redirect is not showing yet, the check repeats while the page loads,
            ' pumping messages with DoEvents, until a form is posted or loading completes.
            If Options.JurisSavePassword Then
                Trace.WriteLine("Juris: Password is available")
                ' Warten, bis die aktive Seite vermutlich das Anmeldeformular ist
                If Not CheckForJurisNewSystemLoginPage(IEJurisFrame, JurisLogin, JurisPassword, url) Then
                    Do While (IEJurisFrame.ReadyState <> SHDocVw.tagREADYSTATE.READYSTATE_COMPLETE)
                        If CheckForJurisNewSystemLoginPage(IEJurisFrame, JurisLogin, JurisPassword, url) Then
                            Exit Do
                        End If
                        Windows.Forms.Application.DoEvents()
                    Loop
                End If
            End If
            On Error GoTo 0
            OpenJurisNewSystemDoc = True
            Exit Function
' Any automation error drops the Juris window and returns False, even after navigation has
' started.
IEerror:
            ResetIE(AppJuris.nfIETypeEnum.nfIEJuris)
            Exit Function
        End Function

        ''' <summary>
        ''' Returns True without navigating when the location already contains JurisDocBaseURL,
        ''' compared in upper case. Otherwise it loads JurisProxyLoginPage, shows the window, blocks
        ''' until loading completes and traces the elapsed GetTickCount milliseconds. Errors return
        ''' False, which OpenJurisNewSystemDoc ignores.
        ''' </summary>
        Public Function DoJurisProxyLogin(ByVal IEJurisFrame As SHDocVw.InternetExplorer)
            On Error GoTo autoerror

            Dim url As String
            Dim TickCount As Long

            url = IEJurisFrame.LocationURL
            Trace.WriteLine("Juris: Current URL is: " + url)
            Trace.WriteLine("Juris: Trying to match: " + JurisDocBaseURL)
            If (Not IsBlank(url)) AndAlso url.ToUpper.Contains(JurisDocBaseURL.ToUpper) Then
                Trace.WriteLine("Juris: Match successful")
                Return True
            End If
            Trace.WriteLine("Juris: Match not successful")

            IEJurisFrame.Navigate(GlobalDeclarations.Options.JurisProxyLoginPage)
            TickCount = GetTickCount()

            If Not IEJurisFrame.Visible Then IEJurisFrame.Visible = True

            Do
                System.Threading.Thread.Sleep(0)
            Loop While (IEJurisFrame.ReadyState <> SHDocVw.tagREADYSTATE.READYSTATE_COMPLETE)

            Trace.WriteLine("Juris: Navigated to auto login page in " & CStr(GetTickCount - TickCount) & " ms: " & Options.JurisProxyLoginPage)

            Return True

autoerror:

            Return False

        End Function
        ''' <summary>
        ''' A location containing "home.psml" counts as the login redirect. The window then loads
        ''' Resources\LoadJuris.htm from the application folder and points the "login" form at
        ''' DocURL. It fills username, and password when JurisSavePassword is set, then submits.
        ''' Only a submit returns True.
        ''' </summary>
        Public Function CheckForJurisNewSystemLoginPage(ByVal IEJurisFrame As SHDocVw.InternetExplorer, _
            ByVal JurisLogin As String, ByVal JurisPassword As String, ByVal DocURL As String) As Boolean
            On Error GoTo autoerror

            Dim url As String
            Dim doc As mshtml.HTMLDocument
            Dim form As mshtml.HTMLFormElement
            Dim field As mshtml.HTMLInputTextElement

            url = IEJurisFrame.LocationURL
            Trace.WriteLine("Juris URL is: " + url)

            If InStr(1, url, "home.psml", CompareMethod.Text) <> 0 Then
                Trace.WriteLine("DEROUTED! - Juris Login required, will post password")

                IEJurisFrame.Navigate(System.IO.Path.Combine(AppServices.GetAppFolder, "Resources\LoadJuris.htm"))

                Do
                    System.Threading.Thread.Sleep(0)
                Loop While (IEJurisFrame.ReadyState <> SHDocVw.tagREADYSTATE.READYSTATE_COMPLETE)

                doc = CType(IEJurisFrame.Document, mshtml.HTMLDocument)
                If doc Is Nothing Then Return False
                form = CType(doc.forms.item("login"), mshtml.HTMLFormElement)
                If form Is Nothing Then Return False
                form.action = DocURL

                field = CType(form.elements("username"), mshtml.HTMLInputTextElement)
                If field Is Nothing Then Return False
                field.value = JurisLogin

                If Options.JurisSavePassword Then
                    field = CType(form.elements("password"), mshtml.HTMLInputTextElement)
                    If field Is Nothing Then Return False
                    field.value = JurisPassword
                End If

                form.submit()

                Return True
            End If
            Trace.WriteLine("Already logged into Juris system - Password will not be posted again.")
autoerror:

            Return False

        End Function

        Public Function CopyToFileSystem(di As DocInfoManagerBase, targetPath As String, pathIncludesFileName As Boolean, move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem
            Throw New System.NotImplementedException()
        End Function

        Public Function DeleteDocument(di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
            Throw New System.NotImplementedException()
        End Function

        Public Function GetDocName(di As DocInfoManagerBase) As String Implements IBrowser.GetDocName

        End Function

        ''' <summary>
        ''' Documents handled here open on the web, use an inline icon and count as remote.
        ''' </summary>
        Public ReadOnly Property DefaultAction(di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
            Get
                Return DocSource.web
            End Get
        End Property

        Public ReadOnly Property IconSource(di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
            Get
                Return DocSource.inline
            End Get
        End Property

        Public ReadOnly Property IsRemote As Boolean Implements IBrowser.IsRemote
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Locating a document reopens it through Open.
        ''' </summary>
        Public Function LocateInBrowser(di As DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser
            Return Open(di)
        End Function
    End Class

End Namespace
