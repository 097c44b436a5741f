Imports System.Runtime.InteropServices

Namespace COM
    ''' <summary>
    ''' The COM library calls that register and revoke the program's class factory. Under Mono
    ''' they reach the Win32 stand-in, which answers S_OK and registers nothing.
    ''' </summary>
    Friend Class ComAPI
        Public Declare Function CoRegisterClassObject Lib "ole32.dll" ( _
            ByRef rclsid As Guid, _
            <MarshalAs(UnmanagedType.IUnknown)> ByVal pUnk As Object, _
            ByVal dwClsContext As CLSCTX, _
            ByVal flags As REGCLS, _
            <Out()> ByRef lpdwRegister As Int32) As Int32

        Public Declare Function CoRevokeClassObject Lib "ole32.dll" ( _
            ByVal dwRegister As Int32) As Int32
    End Class

    ''' <summary>
    ''' How a registered class object may be used (REGCLS flags).
    ''' </summary>
    Friend Enum REGCLS
        REGCLS_SINGLEUSE = 0
        REGCLS_MULTIPLEUSE = 1
        REGCLS_MULTI_SEPARATE = 2
        REGCLS_SUSPENDED = 4
        REGCLS_SURROGATE = 8
    End Enum

    ''' <summary>
    ''' The context a class object runs in (CLSCTX flags).
    ''' </summary>
    Friend Enum CLSCTX
        CLSCTX_INPROC_SERVER = 1
        CLSCTX_INPROC_HANDLER = 2
        CLSCTX_LOCAL_SERVER = 4
        CLSCTX_REMOTE_SERVER = 16
    End Enum

    ''' <summary>
    ''' NormApp raises CurrentStructureChanged through this delegate on a pool thread.
    ''' </summary>
    Friend Delegate Sub StructureChangedDelegate(ByVal struct As [Structure])
End Namespace
