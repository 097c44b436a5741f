' Declares a COM-visible dual interface, so clients can call it both early-bound through the
' vtable and late-bound through IDispatch. It pairs TransactionStart with TransactionCommit, adds
' references through AddReference, and reads the current node or moves to one. Read-only
' properties expose three folder paths, a window handle, a title and the owning INormApp.
Imports System.Runtime.InteropServices

Namespace COM
    '
    ' IStructure
    '
    <ComVisible(True), Guid("5837550A-B65D-4956-A925-D8B94A3D5AB2"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IStructure
        Sub TransactionStart()
        ''' <summary>
        ''' Every parameter is optional with a default, so late-bound callers may pass any subset by
        ''' name; RefDate is an Object, so it can be left as Nothing.
        ''' </summary>
        Sub AddReference(Optional ByVal Provider As NormApp.ProviderEnum = NormApp.ProviderEnum.Unknown, _
                         Optional ByVal DocType As NormApp.DocTypeEnum = NormApp.DocTypeEnum.DocUnknown, _
                         Optional ByVal DocPath As String = "", _
                         Optional ByVal RefType As NormApp.TargetTypeEnum = NormApp.TargetTypeEnum.TargetTypeNone, _
                         Optional ByVal RefName As String = "", _
                         Optional ByVal RefDate As Object = Nothing, _
                         Optional ByVal Title As String = "", _
                         Optional ByVal RefComment As String = "", _
                         Optional ByVal RefCommentFormat As NormApp.TextFormatEnum = NormApp.TextFormatEnum.PlainText, _
                         Optional ByVal AddToHistory As Boolean = True, _
                         Optional ByVal RemoveAfterTransport As Boolean = False, _
                         Optional ByVal ShowAttachBox As Boolean = False, _
                         Optional ByVal ShowInTree As Boolean = False, _
                         Optional ByVal SourceProvider As NormApp.ProviderEnum = NormApp.ProviderEnum.Unknown, _
                         Optional ByVal SourcePath As String = "")
        ''' <summary>
        ''' Results come back only through the ByRef arguments, and the itemGUID and nodeID pair
        ''' matches the identifiers GotoNode accepts.
        ''' </summary>
        Sub GetCurrentNode(ByRef itemGUID As String, ByRef nodeID As Integer, ByRef title As String)
        Sub GotoNode(ByRef itemGUID As String, ByRef nodeID As Integer)
        Sub TransactionCommit()
        ReadOnly Property Application() As INormApp
        ReadOnly Property ProjectFolder() As String
        ReadOnly Property AutoFolder() As String
        ReadOnly Property InboxFolder() As String
        ReadOnly Property WindowHandle() As Integer
        ReadOnly Property Title() As String
    End Interface
End Namespace
