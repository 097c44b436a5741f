Imports Microsoft.Win32

Public Class LicenseTests
    Private Const ProgramLicenceKey As String = "Software\Elvobex\Manager\4.0\License"
    Private ReadOnly Helper As New LicensingHelper

    Public Sub New()
        languages.Initialize()
        Registry.CurrentUser.DeleteSubKeyTree(ProgramLicenceKey, False)
    End Sub

    ''' <summary>Stores a new program licence as the licence assistant does, and loads it back.</summary>
    Private Function StoreAndLoad(ByVal demo As Boolean) As LicenseData
        Dim chosen As New LicenseData With {.LicenseID = ""}
        If demo Then Helper.CreateEvaluationLicense(chosen) Else Helper.CreateBasicLicense(chosen)
        Assert.True(chosen.IsValid AndAlso Not chosen.IsExpired)
        Helper.StoreLicense(chosen, False, Nothing)
        Dim loaded As New LicenseData With {.LicenseID = ""}
        Assert.True(Helper.LoadLicense(loaded))
        Return loaded
    End Function

    <Fact>
    Public Sub BasicLicenceIsStoredAndLoaded()
        Dim loaded = StoreAndLoad(False)
        Assert.Equal(LicensingHelpModule.LicenseType.Basic, loaded.LicenseType)
        Assert.True(loaded.IsValid)
        Assert.False(loaded.IsExpired)
        Assert.False(loaded.IsTimeLimitLicense)
    End Sub

    <Fact>
    Public Sub DemoRunsThirtyDaysAndExpiresAfterItsEndDate()
        Dim loaded = StoreAndLoad(True)
        Assert.Equal(LicensingHelpModule.LicenseType.Enterprise, loaded.LicenseType)
        Assert.Equal(30, loaded.GetDaysLeft())
        Assert.False(loaded.IsExpired)
        Assert.False(loaded.DemoLicenseManager.CanStartTimespan())

        ' The end date has passed: the stored demo is still valid, but expired.
        loaded.DemoLicenseManager.StartDemo(Date.Today.AddDays(-1), False)
        Helper.StoreLicense(loaded, False, Nothing)
        Dim later As New LicenseData With {.LicenseID = ""}
        Helper.LoadLicense(later)
        Assert.True(later.IsValid)
        Assert.True(later.IsExpired)
    End Sub

    <Fact>
    Public Sub TamperedStoredDemoIsRefused()
        StoreAndLoad(True)
        ' Someone moves the stored end date a year on.
        Using key = Registry.CurrentUser.OpenSubKey(ProgramLicenceKey, True)
            key.SetValue("xdlm2", Date.Today.AddYears(1).ToBinary().ToString())
            key.Flush()
        End Using
        ' Loading it tells the user and ends the program, so that runs in a process of its own.
        Try
            Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" -method {2} -noshadow",
                Environment.GetCommandLineArgs()(0), GetType(LicenseTests).Assembly.Location,
                GetType(LicenceInChildProcess).FullName & "." & NameOf(LicenceInChildProcess.LoadStoredLicence))) With {.UseShellExecute = False}
            start.EnvironmentVariables("ELVOBEX_TEST_CHILD") = "1"
            Using child = Process.Start(start)
                Assert.True(child.WaitForExit(120000))
                Assert.Equal(255, child.ExitCode)
            End Using
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(ProgramLicenceKey, False)
        End Try
    End Sub

End Class

Public Class LicenceInChildProcess
    <ChildProcessFact>
    Public Sub LoadStoredLicence()
        Using New DialogCloser
            Call New LicensingHelper().LoadLicense2(New LicenseData With {.LicenseID = ""})
        End Using
    End Sub
End Class
