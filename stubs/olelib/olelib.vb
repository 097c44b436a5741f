' Stand-in for olelib (the OLE structured-storage type library): the interfaces, structures and
' enums that elvobexlib declares its compound-file calls with. There is no OLE storage on this
' machine, so nothing here opens a file; the members only give the declarations their shape.

Namespace olelib

    Public Enum HRESULTS As Integer
        S_OK = 0
        S_FALSE = 1
    End Enum

    <Flags()> Public Enum STGM As Integer
        READ = 0
        WRITE = 1
        READWRITE = 2
        SHARE_EXCLUSIVE = &H10
        CREATE = &H1000
        DIRECT = 0
    End Enum

    Public Enum STGTY As Integer
        STGTY_STORAGE = 1
        STGTY_STREAM = 2
        STGTY_LOCKBYTES = 3
        STGTY_PROPERTY = 4
    End Enum

    ''' <summary>
    ''' In this stub STATSTG holds only the name pointer and the type, unlike the OLE STATSTG, which
    ''' goes on with size, times, mode, lock support, class id and state bits.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure STATSTG
        Public pwcsName As IntPtr
        Public type As STGTY
    End Structure

    <ComImport(), Guid("0000000D-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IEnumSTATSTG
        <PreserveSig()> Function [Next](ByVal celt As Integer, ByRef rgelt As STATSTG, ByVal pceltFetched As IntPtr) As HRESULTS
    End Interface

    <ComImport(), Guid("0000000C-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IStream
        Function Read(ByVal pv As IntPtr, ByVal cb As Integer) As IntPtr
    End Interface

    <ComImport(), Guid("0000000B-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Public Interface IStorage
        Function OpenStream(<MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsName As String, ByVal reserved1 As Integer, ByVal grfMode As STGM, ByVal reserved2 As Integer) As IStream
        Function CreateStorage(<MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsName As String, ByVal grfMode As STGM, ByVal reserved1 As Integer, ByVal reserved2 As Integer) As IStorage
        Function OpenStorage(<MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsName As String, ByVal pstgPriority As Integer, ByVal grfMode As STGM, ByVal snbExclude As Integer, ByVal reserved As Integer) As IStorage
        Sub CopyTo(ByVal ciidExclude As Integer, ByVal rgiidExclude As IntPtr, ByVal snbExclude As Object, ByVal pstgDest As IStorage)
        Function EnumElements(ByVal reserved1 As Integer, ByVal reserved2 As Integer, ByVal reserved3 As Integer) As IEnumSTATSTG
        Sub RenameElement(<MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsOldName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsNewName As String)
    End Interface

End Namespace
