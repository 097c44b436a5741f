' Defines the contracts for external programs that handle documents. Every application and browser
' answers whether it supports a process name and a document URL. Applications then open documents,
' while browsers locate, copy, delete and name them. DocSource says which of a document's two
' paths a browser uses for its icon and default action.
Imports System
Imports elvobex.lib

Namespace apps

    Public Enum DocSource As Integer
        DocPath
        OriginalPath
        ' Names the callers use for the members above.
        File = DocPath
        normal = DocPath
        inline = DocPath
        ''' <summary>
        ''' Aliases share their underlying values, so Web equals book and a Select Case cannot tell
        ''' them apart.
        ''' </summary>
        Web = OriginalPath
        book = OriginalPath
    End Enum

    Public Interface IProcess

        Function IsAppSupported(processName As String) As Boolean

        <NonGuiThread()> Function IsDocSupported(URL As String) As Boolean

    End Interface

    Public Interface IApplication
        Inherits IProcess

        Function GetTargetTypes() As Integer ()
        Function GetTargetTypeName(targetType As GlobalDeclarations.TargetTypeEnum) As String
		Function Open(di As DocInfoManagerBase) As Boolean

    End Interface

    Public Interface IBrowser
        Inherits IProcess

        Function LocateInBrowser(di As DocInfoManagerBase) As Boolean
        Function CopyToFileSystem(di As DocInfoManagerBase, targetPath As String, _
                pathIncludesFileName As Boolean, move As Boolean, ByRef alreadyExists As Boolean) As String
        Function DeleteDocument(di As DocInfoManagerBase) As Boolean
        ReadOnly Property IsRemote As Boolean
        ReadOnly Property IconSource(di As DocInfoManagerBase) As DocSource
        ''' <summary>
        ''' As the default member, this can be read as browser(di) without naming the property.
        ''' </summary>
        Default ReadOnly Property DefaultAction(di As DocInfoManagerBase) As DocSource
        Function GetDocName(di As DocInfoManagerBase) As String
    End Interface

End Namespace
