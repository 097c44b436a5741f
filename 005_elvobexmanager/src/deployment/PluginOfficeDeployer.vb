' Registers and unregisters one Office add-in for Outlook, Word, PowerPoint and Excel by creating
' or deleting a key per application under that application's Addins key in HKEY_LOCAL_MACHINE. The
' add-in counts as installed for an application when that key's LoadBehavior value has both low
' bits set, and GetPluginState requires this for all four applications. Install, Remove and
' CleanupMsOfficeUserBranch all route through InternalDeploy, which calls RegisterOfficeAddin once
' per application. The cleanup variant works on the current user's hive instead of the machine
' hive.
Option Compare Text

Imports System.Drawing.Printing
Imports System.Media
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Win32
Imports NormMgr.Plugins
Imports elvobex.lib
Imports Win32Utils
Imports Point = System.Drawing.Point
Imports SystemInformation = System.Windows.Forms.SystemInformation

Namespace deployment


''' --------------------------------------------------------------------------------------------------
''' <summary>
''' Summary of PluginMsOfficeDeployer.
''' </summary>
''' --------------------------------------------------------------------------------------------------

Public Class PluginOfficeDeployer
    Inherits PluginDeployerBase

#Region "Constants"

	Protected Const MsOfficeLangDll407 As String = "Language407.dll"
	Protected Const MsOfficeLangDll409 As String = "Language409.dll"
	Protected Const MsOfficeMainDll As String = "NormAddIn.dll"
	''' <summary>
	''' The application name is appended to form the add-in key name, for example
	''' NormAddIn.Connect_Word under Software\Microsoft\Office\Word\Addins.
	''' </summary>
	Protected Const MsOfficeProgIdBase As String = "NormAddIn.Connect_"

	Protected Const MsAppOutlook As String = "Outlook"
	Protected Const MsAppWord As String = "Word"
	Protected Const MsAppExcel As String = "Excel"
	Protected Const MsAppPowerPoint As String = "PowerPoint"

	Protected Const MsOfficePluginSourceDir As String = "plugins\MsOffice"

#End Region

	#Region "Properties"

	Public Overrides ReadOnly Property ConfigKeyName() As String
		Get
			Return "MsOffice"
		End Get
	End Property

	Public Overrides ReadOnly Property Plugin() As PluginEnum
		Get
			Return PluginEnum.MsOffice
		End Get
	End Property

	#End Region

#Region "Methods"

	Public Overrides Function GetPluginState(ByRef isActive As Boolean, ByRef cannotActivate As Boolean, ByRef text As String) As Boolean

		Dim outlook_9_10, excel, word, powerpoint As Boolean

		Dim appVersion As Version = Util.GetAppExeVersion("Outlook.exe")
		' An application counts as present when its executable reports major version 9 or higher;
		' the not-found note is appended only when none of the four qualifies.
		If appVersion IsNot Nothing AndAlso appVersion.Major >= 9 Then outlook_9_10 = True
		appVersion = Util.GetAppExeVersion("winword.exe")
		If appVersion IsNot Nothing AndAlso appVersion.Major >= 9 Then word = True
		appVersion = Util.GetAppExeVersion("powerpnt.exe")
		If appVersion IsNot Nothing AndAlso appVersion.Major >= 9 Then powerpoint = True
		appVersion = Util.GetAppExeVersion("excel.exe")
		If appVersion IsNot Nothing AndAlso appVersion.Major >= 9 Then excel = True

		Dim absent As Boolean = Not (outlook_9_10 Or word Or excel Or powerpoint)

		' isActive requires the add-in to be registered for all four applications, and AndAlso
		' stops at the first one that is not.
		isActive = IsOfficeAppRegistered(MsAppOutlook) AndAlso _
			IsOfficeAppRegistered(MsAppWord) AndAlso _
			IsOfficeAppRegistered(MsAppExcel) AndAlso _
			IsOfficeAppRegistered(MsAppPowerPoint)

		text = GetPluginStateText(isActive)

		If absent Then text &= " / " & PluginDeployerMain.InternalGetString("AlertPluginOfficeAppNotFound", Nothing, Nothing)

	End Function


	''' <summary>
	''' Reads LoadBehavior from the HKEY_LOCAL_MACHINE add-in key; any failure to open the key or
	''' read the value leaves loadBehavior at 0, so the result is False.
	''' </summary>
	Protected Function IsOfficeAppRegistered(app As String) As Boolean

		Dim key As RegistryKey
		Dim subKey As String = "Software\Microsoft\Office\" & app & "\Addins\" & MsOfficeProgIdBase & app
		Dim loadBehavior As Integer

		Try
			key = Util.GetRegKey(Registry.LocalMachine, subKey, False, False, Nothing)
			loadBehavior = key.GetValue("LoadBehavior")
		Catch ex As Exception
		Finally
			If key IsNot Nothing Then key.Close()
		End Try

		' Both low bits must be set: 3 or 11 give True, while 2, or 9 (9 And 3 = 1), give False.
		Return (loadBehavior And 3) = 3

	End Function

	Public Overrides Function GetTitle() As String
		Return PluginDeployerMain.InternalGetString("PluginMsOfficeTitle", Nothing, Nothing)
	End Function

	Public Overrides Function Install() As Boolean
		Return InternalDeploy(False, False)
	End Function

	Public Overrides Function Remove() As Boolean
		Return InternalDeploy(True, False)
	End Function

	''' <summary>
	''' Deletes each application's add-in key from HKEY_CURRENT_USER instead of HKEY_LOCAL_MACHINE,
	''' and the combined success flag is discarded.
	''' </summary>
	Public Sub CleanupMsOfficeUserBranch()
		InternalDeploy(True, True)
	End Sub

	''' <summary>
	''' All four applications are processed even after a failure, so one failed registration does
	''' not skip the rest; the result is True only if every call succeeded.
	''' </summary>
	Protected Function InternalDeploy(ByVal remove As Boolean, ByVal removeUserBranch As Boolean) As Boolean

		Dim result As Boolean = True

		If Not RegisterOfficeAddin(MsAppOutlook, remove, removeUserBranch) Then
			result = False
		End If

		If Not RegisterOfficeAddin(MsAppWord, remove, removeUserBranch) Then
			result = False
		End If

		If Not RegisterOfficeAddin(MsAppPowerPoint, remove, removeUserBranch) Then
			result = False
		End If

		If Not RegisterOfficeAddin(MsAppExcel, remove, removeUserBranch) Then
			result = False
		End If

		Return result

	End Function

	Protected Function RegisterOfficeAddin(app As String, remove As Boolean, removeUserBranch As Boolean)

		Dim subKey As String = "Software\Microsoft\Office\" & app & "\Addins\" & MsOfficeProgIdBase & app
		Dim key As RegistryKey

		If removeUserBranch Then
			Try
				' DeleteSubKeyTree throws when the key does not exist, so an application with no
				' per-user entry reports False here.
				Registry.CurrentUser.DeleteSubKeyTree(subKey)
				Return True
			Catch ex As Exception
				Return False
			End Try

		ElseIf remove Then
			Try
				' The existence check lets removal succeed when the add-in was never registered;
				' any exception raises the admin-rights alert.
				If Util.RegKeyExists(RegistryHive.LocalMachine, subKey) Then
					Registry.LocalMachine.DeleteSubKeyTree(subKey)
				End If
				Return True
			Catch ex As Exception
				AlertAdminRights(ex)
				Return False
			End Try
		Else
			Try
				key = Registry.LocalMachine.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
			Catch ex As Exception
			End Try
			If key Is Nothing Then
				Return False
			End If
			Try
				' LoadBehavior 3 is the value IsOfficeAppRegistered tests for; write failures are
				' swallowed here and show up through the read-back below.
				key.SetValue("LoadBehavior", 3)
				key.SetValue("Description", GetTitle())
				key.SetValue("FriendlyName", PluginDeployerMain.InternalGetString("LabelPluginMsOfficeFriendlyName", Nothing, Nothing))
				key.SetValue("CommandLineSafe", 0)
			Catch ex As Exception
			End Try
			Try
				' The install result is whether LoadBehavior reads back as 3, and Finally closes
				' the key in every case.
				Return key.GetValue("LoadBehavior") = 3
			Finally
				key.Close()
			End Try
		End If

	End Function

#End Region

End Class

End Namespace
