' Runs as the setup custom-action installer for the manager. The installer events read context
' parameters into a silent-mode flag and four plugin flags. They then call the Do* methods, which
' drive PluginDeployerMain, register the executing assembly as an out-of-process COM server and
' tie the .nf4 file type to one of its classes. In interactive mode failures are shown in a
' message box and rethrown, while in silent mode exceptions pass through untouched. A separate
' group of helpers edits the Machine level of the .NET code access security policy to grant or
' withdraw full trust by strong name.
Option Compare Text
Imports elvobex.lib
Imports elvobex.lib.ex
Imports System.Configuration.Install
Imports elvobex.manager.languages
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.Policy
Imports System.Security.Permissions
Imports System.Configuration
Imports elvobex.manager.updater
Imports System.Collections.Generic


Namespace deployment
''' <summary>
''' RunInstaller(True) lets installer tooling and setup custom actions find and instantiate this
''' class; its events are wired to the handlers below through Handles clauses.
''' </summary>
<System.ComponentModel.RunInstaller(True)> _
Public Class Installer
    Inherits System.Configuration.Install.Installer
    Private Declare Sub MsiGetActiveDatabase Lib "MSI" (ByRef hInstall As IntPtr)
    Private components As ComponentModel.IContainer
    ''' <summary>
    ''' Keys looked up in Context.Parameters: AutoInstallParam switches silent mode on when present
    ''' and non-empty, and the other four choose which plugins are activated in a silent run.
    ''' </summary>
    Const AutoInstallParam As String = "AutoInstallInfo"
    Const OfficePlugin As String = "OfficePlugin"
    Const AcrobatPlugin As String = "AcrobatPlugin"
    Const IEPlugin As String = "IEPlugin"
    Const ShellPlugin As String = "ShellPlugin"
    ''' <summary>
    ''' State shared between the event handlers that fill it and the Do* methods and their exception
    ''' filters that read it. The handlers only ever set the plugin flags to True, so once set they
    ''' stay set for the life of the instance.
    ''' </summary>
    Private SilentInst As Boolean = False
    Private SilentActivateOfficePlugin As Boolean = False
    Private SilentActivateAcrobatPlugin As Boolean = False
    Private SilentActivateIEPlugin As Boolean = False
    Private SilentActivateShellPlugin As Boolean = False

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    Public Sub RegisterCOMPlugins()
    End Sub

    ''' <summary>
    ''' Interactive mode builds a deployer and runs its install pass. Silent mode creates a deployer
    ''' only when at least one plugin flag is True; with all four False no deployer exists and only
    ''' registration runs. Finish is then called on exactly the branches that created pdm.
    ''' </summary>
    Public Sub DoAfterCommitted()
        Dim pdm As PluginDeployerMain = Nothing
        Try
            Languages.Initialize()
            If Not (SilentInst) Then
                pdm = New PluginDeployerMain(True, False, False)
                pdm.DoInstall()
            Else
                If SilentActivateOfficePlugin Or SilentActivateAcrobatPlugin Or SilentActivateIEPlugin Or _
                   SilentActivateShellPlugin Then
                    pdm = New PluginDeployerMain(True, False, False)
                    pdm.Silent = True
                    ' The four deployers are reached through the PluginDeployerMain type, not
                    ' through pdm, and each gets its own flag before DoApplyConfiguration applies
                    ' them. For example, Office True and the rest False leaves only the Office
                    ' state on.
                    PluginDeployerMain.OfficeDeployer.SetConfigState(SilentActivateOfficePlugin)
                    PluginDeployerMain.AcrobatDeployer.SetConfigState(SilentActivateAcrobatPlugin)
                    PluginDeployerMain.IeDeployer.SetConfigState(SilentActivateIEPlugin)
                    PluginDeployerMain.ShellDeployer.SetConfigState(SilentActivateShellPlugin)
                    pdm.DoApplyConfiguration()
                End If
            End If
            ' Registration sits after plugin deployment and before Finish in both modes, including
            ' a silent run with no plugin flag set.
            InstallAssemblies()
            RegisterForCOM()
            RegisterCOMPlugins()
            If Not (SilentInst) Then
                pdm.Finish()
            Else
                If SilentActivateOfficePlugin Or SilentActivateAcrobatPlugin Or SilentActivateIEPlugin Or _
                   SilentActivateShellPlugin Then
                    pdm.Finish()
                End If
            End If
        Catch ex As Exception When Not (SilentInst)
            If Not (TypeOf (ex) Is CancelException) Then
                MsgBox(TypeName(ex) & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' In silent mode only Languages.Initialize runs; interactive mode runs the deployer's update
    ''' pass and then Finish. Installer_AfterInstall derives isRepair from the ReinstallInfo
    ''' parameter.
    ''' </summary>
    Public Sub DoAfterInstall(ByVal isRepair As Boolean)
        Try
            Languages.Initialize()
            If Not (SilentInst) Then
                Dim pdm As New PluginDeployerMain(True, True, False)
                pdm.DoUpdate()
                ' No further activation necessary. Only repair, if necessary, or removal and update
                pdm.Finish()
            End If
        Catch ex As Exception When Not (SilentInst)
            If Not (TypeOf (ex) Is CancelException) Then
                MsgBox(TypeName(ex) & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs in both modes: COM entries are removed before the deployer uninstalls the plugins.
    ''' isUpdate comes from UninstallInfo being non-empty and is passed straight to DoUninstall.
    ''' </summary>
    Public Sub DoAfterUninstall(ByVal isUpdate As Boolean)
        Try
            Languages.Initialize()
            UnregisterCOM()
            Dim pdm As New PluginDeployerMain(True, False, False)
            pdm.DoUninstall(isUpdate)
            pdm.Finish()
        Catch ex As Exception When Not (SilentInst)
            If Not (TypeOf (ex) Is CancelException) Then
                MsgBox(TypeName(ex) & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Registers the assembly's COM types with SetCodeBase, so the registry records the assembly
    ''' file path. It then turns two CLSIDs from in-process into local-server registrations whose
    ''' LocalServer32 points at the assembly location, and finally points the .nf4 ProgID at the
    ''' second CLSID. Shared, so it can run without an installer instance.
    ''' </summary>
    Public Shared Sub RegisterForCOM()
        Dim rs As New RegistrationServices
        Dim asm As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        If Not rs.RegisterAssembly(asm, AssemblyRegistrationFlags.SetCodeBase) Then
            MsgBox("Registration of COM Class failed!")
        End If

        ' register CLSID_IElvobexManagerApplication
        Dim ownapp As Microsoft.Win32.RegistryKey
        Dim parentKey As Microsoft.Win32.RegistryKey
        parentKey = Registry.LocalMachine.OpenSubKey("Software\Classes\AppID", True)
        ' The AppID key uses the same GUID as the first CLSID and gets a readable default name.
        ownapp = parentKey.CreateSubKey("{CC652750-D624-38E5-99BC-311E918A08DF}")
        parentKey.Close()
        ownapp.SetValue(Nothing, "Elvobex Manager 4.0 Application")
        ownapp.Close()

        ownapp = Util.GetRegKey(Registry.LocalMachine, "Software\Classes\CLSID\{CC652750-D624-38E5-99BC-311E918A08DF}", True, True, Nothing)
        Try
            ' Drops the InprocServer32 entry that RegisterAssembly may have written; when the
            ' subkey is absent the exception is ignored, so a repeated run still proceeds.
            ownapp.DeleteSubKeyTree("InprocServer32")
        Catch ex As Exception
            ' ignore
        End Try
        ' The CLSID key is closed right after the subkey is created; serverKey is its own handle
        ' and stays usable.
        Dim serverKey As Microsoft.Win32.RegistryKey = ownapp.CreateSubKey("LocalServer32")
        ownapp.Close()
        serverKey.SetValue(Nothing, System.Reflection.Assembly.GetExecutingAssembly().Location)
        serverKey.Close()

        ' register CLSID_ElvobexManagerAppPlugin
        ownapp = Util.GetRegKey(Registry.LocalMachine, "Software\Classes\CLSID\{4D925AF5-9D74-49BF-BEA7-D88D2494D4DA}", True, True, Nothing)
        Try
            ownapp.DeleteSubKeyTree("InprocServer32")
        Catch ex As Exception
            ' ignore
        End Try
        serverKey = ownapp.CreateSubKey("LocalServer32")
        ownapp.Close()
        serverKey.SetValue(Nothing, System.Reflection.Assembly.GetExecutingAssembly().Location)
        serverKey.Close()
        ownapp = Nothing

        ' Register .nf4 key
        ' Get ProgID of class
        Dim regKeyExt As Microsoft.Win32.RegistryKey
        ' The ProgID is the default value of HKCR\.nf4. For example, a default of "Some.Doc" leads
        ' to HKLM\Software\Classes\Some.Doc\CLSID receiving the second CLSID. If the extension key
        ' or its value is missing, progID stays empty and nothing is written.
        regKeyExt = Util.GetRegKey(Registry.ClassesRoot, ".nf4", False, False, Nothing)
        Dim progID As String
        Dim regKey As Microsoft.Win32.RegistryKey
        If regKeyExt IsNot Nothing Then
            progID = regKeyExt.GetValue("")
            regKeyExt.Close()
        End If
        If Not String.IsNullOrEmpty(progID) Then
            regKey = Util.GetRegKey(Registry.LocalMachine, "Software\Classes\" & progID, True, True, Nothing)
            If regKey IsNot Nothing Then
                regKeyExt = Util.GetRegKey(regKey, "CLSID", True, True, Nothing)
                regKey.Close()
                regKeyExt.SetValue("", "{4D925AF5-9D74-49BF-BEA7-D88D2494D4DA}")
                regKeyExt.Close()
            End If
        End If
        regKeyExt = Nothing
        ' free memory
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Deletes the first CLSID's AppID and CLSID keys by hand, then asks RegistrationServices to
    ''' remove the assembly's own registration. Each DeleteSubKeyTree failure, such as a key already
    ''' gone, is swallowed so uninstall continues.
    ''' </summary>
    Public Sub UnregisterCOM()
        Dim RegKey As RegistryKey
        ' Delete CLSID_IElvobexManagerApplication
        RegKey = Registry.LocalMachine.OpenSubKey("Software\Classes\AppID", True)
        Try
            RegKey.DeleteSubKeyTree("{CC652750-D624-38E5-99BC-311E918A08DF}")
        Catch ex As Exception
            ' ignore
        End Try
        If RegKey IsNot Nothing Then RegKey.Close()

        ' HKCR is the merged view over Software\Classes, so this reaches the CLSID key that
        ' RegisterForCOM wrote under HKLM.
        RegKey = Registry.ClassesRoot.OpenSubKey("CLSID", True)
        Try
            RegKey.DeleteSubKeyTree("{CC652750-D624-38E5-99BC-311E918A08DF}")
        Catch ex As Exception
            ' ignore - already gone
        End Try
        RegKey.Close()

        Dim rs As New RegistrationServices
        Dim asm As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        If Not rs.UnregisterAssembly(asm) Then
            MsgBox("Unregistration of COM Class failed!")
        End If
    End Sub

    Public Sub InstallAssemblies()
    End Sub

#Region "CodeGroup Utilities"
    ''' <summary>
    ''' Grants full trust at the Machine level to assemblies signed with the same public key as tp's
    ''' assembly. Name and version in the condition are Nothing, so they are not checked. Root
    ''' children with the same name are removed first, so a repeated call replaces the group rather
    ''' than adding a second one. The function yields Nothing; its effect is the saved policy.
    ''' </summary>
    Public Function AddFullTrust(ByVal nameCodeGroup As String, ByVal tp As Type, Optional ByVal descriptionCodeGroup As String = Nothing) As CodeGroup
        Dim AppPolicyLvl As PolicyLevel = Nothing
        Dim pl As PolicyLevel
        ' Takes the first policy level labelled Machine; Option Compare Text makes the label test
        ' case-insensitive. If no such level exists, a SecurityException stops the method before
        ' anything changes.
        Dim plc As System.Collections.IEnumerator = SecurityManager.PolicyHierarchy
        ' Find CodeGroup and parent to update
        While plc.MoveNext
            pl = CType(plc.Current, PolicyLevel)
            If pl.Label = "Machine" Then
                AppPolicyLvl = pl
                Exit While
            End If
        End While

        If AppPolicyLvl Is Nothing Then
            Throw New SecurityException("Laufzeitsicherheitsrichtlinie 'Computer' nicht gefunden")
        End If

        ' Create full trust policy statement 
        Dim FTNamedPermSet As NamedPermissionSet = AppPolicyLvl.GetNamedPermissionSet("FullTrust")
        ' PolicyStatementAttribute.Nothing sets neither Exclusive nor LevelFinal, so the group's
        ' full trust combines as a union with other matching groups.
        Dim FullTrustPolStmt As New Policy.PolicyStatement(FTNamedPermSet, PolicyStatementAttribute.Nothing)

        ' Construct the StrongNamed code group membership condition.
        Dim AssemblyStrongName As StrongNamePublicKeyBlob
        Dim asm As Assembly
        asm = tp.Assembly
        AssemblyStrongName = New StrongNamePublicKeyBlob(asm.GetName.GetPublicKey)
        Dim AssemblyStrongNameMC As IMembershipCondition = _
            New StrongNameMembershipCondition(AssemblyStrongName, Nothing, Nothing)

        ' Create code group apply full trust policy statment for this condition.
        Dim NewCodeGroup As CodeGroup = New UnionCodeGroup(AssemblyStrongNameMC, FullTrustPolStmt)
        NewCodeGroup.Name = nameCodeGroup
        NewCodeGroup.Description = descriptionCodeGroup
        ' Option Compare Text makes this name match case-insensitive, so a group whose name
        ' differs only in case is also removed.
        For Each cg As CodeGroup In AppPolicyLvl.RootCodeGroup.Children
            If cg.Name = nameCodeGroup Then
                AppPolicyLvl.RootCodeGroup.RemoveChild(cg)
            End If
        Next
        ' The new group only lives in memory until SavePolicyLevel writes the level back.
        AppPolicyLvl.RootCodeGroup.AddChild(NewCodeGroup)

        ' Save the policy level.
        SecurityManager.SavePolicyLevel(AppPolicyLvl)
    End Function
    ' end AddFullTrust

    Public Function AddFullTrust(ByVal nameCodeGroup As String, ByVal strongName As String, ByVal name As String, ByVal version As Version, Optional ByVal descriptionCodeGroup As String = Nothing) As CodeGroup
        ' Same lookup, replace and save steps as the first overload, but the public key arrives as
        ' a hex string converted by Util.HexStringToByteArray. The condition also requires the
        ' given assembly name and version; passing Nothing for either drops that check.
        Dim DynaDLLLvl As PolicyLevel = Nothing
        Dim AppPolicyLvl As PolicyLevel = Nothing
        Dim pl As PolicyLevel
        Dim plc As System.Collections.IEnumerator = SecurityManager.PolicyHierarchy
        ' Find CodeGroup and parent to update
        While plc.MoveNext
            pl = CType(plc.Current, PolicyLevel)
            If pl.Label = "Machine" Then
                DynaDLLLvl = pl
                Exit While
            End If
        End While

        If DynaDLLLvl Is Nothing Then
            Throw New SecurityException("Laufzeitsicherheitsrichtlinie 'Computer' nicht gefunden")
        End If

        ' Create full trust policy statement 
        Dim FTNamedPermSet As NamedPermissionSet = DynaDLLLvl.GetNamedPermissionSet("FullTrust")
        Dim FullTrustPolStmt As New Policy.PolicyStatement(FTNamedPermSet, PolicyStatementAttribute.Nothing)

        ' Construct the StrongNamed code group membership condition.
        Dim ba() As Byte = Util.HexStringToByteArray(strongName)
        Dim AssemblyStrongName As StrongNamePublicKeyBlob = New StrongNamePublicKeyBlob(ba)
        Dim AssemblyStrongNameMC As IMembershipCondition = _
            New StrongNameMembershipCondition(AssemblyStrongName, name, version)

        ' Create code group apply full trust policy statment for this condition.
        Dim NewCodeGroup As CodeGroup = New UnionCodeGroup(AssemblyStrongNameMC, FullTrustPolStmt)
        NewCodeGroup.Name = nameCodeGroup
        NewCodeGroup.Description = descriptionCodeGroup
        For Each cg As CodeGroup In DynaDLLLvl.RootCodeGroup.Children
            If cg.Name = nameCodeGroup Then
                DynaDLLLvl.RootCodeGroup.RemoveChild(cg)
            End If
        Next
        DynaDLLLvl.RootCodeGroup.AddChild(NewCodeGroup)


        ' Save the policy level.
        SecurityManager.SavePolicyLevel(DynaDLLLvl)
        ' Returns Nothing; callers see the effect only in the saved policy.
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes every root child named nameCodeGroup, matched case-insensitively, from the Machine
    ''' level. It saves the level even when no group matched, so naming an absent group completes
    ''' without error.
    ''' </summary>
    Public Function RemoveCodeGroup(ByVal nameCodeGroup As String) As CodeGroup
        Dim DynaDLLLvl As PolicyLevel = Nothing
        Dim pl As PolicyLevel
        Dim plc As System.Collections.IEnumerator = SecurityManager.PolicyHierarchy
        ' Find CodeGroup and parent to update
        While plc.MoveNext
            pl = CType(plc.Current, PolicyLevel)
            If pl.Label = "Machine" Then
                DynaDLLLvl = pl
                Exit While
            End If
        End While

        If DynaDLLLvl Is Nothing Then
            Throw New SecurityException("Laufzeitsicherheitsrichtlinie 'Computer' nicht gefunden")
        End If

        For Each cg As CodeGroup In DynaDLLLvl.RootCodeGroup.Children
            If cg.Name = nameCodeGroup Then
                DynaDLLLvl.RootCodeGroup.RemoveChild(cg)
            End If
        Next

        ' Save the policy level.
        SecurityManager.SavePolicyLevel(DynaDLLLvl)
        Return Nothing
    End Function
#End Region

#Region "Setup Processing"

    ''' <summary>
    ''' Silent mode needs AutoInstallParam present and non-empty. A plugin flag turns on only when
    ''' its parameter, trimmed, equals YES ignoring case: " yes " trims to "yes", Compare returns 0
    ''' and the flag becomes True, while "Y" or "1" leave it False. Context.Parameters is a
    ''' StringDictionary, whose keys match regardless of case.
    ''' </summary>
    Private Sub Installer_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.AfterInstall
        If Context.Parameters.ContainsKey(AutoInstallParam) Then
            If Not (String.IsNullOrEmpty(Context.Parameters(AutoInstallParam))) Then
                SilentInst = True
                If Context.Parameters.ContainsKey(OfficePlugin) Then
                    If String.Compare(Context.Parameters(OfficePlugin).Trim, "YES", True) = 0 Then
                        SilentActivateOfficePlugin = True
                    End If
                End If
                If Context.Parameters.ContainsKey(AcrobatPlugin) Then
                    If String.Compare(Context.Parameters(AcrobatPlugin).Trim, "YES", True) = 0 Then
                        SilentActivateAcrobatPlugin = True
                    End If
                End If
                If Context.Parameters.ContainsKey(IEPlugin) Then
                    If String.Compare(Context.Parameters(IEPlugin).Trim, "YES", True) = 0 Then
                        SilentActivateIEPlugin = True
                    End If
                End If
                If Context.Parameters.ContainsKey(ShellPlugin) Then
                    If String.Compare(Context.Parameters(ShellPlugin).Trim, "YES", True) = 0 Then
                        SilentActivateShellPlugin = True
                    End If
                End If
            Else
                SilentInst = False
            End If
        Else
            SilentInst = False
        End If
        ' dirty --> assume, "ReinstallInfo" is never empty. If the user chooses not to reinstall,
        ' This InstallerClass is not called at all.
        DoAfterInstall(Not (String.IsNullOrEmpty(Context.Parameters("ReinstallInfo"))))
    End Sub 'Install

    ''' <summary>
    ''' Only the silent switch is read on uninstall, since DoAfterUninstall uses no plugin flag.
    ''' SilentInst changes only when AutoInstallParam is non-empty.
    ''' </summary>
    Private Sub Installer_AfterUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.AfterUninstall
        If Context.Parameters.ContainsKey(AutoInstallParam) Then
            If Not (String.IsNullOrEmpty(Context.Parameters(AutoInstallParam))) Then
                SilentInst = True
            End If
        End If
        ' dirty --> assume, "UninstallInfo" is never empty. If the user chooses not to uninstall,
        ' This InstallerClass is not called at all.
        DoAfterUninstall(Not (String.IsNullOrEmpty(Context.Parameters("UninstallInfo"))))
    End Sub 'Uninstall

    Private Sub Installer_BeforeInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.BeforeInstall
    End Sub
    ''' <summary>
    ''' Builds a text dump of an installer state dictionary: its type name, then one "key (type):
    ''' value" line per entry, with NOTHING for null values. For example, key "a" with value 5 gives
    ''' "a (Integer): 5". Any exception ends the dump and returns the text built so far; a Nothing
    ''' argument returns Nothing.
    ''' </summary>
    Private Function WriteDictionary(ByVal dict As Object) As String
        Dim res As String
        Try
            If dict Is Nothing Then Exit Function
            res = TypeName(dict) & vbCrLf & vbCrLf
            For Each de As DictionaryEntry In dict
                If de.Value IsNot Nothing Then
                    res &= de.Key & " (" & TypeName(de.Value) & "): " & de.Value.ToString() & vbCrLf
                Else
                    res &= de.Key & " (" & TypeName(de.Value) & "): " & "NOTHING" & vbCrLf
                End If
                ' The _reserved_nestedSavedStates entry holds the nested installers' saved states.
                ' Each state is dumped recursively, and their count follows in parentheses, for
                ' example "(2)". The key test is case-insensitive under Option Compare Text.
                If de.Key = "_reserved_nestedSavedStates" And de.Value IsNot Nothing Then
                    Dim c As Integer
                    For Each k As Object In de.Value
                        res += WriteDictionary(k)
                        c = c + 1
                    Next
                    res += "(" & c & ")" & vbCrLf
                End If
            Next
        Catch ex As Exception
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Kills only the first process returned for that name, if any is running, before the uninstall
    ''' proceeds.
    ''' </summary>
    Private Sub Installer_BeforeUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.BeforeUninstall
        Dim nfhubs As Process() = Process.GetProcessesByName("NfHub")
        If nfhubs IsNot Nothing AndAlso nfhubs.Length > 0 Then
            nfhubs(0).Kill()
        End If
    End Sub 'Uninstall

    ''' <summary>
    ''' Repeats the parameter parsing of Installer_AfterInstall, then hands over to DoAfterCommitted
    ''' for deployment and COM registration. Plugin flags only ever change to True, so parsing again
    ''' on an instance that already ran AfterInstall keeps earlier flags.
    ''' </summary>
    Private Sub Installer_Committed(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.Committed
        If Context.Parameters.ContainsKey(AutoInstallParam) Then
            If Not (String.IsNullOrEmpty(Context.Parameters(AutoInstallParam))) Then
                SilentInst = True
                If Context.Parameters.ContainsKey(OfficePlugin) Then
                    If String.Compare(Context.Parameters(OfficePlugin).Trim, "YES", True) = 0 Then
                        SilentActivateOfficePlugin = True
                    End If
                End If
                If Context.Parameters.ContainsKey(AcrobatPlugin) Then
                    If String.Compare(Context.Parameters(AcrobatPlugin).Trim, "YES", True) = 0 Then
                        SilentActivateAcrobatPlugin = True
                    End If
                End If
                If Context.Parameters.ContainsKey(IEPlugin) Then
                    If String.Compare(Context.Parameters(IEPlugin).Trim, "YES", True) = 0 Then
                        SilentActivateIEPlugin = True
                    End If
                End If
                If Context.Parameters.ContainsKey(ShellPlugin) Then
                    If String.Compare(Context.Parameters(ShellPlugin).Trim, "YES", True) = 0 Then
                        SilentActivateShellPlugin = True
                    End If
                End If
            Else
                SilentInst = False
            End If
        Else
            SilentInst = False
        End If
        DoAfterCommitted()
    End Sub 'Commit

#End Region

End Class
End Namespace
