' Resolves Windows shell folder paths, file display names and small file icons through the shell
' API. GetShellFolder passes a folder ID, with an optional create flag, to SHGetFolderPathA and
' cuts the filled buffer at the first NUL. GetDisplayName and GetAssociatedIcon call SHGetFileInfo
' from the WinAPI wrapper for existing files only. The icon path copies the shell icon into a
' managed Icon and then releases the native handle.
Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices

Public Module ShellFolders
#Region "Shell Folders CONSTANTS"

    Public Const CSIDL_ADMINTOOLS As Integer = 48
    Public Const CSIDL_COMMON_ADMINTOOLS As Integer = 47
    Public Const CSIDL_APPDATA As Integer = 26
    Public Const CSIDL_COMMON_APPDATA As Integer = 35
    Public Const CSIDL_COMMON_DOCUMENTS As Integer = 46
    Public Const CSIDL_COOKIES As Integer = 33
    Public Const CSIDL_HISTORY As Integer = 34
    Public Const CSIDL_INTERNET_CACHE As Integer = 32
    Public Const CSIDL_LOCAL_APPDATA As Integer = 28
    Public Const CSIDL_MYPICTURES As Integer = 39
    Public Const CSIDL_PERSONAL As Integer = 5
    Public Const CSIDL_PROGRAM_FILES As Integer = 38
    Public Const CSIDL_PROGRAM_FILES_COMMON As Integer = 43
    Public Const CSIDL_SYSTEM As Integer = 37
    Public Const CSIDL_WINDOWS As Integer = 36

    ''' <summary>
    ''' Flag ORed onto a folder ID to ask the shell to create the folder if it is missing.
    ''' </summary>
    Public Const CSIDL_FLAG_CREATE As Integer = &H8000

    Public Const CSIDL_ALTSTARTUP As Integer = 29
    Public Const CSIDL_BITBUCKET As Integer = 10
    Public Const CSIDL_CONTROLS As Integer = 3
    Public Const CSIDL_DESKTOP As Integer = 0
    Public Const CSIDL_DESKTOPDIRECTORY As Integer = 16
    Public Const CSIDL_FAVORITES As Integer = 6
    Public Const CSIDL_FONTS As Integer = 20
    Public Const CSIDL_INTERNET As Integer = 1
    Public Const CSIDL_DRIVES As Integer = 17
    Public Const CSIDL_NETHOOD As Integer = 19
    Public Const CSIDL_NETWORK As Integer = 18
    Public Const CSIDL_PRINTERS As Integer = 4
    Public Const CSIDL_PRINTHOOD As Integer = 27
    Public Const CSIDL_PROGRAM_FILESX86 As Integer = 42
    Public Const CSIDL_PROGRAMS As Integer = 2
    Public Const CSIDL_PROGRAM_FILES_COMMONX86 As Integer = 44
    Public Const CSIDL_RECENT As Integer = 8
    Public Const CSIDL_SENDTO As Integer = 9
    Public Const CSIDL_STARTMENU As Integer = 11
    Public Const CSIDL_STARTUP As Integer = 7
    Public Const CSIDL_SYSTEMX86 As Integer = 41
    Public Const CSIDL_TEMPLATES As Integer = 21

    Public Enum SpecialFolders As Integer
        SendTo = CSIDL_SENDTO
    End Enum

    Public Enum CSIDL As Integer
        APPDATA = CSIDL_APPDATA
    End Enum

    Public Const CSIDL_PROFILE As Integer = 40

    Public Const CSIDL_COMMON_ALTSTARTUP As Integer = 30
    Public Const CSIDL_COMMON_DESKTOPDIRECTORY As Integer = 25
    Public Const CSIDL_COMMON_FAVORITES As Integer = 31
    Public Const CSIDL_COMMON_PROGRAMS As Integer = 23
    Public Const CSIDL_COMMON_STARTMENU As Integer = 22
    Public Const CSIDL_COMMON_STARTUP As Integer = 24
    Public Const CSIDL_COMMON_TEMPLATES As Integer = 45

    Public Const CSIDL_FLAG_DONT_VERIFY As Short = &H4000S
    Public Const CSIDL_FLAG_MASK As Short = &HFF00S

#End Region

#Region "Statics"

    Private Const SHGFP_TYPE_CURRENT As Short = 0
    Private Const SHGFP_TYPE_DEFAULT As Short = 1

    Private Const S_OK As Short = 0
    Private Const S_FALSE As Short = 1
    Private Const E_INVALIDARG As Integer = -2147024809


#End Region

#Region "Declarations"
    ''' <summary>
    ''' ANSI variant of the API. The VBByRefStr marshalling lets the function write the path back
    ''' into the passed String buffer.
    ''' </summary>
    Private Declare Function SHGetFolderPath Lib "shfolder" Alias "SHGetFolderPathA" _
        (ByVal hwndOwner As Integer, _
         ByVal nFolder As Integer, _
         ByVal hToken As Integer, _
         ByVal dwFlags As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszPath As String) As Integer

    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean


#End Region


    ''' <summary>
    ''' Returns the folder path, or an empty string on any failure; the reason goes only to debug
    ''' output. Example: CSIDL_APPDATA (26) with Create gives 26 Or &amp;H8000 = 32794 as the folder
    ''' argument.
    ''' </summary>
    Public Function GetShellFolder(ByRef CSIDL As Integer, Optional ByRef Create As Boolean = False) As String
        Dim nFlags As Integer
        Dim tmp As String, nResult As Integer, strPath As String, pcsidl As Integer
        ' Buffer filled with NUL characters that the API overwrites with the path. Everything from
        ' the first remaining NUL on is padding.
        Dim sPath As String = New String(ChrW(0), 260)

        strPath = ""
        pcsidl = CSIDL

        If Create Then
            nFlags = CSIDL_FLAG_CREATE
        Else
            nFlags = 0
        End If

        nResult = SHGetFolderPath(0, pcsidl Or nFlags, 0, 0, sPath)
        Select Case nResult
            Case S_OK
                ' Keeps the text before the first NUL. For "C:\Data" followed by NULs, InStr
                ' returns 8 and Left takes 7 characters.
                tmp = Left(sPath, InStr(1, sPath, Chr(0), CompareMethod.Binary) - 1)
                strPath = tmp
            ' S_FALSE is a success code, yet the path is left empty here, just as for an error.
            Case S_FALSE
                tmp = "Folder Does Not Exist"
                Debug.WriteLine(tmp)

            Case E_INVALIDARG
                tmp = "Folder Not Valid on this OS"
                Debug.WriteLine(tmp)

            Case Else
                tmp = "Folder Not Valid on this OS"
                Debug.WriteLine(tmp)

        End Select

        GetShellFolder = strPath

    End Function

    Public Function GetDisplayName(ByVal filePath As String) As String
        Dim strDisplayName As String
        Dim result As Integer
        Dim fInfo As WinAPI.SHFILEINFO

        ' For a path that does not exist, nothing is assigned, so the function returns Nothing.
        If File.Exists(filePath) Then
            ' Appends an explicit NUL terminator before passing the path to the native call.
            filePath = filePath & vbNullChar
            result = WinAPI.SHGetFileInfo(filePath, 0, fInfo, _
                Marshal.SizeOf(fInfo), _
                WinAPI.FileInfoFlags.SHGFI_DISPLAYNAME)

            ' Removes the NUL padding from the fixed-size display-name field of the returned
            ' structure.
            strDisplayName = Util.TrimNull(fInfo.szDisplayName)
            Return strDisplayName
        End If

    End Function

    Public Function GetAssociatedIcon(ByVal filePath As String) As System.Drawing.Icon

        Dim hIcon As Integer
        Dim fInfo As WinAPI.SHFILEINFO
        Dim res As Icon

        ' As with GetDisplayName, a missing file returns Nothing instead of an icon.
        If File.Exists(filePath) Then
            filePath = filePath & vbNullChar
            hIcon = WinAPI.SHGetFileInfo(filePath, 0, fInfo, _
                System.Runtime.InteropServices.Marshal.SizeOf(fInfo), _
                WinAPI.FileInfoFlags.SHGFI_ICON Or WinAPI.FileInfoFlags.SHGFI_SHELLICONSIZE Or WinAPI.FileInfoFlags.SHGFI_SMALLICON)

            Dim ip As New IntPtr(fInfo.hIcon)
            Try
                Using tmpIcon As Icon = Icon.FromHandle(ip)
                    ' Icon.FromHandle does not own the native handle, so a clone is made; it stays
                    ' usable after the handle is destroyed below.
                    res = CType(tmpIcon.Clone(), Icon)
                End Using
            Catch ex As Exception
            Finally
                ' Releases the shell icon handle in every case, including when creating the Icon
                ' throws. The exception is swallowed, and res is then returned without having been
                ' assigned.
                If ip <> IntPtr.Zero Then DestroyIcon(ip)
            End Try
            Return res
        End If

    End Function

End Module
