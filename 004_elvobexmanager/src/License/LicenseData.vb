Imports elvobex.lib
Imports elvobex.manager.License
Imports elvobex.lib.AppServices

Namespace License
''' <summary>
''' Holds one licence. LicenseID selects the registry path and whether it is a program or a
''' structure licence.
''' </summary>
Public Class LicenseData
    Private LicID As String
    Private LicNo As String = ""
    Private LicKey As String
    Private LicType As LicensingHelpModule.LicenseType = LicensingHelpModule.LicenseType.None
    Private LicLimitStr As String = Nothing
    Private LicLimitDate As Date
    Private LicLimitDays As Integer                                         'Datum und Zeitraum in Tagen, können bei Lic-Initialisierung gleichgesetzt werden
    Private LicLimitType As LicensingHelpModule.LicenseLimitType = LicensingHelpModule.LicenseLimitType.None
    Private LicOwner As LicenseOwner = New LicenseOwner()
    Private LicKeyHash As Integer                                           'Prüfsumme um zu sehen, ob der key bei den Teilmodulvergleichen gleich wie der Manager2-Key ist
    Protected dlm As DemoLicenseManager = New DemoLicenseManager()
    Public Enable30DaysDemo As Boolean = True
    Private ProgLicense As Boolean                                          'Programm oder Strukturlizenz (wichtig für ID-Eigenschaft)
    Private LicRegKey As String = Nothing                                   'Registry Pfad für Lizenz-Datenspeicherung
    Private SysLicense As Boolean = False                                   'Je nach System-/User-Struktur registry verwenden (siehe frmStruct.SetStructure)

    Public ReadOnly Property DemoLicenseManager() As DemoLicenseManager
        Get
            Return dlm
        End Get
    End Property


    Public Property LicenseID() As String
        Get
            Return LicID
        End Get
        Set(ByVal Value As String)
            ' "NF4:" (in any case) or a blank value selects the program licence path. Any other ID
            ' gets its own path under Structures.
            If String.Compare(Value.Trim(), "NF4:", True) = 0 Or Value.Trim() = "" Then
                LicID = ""
                LicRegKey = "Software\Elvobex\Manager\4.0\License"
                ProgLicense = True
            Else
                LicID = Value.Trim()
                LicRegKey = "Software\Elvobex\Manager\4.0\Structures\" & LicenseID & "\License"
                ProgLicense = False
            End If

            ' Reloads the demo state from the new path. This happens on every assignment, and a
            ' digest mismatch in Load ends the process.
            dlm.SetRegkey(LicRegKey, SystemLicense)
            dlm.Load()
        End Set
    End Property

    Public Property LicenseNo() As String
        Get
            ' Gibt die Lizenznummer zurück
            Return LicNo
        End Get
        Set(ByVal Value As String)
            ' Setzt die Lizenznummer
            LicNo = Value
        End Set
    End Property

    Public Property LicenseKey() As String
        Get
            Return LicKey
        End Get
        Set(ByVal Value As String)
            LicKey = Value
        End Set
    End Property

    Public Property LicenseType() As LicensingHelpModule.LicenseType
        Get
            ' Gibt Lizenztyp zurück
            Return LicType
        End Get
        Set(ByVal Value As LicensingHelpModule.LicenseType)
            ' Setzt Lizenztyp
            LicType = Value
        End Set
    End Property

    Public Property LicenseOwner() As LicenseOwner
        Get
            Return LicOwner
        End Get
        Set(ByVal Value As LicenseOwner)
            ' Nothing is ignored, so LicOwner is never Nothing through this setter.
            If Value Is Nothing _
            Then Exit Property
            LicOwner = Value
        End Set
    End Property

    Public ReadOnly Property RegistryPath() As String
        Get
            RegistryPath = LicRegKey
        End Get
    End Property

    ''' <summary>
    ''' Only a value accepted by ExtractLimitData is stored. A Days limit computes its end date from
    ''' today, while a TillDate limit is taken as given.
    ''' </summary>
    Public Property LicenseLimit() As String
        Get
            Return LicLimitStr
        End Get
        Set(ByVal Value As String)
            Dim isTimespan As Boolean = True
            If Not Value Is Nothing Then
                Dim data As Object = Nothing

                If ExtractLimitData(Value, LicLimitType, data) Then
                    LicLimitStr = Value
                    Select Case LicLimitType
                        Case LicensingHelpModule.LicenseLimitType.Days
                            LicLimitDays = data
                            StartDemoPeriod()
                        Case LicensingHelpModule.LicenseLimitType.TillDate
                            isTimespan = False
                            LicLimitDate = data
                    End Select

                    If Not LicLimitDate.Equals(Date.MinValue) Then
                        'normalize a timespan situation to a timeslot situation
                        If isTimespan Then
                            If Not dlm.CanStartTimespan() Then
                                Exit Property
                            End If
                        End If
                        dlm.StartDemo(LicLimitDate, isTimespan)
                    End If
                End If
            Else
                ' Null oder Nothing übergeben
                LicLimitType = LicensingHelpModule.LicenseLimitType.None
            End If
        End Set
    End Property

    Public ReadOnly Property SystemLicense() As Boolean
        Get
            ' Gibt zurück, ob es sich um eine Systemlizenz handelt
            Return SysLicense
        End Get
    End Property

#Region "Functions & Methods"

    Public Function IsProgLicense() As Boolean
        ' Funktion: Gibt zurück, ob es sich um eine Programmlizenz handelt (keine Testversion)
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Boolean

        IsProgLicense = ProgLicense
        ' *** Ende
    End Function


    ''' <summary>
    ''' Needs a licence type other than None and a non-blank limit string.
    ''' </summary>
    Public Function IsTimeLimitLicense() As Boolean
        ' Funktion: Gibt zurück, ob es sich um eine zeitlich begrenzte Lizenz (Demo) handelt
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Boolean

        If LicenseType = LicensingHelpModule.LicenseType.None Then
            IsTimeLimitLicense = False                          'Um die Lizenzart zu definieren wäre es sehr unlogisch nicht mal das zu wissen
        Else
            If Not IsBlank(LicenseLimit) Then
                Return True
            Else
                Return False
            End If
        End If

        ' *** Ende
    End Function


    Public Function KeylessLicense() As Boolean
        ' Gibt an, ob das Programm keiner Lizenz bedarf
        If LicType = LicensingHelpModule.LicenseType.Basic Then
            KeylessLicense = True
        Else
            KeylessLicense = False
        End If
    End Function


    ''' <summary>
    ''' The order matters. None is always invalid. Basic and every time-limited licence pass without
    ''' a key check. Everything else checks the key against "NF4:" for program licences or the
    ''' licence ID for structure licences, plus the owner's names.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' Funktion: Prüft, ob die Lizenzdaten einem gültigen Schlüssel entsprechen
        ' Dazu wird die Lizenznummer des gespeicherten Lizenz-Datenobjekts
        ' mit dem Lizenzschlüssel verglichen.
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Boolean

        ' Wenn Lizenztyp None ist -> Ungültige Lizenz
        If LicenseType = LicensingHelpModule.LicenseType.None Then
            Return False
        End If

        ' Prüfung der Lizenzdaten. Im Zweifelsfall bei Bedarf DoLic aufrufen
        ' KeylessLicense: Keine Lizenznummer & kein key, preview
        ' TimeLimit und ProgLicense: Timelimit, keine nummer, kein key
        If KeylessLicense() _
        Or (IsTimeLimitLicense() And IsProgLicense()) Then
            Return True
        ElseIf (Not IsProgLicense()) And IsTimeLimitLicense() Then  'Timelimit, nummer, kein key
            Return True
        Else
            If IsProgLicense() _
            Then Return LicensingHelper.CheckLicenseKey(LicenseKey, "NF4:", Nothing, LicOwner.Firma, LicOwner.Lastname, LicOwner.Firstname) _
            Else Return LicensingHelper.CheckLicenseKey(LicenseKey, LicenseID, Nothing, LicOwner.Firma, LicOwner.Lastname, LicOwner.Firstname)
        End If

        ' *** Ende
    End Function


    ''' <summary>
    ''' A licence without a limit never expires. With Enable30DaysDemo False, every limited licence
    ''' counts as expired.
    ''' </summary>
    Public Function IsExpired() As Boolean
        If IsBlank(LicenseLimit) Then
            Return False
        End If

        If Enable30DaysDemo = True AndAlso _
        dlm.IsExpired() = False Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Reloads the demo state from the chosen registry hive, using the path set earlier through
    ''' LicenseID.
    ''' </summary>
    Public Sub SetSysLicense(ByVal isSysLicense As Boolean)
        SysLicense = isSysLicense
        dlm.SetRegkey(LicRegKey, SystemLicense)
        dlm.Load()
    End Sub


    ''' <summary>
    ''' Without Prefix, LicenseID must have been set first, otherwise this throws.
    ''' </summary>
    Public Sub SetData(ByVal LicenseKey As String, ByVal Type As Object, ByVal No As String, Optional ByVal Limit As String = Nothing, Optional ByVal Prefix As String = Nothing)
        'Benötigt Prefix oder nur bereits gesetzte LicID und LicRegKey zur Speicherung der Limit Pfade (kommen aus 'LicenseID')
        If Prefix Is Nothing Then
            If Not (LicID Is Nothing Or LicRegKey Is Nothing) Then   'Necessary?
                'Must be .ProgLicense \\ LicenseID is set before (and can't be nothing)   LicenseID sets all paths
            Else
                Throw New Exception("LicenseData@SetData: Wrong call! LicenseID isn't defined!")
            End If
        End If

        ' Funktion: Setzt die Lizenzdaten
        ' ******************
        ' *** ParamsIn ***
        ' LicenseKey, Lizenzschlüssel, Pflicht
        ' Type, Lizenztyp, Pflicht
        ' No, Lizenznummer, Pflicht
        ' Limit, Lizenzlimit, Optional
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Leer

        LicKey = LicenseKey                                                                 'Load/Save
        ' Type may be a string name or a LicenseType. Anything else gives None.
        If TypeOf Type Is String Then
            LicType = LicensingHelper.StrToLicType(Type)
        ElseIf TypeOf Type Is LicensingHelpModule.LicenseType Then
            LicenseType = Type
        Else
            LicType = LicensingHelpModule.LicenseType.None
        End If
        LicNo = No                                                                          'Load/Save
        ' Goes through the property, so the limit is parsed and a demo may start. Passing Nothing
        ' sets the limit type to None.
        LicenseLimit = Limit

        ' *** Ende
    End Sub


    Public Sub SetOwner(Optional ByVal Firma As String = "", Optional ByVal Lastname As String = "", Optional ByVal Fstname As String = "", Optional ByVal Title As String = "")
        ' Funktion: Setzt die Lizenzdaten
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Leer

        LicOwner.Firma = Firma
        LicOwner.Lastname = Lastname
        LicOwner.Firstname = Fstname
        LicOwner.Title = Title

        ' *** Ende
    End Sub


    ''' <summary>
    ''' Only Days limits are handled, and only while no timespan has been used. For example, 30 days
    ''' from the 1st gives the 31st.
    ''' </summary>
    Public Sub StartDemoPeriod()
        ' Funktion: setzuDatum + FortsetzezufügeTage = Ablaufdatum
        ' (Start Demoperiode)
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Leer

        If LicLimitType <> LicensingHelpModule.LicenseLimitType.None And LicLimitType <> LicensingHelpModule.LicenseLimitType.Unknown Then
            If LicLimitType = LicensingHelpModule.LicenseLimitType.Days Then
                If dlm.CanStartTimespan() Then
                    ' Truncating the OLE date drops the time, so the end date falls at midnight.
                    Dim ds As String = Math.Truncate(Date.Today.ToOADate + LicLimitDays).ToString
                    LicLimitDate = Date.FromOADate(Double.Parse(ds))
                End If
            End If
        End If

        ' *** Ende
    End Sub


    ''' <summary>
    ''' Reads the stored demo end date, not LicLimitDate.
    ''' </summary>
    Public Function GetDaysLeft() As Integer
        ' Funktion: Zeigt resttage von der demoperiod bis zum Ablaufszeitpunkt
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Integer

        Return dlm.DaysLeft

        ' *** Ende
    End Function


    Public Function GetLimitType() As LicensingHelpModule.LicenseLimitType
        Return LicLimitType
    End Function


    ''' <summary>
    ''' Days returns an Integer, TillDate returns a Date, and any other type returns Nothing.
    ''' </summary>
    Public Function GetLimitPeriod() As Object
        ' Funktion: Gibt Limit entsprechend seines Typs in der jeweils anderen
        ' Dateneinheit zurück (Date => Days und andersrum)
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Object
        Select Case LicLimitType
            Case LicensingHelpModule.LicenseLimitType.Days
                Return LicLimitDays
            Case LicensingHelpModule.LicenseLimitType.TillDate
                Return LicLimitDate
            Case Else
                Return Nothing
        End Select
    End Function


    ''' <summary>
    ''' Gives the short date of Date.MinValue when no limit is stored.
    ''' </summary>
    Public Function GetLimitDate() As String
        Return dlm.EndDate.ToShortDateString()
    End Function


    ''' <summary>
    ''' Unless WithoutLicenseID is True, dlm becomes Nothing. LicenseID must then be set again
    ''' before anything uses dlm.
    ''' </summary>
    Public Sub Reset(Optional ByVal WithoutLicenseID As Boolean = False)
        ' Funktion: Setzt alle Lizenzdaten zurück
        ' ******************
        ' *** ParamsOut ***
        ' *** Nur Return -> Leer
        '
        'Bis auf LicensID, die drauf bleibt O1 (und somit den reg-pfad) die muss manuell zurückgesetzt werden, da sie selten verändert wird(forms->managerlize).
        'Das einzige Problem was sich ergeben könnte ist ,dass eine strukturlize als programmlizenz gewertet werden könnte.
        'Echter Ansatz --> Reset ohne Ausnahme, sondern neues "NOREG as boolean" 
        'Manager 96 = Manager2, Manager3 and Manager4run benötigen verschiedene Regs, über welches Licobjekt
        If Not WithoutLicenseID Then
            LicID = Nothing
            ProgLicense = True
            LicRegKey = Nothing
            dlm = Nothing

        End If

        LicNo = Nothing
        LicKey = Nothing
        LicType = LicensingHelpModule.LicenseType.None
        LicLimitStr = Nothing
        LicLimitDate = Date.FromOADate(0)
        LicLimitDays = 0
        LicLimitType = LicensingHelpModule.LicenseLimitType.None

        ' The owner object is kept and only its fields are cleared.
        With LicOwner
            .Firma = Nothing
            .Lastname = Nothing
            .Firstname = Nothing
            .Title = Nothing
        End With

        LicKeyHash = Nothing
        SysLicense = False
        ' *** Ende
    End Sub
#End Region

End Class

End Namespace
