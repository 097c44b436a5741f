' Declares Win32 entry points from user32, kernel32, shell32, comctl32 and ole32, along with the
' enums, structures and constants their parameters use, and adds a few managed helpers built on
' them. The helpers gate AllowSetForegroundWindow by OS version, add paths to the shell's recent
' documents, run a DLL's own registration export through LoadLibrary and GetProcAddress, post or
' send key and focus messages to WinForms controls, and put the shield image on a button. Some
' structures need preparing before use: fixed arrays need their Initialize call, and size fields
' such as cbSize or length must hold the marshaled size before the API reads them. Field order and
' widths in each interop structure follow the native layout, so reordering or retyping a field
' changes what the API sees.
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Text
Imports System.Windows.Forms


''' <summary>
''' As a Module, every member is shared and callable without qualification. A new Declare whose name
''' matches an existing one becomes an overload and must differ in parameter types, as the two
''' CloseHandle and the two GetWindowText declarations do.
''' </summary>
Public Module WinAPI

#Region "Declarations"


    '---------------------------------------------------------------------------------------------
    '   TYPEN/STRUKTUREN
    '---------------------------------------------------------------------------------------------

    Public Enum MsgFilter As Integer
        ''' <summary>
        ''' Passed as dwFlag to ChangeWindowMessageFilter: Add lets the given message through the
        ''' process's message filter, and Remove blocks it again.
        ''' </summary>
        Add = 1
        Remove = 2
    End Enum

    ''' <summary>
    ''' Holds the image handle and extents as 32-bit Integers. For these five Integer fields the
    ''' marshaled size in cbSizeofStruct comes to 5 × 4 = 20 bytes.
    ''' </summary>
    Public Structure PictDesc
        Dim cbSizeofStruct As Integer
        Dim picType As Integer
        Dim hImage As Integer
        Dim xExt As Integer
        Dim yExt As Integer
    End Structure

    Public Enum OLEDropEffectEnum
        DROPEFFECT_NONE = 0
        DROPEFFECT_COPY = 1
        DROPEFFECT_MOVE = 2
        DROPEFFECT_LINK = 4
        ''' <summary>
        ''' &amp;H80000000 is the sign bit of a 32-bit Integer, so this member is negative
        ''' (-2147483648). Test it with And rather than with greater-than comparisons.
        ''' </summary>
        DROPEFFECT_SCROLL = &H80000000
    End Enum

    ''' <summary>
    ''' Bit flags that combine with Or. The mouse-button, Shift and Control values equal the MK_
    ''' constants further down (1, 2, &amp;H10, 4, 8), so a mouse-message wParam can be tested
    ''' against either. The type is Short, and every member fits below 32768.
    ''' </summary>
    Public Enum ModifierKeys As Short
        LBUTTON = 1
        RBUTTON = 2
        MBUTTON = &H10
        SHIFT = 4
        CONTROL = 8
        ALT = &H1000
    End Enum

    ''' <summary>
    ''' Declared as a class with sequential layout rather than a structure, so it is passed to
    ''' native code by reference. GetCursorPos therefore takes it ByVal and needs the In and Out
    ''' attributes for the filled coordinates to be copied back.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Public Class POINTAPI
        Public x As Integer
        Public Y As Integer
    End Class

    ''' <summary>
    ''' Uses the same class-based layout as POINTAPI; cx and cy are width and height, in that order.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Public Class SIZEAPI
        Public cx As Integer
        Public cy As Integer
    End Class

    ''' <summary>
    ''' Rich edit character format used with EM_GETCHARFORMAT and EM_SETCHARFORMAT. cbSize should
    ''' hold the marshaled size. dwMask selects which of the following fields are read or written,
    ''' e.g. CFM_COLOR for crTextColor.
    ''' </summary>
    Public Structure CHARFORMAT
        Dim cbSize As Integer
        Dim dwMask As Integer
        Dim dwEffects As Integer
        Dim yHeight As Integer
        Dim yOffset As Integer
        Dim crTextColor As Integer
        Dim bCharSet As Byte
        Dim bPitchAndFamily As Byte
        ''' <summary>
        ''' VBFixedArray(32) sets the upper bound, so the face name buffer holds 33 bytes (indices 0
        ''' to 32), not 32.
        ''' </summary>
        <VBFixedArray(32)> Dim szFaceName() As Byte

        ''' <summary>
        ''' In a freshly declared structure the array field is Nothing, so call this before filling
        ''' or marshaling szFaceName. ReDim to upper bound 32 gives the same 33 bytes as the
        ''' VBFixedArray size.
        ''' </summary>
        Public Sub Initialize()
            ReDim szFaceName(32)
        End Sub
    End Structure

    ''' <summary>
    ''' uFlags bits for SHGetFileInfo, combined with Or. For example, ICON Or SMALLICON gives
    ''' &amp;H101 and requests the small icon.
    ''' </summary>
    Public Enum ShellFileInfo As Integer
        ' GetFileInfo uFlags
        ICON = &H100
        DISPLAYNAME = &H200
        TYPENAME = &H400
        ATTRIBUTES = &H800
        ICONLOCATION = &H1000
        EXETYPE = &H2000
        SYSICONINDEX = &H4000
        LINKOVERLAY = &H8000
        SELECTED = &H10000
        ATTR_SPECIFIED = &H20000
        ''' <summary>
        ''' LARGEICON is zero, so it is the default whenever SMALLICON is absent, and it cannot be
        ''' detected with And.
        ''' </summary>
        LARGEICON = 0
        SMALLICON = &H1
        OPENICON = &H2
        SHELLICONSIZE = &H4
        PIDL = &H8
        USEFILEATTRIBUTES = &H10
    End Enum

    ''' <summary>
    ''' Prefixed aliases for the same values as ShellFileInfo, so either spelling produces identical
    ''' flags.
    ''' </summary>
    Public Enum FileInfoFlags As Integer
        SHGFI_ICON = ShellFileInfo.ICON
        SHGFI_DISPLAYNAME = ShellFileInfo.DISPLAYNAME
        SHGFI_SMALLICON = ShellFileInfo.SMALLICON
        SHGFI_SHELLICONSIZE = ShellFileInfo.SHELLICONSIZE
    End Enum

    ''' <summary>
    ''' Load flags for LoadImage, LoadImageStr and LoadImageInt. LR_DEFAULTCOLOR and LR_LOADFROMFILE
    ''' at the end are aliases of DefaultColor and LoadFromFile.
    ''' </summary>
    Public Enum LoadResourceEnum As Integer
        DefaultColor = 0
        Monochrome = 1
        Color = 2
        CopyReturnOrg = 4
        CopyDeleteOrg = 8
        LoadFromFile = &H10
        LoadTransparent = &H20
        DefaultSize = &H40
        VgaColor = &H80
        LoadMap3DColors = &H1000
        CreateDibSection = &H2000
        CopyFromResource = &H4000
        ''' <summary>
        ''' The brackets are required because Shared is a Visual Basic keyword.
        ''' </summary>
        [Shared] = &H8000
        LR_DEFAULTCOLOR = DefaultColor
        LR_LOADFROMFILE = LoadFromFile
    End Enum

    ''' <summary>
    ''' uType for the LoadImage declarations. IMAGE_ICON aliases Icon, so both names give 1.
    ''' </summary>
    Public Enum ImgTypeEnum As Integer
        Bitmap = 0
        Icon = 1
        Cursor = 2
        EnhMetafile = 3
        IMAGE_ICON = Icon
    End Enum

    ''' <summary>
    ''' Integer resource identifiers in a contiguous range starting at 32512. They fit the Integer
    ''' resID parameters of LoadIconInt and LoadImageInt directly, with no string name needed.
    ''' </summary>
    Public Enum WinResId As Integer
        Application = 32512
        Critical = 32513
        Question = 32514
        Warning = 32515
        Information = 32516
        WinLogo = 32517
    End Enum

    'window styles relevant for a control
    Public Enum WsExEnum As Integer
        ''' <summary>
        ''' Extended window style bits, read or written through GetWindowLong/SetWindowLong with
        ''' GwlEnum.EXSTYLE, or set in CreateParams.ExStyle. Combine them with Or.
        ''' </summary>
        DLGMODALFRAME = &H1
        NOPARENTNOTIFY = &H4
        TOPMOST = &H8
        ACCEPTFILES = &H10
        TRANSPARENT = &H20
        MDICHILD = &H40
        TOOLWINDOW = &H80
        WINDOWEDGE = &H100
        CLIENTEDGE = &H200
        CONTEXTHELP = &H400
        RIGHT = &H1000
        ''' <summary>
        ''' LEFT, LTRREADING and RIGHTSCROLLBAR are zero, so they describe the default state, and a
        ''' test such as (style And LEFT) &lt;&gt; 0 is never true.
        ''' </summary>
        LEFT = &H0
        RTLREADING = &H2000
        LTRREADING = &H0
        LEFTSCROLLBAR = &H4000
        RIGHTSCROLLBAR = &H0
        CONTROLPARENT = &H10000
        STATICEDGE = &H20000
        APPWINDOW = &H40000
        ''' <summary>
        ''' Composite value: WINDOWEDGE Or CLIENTEDGE = &amp;H100 Or &amp;H200 = &amp;H300.
        ''' </summary>
        OVERLAPPEDWINDOW = &H300
        ''' <summary>
        ''' Composite value: WINDOWEDGE Or TOOLWINDOW Or TOPMOST = &amp;H100 + &amp;H80 + &amp;H8 =
        ''' &amp;H188.
        ''' </summary>
        PALETTEWINDOW = &H188
        LAYERED = &H80000
        NOINHERITLAYOUT = &H100000
        LAYOUTRTL = &H400000
        COMPOSITED = &H2000000
        NOACTIVATE = &H8000000
    End Enum

    ''' <summary>
    ''' Holds only the composited flag, under its prefixed name and with the same value as
    ''' WsExEnum.COMPOSITED.
    ''' </summary>
    Public Enum ExstyleEnum As Integer
        WS_EX_COMPOSITED = WsExEnum.COMPOSITED
    End Enum

    ''' <summary>
    ''' wFlags for SetWindowPos, combined with Or. For example, NOSIZE Or NOMOVE Or NOZORDER = 7
    ''' leaves position, size and Z order alone, so only the other flags act.
    ''' </summary>
    Public Enum SwpEnum As Integer
        NOSIZE = 1
        NOMOVE = 2
        NOZORDER = 4
        NOREDRAW = 8
        NOACTIVATE = 16
        FRAMECHANGED = 32
        SHOWWINDOW = 64
        HIDEWINDOW = 128
        NOCOPYBITS = 256
        NOOWNERZORDER = 512 'not used
        NOSENDCHANGING = 1024
        ''' <summary>
        ''' Two pairs share values: DRAWFRAME equals FRAMECHANGED (32), and NOREPOSITION equals
        ''' NOOWNERZORDER (512). A value read back cannot tell which name was used.
        ''' </summary>
        DRAWFRAME = 32
        NOREPOSITION = 512
        DEFERERASE = 8192
        ASYNCWINDOWPOS = 16384
        SWP_NOSIZE = NOSIZE
        SWP_NOMOVE = NOMOVE
        SWP_SHOWWINDOW = SHOWWINDOW
        SWP_NOOWNERZORDER = NOOWNERZORDER
        SWP_ASYNCWINDOWPOS = ASYNCWINDOWPOS
    End Enum

    ''' <summary>
    ''' Negative offsets for GetWindowLong and SetWindowLong. Non-negative indexes address the
    ''' window's extra bytes instead, so these values must keep their sign.
    ''' </summary>
    Public Enum GwlEnum As Integer
        WNDPROC = -4
        HINSTANCE = -6
        HWNDPARENT = -8
        STYLE = -16
        EXSTYLE = -20
        USERDATA = -21
        ID = -12
    End Enum

    ''' <summary>
    ''' Flags for GetAncestor. GA_MIC shares 1 with GA_PARENT, and GA_MAC is 4, one above
    ''' GA_ROOTOWNER. Within this module only GA_ROOT is passed.
    ''' </summary>
    Public Enum GetAncestorEnum As Integer
        GA_MIC = 1
        GA_PARENT = 1
        GA_ROOT = 2
        GA_ROOTOWNER = 3
        GA_MAC = 4
    End Enum

    ''' <summary>
    ''' Filled by GetFileInformationByHandle, which needs an open file handle. Together with
    ''' dwVolumeSerialNumber, the two index halves let two paths be recognised as the same file,
    ''' e.g. hard links when nNumberOfLinks is above 1.
    ''' </summary>
    Public Structure BY_HANDLE_FILE_INFORMATION
        ' ist die Datei ein normaler ordner?
        Dim dwFileAttributes As Integer
        ' nicht relevant / verwendbar
        Dim ftCreationTime As FILETIME
        ' nicht relevant / verwendbar
        Dim ftLastAccessTime As FILETIME
        ' nicht relevant / verwendbar
        Dim ftLastWriteTime As FILETIME
        ' nicht relevant / verwendbar
        Dim dwVolumeSerialNumber As Integer
        ' nicht relevant / verwendbar
        Dim nFileSizeHigh As Integer
        ' nicht relevant / verwendbar
        Dim nFileSizeLow As Integer
        ' Anzahl der Verweise (Hard links)
        Dim nNumberOfLinks As Integer
        ' hohe teil des fileindex wird zur eindeutigen identifizierung verwendet
        Dim nFileIndexHigh As Integer
        ' niedriger teil des fileindex wird zur eindeutigen identifizierung verwendet
        Dim nFileIndexLow As Integer
    End Structure
    ''' <summary>
    ''' Field order follows the native creation structure: cy comes before cx and y before x, so
    ''' don't reorder them into the usual x/y order. exStyle is typed WsExEnum, an Integer enum, so
    ''' it keeps the native width.
    ''' </summary>
    Public Structure CreateStruct
        Dim CreateParams As IntPtr
        Dim Instance As IntPtr
        Dim Menu As IntPtr
        Dim WndParent As IntPtr
        Dim cy As Integer
        Dim cx As Integer
        Dim y As Integer
        Dim x As Integer
        Dim style As Integer
        Dim nameStr As IntPtr
        Dim classStr As IntPtr
        Dim exStyle As WsExEnum

    End Structure

    ''' <summary>
    ''' Hook data for WH_CALLWNDPROC (4). lParam comes first, as in the native order, and wParam and
    ''' lParam are 32-bit Integers here.
    ''' </summary>
    Public Structure CWPSTRUCT
        Dim lParam As Integer
        Dim wParam As Integer
        Dim message As Integer
        Dim hwnd As IntPtr
    End Structure

    ''' <summary>
    ''' The WH_CALLWNDPROCRET (12) counterpart, with the message result lResult placed ahead of the
    ''' same fields.
    ''' </summary>
    Public Structure CWPRETSTRUCT
        Dim lResult As Integer
        Dim lParam As Integer
        Dim wParam As Integer
        Dim message As Integer
        Dim hwnd As IntPtr
    End Structure

    ''' <summary>
    ''' Declared As Short to match the width of SHFILEOPSTRUCT.fFlags. The members are the powers of
    ''' two from 1 to 16384, so combining all of them with Or gives exactly 32767, Short.MaxValue,
    ''' and no combination overflows.
    ''' </summary>
    Public Enum FoFlagsEnum As Short
        FOF_MULTIDESTFILES = 1
        FOF_CONFIRMMOUSE = 2
        FOF_SILENT = 4
        FOF_RENAMEONCOLLISION = 8
        FOF_NOCONFIRMATION = 16
        FOF_WANTMAPPINGHANDLE = 32
        FOF_ALLOWUNDO = 64
        FOF_FILESONLY = 128
        FOF_SIMPLEPROGRESS = 256
        FOF_NOCONFIRMMKDIR = 512
        FOF_NOERRORUI = 1024
        FOF_NOCOPYSECURITYATTRIBS = 2048
        FOF_NORECURSION = 4096
        FOF_NO_CONNECTED_ELEMENTS = 8192
        FOF_WANTNUKEWARNING = 16384
    End Enum

    ''' <summary>
    ''' Validity bits for FileDescriptor: a field is meaningful only when its bit is set in Flags,
    ''' e.g. FILESIZE (&amp;H40) for FileSizeHigh and FileSizeLow.
    ''' </summary>
    Public Enum FdEnum As Integer
        CLSID = &H1
        SIZEPOINT = &H2
        Attributes = &H4
        CREATETIME = &H8
        ACCESSTIME = &H10
        WRITESTIME = &H20
        FILESIZE = &H40
        PROGRESSUI = &H4000
        LINKUI = &H8000
    End Enum

    ''' <summary>
    ''' Passed as wParam of EM_SETTEXTMODE (WM_USER + 89 = 1113). Each value is a single bit, and
    ''' they combine with Or.
    ''' </summary>
    Public Enum TextMode As Integer
        TM_PLAINTEXT = 1
        TM_RICHTEXT = 2
        TM_SINGLELEVELUNDO = 4
        TM_MULTILEVELUNDO = 8
        TM_SINGLECODEPAGE = 16
        TM_MULTICODEPAGE = 32
    End Enum

    Public Structure Msg
        Dim hwnd As IntPtr
        Dim message As Integer
        Dim wParam As Integer
        Dim lParam As Integer
        Dim time As Integer
        Dim pt As POINTAPI
    End Structure

    ''' <summary>
    ''' dwOptions for DuplicateHandle. With DUPLICATE_SAME_ACCESS the dwDesiredAccess argument is
    ''' ignored. DUPLICATE_CLOSE_SOURCE closes the source handle even if the duplication fails.
    ''' </summary>
    Public Enum DupHandleOpts As Integer
        DUPLICATE_CLOSE_SOURCE = &H1
        DUPLICATE_SAME_ACCESS = &H2
    End Enum

    ''' <summary>
    ''' GUID layout: one Integer, two Shorts and eight bytes, 16 bytes in all.
    ''' </summary>
    Public Structure APIGUID
        Dim Data1 As Integer
        Dim data2 As Short
        Dim Data3 As Short
        <VBFixedArray(7)> Dim Data4() As Byte

        ''' <summary>
        ''' As with CHARFORMAT, Data4 is Nothing until this runs. ReDim to upper bound 7 gives the
        ''' eight bytes of the GUID tail.
        ''' </summary>
        Public Sub Initialize()
            ReDim Data4(7)
        End Sub
    End Structure

    '   declaration for SHFileOperation
    Public Structure SHFILEOPSTRUCT
        ''' <summary>
        ''' Argument block for SHFileOperation; wFunc takes a WFuncEnum value such as FO_DELETE (3).
        ''' </summary>
        Dim hwnd As IntPtr
        Dim wFunc As Integer
        ''' <summary>
        ''' SHFileOperation reads pFrom and pTo as lists of null-terminated paths ending with an
        ''' extra null. The marshaller appends only one terminator, so callers must append
        ''' ControlChars.NullChar themselves.
        ''' </summary>
        Dim pFrom As String
        Dim pTo As String
        Dim fFlags As FoFlagsEnum
        ''' <summary>
        ''' The call sets this when the user cancels any part of the operation. Check it as well as
        ''' the return value, which can be zero after a cancel.
        ''' </summary>
        Dim fAnyOperationsAborted As Boolean
        Dim hNameMappings As Integer
        Dim lpszProgressTitle As String
    End Structure

    Public Structure SHELLEXECUTEINFO
        ''' <summary>
        ''' Must be set to Marshal.SizeOf of this structure before ShellExecuteEx; the shell rejects
        ''' the block if the size does not match.
        ''' </summary>
        Dim cbSize As Integer
        Dim fMask As Integer
        Dim hwnd As IntPtr
        Dim lpVerb As String
        Dim lpFile As String
        Dim lpParameters As String
        Dim lpDirectory As String
        Dim nShow As Integer
        Dim hInstApp As Integer
        ' /* optional fields private Integer fMask & SEE_MASK_IDLIST or SEE_MASK_CLASSNAME */
        Dim lpIDList As Integer
        Dim lpClass As String
        Dim hkeyClass As Integer
        Dim dwHotKey As Integer
        Dim hIcon As Integer
        ''' <summary>
        ''' Filled only when fMask includes SEE_MASK_NOCLOSEPROCESS (&amp;H40). The handle can then
        ''' be waited on with WaitForSingleObject, and it must be released with the Integer overload
        ''' of CloseHandle.
        ''' </summary>
        Dim hProcess As Integer
    End Structure

    ''' <summary>
    ''' A 64-bit file time split into two 32-bit halves. The full value is (CLng(HighDateTime)
    ''' &lt;&lt; 32) Or (LowDateTime And &amp;HFFFFFFFFL); masking the low half keeps a negative
    ''' Integer from spreading its sign.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Public Class FILETIME
        Public LowDateTime As Integer
        Public HighDateTime As Integer
    End Class

    ''' <summary>
    ''' A class with sequential layout, so it is marshaled like a structure. Flags tells which later
    ''' fields carry data.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Public Class FileDescriptor
        Public Flags As FdEnum
        Public CLSID As System.Guid
        Public Size As SIZEAPI
        Public Point As POINTAPI
        Public FileAttributes As Integer

        'WIN32_FIND_DATA
        Public CreationTime As FILETIME
        Public LastAccessTime As FILETIME
        Public LastWriteTime As FILETIME
        Public FileSizeHigh As Integer
        Public FileSizeLow As Integer
    End Class

    ''' <summary>
    ''' Filled by SHGetFileInfo; pass Marshal.SizeOf of this structure as cbFileInfo. When ICON is
    ''' requested, hIcon receives an icon that must be released with DestroyIcon.
    ''' </summary>
    Public Structure SHFILEINFO
        Dim hIcon As Integer
        Dim iIcon As Integer
        Dim dwAttributes As Integer
        ''' <summary>
        ''' ByValTStr embeds the text inline, in fixed buffers of MAX_PATH (260) and 80 characters.
        ''' VBFixedString gives the same lengths for Visual Basic file I/O.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH), VBFixedString(MAX_PATH)>
        Dim szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80), VBFixedString(80)>
        Dim szTypeName As String
    End Structure

    ''' <summary>
    ''' Access rights for OpenProcess and DuplicateHandle, combined with Or. For example,
    ''' PROCESS_TERMINATE Or PROCESS_QUERY_INFORMATION = &amp;H401.
    ''' </summary>
    Public Enum ProcAccess As Integer
        PROCESS_TERMINATE = &H1
        PROCESS_CREATE_THREAD = &H2
        PROCESS_SET_SESSIONID = &H4
        PROCESS_VM_OPERATION = &H8
        PROCESS_VM_READ = &H10
        PROCESS_VM_WRITE = &H20
        PROCESS_DUP_HANDLE = &H40
        PROCESS_CREATE_PROCESS = &H80
        PROCESS_SET_QUOTA = &H100
        PROCESS_SET_INFORMATION = &H200
        PROCESS_QUERY_INFORMATION = &H400
    End Enum

    ''' <summary>
    ''' Access rights for OpenThread, combined with Or in the same way.
    ''' </summary>
    Public Enum ThreadAccess As Integer
        THREAD_TERMINATE = &H1
        THREAD_SUSPEND_RESUME = &H2
        THREAD_GET_CONTEXT = &H8
        THREAD_SET_CONTEXT = &H10
        THREAD_SET_INFORMATION = &H20
        THREAD_QUERY_INFORMATION = &H40
        THREAD_SET_THREAD_TOKEN = &H80
        THREAD_IMPERSONATE = &H100
        THREAD_DIRECT_IMPERSONATION = &H200
    End Enum

    ''' <summary>
    ''' SHBrowseForFolder argument block, with every pointer held as a 32-bit Integer.
    ''' pszDisplayName must point to a buffer of at least MAX_PATH characters.
    ''' </summary>
    Public Structure BrowseInfo
        Dim hwndOwner As Integer
        Dim pIDLRoot As Integer
        Dim pszDisplayName As Integer
        Dim lpszTitle As Integer
        Dim ulFlags As Integer
        Dim lpfnCallback As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure

    ''' <summary>
    ''' Edge coordinates of a rectangle; width is Right - Left, so Left 10 and Right 110 give 100.
    ''' </summary>
    Public Structure rect
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Filled by GetWindowPlacement. rcNormalPosition holds the restored bounds even while the
    ''' window is minimized or maximized.
    ''' </summary>
    Public Structure WINDOWPLACEMENT
        ''' <summary>
        ''' Set to Marshal.SizeOf(GetType(WINDOWPLACEMENT)) before calling GetWindowPlacement.
        ''' </summary>
        Public length As UInteger
        Public flags As UInteger
        Public showCmd As UInteger
        Public ptMinPosition As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public rcNormalPosition As rect
    End Structure

    '---------------------------------------------------------------------------------------------
    '   CONSTS
    '---------------------------------------------------------------------------------------------

    Public Const MAX_PATH As Short = 260
    ''' <summary>
    ''' Tree view messages are offsets from this base. TVM_SETIMAGELIST = &amp;H1100 + 9 =
    ''' &amp;H1109 and TVM_SETINSERTMARK = &amp;H1100 + 26 = &amp;H111A, both small enough for
    ''' Short.
    ''' </summary>
    Private Const TV_FIRST As Integer = &H1100 'Values >= TV_FIRST are for Tree View.
    Public Const TVM_SETIMAGELIST As Short = TV_FIRST + 9

    Public Const ILC_COLOR As Short = &H0
    Public Const TVSIL_NORMAL As Short = 0
    Public Const TVSIL_STATE As Short = 2
    Public Const TVM_SETINSERTMARK As Short = TV_FIRST + 26

    ' Windows messages for cut, copy, paste and clear functions
    Public Const WM_CUT As Short = &H300
    Public Const WM_COPY As Short = &H301
    Public Const WM_PASTE As Short = &H302
    Public Const WM_CLEAR As Short = &H303
    ''' <summary>
    ''' The control-specific messages below are offsets from WM_USER (&amp;H400 = 1024), e.g.
    ''' EM_CANPASTE = 1024 + 50 = 1074.
    ''' </summary>
    Public Const WM_USER As Short = &H400

    ' Windows messages for over all functionality for edit functions
    Public Const EM_GETRECT As Short = &HB2
    Public Const EM_SETRECT As Short = &HB3

    ''' <summary>
    ''' A Const without As takes the type of its value, here Integer.
    ''' </summary>
    Public Const EM_GETMODIFY = &HB8
    Public Const EM_SETMODIFY = &HB9
    Public Const EM_GETLINECOUNT = &HBA
    Public Const EM_LINEINDEX = &HBB

    Public Const EM_CANUNDO = &HC6
    Public Const EM_EMPTYUNDOBUFFER = &HCD
    Public Const EM_UNDO = &HC7

    ''' <summary>
    ''' &amp;H425 is WM_USER + 37.
    ''' </summary>
    Public Const EM_GETLIMITTEXT = &H425
    Public Const EM_CANPASTE = WM_USER + 50
    Public Const EM_EXLIMITTEXT = WM_USER + 53
    Public Const EM_EXLINEFROMCHAR = WM_USER + 54
    Public Const EM_FORMATRANGE = WM_USER + 57
    Public Const EM_GETCHARFORMAT = WM_USER + 58
    Public Const EM_GETOLEINTERFACE = WM_USER + 60
    Public Const EM_SETBKGNDCOLOR = WM_USER + 67
    Public Const EM_SETEVENTMASK = WM_USER + 69
    Public Const EM_SETOLECALLBACK = WM_USER + 70
    Public Const EM_SETTARGETDEVICE = WM_USER + 72
    Public Const EM_SETUNDOLIMIT = WM_USER + 82
    Public Const EM_REDO = WM_USER + 84
    Public Const EM_CANREDO = WM_USER + 85
    Public Const EM_GETUNDONAME = WM_USER + 86
    Public Const EM_GETREDONAME = WM_USER + 87
    Public Const EM_AUTOURLDETECT = WM_USER + 91
    Public Const EM_GETAUTOURLDETECT = WM_USER + 92
    Public Const EM_SETEDITSTYLE = WM_USER + 204
    Public Const EM_GETEDITSTYLE = WM_USER + 205


    ''' <summary>
    ''' These three are explicitly Integer. For example, EM_GETZOOM is WM_USER + 224 = 1248.
    ''' </summary>
    Public Const EM_OUTLINE As Integer = WM_USER + 220
    Public Const EM_GETZOOM As Integer = WM_USER + 224
    Public Const EM_SETZOOM As Integer = WM_USER + 225


    Public Const WM_UNDO = &H304
    Public Const DEFAULT_PITCH As Short = 0
    Public Const DEFAULT_CHARSET As Short = 1
    Public Const EM_SETCHARFORMAT = WM_USER + 68
    Public Const SCF_ALL As Short = 4

    Public Const CFM_OFFSET As Integer = &H10000000
    Public Const CFM_CHARSET As Integer = &H8000000
    Public Const CFM_COLOR As Integer = &H40000000

    ' IMPORTANT CONSTANTS FOR COMDLG32
    Public Const CDERR_FINDRESFAILURE As Short = &H6
    Public Const CDERR_LOADRESFAILURE As Short = &H7
    Public Const CDERR_NOTEMPLATE As Short = &H3
    ''' <summary>
    ''' cdlOFNExplorer (&amp;H80000) is declared Integer because it exceeds the Short range, unlike
    ''' its neighbours.
    ''' </summary>
    Public Const cdlOFNFileMustExist As Short = &H1000
    Public Const cdlOFNExplorer As Integer = &H80000
    Public Const cdlOFNHelpButton As Short = &H10
    Public Const cdlOFNHideReadOnly As Short = &H4
    Public Const cdlOFNEnableHook As Short = &H20
    Public Const cdlOFNEnableTemplate As Short = &H40
    '/* Window DrawIcon constants for win32api functions
    Public Const DI_COMPAT As Short = &H4
    Public Const DI_DEFAULTSIZE As Short = &H8
    Public Const DI_IMAGE As Short = &H2
    Public Const DI_MASK As Short = &H1
    Public Const DI_NORMAL As Short = &H3

    Public Const SW_SHOWDEFAULT As Short = 10
    Public Const VK_SHIFT As Short = &H10
    Public Const VK_CONTROL As Short = &H11
    Public Const VK_MENU As Short = &H12
    ''' <summary>
    ''' VK_ALT repeats VK_MENU's value &amp;H12 under a second name.
    ''' </summary>
    Public Const VK_ALT As Short = &H12
    Public Const VK_ESCAPE As Short = &H1B

    ' Mouse-Declarations
    Public Const WM_MOUSEFIRST As Short = &H200
    Public Const WM_MOUSEMOVE As Short = &H200
    Public Const WM_LBUTTONDOWN As Short = &H201
    Public Const WM_LBUTTONUP As Short = &H202
    Public Const WM_LBUTTONDBLCLK As Short = &H203
    Public Const WM_RBUTTONDOWN As Short = &H204
    Public Const WM_RBUTTONUP As Short = &H205
    Public Const WM_RBUTTONDBLCLK As Short = &H206
    Public Const MK_LBUTTON As Short = &H1
    Public Const MK_RBUTTON As Short = &H2
    Public Const MK_SHIFT As Short = &H4
    Public Const MK_CONTROL As Short = &H8
    Public Const MK_MBUTTON As Short = &H10


    ' Constants for error codes commonly encountered when using the FindExecutable and ShellExecute APIs
    '-----------------------------------------------------------------------------------------------------
    Public Const ERROR_FILE_NO_ASSOCIATION As Short = 31&
    ''' <summary>
    ''' The &amp; suffix makes these literals Long; they are narrowed to Short on declaration, and
    ''' all values fit.
    ''' </summary>
    Public Const ERROR_FILE_NOT_FOUND As Short = 2&
    Public Const ERROR_PATH_NOT_FOUND As Short = 3&
    ''' <summary>
    ''' ShellExecute and FindExecutable return a value greater than 32 on success. Compare against
    ''' 32; lower values are error codes.
    ''' </summary>
    Public Const ERROR_FILE_SUCCESS As Short = 32&
    Public Const ERROR_BAD_FORMAT As Short = 11&

    ' Constants for SetWindowPos hwndInsertAfter parameter
    '-----------------------------------------------------------------------------------------------------
    Public Const HWND_TOPMOST As Short = -1
    ''' <summary>
    ''' SetWindowPos takes hWndInsertAfter as IntPtr, so these Short values must be converted, e.g.
    ''' New IntPtr(HWND_TOPMOST) for -1.
    ''' </summary>
    Public Const HWND_NOTOPMOST As Short = -2
    Public Const HWND_TOP As Short = 0
    Public Const HWND_BOTTOM As Short = 1

    ' Constants for Posting to any Windows messages
    '-----------------------------------------------------------------------------------------------------
    Public Const WM_KEYDOWN As Short = &H100
    Public Const WM_KEYUP As Short = &H101
    Public Const WM_CHAR As Short = &H102


    ' Constants for handling of RichTextBox Controls
    '-----------------------------------------------------------------------------------------------------
    Public Const EM_SETTEXTMODE As Integer = WM_USER + 89
    Public Const EM_HIDESELECTION As Integer = WM_USER + 63

    ' constants for iCode32
    '-----------------------------------------------------------------------------------------------------
    Public Const SEE_MASK_NOCLOSEPROCESS As Short = &H40
    ''' <summary>
    ''' WaitForSingleObject returns 258 when the timeout elapses before the handle is signalled.
    ''' </summary>
    Public Const WAIT_TIMEOUT As Short = 258
    Public Const SW_SHOWNORMAL As Short = 1
    '   SHChangeNotify definitions
    '   used by IFS functions such as MapFolder() and UnMapFolder()
    '--------------------------------------------------------------
    Public Const SHCNE_ASSOCCHANGED As Integer = &H8000000
    Public Const SHCIDLIST As Integer = &H0

    Public Const WM_COMMAND As Short = &H111


    ''' <summary>
    ''' Passing -1 to AllowSetForegroundWindow grants the permission to every process.
    ''' </summary>
    Public Const ASFW_ANY As Integer = -1


    ' Window message constants

    Public Const GWL_WNDPROC As Short = (-4)
    Public Const WM_CLOSE As Short = &H10

    Public Const EM_GETSEL As Short = &HB0
    Public Const EM_SETSEL As Short = &HB1
    Public Const WM_GETTEXTLENGTH As Short = &HE

    ' Relative Window constants
    Public Const GW_CHILD As Short = 5
    ''' <summary>
    ''' GW_MAX has the same value as GW_CHILD, 5.
    ''' </summary>
    Public Const GW_MAX As Short = 5
    Public Const GW_HWNDFIRST As Short = 0
    Public Const GW_HWNDLAST As Short = 1
    Public Const GW_HWNDNEXT As Short = 2
    Public Const GW_HWNDPREV As Short = 3

    'Window ShowWindow constants
    Public Const SW_SHOW As Short = 5


    Public Const WM_ACTIVATE As Short = &H6
    Public Const WM_ACTIVATEAPP As Short = 28


    ''' <summary>
    ''' Flags for FormatMessage, combined with Or. FROM_SYSTEM Or IGNORE_INSERTS = &amp;H1200, and
    ''' every member stays within Short.
    ''' </summary>
    Public Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Short = &H100
    Public Const FORMAT_MESSAGE_IGNORE_INSERTS As Short = &H200
    Public Const FORMAT_MESSAGE_FROM_STRING As Short = &H400
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Short = &H1000
    Public Const FORMAT_MESSAGE_FROM_HMODULE As Short = &H800
    Public Const FORMAT_MESSAGE_ARGUMENT_ARRAY As Short = &H2000

    ''' <summary>
    ''' Masks the low byte of the flags word.
    ''' </summary>
    Public Const FORMAT_MESSAGE_MAX_WIDTH_MASK As Short = &HFF

    Public Const ERROR_RESOURCE_LANG_NOT_FOUND As Short = 1815

    Public Const LANG_NEUTRAL As Short = &H0
    Public Const SUBLANG_DEFAULT As Short = &H1

    ''' <summary>
    ''' Same value as LoadResourceEnum.LoadFromFile, &amp;H10, as a Short constant.
    ''' </summary>
    Public Const LR_LOADFROMFILE As Short = &H10

    'BrowseForFolder constants
    Public Const BIF_RETURNONLYFSDIRS As Short = 1
    Public Const BIF_DONTGOBELOWDOMAIN As Short = 2


    'windows messages
    Public Const GWL_HINSTANCE As Short = (-6)
    Public Const SWP_NOZORDER As Short = &H4
    Public Const SWP_NOACTIVATE As Short = &H10
    Public Const HCBT_ACTIVATE As Short = 5

    ''' <summary>
    ''' Hook type ids for SetWindowsHookEx. HCBT_ACTIVATE above is also 5, but it is a code passed
    ''' to a CBT hook, not a hook type.
    ''' </summary>
    Public Const WH_CBT As Short = 5
    Public Const WH_CALLWNDPROC As Short = 4
    Public Const WH_CALLWNDPROCRET As Short = 12

    'misc constants
    Public Const SHARD_PATHA As Long = 2
    ''' <summary>
    ''' SHARD_PATHW marks a Unicode path; SHAddToRecentDocs pairs it with a Unicode declaration.
    ''' </summary>
    Public Const SHARD_PATHW As Long = 3

    'shellfileoperationstruct
    Public Const FO_DELETE As Short = &H3

    ''' <summary>
    ''' A WINDOWPLACEMENT.flags bit. When it is set on a minimized window, restoring the window
    ''' returns it to the maximized state.
    ''' </summary>
    Public Const WPF_RESTORETOMAXIMIZED As Integer = &H2
    Public Const SW_SHOWMINIMIZED As Integer = 2

    Public Const SW_SHOWMAXIMIZED As Integer = 3
    Public Const SW_RESTORE As Integer = 9

    ''' <summary>
    ''' These enums rename existing constants so they can serve as types in signatures or fields.
    ''' </summary>
    Public Enum WFuncEnum As Integer
        FO_DELETE = WinAPI.FO_DELETE
    End Enum

    Public Enum MinEnum As Integer
        SW_SHOWMINIMIZED = WinAPI.SW_SHOWMINIMIZED
        SW_SHOWMAXIMIZED = WinAPI.SW_SHOWMAXIMIZED
    End Enum

    Public Enum ShowWindowEnum As Integer
        Restore = SW_RESTORE
        ShowMaximized = SW_SHOWMAXIMIZED
    End Enum

    Private Const STATUS_WAIT_0 As Short = 0

    Private APath As String

    '---------------------------------------------------------------------------------------------
    '   APIDECLARE ACTIONS
    '---------------------------------------------------------------------------------------------

    Declare Auto Function ExtractAssociatedIcon Lib "shell32.dll" (ByVal hInst As Integer, ByVal lpIconPath As String, ByRef lpiIcon As Integer) As Integer
    ''' <summary>
    ''' Frees an icon handle obtained from ExtractIcon, ExtractAssociatedIcon, ExtractIconEx or
    ''' SHGetFileInfo. Free each such handle exactly once.
    ''' </summary>
    Declare Function DestroyIcon Lib "user32" (ByVal hIcon As Integer) As Integer
    ''' <summary>
    ''' Returns nonzero on success. No Auto or Unicode modifier is given, so the path is passed as
    ''' ANSI.
    ''' </summary>
    Declare Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As Integer
    ''' <summary>
    ''' Image list handles are 32-bit Integers. ImageList_ReplaceIcon with i = -1 appends the icon
    ''' instead of replacing one.
    ''' </summary>
    Declare Function ImageList_AddIcon Lib "COMCTL32" (ByVal himl As Integer, ByVal hIcon As Integer) As Integer
    Declare Function ImageList_ReplaceIcon Lib "COMCTL32" (ByVal himl As Integer, ByVal i As Integer, ByVal hIcon As Integer) As Integer
    Declare Function ImageList_GetImageCount Lib "COMCTL32" (ByVal himl As Integer) As Integer
    Declare Function ImageList_SetImageCount Lib "COMCTL32" (ByVal himl As Integer, ByVal NewCount As Integer) As Boolean
    Declare Sub InitCommonControls Lib "COMCTL32" ()

    ''' <summary>
    ''' cGrow sets how many slots the list adds each time it runs out of room.
    ''' </summary>
    Declare Function ImageList_Create Lib "COMCTL32" (ByVal MinCx As Short, ByVal MinCy As Short, ByVal flags As Short, ByVal cInitial As Short, ByVal cGrow As Short) As Integer

    ''' <summary>
    ''' resID is an Integer, so a numeric resource id such as WinResId.Information can be passed
    ''' directly. With IntPtr.Zero as hInstance the icon comes from the system set.
    ''' </summary>
    Declare Auto Function LoadIconInt Lib "User32" Alias "LoadIcon" (ByVal hInstance As IntPtr, ByVal resID As Integer) As IntPtr

    ''' <summary>
    ''' Both return False on failure. The handles come from OpenThread or OpenProcess, opened with
    ''' THREAD_TERMINATE or PROCESS_TERMINATE.
    ''' </summary>
    Declare Function TerminateThread Lib "kernel32" (ByVal handle As IntPtr, ByVal exitCode As Integer) As Boolean
    Declare Function TerminateProcess Lib "kernel32" (ByVal handle As IntPtr, ByVal exitCode As Integer) As Boolean

    ''' <summary>
    ''' PostMessage queues the message and returns at once. SendMessage runs the target's window
    ''' procedure and returns its result. Both pass wParam and lParam as 32-bit Integers.
    ''' </summary>
    Declare Function PostMessageLong Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function GetDlgCtrlID Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Declare Function GetAncestor Lib "user32" (ByVal hWnd As IntPtr, ByVal flags As Integer) As IntPtr

    ''' <summary>
    ''' Typed with GwlEnum, so only the listed offsets can be passed without a cast.
    ''' </summary>
    Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As IntPtr, ByVal index As GwlEnum) As IntPtr
    Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As IntPtr, ByVal index As GwlEnum, ByVal value As IntPtr) As IntPtr

    Declare Function DrawIconEx Lib "user32" (ByVal hdc As Integer, ByVal xLeft As Integer, ByVal yTop As Integer, ByVal hIcon As Integer, ByVal cxWidth As Integer, ByVal cyWidth As Integer, ByVal istepIfAniCur As Integer, ByVal hbrFlickerFreeDraw As Integer, ByVal diFlags As Integer) As Integer
    ''' <summary>
    ''' Fills lpBuffer in place, so the string must be preallocated with nBufferLength characters,
    ''' e.g. New String(" "c, MAX_PATH). The return value is the number of characters written.
    ''' </summary>
    Declare Auto Function GetCurrentDirectory Lib "kernel32" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    ''' <summary>
    ''' Renamed so it does not collide with other GetMessage members. It blocks until a message
    ''' arrives and returns 0 for WM_QUIT and -1 on error, so a loop should run only while the
    ''' result is greater than 0.
    ''' </summary>
    Declare Auto Function SysGetMessage Lib "user32" Alias "GetMessage" (ByRef lpMsg As Msg, ByVal hwnd As IntPtr, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer) As Integer

    Declare Function GetInputState Lib "user32" () As Integer

    ' BACK TO 32 BIT
    Declare Auto Function FindExecutable Lib "shell32.dll" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal sResult As String) As Integer
    ''' <summary>
    ''' Every parameter is optional, so a caller can name only what it needs, e.g.
    ''' ShellExecute(lpFile:=path). nShowCmd defaults to SW_SHOWDEFAULT (10).
    ''' </summary>
    Declare Auto Function ShellExecute Lib "shell32.dll" (Optional ByVal hwnd As Integer = Nothing, <MarshalAs(UnmanagedType.LPTStr)> Optional ByVal lpOperation As String = Nothing, <MarshalAs(UnmanagedType.LPTStr)> Optional ByVal lpFile As String = Nothing, <MarshalAs(UnmanagedType.LPTStr)> Optional ByVal lpParameters As String = Nothing, <MarshalAs(UnmanagedType.LPTStr)> Optional ByVal lpDirectory As String = Nothing, Optional ByVal nShowCmd As Integer = SW_SHOWDEFAULT) As Integer
    Declare Function GetWindowRect Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As rect) As Integer
    Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

    ''' <summary>
    ''' Registers a clipboard format or looks up an existing one by name; equal names yield equal
    ''' ids.
    ''' </summary>
    Declare Auto Function RegisterClipboardFormat Lib "user32.dll" (ByVal lpszFormat As String) As Short

    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    ' get key state
    Declare Function GetAsyncKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short
    ''' <summary>
    ''' POINTAPI is a class, so ByVal passes a pointer to it, and the Out attribute copies the
    ''' coordinates back.
    ''' </summary>
    Declare Function GetCursorPos Lib "user32" (<[In](), Out()> ByVal lpPoint As POINTAPI) As Integer

    Declare Sub DragAcceptFiles Lib "shell32.dll" (ByVal hwnd As IntPtr, ByVal fAccept As Integer)

    '/* SendMessage API with parameters for simulating mouse events for win32api functions
    Declare Auto Function SendMouseMessage Lib "user32" Alias "SendMessage" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    '/* SendMessage API with parameters for simulating key events for win32api functions */
    Declare Auto Function SendKeyMessage Lib "user32" Alias "SendMessage" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal vkey As Integer, ByVal flags As Integer) As Integer
    '/* keybd_event API with parameters for simulating key events for win32api functions
    Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    '/* SendMessage API for copy data from one application to another for win32api functions
    Declare Function SendDataRequestMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByRef wParam As Integer, ByRef lParam As Integer) As Integer

    ''' <summary>
    ''' Coordinates for the parts excluded by wFlags are ignored; with SwpEnum.NOMOVE, for example,
    ''' x and y may be 0.
    ''' </summary>
    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As SwpEnum) As Integer
    ''' <summary>
    ''' Returns IntPtr.Zero on failure. A nonzero handle must be closed with CloseHandle.
    ''' </summary>
    Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As ProcAccess, ByVal bInheritHandle As Boolean, ByVal dwProcId As IntPtr) As IntPtr
    Declare Function OpenThread Lib "kernel32" (ByVal dwDesiredAccess As ThreadAccess, ByVal bInheritHandle As Boolean, ByVal dwThreadId As IntPtr) As IntPtr
    ''' <summary>
    ''' Returns False when the handle is invalid or the file system does not supply the data.
    ''' </summary>
    Declare Function GetFileInformationByHandle Lib "kernel32" (ByVal hFile As IntPtr, ByRef lpFileInformation As BY_HANDLE_FILE_INFORMATION) As Boolean
    ''' <summary>
    ''' The new handle is written to hTargetHandle and belongs to the target process.
    ''' </summary>
    Declare Function DuplicateHandle Lib "kernel32" (ByVal hSourceProcessHandle As IntPtr, ByVal hSourceHandle As IntPtr, ByVal hTargetProcessHandle As IntPtr, <Out()> ByRef hTargetHandle As IntPtr, ByVal dwDesiredAccess As ProcAccess, ByVal bInheritHandle As Boolean, ByVal dwOptions As DupHandleOpts) As Boolean
    ''' <summary>
    ''' Milliseconds since system start, as UInteger. The count wraps to 0 after 4294967295 ms,
    ''' about 49.7 days.
    ''' </summary>
    Declare Function GetTickCountUInt32 Lib "kernel32" Alias "GetTickCount" () As UInteger
    ''' <summary>
    ''' StringBuilder overload: give the builder a capacity of at least nMaxCount. The return value
    ''' is the copied length without the terminating null.
    ''' </summary>
    Declare Auto Function GetWindowText Lib "user32" (ByVal hwnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer

    Declare Function GetParent Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Declare Function GetTopWindow Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    ''' <summary>
    ''' Returns the thread id; the process id comes back through processId.
    ''' </summary>
    Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As IntPtr, <Out()> ByRef processId As Integer) As Integer
    Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer
    ''' <summary>
    ''' The coordinates are relative to the client area of hwnd.
    ''' </summary>
    Declare Function ChildWindowFromPoint Lib "user32" (ByVal hwnd As IntPtr, ByVal xPoint As Integer, ByVal yPoint As Integer) As IntPtr
    Declare Function RealChildWindowFromPoint Lib "user32" (ByVal hwnd As IntPtr, ByVal xPoint As Integer, ByVal yPoint As Integer) As IntPtr

    Declare Function WindowFromPoint Lib "user32" (ByVal xPoint As Integer, ByVal yPoint As Integer) As IntPtr
    Declare Function GetActiveWindow Lib "user32" () As IntPtr
    Declare Function GetDesktopWindow Lib "user32" () As Integer

    ''' <summary>
    ''' lpRect is an Integer, so 0 passes a null rectangle and covers the whole client area. A
    ''' nonzero bErase asks for the background to be erased.
    ''' </summary>
    Declare Function InvalidateRect Lib "user32" (ByVal hwnd As IntPtr, ByVal lpRect As Integer, ByVal bErase As Integer) As Integer
    Declare Function ValidateRect Lib "user32" (ByVal hwnd As IntPtr, ByVal lpRect As Integer) As Integer

    ''' <summary>
    ''' Adds a message to, or removes it from, the filter that decides which messages
    ''' lower-privilege processes may send to this one.
    ''' </summary>
    Declare Function ChangeWindowMessageFilter Lib "user32.dll" (ByVal message As Integer, ByVal dwFlag As MsgFilter) As IntPtr
    ''' <summary>
    ''' lpReturnedString is filled in place and must be preallocated with nSize characters. The
    ''' result is the number of characters copied, so Left(buffer, result) gives the value.
    ''' </summary>
    Public Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Passing Nothing as lpKeyName removes the whole section; passing Nothing as lpString removes
    ''' just the key.
    ''' </summary>
    Public Declare Auto Function WritePrivateProfileString Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Declare Function CoCreateGuid Lib "ole32.dll" (ByRef pGUID As GuidString) As Integer

    Public Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer
    Public Declare Auto Function GetLocaleInfo Lib "kernel32" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String, ByVal cchData As Integer) As Integer
    Declare Auto Function SendMessageLong Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Returns 0 when the handle is signalled and WAIT_TIMEOUT (258) when dwMilliseconds elapses
    ''' first. Passing -1 as dwMilliseconds waits without limit.
    ''' </summary>
    Declare Function WaitForSingleObject Lib "kernel32.dll" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer

    ''' <summary>
    ''' Returns nonzero on success. The structure is passed ByRef so that hInstApp and hProcess come
    ''' back to the caller.
    ''' </summary>
    Declare Function ShellExecuteEx Lib "shell32.dll" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Integer

    ''' <summary>
    ''' The two overloads differ only in the handle type, so the argument's type decides which one
    ''' binds. IntPtr handles such as those from OpenProcess use the first; Integer handles such as
    ''' SHELLEXECUTEINFO.hProcess use the second.
    ''' </summary>
    Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As IntPtr
    Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    Declare Auto Function ExtractIcon Lib "shell32.dll" (ByVal hInst As IntPtr, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As Integer

    ''' <summary>
    ''' Returns the number of icons extracted, or the icon count when nIconIndex is -1. Both handles
    ''' it fills must be freed with DestroyIcon.
    ''' </summary>
    Declare Auto Function ExtractIconEx Lib "shell32.dll" (ByVal lpszFile As String, ByVal nIconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef hiconSmall As IntPtr, ByVal nIcons As Integer) As Integer

    ''' <summary>
    ''' Loads a cursor from a cursor file and returns IntPtr.Zero on failure. SetCursor returns the
    ''' previous cursor.
    ''' </summary>
    Declare Auto Function LoadCursorFromFile Lib "user32.dll" (ByVal lpFileName As String) As IntPtr
    Declare Auto Function SetCursor Lib "user32.dll" (ByVal hCursor As IntPtr) As IntPtr
    ''' <summary>
    ''' Private, so callers go through the version-checked AllowSetForegroundWindow wrapper below.
    ''' </summary>
    Private Declare Function AllowSetForegroundWindowXP Lib "user32" Alias "AllowSetForegroundWindow" (ByVal procId As Integer) As Boolean

    Declare Function GetFocus Lib "user32" () As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer
    Declare Function SetActiveWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Declare Function SetFocus Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' String overload: the buffer must be preallocated with cch characters, typically
    ''' GetWindowTextLength + 1 to leave room for the terminator.
    ''' </summary>
    Declare Auto Function GetWindowText Lib "user32" (ByVal hwnd As IntPtr, ByVal lpString As String, ByVal cch As Integer) As Integer
    Declare Auto Function GetWindowTextLength Lib "user32" (ByVal hwnd As IntPtr) As Integer

    ''' <summary>
    ''' Integer-typed variant of SetWindowLong, named SetWinfdowLong. It returns the previous value;
    ''' for GWL_WNDPROC that is the old window procedure, which goes to CallWindowProc as
    ''' lpPrevWndFunc.
    ''' </summary>
    Declare Auto Function SetWinfdowLong Lib "user32" Alias "SetWindowLong" (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Declare Auto Function CallWindowProc Lib "user32" (ByVal lpPrevWndFunc As Integer, ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' hWnd1 is the parent and hWnd2 the child after which the search starts. Passing 0 for both
    ''' searches top-level windows from the beginning.
    ''' </summary>
    Declare Auto Function FindWindowEx Lib "user32" (ByVal hWnd1 As Integer, ByVal hWnd2 As Integer, ByVal lpsz1 As String, ByVal lpsz2 As String) As Integer
    '/* EnumChildWindows API for enumerating child windows for win32api functions
    Declare Function EnumChildWindows Lib "user32.dll" Alias "EnumChildWindows" (ByVal hWndParent As IntPtr,
                                               ByVal lpEnumFunc As EnumChildWindowsHookProc, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Return nonzero to continue the enumeration or 0 to stop it. The enumeration is synchronous,
    ''' so the delegate instance only has to stay alive until EnumChildWindows returns.
    ''' </summary>
    Delegate Function EnumChildWindowsHookProc(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Returns the length of the class name; the StringBuilder capacity must be at least nMaxCount.
    ''' </summary>
    Declare Auto Function GetClassName Lib "user32" (ByVal hwnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Declare Function EnumThreadWindows Lib "user32" Alias "EnumThreadWindows" (ByVal dwThreadId As Integer, ByVal lpfn As Integer, ByVal lParam As Integer) As Integer
    Declare Function GetWindow Lib "user32" Alias "GetWindow" (ByVal hwnd As IntPtr, ByVal wCmd As Integer) As Integer

    Declare Function ShowWindowAsync Lib "user32" Alias "ShowWindowAsync" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    Declare Auto Sub OutputDebugString Lib "kernel32" (ByVal lpOutputString As String)
    Declare Function GetLastError Lib "kernel32" Alias "GetLastError" () As Integer

    ''' <summary>
    ''' Three aliases of LoadImage that differ in the second parameter. LoadImageStr takes a path or
    ''' resource name, e.g. with LoadFromFile; LoadImage and LoadImageInt take an Integer resource
    ''' id.
    ''' </summary>
    Declare Auto Function LoadImageStr Lib "user32" Alias "LoadImage" (ByVal hInst As IntPtr, ByVal lpsz As String, ByVal un1 As ImgTypeEnum, ByVal n1 As Integer, ByVal n2 As Integer, ByVal un2 As LoadResourceEnum) As IntPtr
    Declare Auto Function LoadImage Lib "user32" (ByVal hInst As IntPtr, ByVal ResID As Integer, ByVal un1 As ImgTypeEnum, ByVal n1 As Integer, ByVal n2 As Integer, ByVal un2 As LoadResourceEnum) As IntPtr
    ' x32 functions
    'Effectively make LoadImage function accepting ID
    Declare Auto Function LoadImageInt Lib "user32" Alias "LoadImage" (ByVal hInstance As IntPtr, ByVal resID As Integer, ByVal imgType As ImgTypeEnum, ByVal sizeX As Integer, ByVal sizeY As Integer, ByVal flags As LoadResourceEnum) As IntPtr

    Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    ''' <summary>
    ''' Returns an item-id list as an Integer, or 0 when the user cancels. SHGetPathFromIDList then
    ''' converts it to a file-system path.
    ''' </summary>
    Declare Function SHBrowseForFolder Lib "shell32" (ByRef lpbi As BrowseInfo) As Integer
    ''' <summary>
    ''' lpBuffer must be preallocated with at least MAX_PATH characters. A zero return means the
    ''' item is not a file-system folder.
    ''' </summary>
    Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer

    Declare Auto Function lstrcat Lib "kernel32" (ByVal lpString1 As String, ByVal lpString2 As String) As Integer
    Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer
    Declare Function GetCurrentProcess Lib "kernel32" () As IntPtr
    Declare Auto Function SetWindowsHookEx Lib "user32" (ByVal idHook As Integer, ByVal lpfn As Integer, ByVal hmod As Integer, ByVal dwThreadId As Integer) As Integer

    Private Declare Unicode Sub SHAddToRecentDocsAPI Lib "shell32" Alias "SHAddToRecentDocs" (ByVal flags As Integer, ByVal data As String)

    ''' <summary>
    ''' Returns 0 on success; any other value is an error code.
    ''' </summary>
    Declare Function SHFileOperation Lib "shell32.dll" (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer ' API Call for Recycle Bin operations

    ''' <summary>
    ''' Set length before the call; the In and Out attributes let the filled fields be copied back.
    ''' </summary>
    Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr,
    <[In](), Out()> ByRef lpwndpl As WINDOWPLACEMENT) As UInteger

    Declare Function GetOEMCP Lib "kernel32" Alias "GetOEMCP" () As Integer

    ''' <summary>
    ''' LoadLibraryA takes an ANSI path; a zero handle means loading failed.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
    ''' <summary>
    ''' Declared to return the delegate type directly, so the marshaller wraps the exported function
    ''' pointer. An export that is not found yields Nothing.
    ''' </summary>
    Private Declare Function GetProcAddressRegSvr32 Lib "kernel32" Alias "GetProcAddress" (ByVal hModule As IntPtr, ByVal lpProcName As String) As RegSvrDelegate
    Private Delegate Function RegSvrDelegate() As Integer

    Private Declare Function GetExitCodeThread Lib "kernel32" (ByVal hThread As Integer, ByRef lpExitCode As Integer) As Integer
    Private Declare Sub ExitThread Lib "kernel32" (ByVal dwExitCode As Integer)

    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer

    Declare Function EnableWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal fEnable As Boolean) As Boolean
    Declare Function ReleaseCapture Lib "user32" () As Boolean
    Declare Function GetCapture Lib "user32" () As IntPtr

    ''' <summary>
    ''' Lets another process (or every process, with ASFW_ANY) bring its window to the foreground.
    ''' Returns True only when the API call itself succeeds.
    ''' </summary>
    Public Function AllowSetForegroundWindow(ByVal procId As Integer) As Boolean
        Dim ret As Boolean

        Dim ver As OperatingSystem = Environment.OSVersion

        ' On Unix the API is never called, and the default False is returned.
        If Not ver.Platform = PlatformID.Unix Then
            ' The NT platform below major version 5, and the 9x platform with a minor version
            ' under 90 (e.g. 4.10 gives minor 10), lack this function. It returns False there
            ' instead of calling it.
            If (ver.Platform = PlatformID.Win32NT AndAlso ver.Version.Major < 5) OrElse
               (ver.Platform = PlatformID.Win32Windows AndAlso ver.Version.Minor < 90) Then
                Return False
            End If

            ver = Nothing
            ' Any exception from the call, such as a missing entry point, is swallowed and leaves
            ' ret False.
            Try
                ret = AllowSetForegroundWindowXP(procId)
            Catch ex As Exception
            End Try
        End If
        Return ret
    End Function

    'startemenu -> zuletzt verwendete dokumente
    Sub SHAddToRecentDocs(ByVal path As String)
        ' The declaration is Unicode, so the path is marshaled as UTF-16, and SHARD_PATHW (3)
        ' tells the shell to read it that way. SHARD_PATHA would misread the same string.
        SHAddToRecentDocsAPI(SHARD_PATHW, path)
    End Sub

    ''' <summary>
    ''' Runs a COM DLL's own registration export in this process, as regsvr32 does:
    ''' DllRegisterServer, or DllUnregisterServer when unregister is True. Returns the export's
    ''' HRESULT (0 on success), or the HRESULT of the last Win32 error when loading or the export
    ''' lookup fails.
    ''' </summary>
    Function RegSvr32(ByVal Path As String, ByVal unregister As Boolean) As Integer
        Dim RegSvrFuncPtr As RegSvrDelegate
        Dim hLib As IntPtr
        Dim funcname As String
        Dim Result As Integer
        Dim Success As Boolean

        ' A zero handle means the file could not be loaded. In that case no entry point is called
        ' and the function returns the load error.
        hLib = LoadLibrary(Path)
        If Not hLib.Equals(IntPtr.Zero) Then

            If unregister Then
                funcname = "DllUnregisterServer"
            Else
                funcname = "DllRegisterServer"
            End If

            ' The export name must match exactly, including case.
            RegSvrFuncPtr = GetProcAddressRegSvr32(hLib, funcname)
            If RegSvrFuncPtr Is Nothing Then
                Result = Marshal.GetHRForLastWin32Error()
            Else
                ' The export runs inside this process, so it registers or removes entries with
                ' this process's rights.
                Result = RegSvrFuncPtr()
            End If

            ' The library is freed after the export returns, whichever branch ran, so the export
            ' must not leave work that needs the DLL still loaded.
            FreeLibrary(CInt(hLib))

        Else
            Result = Marshal.GetHRForLastWin32Error()
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Posts message &amp;H28 with zero wParam and lParam to the control's own window, and returns
    ''' before the control's message loop handles it.
    ''' </summary>
    Sub ShiftFocusAsync(ByVal target As Control)
        PostMessageLong(target.Handle, &H28, 0, 0)
    End Sub

    ''' <summary>
    ''' Reaches the control by its window handle through the root window, instead of posting to the
    ''' control itself.
    ''' </summary>
    Sub SetFocusAsync(ByVal target As System.Windows.Forms.Control)
        Dim ctrId As Integer, parent As IntPtr

        ctrId = GetDlgCtrlID(target.Handle)
        ' GA_ROOT (2) returns the top-level window containing the control, however deeply it is
        ' nested.
        parent = GetAncestor(target.Handle, GetAncestorEnum.GA_ROOT)
        ' wParam carries the control's handle, and lParam is Short.MaxValue (32767), a nonzero
        ' value. Because the message is posted, the change happens only when the root window's
        ' thread pumps its queue.
        PostMessageLong(parent, &H28, target.Handle.ToInt32(), Short.MaxValue)
    End Sub

    ''' <summary>
    ''' Queues both key-down and key-up, so the pair arrives in order after anything already queued.
    ''' lParam 0 supplies no repeat count or scan code.
    ''' </summary>
    Sub PostKey(ByVal target As Control, ByVal key As Keys)
        PostMessageLong(target.Handle, WM_KEYDOWN, CInt(key), 0)
        PostMessageLong(target.Handle, WM_KEYUP, CInt(key), 0)
    End Sub

    ''' <summary>
    ''' Sends the same pair as PostKey, but each SendMessage blocks until the window procedure has
    ''' processed it, so the keystroke is handled before SendKey returns. The messages bypass the
    ''' queue, so TranslateMessage produces no WM_CHAR from them.
    ''' </summary>
    Sub SendKey(ByVal target As Control, ByVal key As Keys)
        SendMessage(target.Handle, WM_KEYDOWN, CInt(key), 0)
        SendMessage(target.Handle, WM_KEYUP, CInt(key), 0)
    End Sub

    ''' <summary>
    ''' Puts the elevation shield image on a button; a Nothing button is ignored.
    ''' </summary>
    Public Sub SetVistaUacButton(ByVal btn As Button)
        If btn Is Nothing Then Return

        ' BCM_SETSHIELD = &H1600 + &HC = &H160C.
        Const BCM_FIRST As UInteger = &H1600
        Dim BCM_SETSHIELD As UInteger = BCM_FIRST + &HC

        ' The shield is drawn only by the native button, so the control is switched to system
        ' drawing first. Reading btn.Handle afterwards creates the window if it does not exist
        ' yet.
        btn.FlatStyle = FlatStyle.System
        ' HandleRef keeps the button from being collected until the message has been sent.
        Dim btnHandle = New HandleRef(btn, btn.Handle)
        Dim wp As New IntPtr(0)
        Dim lp As New IntPtr(1)

        ' lParam 1 turns the shield on, and 0 would take it off; wParam is not used.
        SendMessage(btnHandle.Handle, CInt(BCM_SETSHIELD), CInt(wp), CInt(lp))
    End Sub

#End Region

End Module
