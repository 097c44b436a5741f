' Provides fallback implementations of the browser and application interfaces, plus shared helpers
' for matching document names and opening documents through the Windows shell. BrowserUnknown
' refuses every browser action and tells the user only when asked to locate a document.
' NullInterface implements both interfaces with no behaviour; its members without a body return
' the type's default (Nothing, False or zero). FilterSupport matches file suffixes and URL
' protocols, and AutomaticOpen checks that a local path exists before passing it to ShellExecute.
Imports elvobex.manager.db
Imports elvobex.manager.lib
Imports elvobex.manager.prefs
Imports elvobex.lib
Imports System.IO
Imports elvobex.lib.ex
Imports System.ComponentModel
Imports elvobex.manager.languages
Imports elvobex.manager.apps

Namespace apps
	''' <summary>
	''' Browser used when a document's provider is not known. Names fall back to the global path,
	''' and both default actions point at the document path.
	''' </summary>
	Public Class BrowserUnknown
		Implements IBrowser
#Region " IBrowser methods "
		Public Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
			Return False
		End Function
		Public Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser
			AppServices.MsgBox2(Nothing, Languages.Languages.GetString("DlgProviderUnknown", di.GlobalDocPath), _
			MsgBoxStyle.Critical, Languages.Languages.GetString("DlgProviderUnknownTitle"))
			Return False
		End Function
		Public Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements IBrowser.GetDocName
			Return di.GlobalDocPath
		End Function
		Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
			Get
				Return DocSource.DocPath
			End Get
		End Property
		Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
			Get
				Return DocSource.DocPath
			End Get
		End Property
		Public ReadOnly Property IsRemote() As Boolean Implements IBrowser.IsRemote
			Get
				Return False ' no browser: Always local
			End Get
		End Property
		Public Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem
		End Function
		Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IBrowser.IsAppSupported
			Return False
		End Function
		<NonGuiThreadAttribute()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IBrowser.IsDocSupported
			Return False
		End Function
#End Region
	End Class
	''' <summary>
	''' Needs no setup, so a new one can be created wherever an application or browser is still
	''' unset.
	''' </summary>
	Public Class NullInterface
		Implements IApplication, IBrowser
		Public Sub New()
		End Sub
#Region " IApplication "
		Public Function GetTargetTypeName(ByVal targetType As GlobalDeclarations.TargetTypeEnum) As String Implements IApplication.GetTargetTypeName
		End Function
		Public Function IsAppSupported(ByVal processName As String) As Boolean Implements IApplication.IsAppSupported
		End Function
		<NonGuiThreadAttribute()> Public Function IsDocSupported(ByVal URL As String) As Boolean Implements IApplication.IsDocSupported
			' Trim turns Nothing into an empty string, so Nothing, "" and "   " are supported and
			' "a.doc" is not.
			If Trim(URL) = "" Then
				Return True
			Else
				Return False
			End If
		End Function
		Public Function Open(ByVal di As DocInfoManagerBase) As Boolean Implements IApplication.Open
			Return True
		End Function
		''' <summary>
		''' An empty array, so callers that loop over the target types do nothing.
		''' </summary>
		Public Function GetTargetTypes() As Integer() Implements IApplication.GetTargetTypes
			Return New Integer() {}
		End Function
		Public Function IsTargetTypeCreatable(ByVal targetType As Integer) As Boolean
		End Function
		Public Function GetNativeObject(ByVal processObj As Object) As Object
		End Function
		Public Function IsBrowser() As Boolean
			Return False
		End Function
#End Region
#Region " IBrowser "
		Public Function GetDocName(ByVal di As DocInfoManagerBase) As String Implements IBrowser.GetDocName
		End Function
		Public ReadOnly Property DefaultAction(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.DefaultAction
			Get
			End Get
		End Property
		Public ReadOnly Property IconSource(ByVal di As DocInfoManagerBase) As DocSource Implements IBrowser.IconSource
			Get
			End Get
		End Property
		Public ReadOnly Property IsRemote() As Boolean Implements IBrowser.IsRemote
			Get
			End Get
		End Property
		Public Function DeleteDocument(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.DeleteDocument
		End Function
		Public Function LocateInBrowser(ByVal di As DocInfoManagerBase) As Boolean Implements IBrowser.LocateInBrowser
		End Function
		Public Function CopyToFileSystem(ByVal di As DocInfoManagerBase, ByVal targetPath As String, ByVal pathIncludesFileName As Boolean, ByVal move As Boolean, ByRef alreadyExists As Boolean) As String Implements IBrowser.CopyToFileSystem
		End Function
#End Region
	End Class
	Public Class FilterSupport
		' ############################################################
		' # precedence problem: looks only for one of the suffixes...
		Public Shared Function HasSuffix(ByVal URL As String, ByVal suffixes() As String) As Boolean
			' The suffix is the text after the last dot, lower-cased, and the given suffixes must
			' be written without a dot. For example, "report.v1.DOC" gives "doc". A URL with no
			' dot returns False.
			Dim parts() As String = Split(URL, ".")
			If parts.Length < 2 Then Exit Function
			Dim suffix As String = parts(parts.GetUpperBound(0)).ToLower
			Dim s As String
			For Each s In suffixes
				If s.ToLower.Equals(suffix) Then Return True
			Next
		End Function
		Public Shared Function HasProtocol(ByVal URL As String, ByVal protocols() As String) As Boolean
			' The protocol is the text before the first colon; for example, "mailto:x" gives
			' "mailto". Without a colon, the whole URL is compared.
			Dim parts() As String = Split(URL, ":")
			If parts.Length = 0 Then Exit Function
			Dim protocol As String = parts(parts.GetLowerBound(0)).ToLower
			Dim p As String
			For Each p In protocols
				If p.ToLower.Equals(protocol) Then Return True
			Next
		End Function
		Public Class PathLenException
			Inherits UserInteractiveException
			Public Sub New()
				MyBase.New()
			End Sub
		End Class
		Public Shared Function GetSuffix(ByVal fullPath As String) As String
			Try
				' The extension keeps its leading dot, as in ".pdf". If FileInfo throws, the
				' function returns Nothing.
				Dim fi As New FileInfo(fullPath)
				Return fi.Extension.ToLower
			Catch ex As Exception
				Exit Function	' "mailto:" might generate a System.ArgumentException
			End Try
		End Function
		Public Shared Function AutomaticOpen(ByVal window As System.Windows.Forms.IWin32Window, ByVal DocPath As String) As Boolean
			If DocPath Is Nothing Then Return False
			Dim isUrl As Boolean
			Dim Index As Integer = DocPath.IndexOf(":"c)	' ignore Windows 95 MAC shortcut info "E<00000000:1234...>"
			If Index > 1 Then isUrl = True
			' A missing local file or folder only shows a message, and the function then falls
			' through to return False.
			If Not isUrl AndAlso Not IO.File.Exists(DocPath) AndAlso Not IO.Directory.Exists(DocPath) Then
				AppServices.MsgBox2(CType(window, System.Windows.Forms.Form), Languages.Languages.GetString(410, DocPath), _
					MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Languages.Languages.GetString(808))
			Else
				WinAPI.AllowSetForegroundWindow(-1)	' this thread will allow any process to obtain the foreground window
				Dim ExecRetVal As Integer
				Dim directory As String = Nothing
				' The working directory is the document's folder for local paths; URLs get none.
				If Not isUrl Then directory = IO.Path.GetDirectoryName(DocPath)
				ExecRetVal = WinAPI.ShellExecute(0, Nothing, DocPath, Nothing, directory, 10)
				' ShellExecute returns 32 or less when it fails.
				If ExecRetVal <= 32 Then
					AppServices.MsgBox2(CType(window, System.Windows.Forms.Form), Languages.Languages.GetString(411, DocPath), _
						MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Languages.Languages.GetString(808))
					Return False
				End If
				Return True
			End If
		End Function
	End Class
End Namespace
