Option Compare Text
Imports elvobex.lib
Imports Microsoft.Win32

Namespace apps
    ''' <summary>
    ''' Opens Word documents and selects a bookmark. Each adapter has its own WordExchange.
    ''' </summary>
    Friend Class AppWord : Implements IApplication, IEventHandler

        ''' <summary> Fuer die Kommunikation mit Winword zustaendiges Objekt </summary>
        Public WordExchange As New WordExchange

        Protected mm As MainManager

        Public Function CreateTarget(ByVal targetType As Integer) As String
        End Function

        Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
            Select Case targetType
                Case GlobalDeclarations.TargetTypeEnum.WdBookmark
                    Return GlobalDeclarations.TargetTypeNameTextmarke
            End Select
        End Function

        Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
            Return New Integer() _
                {
                    GlobalDeclarations.TargetTypeEnum.WdBookmark
                }
        End Function

        Public Sub HandleEvent(ByVal ev As controls.NfEvent) Implements IEventHandler.HandleEvent
            mm = ev.MainManager
        End Sub

        Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
            Dim pname As String = processName.ToLower
            Return pname.Equals("winword.exe")
        End Function

        <NonGuiThread()> _
        Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
            Return FilterSupport.HasSuffix(URL, New String() {"doc", "rtf", "docx", "docm"})
        End Function

        Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
            If di.ProviderID = GlobalDeclarations.ProviderEnum.SimpleOpener Then
            End If

            WinAPI.AllowSetForegroundWindow(-1)

            ' The result is not checked. OpenDoc below then binds to the document through
            ' automation.
            WinAPI.ShellExecute(Nothing, Nothing, di.DocPath, Nothing, New System.IO.FileInfo(di.DocPath).DirectoryName, 10)

            Dim doc As Word97.Document = WordExchange.OpenDoc(di.DocPath)
            ' In a Boolean function, Nothing converts to False.
            If doc Is Nothing Then Return Nothing

            If di.TargetType = GlobalDeclarations.TargetTypeEnum.WdBookmark AndAlso di.Target <> "" Then
                ' Item raises for an unknown bookmark. That is ignored, so the document stays open
                ' without a selection.
                Try
                    doc.Bookmarks.Item(di.Target).Select()
                Catch ex As Exception
                End Try
            End If

            ' The result comes from AutomaticOpen, not from the bookmark step.
            Return FilterSupport.AutomaticOpen(mm.Form, di.DocPath)
        End Function

        Public Function IsTargetTypeCreatable(ByVal targetType As Integer) As Boolean
            ' Any other type falls through and returns the default False.
            Select Case CType(targetType, GlobalDeclarations.TargetTypeEnum)
                Case GlobalDeclarations.TargetTypeEnum.WdBookmark
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' processObj is not used. ActiveDocument throws when no document is open, which yields
        ''' Nothing.
        ''' </summary>
        Public Function GetNativeObject(ByVal processObj As Object) As Object
            Dim app As Word97.Application = WordExchange.GetWordApp(False)
            If app Is Nothing Then Return Nothing
            Try
                Return app.ActiveDocument
            Catch ex As Exception
            End Try
        End Function

        Public Function RetrieveDocFromApp(ByVal nativeObject As Object, ByVal di As DocInfoManager) As Boolean
            If nativeObject Is Nothing Then Return False
            Dim doc As Word97.Document = CType(nativeObject, Word97.Document)
            Dim app As Word97.Application = doc.Application

            ' A failure reading FullName returns False and leaves di unchanged.
            Try
                di.DocPath = doc.FullName
            Catch ex As Exception
                Return False
            End Try

            di.ProviderID = GlobalDeclarations.ProviderEnum.FileSystem
            di.DocType = GlobalDeclarations.DocTypeEnum.normword
            Return True
        End Function

        Public Function IsBrowser() As Boolean
            Return False
        End Function


    End Class

    ''' <summary>
    ''' Keeps one Word instance and reuses it across calls.
    ''' </summary>
    Friend Class WordExchange

        Private WordSingleton As Word97.Application
        Private bWordNotInstalled As Boolean

        ''' <summary>
        ''' Fordert die aktuell fuer diese Applikation zustaendige Instanz von Word an. Wurde keine Instanz angefordert,
        ''' so wird ungeachtet von <paramref name="bCreateNew">bCreateNew</paramref> eine neue Instanz erzeugt. Ist bereits eine Instanz
        ''' vorhanden, so wird das Verhalten wie folgt beinflusst: Ist <paramref name="bCreateNew">bCreateNew</paramref> <em>true</em>, wird
        ''' eine neue Instanz erzeugt, ist es <em>false</em>, so wird die vorhandene Instanz zurueckgegeben.
        ''' </summary>
        ''' <param name="bCreateNew">Erzwingt die Generierung einer neuen Instanz, falls bereits eine existiert.</param>
        ''' <returns>Die zu verwendende Instanz von Word97.</returns>
        Public Function GetWordApp(ByVal bCreateNew As Boolean) As Word97.Application
            ' Once set, this flag is never cleared, so no further start attempts are made.
            If bWordNotInstalled Then Return Nothing

            ' Setting Visible probes whether the held instance is alive. On the first call
            ' WordSingleton is Nothing, so the probe also leads to creation.
            On Error GoTo VisibilityFailure
            WordSingleton.Visible = True
            GoTo NormalCompletion

VisibilityFailure:
            ' Resume leaves the error handler. A plain GoTo would keep the error active, and the
            ' following On Error statements would not trap.
            Resume CreatingRequest

CreatingRequest:
            ' oops, our current instance is no longer available (user may have hit close)
            On Error Resume Next
            ' If this assignment fails, WordSingleton keeps its old value, which may be Nothing or
            ' the dead instance.
            If bCreateNew Then
                WordSingleton = CType(CreateObject("Word.Application"), Word97.Application)
            Else
                WordSingleton = CType(GetObject(, "Word.Application"), Word97.Application)
            End If

            ' An instance that cannot be made visible makes the function return Nothing.
            On Error GoTo CreationFailure
            WordSingleton.Visible = True
            On Error GoTo 0

            'hence, result will be null if user didn't want to create new instance and none is likely to appear
            If WordSingleton Is Nothing And bCreateNew Then
                'so don't ask for a new instance again but blame word's setup
                bWordNotInstalled = True
            End If

NormalCompletion:
            Return WordSingleton

CreationFailure:
            If WordSingleton Is Nothing And bCreateNew Then bWordNotInstalled = True
            Return Nothing
        End Function

        ''' <summary>
        ''' Versucht, Word dazu zu bringen, das durch <paramref name="FilePath">FilePath</paramref> bezeichnete Dokument zu oeffnen.
        ''' Es wird <em>getObject</em> verwendet, um ein bereits geoeffnetes Dokument zu suchen.
        ''' </summary>
        ''' <param name="FilePath">Der Pfad (im lokalen Dateisystem) das zu oeffnende Dokument.</param>
        ''' <returns>Die Instanz der Dokumentenklasse, oder Nothing, wenn FilePath ungueltig oder Interaktion mit Word unmoeglich.
        ''' </returns>
        ''' <remarks>Der aufrufende Code muss darauf achten, dass Nothing zurueckgegeben werden kann.</remarks>
        Public Function GetDoc(ByVal FilePath As String, ByVal bCreate As Boolean) As Word97.Document
            On Error Resume Next
            Dim objDocument As Word97.Document = CType(GetObject(FilePath), Word97.Document)
            On Error GoTo 0

            ' A document found in a hidden Word instance is shown when bCreate is True and dropped
            ' otherwise.
            If objDocument Is Nothing Then
            ElseIf Not objDocument.Application.Visible Then
                If bCreate Then
                    objDocument.Application.Visible = True
                Else
                    objDocument = Nothing
                End If
            End If

            Return objDocument
        End Function
        Public Function OpenDoc(ByVal FilePath As String) As Word97.Document
            Dim objDocument As Word97.Document = GetDoc(FilePath, True)

            If objDocument Is Nothing Then
                'seems like user has stopped word, or we have tried to open a nonexisting document
                Dim objWord As Word97.Application = GetWordApp(True)
                If objWord Is Nothing Then Return Nothing

                'search if current instance has the document open already
                Dim bFound As Boolean = False
                ' objDocument is the loop variable. If the loop runs out without a match, it holds
                ' the last document, hence the reset below.
                For Each objDocument In objWord.Documents
                    ' Option Compare Text makes = case-insensitive, so "C:\A\b.docx" matches
                    ' "c:\a\B.DOCX". Other spellings of the same file, such as UNC paths, do not
                    ' match.
                    If System.IO.Path.Combine(objDocument.Path, objDocument.Name) = FilePath Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then objDocument = Nothing

                If objDocument Is Nothing Then
                    'didn't find a document with path FilePath
                    On Error Resume Next
                    ' A failed Open leaves Nothing, which callers must handle.
                    objDocument = objWord.Documents.Open(FilePath)
                    On Error GoTo 0
                End If
            Else
                'prevent another vs dialogue
                Dim objWord As Word97.Application = objDocument.Application
            End If
            Return objDocument
        End Function
        Public Function IsWordRunning() As Boolean

        End Function
        Public Shared Function IsWordInstalled() As Boolean
            ' The Word.Application ProgID being registered counts as installed.
            Dim ret As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey("Word.Application")
            If ret Is Nothing Then Return False
            ret.Close()
            Return True
        End Function
        Public Shared Function GetWordInstallationPath() As String
            If Not IsWordInstalled() Then Return Nothing
            Dim winCLSID As Object
            ' ProgID leads to CLSID, whose LocalServer32 default value holds the server command
            ' line.
            Using ret As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey("Word.Application"), progClsidKey As Microsoft.Win32.RegistryKey = ret.OpenSubKey("CLSID")
                winCLSID = CStr(progClsidKey.GetValue(""))
            End Using
            Dim fullPath As String
            Using clsidRoot As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID"), classKey As Microsoft.Win32.RegistryKey = clsidRoot.OpenSubKey(winCLSID), serverKey As Microsoft.Win32.RegistryKey = classKey.OpenSubKey("LocalServer32")
                fullPath = CStr(serverKey.GetValue(""))
            End Using
            ' Cuts from the first "winword" on. "C:\Office\WINWORD.EXE /Automation" gives
            ' "C:\Office\".
            Return fullPath.Remove(fullPath.ToLower.IndexOf("winword"))

        End Function
    End Class
End Namespace
