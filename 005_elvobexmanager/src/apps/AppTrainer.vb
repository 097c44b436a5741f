' Hands documents addressed with the ntr: or normtrn: protocol to the shell, optionally appending
' a Fall target. It also maps such addresses back to files so the base browser's file-system
' operations can work on them. GetFileSystemDI is the shared resolver: CopyToFileSystem,
' LocateInBrowser and GetDocName pass its result to the base implementation, and when it yields
' Nothing they return their type's default value. Global and local paths are the same address,
' read from DocPath and GlobalDocPath.
Option Compare Text
Imports elvobex.lib

Namespace apps
    Friend Class AppTrainer : Inherits BrowserFileSystem : Implements IApplication, IEventHandler

        Public Function CreateTarget(ByVal targetType As elvobex.manager.GlobalDeclarations.TargetTypeEnum) As String
        End Function

        Public Function GetTargetTypeName(ByVal targetType As elvobex.manager.GlobalDeclarations.TargetTypeEnum) As String Implements apps.IApplication.GetTargetTypeName
            Select Case targetType
                Case GlobalDeclarations.TargetTypeEnum.Fall
                    Return GlobalDeclarations.TargetTypeNameFall

            End Select
        End Function

        Public Function GetTargetTypes() As Integer() Implements apps.IApplication.GetTargetTypes
            Return New Integer() _
                {
                     GlobalDeclarations.TargetTypeEnum.Fall
                }
        End Function

        Public Function IsTargetTypeCreatable(ByVal targetType As elvobex.manager.GlobalDeclarations.TargetTypeEnum) As Boolean
            Return False
        End Function

        Public Sub HandleEvent(ByVal ev As elvobex.manager.controls.NfEvent) Implements elvobex.manager.IEventHandler.HandleEvent
        End Sub

        Public Function Open(ByVal di As elvobex.manager.DocInfoManagerBase) As Boolean Implements apps.IApplication.Open
            WinAPI.AllowSetForegroundWindow(-1)
            Dim sPath As String = di.DocPath

            ' The prefix check ignores case: a bare "Case1" becomes "ntr:Case1", while
            ' "NormTrn:Case1" is left as is.
            If Not sPath.ToLower.StartsWith("ntr:") AndAlso Not sPath.ToLower.StartsWith("normtrn:") Then sPath = "ntr:" & sPath


            ' Example: "ntr:Case1" with Fall target "7" becomes "ntr:Case1;7". A blank target or
            ' another target type leaves the path unchanged.
            If di.TargetType = elvobex.manager.GlobalDeclarations.TargetTypeEnum.Fall AndAlso Not Util.IsBlank(di.Target) Then
                sPath = sPath & ";" & di.Target
            End If


            ' ShellExecute signals success with a return value above 32, so lower values give
            ' False.
            Return WinAPI.ShellExecute(0, Nothing, sPath, Nothing, Nothing, 10) > 32
        End Function

        Public Function IsAppSupported(ByVal processName As String) As Boolean Implements apps.IApplication.IsAppSupported

        End Function

        <NonGuiThread()> _
        Public Function IsDocSupported(ByVal URL As String) As Boolean Implements apps.IApplication.IsDocSupported

            Return FilterSupport.HasProtocol(URL, New String() {"normtrn", "ntr"})
        End Function


        Public Function GetFileSystemDI(ByVal di As DocInfoManagerBase) As DocInfoManagerBase
            If di Is Nothing Then Return Nothing

            ' The clone is returned only on the registry route; a path that already names an
            ' existing file returns di itself.
            Dim doc As DocInfoManagerBase = di.CreateClone(False)
            Dim docPath As String = di.DocPath
            If docPath Is Nothing Then Return Nothing

            ' Errors File.Exists raises on protocol-style paths are swallowed, so the address is
            ' still parsed below.
            Try
                If System.IO.File.Exists(di.DocPath) Then Return di
            Catch ex As Exception
            End Try

            Dim sPath As String
            If docPath.ToLower.StartsWith("ntr:") Then
                sPath = docPath.Substring(4, docPath.Length - 4)
            ElseIf docPath.ToLower.StartsWith("normtrn:") Then
                sPath = docPath.Substring(8, docPath.Length - 8)
            Else
                sPath = docPath
            End If

            ' Only the part before the first ';' or '|' names the entry: "ntr:Demo;12" gives
            ' "Demo". An address with neither separator cannot be resolved and yields Nothing.
            Dim pos As Integer = sPath.IndexOfAny(New Char() {";"c, "|"c})
            If pos = -1 Then Return Nothing

            sPath = sPath.Substring(0, pos)
            ' The entry is a per-user registry subkey; a missing key means the location is
            ' unknown.
            Dim appKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Elvobex\Structures\" & sPath)
            If appKey Is Nothing Then Return Nothing
            doc.ProviderID = GlobalDeclarations.ProviderEnum.FileSystem
            ' This cast requires the clone to be a DocInfoManager. It is switched to the
            ' file-system provider before its path is replaced.
            CType(doc, DocInfoManager).ChangeBase(True, Nothing, True)

            doc.DocPath = CStr(appKey.GetValue("LastKnownLocation2"))
            appKey.Close()
            ' An empty or absent LastKnownLocation2 value makes the function end without a Return,
            ' so it yields Nothing.
            If Not doc.DocPath = "" Then
                Return doc
            End If

        End Function

        Public Overrides Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String
            Dim ndi As DocInfoManagerBase = GetFileSystemDI(di)
            If Not ndi Is Nothing Then Return MyBase.CopyToFileSystem(ndi, targetPath, pathIncludesFileName, move, alreadyExists)
        End Function

        Public Overrides Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean
            Dim ndi As DocInfoManagerBase = GetFileSystemDI(di)
            If Not ndi Is Nothing Then Return MyBase.LocateInBrowser(ndi)
        End Function

        Public Overrides Function GetDocName(ByVal di As DocInfoManagerBase) As String
            Dim ndi As DocInfoManagerBase = GetFileSystemDI(di)
            If Not ndi Is Nothing Then Return MyBase.GetDocName(ndi)
        End Function

        Public Overrides Function GetGlobalFromLocal(ByVal di As DocInfoManagerBase) As String
            Return di.DocPath
        End Function

        Public Overrides Function GetLocalFromGlobal(ByVal di As DocInfoManagerBase) As String
            Return di.GlobalDocPath
        End Function

    End Class
End Namespace
