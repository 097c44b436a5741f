' Handles web pages for Internet Explorer, where the only target kind is an anchor appended to the
' URL. The event handler stores the MainManager, and Open passes its form to the generic opener,
' so that event must arrive before any page is opened. Open turns the document path into a URI
' string, may append the anchor, and hands the result off. LocateInBrowser simply reuses Open. The
' IBrowser properties choose the icon and the default action from the document type, and the copy
' and delete members leave their default results.
Option Compare Text
Imports elvobex.lib
Imports elvobex.lib.FileUtil

Namespace apps
Friend Class AppIE
    Implements IBrowser, IApplication, IEventHandler
    Protected mm As MainManager

#Region "IEventHandler"
    Public Sub HandleEvent(ByVal ev As elvobex.manager.controls.NfEvent) Implements IEventHandler.HandleEvent
        mm = ev.MainManager
    End Sub
#End Region

#Region "IApplication"
    Public Function CreateTarget(ByVal targetType As Integer) As String

    End Function

    Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
        Select Case targetType
            Case GlobalDeclarations.TargetTypeEnum.anker
                Return GlobalDeclarations.TargetTypeNameAnker
        End Select
        Return GlobalDeclarations.TargetTypeNameUnknown
    End Function

    Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
        Return New Integer() {GlobalDeclarations.TargetTypeEnum.anker}
    End Function

    Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
        Dim tmp As String = processName.ToLower
        ' Only the bare process name matches, compared after lowering its case.
        Return tmp.Equals("iexplore.exe")
    End Function

    <NonGuiThread()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
        Return FilterSupport.HasSuffix(URL, New String() {"htm", "html", "asp", "jsp"})
    End Function

    Public Function IsTargetTypeCreatable(ByVal targetType As Integer) As Boolean
        ' The anker case returns False explicitly. Every other value falls through to the Boolean
        ' default, which is also False.
        Dim tt As GlobalDeclarations.TargetTypeEnum = CType(targetType, GlobalDeclarations.TargetTypeEnum)
        Select Case tt
            Case GlobalDeclarations.TargetTypeEnum.anker
                Return False
        End Select
    End Function

    Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
        Dim url As String = di.DocPath
        If (url Is Nothing) Then
            Return False
        End If
        url = New System.Uri(url).ToString()
        ' A .mht file from the main provider takes this empty branch, so it never gets an anchor
        ' appended.
        If (di.ProviderID = GlobalDeclarations.ProviderEnum.main AndAlso url.EndsWith(".mht", StringComparison.OrdinalIgnoreCase)) Then

        ElseIf (di.TargetType = GlobalDeclarations.TargetTypeEnum.anker AndAlso Not Util.IsBlank(di.Target)) Then 'Anker anhängen
            ' Target "kap2" turns ".../a.htm" into ".../a.htm#kap2".
            url &= "#" & di.Target
        End If
        Return FilterSupport.AutomaticOpen(mm.Form, url)
    End Function
#End Region

#Region "IBrowser"
    Public Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser
        ' Locating a page means opening it again with its anchor.
        Return Open(di)
    End Function

    Public Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements IBrowser.GetDocName

    End Function

    ''' <summary>
    ''' A web page is neither copied nor deleted, as for the other web addresses (BrowserURL).
    ''' </summary>
    Public Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem
    End Function

    Public Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
    End Function

    Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
        Get
            ' Only file_url documents default to the book source; every other type gets normal.
            If di.DocType = GlobalDeclarations.DocTypeEnum.file_url Then
                Return DocSource.book
            Else
                Return DocSource.normal
            End If
        End Get
    End Property

    Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
        Get
            ' AndAlso checks DocPath for Nothing before EndsWith is called. The suffix test
            ' ignores case, so "x.MHT" also counts as book.
            If (di.DocType = GlobalDeclarations.DocTypeEnum.file_url OrElse _
                (di.DocType = GlobalDeclarations.DocTypeEnum.file_fs AndAlso _
                Not di.DocPath Is Nothing AndAlso di.DocPath.EndsWith(".mht", StringComparison.OrdinalIgnoreCase))) Then
                Return DocSource.book
            Else
                Return DocSource.normal
            End If
        End Get
    End Property

    Public ReadOnly Property IsRemote() As Boolean Implements IBrowser.IsRemote
        Get
            ' Web pages are reported as remote regardless of the document passed in.
            Return True
        End Get
    End Property

#End Region

End Class
End Namespace
