Option Strict Off
Option Explicit On 

Public Module SystemInfo

    ' File:SysInfo.bas
    ' Memory API functions
    ' ====================
    '    GlobalMemoryStatus (GlobalMemoryStatus)
    ' System API functions
    ' ====================
    '    GetComputerName (GetComputerName)
    '    GetUserName (GetUserName)
    '    GetSystemInfo (GetSystemInfo)
    ' Misc API functions
    '    BitsPerPixel (BitsPerPixel)
    ' GDI API functions
    '    CreateDC (CreateDCAsNull)
    '    DeleteDC
    '    GetDeviceCaps
    ' Common Control API Functions:
    '    DllGetVersion (ComCtlVersion)
    ' Các thông tin về phiên bản, bản quyền của Winodws
    '--------------------------------------------------

    'OS Platform constants:
    Public Const hNull As Short = 0
    Public Const VER_PLATFORM_WIN32s As Short = 0
    Public Const VER_PLATFORM_WIN32_WINDOWS As Short = 1
    Public Const VER_PLATFORM_WIN32_NT As Short = 2

    'Vxd version constants:
    Const MAX_MODULE_NAME32 As Short = 255
    Const MAX_MODULE_NAME32plus As Short = 256

    'CloseHandle/TerminateProcess
    Public Const PROCESS_QUERY_INFORMATION As Short = (&H400)
    Public Const PROCESS_VM_READ As Short = (&H10)
    Public Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Public Const SYNCHRONIZE As Integer = &H100000
    Public Const PROCESS_ALL_ACCESS As Integer = (&H1F0FFF)


    Private Declare Function OpenProcess Lib "kernel32.dll" (ByVal dwDesiredAccessas As Integer, ByVal bInheritHandle As Integer, ByVal dwProcId As Integer) As Integer
    Private Declare Function EnumProcesses Lib "psapi.dll" (ByRef lpidProcess As Integer, ByVal cb As Integer, ByRef cbNeeded As Integer) As Integer
    Private Declare Function GetModuleFileNameExA Lib "psapi.dll" (ByVal hProcess As Integer, ByVal hModule As Integer, ByVal ModuleName As String, ByVal nSize As Integer) As Integer
    Private Declare Function EnumProcessModules Lib "psapi.dll" (ByVal hProcess As Integer, ByRef lphModule As Integer, ByVal cb As Integer, ByRef cbNeeded As Integer) As Integer

    'Toolhelp32
    Public Declare Function CreateToolhelp32Snapshot Lib "kernel32" (ByVal dwFlags As Integer, ByVal th32ProcessID As Integer) As Integer
    Public Declare Function Process32First Lib "kernel32" (ByVal hSnapshot As Integer, ByRef lppe As PROCESSENTRY32) As Integer
    Public Declare Function Process32Next Lib "kernel32" (ByVal hSnapshot As Integer, ByRef lppe As PROCESSENTRY32) As Integer
    Public Declare Function Module32First Lib "kernel32" (ByVal hSnapshot As Integer, ByRef lpme As MODULEENTRY32) As Integer
    Public Declare Function Module32Next Lib "kernel32" (ByVal hSnapshot As Integer, ByRef lpme As MODULEENTRY32) As Integer

    Public Const TH32CS_SNAPPROCESS As Integer = &H2
    Public Const TH32CS_SNAPMODULE As Integer = &H8

    ''' <summary>
    ''' Field order and the fixed 260-character name must match the native layout, because the API
    ''' fills this structure by position.
    ''' </summary>
    Public Structure PROCESSENTRY32
        Public dwSize As Integer
        Public cntUsage As Integer
        Public th32ProcessID As Integer
        Public th32DefaultHeapID As Integer
        Public th32ModuleID As Integer
        Public cntThreads As Integer
        Public th32ParentProcessID As Integer
        Public pcPriClassBase As Integer
        Public dwFlags As Integer
        <VBFixedString(260), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)> Public szExeFile As String
    End Structure
    ''' <summary>
    ''' Same rule as PROCESSENTRY32: order and fixed string sizes must not change.
    ''' </summary>
    Public Structure MODULEENTRY32
        Public dwSize As Integer
        Public th32ModuleID As Integer
        Public th32ProcessID As Integer
        Public GlblcntUsage As Integer
        Public ProccntUsage As Integer
        Public modBaseAddr As Integer
        Public modBaseSize As Integer
        Public hModule As Integer
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=256)> Public szModule As String
        <VBFixedString(260), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)> Public szExePath As String
    End Structure

    ' GlobalMemoryStatus API Declarations
    ' ===================================
    Private Declare Sub GlobalMemoryStatus Lib "kernel32" ( ByRef lpBuffer As MEMORYSTATUS)

    Public Structure MEMORYSTATUS
        Public dwLength As Integer
        Public dwMemoryLoad As Integer
        Public dwTotalPhys As Integer
        Public dwAvailPhys As Integer
        Public dwTotalPageFile As Integer
        Public dwAvailPageFile As Integer
        Public dwTotalVirtual As Integer
        Public dwAvailVirtual As Integer
    End Structure

    ' GetSystemInfo API Declarations
    ' ==============================
    Public Structure SYSTEM_INFO
        Public dwOemID As Integer
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As Integer
        Public lpMaximumApplicationAddress As Integer
        Public dwActiveProcessorMask As Integer
        Public dwNumberOrfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public dwReserved As Integer
    End Structure

    Private Declare Sub GetSystemInfo Lib "kernel32" ( ByRef lpSystemInfo As SYSTEM_INFO)

    ' VbSysCom API Declarations
    ' =========================
    Private Declare Auto Function SysGetComputerName Lib "kernel32" Alias "GetComputerName" ( ByVal lpBuffer As String,  ByRef nSize As Integer) As Integer
    Private Declare Auto Function SysGetUserName Lib "advapi32.dll" Alias "GetUserName" ( ByVal lpBuffer As String,  ByRef nSize As Integer) As Integer

    ' Misc API Declarations
    ' =====================
    Private Declare Function CreateDCAsNull Lib "gdi32" Alias "CreateDCA" ( ByVal lpDriverName As String,  ByRef lpDeviceName As Integer,  ByRef lpOutput As Integer,  ByRef lpInitData As Integer) As Integer
    Private Declare Function DeleteDC Lib "gdi32"  ( ByVal HDC As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32"  ( ByVal HDC As Integer,  ByVal nIndex As Integer) As Integer

    Private Const BITSPIXEL As Short = 12
    Private Const PLANES As Short = 14

    ' Get BitsPerPixel on the system.
    Public Function BitsPerPixel() As Integer
        Dim hDC As Integer   ' Windows Device Context
        Dim lBitsPixel As Integer    ' First method return
        Dim lPlanes As Integer       ' Second method
        Dim lResult As Integer       ' Color Bit of system

        ' Get the Device Context
        hDC = CreateDCAsNull("DISPLAY", 0, 0, 0)

        '----------------------------------------------
        ' Determine System Colors via GetDeviceCaps API
        '----------------------------------------------
        lBitsPixel = GetDeviceCaps(hDC, BITSPIXEL)
        lPlanes = GetDeviceCaps(hDC, PLANES)

        ' Colour depth is bits per pixel times colour planes, e.g. 32 bits with 1 plane gives 32,
        ' and 8 bits with 4 planes gives 32.
        lResult = lBitsPixel * lPlanes

        ' Release the Device Context
        DeleteDC(hDC)

        BitsPerPixel = lResult

    End Function

    ' CreateTransparentOverlayObject API functions
    ' ============================================
    Private Declare Auto Function LoadLibrary Lib "kernel32" ( ByVal lpLibFileName As String) As Integer
    Private Declare Function FreeLibrary Lib "kernel32" ( ByVal hlibModule As Integer) As Integer
    Private Declare Function GetProcAddress Lib "kernel32" ( ByVal hModule As Integer,  ByVal lpProcName As String) As Integer

    Private Declare Function DllGetVersion Lib "COMCTL32" ( ByRef pdvi As DLLVERSIONINFO) As Integer

    ''' <summary>
    ''' Field order must match the native structure that DllGetVersion fills.
    ''' </summary>
    Private Structure DLLVERSIONINFO
        Dim cbSize As Integer
        Dim dwMajor As Integer
        Dim dwMinor As Integer
        Dim dwBuildNumber As Integer
        Dim dwPlatformId As Integer
    End Structure

    Private Const S_OK As Short = 0

    ' Get the major/minor/build version of the COMCTL32 DLL (Common
    ' Controls library). Common Controls version 6 includes support
    ' for alpha-channel icons, but is available only on Windows XP and
    ' and higher, and requires that the application include this manifest
    ' file alongside the application program.
    Public Function ComCtlVersion( ByRef lMajor As Integer,  ByRef lMinor As Integer, Optional ByRef lBuild As Integer = 0) As Boolean


        'Note: True Return value indicates DllGetVersion Function exists.
        Dim hComCtlModuleID As Integer, lpDllGetVersion As Integer, lReturn As Integer
        Dim udtVersionInfo As DLLVERSIONINFO

        ' The outputs are zeroed first so that a failed load or a failed version call always
        ' leaves 0 in them.
        lMajor = 0
        lMinor = 0
        lBuild = 0

        hComCtlModuleID = LoadLibrary("comctl32.dll")
        ' LoadLibrary returns 0 on failure, which this test treats as False.
        If hComCtlModuleID Then

            lReturn = 0
            lpDllGetVersion = GetProcAddress(hComCtlModuleID, "DllGetVersion")
            ' Because some DLLs might not implement this function, you
            ' must test for it explicitly. Depending on the particular
            ' DLL, the lack of a DllGetVersion function can be a useful
            ' indicator of the version.
            If lpDllGetVersion <> 0 Then
                ' cbSize must be set before the call, because DllGetVersion reads it to know which
                ' structure layout it was given; here it is five Integers, 20 bytes.
                udtVersionInfo.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(udtVersionInfo)
                lReturn = DllGetVersion(udtVersionInfo)

                If lReturn = S_OK Then
                    lMajor = udtVersionInfo.dwMajor
                    lMinor = udtVersionInfo.dwMinor
                    lBuild = udtVersionInfo.dwBuildNumber
                End If

            Else
                ' A comctl32 without DllGetVersion is reported as version 4, with minor and build
                ' left at 0.
                lMajor = 4
            End If

            ' The library is freed only after the version has been read.
            FreeLibrary(hComCtlModuleID)
            ' True means only that comctl32 loaded; if DllGetVersion fails, the version stays
            ' 0.0.0 and the result is still True.
            ComCtlVersion = True
        End If

    End Function

    ' Identify resources needed for transparent icons:
    ' -------------------------------------------------------------------------
    ' This function returns a Boolean True/False value.
    ' True indicates that alpha-channel (transparent) icons
    ' are available.
    Public Function SupportsAlphaChannel() As Boolean

        Dim mjr As Integer, mnr As Integer

        ' Alpha icons need both 32-bit colour and comctl32 6 or later; if ComCtlVersion fails, mjr
        ' stays 0 and the result is False.
        If BitsPerPixel() >= 32 Then
            ComCtlVersion(mjr, mnr)
            If mjr >= 6 Then SupportsAlphaChannel = True
        End If

    End Function


    ' Returns the name of the computer.
    Public Function GetComputerName() As String

        Dim sBuffer As String
        Dim lSize As Integer

        ' Initialize the variables.
        sBuffer = New String("#", 255)
        ' lSize is in and out: it must equal the buffer length on input, and the API overwrites it
        ' with the name length, which is not used here.
        lSize = 255

        ' Get the computer name.
        Call SysGetComputerName(sBuffer, lSize)

        ' Remove the unnecessary chr$(0)'s.
        GetComputerName = elvobex.[lib].Util.TrimNull(sBuffer)

    End Function

    ' Returns the current user name.
    Public Function GetUserName() As String

        Dim sBuffer As String
        Dim lSize As Integer

        ' Initialize the variables.
        sBuffer = New String("#", 255)
        lSize = 255

        ' Get the user name.
        Call SysGetUserName(sBuffer, lSize)

        ' Remove the unnecessary chr$(0)'s.
        GetUserName = elvobex.[lib].Util.TrimNull(sBuffer)

    End Function


    Public Function GetSystemHash() As Integer
        Dim sysinfo As SYSTEM_INFO
        Call GetSystemInfo(sysinfo)
        ' Fields that hold equal values cancel out under Xor, e.g. if page size and allocation
        ' granularity were both 4096 they add nothing. The CStr text is converted back to Integer
        ' on return, so the number is unchanged.
        GetSystemHash = CStr(sysinfo.dwActiveProcessorMask Xor _
                        sysinfo.dwAllocationGranularity Xor _
                        sysinfo.dwNumberOrfProcessors Xor _
                        sysinfo.dwOemID Xor _
                        sysinfo.dwPageSize Xor _
                        sysinfo.dwProcessorType Xor _
                        sysinfo.lpMaximumApplicationAddress Xor _
                        sysinfo.lpMinimumApplicationAddress)
    End Function


    'Purpose: Receives a Zero terminated string and returns it as a VB string
    Public Function StrZToStr( ByRef s As String) As String
        Dim z As Short

        ' InStr is 1-based and returns 0 when there is no null character.
        z = InStr(s, vbNullChar)

        If (z ) Then
            ' For "abc" followed by a null and "x", z is 4 and the result is "abc".
            StrZToStr = Left(s, z - 1)
        Else
            ' With no terminator, the whole string is returned as is.
            StrZToStr = s
        End If

    End Function

    Public Function FillProcessList95( ByRef col As Collection) As Integer
        'Rudimentary interface, must be adjusted to fit requirements
        'New platform solution. Makes snapshot of processes by using
        'TOOLHELP.DLL.
        Dim Process As PROCESSENTRY32
        Dim Module32 As MODULEENTRY32
        Dim r As Integer
        Dim hSnapshot As Integer
        Dim mSnapshot As Integer

        hSnapshot = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS, 0&)

        ' A zero handle is treated as failure: the result is 0 and col is left untouched.
        If (hSnapshot = 0) Then
            FillProcessList95 = 0
            Exit Function
        End If

        Dim ProcessCount As Short

        ' dwSize must be set before Process32First, which uses it to check the structure layout.
        Process.dwSize = System.Runtime.InteropServices.Marshal.SizeOf(Process)

        ' Go through the processlist.
        ' To keep count, add 1 to ProcessCount
        r = Process32First(hSnapshot, Process)

        ' r is shared with the module loop, which always exits with r = 0, so Process32Next below
        ' must reassign r before this test runs again.
        Do While (r)
            ' Process names go in unindented and their module names follow with four leading
            ' spaces, so each process is followed by its own modules in col.
            col.Add(StrZToStr(Process.szExeFile))
            ' Only processes are counted; module lines added to col are not.
            ProcessCount = ProcessCount + 1

            'Then make a snapshot of all modules belon-
            'ging to the process we got with our first
            'snapshot - mSnapshot is the handle to this
            'snapshot
            mSnapshot = CreateToolhelp32Snapshot(TH32CS_SNAPMODULE, Process.th32ProcessID)

            If (mSnapshot ) Then

                Module32.dwSize = System.Runtime.InteropServices.Marshal.SizeOf(Module32)

                'Get the first module - its always the one
                'that started the process
                r = Module32First(mSnapshot, Module32)

                Do While (r)
                    'Add the module name to the collection
                    col.Add("    " & StrZToStr(Module32.szModule))

                    'Get the next module
                    r = Module32Next(mSnapshot, Module32)
                Loop

            End If

            'Close the mSnapshot object
            Call WinAPI.CloseHandle(mSnapshot)

            'And get the next process to the Process variable
            r = Process32Next(hSnapshot, Process)
        Loop

        'Kết quả trả về cho hàm là số tiến trình chạy hiện tại
        WinAPI.CloseHandle(hSnapshot)
        FillProcessList95 = ProcessCount
    End Function

    ' Lấy phiên bản MDAC (MDAC=Microsoft Data Access Components Version)
    Public Function GetMDACVersion() As String
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim ret As String

        ' CurVer holds a versioned ProgID such as "ADODB.Connection.2.8".
        objRegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("ADODB.Connection\CurVer")
        If objRegKey Is Nothing Then Return ""
        ret = CStr(objRegKey.GetValue(""))
        objRegKey.Close()

        ' A missing value becomes "" through CStr, and the trimming is skipped.
        If Len(ret) > 17 Then
            ' The prefix "ADODB.Connection." is 17 characters, so "ADODB.Connection.2.8" becomes
            ' "2.8".
            ret = Microsoft.VisualBasic.Right(ret, Len(ret) - 17)
        End If
        GetMDACVersion = ret

    End Function

    ' Lấy phiên bản Jet
    Public Function GetJetVersion() As String
        Dim modName As String

        modName = ShellFolders.GetShellFolder(37, False)
        modName = System.IO.Path.Combine(modName, "msjet40.dll")

        ' A missing file returns Nothing, which the callers treat as an empty version.
        If Not System.IO.File.Exists(modName) Then Exit Function

        GetJetVersion = Util.fso.GetFileVersion(modName)
    End Function
    Public Function GetJetServicePack() As String
        ' The fifth character of the version is taken, e.g. "4.0.8618.0" gives "SP8"; an empty
        ' version gives "SP".
        GetJetServicePack = "SP" + Mid(GetJetVersion, 5, 1)
    End Function
    Public Function IsJetVersionCurrent() As Boolean
        Dim JetVersion As String
        IsJetVersionCurrent = True
        JetVersion = GetJetVersion()
        ' No Jet file counts as current.
        If Len(JetVersion) = 0 Then
            IsJetVersionCurrent = True
        Else
            Select Case CInt(Environment.OSVersion.Platform)
                Case VER_PLATFORM_WIN32_WINDOWS
                    'Phiên bản sp8 dành cho Win2000
                    IsJetVersionCurrent = JetVersion >= "4.0.8015.0"
                Case Else
                    'Các hệ điều hành khác trở lên có phiên bản mới hơn
                    IsJetVersionCurrent = JetVersion >= "4.0.8618.0"
            End Select
        End If
    End Function

    ' Lấy ra đối tượng window thỏa mãn yêu cầu được tìm  thấy đầu tiên
    Private hWndFound As IntPtr
    ''' <summary>
    ''' The search class and the result are kept in module fields because the enumeration callback
    ''' gets only lParam, which is always 0 here.
    ''' </summary>
    Private searchClass As String
    Public Function GetChildWindow( ByVal hWndParent As IntPtr,  ByVal wndClass As String) As IntPtr
        'Set global variables
        searchClass = wndClass
        hWndFound = IntPtr.Zero
        'Call EnumChildWindows
        WinAPI.EnumChildWindows(hWndParent, AddressOf WindowEnumerator2, 0)
        ' IntPtr.Zero when no window of that class was found.
        GetChildWindow = hWndFound
    End Function

    Public Function WindowEnumerator2( ByVal hwnd As IntPtr,  ByVal lParam As Integer) As Integer
        Dim cname As String
        'Get the class of the window
        cname = Util.GetWindowClass(hwnd)
        'See if it's what we're looking for
        If cname = searchClass Then
            ' Found it!
            hWndFound = hwnd
            ' Returning 0 stops EnumChildWindows, so the first match wins; EnumChildWindows visits
            ' all descendants, not only direct children.
            WindowEnumerator2 = 0
        Else
            ' Keep looking...
            WindowEnumerator2 = -1
        End If
    End Function

    Public Function IsUacActive() As Boolean
        Dim objRegKey, objRegKeyVal As Microsoft.Win32.RegistryKey
        Dim iValue As Integer
        objRegKey = Microsoft.Win32.Registry.LocalMachine
        ' A missing policy key means UAC is reported as off.
        objRegKeyVal = Util.GetRegKey(objRegKey, "Software\Microsoft\Windows\CurrentVersion\Policies\System", False, False, Nothing)
        If objRegKeyVal Is Nothing Then
            Return False
        End If

        ' A missing EnumLUA value gives 0 here, so only an exact 1 counts as active; any other
        ' value falls through and returns False.
        iValue = CInt(objRegKeyVal.GetValue("EnableLUA"))
        objRegKeyVal.Close()
        If iValue = 1 Then Return True
    End Function

    Public Declare Function GetCurrentThreadId Lib "kernel32" () As IntPtr
    Public Declare Function AttachThreadInput Lib "user32" (ByVal idAttach As Integer, ByVal idAttachTo As Integer, ByVal fAttach As Integer) As Integer

End Module
