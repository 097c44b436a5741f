Imports System.Runtime.InteropServices

Namespace COM
    '
    ' INormApp: the automation interface of NormApp (NormMgr4.NormApp)
    '
    <ComVisible(True), Guid(NormApp.INormAppGuid), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface INormApp
        ''' <summary>
        ''' Declared dual, so COM clients may call these members either late-bound or through the
        ''' vtable, whose slots follow this order; reordering or inserting members breaks compiled
        ''' clients.
        ''' </summary>
        Function GetCurrentStructure() As IStructure
        Sub Activate()
        Sub Word2Structure(ByVal docPath As String, ByVal selStart As Integer, ByVal selEnd As Integer)
    End Interface
End Namespace
