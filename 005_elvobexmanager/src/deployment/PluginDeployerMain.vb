' Coordinates plug-in deployment across a shared list of four deployers derived from
' PluginDeployerBase. InitClass fills the list once per process. Every PluginDeployerMain
' constructor hands itself to each deployer through Init, so the shared deployers read the flags
' of the most recently created instance. The entry points decide whether to show the configuration
' dialog, apply each plug-in's stored choice, or remove everything. Each choice lives in an HKLM
' subkey named by ConfigKeyName under ConfigRegPath, whose default value is Activate or
' Deactivate, and a missing value is treated as Activate.
Option Compare Text

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports elvobex.lib
Imports elvobex.lib.ex
Imports elvobex.manager.languages
Imports Microsoft.Win32
Imports WinAPI = elvobex.lib.WinAPI

Namespace deployment
#Region "PluginDeployerMain"
Public Class PluginDeployerMain
#Region "Fields, Props"
	''' <summary>
	''' Set only by the three-argument constructor; deployers use it to let errors reach the
	''' installer instead of just reporting them.
	''' </summary>
	Public ReadOnly CallFromInstaller As Boolean
    Public ReadOnly Standalone As Boolean
    Public ReadOnly IsElevation As Boolean
	Protected finished As Boolean
    ''' <summary>
    ''' Silent turns the Acrobat-running prompt into an exception.
    ''' </summary>
    Public Silent As Boolean

    Public Shared ReadOnly Deployers As New List(Of PluginDeployerBase)
	Public Shared AcrobatDeployer As PluginAcrobatDeployer = New PluginAcrobatDeployer
	Public Shared OfficeDeployer As PluginOfficeDeployer = New PluginOfficeDeployer
	Public Shared IeDeployer As PluginIeDeployer = New PluginIeDeployer
	Public Shared ShellDeployer As PluginShellDeployer = New PluginShellDeployer

    Private Shared bClassInitialized As Boolean
    Private Shared appInstallPath As String   ' Application.StartupPath may be wrong!
#End Region

#Region "Constructor"
	''' <summary>
	''' This constructor alone leaves all ReadOnly flags False.
	''' </summary>
	Public Sub New()
        InitClass()
		For Each deployer As PluginDeployerBase In Deployers
			deployer.Init(Me)
		Next
	End Sub

	Public Shared Sub InitClass()
		' The guard keeps repeated construction from adding the same deployers to the list twice.
		If bClassInitialized Then Return
		bClassInitialized = True
		Deployers.Add(AcrobatDeployer)
		Deployers.Add(OfficeDeployer)
		Deployers.Add(IeDeployer)
		Deployers.Add(ShellDeployer)
    End Sub
#End Region

#Region "Methods - toplevel"
    ''' <summary>
    ''' Chooses the Languages.GetString overload by which parameters are given. Any exception is
    ''' swallowed, and the function then returns Nothing.
    ''' </summary>
    Public Shared Function InternalGetString(ByVal strID As String, Optional ByVal param1 As String = Nothing, Optional ByVal param2 As String = Nothing) As String
        Try
            If param1 Is Nothing And param2 Is Nothing Then
                Return elvobex.manager.languages.Languages.GetString(strID)
            ElseIf param2 Is Nothing Then
                Return elvobex.manager.languages.Languages.GetString(strID, param1)
            Else
                Return elvobex.manager.languages.Languages.GetString(strID, param1, param2)
            End If
        Catch ex As Exception
            ' Ignore
        End Try
    End Function

    ''' <summary>
    ''' Shows the deployment dialog modally; its result is not used here.
    ''' </summary>
    Public Sub DoConfigureUI(ByVal window As Form, ByVal closeOnOK As Boolean)
        Dim dialog As PluginDeployForm = New PluginDeployForm(window, Me, closeOnOK)
        Dim dr As DialogResult = AppServices.ShowModalDialog(window, dialog)
    End Sub

	''' <summary>
	''' The dialog appears only when at least one plug-in has no config key yet, meaning it still
	''' needs a choice.
	''' </summary>
	Public Sub DoInstall()
		If CheckForNewPlugins() Then
			DoConfigureUI(Nothing, True)
		End If
	End Sub

	''' <summary>
	''' Stored choices are applied silently only when every plug-in already has a key; otherwise
	''' nothing happens.
	''' </summary>
	Public Sub DoUpdate()
		If Not CheckForNewPlugins() Then
			DoApplyConfiguration()
		End If
	End Sub

    Protected Function CheckForNewPlugins() As Boolean
        Return Not Deployers.TrueForAll(AddressOf ExistsConfigKey)
    End Function

    Protected Shared Function ExistsConfigKey(ByVal pd As PluginDeployerBase) As Boolean
        Return pd.ExistsConfigKey()
    End Function

    Public Sub DoApplyConfiguration()
        Deployers.ForEach(AddressOf ApplyConfiguration)
    End Sub

    ''' <summary>
    ''' Brings one plug-in in line with its stored choice, and reading the choice creates a missing
    ''' value as Activate. avail is false only for a plug-in that cannot be activated and is not
    ''' active, so a missing host application leaves it alone. Example: Activate, inactive and
    ''' activatable gives Install; Deactivate and active gives Remove.
    ''' </summary>
    Protected Shared Sub ApplyConfiguration(ByVal pd As PluginDeployerBase)
        Dim activate, active, cannotActivate As Boolean
        pd.GetConfigState(activate, False)
        pd.GetPluginState(active, cannotActivate, Nothing)
        Dim avail As Boolean = (Not cannotActivate) Or active
        If (avail And activate <> active) Then
            If activate Then
                pd.Install()
            Else
                pd.Remove()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes every active plug-in. On an update the config tree is kept, so the user's choices
    ''' survive.
    ''' </summary>
    Public Sub DoUninstall(ByVal isUpdate As Boolean)
        Deployers.ForEach(AddressOf RemovePlugin)
        If isUpdate Then Return
        ' Remove config
        RemoveConfig()
    End Sub

    Protected Sub RemoveConfig()
        Try
            ' Deletes the whole tree under HKLM; failures such as a missing key are ignored.
            Registry.LocalMachine.DeleteSubKeyTree(PluginDeployerBase.ConfigRegPath)
        Catch
            ' Ignore
        End Try
    End Sub

    ''' <summary>
    ''' Remove is called only for plug-ins reported active; the others are left untouched.
    ''' </summary>
    Public Shared Sub RemovePlugin(ByVal pd As PluginDeployerBase)
        Dim active, noCannotActivate, result As Boolean
        pd.GetPluginState(active, noCannotActivate, Nothing)
        If active Then
            result = pd.Remove()
        Else
            result = True
        End If
    End Sub

    ''' <summary>
    ''' Me.New() runs first, so deployers are bound to this instance before its ReadOnly flags are
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal callFromInstaller As Boolean, ByVal standalone As Boolean, Optional ByVal isElevation As Boolean = False)
		Me.New()
        Me.CallFromInstaller = callFromInstaller
        Me.Standalone = standalone
        Me.IsElevation = isElevation
    End Sub

    ''' <summary>
    ''' The App Paths default value is the full exe path, and two GetDirectoryName calls strip the
    ''' file name and one folder. Example: "C:\A\bin\RenleLio.exe" gives "C:\A".
    ''' </summary>
    Protected Shared Function GetAppInstallPath() As String
        ' The value is cached in a shared field, but an empty result is looked up again on the
        ' next call.
        If appInstallPath = "" Then
            Try
                Dim regKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\RenleLio.exe", False)
                appInstallPath = CStr(regKey.GetValue(Nothing))
                regKey.Close()
                appInstallPath = Path.GetDirectoryName(Path.GetDirectoryName(appInstallPath))
            Catch ex As Exception
                ' Empty or invalid (String expected)
            End Try
            If appInstallPath Is Nothing Then appInstallPath = ""
        End If
        Return appInstallPath
    End Function


    ''' <summary>
    ''' Deployers are called through the base type, whose Finish is empty and not overridable, so
    ''' only the finished flag changes.
    ''' </summary>
    Public Sub Finish()
        Me.finished = True
        For Each deployer As PluginDeployerBase In Deployers
            deployer.Finish()
        Next
    End Sub

    Public Shared Sub DoDeploymentUi(Optional ByVal form As Form = Nothing, Optional ByVal isElevation As Boolean = False)
        ' Neither installer nor standalone, so errors appear as dialogs, and the dialog stays open
        ' after OK.
        Dim main As PluginDeployerMain = New PluginDeployerMain(False, False, isElevation)
        main.DoConfigureUI(form, False)
        main = Nothing
        ' Drops the reference and forces a collection after the dialog has closed.
        System.GC.Collect()
    End Sub

    Public Shared Sub DoNfResiliency()
        ' Expects NfHub.exe under <install>\plugins\Hub; when it exists nothing else is done.
        Dim nfhubPath As String = Util.ConcatPaths(GetAppInstallPath(), "plugins\Hub")
        nfhubPath = Util.ConcatPaths(nfhubPath, "NfHub.exe")
        If Not File.Exists(nfhubPath) Then
            AppServices.MsgBox2(Nothing, elvobex.manager.languages.Languages.GetString("AlertNfHubNotInstalled"), MsgBoxStyle.Exclamation, Nothing)
            Dim nfhubGuid As String = InstallerInfo.GetProductGuid("{D07265F8-0AC3-4E74-B51E-27502C2F52C6}")
            ' Without an installed product there is nothing for the installer to repair.
            If nfhubGuid Is Nothing Then Return
            Dim sInstallerArgs As String = "/fp " & nfhubGuid
            ' msiexec /fp reinstalls the product's missing files, and this call blocks until
            ' msiexec exits.
            Using proc As Process = Process.Start("msiexec.exe", sInstallerArgs)
                proc.WaitForExit()
            End Using
        End If
    End Sub
#End Region
End Class


#End Region

#Region "PluginDeployerBase"
''' <summary>
''' Subclasses supply location, install and remove logic; the config registry handling and the pdm
''' binding live here. pdm stays Nothing until Init is called.
''' </summary>
Public MustInherit Class PluginDeployerBase
    Protected pdm As PluginDeployerMain

    Public MustOverride ReadOnly Property Plugin() As PluginEnum
    Public MustOverride Function GetPluginState(ByRef isActive As Boolean, ByRef cannotActivate As Boolean, ByRef text As String) As Boolean
    Public MustOverride Function Install() As Boolean
    Public MustOverride Function Remove() As Boolean
    Public MustOverride Function GetTitle() As String

    Protected Const PluginSourceDir As String = "plugins"
    ''' <summary>
    ''' Each deployer's config subkey is this path followed by its ConfigKeyName.
    ''' </summary>
    Public Const ConfigRegPath As String = "Software\Elvobex\Manager\4.0\PluginConfig\"
    Protected Const RegActivateStr As String = "Activate"
    Protected Const RegDeactivateStr As String = "Deactivate"
    Public MustOverride ReadOnly Property ConfigKeyName() As String

#Region "Methods"
    Protected Sub AlertAdminRights(ByVal ex As Exception)
        elvobex.lib.AppServices.MsgBox2(Nothing, PluginDeployerMain.InternalGetString("AlertPluginNoAdminRights", ex.Message), MsgBoxStyle.Exclamation, GetTitle())
    End Sub

    ''' <summary>
    ''' Returns False when the key cannot be opened or created, and reports activate as True in that
    ''' case. An empty value is written as Activate, and the result tells whether that write worked.
    ''' Any other value means active unless it equals Deactivate, compared case-insensitively under
    ''' Option Compare Text: "deactivate" gives False, "Yes" gives True.
    ''' </summary>
    Public Function GetConfigState(ByRef activate As Boolean, ByRef canChange As Boolean) As Boolean
        ' canChange is filled by GetConfigKey; callers that pass a literal discard it.
        canChange = False
        Dim cfgRegKey As RegistryKey = GetConfigKey(canChange, True)
        If cfgRegKey Is Nothing Then
            activate = True
            Return False
        End If
        Dim regVal As String
        Try
            regVal = cfgRegKey.GetValue(Nothing)
        Catch ex As Exception
            ' Entry doesn't exist
        End Try
        If regVal = "" Then
            ' First time configured, set default (activate)
            regVal = RegActivateStr
            activate = True
            Try
                cfgRegKey.SetValue(Nothing, regVal)
                Return True
            Catch ex As Exception
                ' Ignore
                Return False
            Finally
                cfgRegKey.Close()
            End Try
        Else
            cfgRegKey.Close()
            activate = (regVal <> RegDeactivateStr)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the choice, then reads it back. Returns True only when the stored value matches, so a
    ''' write that failed silently yields False.
    ''' </summary>
    Public Function SetConfigState(ByVal activate As Boolean) As Boolean
        Dim canChange As Boolean = True
        Dim cfgRegKey As RegistryKey = GetConfigKey(canChange, True)
        If Not canChange Then
            If cfgRegKey IsNot Nothing Then cfgRegKey.Close()
            Return False
        End If

        ' Write
        Try
            If activate Then
                cfgRegKey.SetValue(Nothing, RegActivateStr)
            Else
                cfgRegKey.SetValue(Nothing, RegDeactivateStr)
            End If
        Catch ex As Exception
            ' Ignore
        End Try

        ' Test
        Try
            If activate Then
                If cfgRegKey.GetValue(Nothing) = RegActivateStr Then Return True
            Else
                If cfgRegKey.GetValue(Nothing) = RegDeactivateStr Then Return True
            End If
        Catch ex As Exception
            ' Ignore
        Finally
            If cfgRegKey IsNot Nothing Then cfgRegKey.Close()
        End Try
    End Function

    Public Sub Init(ByVal pdm As PluginDeployerMain)
        Me.pdm = pdm
    End Sub

    Public Sub Finish()
    End Sub

    ''' <summary>
    ''' Opens without creating. Returns True only when the key exists, otherwise the default False.
    ''' </summary>
    Public Function ExistsConfigKey() As Boolean
        Dim cfgRegKey As RegistryKey = GetConfigKey(False, False)
        If Not cfgRegKey Is Nothing Then
            cfgRegKey.Close()
            Return True
        End If
    End Function

    ''' <summary>
    ''' canChange and create are passed straight to Util.GetRegKey, with the key placed under HKLM.
    ''' </summary>
    Protected Function GetConfigKey(ByRef canChange As Boolean, ByVal create As Boolean) As RegistryKey
        Return Util.GetRegKey(Registry.LocalMachine, ConfigRegPath & "\" & Me.ConfigKeyName, _
         canChange, create, Nothing)
    End Function

    Protected Function GetPluginStateText(ByVal isActive As Boolean) As String
        If isActive Then
            Return PluginDeployerMain.InternalGetString("AlertPluginActive")
        Else
            Return PluginDeployerMain.InternalGetString("AlertPluginNotActive")
        End If
    End Function
#End Region

#Region "Fossile"
    ''' <summary>
    ''' Values start at 1, so 0 is not a member.
    ''' </summary>
    Public Enum PluginEnum
        Acrobat = 1
        MsOffice = 2
        IE = 3
        Shell = 4
    End Enum
#End Region
End Class
#End Region

End Namespace
