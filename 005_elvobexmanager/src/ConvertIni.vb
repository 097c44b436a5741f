' Reads an older line-based settings file, checks its tag lines in one fixed order and copies
' selected values into the ini file through the Windows profile string API. ag stores the target
' path in a module field that OptionIO reads, then walks the old file top to bottom and writes
' each value as soon as it has been read. The version line after the opening tags decides which
' optional blocks must follow. CreateIniFileName builds the ini path from a shell folder and
' leaves the module fields alone. On the first tag line that does not match, ag shows one
' localized message and stops, and keys already written stay in the ini file.
Option Compare Text
Option Explicit On

Imports elvobex.lib

''' <summary>
''' Imports the settings file of an older manager version into the per-user ini file. Option Compare
''' Text makes every tag check and version comparison below case-insensitive, so "&lt;elvobex&gt;"
''' also matches "&lt;Elvobex&gt;".
''' </summary>
Module ConvertIni
#Region " Supporting sub procedures "

    ''' <summary>
    ''' Each of these fields holds one imported value just before OptionIO writes it. They are
    ''' module level, so a value from an earlier import stays until the next import overwrites it.
    ''' </summary>
    Private LangID As String
    Private UseSystemLocale As Boolean
    ''' <summary>
    ''' Gets the line between the Stammdatenbank tags as it stands, with no check of its content.
    ''' </summary>
    Private NameStandardDB As String
    Private NameEinstellungsdatei As String
    Private ForceStdFont As Boolean
    ''' <summary>
    ''' True when the Pathersetzung mode line reads "Ersetzen" and False for "Nicht ersetzen". Any
    ''' other line ends the import before this field is set.
    ''' </summary>
    Private UseDocumentFolder As Boolean
    Private DocumentFolder As String
    Private WorkingFolder As String
    ''' <summary>
    ''' Target file for every OptionIO call. ag must assign it before its first write, because
    ''' OptionIO has no path parameter of its own.
    ''' </summary>
    Private IniFileName As String

#End Region

    ''' <summary>
    ''' Reads or writes one key in IniFileName, in section "General" unless another is given. The
    ''' direction flag chooses the branch, and the type of Value decides whether the text is passed
    ''' through or converted to a 16-bit integer.
    ''' </summary>
    Private Sub OptionIO(ByRef IODir As Options.nfIODirEnum _
                        , ByRef Value As Object _
                        , ByRef Key As String _
                        , Optional ByRef Default_Renamed As String = "" _
                        , Optional ByRef Section As String = "General" _
                            )

        Dim buf As String
        Dim File As String

        File = IniFileName

        ' Write branch. Strings go out unchanged. Everything else passes through CShort, so a
        ' Boolean True is stored as "-1" and False as "0".
        If IODir = Options.nfIODirEnum.nfIODirWrite Then
            If VarType(Value) = VariantType.String Then
                buf = CStr(Value)
            Else
                ' Must be a number
                buf = CStr(CShort(Value))
            End If
            WinAPI.WritePrivateProfileString(Section, Key, buf, File)
        Else
            ' The API copies into a caller-supplied buffer. A 255-character buffer of null
            ' characters bounds the longest value that can be read, and the API truncates anything
            ' longer.
            buf = New String(ChrW(0), 255)
            ' Default_Renamed is returned when the key or section is missing. With the default of
            ' "", a numeric read of a missing key ends in CShort(""), which throws.
            WinAPI.GetPrivateProfileString(Section, Key, Default_Renamed, buf, Len(buf), File)
            ' Removes the unused null padding left in the fixed-size buffer, so the value compares
            ' and converts as plain text.
            buf = Util.TrimNull(buf)
            If VarType(Value) = VariantType.String Then
                Value = buf
            Else
                ' The type of the incoming Value again picks the conversion. A non-string Value
                ' becomes a Short, so "-1" reads back as -1, not as a Boolean.
                Value = CShort(buf)
            End If
        End If
    End Sub

    ' convert an ini-file from spezified version to the current version of ElvoBexManager
    Public Sub ag(ByVal owner As IWin32Window _
                , ByRef paramOldFileName As String _
                , ByRef paramIniFileName As String _
                 )
        ' Gets a flag computed from the version string. No branch below reads it.
        Dim bOk As Boolean
        ' Holds the string ID handed to the language lookup for the error message. Every failure
        ' path below uses the same ID.
        Dim Frage As Integer
        Dim rdString As String
        Dim OldFileName As String

        ' Must come first, because every OptionIO call below writes to the path in this field.
        IniFileName = paramIniFileName

        OldFileName = paramOldFileName

        ' A missing old file ends the import silently, with no message and no backup.
        If Not IO.File.Exists(OldFileName) Then
            Exit Sub
        End If
        ' OpenText decodes the file as UTF-8 unless a byte-order mark says otherwise. This decides
        ' whether the Ü in the PRÜFEN tag below can match.
        Dim ts As IO.StreamReader = IO.File.OpenText(OldFileName)
        ' An Exit Sub inside this block still runs the Finally block, so the reader is closed on
        ' every early return and on every exception.
        Try

        ' Each ReadLine is compared whole to an expected tag. Leading or trailing spaces cause a
        ' mismatch, but letter case does not.
        rdString = ts.ReadLine()
        If rdString <> "<Elvobex>" Then
            Frage = 483
            ' CType fails at run time unless owner is a Form or Nothing, so callers must pass a
            ' Form here.
            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                            , MsgBoxStyle.OkOnly, Nothing)
            Exit Sub
        Else
            rdString = ts.ReadLine()

            If rdString <> "<Version>" Then
                Frage = 483
                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                          , MsgBoxStyle.OkOnly, Nothing)
                Exit Sub
            Else
                Dim iVersion As String
                iVersion = ts.ReadLine()
                ' A backup copy "<old name>.alt" is made for every version except "2003.1", for
                ' example "C:\x\old.ini" gives "C:\x\old.ini.alt". True overwrites an earlier
                ' backup. The copy is made before any further tag is checked, so a file that fails
                ' later still gets one.
                If iVersion <> "2003.1" Then
                    IO.File.Copy(OldFileName, OldFileName + ".alt", True)
                End If


                bOk = (iVersion <> "2003.1") And (iVersion <> "2001.3") And (iVersion <> "2001.2") And (iVersion <> "2001.1") And (iVersion <> "2000.3")

                rdString = ts.ReadLine()

                If rdString <> "</Version>" Then
                    Frage = 483
                    AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                          , MsgBoxStyle.OkOnly, Nothing)
                    Exit Sub
                Else
                    rdString = ts.ReadLine()

                    If rdString <> "<Einstellungen>" Then
                        Frage = 483
                        AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                , MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    Else
                        rdString = ts.ReadLine()
                        If rdString <> "<Stammdatenbank>" Then
                            Frage = 483
                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                    , MsgBoxStyle.OkOnly, Nothing)
                            Exit Sub
                        Else
                            ' The value line is consumed so the closing tag lands on the next
                            ' ReadLine. Every value block below follows the same three-line
                            ' pattern of open tag, value and close tag.
                            NameStandardDB = ts.ReadLine

                            rdString = ts.ReadLine()
                            If rdString <> "</Stammdatenbank>" Then
                                Frage = 483
                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                        , MsgBoxStyle.OkOnly, Nothing)
                                Exit Sub
                            Else
                                rdString = ts.ReadLine()
                                If rdString <> "<URLBrowser>" Then
                                    Frage = 483
                                    AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                        , MsgBoxStyle.OkOnly, Nothing)
                                    Exit Sub
                                Else
                                    ' The browser value is read only to advance the reader past
                                    ' it, and no ini key is written for it.
                                    Dim URLBrowser As String = ts.ReadLine

                                    rdString = ts.ReadLine()
                                    If rdString <> "</URLBrowser>" Then
                                        Frage = 483
                                        AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                , MsgBoxStyle.OkOnly, Nothing)
                                        Exit Sub
                                    Else
                                        rdString = ts.ReadLine()

                                        If rdString <> "<Stationsname>" Then
                                            Frage = 483
                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                    , MsgBoxStyle.OkOnly, Nothing)
                                            Exit Sub
                                        Else
                                            ' Like the browser value, this line is consumed to
                                            ' keep the tag sequence aligned, and nothing is
                                            ' written from it.
                                            Dim Stationsname As String = ts.ReadLine

                                            rdString = ts.ReadLine()
                                            If rdString <> "</Stationsname>" Then
                                                Frage = 483
                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                Exit Sub
                                            Else
                                                rdString = ts.ReadLine()

                                                If rdString <> "<Standard Antworten>" Then
                                                    Frage = 483
                                                    AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                            , MsgBoxStyle.OkOnly, Nothing)
                                                    Exit Sub
                                                Else
                                                    rdString = ts.ReadLine()

                                                    If rdString <> "<JA>" Then
                                                        Frage = 483
                                                        AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                    , MsgBoxStyle.OkOnly, Nothing)
                                                        Exit Sub
                                                    Else
                                                        ' The answer blocks can hold any number of lines, so
                                                        ' this loop skips forward to the closing tag. At end
                                                        ' of file ReadLine returns Nothing, the loop stops,
                                                        ' and the next tag check fails because Nothing
                                                        ' compares as an empty string.
                                                        rdString = ts.ReadLine()
                                                        Do While rdString IsNot Nothing AndAlso rdString <> "</JA>"
                                                            rdString = ts.ReadLine()
                                                        Loop

                                                        ' The line right after "</JA>" must open the NEIN
                                                        ' block, with no blank line between.
                                                        rdString = ts.ReadLine()

                                                        If rdString <> "<NEIN>" Then
                                                            Frage = 483
                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                            Exit Sub
                                                        Else
                                                            rdString = ts.ReadLine()
                                                            ' Same skip-to-closing-tag rule as the JA block. A
                                                            ' missing "</NEIN>" runs to end of file and then
                                                            ' fails the PRÜFEN check.
                                                            Do While rdString IsNot Nothing AndAlso rdString <> "</NEIN>"
                                                                rdString = ts.ReadLine()
                                                            Loop

                                                            rdString = ts.ReadLine()

                                                            If rdString <> "<PRÜFEN>" Then
                                                                Frage = 483
                                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                            , MsgBoxStyle.OkOnly, Nothing)
                                                                Exit Sub
                                                            Else
                                                                rdString = ts.ReadLine()
                                                                ' The last of the three skipped answer blocks. Its
                                                                ' closing tag must be followed directly by the
                                                                ' closing Standard Antworten tag.
                                                                Do While rdString IsNot Nothing AndAlso rdString <> "</PRÜFEN>"
                                                                    rdString = ts.ReadLine()
                                                                Loop

                                                                rdString = ts.ReadLine()

                                                                If rdString <> "</Standard Antworten>" Then
                                                                    Frage = 483
                                                                    AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                , MsgBoxStyle.OkOnly, Nothing)
                                                                    Exit Sub
                                                                Else

                                                                    ' Version strings are compared as text, character by
                                                                    ' character. For "2001.2", the checks ">= 2001.1"
                                                                    ' and ">= 2001.2" are true, ">= 2001.3" and ">=
                                                                    ' 2003.1" are false, so only the Pathersetzung and
                                                                    ' ErzwingeStandardSchrift blocks are expected. A
                                                                    ' "2000.3" file skips all four optional blocks.
                                                                    If iVersion >= "2001.1" Then
                                                                        rdString = ts.ReadLine()

                                                                        If rdString <> "<Pathersetzung>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        Else
                                                                            rdString = ts.ReadLine()

                                                                            ' Only these two mode words are accepted, in any
                                                                            ' letter case. Anything else stops the import before
                                                                            ' either key of this block is written.
                                                                            If (rdString <> "Nicht ersetzen") And (rdString <> "Ersetzen") Then
                                                                                Frage = 483
                                                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                            , MsgBoxStyle.OkOnly, Nothing)
                                                                                Exit Sub
                                                                            Else
                                                                                If rdString = "Ersetzen" Then
                                                                                    UseDocumentFolder = True
                                                                                Else
                                                                                    UseDocumentFolder = False
                                                                                End If
                                                                                ' One line between the mode word and the folder is
                                                                                ' consumed without any check, so the folder path
                                                                                ' must be the second line after the mode.
                                                                                rdString = ts.ReadLine()
                                                                                DocumentFolder = ts.ReadLine
                                                                                ' The Boolean goes through the numeric branch of
                                                                                ' OptionIO and is stored as "-1" or "0" under
                                                                                ' UseDocumentFolderDefault.
                                                                                OptionIO(Options.nfIODirEnum.nfIODirWrite, UseDocumentFolder, "UseDocumentFolderDefault")
                                                                                ' Both keys are written before the closing tag is
                                                                                ' checked, so a file that fails at
                                                                                ' "</Pathersetzung>" still leaves them in the ini
                                                                                ' file.
                                                                                OptionIO(Options.nfIODirEnum.nfIODirWrite, DocumentFolder, "DocumentFolderDefault")

                                                                                rdString = ts.ReadLine()

                                                                                If rdString <> "</Pathersetzung>" Then
                                                                                    Frage = 483
                                                                                    AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                                    Exit Sub
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If

                                                                    ' Present from version "2001.2" on. A file at that
                                                                    ' version must contain this block right after
                                                                    ' Pathersetzung, or the import stops.
                                                                    If iVersion >= "2001.2" Then
                                                                        rdString = ts.ReadLine()

                                                                        If rdString <> "<ErzwingeStandardSchrift>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                    , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        Else
                                                                            rdString = ts.ReadLine()
                                                                            ' Only "Ja" or "Nein" writes the key. Any other
                                                                            ' value line leaves ForceStdFont unchanged in the
                                                                            ' ini file but does not stop the import.
                                                                            If rdString = "Ja" Then
                                                                                ForceStdFont = True
                                                                                OptionIO(Options.nfIODirEnum.nfIODirWrite, ForceStdFont, "ForceStdFont")
                                                                            ElseIf rdString = "Nein" Then
                                                                                ForceStdFont = False
                                                                                OptionIO(Options.nfIODirEnum.nfIODirWrite, ForceStdFont, "ForceStdFont")
                                                                            End If

                                                                            rdString = ts.ReadLine()

                                                                            If rdString <> "</ErzwingeStandardSchrift>" Then
                                                                                Frage = 483
                                                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                    , MsgBoxStyle.OkOnly, Nothing)
                                                                                Exit Sub
                                                                            End If
                                                                        End If
                                                                    End If 'iVersion >= "2001.2"

                                                                    ' The working folder block appears only from version
                                                                    ' "2001.3" on, and its value line is written without
                                                                    ' any check.
                                                                    If iVersion >= "2001.3" Then
                                                                        rdString = ts.ReadLine()

                                                                        If rdString <> "<Arbeitsordner>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                            , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        Else
                                                                            WorkingFolder = ts.ReadLine()
                                                                            ' Written before the closing tag is checked, like
                                                                            ' the other values.
                                                                            OptionIO(Options.nfIODirEnum.nfIODirWrite, WorkingFolder, "WorkingFolder")

                                                                            rdString = ts.ReadLine()

                                                                            If rdString <> "</Arbeitsordner>" Then
                                                                                Frage = 483
                                                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                                Exit Sub
                                                                            End If
                                                                        End If
                                                                    End If 'iVersion >= "2001.3"

                                                                    ' Version "2003.1" and later add two blocks,
                                                                    ' LangUseSystem and then LangID, which must come in
                                                                    ' that order.
                                                                    If iVersion >= "2003.1" Then
                                                                        rdString = ts.ReadLine()
                                                                        If rdString <> "<LangUseSystem>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        Else
                                                                            rdString = ts.ReadLine()
                                                                            ' This block uses the English words "Yes" and "No",
                                                                            ' not the "Ja"/"Nein" of the font block. Other words
                                                                            ' skip the write but parsing goes on.
                                                                            If rdString = "Yes" Then
                                                                                UseSystemLocale = True
                                                                                OptionIO(Options.nfIODirEnum.nfIODirWrite, UseSystemLocale, "UseSystemLocale")
                                                                            ElseIf rdString = "No" Then
                                                                                UseSystemLocale = False
                                                                                OptionIO(Options.nfIODirEnum.nfIODirWrite, UseSystemLocale, "UseSystemLocale")
                                                                            End If

                                                                            rdString = ts.ReadLine()
                                                                            If rdString <> "</LangUseSystem>" Then
                                                                                Frage = 483
                                                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                                Exit Sub
                                                                            End If
                                                                        End If


                                                                        rdString = ts.ReadLine()
                                                                        If rdString <> "<LangID>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        Else
                                                                            LangID = ts.ReadLine()
                                                                            ' Any language value other than "407" is replaced by
                                                                            ' "409", so "40C" or an empty line is stored as
                                                                            ' "409".
                                                                            If LangID <> "407" Then LangID = "409"

                                                                            ' LangID is a String, so OptionIO stores it as text,
                                                                            ' without the numeric conversion.
                                                                            OptionIO(Options.nfIODirEnum.nfIODirWrite, LangID, "LangID")

                                                                            rdString = ts.ReadLine()
                                                                            If rdString <> "</LangID>" Then
                                                                                Frage = 483
                                                                                AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                                Exit Sub
                                                                            End If

                                                                        End If
                                                                    End If

                                                                    ' The closing tags are checked only for files at or
                                                                    ' below "2003.1". For a later version string such as
                                                                    ' "2004.1", parsing stops after LangID, and any
                                                                    ' remaining lines are ignored.
                                                                    If iVersion <= "2003.1" Then
                                                                        rdString = ts.ReadLine()
                                                                        If rdString <> "</Einstellungen>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        End If


                                                                        rdString = ts.ReadLine()
                                                                        If rdString <> "</Elvobex>" Then
                                                                            Frage = 483
                                                                            AppServices.MsgBox2(CType(owner, Form), languages.Languages.GetString(Frage) _
                                                                                                                                                        , MsgBoxStyle.OkOnly, Nothing)
                                                                            Exit Sub
                                                                        End If
                                                                    End If 'iVersion <= "2003.1"

                                                                    ' Closing here and clearing the variable keeps the
                                                                    ' Finally block from closing the reader a second
                                                                    ' time.
                                                                    ts.Close()
                                                                    ts = Nothing

                                                                End If 'Ok, Ende der Datei erreicht.
                                                            End If 'PRÜFEN war nicht gleich.
                                                        End If 'NEIN war nicht gleich.
                                                    End If 'JA war nicht gleich.
                                                End If 'Standard Antworten war nicht gleich.
                                            End If 'Stationsname war nicht gleich.
                                        End If 'Stationsname war nicht gleich.
                                    End If 'URLBrowser war nicht gleich.
                                End If 'URLBrowser war nicht gleich.
                            End If 'Stammdatenbank war nicht gleich.
                        End If 'Stammdatenbank war nicht gleich.
                    End If 'Einstellungen war nicht gleich.
                End If 'Version war nicht gleich.
            End If 'Version war nicht gleich.
        End If 'Elvobex war nicht gleich.
        Finally
            ' Covers every early Exit Sub above and any exception from ReadLine, File.Copy or the
            ' ini writes.
            If ts IsNot Nothing Then ts.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the per-user ini path only. The result is not stored in the module's IniFileName
    ''' field, so ag still needs it passed as its target parameter.
    ''' </summary>
    Public Function CreateIniFileName() As String

        ' This local IniFileName hides the module field of the same name, so assignments in this
        ' function never reach the field OptionIO writes to.
        Dim UserApplicationData As String, IniFileName As String

        ' The True argument is passed through to ShellFolders. The returned folder path is used
        ' without a trailing separator.
        UserApplicationData = ShellFolders.GetShellFolder(26, True)
        ' The file sits in a Elvobex subfolder, for example "D:\Data" gives
        ' "D:\Data\Elvobex\NormMgr4.ini". A folder path that already ends in "\" would give a
        ' doubled separator.
        IniFileName = UserApplicationData & "\Elvobex\NormMgr4.ini"
        ' Assigning to the function name sets the return value, and with no statements after it
        ' the function returns the combined path.
        CreateIniFileName = IniFileName

    End Function

End Module
