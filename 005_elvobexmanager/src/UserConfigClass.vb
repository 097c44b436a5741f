Imports elvobex.lib

''' <summary>
''' The settings of the program's add-ins in the Office applications, kept in the options file
''' (section "MsOffice AddIn") where the add-ins read them: whether each application shows the
''' program's toolbar, through which the user links documents and nodes.
''' </summary>
Friend Class UserConfigClass
    Public Const OfficeSection As String = "MsOffice AddIn"

    ''' <summary>
    ''' The applications and the option key of each one's toolbar.
    ''' </summary>
    Public Shared ReadOnly OfficeSettings As String(,) = { _
        {"Word", "WordToolbarVisible"}, _
        {"Excel", "ExcelToolbarVisible"}, _
        {"PowerPoint", "PowerPointToolbarVisible"}, _
        {"Outlook", "OutlookToolbarVisible"}}

    Public Shared Function GetSetting(ByVal key As String) As Boolean
        Return CInt(Util.ReadFromIniFile(Options.IniFileName, key, 0, OfficeSection)) <> 0
    End Function

    Public Shared Sub SetSetting(ByVal key As String, ByVal value As Boolean)
        WinAPI.WritePrivateProfileString(OfficeSection, key, CStr(CInt(value)), Options.IniFileName)
    End Sub

    ''' <summary>
    ''' Whether any Office application shows the program's toolbar (owner: for messages).
    ''' </summary>
    Public Shared Function IsAnyOfficeSettingEnabled(ByVal owner As Form) As Boolean
        For i As Integer = 0 To OfficeSettings.GetUpperBound(0)
            If GetSetting(OfficeSettings(i, 1)) Then Return True
        Next
        Return False
    End Function
End Class
