Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Options, the program licence and a second start's arguments, in the running program.
''' </summary>
<Collection("program")>
Public Class SettingsLicenceAndStartTests
    Private ReadOnly Program As ProgramDriver

    Public Sub New(ByVal running As RunningProgram)
        Program = running.Driver
    End Sub

    ''' <summary>Sets the days export files are kept in the options dialog and closes it with OK.</summary>
    Private Sub SetExportKeepDaysInDialog(ByVal days As Integer)
        Program.DoCommandInDialog("ID_Options", "OptionsForm", "ExportFolderKeepDaysValue", "Value", days, "OkButton")
    End Sub

    <Fact>
    Public Sub OptionSetInTheDialogIsReadBackAfterARestart()
        Dim before As Integer = CInt(Program.OptionAfterRestart("ExportFolderKeepDays"))
        Dim changed As Integer = before Mod 300 + 7
        Dim engine As Object = Program.OptionAfterRestart("SearchEngine")
        SetExportKeepDaysInDialog(changed)
        Try
            Assert.Equal(changed, CInt(Program.OptionAfterRestart("ExportFolderKeepDays")))
            Assert.Equal(engine, Program.OptionAfterRestart("SearchEngine"))
        Finally
            SetExportKeepDaysInDialog(before)
        End Try
    End Sub

    <Fact>
    Public Sub PolicyOverrideFileWinsOverTheDialog()
        Const PolicyKey As String = "Software\Policies\Elvobex\Manager"
        Dim source As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        File.WriteAllText(source, "[General]" & vbLf & "ExportFolderKeepDays=9" & vbLf)
        Dim before As Integer = CInt(Program.OptionAfterRestart("ExportFolderKeepDays"))
        Program.SetUserRegistryValue(PolicyKey, "OptionsOverrideFile", source)
        Try
            SetExportKeepDaysInDialog(2)
            Assert.Equal(9, CInt(Program.OptionAfterRestart("ExportFolderKeepDays")))
        Finally
            Program.SetUserRegistryValue(PolicyKey, Nothing, Nothing)
            File.Delete(source)
            SetExportKeepDaysInDialog(before)
        End Try
    End Sub

    <Fact>
    Public Sub InvalidLicenceFileIsRefused()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".nl4")
        ' A line of the right form whose key does not check out.
        IO.File.WriteAllText(file, "NF4:|Company|Last|First|Dr.|ENT-12345-LP30-00000-00000" & vbLf)
        Dim licence As LicensingHelpModule.LicenseType = Program.ProgramLicenceType()
        Dim answered As Integer = Program.Messages().Length
        Try
            ' /L: registers silently and opens no window.
            Assert.False(Program.StartNewWindow({"/L:" & file}))
            Assert.Equal(licence, Program.ProgramLicenceType())
            Assert.Equal({languages.GetString(963)}, Program.Messages().Skip(answered))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub FileArgumentOpensThatStructure()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim filePath As String = Path.Combine(folder, "Argument.nf4")
        Program.DoCommand("ID_New", filePath)
        Program.DoCommand("ID_Close")
        Assert.True(Program.StartNewWindow({filePath}))
        Assert.True(Program.IsStructureOpen())
        Assert.Equal({"Structure"}, Program.TreeTopNodes())
        Program.DoCommand("ID_Close")
    End Sub
End Class

''' <summary>
''' /TRACE, in a program started on its own (a temporary home and temp folder) with a licence file
''' to register: its trace log holds the lines of the start up to its first message box.
''' </summary>
Public Class TraceSwitchTests
    <Fact>
    Public Sub TraceWritesTheStartsLines()
        Dim home As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(home)
        Dim log As String = Path.Combine(home, ".config", "Elvobex", "tracelog.txt")
        Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "elvobexmanager.exe")
        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" /TRACE /L:""{1}""", program, Path.Combine(home, "none.nl4"))) With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = home
        start.EnvironmentVariables("TMPDIR") = home
        Using child = Process.Start(start)
            Try
                Dim until As Date = Date.Now.AddMinutes(2)
                While Date.Now < until AndAlso Not (File.Exists(log) AndAlso ReadShared(log).Contains("main.06"))
                    Threading.Thread.Sleep(500)
                End While
                Dim lines As String = ReadShared(log)
                Assert.Contains("main.01", lines)
                Assert.Contains("main.06", lines)
            Finally
                ' The start's first message box (the helper component is not installed) waits for the user.
                If Not child.HasExited Then child.Kill()
            End Try
        End Using
    End Sub

    Private Shared Function ReadShared(ByVal file As String) As String
        Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function
End Class

''' <summary>
''' Plug-in deployment as its dialog applies it (the machine part of the registry lives in the
''' folder tests/run.sh gives MONO_REGISTRY_PATH).
''' </summary>
Public Class PluginDeploymentTests
    <Fact>
    Public Sub OfficePluginIsWrittenAndRemovedAgain()
        languages.Initialize()
        Const WordAddin As String = "Software\Microsoft\Office\Word\Addins\NormAddIn.Connect_Word"
        Dim deployer As New deployment.PluginDeployerMain(False, False)
        ' Only the Office add-in is chosen (the choices stay, as the dialog leaves them).
        For Each other In {deployment.PluginDeployerMain.AcrobatDeployer, deployment.PluginDeployerMain.IeDeployer, deployment.PluginDeployerMain.ShellDeployer}
            other.SetConfigState(False)
        Next
        deployment.PluginDeployerMain.OfficeDeployer.SetConfigState(True)
        deployer.DoApplyConfiguration()
        Assert.True(Util.RegKeyExists(RegistryHive.LocalMachine, WordAddin))
        deployment.PluginDeployerMain.OfficeDeployer.SetConfigState(False)
        deployer.DoApplyConfiguration()
        Assert.False(Util.RegKeyExists(RegistryHive.LocalMachine, WordAddin))
    End Sub
End Class
