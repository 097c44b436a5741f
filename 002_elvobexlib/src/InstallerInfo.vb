' Looks up a Windows Installer product registration from its upgrade code in the registry. The
' braced upgrade code is first converted to the packed form the registry uses, then searched under
' UpgradeCodes, first in the per-user Installer key and then in the machine-wide Classes\Installer
' key. The first value name found there is the packed product code. GetProductGuid converts that
' code back to braced form, and GetProductKey opens the matching Products subkey.
Option Explicit On 

Imports Microsoft.Win32

Public Class InstallerInfo

    ''' <summary>
    ''' Only the code is needed here, so the Installer key handed back by the lookup is closed
    ''' straight away.
    ''' </summary>
    Public Shared Function GetProductGuid(ByVal UpgradeCode As String) As String
        Dim productGuidDarwin As String
        Dim productGuid As String
        Dim productKey As RegistryKey = Nothing

        productGuidDarwin = GetProductKeyInternal(UpgradeCode, productKey)
        If productKey Is Nothing = False Then productKey.Close()

        If String.IsNullOrEmpty(productGuidDarwin) = True Then
            Return Nothing
        Else
            productGuid = DarwinTransform(productGuidDarwin, True)
            Return productGuid
        End If
    End Function



    ''' <summary>
    ''' The returned subkey is owned by the caller, who must close it. The parent Installer key is
    ''' closed here.
    ''' </summary>
    Public Shared Function GetProductKey(ByVal UpgradeCode As String) As Microsoft.Win32.RegistryKey
        Dim outKey As Microsoft.Win32.RegistryKey
        Dim productKey As String = GetProductKeyInternal(UpgradeCode, outKey)

        ' A string comparison with "" is also true for Nothing, which is what the lookup returns
        ' when nothing is found.
        If productKey = "" Then Return Nothing
        If outKey Is Nothing Then Return Nothing



        Dim result As Microsoft.Win32.RegistryKey = outKey.OpenSubKey("Products\" & productKey)
        outKey.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the packed product code, or Nothing if no key is found. outKey is set only on
    ''' success, and the caller then owns the open Installer key.
    ''' </summary>
    Public Shared Function GetProductKeyInternal(ByVal UpgradeCode As String, Optional ByRef outKey As Microsoft.Win32.RegistryKey = Nothing) As String
        Dim Installer As Microsoft.Win32.RegistryKey
        Dim Upgrades As Microsoft.Win32.RegistryKey = Nothing
        Dim SubKeys() As String
        Dim InstallCode As String

        UpgradeCode = DarwinTransform(UpgradeCode, False)
        'Darwin-Code oeffnen und Schluessel fuer Upgrade-Code herausfinden

        Installer = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Installer")
        If Installer Is Nothing = False Then
            Upgrades = Installer.OpenSubKey("UpgradeCodes\" & UpgradeCode)
        End If

        ' Falls back to the machine-wide Installer key when the per-user key has no entry for this
        ' upgrade code.
        If Upgrades Is Nothing = True Then
            If Installer Is Nothing = False Then Installer.Close()
            Installer = Registry.LocalMachine.OpenSubKey("Software\Classes\Installer")
            If Installer Is Nothing Then Exit Function
            Upgrades = Installer.OpenSubKey("UpgradeCodes\" & UpgradeCode)

            If Upgrades Is Nothing = True Then Installer.Close() : Exit Function
        End If

        ' The product codes are stored as value names, not subkeys, under the upgrade code key.
        SubKeys = Upgrades.GetValueNames
        Upgrades.Close()

        If SubKeys Is Nothing = True OrElse SubKeys.Length = 0 Then Installer.Close() : Exit Function

        ' If several products share the upgrade code, only the first value name is used.
        InstallCode = SubKeys(0)


        outKey = Installer


        Return InstallCode

    End Function

    ''' <summary>
    ''' Without reverse, a 38-character braced GUID becomes 32 packed characters: the first three
    ''' groups are reversed whole, and the remaining bytes are reversed in character pairs. For
    ''' example, 12345678 becomes 87654321 and AB becomes BA. With reverse, the same swaps are
    ''' applied to a packed code and the braces and dashes are restored, so each direction undoes
    ''' the other.
    ''' </summary>
    Public Shared Function DarwinTransform(ByRef GUID As String, ByRef bReverse As Boolean) As String
        Dim DarwinGuid As String

        '15.06.2006: Modifiziertes Update:
        'entsprechend muss die Umwandlung in
        'der Verwendung des Schlüssels angepasst werden.

        If bReverse = False Then
            DarwinGuid = StrReverse(Mid(GUID, 2, 8)) & _
                        StrReverse(Mid(GUID, 11, 4)) & _
                        StrReverse(Mid(GUID, 16, 4)) & _
                        StrReverse(Mid(GUID, 21, 2)) & _
                        StrReverse(Mid(GUID, 23, 2)) & _
                        StrReverse(Mid(GUID, 26, 2)) & _
                        StrReverse(Mid(GUID, 28, 2)) & _
                        StrReverse(Mid(GUID, 30, 2)) & _
                        StrReverse(Mid(GUID, 32, 2)) & _
                        StrReverse(Mid(GUID, 34, 2)) & _
                        StrReverse(Mid(GUID, 36, 2))
        Else
            DarwinGuid = "{" & StrReverse(Mid(GUID, 1, 8)) & "-" & _
                        StrReverse(Mid(GUID, 9, 4)) & "-" & _
                        StrReverse(Mid(GUID, 13, 4)) & "-" & _
                        StrReverse(Mid(GUID, 17, 2)) & _
                        StrReverse(Mid(GUID, 19, 2)) & "-" & _
                        StrReverse(Mid(GUID, 21, 2)) & _
                        StrReverse(Mid(GUID, 23, 2)) & _
                        StrReverse(Mid(GUID, 25, 2)) & _
                        StrReverse(Mid(GUID, 27, 2)) & _
                        StrReverse(Mid(GUID, 29, 2)) & _
                        StrReverse(Mid(GUID, 31, 2)) & "}"
        End If
        Return DarwinGuid
    End Function
End Class
