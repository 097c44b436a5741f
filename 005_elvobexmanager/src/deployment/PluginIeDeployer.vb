' Registers and unregisters an Internet Explorer toolbar and its browser helper object under
' HKEY_LOCAL_MACHINE, finding both COM classes by resolving their ProgIDs to CLSIDs at run time.
' GetPluginState reports the plugin active only when both CLSIDs resolve and both registry entries
' exist, and adds a not-found note when iexplore.exe is missing or too old. Install and Remove
' both go through InternalDeploy, whose flag chooses between writing and deleting. An install
' writes the toolbar value first, then the helper-object key, and confirms the result by reading
' it back.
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
''' Summary of PluginIeDeployer.
''' </summary>
''' --------------------------------------------------------------------------------------------------

Public Class PluginIeDeployer
    Inherits PluginDeployerBase


#Region "Constants"

	''' <summary>
	''' The toolbar CLSID is stored as a value name inside this key, while each browser helper
	''' object gets its own subkey, named by its CLSID, under the second path.
	''' </summary>
	Protected Const RegPathIeToolbar As String = "SOFTWARE\Microsoft\Internet Explorer\Toolbar"
	Protected Const RegPathIeBho As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Browser Helper Objects"

#End Region

	''' <summary>
	''' These ProgIDs are resolved to CLSIDs through COMInterop on every call, and every registry
	''' entry below is keyed by those CLSIDs rather than by the ProgIDs.
	''' </summary>
	Protected Const IeProgId As String = "NfIEPlugin.Toolbar"
	Protected Const IeBhoProgId As String = "NfIEPlugin.BHO"

	#Region "Properties"

	Public Overrides ReadOnly Property ConfigKeyName() As String
		Get
			Return "IE"
		End Get
	End Property

	Public Overrides ReadOnly Property Plugin() As PluginEnum
		Get
			Return PluginEnum.IE
		End Get
	End Property

	#End Region


#Region "Methods"

	Public Overrides Function GetPluginState(ByRef isActive As Boolean, ByRef cannotActivate As Boolean, ByRef text As String) As Boolean

		Dim bhoClsid As String
		Dim clsid As String
		Dim absent As Boolean

		Dim appVersion As Version = Util.GetAppExeVersion("iexplore.exe")
		' A missing executable or a major version below 5 (for example 4.x) only appends the
		' not-found note to text; it does not change isActive.
		If appVersion Is Nothing OrElse appVersion.Major < 5 Then
			absent = True
		End If

		clsid = COMInterop.GetClsidFromProgId(IeProgId)
		bhoClsid = COMInterop.GetClsidFromProgId(IeBhoProgId)


		' AndAlso short-circuits, so the registry is queried only when both ProgIDs resolved to
		' CLSIDs.
		isActive = Not clsid Is Nothing AndAlso Not bhoClsid Is Nothing AndAlso _
				Util.RegValueExists(RegistryHive.LocalMachine, RegPathIeToolbar, clsid) AndAlso _
				Util.RegKeyExists(RegistryHive.LocalMachine, RegPathIeBho & "\" & bhoClsid)

		text = GetPluginStateText(isActive)

		If absent Then text &= " / " & PluginDeployerMain.InternalGetString("AlertPluginIENotFound", Nothing, Nothing)

	End Function

	Public Overrides Function GetTitle() As String
		Return PluginDeployerMain.InternalGetString("PluginIeTitle", Nothing, Nothing)
	End Function

	Public Overrides Function Install() As Boolean
		Return InternalDeploy(False)
	End Function

	Public Overrides Function Remove() As Boolean
		Return InternalDeploy(True)
	End Function

	''' <summary>
	''' Removal returns True even when nothing was registered, and any registry exception during
	''' removal raises the admin-rights alert before returning False.
	''' </summary>
	Protected Function InternalDeploy(ByVal remove as Boolean) As Boolean

		Dim bhoClsid As String
		Dim clsid As String

		clsid = COMInterop.GetClsidFromProgId(IeProgId)
		bhoClsid = COMInterop.GetClsidFromProgId(IeBhoProgId)

		If remove Then

			Try
				If Not clsid Is Nothing And Util.RegValueExists(RegistryHive.LocalMachine, RegPathIeToolbar, clsid) Then
					' delete toolbar registration
					Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(RegPathIeToolbar, True)
					regKey.DeleteValue(clsid)
					regKey.Close()
				End If
				If Not bhoClsid Is Nothing And Util.RegKeyExists(RegistryHive.LocalMachine, RegPathIeBho & "\" & bhoClsid) Then
					' delete BHO registration
					Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(RegPathIeBho, True)
					regKey.DeleteSubKeyTree(bhoClsid)
					regKey.Close()
				End If
				Return True

			Catch ex As Exception
				AlertAdminRights(ex)
				Return False
			End Try

		Else

			' Best effort: this sets the default value of the toolbar's COM class key under
			' HKEY_CLASSES_ROOT to the localized title, and any failure is ignored without
			' stopping the install.
			If Not String.IsNullOrEmpty(clsid) Then
				Try
					Dim regKey As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & COMInterop.GetClsidFromProgId(IeProgId), True)
					regKey.SetValue(vbNullString, PluginDeployerMain.InternalGetString("PluginIEToolbarTitle", Nothing, Nothing))
					regKey.Close()
				Catch ex As Exception
				End Try
			End If

			' Both CLSIDs are required before anything is written under HKEY_LOCAL_MACHINE.
			If String.IsNullOrEmpty(clsid) OrElse String.IsNullOrEmpty(bhoClsid) Then
				Return False
			End If

			Dim key As RegistryKey = Util.GetRegKey(Microsoft.Win32.Registry.LocalMachine, RegPathIeToolbar, True, True, Nothing)
			If key Is Nothing Then
				Return False
			End If
			Try
				key.SetValue(clsid, PluginDeployerMain.InternalGetString("PluginIEToolbarTitle", Nothing, Nothing))
			Catch ex As Exception
				Return False
			Finally
				key.Close()
			End Try

			key = Util.GetRegKey(Microsoft.Win32.Registry.LocalMachine, RegPathIeBho & "\" & bhoClsid, True, True, Nothing)
			If key Is Nothing Then
				Return False
			End If
			Try
				key.SetValue(vbNullString, PluginDeployerMain.InternalGetString("PluginIEToolbarTitle", Nothing, Nothing))
			Catch ex As Exception
			End Try

			Try
				' Success is decided by reading the helper-object key's default value back; under
				' Option Compare Text the comparison with the title ignores case, and Finally
				' closes the key after the read.
				Return key.GetValue(vbNullString) = PluginDeployerMain.InternalGetString("PluginIEToolbarTitle", Nothing, Nothing)
			Finally
				If Not key Is Nothing Then key.Close()
			End Try

		End If

	End Function

#End Region

End Class

End Namespace
