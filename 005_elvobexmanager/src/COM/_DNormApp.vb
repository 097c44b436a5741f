Imports System.Runtime.InteropServices

Namespace COM
    '
    ' _DNormApp 
    '
    <ComVisible(True), Guid("33F8360C-49B9-4329-A537-24790E217437"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface _DNormApp
        '
        ' CurrentStructureChanged
        '
        <DispIdAttribute(1)> _
        Sub CurrentStructureChanged(ByVal newStructure As IStructure)
    End Interface
End Namespace
