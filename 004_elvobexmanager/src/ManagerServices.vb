' Collects process-wide helpers for the manager application, plus the types that carry its startup
' parameters and per-structure options. The module keeps shared state: one startup error, recorded
' by RegisterStartupError and later shown by ShowStartupErrors, and an install path cached after
' its first successful lookup. NormParams turns a command line into flags, either from an argument
' array through ParseCommandLine or from a raw string first split by MakeParamArray.
' ProjectOptions binds its fields to a per-user registry key named after a structure GUID, and
' DoIO maps every field to a value name for both reading and writing.
Imports Microsoft.VisualBasic.ApplicationServices
Imports elvobex.lib
Imports elvobex.manager.languages

Public Module ManagerServices
   Public Const OwnUpgradeCode As String = "{D07265F8-0AC3-4E74-B51E-27502C2F52C6}"

   ''' <summary>
   ''' A non-zero value means a startup error has been recorded; -1 is the only value ever assigned.
   ''' </summary>
   Private StartupErrorNum As Integer
   Private StartupErrorDescr As String
   Private StartupErrorSource As String
   Private appInstallPath As String

   Sub RegisterStartupError(ByVal e As Exception, ByVal source As String)
      ' Only the first error is kept; later calls return without overwriting its message or
      ' source.
      If StartupErrorNum <> 0 Then
         Exit Sub
      End If

      StartupErrorDescr = e.Message
      StartupErrorNum = -1
      StartupErrorSource = source

   End Sub

   Public Sub ShowStartupErrors(ByVal owner As IWin32Window)
      If StartupErrorNum = 0 Then
         Exit Sub
      End If

      ' The owner is cast to a Form, so callers must pass a Form; nothing is shown when no error
      ' was recorded.
      AppServices.MsgBox2(CType(owner, Windows.Forms.Form), languages.Languages.GetString(876, StartupErrorDescr, StartupErrorNum, StartupErrorSource), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, languages.Languages.GetString(875))

   End Sub

   Function GetVersionString() As String
      GetVersionString = "" & VersionMajor & "." & VersionMinorHi & "." & VersionMinorLo & "." & Build

   End Function

   Function FormatVersion(ByVal v As Version) As String
      If v Is Nothing Then Return "<" & languages.Languages.GetString("NotDetected") & ">"
      ' The minor number is followed by a literal zero and the build is padded to four digits, so
      ' version 4.2.15 formats as "4.20.0015".
      FormatVersion = String.Format("{0}.{1:0}0.{2:0000}", v.Major, v.Minor, v.Build)

   End Function

   Function GetOwnInstalledVersion() As Version
      Dim NfmgrKey As Microsoft.Win32.RegistryKey = InstallerInfo.GetProductKey(OwnUpgradeCode)
      ' Returns Nothing when the product key for OwnUpgradeCode is not found.
      If NfmgrKey Is Nothing Then Exit Function
      Dim CompoundVersion As Integer = CInt(NfmgrKey.GetValue("Version"))
      ' The registry value packs major into the top byte, minor into the next byte and build into
      ' the low 16 bits; for example &H01020003 gives major 1, minor 2, build 3.
      Dim major As Integer = CompoundVersion >> 24
      Dim minor As Integer = (CompoundVersion >> 16) And 255
      Dim build As Integer = CompoundVersion And 65535
      Return New Version(major, minor, build, 0)
   End Function

   Sub AlertUser(ByVal owner As IWin32Window, ByVal err As ErrObject, ByVal Progress As String)
      AppServices.MsgBox2(CType(owner, Windows.Forms.Form), err.Description & ". " & languages.Languages.GetString(467, Hex(err.Number), Progress), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, languages.Languages.GetString(468))

   End Sub

   Private Function StripAbsolutePath(ByRef OriginalPath As String, ByVal RootPath As String) As String
      ' The prefix test ignores case, so root "C:\Docs" and path "C:\DOCS\a.txt" give "\a.txt".
      If Len(RootPath) <= Len(OriginalPath) AndAlso UCase(RootPath) = UCase(Left(OriginalPath, Len(RootPath))) Then
         Return Right(OriginalPath, Len(OriginalPath) - Len(RootPath))
      Else
         ' When the plain prefix test fails, both paths are converted with Util.GetUNCPath and
         ' compared the same way, which lets a mapped drive match its network form.
         Dim rootPathSpec, sourcePath As String
         rootPathSpec = Util.GetUNCPath(RootPath)
         If Len(rootPathSpec) <> 0 Then
            sourcePath = Util.GetUNCPath(OriginalPath)
            If Len(sourcePath) <> 0 AndAlso Len(rootPathSpec) <= Len(sourcePath) AndAlso UCase(rootPathSpec) = UCase(Left(sourcePath, Len(rootPathSpec))) Then
               Return Right(sourcePath, Len(sourcePath) - Len(rootPathSpec))
            End If
         End If
      End If

      ' Reached when neither the plain nor the UNC comparison finds the root as a prefix.
      Return languages.Languages.GetString(310)
   End Function

   Public Function GetAppInstallPath() As String
      ' The result is cached in appInstallPath; while it stays empty the registry lookup is
      ' repeated on every call.
      If appInstallPath = "" Then
         Try
            Using kReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\NormMgr4.exe", False)
               ' The default value of the App Paths key holds the full path of the executable.
               appInstallPath = CStr(kReg.GetValue(Nothing))
            End Using
            ' Two GetDirectoryName calls climb two levels, so "C:\P\M\bin\NormMgr4.exe" becomes
            ' "C:\P\M".
            appInstallPath = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(appInstallPath))
         Catch ex As Exception

         End Try
      End If
      Return appInstallPath
   End Function

   Public Function MakeStructureIdCompatibleString(ByVal value As String) As String
      If value Is Nothing Then Return Nothing

      ' Removes each listed punctuation character, so "a/b:c" becomes "abc"; a Nothing input
      ' returns Nothing.
      Return value.Replace("""", "").Replace("'", "").Replace("=", "").Replace(";", "").Replace(":", "").Replace("\", "").Replace("/", "").Replace("?", "").Replace("<", "").Replace(">", "").Replace("!", "")

   End Function

   Public Function CheckWbPasteSettings(ByVal form As Form) As Boolean
      If Not AppServices.CheckIePasteSettings() Then
         ' The user can bypass the failed paste check by holding both Alt and Ctrl; otherwise an
         ' alert is shown and False is returned.
         If (Control.ModifierKeys And Keys.Alt) = 0 OrElse (Control.ModifierKeys And Keys.Control) = 0 Then
            AppServices.MsgBox2(form, languages.Languages.GetString("AlertWbPasteNotPossible"), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, languages.Languages.GetString("AlertWbPasteNotPossibleTitle"))
            Return False
         End If
      End If

      Return True

   End Function

End Module

''' <summary>
''' Holds the startup switches; ParseCommandLine fills the instance fields from the argument list.
''' </summary>
Public Class NormParams
   Public SetIniFile As Boolean, SetIniFilePermanent As Boolean, IniFilePath As String
   Public ChangeSettingsOnly As Boolean
   Public StartupFile As String
   Public StartupDdeCommand As String
   Public LicenseFile As String, SetLicense As Boolean
   Public LaunchedByCOM As Boolean
   Public OleDbProvider As String = "SQLOLEDB"
   Public SuppressAppStyles As Boolean
   Public Trace As Boolean
   Public NoSplash As Boolean
   Public DeployPlugins As Boolean
   Public Const PluginParameter As String = "/PLUGINDEPLOY"
   Public DebugDbListControlRaceCondition As Boolean
   Public ForceRun As Boolean
   Public Authoring As Boolean
   Public DontWaitForAcrobat As Boolean

   Public Shared Function MakeParamString(ByVal s() As String) As String
      ' Wraps every element in quotes and joins them with spaces, so {"a", "b c"} becomes "a" "b
      ' c".
      Return """" & String.Join(""" """, s) & """"
   End Function

   Public Shared Function MakeParamArray(ByVal s As String) As String()
      Dim p() As String
      ReDim p(0)
      Dim q As Boolean    'is a quotation mark open?
      Dim i, j As Int16 'counter for the string array
      Dim MaxPos As Int16
      s = Trim(s)
      ' Empty or blank input returns Nothing instead of an array.
      If s = "" Then Exit Function

      i = 1
      MaxPos = CShort(Len(s))
      ' Splits on spaces outside quotes, and a doubled quote inside quotes gives a literal quote:
      ' x "a b" "c""d" yields x, a b and c"d. Each unquoted space starts a new element, so two
      ' spaces in a row leave an empty one.
      For i = 1 To MaxPos
         If Mid(s, i, 1) = " " And Not q Then
            j += 1S
            ReDim Preserve p(j)
         ElseIf Mid(s, i, 1) = """" And Not q Then 'we've found the start of the string element, or are in a pending state
            q = True    'we've found the start of the string element
         ElseIf Mid(s, i, 1) = """" And q And i < MaxPos And Mid(s, i + 1, 1) = """" Then
            p(j) = p(j) & """"   'quote literal
            ' Advancing the loop variable here makes the For loop skip the second quote of the
            ' pair.
            i += 1S  'skip next char
         ElseIf Mid(s, i, 1) = """" And q Then 'we've found the end of the string element
            q = False   'return to normal state
         Else           'text in q-state, or not in q-state
            p(j) = p(j) & Mid(s, i, 1)
         End If
      Next

      Return p

   End Function

   Public Sub ParseCommandLine(ByVal a() As String)
      If a Is Nothing Then Exit Sub

      Dim p As String    'displays parameter string for debugging helper
      Dim i As Int16 'counter for the string array
      Dim item As String

      For i = CShort(LBound(a)) To CShort(UBound(a))
         item = a(i)
         p = UCase(item)

         ' A COM launch switch ends parsing at once, so any argument after it is ignored.
         If p = "/AUTOMATION" Or p = "/EMBEDDING" Or p = "-AUTOMATION" Or p = "-EMBEDDING" Then
            LaunchedByCOM = True
            Exit Sub
         End If

         If p = "/AUTHORING" Then
            Authoring = True
         ElseIf p = "/F" Then
            ForceRun = True
         ElseIf Left(p, 6) = "/NORM:" Then
            ' The switch is matched on the upper-cased text, but the value is cut from the
            ' original item, so its case is kept.
            StartupDdeCommand = Right(item, Len(p) - 6)
         ElseIf Left(p, 7) = "/OLEDB:" Then
            ' Unlike other switch values, the provider name is stored in upper case.
            OleDbProvider = (UCase(Right(item, Len(p) - 7)))
         ElseIf Left(p, 3) = "/E:" Then
            SetIniFile = True
            IniFilePath = Right(item, Len(p) - 3)
         ElseIf Left(p, 4) = "/EP:" Then
            ChangeSettingsOnly = True
            SetIniFilePermanent = True
            IniFilePath = Right(item, Len(p) - 4)
         ElseIf Left(p, 3) = "/L:" Then
            ChangeSettingsOnly = True
            SetLicense = True
            LicenseFile = Right(item, Len(p) - 3)
         ElseIf p = "/NOWAIT_ACROBAT" Then
            DontWaitForAcrobat = True
         ElseIf p = "/NOSHELLDROP" Then
            ' Sets a shared flag on COMInterop rather than a field of this instance.
            COMInterop.AppFlagDisableDropTarget = True
         ElseIf p = "/DBG_DBLIST_RACE" Then
            DebugDbListControlRaceCondition = True
         ElseIf p = "/NOAPPSTYLES" Then
            SuppressAppStyles = True
         ElseIf p = "/TRACE" Then
            Trace = True
         ElseIf p = PluginParameter Then
            DeployPlugins = True
            ChangeSettingsOnly = True
         ElseIf p = "/NOSPLASH" Then
            NoSplash = True
         ElseIf IO.File.Exists(item) Then
            StartupFile = item
         End If
      Next i

   End Sub

   Public Shared Function CollectionToArray(ByVal cmdLine As ICollection(Of String)) As String()
      ' The array is sized to Count, so an empty collection gives a zero-length array.
      Dim arr(cmdLine.Count - 1) As String
      cmdLine.CopyTo(arr, 0)
      Return arr
   End Function

End Class

''' <summary>
''' Options for one structure, stored under RegPathBase plus the structure's GUID in the current
''' user's registry hive.
''' </summary>
Public Class ProjectOptions
   Inherits RegOptions

   Public AutoSave As Boolean
   Public DocFolder As String
   Public UseDocFolder As Boolean
   Public LastKnownLocation As String
   Public UseFileInboxFolder As Boolean
   Public Name As String
   Public ShowListView As Boolean

   Protected myStructureId As String
   Protected Const RegPathBase As String = "Software\Elvobex\Manager\4.0\Structures"
   Protected Const LocationMax As Integer = 9
   Protected defaultShowList As Boolean

   Public Sub New(ByVal structureGuid As String, ByVal showList As Boolean, Optional ByVal newOverrides As elvobex.lib.Options = Nothing)
      MyBase.New(Microsoft.Win32.Registry.CurrentUser, RegPathBase & "\" & structureGuid)
      myStructureId = structureGuid
      defaultShowList = showList

      Me.SetOverrides(newOverrides)
   End Sub

   Sub SetID(ByVal newId As String)
      ' Only the registry path moves; myStructureId is left alone, so StructureId still reports
      ' the value given to the constructor.
      MyBase.ChangeRegPath(RegPathBase & "\" & newId)
   End Sub

   ReadOnly Property StructureId As String
      Get
         Return myStructureId
      End Get
   End Property

   Protected Sub ExpandPaths()
      SafeExpandPath(DocFolder)
   End Sub

   Sub ReadOptions()
      DoIO(elvobex.lib.Options.nfIODirEnum.reg_Read)
      ' After reading, DocFolder is passed through SafeExpandPath; WriteOptions does no matching
      ' step.
      ExpandPaths()
   End Sub

   Sub WriteOptions()
      DoIO(elvobex.lib.Options.nfIODirEnum.reg_Write)
   End Sub

   ''' <summary>
   ''' Read and write use the same list of names and defaults, so every value written is read back
   ''' under the same name.
   ''' </summary>
   Protected Overrides Sub DoIO(ByVal IODir As elvobex.lib.Options.nfIODirEnum)
      Dim t As elvobex.lib.Options.nfIODirEnum = IODir
      Me.OptionIO(t, AutoSave, "AutoSave", GlobalDeclarations.Options.AutoSaveDefault)
      Me.OptionIO(t, LastKnownLocation, "LastKnownLocation", "")
      Me.OptionIO(t, DocFolder, "DocumentFolder", GlobalDeclarations.Options.DocumentFolderDefault)
      Me.OptionIO(t, UseDocFolder, "UseDocumentFolder", GlobalDeclarations.Options.UseDocumentFolderDefault)
      Me.OptionIO(t, UseFileInboxFolder, "UseFileInboxFolder", GlobalDeclarations.Options.UseFileInboxFolderDefault)
      Me.OptionIO(t, Name, "Name", "")
      ' The list-view default comes from the constructor's showList argument rather than from a
      ' global default.
      Me.OptionIO(t, ShowListView, "ShowListView", CObj(defaultShowList))
   End Sub

   Sub Validate()
      'path reset carried out here: 
      If UseDocFolder And DocFolder = "" Then UseDocFolder = False

   End Sub

End Class

Friend Class CategoriesAnchor
End Class

Friend Class ResourceAnchor
End Class
