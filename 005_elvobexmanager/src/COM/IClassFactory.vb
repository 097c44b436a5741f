Imports System.Runtime.InteropServices

Namespace COM
    'Declaration of IClassFactory interface:
    <ComImport()> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <Guid("00000001-0000-0000-C000-000000000046")> _
    Friend Interface IClassFactory
        '
        ' CreateInstance
        '
        ' Purpose: Creates an object that can be controlled through the
        '          IUnknown interface pointer it returns.
        '
        ' Parameters:
        '    * The standard is to set pUnkOuter to NULL
        '    * Return whatever IID the requester requests (typically IUnknown)
        '    * Return a pointer to the requested interface (typically to
        '      the IUnknown interface and aggregate it).
        '
        <PreserveSig()> _
        Function CreateInstance(ByVal pUnkOuter As IntPtr, ByRef riid As Guid, _
           ByRef ppvObject As IntPtr) As Int32
        '
        ' LockServer
        '
        ' Purpose:Locks/Unlocks the object in memory
        '
        ' Parameters:
        '    * fLock determines whether to Increment or Decrement the
        '      reference count.
        <PreserveSig()> _
        Function LockServer(ByVal fLock As Boolean) As Int32
    End Interface

End Namespace
