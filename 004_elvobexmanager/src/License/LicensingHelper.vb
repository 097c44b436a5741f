Imports elvobex.[lib]
Imports elvobex.lib.Options
Imports elvobex.manager.License.LicensingHelpModule
Imports elvobex.manager.languages
Imports Microsoft.Win32

Namespace License
Public Class LicensingHelper

	''' <summary>
	''' Number of rounds GetStringDigest runs. Each round mixes one more character into the digest,
	''' so changing this makes every existing key fail the check.
	''' </summary>
	Private Const Iterations As Short = 75
	Private Const HashStrLength As Short = 10
    ''' <summary>
    ''' Shared registry accessor for this instance. LoadLicense and StoreLicense re-point it to the
    ''' license's own path and hive before every read or write, so the path set in the constructor
    ''' is only a starting value.
    ''' </summary>
    Private Reg As RegLicenseOptions

    ''' <summary>
    ''' Registry value names used under a license's registry path. The stored value names depend on
    ''' these exact spellings.
    ''' </summary>
    Const RK_LicenseInfo$ = "LicenseInfo"
    Const RK_LicenseType$ = "LicenseTyp"
    Const RK_LicenseKey$ = "LicenseKey"
    Const RK_LicenseNo$ = "LicenseNumber"
    Const RK_Firma$ = "Firma"
    Const RK_Lastname$ = "Lastname"
    Const RK_Firstname$ = "Firstname"
    Const RK_Title$ = "Title"
    Const RK_Limit$ = "Limit"

    Public Sub New(Optional ByVal DelimiterCharacter As Char = "-"c)
        ' The accessor starts in the current-user hive. SetRegPath later switches to the machine
        ' hive when a license is a system license.
        Reg = New RegLicenseOptions("Software\Elvobex\Manager\4.0")
    End Sub

    'Überprüfung des Seriennummer
    Public Shared Function CheckLicenseKey( _
            ByVal LicenseKey As String, _
            Optional ByVal Prefix As String = "NF4:", _
            Optional ByRef LicenseDataOutput As LicenseData = Nothing, _
            Optional ByVal Firma As String = "", _
            Optional ByVal Lastname As String = "", _
            Optional ByVal Firstname As String = "") _
            As Boolean

        ' A blank prefix falls back to the same default prefix that CreateLicenseKey uses, so keys
        ' made with the default prefix still check. Owner names are reduced to trimmed, non-null
        ' strings so they can be concatenated safely below.
        If IsBlank(Prefix) Then Prefix = "NF4:"
        If Firma Is Nothing Then Firma = ""
        If Lastname Is Nothing Then Lastname = ""
        If Firstname Is Nothing Then Firstname = ""
        Firma = Firma.Trim()
        Lastname = Lastname.Trim()
        Firstname = Firstname.Trim()

        Dim user2, typeLicense, user, license, lic2, lic3, licDigit, usrDigit As String
        Dim licDigitI, usrDigitI, lic3DigitI As Integer
        Dim result As Boolean
        Dim optionalPart As String = Nothing

        ' ExtractAllInfoFromLicenseKey splits the key into its type, number, check and limit
        ' parts. If it fails, the method falls through to False.
        If ExtractAllInfoFromLicenseKey(LicenseKey, typeLicense, user, license, optionalPart, lic3) Then

            ' This rebuilds the same text CreateLicenseKey hashes: prefix, type, number and limit.
            ' The size 31 and generator 1 must match the defaults used when the key was created.
            lic2 = Prefix & typeLicense & user & lic3

            licDigit = CStr(LicensingHelper.GetStringDigest(lic2, &H1F, 1))

            ' The second accepted form also binds the key to the trimmed company, last name and
            ' first name. A key then only checks when the same owner names are supplied.
            user2 = Prefix & typeLicense & user & lic3 & Firma & Lastname & Firstname
            usrDigit = CStr(LicensingHelper.GetStringDigest(user2, &H1F, 1))
            ' Comparing as integers means leading zeros added when the key was padded don't
            ' matter. A check part that isn't numeric rejects the key.
            If Integer.TryParse(licDigit, licDigitI) AndAlso Integer.TryParse(license, lic3DigitI) Then

                ' The plain form is tried first, and the owner-bound form only if it fails. Either
                ' match accepts the key.
                If lic3DigitI = licDigitI Then
                    result = True
                ElseIf Integer.TryParse(usrDigit, usrDigitI) AndAlso usrDigitI = lic3DigitI Then
                    result = True
                End If

                If result Then
                    ' LicenseDataOutput is ByRef, so a caller that passed Nothing gets a new
                    ' object back. It is filled only on success.
                    If LicenseDataOutput Is Nothing Then
                        LicenseDataOutput = New LicenseData
                    End If
                    LicenseDataOutput.SetData(LicenseKey, typeLicense, user, lic3, Prefix)
                    LicenseDataOutput.SetOwner(Firma, Lastname, Firstname, "")
                    Return True
                End If

            End If
        End If

        Return False

    End Function

    'Serienummer erstellen
    Public Shared Function CreateLicenseKey(ByVal TypePart As String,
            ByVal NoPart As String,
            ByVal LimitPart As String,
            Optional ByRef Prefix As String = "NF4:", Optional ByRef AlgGen As Byte = 1) As String

        Dim result As String
        Dim s As String
        Dim licDigit As String

        Prefix = Prefix.Trim
        TypePart = TypePart.Trim
        NoPart = NoPart.Trim
        LimitPart = LimitPart.Trim

        ' A missing type or number yields an empty string instead of a key. An empty limit is
        ' allowed.
        If String.IsNullOrEmpty(TypePart) OrElse String.IsNullOrEmpty(NoPart) Then Return ""

        ' The digest covers prefix, type, number and limit without separators. For example, prefix
        ' "NF4:" with "ENT", "NF4Eval" and "LP30" hashes "NF4:ENTNF4EvalLP30", which
        ' GetStringDigest uppercases.
        s = Prefix & TypePart & NoPart & LimitPart

        licDigit = CStr(LicensingHelper.GetStringDigest(s, 31, AlgGen))
        ' With size 31, each XOR term is at most 255 shifted by 23, which stays below 2^31. The
        ' digest is therefore non-negative with at most 10 digits, and padding to 10 always lets
        ' it split into two 5-digit groups.
        licDigit = licDigit.PadLeft(10, "0"c)

        ' The limit gets a trailing dash only when present. The earlier example gives
        ' ENT-NF4EVAL-LP30-ddddd-ddddd, and without a limit it gives ENT-NF4EVAL-ddddd-ddddd.
        If Not String.IsNullOrEmpty(NoPart) And LimitPart <> "" Then LimitPart = LimitPart & "-"
        result = TypePart + "-" + NoPart + "-" + LimitPart + licDigit.Substring(0, 5) + "-" + licDigit.Substring(5, 5)

        Return result.ToUpper

    End Function

    'Hash berechnen
    Public Shared Function GetStringDigest(ByVal s As String, Optional ByRef size As Byte = 31, Optional ByRef g As Byte = 1) As Integer

        Dim d As Integer

        Try
            ' Trimming and uppercasing first makes the digest ignore case and outer spaces. An
            ' empty result returns 0, which the Finally block also reports.
            s = s.Trim.ToUpper
            If s = "" Then Return 0
            ' The length serves as the modulus for picking character positions, and the byte sum
            ' gives the first position.
            Dim ZBasedDigestLength As Byte = CByte(Len(s))
            Dim ZBasedPos As Byte
            Dim ZBasedShift As Byte
            Dim Qs As Byte = Quersumme(s)

            ' The generator seed is offset by 5, so the default of 1 starts the rounds with g = 6.
            ' The seed then rises by one each round.
            g += 5
            If g = 0 Then g = ZBasedDigestLength
            If g = 1 Then g = Qs
            ZBasedPos = Qs Mod ZBasedDigestLength
            ' Shifts are kept in 0 to size-8, which is 0 to 23 for size 31, so a shifted byte
            ' still fits in an Integer.
            ZBasedShift = ZBasedDigestLength Mod (size - 7)

            ' Each round XORs a character value, shifted left, into d. The next position comes
            ' from the current shift plus g, and the next shift from the running digest plus g, so
            ' every round depends on all earlier ones.
            For i As Short = 1 To Iterations
                d = d Xor Ord(s, ZBasedPos) * 2 ^ ZBasedShift
                ZBasedPos = (ZBasedShift + g) Mod ZBasedDigestLength
                ZBasedShift = (d + g) Mod (size - 7)
                g += 1
            Next
        Finally
            ' The result is assigned in Finally from whatever d holds at that point.
            GetStringDigest = d
        End Try

    End Function

    'Hilfsfunktionen
    Private Shared Function Quersumme(ByRef s As String) As Byte
        ' Sums the Ord values of every character, wrapping at 256. GetStringDigest uses it for the
        ' starting position and the generator fallback.
        Dim rs As Byte       'Return Wert
        For i As Byte = 0 To Len(s) - 1
            rs = (rs + Ord(s, i)) Mod 256
        Next
        Return rs
    End Function
    Private Shared Function Ord(ByRef s As String, ByRef ZBasedPos As Byte) As Byte
        ' Mid is 1-based, hence the +1 on the zero-based position. Each character code is offset
        ' by 160 and wrapped into a byte.
        Ord = (Asc(Mid(s, (ZBasedPos + 1), 1)) + 160) Mod 256
    End Function


    Public Function CreateEvaluationLicense(ByRef EvLic As LicenseData) As LicenseData

        With EvLic
            ' Program licenses get an Enterprise evaluation and others a Standard one. Both use
            ' the same fixed number and limit, and their key is then built from the number and
            ' limit on the object after SetData.
            If .IsProgLicense() Then
                .SetData("", LicenseType.Enterprise, "NF4Eval", "LP30", Nothing)
                .LicenseKey = CreateLicenseKey("ENT", .LicenseNo, .LicenseLimit)
            Else
                .SetData("", LicenseType.Standard, "NF4Eval", "LP30", Nothing)
                .LicenseKey = CreateLicenseKey("STD", .LicenseNo, .LicenseLimit)
            End If
            ' The owner fields are filled with localized display texts instead of a real person.
            .SetOwner(languages.Languages.GetString("DlgLicWizTestLicense"), _
            languages.Languages.GetString("DlgLicWizEvaluation30Days"), "", "")
        End With

        Return EvLic

    End Function

    Public Function CreateBasicLicense(ByRef BasLic As LicenseData) As LicenseData

        ' Only program licenses can become Basic. For any other license, Nothing is returned and
        ' the object is left unchanged.
        If BasLic.IsProgLicense() Then
            BasLic.SetData("", LicenseType.Basic, "", Nothing, Nothing)
        Else
            Return Nothing
        End If

        BasLic.SetOwner("Elvobex", "Basic", "", "")

        Return BasLic

    End Function

    Public Function LoadLicense2(ByRef lic As LicenseData) As Boolean
        ' The original system flag is kept so it can be restored when neither hive holds the
        ' license.
        Dim _sysLic As Boolean = lic.SystemLicense

        ' The machine-wide hive is tried first and the current-user hive second. On success, the
        ' flag stays on whichever hive was found.
        lic.SetSysLicense(True)
        If Not LoadLicense(lic) Then
            lic.SetSysLicense(False)
            If Not LoadLicense(lic) Then
                lic.SetSysLicense(_sysLic)
                Return False
            End If
        End If

        Return True

    End Function

    Public Function LoadLicense(ByRef lic As LicenseData) As Boolean

        ' Fails when the license's registry key is absent in the hive its SystemLicense flag
        ' selects. This lets LoadLicense2 probe both hives.
        If lic Is Nothing OrElse Not Reg.KeyExists(lic.RegistryPath, lic.SystemLicense) Then Return False
        Reg.SetRegPath(lic.RegistryPath, lic.SystemLicense)

        ' Demo data is loaded before the key values, while the accessor points at this license's
        ' path.
        lic.DemoLicenseManager.Load()

        lic.LicenseKey = CStr(Reg.GetValue(RK_LicenseKey))

        lic.LicenseOwner.Firma = CStr(Reg.GetValue(RK_Firma))
        lic.LicenseOwner.Lastname = CStr(Reg.GetValue(RK_Lastname))
        lic.LicenseOwner.Firstname = CStr(Reg.GetValue(RK_Firstname))
        lic.LicenseOwner.Title = CStr(Reg.GetValue(RK_Title))


        Dim typefirst As String
        Dim type As LicenseType
        type = CType(Reg.GetValue(RK_LicenseType), LicenseType)

        ' A Basic license is stored without a key, so its type comes from the stored type value
        ' and there is nothing to parse.
        If IsBlank(lic.LicenseKey) AndAlso type = LicenseType.Basic Then

            lic.LicenseType = type
            Return True

        End If

        ' For every other license, number, limit and type are taken from the key itself. The
        ' stored number, type and limit values are not read here.
        ExtractAllInfoFromLicenseKey(lic.LicenseKey, typefirst, lic.LicenseNo, _
                                          Nothing, Nothing, lic.LicenseLimit)

        lic.LicenseType = StrToLicType(typefirst)

        Return True

    End Function

    Public Function StoreLicense(ByRef lic As LicenseData, _
                                Optional ByVal bOmitEmpty As Boolean = False, _
                                Optional ByRef prevType As LicenseType = LicenseType.None) As Boolean

        If lic Is Nothing Then Return False

        Reg.SetRegPath(lic.RegistryPath, lic.SystemLicense)

        Reg.SetValue(lic.LicenseNo, RK_LicenseNo)
        ' The type already in the registry is read before it is overwritten and handed back
        ' through prevType. This lets callers see what the license was before.
        prevType = CType(CInt2(Reg.GetValue(RK_LicenseType)), LicenseType)
        Reg.SetValue(lic.LicenseType, RK_LicenseType)

        ' A blank limit leaves any previously stored Limit value in place.
        If Not IsBlank(lic.LicenseLimit) Then Reg.SetValue(lic.LicenseLimit, RK_Limit)

        Reg.SetValue(lic.LicenseOwner.Firma, RK_Firma)
        Reg.SetValue(lic.LicenseOwner.Lastname, RK_Lastname)
        Reg.SetValue(lic.LicenseOwner.Firstname, RK_Firstname)
        Reg.SetValue(lic.LicenseOwner.Title, RK_Title)

        ' An empty key is still written unless bOmitEmpty is set, so by default saving clears an
        ' older key.
        If lic.LicenseKey.Length > 0 Or Not bOmitEmpty Then Reg.SetValue(lic.LicenseKey, RK_LicenseKey)

        lic.DemoLicenseManager.Store()

        Return True

    End Function

    Public Shared Function GetInternalIdentifier(ByVal lic As LicenseData) As String
        ' Program licenses use the same fixed prefix as the key functions' default. Other licenses
        ' use their LicenseID.
        If lic.IsProgLicense() Then
            Return "NF4:"
        Else
            Return lic.LicenseID
        End If
    End Function

    Public Shared Function LicTypeToString(ByVal Type As LicenseType, _
            Optional ByVal isLimited As Boolean = False, _
            Optional ByVal isSimpleName As Boolean = False) As String

        Dim rtnTyp As String

        Select Case Type

            Case LicenseType.Basic
                rtnTyp = languages.Languages.GetString("LicenseNameBasic")

            Case LicenseType.Professional
                rtnTyp = languages.Languages.GetString("LicenseNameProfessional")

            Case LicenseType.Student
                rtnTyp = languages.Languages.GetString("LicenseNameStudent")

            Case LicenseType.Enterprise
                rtnTyp = languages.Languages.GetString("LicenseNameEnterprise")

            Case LicenseType.Maintenance
                rtnTyp = languages.Languages.GetString("LicenseNameMaintenance")

            Case LicenseType.Standard
                rtnTyp = languages.Languages.GetString("LicenseNameStandard")


                'Neue Typen 2010
            Case LicenseType.EnterpriseReader
                rtnTyp = languages.Languages.GetString("LicenseNameEnterpriseReader")

            ' With isSimpleName, the variant types map to their base type's name. StrToLicType
            ' then reads that name back as the base type, not the variant.
            Case LicenseType.Enterprise2
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterprise")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterprise2")
                End If

            Case LicenseType.Professional2
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameProfessional")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameProfessional2")
                End If

            Case LicenseType.EnterpriseReader2
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterpriseReader")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterpriseReader2")
                End If

            Case LicenseType.Student2
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameStudent")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameStudent2")
                End If


            Case LicenseType.I_Enterprise
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterprise")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterprise_I")
                End If

            Case LicenseType.I_Professional2
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameProfessional")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameProfessional2_I")
                End If

            Case LicenseType.I_Professional
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameProfessional")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameProfessional_I")
                End If

            Case LicenseType.I_EnterpriseReader
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterpriseReader")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameEnterpriseReader_I")
                End If

            Case LicenseType.I_Student2
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameStudent")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameStudent_I")
                End If

            Case LicenseType.I_Team
                If (isSimpleName) Then
                    rtnTyp = languages.Languages.GetString("LicenseNameTeam")
                Else
                    rtnTyp = languages.Languages.GetString("LicenseNameTeam_I")
                End If

            Case LicenseType.Team
                rtnTyp = languages.Languages.GetString("LicenseNameTeam")

            Case Else
                ' Unknown types fall back to a string looked up by numeric id.
                rtnTyp = languages.Languages.GetString(897)

        End Select

        ' The localized "limited" suffix is appended in parentheses to whichever name was chosen.
        If isLimited Then _
            rtnTyp += " (" & languages.Languages.GetString("LicenseNameLimited") & ")"

        Return rtnTyp

    End Function

    Public Shared Function StrToLicType(ByVal Type As String) As LicenseType

        ' Each type accepts its short code from the key or its localized display name, compared
        ' case-insensitively. Checks run in order and the first match wins, so if two localized
        ' names coincide, the earlier type is returned.
        If String.Compare(Type, "BAS", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameBasic"), True) = 0 Then
            Return LicenseType.Basic
        End If

        If String.Compare(Type, "PRO", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameProfessional"), True) = 0 Then
            Return LicenseType.Professional
        End If

        ' The Maintenance display name also maps to Enterprise, so Maintenance cannot round-trip
        ' through LicTypeToString.
        If String.Compare(Type, "ENT", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameEnterprise"), True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameMaintenance"), True) = 0 Then
            Return LicenseType.Enterprise
        End If

        If String.Compare(Type, "EDU", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameStudent"), True) = 0 Then
            Return LicenseType.Student
        End If

        If String.Compare(Type, "EDU2", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameStudent2"), True) = 0 Then
            Return LicenseType.Student2
        End If


        If String.Compare(Type, "ENR", True) = 0 Or _
           String.Compare(Type, languages.Languages.GetString("LicenseNameEnterpriseReader"), True) = 0 Then
            Return LicenseType.EnterpriseReader
        End If

        If String.Compare(Type, "PRO2", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameProfessional2"), True) = 0 Then
            Return LicenseType.Professional2
        End If


        '*_I = Informatik Version 11
        If String.Compare(Type, "PRO2_I", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameProfessional2_I"), True) = 0 Then
            Return LicenseType.I_Professional2
        End If

        If String.Compare(Type, "PRO_I", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameProfessional_I"), True) = 0 Then
            Return LicenseType.I_Professional
        End If

        If String.Compare(Type, "EDU2_I", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameStudent_I"), True) = 0 Then
            Return LicenseType.I_Student2
        End If

        If String.Compare(Type, "ENR_I", True) = 0 Or _
          String.Compare(Type, languages.Languages.GetString("LicenseNameEnterpriseReader_I"), True) = 0 Then
            Return LicenseType.I_EnterpriseReader
        End If


        If String.Compare(Type, "ENT_I", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameEnterprise_I"), True) = 0 Then
            Return LicenseType.I_Enterprise
        End If

        If String.Compare(Type, "TEAM_I", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameTeam_I"), True) = 0 Then
            Return LicenseType.I_Team
        End If

        'Neue Typen 2010
        If String.Compare(Type, "ENT2", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameEnterprise2"), True) = 0 Then
            Return LicenseType.Enterprise2
        End If

        If String.Compare(Type, "ENR2", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameEnterpriseReader2"), True) = 0 Then
            Return LicenseType.EnterpriseReader2
        End If
        'ende Neue Typen


        If String.Compare(Type, "TEAM", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameTeam"), True) = 0 Then
            Return LicenseType.Team
        End If

        ' Both the STD and STD_STRUCT codes map to Standard.
        If String.Compare(Type, "STD", True) = 0 Or _
           String.Compare(Type, "STD_STRUCT", True) = 0 Or _
            String.Compare(Type, languages.Languages.GetString("LicenseNameStandard"), True) = 0 Then
            Return LicenseType.Standard
        End If

        ' Any unmatched text, including an empty one, gives None.
        Return LicenseType.None

    End Function

End Class


Public Class RegLicenseOptions
    Inherits [lib].RegOptions

    Public Sub New(ByVal regPath As String)
        ' This constructor always uses the current-user hive.
        MyBase.New(Registry.CurrentUser, regPath)
    End Sub


    Public Sub New(ByVal regPath As String, _
                       ByVal useSysKey As Boolean)

        ' The base class is created on the current-user hive first, then SetRegPath moves it to
        ' the hive chosen by useSysKey.
        MyBase.New(Registry.CurrentUser, regPath)

        SetRegPath(regPath, useSysKey)

    End Sub


    Public Sub SetValue(ByVal regValue As Object, ByVal regKey As String)

        ' Writes go through the base OptionIO with the value first and the value name second. This
        ' is the reverse of how the base call might be read.
        MyBase.OptionIO([lib].Options.nfIODirEnum.Write, regValue, regKey, "", Nothing)

    End Sub

    Public Function GetValue(ByVal regKey As Object) As Object

        Dim retVal As Object = Nothing

        ' Reads pass retVal to OptionIO to receive the stored value. If OptionIO leaves it
        ' unchanged, the result is Nothing.
        MyBase.OptionIO([lib].Options.nfIODirEnum.Read, retVal, CStr(regKey), "", Nothing)

        Return retVal

    End Function

    Private Sub SetRegRoot(ByVal isSysLicense As Boolean)

        If isSysLicense Then
            MyBase.ChangeRegRoot(Registry.LocalMachine)
        Else
            MyBase.ChangeRegRoot(Registry.CurrentUser)
        End If

    End Sub

    Public Sub SetRegPath(ByVal RegPath As String, ByVal isSysLicense As Boolean)

        ' The root must change before the path, because the path is resolved under the current
        ' root.
        Me.SetRegRoot(isSysLicense)

        MyBase.ChangeRegPath(RegPath)

    End Sub

    ''' <summary>
    ''' Only checks whether the key can be opened read-only in the chosen hive. It doesn't change
    ''' this object's root or path.
    ''' </summary>
    Public Function KeyExists(ByVal Key As String, ByVal isSysLicense As Boolean) As Boolean
        Dim rk As RegistryKey

        If isSysLicense Then

            rk = Registry.LocalMachine.OpenSubKey(Key, False)

            If Not rk Is Nothing Then Return True

        Else

            rk = Registry.CurrentUser.OpenSubKey(Key, False)

            If Not rk Is Nothing Then Return True

        End If
        Return False
    End Function

End Class

End Namespace
