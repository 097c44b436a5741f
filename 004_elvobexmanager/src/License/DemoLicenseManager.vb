' Keeps a demo license's end date and whether a timespan demo has been used, and persists both as
' registry values under the key given to SetRegkey. SetRegkey has to come before Load or Store,
' because both open RegLicenseOptions with that key and flag. StartDemo changes only the in-memory
' state until Store writes a salt, the end date, a used-timespan marker and a digest over the
' three. Load reads them back and ends the process when the digest does not match.
Imports elvobex.lib
Imports elvobex.lib.AppServices


Namespace License
Public Class DemoLicenseManager
    ''' <summary>
    ''' Date.MinValue means that no limit is set, and LimitExists and IsExpired depend on that.
    ''' </summary>
    Protected myEndDate As Date = Date.MinValue
    Protected licRegKey As String
    Protected myUsedTimespan As Boolean                 'eigentlich noch ein Streitfall: if true - Demo akzeptieren
    Protected isSysKey As Boolean

    ''' <summary>
    ''' Registry value names that Store writes and Load reads.
    ''' </summary>
    Private Const RK_UsedTimespan As String = "xdlm4"
    Private Const RK_Salt As String = "xdlm3"
    Private Const RK_Limit As String = "xdlm2"
    Private Const RK_Hash As String = "xdlm1"

    Public Sub SetRegkey(ByVal licRegKey As String, ByVal isSysKey As Boolean)
        Me.licRegKey = licRegKey
        Me.isSysKey = isSysKey
    End Sub

    Protected Function LimitExists() As Boolean
        Return Not myEndDate.Equals(Date.MinValue)
    End Function

    Public Function CanStartTimespan() As Boolean
        Return Not myUsedTimespan
    End Function

    Public Shared Function myToday() As Date
        If NormDebug Then
            Return Date.Today
        Else
            Return Date.Today
        End If
    End Function


    Public Function IsExpired() As Boolean
        If LimitExists() = False Then Return False
        ' Expired only when the end date lies strictly before today, so the end day still counts:
        ' when today equals the end date, Compare returns 0 and the result is False.
        If Date.Compare(myEndDate, myToday()) < 0 Then
            Return True
        End If
        Return False
    End Function

    Public Function DaysLeft() As Integer
        ' Whole-day difference of the OLE dates: an end date five days after today gives 5, and
        ' yesterday gives -1.
        Return Math.Truncate(myEndDate.ToOADate()) - Math.Truncate(Date.Today.ToOADate())
    End Function


    Public ReadOnly Property EndDate() As Date
        Get
            Return myEndDate
        End Get
    End Property

    Public Sub StartDemo(ByVal endDate As System.DateTime, ByVal isTimeSpan As Boolean)
        ' A second timespan demo is refused, while fixed end dates (isTimeSpan False) can be set
        ' again and leave the flag alone.
        If myUsedTimespan And isTimeSpan Then
            Throw New ex.ProgrammingError("StartDemo was called for a timespan although a timespan demo was already started before.")
        End If

        myEndDate = endDate
        If isTimeSpan Then
            myUsedTimespan = True
        End If
    End Sub

    Public Sub Store()
        Dim hashi As String
        Dim salt As String, undc As String, limit As String
        Dim rlo As RegLicenseOptions

        rlo = New RegLicenseOptions(licRegKey, isSysKey)

        limit = myEndDate.ToBinary()

        salt = rlo.GetValue(RK_Salt)
        ' An existing salt is reused, so only a key without stored data gets a new random salt.
        If IsBlank(salt) Then
            salt = CInt(Rnd(CSng(Date.Now.ToOADate())) * 2147483647)
        End If

        ' The marker is derived from the salt, and Load only checks that it is nonzero; without a
        ' used timespan it becomes "0" below.
        If myUsedTimespan Then
            undc = CInt(salt) Xor CInt("&H6AEAEAEA")
        End If

        If undc = "" Then
            undc = "0"
        End If

        If limit = "" Then
            limit = "0"
        End If

        hashi = LicensingHelper.GetStringDigest(salt & undc & limit, 31, 18)

        rlo.SetValue(salt, RK_Salt)
        rlo.SetValue(limit, RK_Limit)
        rlo.SetValue(hashi, RK_Hash)
        rlo.SetValue(undc, RK_UsedTimespan)
    End Sub


    Public Sub Load()
        Dim hashi As String, ok As Byte
        Dim salt As String, undc As String, limit As String
        Dim rlo As RegLicenseOptions

        rlo = New RegLicenseOptions(licRegKey, isSysKey)

        limit = rlo.GetValue(RK_Limit)
        salt = rlo.GetValue(RK_Salt)
        hashi = rlo.GetValue(RK_Hash)
        undc = rlo.GetValue(RK_UsedTimespan)

        If IsBlank(salt) And IsBlank(undc) And IsBlank(limit) And IsBlank(hashi) Then
            'Es existieren noch keine Lizenzdaten
            Exit Sub
        End If

        ' Same normalization as in Store, so the recomputed digest matches one that was written
        ' for empty values.
        If undc = "" Then
            undc = "0"
        End If

        If limit = "" Then
            limit = "0"
        End If

        ok = CDbl(hashi) = LicensingHelper.GetStringDigest(salt & undc & limit, 31, 18)

        If ok = False Then
            MsgBox2(Nothing, "License format error. Please report to manufacturer.", MsgBoxStyle.OkOnly, Nothing)
            WinAPI.TerminateProcess(WinAPI.GetCurrentProcess, -1)
        End If

        If IsBlank(limit) Then
            myEndDate = Date.MinValue
        Else
            myEndDate = Date.FromBinary(limit)
        End If

        myUsedTimespan = CInt2(undc) <> 0
    End Sub

End Class
End Namespace
