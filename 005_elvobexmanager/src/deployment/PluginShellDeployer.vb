' Registers and unregisters a shell context-menu handler for all file types by writing its CLSID
' into a ContextMenuHandlers key and adding that CLSID to the Shell Extensions Approved list, both
' under HKEY_LOCAL_MACHINE. GetPluginState checks both entries, and Install and Remove go through
' InternalDeploy. UserSuppress separately adds or removes a per-user override of the handler key
' under HKEY_CURRENT_USER.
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
''' Summary of PluginShellDeployer.
''' </summary>
''' --------------------------------------------------------------------------------------------------

Public Class PluginShellDeployer
	Inherits PluginDeployerBase


#Region "Constants"

	''' <summary>
	''' This handler path is opened under HKEY_CURRENT_USER by UserSuppress and under
	''' HKEY_LOCAL_MACHINE by the install, remove and state checks.
	''' </summary>
	Protected Const RegPathShellExClassesU As String = "SOFTWARE\Classes\*\shellex\ContextMenuHandlers\Elvobex Manager 4"
	Protected Const RegPathShellExClassesM As String = "SOFTWARE\Classes\*\shellex\ContextMenuHandlers\Elvobex Manager 4"
	Protected Const RegPathShellExMachine As String = "Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved"

#End Region

	Protected Const ShellProgId As String = "NfCMShellExt.ContextMenu"

	''' <summary>
	''' True writes an empty default value into the current user's handler key, which under
	''' HKEY_CURRENT_USER\Software\Classes takes precedence over the machine-wide entry; False
	''' deletes that per-user key if it is present.
	''' </summary>
	Public Sub UserSuppress(byval value As Boolean)

		If value Then
			Dim key As RegistryKey = Util.GetRegKey(Registry.CurrentUser, RegPathShellExClassesU, True, True, Nothing)
			If key Is Nothing Then Exit Sub
			Try
				key.SetValue(Nothing, "")
			Catch ex As Exception
			Finally
				key.Close()
			End Try
		ElseIf Util.RegKeyExists(RegistryHive.CurrentUser, RegPathShellExClassesU) Then
			' Unlike the value-setting branch, this deletion is not wrapped in Try, so a failure
			' here reaches the caller.
			Registry.CurrentUser.DeleteSubKeyTree(RegPathShellExClassesU)
		End If

	End Sub

	#Region "Properties"

	Public Overrides ReadOnly Property ConfigKeyName() As String
		Get
			Return "ShellEx"
		End Get
	End Property

	Public Overrides ReadOnly Property Plugin() As PluginEnum
		Get
			Return PluginEnum.Shell
		End Get
	End Property

	#End Region


#Region "Methods"

	Public Overrides Function GetPluginState(ByRef isActive As Boolean, ByRef cannotActivate As Boolean, ByRef text As String) As Boolean

		' Active only when the machine-wide handler key exists and the Approved list holds a value
		' named by the handler's CLSID.
		isActive = Util.RegKeyExists(RegistryHive.LocalMachine, RegPathShellExClassesU) AndAlso _
				Util.RegValueExists(RegistryHive.LocalMachine, RegPathShellExMachine, COMInterop.GetClsidFromProgId(ShellProgId))

		text = GetPluginStateText(isActive)

	End Function

	Public Overrides Function GetTitle() As String
		Return PluginDeployerMain.InternalGetString("PluginShellTitle", Nothing, Nothing)
	End Function

	Public Overrides Function Install() As Boolean
		Return InternalDeploy(False)
	End Function

	Public Overrides Function Remove() As Boolean
		Return InternalDeploy(True)
	End Function

	Protected Function InternalDeploy(ByVal remove as Boolean) As Boolean

		Dim clsid As String = COMInterop.GetClsidFromProgId(ShellProgId)
		Dim key As RegistryKey
		Dim title As String = PluginDeployerMain.InternalGetString("PluginShellExtTitle", Nothing, Nothing)

		If remove Then

			Try
				If Util.RegKeyExists(RegistryHive.LocalMachine, RegPathShellExClassesU) Then
					Registry.LocalMachine.DeleteSubKeyTree(RegPathShellExClassesU)
				End If
				key = Util.GetRegKey(Registry.LocalMachine, RegPathShellExMachine, True, False, Nothing)
				If Not key Is Nothing Then
					Try
						' The False argument makes deleting an absent value a no-op rather than an
						' error.
						key.DeleteValue(clsid, False)
					Finally
						key.Close()
					End Try
				End If
				Return True

			Catch ex As Exception
				AlertAdminRights(ex)
				Return False
			End Try

		Else

			' Without a resolvable CLSID nothing is written and the install fails.
			If Not String.IsNullOrEmpty(clsid) Then

				key = Util.GetRegKey(Registry.LocalMachine, RegPathShellExClassesU, True, True, Nothing)

				If Not key Is Nothing Then
					Try
						' The handler key's default value points the context-menu entry at the COM
						' class.
						key.SetValue(Nothing, clsid)
					Catch ex As Exception
						AlertAdminRights(ex)
						Return False
					Finally
						key.Close()
					End Try
				Else
					Return False
				End If

				' In the second step the CLSID is added to the Approved list with the localized
				' title as its data; a failure here leaves the handler key from the first step in
				' place.
				key = Util.GetRegKey(Registry.LocalMachine, RegPathShellExMachine, True, True, Nothing)

				If Not key Is Nothing Then
					Try
						key.SetValue(clsid, title)
					Catch ex As Exception
						key.Close()
						AlertAdminRights(ex)
						Return False
					End Try
				Else
					Return False
				End If

			Else
				Return False
			End If
			' On success the Approved key opened above is still open, and it is closed here.
			If Not key Is Nothing Then
				key.Close()
			End If
			Return True

		End If

	End Function

#End Region

End Class

End Namespace
