' Holds three independent helpers. GetMainCaption picks a localized window caption from the
' manager's access and connection state. MultithreadResource enforces a lock order per thread:
' each thread records the resources it holds, and it may only take a resource whose level is above
' every one it already holds. PoliciesClass reads policy values for the current user from the
' registry when it is constructed and copies the option files they name into a cache under the
' application data folder. It then either exposes the override file as locked options or merges
' the defaults file into the application options.
Imports Microsoft.Win32

Imports elvobex.manager.db
Imports elvobex.lib

Module NFLibrary
    ''' <summary>
    ''' Read-only editing wins over connection state. A closed connection and an unlicensed open
    ''' structure share one string, so only an open, licensed structure gets the third caption. The
    ''' suffix is appended after the choice and applies to every case.
    ''' </summary>
    Public Function GetMainCaption(ByVal mm As MainManager, Optional ByRef bWithVersion As Boolean = False) As String
        Dim sCaption As String
        If (mm.UserAccess.EditReadOnly) Then
            sCaption = languages.Languages.GetString(349)
        Else
            If (mm.db.ConnectionOpen) Then
                If (mm.UserAccess.IsLicensedStructure()) Then
                    sCaption = languages.Languages.GetString(350)
                Else
                    sCaption = languages.Languages.GetString(351)
                End If
            Else
                sCaption = languages.Languages.GetString(351)
            End If
        End If

        If bWithVersion Then sCaption = sCaption + " 4.0"

        GetMainCaption = sCaption
    End Function
End Module

Friend Class MultithreadResource
    Public ReadOnly level As Integer
    ''' <summary>
    ''' Enthält die vom aktuellen Thread benötigten, bereits gesperrten Ressourcen.
    ''' </summary>
    <ThreadStatic()>
    Private Shared UsedResources As List(Of MultithreadResource)
    Public Sub New(ByVal level As Integer)
        Me.level = level
    End Sub
    ''' <summary>
    ''' Sperrt eine Ressource für diesen Thread, sofern zuvor nur Ressourcen gesperrt wurden,
    ''' deren Level niedriger ist als das der angeforderten Ressource.
    ''' </summary>
    ''' <param name="obj">Die zu sperrende Ressource.</param>
    ''' <returns>True, wenn die Ressource gesperrt werden konnte.</returns>
    ''' <exception cref="Exception">Die Ressourcen werden in der falschen Reihenfolge gesperrt!</exception>
    Public Shared Function TryUseSyncObj(ByVal obj As MultithreadResource) As Boolean
        ' A ThreadStatic field is not initialized for each thread by a declaration, so each thread
        ' creates its own list lazily on first use.
        If UsedResources Is Nothing Then UsedResources = New List(Of MultithreadResource)

        ' An equal level is allowed only for the same object, and that path leaves without setting
        ' a result, so the function returns False, meaning the resource is already held. A held
        ' level above the requested one throws. Example: holding levels 1 and 3, a request for 2
        ' throws and a request for 4 succeeds.
        For Each res As MultithreadResource In UsedResources
            If res.level = obj.level Then
                If res Is obj Then Exit Function Else Throw New elvobex.lib.ex.ProgrammingError("Es existieren zwei Ressourcen mit gleicher Level-Nummer!")
            ElseIf res.level > obj.level Then
                Throw New elvobex.lib.ex.ProgrammingError("Ein Thread hat versucht, Ressourcen in der falschen Reihenfolge zu sperren!")
            End If
        Next

        UsedResources.Add(obj)
        Return True
    End Function

    ''' <summary>
    ''' Entsperrt eine zuvor gesperrte Ressource.
    ''' </summary>
    ''' <param name="obj">Die zu entsperrende Ressource.</param>
    Public Shared Sub EndUseSyncObj(ByVal obj As MultithreadResource)
        If UsedResources Is Nothing Then UsedResources = New List(Of MultithreadResource)
        ' Releasing something never locked is ignored, and releases are not order-checked, so
        ' locks may be released in any sequence.
        If UsedResources.Contains(obj) Then UsedResources.Remove(obj)
    End Sub
End Class

Public Class PoliciesClass
    Const RegPolicyKey As String = "Software\Policies\Elvobex\Manager"

    Const RegPolicyValueOverride As String = "OptionsOverrideFile"

    Const RegPolicyValueDefault As String = "DefaultOptionsFile"
    Const RegPolicyValueDefaultUpdate As String = "ApplyDefaultsOnUpdate"

    Const OverrideCacheFileName As String = "RenleLio.Overrides.ini"
    Const DefaultCacheFileName As String = "RenleLio.Defaults.ini"
    Public OptionOverride As Options

    Public Sub New()
        InitOverrideFile()
        InitDefaultFile()
    End Sub
    Protected Sub InitOverrideFile()
        Dim CacheFile As String = Util.ConcatPaths(ShellFolders.GetShellFolder(CSIDL.APPDATA, False), "Elvobex\" & OverrideCacheFileName)
        Util.CreateFolder(IO.Path.GetDirectoryName(CacheFile))

        Dim Key = Util.GetRegKey(Registry.CurrentUser, RegPolicyKey, False, False, Nothing)
        If Key IsNot Nothing Then
            Dim OptionsSource As String
            Try
                ' A missing value yields Nothing, and expanding Nothing throws. The empty Catch
                ' absorbs that and leaves the source empty, so nothing is imported.
                OptionsSource = CStr(Key.GetValue(RegPolicyValueOverride))
                OptionsSource = Environment.ExpandEnvironmentVariables(OptionsSource) 'replace %environment% variables with their values
            Catch ex As Exception
            End Try
            Key.Close()
            If Not String.IsNullOrEmpty(OptionsSource) Then
                Try
                    If IO.File.Exists(OptionsSource) Then
                        Try
                            IO.File.Copy(OptionsSource, CacheFile, True)
                        Catch ex As Exception
                        End Try
                    End If
                Catch ex As Exception
                End Try
                Trace.WriteLine("startup.policies.a")
                ' An older cache is still used when the copy just failed. The options are locked
                ' so the user cannot edit the overridden values.
                If IO.File.Exists(CacheFile) Then
                    Dim oc As New IniOptions
                    oc.IniFileName = CacheFile
                    oc.LockFileAgainstEdit = True
                    OptionOverride = oc
                End If
            End If
        End If
    End Sub

    Protected Sub InitDefaultFile()
        Dim CacheFile As String = Util.ConcatPaths(ShellFolders.GetShellFolder(CSIDL.APPDATA, False), "Elvobex\" & DefaultCacheFileName)
        Dim RealFile As String = Util.ConcatPaths(ShellFolders.GetShellFolder(CSIDL.APPDATA, False), "Elvobex\RenleLio.ini")
        Util.CreateFolder(IO.Path.GetDirectoryName(CacheFile))

        Dim Key = Util.GetRegKey(Registry.CurrentUser, RegPolicyKey, False, False, Nothing)
        If Key IsNot Nothing Then
            Dim OptionsSource As String
            Try
                OptionsSource = CStr(Key.GetValue(RegPolicyValueDefault))
                OptionsSource = Environment.ExpandEnvironmentVariables(OptionsSource) 'replace %environment% variables with their values
            Catch ex As Exception
            End Try
            If Not String.IsNullOrEmpty(OptionsSource) Then
                Dim UpdateDefaults As Boolean = False
                Try
                    UpdateDefaults = CBool(Key.GetValue(RegPolicyValueDefaultUpdate, False))
                Catch ex As Exception
                End Try
                Try
                    Dim doImport As Boolean
                    ' Defaults are imported once, when no cache exists. Later they are re-imported
                    ' only if the policy allows updates and the source was written after the
                    ' cached copy.
                    If IO.File.Exists(CacheFile) Then
                        If UpdateDefaults Then
                            If IO.File.GetLastWriteTime(OptionsSource) > IO.File.GetLastWriteTime(CacheFile) Then
                                doImport = True
                            End If
                        End If
                    Else
                        doImport = True
                    End If
                    If doImport Then
                        Try
                            IO.File.Copy(OptionsSource, CacheFile, True)
                        Catch ex As Exception
                        End Try
                        If IO.File.Exists(CacheFile) Then
                            Dim oc As New IniOptions
                            oc.IniFileName = CacheFile
                            ' The cached defaults are written into the real application options
                            ' rather than kept as a separate locked layer like the override file.
                            Dim ao As New AppOptions(Nothing)
                            ao.ApplyDefaults(oc)
                            ao.WriteOptions(True)
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            Key.Close()
        End If
    End Sub

End Class
