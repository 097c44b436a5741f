' Deploys an Acrobat plug-in file by copying it from the manager's install folder into the
' plug_ins folder next to the registered Acrobat.exe, and deletes it again on removal.
' GetAcrobatDirectory finds Acrobat through its App Paths registry entry. Every public entry point
' passes that directory to InternalDeploy, which either only checks for the file, copies it, or
' deletes it. Before deleting, EnsureAcrobatNotRunning loops until no acrobat process remains and
' offers to kill it. Prompts and errors depend on the Silent and CallFromInstaller flags of the
' pdm bound through Init, so Init must run before any of these methods.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices
Imports elvobex.lib
Imports elvobex.lib.ex
Imports elvobex.manager.languages
Imports Microsoft.Win32
Imports WinAPI = elvobex.lib.WinAPI

Namespace deployment
#Region "PluginAcrobatDeployer"
    ''' <summary>
    ''' The plug-in counts as active exactly when the target file exists; its content and age are
    ''' not checked here.
    ''' </summary>
    Public Class PluginAcrobatDeployer : Inherits PluginDeployerBase
#Region "Fields - NO OTHER METHODS HERE"
        ' All concerning the acrobat plugin (folder)
        Protected Const AcroPluginSourceDir As String = "plugins\Acrobat"
        Protected Const AcroPluginFile As String = "BraveTix.api"
        Protected Const AcroPluginDir As String = "plug_ins"
        ''' <summary>
        ''' An Acrobat.exe whose file major version is below this, for example 4, is reported as
        ''' unsupported by GetPluginState.
        ''' </summary>
        Protected Const AcrobatMinVersion As Integer = 5
#End Region

#Region "Properties, Constructor"
        Public Overrides ReadOnly Property Plugin() As PluginDeployerBase.PluginEnum
            Get
                Return PluginEnum.Acrobat
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigKeyName() As String
            Get
                Return "Acrobat"
            End Get
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Results go only through the ByRef arguments. A missing or too-old Acrobat marks the
        ''' plug-in as inactive and not activatable. Otherwise InternalDeploy in test mode reports
        ''' whether the plug-in file is present.
        ''' </summary>
        Public Overrides Function GetPluginState(ByRef isActive As Boolean, ByRef cannotActivate As Boolean, ByRef text As String) As Boolean
            Dim targetDir As String, bWrongVersion As Boolean
            targetDir = GetAcrobatDirectory(bWrongVersion)
            ' get target acro dir and check
            If targetDir = "" Or bWrongVersion Then
                isActive = False
                cannotActivate = True
                text = pdm.InternalGetString("AlertPluginAcroAppNotFound")
            Else
                If InternalDeploy(targetDir, False, True) Then
                    isActive = True
                Else
                    isActive = False
                End If
                text = GetPluginStateText(isActive)
            End If
        End Function

        ''' <summary>
        ''' Returns the folder of the default value of the Acrobat.exe App Paths key. When the key
        ''' is absent, regKey stays Nothing and GetValue throws, which is swallowed. appPath then
        ''' stays Nothing, File.Exists fails and the result is Nothing, which compares equal to ""
        ''' at the callers.
        ''' </summary>
        Private Function GetAcrobatDirectory(ByRef bWrongVersion As Boolean) As String
            bWrongVersion = False
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim appPath As String
            Try
                regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Acrobat.exe")
                appPath = CStr(regKey.GetValue(Nothing))
            Catch ex As Exception
                ' Not installed
            Finally
                If regKey IsNot Nothing Then regKey.Close()
            End Try
            If Not File.Exists(appPath) Then Return Nothing

            Try
                Dim fileVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(appPath)
                ' Example: major version 4 sets bWrongVersion, but the directory is still returned
                ' so each caller decides what to do.
                If Val(fileVersion.FileMajorPart) < AcrobatMinVersion Then
                    bWrongVersion = True
                End If
            Catch ex As Exception
                ' Error happened, suppress version check
            End Try

            Return Path.GetDirectoryName(appPath)
        End Function

        Public Overrides Function GetTitle() As String
            Return PluginDeployerMain.InternalGetString("PluginAcroTitle")
        End Function

        ' Preconditions: . Checks that acrobat is not running
        Protected Function EnsureAcrobatNotRunning() As Boolean
            ' Loops until no process named acrobat is found, asking the user on every pass where
            ' one is still running.
            Dim processList() As Process
            Dim retry As Boolean
            Do
                retry = False

                ' Controls only if acrobat.exe is in running processes
                processList = Process.GetProcessesByName("acrobat")
                If Not processList Is Nothing AndAlso processList.Length > 0 Then
                    retry = True
                    ' In Silent mode no dialog appears; a running Acrobat simply aborts with an
                    ' exception.
                    If pdm.Silent Then
                        Throw New Exception("Elvobex Manager Plug-In Deployment (Acrobat): Unable to update, acrobat.exe running")
                    End If
                    Dim dr As DialogResult = AppServices.MsgBox2(Nothing, PluginDeployerMain.InternalGetString("AlertPluginAcroRunning"), MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, Nothing)
                    ' Yes kills, waits up to 5 s for exit plus a fixed 3 s pause, then the loop
                    ' checks again. No checks again without killing.
                    If dr = DialogResult.Yes Then
                        AppServices.HourglassShow()
                        Try
                            Try
                                ' Only the first match is killed; any further instances are caught
                                ' on the next pass.
                                processList(0).Kill()
                                processList(0).WaitForExit(5 * 1000)
                            Catch ex As Exception
                                ' Not responding
                            End Try
                            WinAPI.Sleep(3000)
                        Finally
                            AppServices.HourglassHide()
                        End Try
                    ElseIf dr <> DialogResult.No Then
                        If pdm.CallFromInstaller Then
                            Throw New CancelException(pdm.InternalGetString("DlgUserCancelledEx"))
                        End If
                        Return False
                    End If
                End If

            Loop While retry
            Return True
        End Function

        ''' <summary>
        ''' Works on &lt;acrobatPath&gt;\plug_ins\BraveTix.api. Returns whether the requested end
        ''' state holds: file present when installing, absent when removing.
        ''' </summary>
        Protected Function InternalDeploy(ByVal acrobatPath As String, ByVal [remove] As Boolean, ByVal testOnly As Boolean) As Boolean
            Dim rethrow As Boolean, outdated As Boolean
            acrobatPath = Path.Combine(acrobatPath, AcroPluginDir)
            Dim acrobatPathPlugin As String = Path.Combine(acrobatPath, AcroPluginFile)
            ' With testOnly nothing is changed, and the result only reflects whether the file
            ' exists.
            Dim apExists As Boolean = File.Exists(acrobatPathPlugin)

            ' shortcircuits
            If testOnly Then GoTo lResult

            ' work
            If [remove] Then
                ' Check if precondition is met
                If apExists Then
                    ' Deletion is attempted only with Acrobat closed; refusing to close it returns
                    ' False.
                    If Not EnsureAcrobatNotRunning() Then Return False
                    Try
                        File.Delete(acrobatPathPlugin)
                    Catch ex As Exception
                        AlertAdminRights(ex)
                        ' When called from the installer the failure propagates instead of
                        ' returning False.
                        If pdm.CallFromInstaller Then
                            rethrow = True
                            Throw ex
                        End If
                        Return False
                    End Try
                End If
            Else
                ' The source file lies under the manager install folder at
                ' plugins\Acrobat\BraveTix.api.
                Dim sourceFile As String = Path.Combine(ManagerServices.GetAppInstallPath(), AcroPluginSourceDir & "\" & AcroPluginFile)
                Try
                    If apExists Then
                        ' The copy is treated as outdated whenever its last-write time differs
                        ' from the source's, in either direction.
                        outdated = Not File.GetLastWriteTime(acrobatPathPlugin).Equals(File.GetLastWriteTime(sourceFile))
                    End If
                    If Not apExists OrElse outdated Then
                        Try
                            File.Copy(sourceFile, acrobatPathPlugin, True)
                        Catch ex As Exception
                            ' Only a failed update of an existing file gets the update-specific
                            ' message. With CallFromInstaller set, rethrow makes the filter below
                            ' skip the handler, so the wrapped exception reaches the caller.
                            If apExists AndAlso outdated Then
                                rethrow = pdm.CallFromInstaller
                                Throw New Exception(pdm.InternalGetString("AlertPluginUpdateError", GetTitle(), ex.Message), ex)
                            End If
                            ' Other copy failures are rethrown only to land in the outer handler,
                            ' which shows the admin-rights alert and returns False.
                            Throw ex
                        End Try
                    End If
                Catch ex As Exception When Not rethrow
                    AlertAdminRights(ex)
                    Return False
                End Try
            End If

            ' result
lResult:
            apExists = File.Exists(acrobatPathPlugin)
            ' Example: installing with the file present gives True Xor False = True; removing with
            ' the file gone gives False Xor True = True.
            Return apExists Xor [remove]
        End Function

        Public Overrides Function Install() As Boolean
            Dim targetDir As String
            ' The wrong-version flag is discarded, so installation proceeds for any Acrobat that
            ' was found.
            targetDir = GetAcrobatDirectory(False)
            ' get target acro dir and check
            If targetDir = "" Then Return False
            ' Install
            Return InternalDeploy(targetDir, False, False)
        End Function

        Public Overrides Function Remove() As Boolean
            Dim targetDir As String
            ' As with Install, the version check is ignored, so an old Acrobat can still be
            ' cleaned up.
            targetDir = GetAcrobatDirectory(False)
            ' get target acro dir and check
            If targetDir = "" Then Return False
            ' Uninstall
            Return InternalDeploy(targetDir, True, False)
        End Function
#End Region
    End Class
#End Region

End Namespace
