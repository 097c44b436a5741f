' Holds the shared constants, enums and string parsers for license keys, limit codes and license
' files. ExtractAllInfoFromLicenseKey splits a dash-delimited key into an optional colon prefix, a
' type, a number, an optional limit and a digest. ExtractDigest and ReadLicenseDataFromFile both
' build on that split. ExtractLimitData then reads a limit either as "LD" plus a YYMMDD date or as
' "LP" plus a day count. Every function reports success as a Boolean and hands back its parts
' through ByRef arguments, and the module keeps no state besides constants.
Imports Microsoft.VisualBasic
Imports elvobex.lib


Namespace License

    ' *************************************************
    Public Module LicensingHelpModule


#Region " constants "
        ' *************************************************
        ' *
        ' *  Constants
        ' *
        ' *************************************************
        Public Const LicenseDelimiterChar As Char = "-"c

        Public Const EvalLicenseIdentifier As String = "NF4Eval"

        ' registry keys 
        Public Const RK_LicenseInfo As String = "LicenseInfo"
        Public Const RK_LicenseType As String = "LicenseTyp"
        Public Const RK_LicenseKey As String = "LicenseKey"
        Public Const RK_LicenseNo As String = "LicenseNumber"
        Public Const RK_Firma As String = "Firma"
        Public Const RK_Lastname As String = "Lastname"
        Public Const RK_Firstname As String = "Firstname"
        Public Const RK_Title As String = "Title"
        Public Const RK_Limit As String = "Limit"
#End Region

#Region " types "

        ' *************************************************
        ' *
        ' *  LicWizardMode
        ' *
        ' *************************************************
        Enum LicWizardMode
            NfSoftware
            NfStructure
        End Enum

        ' *************************************************
        ' *
        ' *  LicWizardResult
        ' *
        ' *************************************************
        Enum LicWizardResult
            ''' <summary>
            ''' Members take the implicit values 0 to 4 in declaration order. Each alias below is
            ''' bound to one of them, so an alias and its target compare equal and can be used
            ''' interchangeably in a Select Case.
            ''' </summary>
            Cancel
            Basic
            Demo
            LicenseFile
            LicenseKey
            ' Names the callers use for the members above.
            lwrCancel = Cancel
            NoneMode = Cancel
            lwrFalse = Basic
            BasicMode = Basic
            lwrTrue = Demo
            DemoMode = Demo
            lwrUserWantsNext = LicenseFile
            LicenseFileMode = LicenseFile
            lwrUserWantsPrev = LicenseKey
            SNMode = LicenseKey
        End Enum

        ' *************************************************
        ' *
        ' *  LicenseType
        ' *
        ' *************************************************
        Public Enum LicenseType As Integer
            ''' <summary>
            ''' Values are explicit, and nothing is declared from 19 to 32, so casting such a number
            ''' gives a LicenseType value with no name.
            ''' </summary>
            None = 0

            Basic = 1
            Professional = 2
            Student = 3
            Enterprise = 4
            Maintenance = 5
            Standard = 6
            EnterpriseReader = 7
            Enterprise2 = 8
            EnterpriseReader2 = 9

            Professional2 = 10
            Student2 = 11
            Team = 12

            I_Enterprise = 13
            I_EnterpriseReader = 14
            I_Professional2 = 15
            I_Student2 = 16
            I_Team = 17
            I_Professional = 18

            PublishedContent = 33
            ' Names the callers use for the members above.
            ltNone = None
            ''' <summary>
            ''' These aliases share values with Basic (1) and EnterpriseReader (7), so comparisons
            ''' treat ltViewer and EnterpriseReader as the same value.
            ''' </summary>
            ltBasic = Basic
            ltViewer = EnterpriseReader
        End Enum
#End Region

#Region " limit stuff "
        ' *************************************************
        ' *
        ' *  LimitPrefix
        ' *
        ' *************************************************
        Public Const LimitDatePrefix As String = "LD"
        ''' <summary>
        ''' ExtractLimitData finds these prefixes with a case-sensitive IndexOf and then confirms
        ''' them with a case-insensitive compare. It tries LD before LP, so a string containing both
        ''' is read as a date limit.
        ''' </summary>
        Public Const LimitPeriodPrefix As String = "LP"

        ''' <summary>
        ''' Deployed and IsNoTimeLimitLicense both equal None (0). ExtractLimitData itself assigns
        ''' only Days, TillDate or Unknown.
        ''' </summary>
        Public Enum LicenseLimitType
            None
            Days
            TillDate
            Unknown
            ' Names the callers use for the members above.
            Deployed = None
            IsNoTimeLimitLicense = None
        End Enum

        ''' <summary>
        ''' Returns True only when the limit parses. Period then receives a DateTime for TillDate or
        ''' an Integer for Days, and Nothing on a failed parse. A Nothing or empty Limit returns
        ''' False with LimitType and Period left unchanged.
        ''' </summary>
        Public Function ExtractLimitData(ByVal Limit As String, _
                                         ByRef LimitType As LicenseLimitType, _
                                         Optional ByRef Period As Object = Nothing _
                                         ) As Boolean

            Dim sUseLimitPrefix As String
            Dim sUsePeriod As String
            Dim i_days As Integer

            Dim iStartPrefixIndex As Integer
            Dim bReturn As Boolean

            sUseLimitPrefix = Nothing

            If Not String.IsNullOrEmpty(Limit) Then
                ' whitespaces entfernen
                Limit = Limit.Trim

                ' suchen nach prefix
                iStartPrefixIndex = Limit.IndexOf(LimitDatePrefix)
                If iStartPrefixIndex <> -1 Then
                    ' The length argument grows with the start index, so only a prefix at index 0
                    ' gives a two-character cut that equals the prefix in the compare below.
                    sUseLimitPrefix = Limit.Substring(iStartPrefixIndex, iStartPrefixIndex + LimitDatePrefix.Length)
                Else
                    iStartPrefixIndex = Limit.IndexOf(LimitPeriodPrefix)
                    If iStartPrefixIndex <> -1 Then
                        sUseLimitPrefix = Limit.Substring(iStartPrefixIndex, iStartPrefixIndex + LimitPeriodPrefix.Length)
                    Else
                        ' nichts gefunden
                        Period = Nothing
                        LimitType = LicenseLimitType.Unknown
                        Return False
                    End If
                End If

                If Not String.IsNullOrEmpty(sUseLimitPrefix) Then
                    If String.Compare(sUseLimitPrefix, LimitDatePrefix, True) = 0 Then
                        ' date
                        ' - - - - - -
                        ' prefix entfernen
                        sUsePeriod = Limit.Substring(LimitDatePrefix.Length)

                        ' zahlen in das format schreiben, welches DateTime.Parse versteht
                        Try
                            ' The six digits after the prefix are rearranged from YYMMDD into
                            ' DD.MM.20YY. For example, "LD251231" becomes "251231" and then
                            ' "31.12.2025". Characters past the sixth are ignored, and fewer than
                            ' six make the indexing throw, which the Catch turns into Unknown.
                            sUsePeriod = sUsePeriod(4) & sUsePeriod(5) & _
                                         "." & sUsePeriod(2) & sUsePeriod(3) & ".20" & _
                                         sUsePeriod(0) & sUsePeriod(1)

                            ' DateTime.Parse reads the string with the current culture. An
                            ' impossible date such as "31.02.2025" throws and lands in the Catch.
                            Dim TheDate As DateTime = DateTime.Parse(sUsePeriod)
                            Period = TheDate
                            LimitType = LicenseLimitType.TillDate

                            bReturn = True

                        Catch ex As Exception
                            Period = Nothing
                            LimitType = LicenseLimitType.Unknown
                            bReturn = False
                        End Try


                    ElseIf String.Compare(sUseLimitPrefix, LimitPeriodPrefix, True) = 0 Then
                        ' days
                        ' - - - - 
                        ' prefix entfernen
                        sUsePeriod = Limit.Substring(LimitPeriodPrefix.Length)

                        Try
                            ' "LP30" yields 30 with type Days. Integer.Parse also accepts a sign
                            ' and surrounding whitespace, so "LP-5" yields -5, while any
                            ' non-numeric text goes to the Catch.
                            i_days = Integer.Parse(sUsePeriod)
                            Period = i_days
                            LimitType = LicenseLimitType.Days

                            bReturn = True

                        Catch ex As Exception
                            Period = Nothing
                            LimitType = LicenseLimitType.Unknown
                            bReturn = False
                        End Try


                    Else
                        ' illegal limit prefix
                        Period = Nothing
                        LimitType = LicenseLimitType.Unknown
                        Return False
                    End If

                Else
                    ' no limit prefix!
                    Period = Nothing
                    LimitType = LicenseLimitType.Unknown
                    Return False
                End If

            Else
                ' limit string is empty!
                Return False
            End If

            ' Reached only after one of the two Try blocks has set bReturn.
            Return bReturn

        End Function
#End Region

#Region " methods "
        ' *************************************************
        ' *
        ' *  ExtractDigest
        ' *
        ' *************************************************
        Public Function ExtractDigest(ByVal fromLicenseKey As String) As Integer
            Dim sUseDigest As String
            Dim cTemp, cTemp2, cTemp3 As String

            cTemp = fromLicenseKey

            ' Only the digest output is used, and the type and number land in throwaway locals. An
            ' unsplittable key returns 0, while a digest that is not a decimal Integer makes
            ' Integer.Parse throw to the caller.
            If ExtractAllInfoFromLicenseKey(cTemp, cTemp3, cTemp2, sUseDigest) Then
                Return Integer.Parse(sUseDigest)
            Else
                Return 0 '= unbedingt ungültig
            End If
        End Function
        ' *************************************************
        ' *
        ' *  ExtractAllInfoFromLicenseKey
        ' *      splitts licencse key into its components
        ' *      (one for each variable ;)
        ' *
        ' *************************************************
        Public Function ExtractAllInfoFromLicenseKey(ByVal LicenseKey As String, _
                                                     ByRef Type_ As String, _
                                                     ByRef No_ As String, _
                                                     ByRef Digest_ As String, _
                                                     Optional ByRef Prefix_ As String = Nothing, _
                                                     Optional ByRef Limit_ As String = Nothing _
                                                     ) As Boolean

            ' whitespaces entfernen
            LicenseKey = LicenseKey.Trim

            ' The accepted shape is [prefix:]type-number[-limit]-digestA-digestB, which needs at
            ' least three dashes. Every False return leaves all ByRef outputs untouched.
            Dim iSecondDelimeterIndex, iFirstDelimeterIndex As Integer
            Dim iStartPrefixIndex As Integer
            Dim sPrefix, sExtractType, sExtractNo, sExtractLimit, sExtractDigest, sExtractPrefix As String

            '------------------
            ' vorab: LicenseKey
            ' finden und vor-
            ' trennen
            '------------------
            iSecondDelimeterIndex = LicenseKey.LastIndexOf(LicenseDelimiterChar)

            If iSecondDelimeterIndex <> -1 Then
                ' Searching backwards from just before the last dash finds the second-to-last
                ' dash, which is where the digest begins.
                iFirstDelimeterIndex = LicenseKey.LastIndexOf(LicenseDelimiterChar, iSecondDelimeterIndex - 1)
                If iFirstDelimeterIndex <> -1 Then

                    '---------
                    ' digest
                    '---------
                    sExtractDigest = LicenseKey.Substring(iFirstDelimeterIndex + 1)
                    ' The digest spans the last two dash groups, and removing the dash joins them.
                    ' For example, "PRO-1234-LD251231-5678-9012" gives "56789012" and leaves
                    ' "PRO-1234-LD251231" as sPrefix.
                    sExtractDigest = sExtractDigest.Replace("-", "")
                    sExtractDigest = sExtractDigest.Trim

                    ' ok, digest ist jetzt getrennt
                    ' alle die parts vorher:
                    sPrefix = LicenseKey.Substring(0, iFirstDelimeterIndex)

                    '---------------------------
                    ' suchen nach prefix
                    '---------------------------
                    iStartPrefixIndex = sPrefix.IndexOf(":")
                    If iStartPrefixIndex <> -1 Then
                        ' The length iStartPrefixIndex - 1 stops one character short of the colon,
                        ' so "AB:PRO-..." gives Prefix_ "A". Only the text after the colon is
                        ' parsed further.
                        sExtractPrefix = sPrefix.Substring(0, iStartPrefixIndex - 1)
                        sExtractPrefix = sExtractPrefix.Trim
                        sPrefix = sPrefix.Substring(iStartPrefixIndex + 1)
                    Else
                        sExtractPrefix = Nothing
                    End If

                    ' jetzt muss lediglich noch geparsed werden
                    iSecondDelimeterIndex = sPrefix.IndexOf(LicenseDelimiterChar)
                    ' From here on, iSecondDelimeterIndex holds the first dash of sPrefix and
                    ' iFirstDelimeterIndex the next dash after it.
                    If iSecondDelimeterIndex <> -1 Then
                        iFirstDelimeterIndex = sPrefix.IndexOf(LicenseDelimiterChar, iSecondDelimeterIndex + 1)
                        If iFirstDelimeterIndex <> -1 Then
                            ' -> limit vorhanden
                            Prefix_ = sExtractPrefix
                            Digest_ = sExtractDigest
                            Type_ = sPrefix.Substring(0, iSecondDelimeterIndex)
                            No_ = sPrefix.Substring(iSecondDelimeterIndex + 1, iFirstDelimeterIndex - iSecondDelimeterIndex - 1)
                            ' The limit takes everything after the second dash, including any
                            ' further dashes. "PRO-1234-LD251231" gives Type_ "PRO", No_ "1234"
                            ' and Limit_ "LD251231".
                            Limit_ = sPrefix.Substring(iFirstDelimeterIndex + 1)

                            Type_ = Type_.Trim
                            No_ = No_.Trim
                            Limit_ = Limit_.Trim

                        Else
                            ' -> kein limit vorhanden
                            Prefix_ = sExtractPrefix
                            Digest_ = sExtractDigest
                            Type_ = sPrefix.Substring(0, iSecondDelimeterIndex)
                            No_ = sPrefix.Substring(iSecondDelimeterIndex + 1)
                            ' A key such as "PRO-1234-5678-9012" has no limit part, so Limit_ is
                            ' cleared to Nothing.
                            Limit_ = Nothing

                            Type_ = Type_.Trim
                            No_ = No_.Trim
                        End If

                        Return True

                    Else
                        ' hm, kein delimiter zu finden! 
                        Return False
                    End If
                Else
                    ' A key with only one dash cannot hold both digest groups.
                    Return False
                End If
            Else
                Return False
            End If

        End Function

        ' *************************************************
        ' *
        ' *  ReadLicenseDataFromFile
        ' *
        ' *************************************************
        Public Function ReadLicenseDataFromFile(ByVal Path As String, _
                                                Optional ByRef OutData() As LicenseData = Nothing _
                                                ) As Boolean

            Dim fs As System.IO.FileStream
            Dim sr As System.IO.StreamReader
            Dim cTemp As String
            Dim saTemp() As String
            Dim iIndex As Integer = -1
            Dim cLine As String
            Dim cLicLine() As String
            Dim ldaTemp As LicenseData
            Dim [cType] As String
            Dim bReturn As Boolean

            ' Returns True when at least one line is accepted, with OutData holding the accepted
            ' lines in file order. Any exception, such as a missing file or a short line, returns
            ' False, and entries already written to OutData stay there.
            Try
                fs = New System.IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                ' Text is decoded with Encoding.Default unless a byte-order mark selects another
                ' encoding.
                sr = New System.IO.StreamReader(fs, Text.Encoding.Default, True)
                cTemp = sr.ReadToEnd()
                sr.Close()
                fs.Close()

                ' übertragen
                saTemp = cTemp.Split(CChar(Environment.NewLine))
                ' CChar keeps only the first character of Environment.NewLine. With a
                ' two-character newline, the second character therefore stays at the start of the
                ' next line, and the Trim calls on each field remove it.
                For Each cLine In saTemp
                    If Not Util.IsBlank(cLine) Then
                        ' jede zeile ist blank-sicher!
                        cLicLine = cLine.Split("|"c)
                        ' Fields are positional: 0 is the license ID, 1 to 4 go to SetOwner and 5
                        ' is the license key. A line with fewer than six fields throws
                        ' IndexOutOfRangeException, and the outer Catch then ends the whole read.
                        ldaTemp = New LicenseData

                        ldaTemp.LicenseID = cLicLine(0).Trim
                        ldaTemp.SetOwner( _
                            cLicLine(1).Trim, _
                            cLicLine(2).Trim, _
                            cLicLine(3).Trim, _
                            cLicLine(4).Trim)

                        ' Only lines whose key passes CheckLicenseKey are kept, and rejected lines
                        ' are skipped without any signal.
                        If LicensingHelper.CheckLicenseKey(cLicLine(5).Trim, _
                                                           cLicLine(0).Trim, _
                                                           ldaTemp, _
                                                           ldaTemp.LicenseOwner.Firma, _
                                                           ldaTemp.LicenseOwner.Lastname, _
                                                           ldaTemp.LicenseOwner.Firstname) Then

                            ' The Boolean result is ignored and the digest is discarded. The split
                            ' fills the type string, LicenseNo and LicenseLimit, and leaves
                            ' LicenseLimit Nothing when the key has no limit part.
                            LicensingHelpModule.ExtractAllInfoFromLicenseKey(cLicLine(5).Trim, _
                                                                             [cType], _
                                                                             ldaTemp.LicenseNo, _
                                                                             Nothing, , _
                                                                             ldaTemp.LicenseLimit)

                            ' The type text from the key, not a separate file field, decides
                            ' LicenseType.
                            ldaTemp.LicenseType = LicensingHelper.StrToLicType([cType])
                            ldaTemp.LicenseKey = cLicLine(5).Trim

                            ' iIndex starts at -1, so the first accepted line goes to index 0 and
                            ' the array grows by one element per accepted line.
                            iIndex += 1
                            ReDim Preserve OutData(iIndex)
                            OutData(iIndex) = ldaTemp

                        Else
                            ' lizenzkey ungültig!

                        End If


                    Else
                        ' line empty

                    End If
                Next

                ' If no line was accepted and OutData came in as Nothing, reading Length throws
                ' NullReferenceException, and the Catch returns False.
                If OutData.Length > 0 Then
                    Return True

                Else
                    Return False

                End If

            Catch
                Return False
            End Try

        End Function
#End Region
    End Module
End Namespace
