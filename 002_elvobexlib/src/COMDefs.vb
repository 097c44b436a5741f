' Declares the ole32, oleaut32 and shell entry points, constants, interfaces and structures that
' COMInterop uses for COM work. Running object table calls and file monikers let a file be
' registered or looked up as an active object. The shell folder interface turns paths into item ID
' lists and supplies drop targets and data objects for them. IDropTarget is then called directly
' to emulate a drop. The class keeps no state, so callers free the PIDLs and task-memory strings
' they allocate or receive.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class COMDefs

    '   [For ole interop, for MS.COM files etc]

    Public Declare Unicode Function GetClassFile Lib "ole32.dll" ( _
       <MarshalAs(UnmanagedType.LPWStr)> ByVal filePath As String, _
       <Out()> ByRef cldId As Guid) As Integer

    ''' <summary>
    ''' EmulateFileDrop calls this with INPROC_SERVER and IID_IUnknown, then uses the returned
    ''' object as an IDropTarget; it compares the result with HRESULT_OK rather than throwing.
    ''' </summary>
    Public Declare Unicode Function CoCreateInstance Lib "ole32.dll" ( _
            ByRef clsId As Guid, _
            ByVal null1 As IntPtr, _
            ByVal clsContext As ClsCtx, _
            ByRef iid As Guid, _
            <MarshalAs(UnmanagedType.IUnknown)> ByRef obj As Object) As Integer

    ''' <summary>
    ''' Returns the desktop folder as a plain Object, which COMInterop casts to IShellFolder;
    ''' absolute paths are parsed from this root because shell names resolve relative to the
    ''' desktop.
    ''' </summary>
    Public Declare Function SHGetDesktopFolder Lib "shell32.dll" ( _
        <MarshalAs(UnmanagedType.IUnknown), Out()> ByRef ppshf As Object) As Int32

    ''' <summary>
    ''' The reserved argument must be 0. RegisterActiveFile and GetRunningObject fetch the table,
    ''' build a file moniker for the path, and then register or look up the object under that
    ''' moniker.
    ''' </summary>
    Public Declare Function GetRunningObjectTable Lib "ole32.dll" ( _
        ByVal reserved As Integer, _
        <Out()> ByRef ROT As ComTypes.IRunningObjectTable) As Integer

    ''' <summary>
    ''' Both arguments are raw bytes, and the caller fills them with UnicodeEncoding.GetBytes so the
    ''' delimiter and item name reach ole32 as UTF-16 text.
    ''' </summary>
    Public Declare Function CreateItemMoniker Lib "ole32.dll" ( _
        ByVal Delim() As Byte, _
        ByVal Item() As Byte, _
        <Out()> ByRef Moniker As ComTypes.IMoniker) As Integer

    '	HRESULT CreateFileMoniker(
    '		LPCOLESTR lpszPathName,	// Points to the path string.
    '		IMoniker **lplpmk // Receives an IMoniker interface pointer.
    '		);

    Public Declare Function CreateFileMoniker Lib "ole32.dll" ( _
        <MarshalAs(UnmanagedType.LPWStr)> ByVal fileName As String, _
        <Out()> ByRef Moniker As ComTypes.IMoniker) As Integer

    '
    '    HRESULT RegisterActiveObject(
    '           IUnknown *punk,       //Points to the object registering itself.
    '           REFCLSID   rclsid,     //Class identifier (CLSID) of the object.
    '           DWORD dwFlags,         //Used to control externally visible 
    '           //  references to the object.
    '           LPDWORD pdwRegister);  //Receives an identifier for the object. 

    Public Declare Function RegisterActiveObject Lib "oleaut32.dll" ( _
        <MarshalAs(UnmanagedType.IUnknown)> ByVal IUnknown As Object, _
        ByRef CLSID As Guid, _
        ByVal Flags As Integer, _
        <Out()> ByRef register As Integer) As Integer

    ''' <summary>
    ''' Takes the cookie that RegisterActiveObject wrote to its register argument; reserved is
    ''' passed as 0.
    ''' </summary>
    Public Declare Function RevokeActiveObject Lib "oleaut32.dll" ( _
        ByVal register As Integer, _
        ByVal reserved As Integer) As Integer

    ''' <summary>
    ''' MK_ values are key-state bits for the grfKeyState arguments of IDropTarget, and EmulateDrop
    ''' passes MK_LBUTTON so the target sees a left-button drag.
    ''' </summary>
    Public Const MK_LBUTTON As Integer = 1
    Public Const MK_RBUTTON As Integer = 2
    ''' <summary>
    ''' Results of drops and CoCreateInstance are compared with this; any other value counts as
    ''' failure.
    ''' </summary>
    Public Const HRESULT_OK As Int32 = 0

    ''' <summary>
    ''' Flags combine with Or, for example SERVER = 1 Or 4 Or 16 = 21, and ALL = 21 Or 2 = 23.
    ''' </summary>
    Public Enum ClsCtx
        INPROC_SERVER = 1
        INPROC_HANDLER = 2
        LOCAL_SERVER = 4
        REMOTE_SERVER = 16
        NO_CODE_DOWNLOAD = &H400
        NO_FAILURE_LOG = &H4000

        SERVER = INPROC_SERVER Or LOCAL_SERVER Or REMOTE_SERVER
        ALL = SERVER Or INPROC_HANDLER
    End Enum

    ''' <summary>
    ''' CoCreateInstance in EmulateFileDrop asks for IID_IUnknown, BindToObject takes
    ''' IID_IShellFolder to open a subfolder, and GetUIObjectOf takes IID_IDataObject to build a
    ''' data object for parsed items.
    ''' </summary>
    Public Shared ReadOnly IID_IDataObject As New Guid("0000010e-0000-0000-C000-000000000046")
    Public Shared ReadOnly IID_IShellFolder As New Guid("000214E6-0000-0000-C000-000000000046")
    Public Shared ReadOnly IID_IUnknown As New Guid("00000000-0000-0000-C000-000000000046")
    ''' <summary>
    ''' Unlike the Guid fields above, these are kept as strings, so callers wrap them in New Guid.
    ''' DropTargetIID matches the Guid attribute of IDropTarget and is the riid that
    ''' GetFolderDropTarget passes to GetUIObjectOf.
    ''' </summary>
    Public Const DropTargetIID As String = "00000122-0000-0000-C000-000000000046"

    Public Const PersistFileIID As String = "0000010b-0000-0000-C000-000000000046"

    ''' <summary>
    ''' pvReserved must be IntPtr.Zero, and dwCoInit takes CoInitEnum flags.
    ''' </summary>
    Public Declare Function CoInitializeEx Lib "ole32.dll" ( _
        ByVal pvReserved As IntPtr, _
        ByVal dwCoInit As CoInitEnum) As Integer

    Public Declare Sub ReleaseStgMedium Lib "ole32" ( _
        <MarshalAs(UnmanagedType.Struct)> ByRef data As ComTypes.STGMEDIUM)

    ''' <summary>
    ''' Values combine, for example ApartmentThreaded Or DisableOle1Dde = 6. Multithreaded is 0, so
    ''' omitting ApartmentThreaded selects the multithreaded model.
    ''' </summary>
    Public Enum CoInitEnum
        Multithreaded = 0
        ApartmentThreaded = 2
        DisableOle1Dde = 4
        SpeedOverMemory = 8
    End Enum

    ''' <summary>
    ''' COMInterop.RegisterActiveObject passes STRONG, which keeps a reference on the object until
    ''' RevokeActiveObject is called with its cookie.
    ''' </summary>
    Public Const ACTIVEOBJECT_STRONG As Integer = 0
    Public Const ACTIVEOBJECT_WEAK As Integer = 1

    ''' <summary>
    ''' RegisterActiveFile passes this to IRunningObjectTable.Register so the table keeps the object
    ''' alive while it stays registered.
    ''' </summary>
    Public Const ROTFLAGS_REGISTRATIONKEEPSALIVE As Integer = 1

    Public Enum STGFMT
        STORAGE = 0
        NATIVE = 1
        FILE = 3
        ANY = 4
        DOCFILE = 5
    End Enum

    ' Creates and opens a compound file

    Public Declare Unicode Function StgCreateDocfile Lib "ole32.dll" ( _
            <MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsName As String, _
            ByVal grfMode As olelib.STGM, _
            ByVal reserved As Int32, _
            <MarshalAs(UnmanagedType.Interface)> ByRef ppObjectOpen As olelib.IStorage) _
        As olelib.HRESULTS

    ' Opens a new or existing compound file, storage object

    Public Declare Function StgOpenStorage Lib "ole32.dll" ( _
            <MarshalAs(UnmanagedType.LPWStr)> ByVal pwcsName As String, _
            ByVal Priority As IntPtr, _
            ByVal grfMode As olelib.STGM, _
            ByVal snbExclude As IntPtr, _
            ByVal reserved As Int32, _
            <MarshalAs(UnmanagedType.Interface)> ByRef stgOpen As olelib.IStorage) _
        As olelib.HRESULTS


    ''' <summary>
    ''' Callers get this by casting a DragDropHelper instance. They forward the calls their own drop
    ''' target receives: DragEnter, then DragOver as the pointer moves, and finally DragLeave or
    ''' Drop.
    ''' </summary>
    <ComImport(), _
       Guid("4657278B-411B-11d2-839A-00C04FD918D0"), _
       InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IDropTargetHelper
        Sub DragEnter( _
             ByVal hwnd As IntPtr, _
             <MarshalAs(UnmanagedType.Interface)> ByVal pDataObject As ComTypes.IDataObject, _
             ByRef point As POINT, _
             ByVal dwEffect As DragDropEffects)
        Sub DragLeave()
        Sub DragOver(ByRef point As POINT, ByVal dwEffect As DragDropEffects)
        Sub Drop( _
             <MarshalAs(UnmanagedType.Interface)> ByVal pDataObject As ComTypes.IDataObject, _
             ByRef point As POINT, _
             ByVal dwEffect As DragDropEffects)
        Sub Show(<MarshalAs(UnmanagedType.Bool)> ByVal fShow As Boolean)
    End Interface

    ''' <summary>
    ''' The shell's drag image helper (CLSID_DragDropHelper); it implements IDropTargetHelper.
    ''' Without COM it cannot be created, which its callers allow for.
    ''' </summary>
    <ComImport(), Guid("4657278A-411B-11d2-839A-00C04FD918D0")> _
    Public Class DragDropHelper
    End Class

    ''' <summary>
    ''' InitializeFromBitmap takes a SHDRAGIMAGE filled by the caller, while InitializeFromWindow
    ''' has the window at hwnd render the image. Either one ties the image to the data object before
    ''' the drag starts.
    ''' </summary>
    <ComImport(), _
       Guid("DE5BF786-477A-11d2-839D-00C04FD918D0"), _
       InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IDragSourceHelper
        Sub InitializeFromBitmap( _
           ByRef pshdi As SHDRAGIMAGE, _
           <MarshalAs(UnmanagedType.Interface)> ByVal pDataObject As ComTypes.IDataObject)
        Sub InitializeFromWindow( _
           ByVal hwnd As IntPtr, _
           ByRef point As POINT, _
           <MarshalAs(UnmanagedType.Interface)> ByVal pDataObject As ComTypes.IDataObject)
    End Interface


    ''' <summary>
    ''' With PreserveSig, each method returns its HRESULT instead of throwing a COMException.
    ''' pt1 and pt2 carry the x and y of the drop point, and emulated drops pass 0, 0.
    ''' </summary>
    <ComImport(), ComVisible(True), _
    Guid("00000122-0000-0000-C000-000000000046"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IDropTarget
        ''' <summary>
        ''' Methods must stay in the native vtable order, because ComImport interfaces are called by
        ''' slot; reordering or inserting members would invoke the wrong native method.
        ''' </summary>
        <PreserveSig()> _
        Function DragEnter( _
            ByVal pDataObj As ComTypes.IDataObject, _
            ByVal grfKeyState As Integer, _
            ByVal pt1 As Integer, _
            ByVal pt2 As Integer, _
            ByRef pdwEffect As DragDropEffects) As Integer
        <PreserveSig()> _
        Function DragOver( _
            ByVal grfKeyState As Integer, _
            ByVal pt1 As Integer, _
            ByVal pt2 As Integer, _
            ByRef pdwEffect As DragDropEffects) As Integer
        <PreserveSig()> _
        Function DragLeave() As Integer
        <PreserveSig()> _
        Function Drop( _
            ByVal pDataObj As ComTypes.IDataObject, _
            ByVal grfKeyState As Integer, _
            ByVal pt1 As Integer, _
            ByVal pt2 As Integer, _
            ByRef pdwEffect As DragDropEffects) As Integer
    End Interface

    ' Declared the Shell Folder Interface
    <ComImport(), _
    Guid("000214E6-0000-0000-C000-000000000046"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IShellFolder

        ''' <summary>
        ''' COMInterop allocates stringPtr with StringToCoTaskMemUni and frees it right after the
        ''' call, and it frees the returned ppidl with FreeCoTaskMem once it has been used; pchEaten
        ''' and pdwAttributes are passed as 0.
        ''' </summary>
        <PreserveSig()> _
        Function ParseDisplayName( _
            ByVal hwnd As IntPtr, _
            ByVal pbc As IntPtr, _
            ByVal stringPtr As IntPtr, _
            ByRef pchEaten As Integer, _
            ByRef ppidl As IntPtr, _
            ByRef pdwAttributes As Integer _
            ) As Integer

        <PreserveSig()> _
        Function EnumObjects( _
            ByVal hwnd As IntPtr, _
            ByVal grfFlags As Integer, _
            ByRef ppenumIDList As IntPtr _
            ) As Integer

        ''' <summary>
        ''' The subfolder comes back as an Object for the riid given; with IID_IShellFolder the
        ''' caller casts it so names can be parsed relative to that folder.
        ''' </summary>
        <PreserveSig()> _
        Function BindToObject( _
            ByVal pidl As IntPtr, _
            ByVal pbc As IntPtr, _
            ByRef riid As Guid, _
            <MarshalAs(UnmanagedType.IUnknown), Out()> _
            ByRef ppv As Object _
            ) As Integer

        <PreserveSig()> _
        Function BindToStorage( _
            ByVal pidl As IntPtr, _
            ByVal pbc As IntPtr, _
            ByRef riid As Guid, _
            ByRef ppv As IntPtr _
            ) As Integer

        <PreserveSig()> _
        Function CompareIDs( _
            ByVal lParam As Integer, _
            ByVal pidl1 As IntPtr, _
            ByVal pidl2 As IntPtr _
            ) As Integer


        <PreserveSig()> _
        Function CreateViewObject( _
            ByVal hwndOwner As IntPtr, _
            ByRef riid As Guid, _
            ByRef ppv As IntPtr _
            ) As Integer


        <PreserveSig()> _
        Function GetAttributesOf( _
            ByVal cidl As Integer, _
            ByRef apidl As IntPtr, _
            ByRef rgfInOut As Integer _
            ) As Integer

        ''' <summary>
        ''' apidl holds cidl item ID lists, each relative to this folder, so each one must come from
        ''' ParseDisplayName on this same folder object; riid selects the returned interface, such
        ''' as DropTargetIID or IID_IDataObject.
        ''' </summary>
        <PreserveSig()> _
        Function GetUIObjectOf( _
            ByVal hwndOwner As IntPtr, _
            ByVal cidl As UInteger, _
            <MarshalAs(UnmanagedType.LPArray)> ByVal apidl() As IntPtr, _
            ByRef riid As Guid, _
            ByRef rgfReserved As UInteger, _
            <MarshalAs(UnmanagedType.[IUnknown]), Out()> _
            ByRef ppv As Object _
            ) As Integer

        ''' <summary>pName points to a STRRET (264 bytes) that the caller allocates.</summary>
        <PreserveSig()> _
        Function GetDisplayNameOf( _
            ByVal pidl As IntPtr, _
            ByVal uFlags As Integer, _
            ByVal pName As IntPtr _
            ) As Integer

        <PreserveSig()> _
        Function SetNameOf( _
            ByVal hwnd As IntPtr, _
            ByVal pidl As IntPtr, _
            <MarshalAs(UnmanagedType.LPWStr)> _
            ByVal pszName As String, _
            ByVal uFlags As UInteger, _
            ByRef ppidlOut As IntPtr _
            ) As Integer

    End Interface

    ''' <summary>
    ''' A sequential layout of two 32-bit integers matches the native POINT, so it can be passed by
    ''' reference to the helper interfaces.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure POINT
        Public x As Int32
        Public y As Int32
    End Structure

    ''' <summary>
    ''' sizeDragImage reuses POINT because the native size is also two consecutive 32-bit integers.
    ''' hbmpDragImage is a bitmap handle, and crColorKey is the color drawn as transparent.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SHDRAGIMAGE
        Public sizeDragImage As POINT
        Public ptOffset As POINT
        Public hbmpDragImage As IntPtr
        Public crColorKey As UInt32
    End Structure
End Class
