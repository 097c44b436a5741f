' Opens PDF documents in Acrobat or in a separate PDF viewer, jumps to a page, named destination
' or annotation target, and reads back which document Acrobat has active. Open chooses the route.
' A viewer that is already running gets the document over DDE through OpenByElvobex. Annotation
' targets go through Acrobat COM in OpenByCOM. Anything else is launched through the shell and
' then steered over DDE by the viewer or by OpenByDDE. Target strings are parsed by ToPage and
' ParseAnnotTarget into AcroTargetInfo with zero-based pages, and registry lookups and the Acrobat
' check are cached, so later calls skip the lookup. Option Compare Text makes "=", "<>" and the
' StrComp calls compare strings case-insensitively.
Option Compare Text

Imports System.IO
Imports Microsoft.Win32
Imports NDde.Client
Imports elvobex.[lib]
Imports elvobex.[lib].WinAPI
Imports elvobex.manager.GlobalDeclarations
Imports elvobex.manager.controls

Namespace apps

    Friend Class AppAcrobat
        Implements IApplication
        Implements IEventHandler

        ''' <summary>
        ''' Cache for IsAcrobatInstalled. Once CheckedForAcrobat is True, the stored answer is
        ''' returned for the rest of this instance's life, whether it was positive or negative.
        ''' </summary>
        Dim CheckedForAcrobat As Boolean
        Dim AcrobatInstalled As Boolean

        ''' <summary>
        ''' Set only by HandleEvent. Open and OpenByDDE use its Form as the owner of their message
        ''' boxes, so an event carrying a MainManager must arrive before those error paths run.
        ''' </summary>
        Protected mm As MainManager

        Public Enum ViewerEnum
            Unknown
            Acrobat
            Elvobex
        End Enum

        ''' <summary>
        ''' Wraps a non-blank docPath in double quotes so a path with spaces reaches the viewer as
        ''' one argument. A blank docPath is passed as it is, so the viewer starts without a
        ''' document.
        ''' </summary>
        Public Shared Sub LaunchPdfViewer(Optional ByVal docPath As String = Nothing)
            Dim path As String = GetPdfViewerPath()
            If Not Util.IsBlank(docPath) Then
                docPath = """" & docPath & """"
            End If
            WinAPI.ShellExecute(0, Nothing, path, docPath, Nothing, WinAPI.SW_SHOWDEFAULT)
        End Sub

        ''' <summary>
        ''' Done starting as True means the lookup has not run yet. After the first call it is
        ''' False, so later calls return viewerPath without reading the registry. If that first
        ''' lookup found no existing file, viewerPath stays Nothing for the life of the process.
        ''' </summary>
        Public Shared Function GetPdfViewerPath() As String
            Static Done As Boolean = True
            Static viewerPath As String
            Dim exe As String

            If Done Then
                Done = False
                Dim rk As RegistryKey
                Try
                    ' The default value of an App Paths key holds the full executable path. A
                    ' missing key gives Nothing for rk, GetValue then throws, the empty Catch
                    ' swallows it, and exe stays Nothing.
                    rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\nfpdf.exe")
                    exe = CStr(rk.GetValue(Nothing))
                Catch ex As Exception
                End Try
                ' The second App Paths name is tried only when the first gave a blank result.
                If Util.IsBlank(exe) Then
                    Try
                        rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\NFPDFViewer.exe")
                        exe = CStr(rk.GetValue(Nothing))
                    Catch ex As Exception
                    End Try
                End If
                ' File.Exists returns False for Nothing, so a missing registry entry also ends
                ' here with Nothing.
                If Not IO.File.Exists(exe) Then
                    Return Nothing
                End If
                viewerPath = exe
            End If

            Return viewerPath
        End Function

        ''' <summary>
        ''' Parsed form of a target string. Page is a zero-based page index, Dest is a named
        ''' destination, and Guid is compared against an annotation's name in GotoAnnot.
        ''' </summary>
        Public Class AcroTargetInfo
            Public Page As Integer
            Public Dest As String
            Public Guid As String
        End Class

        ''' <summary>
        ''' Done is cleared only after a version has been built, so only a successful result is
        ''' cached. While Acrobat.exe has no App Paths entry, or its file has no readable version
        ''' info, each call repeats the lookup and returns Nothing.
        ''' </summary>
        Public Shared Function GetAcroAppVersion() As Version
            Static Done As Boolean = True
            Static rv As Version
            Dim exe As String

            If Not Done Then
                Return rv
            End If

            Dim rk As RegistryKey
            Try
                rk = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Acrobat.exe")
                exe = CStr(rk.GetValue(Nothing))
            Catch ex As Exception
            Finally
                ' The key is closed even when GetValue throws.
                If rk IsNot Nothing Then rk.Close()
            End Try

            If Not IO.File.Exists(exe) Then
                Exit Function
            End If

            Dim fi As FileVersionInfo
            Try
                fi = FileVersionInfo.GetVersionInfo(exe)
            Catch ex As Exception
            End Try

            If fi Is Nothing Then
                Exit Function
            End If

            ' Built from the four numeric parts of the executable's file version, for example
            ' major 11, minor 0, build 23 and private 0 give 11.0.23.0.
            rv = New Version(fi.FileMajorPart, fi.FileMinorPart, fi.FileBuildPart, fi.FilePrivatePart)

            Done = False

            Return rv
        End Function

        'When the parameter \P is specified to jump to a page, acroread does not return the entire parameter.
        'Instead of /P5/ it only gives 5. That's the reason why the digits are parsed here.
        Private Function ToPage(ByVal str As String) As Integer
            ' Keeps only the digit characters, caps them at 7 digits and converts from a 1-based
            ' page number to a zero-based index. For example "/P5/" gives "5", then 5, then 4. An
            ' input without digits gives Val("") = 0 and stays 0, so it lands on the same index as
            ' page 1.
            Dim i As Integer
            Dim c As String
            Dim rstr As String

            For i = 1 To Len(str)
                c = Mid(str, i, 1)
                If c >= "0" And c <= "9" Then
                    rstr = rstr & c
                End If
            Next

            ' Seven digits allow at most 9,999,999, which keeps CInt inside the Integer range.
            If Len(rstr) > 7 Then
                rstr = Left(rstr, 7)
            End If

            ToPage = CInt(Val(rstr))

            ' Only positive values are decremented, so the result is never negative.
            If ToPage > 0 Then
                ToPage = ToPage - 1
            End If
        End Function

        ''' <summary>
        ''' The local i is never assigned, so the only non-Nothing result is the text "0", returned
        ''' for tt_Seite when Acrobat is installed. The first call may attach to or start Acrobat
        ''' through IsAcrobatInstalled.
        ''' </summary>
        Public Function CreateTarget(ByVal targetType As Integer) As String
            Dim rs As String
            Dim i As Integer

            If targetType = TargetTypeEnum.tt_Seite AndAlso IsAcrobatInstalled() Then
                If targetType = TargetTypeEnum.tt_Seite Then
                    rs = CStr(i)
                End If
            End If
            Return rs
        End Function

        ''' <summary>
        ''' Maps the three target types listed by GetTargetTypes to their display names. Any other
        ''' value returns Nothing.
        ''' </summary>
        Public Function GetTargetTypeName(ByVal targetType As TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
            Dim res As String = Nothing
            Select Case targetType
                Case TargetTypeEnum.tt_Annotation
                    res = TargetTypeNameAnnot
                Case TargetTypeEnum.tt_Seite
                    res = TargetTypeNameSeite
                Case TargetTypeEnum.tt_Ziel
                    res = TargetTypeNameZiel
            End Select
            Return res
        End Function

        ''' <summary>
        ''' Lists the targets in the order page, named destination, annotation.
        ''' </summary>
        Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
            Dim res() As Integer = {TargetTypeEnum.tt_Seite, TargetTypeEnum.tt_Ziel, TargetTypeEnum.tt_Annotation}
            Return res
        End Function

        ''' <summary>
        ''' Keeps the most recent non-null MainManager. Events without one leave the previous value
        ''' in place.
        ''' </summary>
        Public Sub HandleEvent(ByVal ev As NfEvent) Implements IEventHandler.HandleEvent
            If ev.MainManager IsNot Nothing Then
                mm = ev.MainManager
            End If
        End Sub

        ''' <summary>
        ''' The name must include the ".exe" suffix to match. ToLower makes the match
        ''' case-insensitive.
        ''' </summary>
        Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
            Dim pn As String = processName.ToLower
            Return pn.Equals("acrobat.exe") OrElse pn.Equals("acroread.exe")
        End Function

        ''' <summary>
        ''' Finds the annotation whose name equals ai.Guid through the document's JavaScript object
        ''' and copies its page into ai.Page. If the annotation has text, its popupOpen is flipped
        ''' and set back, so its final state is unchanged. For text markup annotations it also
        ''' selects the marked area. The method returns quietly whenever the JavaScript object, the
        ''' annotations or the match cannot be found.
        ''' </summary>
        Protected Sub GotoAnnot(ByVal acroAvDoc As Acrobat.CAcroAVDoc, ByVal ai As AcroTargetInfo)
            Dim annot As JSAnnotDispatchWrapper
            Dim JSDoc As JSDocDispatchWrapper
            Dim acroPdDoc As Acrobat.CAcroPDDoc
            ' Static, so the last text selection object stays referenced after the method returns
            ' and between calls.
            Static selection As Object
            acroPdDoc = acroAvDoc.GetPDDoc
            JSDoc = GetJSDoc(acroPdDoc)
            If JSDoc Is Nothing Then
                Exit Sub
            End If
            Dim annots() As JSAnnotDispatchWrapper
            Dim foundIt As Boolean
            Dim startTimerMs As Long
            startTimerMs = Util.GetTickCount()

            ' The first pass queries at once. Each later pass waits 300 ms first, and polling
            ' stops as soon as a non-null list arrives or more than 5000 ms have passed since the
            ' start.
            Dim retryIfNullAnnots As Boolean
            retryIfNullAnnots = True

            Do
                If retryIfNullAnnots = False Then
                    Sleep(300)
                End If
                annots = JSDoc.getAnnots(JSDocDispatchWrapper.SortByEnum.ANSB_None, JSDocDispatchWrapper.FilterByEnum.ANFB_ShouldNone, ai.Page, False)
                retryIfNullAnnots = False
            Loop Until (annots IsNot Nothing) OrElse (Util.GetTickCount - startTimerMs > 5000)

            ' When the target page yields nothing, the list is fetched once more with page
            ' argument -1. The page of the match found there replaces ai.Page below.
            If (annots Is Nothing) OrElse (annots.Length = 0) Then
                annots = JSDoc.getAnnots(JSDocDispatchWrapper.SortByEnum.ANSB_None, JSDocDispatchWrapper.FilterByEnum.ANFB_ShouldNone, -1, False)
            End If

            If annots Is Nothing Then
                Exit Sub
            End If

            If annots.Length = 0 Then
                Exit Sub
            End If

            For Each annot In annots
                ' Passing False for ignoreCase makes this comparison case-sensitive even though
                ' Option Compare Text is in effect.
                If String.Compare(annot.name, ai.Guid, False) = 0 Then
                    ' The page stored here is the one CreateTextSelect uses below, which overrides
                    ' the page that was parsed from the target.
                    ai.Page = annot.page
                    foundIt = True
                    Exit For
                End If
            Next

            If Not foundIt Then
                Exit Sub
            End If

            ' The dirty flag is saved and restored around the popup toggle so the toggle does not
            ' leave the document marked as changed.
            Dim wasDirty As Boolean
            wasDirty = JSDoc.dirty

            Dim isOpen As Boolean
            ' Only annotations whose contents are not blank get the popup toggle.
            If Not Trim(annot.contents) = "" Then
                isOpen = annot.popupOpen
                annot.popupOpen = Not isOpen
                annot.popupOpen = isOpen
            End If

            JSDoc.dirty = wasDirty

            'Create a text selection containing the annotation.
            'It would be nicer if a text cursor is created for simple text annotations such as
            '/Highlight, /Underline instead of creating a text selection.

            Try
                Dim s As String = annot.type
                s = If(s, "")
                s = s.ToLower
                ' Only these four text markup types get a text selection. Any other type ends
                ' after the popup step.
                If s = "highlight" Or s = "squiggly" Or s = "strikeout" Or s = "underline" Then
                    Dim ar As Acrobat.CAcroRect
                    ar = annot.rect
                    ' For rectangles taller than 10 units the bottom edge is raised by 10. For
                    ' example, Top 500 and bottom 480 become Top 500 and bottom 490, while a
                    ' rectangle 8 units tall is left unchanged.
                    If ar.Top - ar.bottom > 10 Then
                        ar.bottom += 10S
                    End If
                    selection = acroPdDoc.CreateTextSelect(ai.Page, ar)
                    acroAvDoc.SetTextSelection(selection)
                End If
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Returns False when the file does not exist. When no AcroExch.AVDoc can be created, it
        ''' hands the file to the shell and returns True only for a ShellExecute result above 32.
        ''' Otherwise it returns True even when a later COM call fails, because the outer Catch
        ''' swallows every exception.
        ''' </summary>
        Public Function OpenByCOM(ByVal di As DocInfoManager) As Boolean
            Dim acroApp As Acrobat.CAcroApp
            Dim acroAvDoc As Acrobat.CAcroAVDoc
            Dim ai As New AcroTargetInfo
            Dim fileTitle As String = ""

            If Not IO.File.Exists(di.DocPath) Then
                Exit Function
            End If

            fileTitle = New FileInfo(di.DocPath).Name
            ' Passing -1 (ASFW_ANY) lets any process, including the Acrobat instance about to be
            ' used, bring its window to the foreground.
            AllowSetForegroundWindow(-1)
            Try
                Try
                    acroAvDoc = CreateObject("AcroExch.AVDoc")
                Catch ex As Exception
                    OpenByCOM = WinAPI.ShellExecute(0, Nothing, di.DocPath, Nothing, New FileInfo(di.DocPath).DirectoryName, WinAPI.SW_SHOWDEFAULT) > 32
                    Exit Function
                End Try
                acroAvDoc.Open(di.DocPath, fileTitle)
                acroAvDoc.BringToFront()

                ' A blank target means there is nothing to navigate to once the document is open.
                If Trim(di.Target) = "" Then
                    Return True
                End If

                ' Annotation targets replace ai completely, so Page, Guid and Dest all come from
                ' the "page;guid;dest" string.
                Select Case di.TargetType
                    Case TargetTypeEnum.tt_Seite
                        ai.Page = ToPage(di.Target)
                    Case TargetTypeEnum.tt_Annotation
                        ai = ParseAnnotTarget(di.Target)
                    Case TargetTypeEnum.tt_Ziel
                        ai.Dest = di.Target
                End Select

                ' A named destination is sent through OpenByDDE. Any other non-empty target jumps
                ' the page view to the zero-based ai.Page, which is 0 when no digits were found.
                If Not String.IsNullOrEmpty(ai.Dest) Then
                    OpenByDDE(di)
                ElseIf di.Target <> "" Then
                    Dim acroAVPageView As Acrobat.CAcroAVPageView
                    acroAVPageView = acroAvDoc.GetAVPageView
                    acroAVPageView.GoTo(ai.Page)
                End If

                ' Guid is set only for annotation targets with a second field, so only those
                ' continue into GotoAnnot.
                If Not String.IsNullOrEmpty(ai.Guid) Then
                    GotoAnnot(acroAvDoc, ai)
                End If

            Catch ex As Exception
                ' A NullReferenceException raises a debug assertion. Every exception is swallowed
                ' here, and the function still returns True.
                If Not TypeOf ex Is Runtime.InteropServices.COMException Then
                    If TypeOf ex Is NullReferenceException Then
                        System.Diagnostics.Debug.Assert(False)
                    End If
                End If
            Finally
                ' Drops the local COM references and forces a garbage collection so that wrappers
                ' referenced only here can be reclaimed.
                acroApp = Nothing
                acroAvDoc = Nothing
                System.GC.Collect()
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns False only for a Nothing object. Otherwise it fills di with the Acrobat
        ''' provider, the PDF type and the PDDoc's file name, using "" when Acrobat returns Nothing.
        ''' The CType throws InvalidCastException for anything that is not an AVDoc, and that
        ''' exception is not caught here.
        ''' </summary>
        Public Function RetrieveDocFromApp(ByVal nativeObject As Object, _
                    ByVal di As DocInfoManager) As Boolean _

            If nativeObject Is Nothing Then
                Exit Function
            End If
            RetrieveDocFromApp = True

            Dim ad As Acrobat.CAcroAVDoc
            ad = CType(nativeObject, Acrobat.CAcroAVDoc)

            'Beim Öffnen der PDF-Datei lieferte GetFileName() (sehr selten) NULL,
            'obwohl die Datei bereits von Acrobat geöffnet war.

            Dim pd As Acrobat.CAcroPDDoc = CType(ad.GetPDDoc, Acrobat.CAcroPDDoc)
            Dim p As String = pd.GetFileName
            If p Is Nothing Then
                p = ""
            End If

            On Error GoTo 0

            di.ProviderID = ProviderEnum.prov_Acrobat
            di.DocPath = p
            di.DocType = DocTypeEnum.dt_pdf
        End Function

        ''' <summary>
        ''' True only for annotation targets. Every other value falls out of the Select and returns
        ''' the default False.
        ''' </summary>
        Public Function IsTargetTypeCreatable(ByVal targetType As Integer) As Boolean
            Select Case CType(targetType, TargetTypeEnum)
                Case TargetTypeEnum.tt_Annotation
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' processObj is not consulted. The result is Acrobat's active AVDoc, or Nothing when
        ''' Acrobat is not installed, cannot be reached, or GetActiveDoc fails under On Error Resume
        ''' Next.
        ''' </summary>
        Public Function GetNativeObject(ByVal processObj As Object) As Object
            If Not IsAcrobatInstalled() Then Exit Function
            Dim app As Acrobat.CAcroApp
            Dim doc As Acrobat.CAcroAVDoc
            On Error Resume Next
            app = GetAcrobatApp()
            If app Is Nothing Then Exit Function
            doc = CType(app.GetActiveDoc, Acrobat.CAcroAVDoc)
            Return doc
        End Function

        Public Function IsBrowser() As Boolean
            Return (False)
        End Function

        ''' <summary>
        ''' Maps a note icon name, compared case-insensitively, to a localized string. "" gives "",
        ''' and an unknown name is returned unchanged.
        ''' </summary>
        Protected Function GetNoteIconName(ByVal systemName As String) As String
            If systemName = "" Then Return ""
            Select Case systemName.ToLower
                Case "check"
                    Return languages.Languages.GetString("AnnotSubtypeCheck")
                Case "circle"
                    Return languages.Languages.GetString("AnnotSubtypeCircle")
                Case "comment"
                    Return languages.Languages.GetString("AnnotSubtypeComment")
                Case "cross"
                    Return languages.Languages.GetString("AnnotSubtypeCross")
                Case "help"
                    Return languages.Languages.GetString("AnnotSubtypeHelp")
                Case "insert"
                    Return languages.Languages.GetString("AnnotSubtypeInsert")
                Case "key"
                    Return languages.Languages.GetString("AnnotTypeAnnotSubtypeKeyCircle")
                Case "newparagraph"
                    Return languages.Languages.GetString("AnnotSubtypeNewParagraph")
                Case "paragraph"
                    Return languages.Languages.GetString("AnnotSubtypeParagraph")
                Case "note"
                    Return languages.Languages.GetString("AnnotTypeCircle")
                Case "rightarrow"
                    Return languages.Languages.GetString("AnnotSubtypeRightArrow")
                Case "rightpointer"
                    Return languages.Languages.GetString("AnnotSubtypeRightPointer")
                Case "star"
                    Return languages.Languages.GetString("AnnotSubtypeStar")
                Case "uparrow"
                    Return languages.Languages.GetString("AnnotSubtypeUpArrow")
                Case "upleftarrow"
                    Return languages.Languages.GetString("AnnotSubtypeUpLeftArrow")
                Case Else
                    Return systemName
            End Select
        End Function

        ''' <summary>
        ''' Maps an annotation subtype to a localized label in the same way. When two Case lines
        ''' match the same value, only the first one takes effect.
        ''' </summary>
        Protected Function GetAnnotTypeName(ByVal systemName As String) As String
            If systemName = "" Then Return ""
            Select Case systemName.ToLower
                Case "text"
                    Return languages.Languages.GetString("AnnotTypeText")
                Case "freetext"
                    Return languages.Languages.GetString("AnnotTypeFreeText")
                Case "line"
                    Return languages.Languages.GetString("AnnotTypeLine")
                Case "square"
                    Return languages.Languages.GetString("AnnotTypeSquare")
                Case "circle"
                    Return languages.Languages.GetString("AnnotTypeCircle")
                Case "polygon"
                    Return languages.Languages.GetString("AnnotTypePolyLine")
                Case "highlight"
                    Return languages.Languages.GetString("AnnotTypeHighlight")
                Case "underline"
                    Return languages.Languages.GetString("AnnotTypeUnderline")
                Case "squiggly"
                    Return languages.Languages.GetString("AnnotTypeSquiggly")
                Case "strikeout"
                    Return languages.Languages.GetString("AnnotTypeStrikeOut")
                Case "stamp"
                    Return languages.Languages.GetString("AnnotTypeStamp")
                Case "circle"
                    Return languages.Languages.GetString("AnnotTypeCircle")
                Case "caret"
                    Return languages.Languages.GetString("AnnotTypeCaret")
                Case "ink"
                    Return languages.Languages.GetString("AnnotTypeInk")
                Case "fileattachment"
                    Return languages.Languages.GetString("AnnotTypeFileAttachment")
                Case "sound"
                    Return languages.Languages.GetString("AnnotTypeSound")
                Case Else
                    Return systemName
            End Select
        End Function

        ''' <summary>
        ''' Accepts only URLs that FilterSupport.HasSuffix reports as ending in "pdf".
        ''' </summary>
        <elvobex.[lib].NonGuiThread()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
            Return FilterSupport.HasSuffix(URL, New String() {"pdf"})
        End Function

        ''' <summary>
        ''' Tries the routes in this order: a viewer that is already running, with 1000 ms to accept
        ''' DDE; Acrobat COM for annotation targets; a shell launch; then the viewer again with
        ''' 10000 ms, because it may still be starting; and finally Acrobat DDE. The hourglass is
        ''' hidden in Finally on every exit path. The CType calls throw InvalidCastException when di
        ''' is not a DocInfoManager.
        ''' </summary>
        Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
            AllowSetForegroundWindow(-1)

            AppServices.HourglassShow()
            Try

                If Util.IsProcessRunning("nfpdf") OrElse Util.IsProcessRunning("NFPDFViewer") Then
                    Return OpenByElvobex(CType(di, DocInfoManager), 1000)
                End If

                'Open the document in the active instance of Acrobat, provided that Acrobat is installed
                'and we want to navigate to an annotation
                If di.TargetType = TargetTypeEnum.tt_Annotation AndAlso IsAcrobatInstalled() Then
                    Return OpenByCOM(CType(di, DocInfoManager))
                End If

                Dim p As String = di.DocPath

                ' ShellExecute signals success with a value above 32. The document opens in its
                ' associated application, with its parent folder as the working directory. On
                ' failure a message is shown and the function returns False.
                If WinAPI.ShellExecute(0, Nothing, p, Nothing, Util.fso.GetParentFolderName(p), WinAPI.SW_SHOWDEFAULT) <= 32 Then
                    Dim s As String = languages.Languages.GetString(609)
                    AppServices.MsgBox2(mm.Form, s, MsgBoxStyle.Exclamation, Nothing)
                    Exit Function
                End If

                ' The shell launch may have started the viewer, so navigation goes through it when
                ' its process is now present.
                If Util.IsProcessRunning("nfpdf") OrElse Util.IsProcessRunning("NFPDFViewer") Then
                    Return OpenByElvobex(CType(di, DocInfoManager), 10000)
                End If

                ' Otherwise the associated application is assumed to answer on the Acrobat DDE
                ' service.
                Return OpenByDDE(CType(di, DocInfoManager))
            Finally
                AppServices.HourglassHide()
            End Try
        End Function

        ''' <summary>
        ''' Retries Connect every 200 ms. The timeout is measured before each attempt, and the Catch
        ''' filter stops matching once more than 15000 ms have passed. So the first failed attempt
        ''' after that point throws out to the caller instead of looping. Strings are sent in the
        ''' system ANSI code page.
        ''' </summary>
        Protected Function DdeConnectAcrobat() As DdeClient
            Dim c As New DdeClient("acroview", "control")
            c.Context.Encoding = System.Text.Encoding.Default
            Dim connected As Boolean
            Dim startTimeMs As Long = Util.GetTickCount()
            Dim timeout As Boolean
            Do
                Try
                    timeout = Util.GetTickCount - startTimeMs > 15000
                    c.Connect()
                    connected = True
                Catch When Not timeout
                    Sleep(200)
                End Try
            Loop Until connected
            DdeConnectAcrobat = c
        End Function

        ''' <summary>
        ''' Commands longer than 255 characters throw PathLenException, which OpenByDDE turns into
        ''' its path-too-long message. The command otherwise runs with a 15000 ms timeout.
        ''' </summary>
        Protected Function DdeExecute(ByVal dde As DdeClient, ByVal command As String) As Boolean
            If Len(command) > 255 Then
                Throw New FilterSupport.PathLenException
            End If
            dde.Execute(command, 15000)
        End Function

        ''' <summary>
        ''' Parses "page;guid;dest". Fields beyond the third are ignored, and missing fields keep
        ''' their defaults: Page 0 and Guid and Dest Nothing. For example, "5;abc;" gives Page 4,
        ''' Guid "abc" and Dest "". An empty or null target returns all defaults.
        ''' </summary>
        Protected Function ParseAnnotTarget(ByVal target As String) As AcroTargetInfo
            Dim rv As New AcroTargetInfo

            If String.IsNullOrEmpty(target) Then Return rv

            Dim s() As String
            Try
                s = Split(target, ";", , CompareMethod.Text)
            Catch ex As Exception
            End Try
            If s Is Nothing Then Return rv
            Dim i As Integer

            For i = 0 To s.Length - 1
                If i = 0 Then
                    rv.Page = ToPage(s(i))
                ElseIf i = 1 Then
                    rv.Guid = s(i)
                ElseIf i = 2 Then
                    rv.Dest = s(i)
                End If
            Next

            Return rv
        End Function

        ''' <summary>
        ''' Relies on the cached result of GetPdfViewerPath, so a viewer installed after the first
        ''' lookup is not seen.
        ''' </summary>
        Public Shared Function IsPdfViewerInstalled() As Boolean
            Return Not Util.IsBlank(GetPdfViewerPath())
        End Function

        ''' <summary>
        ''' Page -1 means no page command. Page and annotation targets produce "GoToPage:" with a
        ''' 1-based number, but a named destination sends no navigation. An empty command is still
        ''' executed, which only requires a DDE conversation to be open on the document. Returns
        ''' False when the viewer is not installed, the connection fails or Execute throws.
        ''' </summary>
        Protected Function OpenByElvobex(ByVal di As DocInfoManager, Optional ByVal timeout As Integer = 0) As Boolean
            If Not IsPdfViewerInstalled() Then Exit Function

            Dim acroai As New AcroTargetInfo
            acroai.Page = -1
            Dim command As String = ""

            If Not di.TargetType = TargetTypeEnum.tt_NoTarget Then
                If di.TargetType = TargetTypeEnum.tt_Seite Then
                    acroai.Page = ToPage(di.Target)
                ElseIf di.TargetType = TargetTypeEnum.tt_Annotation Then
                    acroai = ParseAnnotTarget(di.Target)
                ElseIf di.TargetType = TargetTypeEnum.tt_Ziel Then
                    acroai.Dest = di.Target
                End If

            End If

            If acroai.Page <> -1 Then
                ' "+" binds tighter than "&", so the addition happens first. For example, target
                ' "5" gives Page 4, and the command becomes "GoToPage:5".
                command = "GoToPage:" & acroai.Page + 1
            End If

            ' The DDE topic is the document path itself, so the conversation only works with a
            ' viewer that serves that topic.
            Dim dde As New DdeClient("NFPDFViewer", di.DocPath)
            dde.Context.Encoding = System.Text.Encoding.Default
            Dim t As Integer = 100
            Dim connected As Boolean
            Dim totalTime As Integer
            ' Retries every 100 ms until the total waited reaches the timeout. With the default
            ' timeout of 0, exactly one attempt is made, because the first failure already adds
            ' 100.
            Do
                Try
                    dde.Connect()
                    connected = True
                Catch ex As Exception
                    Sleep(t)
                    totalTime += t
                End Try
            Loop Until totalTime >= timeout OrElse connected

            If Not connected Then
                dde.Dispose()
                Return False
            End If

            Try
                dde.Execute(command, 10000)
            Catch
                Return False
            Finally
                dde.Disconnect()
                dde.Dispose()
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Returns True without any DDE traffic when there is no target, or when a page target is
        ''' empty. Otherwise it sends DocOpen twice, then navigates. A path that is too long shows
        ''' its own message, and any other error shows the DDE error text with ex.Message. The
        ''' hourglass is hidden in the outer Finally on every path.
        ''' </summary>
        Public Function OpenByDDE(ByVal di As DocInfoManager) As Boolean
            Try
                AppServices.HourglassShow()
                Dim ai As New AcroTargetInfo
                Dim docUrl As String = di.DocPath

                If di.TargetType = TargetTypeEnum.tt_NoTarget Then
                    Return True
                End If

                If di.TargetType = TargetTypeEnum.tt_Seite Then
                    If di.Target = "" Then
                        Return True
                    End If
                    ai.Page = ToPage(di.Target)
                End If

                ' The path is quoted inside the DDE command. The whole command, including the
                ' path, must stay within the 255 characters DdeExecute allows.
                Dim command As String = "[DocOpen(""" & docUrl & """)]"

                Dim d As DdeClient = DdeConnectAcrobat()
                Try
                    DdeExecute(d, command)

                    'sometimes ACRORD32 starts but does not open the file. This code ensures that it is open.
                    'Acrobat 7 fällt unsanft hin, wenn ein nicht vorhandenes Dokument angesteuert wird.

                    DdeExecute(d, command)

                    If di.TargetType <> TargetTypeEnum.tt_NoTarget Then
                        If di.TargetType = TargetTypeEnum.tt_Annotation Then
                            ai = ParseAnnotTarget(di.Target)
                        ElseIf di.TargetType = TargetTypeEnum.tt_Ziel Then
                            ai.Dest = di.Target
                        End If

                        command = ""

                        ' A named destination takes priority. Otherwise DocGoTo gets the
                        ' zero-based ai.Page, so target "5" sends "4". For an annotation target
                        ' without a destination, the page comes from the first field.
                        If Not ai.Dest = "" Then
                            command = "[DocGoToNameDest(""" & docUrl & """,""" & ai.Dest & """)]"
                        ElseIf Not di.Target = "" Then
                            command = "[DocGoTo(""" & docUrl & """,""" & ai.Page & """)]"
                        End If


                        If Not String.IsNullOrEmpty(command) Then
                            DdeExecute(d, command)
                        End If
                    End If

                Finally
                    ' The client is released even when a command throws. The exception then
                    ' reaches the outer Catch blocks.
                    d.Disconnect()
                    d.Dispose()
                End Try

            Catch ex As FilterSupport.PathLenException
                AppServices.MsgBox2(mm.Form, languages.Languages.GetString("ErrAcroDdePathTooLong"), 48, languages.Languages.GetString("AppTitle"))
                Return False
            Catch ex As Exception
                AppServices.HourglassHide()
                AppServices.MsgBox2(mm.Form, languages.Languages.GetString("ErrAcrobatDde", ex.Message), 48, languages.Languages.GetString("ErrAcrobatDdeTitle"))
                Return False
            Finally
                AppServices.HourglassHide()
            End Try
        End Function

        ''' <summary>
        ''' GetAcrobatApp runs first, attaching to or starting Acrobat before a new AVDoc is
        ''' created. The path serves as both file name and window title. Nothing is returned when
        ''' creation fails or the opened document is not valid.
        ''' </summary>
        Public Function PrepareDocument(ByVal strFilename As String) As Object

            Dim acroApp As Acrobat.CAcroApp
            Dim acroAvDocFirst As Acrobat.CAcroAVDoc

            acroApp = GetAcrobatApp

            On Error Resume Next
            acroAvDocFirst = New Acrobat.AcroAVDoc
            On Error GoTo 0

            If acroAvDocFirst Is Nothing Then
                Return Nothing
            End If

            acroAvDocFirst.Open(strFilename, strFilename)
            If acroAvDocFirst.IsValid = False Then
                Return Nothing
            End If
            Return acroAvDocFirst

        End Function

        'Function lädt Acrobat-Dokument
        'Wenn es das Dokument bereits gibt, wird es aktiv geschaltet.
        Public Function PrepareDocument2(ByVal strFilename As String) As Object

            Dim acroApp As Acrobat.CAcroApp
            Dim acroAvDoc As Acrobat.CAcroAVDoc
            Dim acroPdDoc As Acrobat.CAcroPDDoc

            Dim count As Integer
            Dim i As Integer
            Dim s As String

            ' Returns Nothing when the file does not exist or no Acrobat application can be
            ' obtained.
            If Not System.IO.File.Exists(strFilename) Then
                Return Nothing
            End If

            acroApp = GetAcrobatApp()
            If acroApp Is Nothing Then
                Return Nothing
            End If

            'Wenn bereits ein Dokument offen ist, versuchen die Datei dort zu öffnen.
            On Error Resume Next
            ' Under Resume Next, a failure anywhere in this chain leaves s unchanged, so the
            ' comparison below fails and the search moves on to the document list.
            acroAvDoc = acroApp.GetActiveDoc
            acroPdDoc = acroAvDoc.GetPDDoc
            s = acroPdDoc.GetFileName()
            On Error GoTo 0
            ' With CompareMethod.Text, a name that differs from strFilename only in letter case
            ' still counts as the same document.
            If StrComp(s, strFilename, CompareMethod.Text) = 0 Then
                Return acroAvDoc
            End If

            'Sind weitere Dokumente offen, die Datei versuchen in einem anderen Dokument zu öffnen
            count = acroApp.GetNumAVDocs
            For i = 1 To count
                acroAvDoc = acroApp.GetAVDoc(i)
                acroPdDoc = acroAvDoc.GetPDDoc
                s = acroPdDoc.GetFileName()

                ' Builds a full path from the document's "Location" info and its file name before
                ' comparing. The lowercasing does not change the result, because the comparison
                ' already ignores case.
                s = Path.Combine(acroPdDoc.GetInfo("Location"), s)
                s = LCase(s)

                If StrComp(s, strFilename, CompareMethod.Text) = 0 Then
                    acroAvDoc.BringToFront()
                    Return acroAvDoc
                End If
            Next

            'Öffnen innen neuem Dokument, Fenster in den Vordergrund schalten
            acroAvDoc = New Acrobat.AcroAVDoc
            acroAvDoc.Open(strFilename, strFilename)
            acroAvDoc.BringToFront()
            acroApp.Show()
            Return acroAvDoc

        End Function

        ''' <summary>
        ''' Returns the current page view's page number plus 1, so GetPageNum 0 gives 1. Returns -1
        ''' when Acrobat is not installed, the document cannot be opened or any call raises an
        ''' error. When acroDoc is supplied, strFilename is not opened at all.
        ''' </summary>
        Public Function GetPage(ByVal strFilename As String, Optional ByVal acroDoc As Acrobat.CAcroAVDoc = Nothing) As Integer
            Dim acroAvDoc As Acrobat.CAcroAVDoc
            Dim acroAVPageView As Acrobat.CAcroAVPageView
            Dim acroApp As Acrobat.CAcroApp
            Dim lRet As Integer = -1
            If Not IsAcrobatInstalled() Then Return lRet
            On Error GoTo Error_Renamed
            acroApp = GetAcrobatApp
            If acroDoc Is Nothing Then
                acroAvDoc = New Acrobat.AcroAVDoc
                If acroAvDoc Is Nothing Then
                    Return lRet
                End If
                acroAvDoc.Open(strFilename, strFilename)
                If acroAvDoc.IsValid = False Then
                    Return lRet
                End If
            Else
                acroAvDoc = acroDoc
            End If

            acroAVPageView = acroAvDoc.GetAVPageView
            Dim lTmp As Integer = acroAVPageView.GetPageNum
            Return lTmp + 1

Error_Renamed:
            Return lRet
        End Function

        ''' <summary>
        ''' Returns the active document's file name from GetFileName, or "" when there is no
        ''' application or no active document. Because of Resume Next, a failing call leaves its
        ''' variable unchanged instead of throwing.
        ''' </summary>
        Public Function GetAcroDoc() As String
            Dim acroApp As Acrobat.CAcroApp
            Dim acroAvDoc As Acrobat.CAcroAVDoc
            Dim acroPdDoc As Acrobat.CAcroPDDoc
            Dim ret As String = ""

            On Error Resume Next

            acroApp = GetAcrobatApp
            If acroApp Is Nothing Then Return ret
            acroAvDoc = acroApp.GetActiveDoc
            If acroAvDoc Is Nothing Then Return ret
            acroPdDoc = acroAvDoc.GetPDDoc
            Dim s As String = acroPdDoc.GetFileName()
            If s Is Nothing Then s = ""
            ret = s
            Return ret
        End Function

        ''' <summary>
        ''' wasAlreadyRunning holds the negation of IsAcrobatRunning. So Show is called when no
        ''' "Acrobat" process existed before this call, and only GetNumAVDocs when one did. The
        ''' method first tries to attach to a running instance, then creates one.
        ''' </summary>
        Public Function GetAcrobatApp() As Acrobat.CAcroApp

            Dim wasAlreadyRunning As Boolean = Not IsAcrobatRunning()

            Dim acroApp As Acrobat.CAcroApp

            If acroApp Is Nothing Then
                On Error Resume Next
                acroApp = GetObject(, "AcroExch.App")
                On Error GoTo 0
            End If

            If acroApp Is Nothing Then
                Dim obj As Object
                On Error Resume Next
                obj = CreateObject("AcroExch.App")
                On Error GoTo 0
                acroApp = CType(obj, Acrobat.CAcroApp)
            End If

            ' If Show or GetNumAVDocs fails, including on a Nothing acroApp, control goes to
            ' Error_Renamed. A fresh object is created and ShowApp is retried once; a second
            ' failure reaches Failed and returns Nothing.
            On Error GoTo Error_Renamed
ShowApp:
            If wasAlreadyRunning Then
                acroApp.Show()
            Else
                acroApp.GetNumAVDocs()
            End If

            On Error GoTo 0
            GetAcrobatApp = acroApp
            Exit Function

Error_Renamed:
            ' Resume leaves error-handler mode. Without it, the On Error statements after
            ' CreateAgain would not trap a second failure.
            Resume CreateAgain
CreateAgain:
            On Error Resume Next
            acroApp = CreateObject("AcroExch.App")
            If acroApp Is Nothing Then
                Exit Function
            End If
            On Error GoTo Failed
            GoTo ShowApp
Failed:
            acroApp = Nothing

        End Function

        ''' <summary>
        ''' GetJSObject is invoked by name through reflection, so it is resolved at run time on the
        ''' COM object. Any failure, or a Nothing result, returns Nothing instead of a wrapper.
        ''' </summary>
        Public Function GetJSDoc(ByVal acroPDDoc As Acrobat.CAcroPDDoc) As JSDocDispatchWrapper
            Dim args() As Object = {}
            Dim obj As Object
            Try
                Dim o As New Object
                obj = o.GetType().InvokeMember("GetJSObject", System.Reflection.BindingFlags.InvokeMethod, Nothing, acroPDDoc, args)
            Catch ex As Exception
            End Try
            If obj Is Nothing Then Return Nothing
            Return New JSDocDispatchWrapper(obj)
        End Function

        ''' <summary>
        ''' The first call may attach to or start Acrobat, with the hourglass shown. After that, the
        ''' answer is cached in the instance fields and never checked again.
        ''' </summary>
        Public Function IsAcrobatInstalled() As Boolean
            If CheckedForAcrobat Then Return AcrobatInstalled
            AppServices.HourglassShow()
            Try
                If GetAcrobatApp() Is Nothing Then
                    AcrobatInstalled = False
                Else
                    AcrobatInstalled = True
                End If
                CheckedForAcrobat = True
            Finally
                AppServices.HourglassHide()
            End Try
            Return AcrobatInstalled
        End Function

        Public Function IsAcrobatRunning() As Boolean
            ' Counts only processes named "Acrobat". A process named acroread, which
            ' IsAppSupported accepts, is not counted here.
            Return Process.GetProcessesByName("Acrobat").GetLength(0) > 0
        End Function

    End Class
End Namespace
