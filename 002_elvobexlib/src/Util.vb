Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Reflection
Imports System.Security.Principal
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Windows.Forms

Public Module Util
    Public fso As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass()
    ''' <summary>
    ''' Both fields share offset 0, so writing one and reading the other reinterprets the same 16
    ''' bits with no overflow check. For example, -1 becomes 65535 and -32768 becomes 32768, and
    ''' back.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Private Structure SignConvertUnion
        <FieldOffset(0)> Dim myShort As Short
        <FieldOffset(0)> Dim myUShort As UShort
    End Structure

    Public Delegate Sub ParameterlessDelegate()

    Private Delegate Function S_BDelegate(ByVal s As String) As Boolean
    Private asyncFileExistsParam As String
    Private asyncFileExistsResult As Byte
    Private asyncThreadId As Int32

    Public HangingIoThreads As New List(Of System.Threading.Thread)
    Public HangingIoThreadIds As New List(Of Int32)

    Private CheckPoints As New Dictionary(Of String, Long)
    Private CheckPointsSums As New Dictionary(Of String, Long)
    Private CheckPointsCount As New Dictionary(Of String, Long)

    Public WebUtil As System.Web.HttpServerUtility

    Sub New()
        Dim oWebapp As New System.Web.HttpApplication()
        WebUtil = oWebapp.Server
    End Sub

    ''' <summary>
    ''' Converts a vb.net short to an unsigned short (by default, the conversion done by the CType functions is overflow prone
    ''' </summary>
    ''' <param name="s">A signed 16bit integer (can be negative).</param>
    ''' <returns>An unsigned 16bit integer.</returns>
    Public Function GetUnsigned(ByVal s As Short) As UShort
        Dim cu As New SignConvertUnion()
        cu.myShort = s
        Return cu.myUShort
    End Function

    ''' <summary>
    ''' Converts an unsigned short to a vb.net short (by default, the conversion done by the CType functions is overflow prone
    ''' </summary>
    ''' <param name="s">An unsigned 16bit integer.</param>
    ''' <returns>A signed 16bit integer (can be negative).</returns>
    Public Function GetSigned(ByVal s As UShort) As Short
        Dim cu As New SignConvertUnion()
        cu.myUShort = s
        Return cu.myShort
    End Function

    Public Function GetInstalledUiCultureName() As String
        Static _installedUiCultureNameInit As Boolean
        Static _installedUiCultureName As String
        If Not _installedUiCultureNameInit Then
            _installedUiCultureNameInit = True
            _installedUiCultureName = System.Globalization.CultureInfo.InstalledUICulture.Name
        End If
        If _installedUiCultureName Is Nothing Then Return ""
        Return _installedUiCultureName
    End Function

    Public Function IsBlank(ByVal s As String) As Boolean
        If s IsNot Nothing AndAlso s.Trim() <> String.Empty Then Return False
        Return True
    End Function

    Public Function RandomInt() As Integer
        Dim maxvalue, minvalue, Rng As Single
        Dim rnd_num As Integer
        maxvalue = Int32.MaxValue
        minvalue = Int32.MinValue
        Rng = 1
        rnd_num = CInt(Int((maxvalue - minvalue + Rng) * Rnd() + minvalue))
        Return rnd_num
    End Function

    Public Function CStr2(ByVal o As Object) As String
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Try
            Return CStr(o)
        Catch
            Return ""
        End Try
    End Function

    Public Function CBool2(ByVal in_lValue As Object) As Boolean
        If in_lValue Is Nothing OrElse IsDBNull(in_lValue) Then Exit Function
        Try
            CBool2 = CBool(in_lValue)
        Catch
        End Try
    End Function

    Public Function CInt2(ByVal in_lValue As Object) As Integer
        If in_lValue Is Nothing OrElse IsDBNull(in_lValue) Then Exit Function
        Try
            ' CInt rounds to even, so "2.5" gives 2. Non-numeric text, Nothing and DBNull give 0.
            CInt2 = CInt(in_lValue)
        Catch
        End Try
    End Function

    Public Function CShort2(ByVal in_lValue As Object) As Short
        If in_lValue Is Nothing OrElse IsDBNull(in_lValue) Then Exit Function
        Try
            CShort2 = CShort(in_lValue)
        Catch
        End Try
    End Function

    Public Function CDate2(ByVal value As Object) As Date
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Try
            CDate2 = CDate(value)
        Catch e As Exception
            Return Nothing
            'is conversion error, return blank
        End Try
    End Function


    ''' <summary>
    ''' Checks if the folder exists, and if not, recusively creates it from the parent.
    ''' </summary>
    ''' <param name="str_folder">The Path containing the backslash at the end.</param>
    ''' <returns>Success</returns>
    Public Function CreateFolder(ByVal str_folder As String) As Boolean
        On Error Resume Next
        Dim oFolder As New IO.DirectoryInfo(str_folder)
        ' An existing folder returns the default False; True comes only from the check after
        ' creating it. Any error falls through to that check.
        If oFolder.Exists Then Exit Function
        If Not oFolder.Parent.Exists Then
            If Not CreateFolder(oFolder.Parent.FullName) Then Exit Function
        End If
        oFolder.Create()
        Return Directory.Exists(str_folder)
    End Function

    Public Function GetHTTPResponse() As System.Web.HttpResponse
        Dim p As System.Web.UI.Page = AppServices.GetCurrentWebPage()
        If p Is Nothing Then Exit Function
        Return p.Response
    End Function

    Public Function MaskJavaScriptCharacters(ByVal prompt As String) As String
        prompt = Replace(prompt, """", "\""")
        prompt = Replace(prompt, vbCrLf, "\n\f")
        Return prompt
    End Function

    ''' <summary>
    ''' Truncates a String at the first null-character
    ''' </summary>
    ''' <param name="item">The string ByRef</param>
    ''' <returns>A string without a possible null character at the end</returns>
    Public Function TrimNull(ByRef item As String) As String
        Dim pos As Short
        ' InStr is 1-based: "abc" & vbNullChar & "x" gives 4 and returns "abc".
        pos = CShort(InStr(item, vbNullChar))
        If pos Then
            TrimNull = Left$(item, pos - 1)
        Else
            TrimNull = item
        End If
    End Function

    ''' <summary>
    ''' Compares two dot-separated version number strings and returns true if vs1 is less than vs2
    ''' </summary>
    ''' <param name="vs1">The first version number string, e.g. 2.0.12</param>
    ''' <param name="vs2">The second version number string, e.g. 2.0.13</param>
    Public Function VerLessThan(ByVal vs1 As String, ByVal vs2 As String) As Boolean
        Dim I As Short
        Dim max_i As Short
        Dim verArr1() As String
        Dim verArr2() As String
        Dim length1 As Boolean
        verArr1 = Split(vs1, ".")
        verArr2 = Split(vs2, ".")
        ' The loop covers only the parts both strings have. When those are equal, the string with
        ' fewer parts counts as lower, so "2.0" is less than "2.0.1" and also less than "2.0.0".
        ' Val turns non-numeric parts into 0.
        length1 = UBound(verArr1) < UBound(verArr2)
        If length1 Then
            max_i = CShort(UBound(verArr1))
        Else
            max_i = CShort(UBound(verArr2))
        End If
        For I = 0 To max_i
            If Val(verArr1(I)) < Val(verArr2(I)) Then
                Return True
            ElseIf Val(verArr1(I)) > Val(verArr2(I)) Then
                Return False
            End If
        Next
        Return length1

    End Function

    Public Sub mm_WindowLock()
    End Sub

    Public Sub mm_WindowUnlock()
    End Sub

    Function PressMouseLButton(ByVal hwnd As IntPtr, ByVal x As Short, ByVal Y As Short) As Object
        Dim l As Long
        ' x goes in the low 16 bits and y in the high 16 bits, so x = 10, y = 20 gives 1310730.
        l = x + Y * 65536
        Call WinAPI.SendMouseMessage(hwnd, &H201, 1, CInt(l))
        Call WinAPI.SendMouseMessage(hwnd, &H202, 1, CInt(l))
    End Function

    Public Sub CenterVertically(ByRef ctrl As Control, ByRef frame As Control, Optional ByRef ContainedControl As Object = False)
        If ContainedControl Then
            ' When contained, Top is relative to the frame's client area; otherwise frame.Top is
            ' added. For example, a frame 100 high and a control 20 high give 40.
            ctrl.Top = CInt(TwipsToPixelsY((PixelsToTwipsY(frame.Height) - PixelsToTwipsY(ctrl.Height)) / 2))
        Else
            ctrl.Top = CInt(TwipsToPixelsY((PixelsToTwipsY(frame.Height) - PixelsToTwipsY(ctrl.Height)) / 2 + PixelsToTwipsY(frame.Top)))
        End If
    End Sub

    ''' <summary>
    ''' Normalizes a path to its lower-case long form and, where possible, its UNC representation
    ''' </summary>
    ''' <param name="path">The path to normalize</param>
    ''' <returns>The normalized path</returns>
    Public Function NormalizePathUNC(ByVal path As String) As String
        Try
            If String.IsNullOrEmpty(path) Then Return Nothing
            ' The path is lower-cased first, so the result is lower-case even without a UNC form.
            ' Nothing or "" gives Nothing, and any exception gives the lower-cased input.
            path = path.ToLower()

            Dim s As String = NormalizePath(path)
            If Not String.IsNullOrEmpty(s) Then
                Dim uncPath As String = GetUNCPath(s)
                If Not String.IsNullOrEmpty(uncPath) Then
                    s = uncPath
                End If
                Return s
            End If
            Return path
        Catch ex As Exception
            Return path
        End Try

    End Function

    ''' <summary>
    ''' Returns an UNC-Path of a drive-letter-based path.
    ''' </summary>
    ''' <param name="path">Drive-based path to be transformed</param>
    ''' <returns>An UNC-Representation of a drive-based path.</returns>
    ''' <remarks>May require several seconds runtime on first call (UNC translation is expensive).</remarks>
    Public Function GetUNCPath(ByVal path As String) As String
        Static fso As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass()
        Static memDict As New System.Collections.Specialized.StringDictionary()

        If path Is Nothing Then Return Nothing
        If path = "" Then Return ""

        'Do not transform already transformed paths
        If Left(path, 2) = "\\" Then Return path.TrimEnd("\"c)

        Static lastPath As String
        Static lastReturnValue As String

        'Lets make sure we don't waste too much time
        If lastPath = path Then Return lastReturnValue

        Dim driveLetter As String
        ' A bare "c:" gets no drive letter here and is never stored in memDict.
        If path.Length > 2 AndAlso path.Substring(1, 1) = ":" Then
            driveLetter = path.Substring(0, 1).ToLower()
        End If

        Dim drv As Scripting.Drive
        Dim uncPath As String
        'Do not perform long running operations unless necessary
        If driveLetter <> "" AndAlso memDict.ContainsKey(driveLetter) Then
            uncPath = memDict(driveLetter)
        Else
            Try
                drv = fso.GetDrive(fso.GetDriveName(path))
                uncPath = drv.ShareName
            Catch ex As Exception
                'Drive-letter does not exist probably
            End Try
            If driveLetter <> "" Then
                ' Failed lookups are stored too, with an empty share name. A drive letter mapped
                ' later keeps resolving to the plain path for the rest of the process.
                memDict.Add(driveLetter, uncPath)
            End If
        End If

        If uncPath <> "" Then
            ' For example, with x: shared as \\srv\share, "x:\data\a" becomes
            ' "\\srv\share\data\a".
            uncPath = Util.ConcatPaths(uncPath, path.Substring(2, path.Length - 2))
        Else
            uncPath = path
        End If

        lastPath = path
        lastReturnValue = uncPath
        Return uncPath
    End Function

    Friend Sub FinalizeObjects()
        ' Collect queues unreachable objects with finalizers, and waiting lets those finalizers
        ' run. Their memory is reclaimed only by a later collection.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    Public Sub BringWindowToFront(ByVal windowHandle As IntPtr)
        ' A zero insert-after handle puts the window on top. NOSIZE and NOMOVE make the zero
        ' coordinates ignored, and ASYNCWINDOWPOS avoids blocking on another thread's window.
        WinAPI.SetWindowPos(windowHandle, System.IntPtr.Zero, 0, 0, 0, 0, WinAPI.SwpEnum.SWP_ASYNCWINDOWPOS Or WinAPI.SwpEnum.SWP_SHOWWINDOW Or WinAPI.SwpEnum.SWP_NOSIZE Or WinAPI.SwpEnum.SWP_NOMOVE Or WinAPI.SwpEnum.SWP_NOOWNERZORDER)
    End Sub

    Public Function GetWindowTitle(ByVal hWnd As IntPtr) As String
        ' Allocate correct string length first
        Dim length As Integer = WinAPI.GetWindowTextLength(hWnd)
        If length < 255 Then length = 255
        Dim sb As New System.Text.StringBuilder(length)
        WinAPI.GetWindowText(hWnd, sb, length)
        Return sb.ToString()
    End Function

    Public Function GetWindowClass(ByVal hWnd As IntPtr) As String
        Dim sb As New System.Text.StringBuilder(255)
        WinAPI.GetClassName(hWnd, sb, 255)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The unsigned tick count is widened to Long, so values above Int32.MaxValue, after about 24.8
    ''' days of uptime, stay positive. It still wraps to 0 after about 49.7 days, and a difference
    ''' taken across the wrap is negative.
    ''' </summary>
    Public Function GetTickCount() As Long
        Return Long.Parse(WinAPI.GetTickCountUInt32.ToString)
    End Function

    ''' <summary>
    ''' Replaces multiple tabs to one, newlines/CR/CRLF/LFCR to one space, resolves duplicate spaces to one and applies Trim at the end
    ''' </summary>
    Public Function NormalizeWhiteSpace(ByVal s As String) As String
        If s Is Nothing Then Return ""
        ' Trim runs first, so breaks at either end vanish. Two-character breaks are replaced
        ' before single ones so each yields one space.
        Dim s2 As String = s.Trim()
        s2 = s2.Replace(vbCrLf, " ")
        s2 = s2.Replace(vbLf & vbCr, " ")
        s2 = s2.Replace(vbLf, " ")
        s2 = s2.Replace(vbCr, " ")
        s2 = s2.Replace(vbTab, " ")
        Dim dst As String
        Do
            ' Each pass halves runs of spaces until nothing changes: four spaces become two, then
            ' one.
            dst = s2
            s2 = s2.Replace("  ", " ")
        Loop Until (s2.Equals(dst))
        Return dst
    End Function

    Public Function TrimToSize(ByVal s As String, ByVal length As Integer) As String
        If s Is Nothing Then Return ""
        If s.Length <= length Then Return s
        s = s.Substring(0, length)
        Dim lastBlankPos = s.LastIndexOf(" "c)
        ' A cut at the last blank is used only when that blank is at least 10 characters before
        ' the limit; otherwise the text is hard-cut with "...". For example, with length 20, a
        ' last blank at index 8 keeps 8 characters, while one at index 15 gives 17 characters plus
        ' "...".
        If lastBlankPos < 0 OrElse (length - lastBlankPos) < 10 Then
            s = s.Substring(0, length - 3) & "..."
        Else
            s = s.Substring(0, lastBlankPos)
        End If
        Return s
    End Function

    Public Function ReadFromIniFile(ByVal filePath As String, ByVal key As String, ByVal defaultValue As Object, Optional ByVal section As String = "General") As Object
        Dim Value As String
        Dim returnString As New String(Chr(0), 255)
        Value = ""
        ' The buffer holds 255 characters, so longer values come back cut. An empty value in the
        ' file is treated like a missing key.
        Call WinAPI.GetPrivateProfileString(section, key, Value, returnString, Len(returnString), filePath)
        'get rid of any unwanted null characters
        returnString = TrimNull(returnString)
        Dim returnValue As Object
        ' The type of defaultValue picks the result type. A String default returns text; any other
        ' default returns CInt of the stored text, which throws for non-numeric content.
        If TypeOf defaultValue Is String Then
            'return string
            returnValue = returnString
            If returnString = "" Then
                returnValue = defaultValue
            Else
                returnValue = returnString
            End If
        Else
            If returnString = "" Then
                returnValue = CInt(defaultValue)
            Else
                returnValue = CInt(returnString)
            End If
        End If
        ReadFromIniFile = returnValue
    End Function

    ''' <summary>
    ''' Replaces short path segments with their long names, e.g. PROGRA~1 with Program Files.
    ''' </summary>
    ''' <param name="path">Path to be normalized.</param>
    ''' <returns>Normalized Path</returns>
    Public Function NormalizePath(ByVal path As String) As String
        Dim i As Integer
        Dim pathArr() As String
        Dim pathTemp As String
        Dim relativePart As String
        Dim longPart As String
        path = path.TrimEnd("\"c)
        Dim pathLong As String = path
        Try
            ' Only drive-letter paths are expanded. Other paths come back with trailing
            ' backslashes removed.
            If Mid(path, 2, 1) = ":" Then
                relativePart = Left(path, 2)
                pathArr = Split(Right(path, Len(path) - 2), "\")
                ' Element 0 is skipped because the part after the drive starts with a backslash
                ' and splits into a leading empty string. Dir gives the entry's long name, or ""
                ' when it is not found, in which case the segment is kept as written.
                For i = LBound(pathArr) + 1 To UBound(pathArr)
                    longPart = Dir(relativePart + "\" + pathArr(i), FileAttribute.Directory + FileAttribute.Hidden + FileAttribute.System)

                    If longPart = "" Then
                        relativePart = relativePart + "\" + pathArr(i)
                    Else
                        relativePart = relativePart + "\" + longPart
                    End If
                Next
                Return relativePart
            End If
        Catch ex As Exception
            'this is a best effort function and may fail -- but also, it should not fail
        End Try
        Return pathLong
    End Function

    Public Function ConcatPaths(ByVal path1 As String, ByVal path2 As String) As String
        If String.IsNullOrEmpty(path1) Then Return path2
        If String.IsNullOrEmpty(path2) Then Return path1
        ' Exactly one backslash joins the parts, so "a\" and "\b" give "a\b".
        Return path1.TrimEnd("\"c) & "\" & path2.TrimStart("\"c)
    End Function

    Public Function GetRelativePath(ByVal absolutePath As String, ByVal rootPath As String) As String


        ' Mapped-drive and UNC forms compare equal, and the prefix test ignores case. Paths
        ' outside rootPath give Nothing. The part left is relative, without a leading separator of
        ' either kind.
        absolutePath = GetUNCPath(absolutePath)
        rootPath = GetUNCPath(rootPath)

        If rootPath.Length > absolutePath.Length Then Return Nothing

        Dim pathBasePart As String = absolutePath.Substring(0, rootPath.Length)
        If String.Compare(rootPath, pathBasePart, True) <> 0 Then Return Nothing

        Return absolutePath.Substring(rootPath.Length, absolutePath.Length - rootPath.Length).TrimStart("\"c, "/"c)
    End Function


    ''' <summary>
    ''' <para>Moves a file or folder to the recycle bin, preserving the possibility to move it back.</para>
    ''' <para>Use this wrapper function to avoid unwanted deletion of files -- possibly with your business data on it.</para>
    ''' </summary>
    Public Function UndoableDeleteFile(ByVal path As String, ByVal undoable As Boolean, Optional ByVal suppressUi As Boolean = True) As Boolean
        ' A path that is neither file nor folder returns False without calling the shell. Any
        ' non-zero result also counts as failure.
        If Not File.Exists(path) AndAlso Not Directory.Exists(path) Then Exit Function

        Dim op As New WinAPI.SHFILEOPSTRUCT
        op.wFunc = WinAPI.WFuncEnum.FO_DELETE
        ' SHFileOperation reads pFrom as a null-separated list ending in a double null. The
        ' appended vbNullChar ends the single entry.
        op.pFrom = path + vbNullChar
        op.pTo = vbNullChar
        op.fFlags = WinAPI.FoFlagsEnum.FOF_NOCONFIRMATION
        If undoable Then op.fFlags = op.fFlags Or WinAPI.FoFlagsEnum.FOF_ALLOWUNDO
        If suppressUi Then op.fFlags = op.fFlags Or WinAPI.FoFlagsEnum.FOF_SILENT

        Try
            Return (WinAPI.SHFileOperation(op) = 0)
        Catch e As Exception
            AppServices.MsgBox2(Nothing, e.Message, vbOKOnly, Nothing)
            Return False
        End Try

    End Function

    Public Function CheckJolietCompatible(ByVal s As String) As Boolean
        If String.IsNullOrEmpty(s) Then Return False
        ' Each segment may hold at most 64 characters; empty segments are ignored.
        For Each part As String In s.Split("\"c)
            If Not String.IsNullOrEmpty(part) AndAlso part.Length > 64 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Replaces all non-filesystem-compliant characters with underscores and cuts off the string if it containes multiple unrecognized characters.
    ''' </summary>
    ''' <param name="s">String to be verified.</param>
    ''' <param name="containsSuffix">Flag if the string contains a (file-)suffix. Affects length-calculation for truncation.</param>
    Public Function MakeStringFileSystemCompatible(ByVal s As String, ByVal containsSuffix As Boolean) As String
        If s Is Nothing Then Return Nothing
        Dim maxLen As Int32
        Dim oldLen As Int32 = -1

        s = s.Replace("\", "_")
        s = s.Replace("/", "_")
        s = s.Replace(":", "_")
        s = s.Replace("*", "_")
        s = s.Replace("?", "_")
        s = s.Replace("""", "_")
        s = s.Replace(">", "_")
        s = s.Replace("<", "_")
        s = s.Replace(">", "_")
        s = s.Replace("|", "_")
        ' "@" becomes "_at_" before the collapse below. Only CR+LF pairs become spaces; a lone CR
        ' or LF is kept.
        s = s.Replace("@", "_at_")
        s = s.Replace(vbTab, " ")
        s = s.Replace(vbCrLf, " ")

        Dim old As String = s
        Do
            ' Repeated underscores collapse to one, including those made above, so "a::b" becomes
            ' "a_b".
            s = s.Replace("__", "_")
            If s = old Then Exit Do
            old = s
        Loop

        ' With a suffix, only the part before the last dot is shortened, so the extension
        ' survives. The limit is 64 with a suffix and 59 without.
        If containsSuffix Then
            oldLen = s.LastIndexOf(".")
            maxLen = 64
        Else
            maxLen = 59
        End If
        If oldLen = -1 Then oldLen = s.Length

        If s.Length > maxLen Then
            Dim newLen As Int32 = oldLen - (s.Length - maxLen)
            ' When the part before the dot is shorter than the overflow, the whole string is
            ' shortened and the extension is dropped.
            If newLen < 0 Then
                oldLen = s.Length
                newLen = oldLen - (s.Length - maxLen)
            End If
            ' For example, 70 characters with the last dot at 66 give newLen 60, so the first 59
            ' characters plus ".txt" remain, 63 in all. Without a suffix, 70 characters keep the
            ' first 58.
            s = s.Substring(0, newLen - 1) & s.Substring(oldLen, s.Length - oldLen)
        End If

        Return s
    End Function

    Public Function IsValidFileName(ByVal fileName As String, Optional showError As Boolean = False) As Boolean
        If fileName Is Nothing Then Exit Function
        If fileName.Equals("") Then Exit Function
        Dim invalidCharz() As Char = System.IO.Path.GetInvalidFileNameChars()
        For Each c As Char In invalidCharz
            If fileName.IndexOf(c) <> -1 Then
                If showError Then
                    Try
                        AppServices.MsgBox2(Nothing, languages.Languages.GetString("InvalidNameMsg") + ": """ + c + """" + vbCrLf + languages.Languages.GetString("PleaseChange"), MsgBoxStyle.Critical, Nothing)
                    Catch
                        AppServices.MsgBox2(Nothing, languages.Languages.GetString("InvalidNameMsg") + "." + vbCrLf + languages.Languages.GetString("PleaseChange"), MsgBoxStyle.Critical, Nothing)
                    End Try
                End If
                Return False
            End If
        Next
        Return True
    End Function

    Public Function AbbreviateCenter(ByVal s As String, ByVal len As String) As String
        Dim in_iLength As Integer = CInt(len)
        Dim iLength1 As Integer = CInt(len / 2)
        Dim sAbbr As String = "..."
        Dim iLengthRest As Integer = in_iLength - iLength1 - sAbbr.Length
        If s.Length > in_iLength Then
            ' len is converted with CInt, and len / 2 uses banker's rounding. So "9" keeps 4
            ' leading and 2 trailing characters around "...", 9 in all, and "10" keeps 5 and 2.
            s = s.Substring(0, iLength1) & sAbbr & s.Substring(s.Length - iLengthRest, iLengthRest)
        End If
        Return s
    End Function

    Public Function Abbreviate(ByVal s As String, ByVal len As String) As String
        Dim in_iLength As Integer = CInt(len)
        Dim sAbbr As String = "..."
        Dim iLength As Integer = in_iLength - sAbbr.Length
        If s.Length > in_iLength Then
            ' For example, len "10" keeps 7 characters plus "...".
            s = s.Substring(0, iLength) & sAbbr
        End If
        Return s
    End Function


    ' Pass the handle to the window you want to activate
    Sub bringToFront(ByVal hwnd As IntPtr)
        ' Declare a new placement variable and assign the correct length
        Dim placement As New WinAPI.WINDOWPLACEMENT
        placement.length = System.Runtime.InteropServices.Marshal.SizeOf(placement)

        ' Fill the placement variable. This function works for both normal
        ' and multiple-document interface (MDI) windows
        WinAPI.GetWindowPlacement(hwnd, placement)

        If placement.showCmd = WinAPI.MinEnum.SW_SHOWMINIMIZED Then
            ' The window is minimized so restore it
            WinAPI.ShowWindow(hwnd, WinAPI.ShowWindowEnum.Restore)
        ElseIf placement.showCmd = WinAPI.MinEnum.SW_SHOWMAXIMIZED Then
            ' The window is maximized so bring it to the front
            WinAPI.ShowWindow(hwnd, WinAPI.ShowWindowEnum.ShowMaximized)
        Else
            ' The window is in another state so restore it
            WinAPI.ShowWindow(hwnd, WinAPI.ShowWindowEnum.Restore)
        End If

        ' Activate the window (and bring it to the front)
        WinAPI.BringWindowToTop(hwnd)

    End Sub

    ''' <summary>
    ''' If the foreground window is minimized, restores it and brings it to front.
    ''' </summary>
    Public Function EnsureActiveWindowNotMinimized()
        'If we're taking the focus, bring the foreground window 
        'to it's regular size (i.e. not minimized to the task bar)
        bringToFront(WinAPI.GetForegroundWindow())
    End Function

    Public Function CreateFileRegExp(ByVal filePattern As String) As System.Text.RegularExpressions.Regex
        Dim regEx As String = filePattern
        If regEx Is Nothing Then Exit Function

        regEx = System.Text.RegularExpressions.Regex.Escape(regEx)
        ' Escaping first means only * and ? act as wildcards. ";" is not escaped and separates
        ' alternatives, so "*.txt;*.doc" becomes "((.*\.txt)|(.*\.doc))". The pattern is
        ' unanchored, so a match anywhere in the name counts.
        regEx = regEx.Replace("\*", ".*")
        regEx = regEx.Replace("\?", ".")
        If regEx.Contains(";") Then
            regEx = "((" & regEx.Replace(";", ")|(") & "))"
        End If
        Try
            Return New System.Text.RegularExpressions.Regex(regEx, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns e.g. C: or \\machinename\sharename from file path c:\windows or \\machinename\sharename\subfolder
    ''' </summary>
    Public Function GetDriveString(ByVal filePath As String) As String
        ' filePath needs at least two characters; a shorter one throws uncaught.
        If filePath.Substring(1, 1) = ":" Then
            Return filePath.Substring(0, 2)
        ElseIf filePath.StartsWith("\\") Then
            Dim parts As Object = filePath.Substring(2).Split("\"c)
            Try
                ' "\\m\s\sub" gives "\\m\s". A UNC path without a share name throws here and
                ' returns Nothing.
                Return "\\" & parts(0).ToString() & "\" & parts(1)
            Catch ex As Exception
                Exit Function
            End Try
        End If
    End Function

    'This function will be sync if the volume does not exist, but async
    'if the volume exists because System.IO.Directory.Exists literally
    'hangs if the UNC-Path is not reachable.
    Public Function AsyncFolderExists_old(ByVal filePath As String) As Boolean
        Dim ar As IAsyncResult
        Dim d As New S_BDelegate(AddressOf System.IO.Directory.Exists)
        ar = d.BeginInvoke(filePath, Nothing, Nothing)
        ar.AsyncWaitHandle.WaitOne(500, False)
        If ar.IsCompleted Then
            Return d.EndInvoke(ar)
        Else
            Return False
        End If
    End Function

    Private Sub AsyncFolderExistsThreadStart(ByVal params As Object)
        ' The thread id is published before Directory.Exists, so the caller can record it even if
        ' that call never returns.
        Thread.VolatileWrite(asyncThreadId, CInt(SystemInfo.GetCurrentThreadId()))
        Dim filePath As String = CStr(params)
        Dim res As Boolean = System.IO.Directory.Exists(filePath)
        ' The result and thread id are shared module fields, so each call reads whatever the most
        ' recent worker wrote.
        System.Threading.Thread.VolatileWrite(asyncFileExistsResult, res)
    End Sub

    Public Function AsyncFolderExists(ByVal filePath As String) As Boolean
        Dim t As New Threading.Thread(AddressOf AsyncFolderExistsThreadStart)
        ' Background, so a hung worker does not keep the process alive.
        t.IsBackground = True
        t.Start(filePath)
        ' Waits at most 500 ms. A worker still blocked then keeps running, is recorded in
        ' HangingIoThreads, and the answer is False.
        t.Join(500)

        If t.ThreadState = System.Threading.ThreadState.Stopped Then
            Return CBool(Thread.VolatileRead(asyncFileExistsResult))
        Else
            HangingIoThreads.Add(t)
            Dim tid As Int32 = Thread.VolatileRead(asyncThreadId)
            HangingIoThreadIds.Add(tid)
            Return False
        End If
    End Function

    Public Sub KillHangingIoThreads()

    End Sub

    ''' <summary>
    ''' Asynchronous version of Scripting.FileSystemObject.FileExists() to avoid system hangs
    ''' </summary>
    Public Function AsyncFileOrFolderExists(ByVal filePath As String) As Boolean
        Dim driveletter As String = GetDriveString(filePath)
        If driveletter Is Nothing Then Exit Function

        Dim ar As IAsyncResult
        Dim d As New S_BDelegate(AddressOf System.IO.Directory.Exists)
        ' Only the drive root or share is probed with the 500 ms timeout. Once it answers, the
        ' file and folder checks below run synchronously.
        ar = d.BeginInvoke(driveletter, Nothing, Nothing)
        ar.AsyncWaitHandle.WaitOne(500, False)
        If ar.IsCompleted Then
            If d.EndInvoke(ar) Then
                If System.IO.File.Exists(filePath) Then
                    Return True
                Else
                    Return IO.Directory.Exists(filePath)
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Function GetFreeFolderName(ByVal intendedPath As String, Optional ByVal acceptZipFolder As Boolean = False) As String
        Dim iterativeName As Int32

        Dim rawName As String = System.IO.Path.GetFileName(intendedPath)
        Dim dirName As String = System.IO.Path.GetDirectoryName(intendedPath)
        Dim path As String = intendedPath

        While System.IO.Directory.Exists(path) OrElse (acceptZipFolder AndAlso System.IO.File.Exists(path & ".zip"))
            iterativeName += 1
            ' Numbers are appended to the original name, not accumulated: "report-1", then
            ' "report-2". With acceptZipFolder, a name whose ".zip" file exists is skipped too.
            path = System.IO.Path.Combine(dirName, rawName & "-" & iterativeName)
        End While

        Return path

    End Function

    Public Function GetFreeFileName(ByVal intendedPath As String) As String
        Dim i As Int32

        Dim f As New System.IO.FileInfo(intendedPath)
        Dim iterativeExtension As String = f.Extension
        Dim iterativeBaseName As String = Microsoft.VisualBasic.Left(intendedPath, intendedPath.Length - iterativeExtension.Length)

        While f.Exists
            i += 1
            ' The number goes before the extension: "a.txt", then "a-1.txt", then "a-2.txt".
            f = New System.IO.FileInfo(iterativeBaseName & "-" & i & iterativeExtension)
        End While

        Return f.FullName
    End Function


    Public Function RemoveNonCharacters(ByVal s As String) As String
        ' Letters, digits, underscores and dots are kept. Every other character becomes a space
        ' and runs collapse, so "a,b;;c" becomes "a b c". Outer spaces remain.
        s = Regex.Replace(s, "[^\w\.]", " ")
        s = Regex.Replace(s, "( )+", " ")

        Return s
    End Function

    Public Function HexStringToByteArray(ByVal hexString As String) As Byte()
        Dim bytes As New List(Of Byte)

        ' Two hex digits make one byte, so "0aff" gives {10, 255}. An odd length throws on the
        ' last Substring.
        For i As Integer = 0 To hexString.Length - 1 Step 2
            bytes.Add(Byte.Parse(hexString.Substring(i, 2), System.Globalization.NumberStyles.HexNumber))
        Next
        Return bytes.ToArray()
    End Function


    Public Sub TakeTime(ByVal l As Long, ByVal name As String)
        Debug.Print(name + ": " + CStr(Util.GetTickCount() - l))
    End Sub

    Public Function SetDoubleBuffer(ByVal ctrl As Control, ByVal enable As Boolean) As Boolean

        If ctrl Is Nothing OrElse Not ctrl.IsHandleCreated Then
            Return False
        End If

        Dim exstyle As Integer
        exstyle = CInt(WinAPI.GetWindowLong(ctrl.Handle, WinAPI.GwlEnum.EXSTYLE))
        If (enable) Then
            WinAPI.SetWindowLong(ctrl.Handle, WinAPI.GwlEnum.EXSTYLE, CType(exstyle Or WinAPI.ExstyleEnum.WS_EX_COMPOSITED, IntPtr))
        Else
            ctrl.Refresh()
            WinAPI.SetWindowLong(ctrl.Handle, WinAPI.GwlEnum.EXSTYLE, CType(exstyle And Not WinAPI.ExstyleEnum.WS_EX_COMPOSITED, IntPtr))
        End If
        Return True
    End Function


    ''' <summary>
    ''' Marks the end of the interval of one checkpoint and the beginning of a subsequent or parallel checkpoint interval
    ''' </summary>
    ''' <param name="a">Last checkpoint. Null if parallel interval is to be marked.</param>
    ''' <param name="b">Current marker. Null if end of interval is to be marked without re-beginning.</param>
    Public Sub CheckPoint(ByVal a As String, ByVal b As String)
        Dim t As Long = Util.GetTickCount()

        If a IsNot Nothing AndAlso Not CheckPoints.ContainsKey(a) Then
            CheckPoints.Add(a, t)
            CheckPointsSums.Add(a, 0)
            CheckPointsCount.Add(a, 0)
        End If

        If b IsNot Nothing AndAlso Not CheckPoints.ContainsKey(b) Then
            CheckPoints.Add(b, t)
            CheckPointsSums.Add(b, 0)
            CheckPointsCount.Add(b, 0)
        End If

        If a IsNot Nothing Then
            ' For example, CheckPoint(Nothing, "load") at tick 1000 starts and counts an interval,
            ' and CheckPoint("load", Nothing) at 1250 adds 250. A name first seen as a adds 0.
            Dim i As Long = t - CheckPoints(a)
            Dim j As Long = CheckPointsSums(a) + i
            CheckPointsSums(a) = j
        End If

        If b IsNot Nothing Then
            ' The clock is read again rather than reusing t, so time spent in this Sub is not
            ' charged to b.
            CheckPoints(b) = Util.GetTickCount()
            CheckPointsCount(b) += 1
        End If

    End Sub

    Public Sub PrintCheckPoint(ByVal cp As String)
        If Not CheckPointsSums.ContainsKey(cp) Then
            Debug.Print(cp + ": TIME NOT TAKEN")
            Exit Sub
        End If
        Dim av As Integer
        Dim ct As Integer = CheckPointsCount(cp)
        Dim sm As Integer = CheckPointsSums(cp)
        ' The average is summed ms divided by the number of starts, rounded by CInt. The entries
        ' are removed afterwards, so the name starts a new series.
        If ct > 0 Then av = CInt(sm / ct)
        Debug.Print(cp & ": " & CheckPointsSums(cp) & "ms  (" & ct & "*" & av & "ms)")

        CheckPointsCount.Remove(cp)
        CheckPointsSums.Remove(cp)
        CheckPoints.Remove(cp)
    End Sub


    Public Function GetActiveControl(ByVal ctrl As ContainerControl) As Control
        Dim activeControl As Control
        activeControl = ctrl.ActiveControl
        If TypeOf activeControl Is ContainerControl Then
            Return GetActiveControl(CType(activeControl, ContainerControl))
        Else
            Return activeControl
        End If
    End Function

    Public Sub SetInputFocus(ByVal ctrl As Control)
        If ctrl.Parent IsNot Nothing Then
            If Not TypeOf ctrl.Parent Is Form Then
                SetInputFocus(ctrl.Parent)
            End If
            Dim c As ContainerControl = TryCast(ctrl, ContainerControl)
            If c IsNot Nothing Then
                Try
                    c.ActiveControl = ctrl
                Catch ex As Exception
                    'e.g. memberclick data grid
                End Try
            End If
        End If
        ctrl.Focus()
        Debug.Print(TypeName(ctrl) & ": CanHaveFocus=" & ctrl.CanFocus & ", Focused=" & ctrl.Focused)
    End Sub

    Public Function CreateHtmlLink(ByVal target As String, ByVal description As String)
        ' Only the description is HTML-encoded; target is inserted as given.
        description = WebUtil.HtmlEncode(description)
        Return "<a href=""" + target + """>" + description + "</a>"
    End Function


    Public Function CreateRtfLink(ByVal target As String, ByVal description As String) As String
        Dim s As String
        ' This is an RTF HYPERLINK field: fldinst holds the target, and fldrslt holds the visible
        ' text, underlined in colour table entry 1.
        s = "{\field{\*\fldinst{HYPERLINK ""[[Target]]""}}{\fldrslt{\cf1\ul [[Descr]]}}}"
        s = Replace(s, "[[Target]]", MaskRTF(target))
        s = Replace(s, "[[Descr]]", MaskRTF(description))
        Return s
    End Function

    Private Function MaskRTF(ByVal s As String)
        ' Backslashes must be escaped first; otherwise those added before braces would be doubled
        ' again.
        s = Replace(s, "\", "\\")
        s = Replace(s, "{", "\{")
        s = Replace(s, "}", "\}")
        Return s
    End Function

    Public Function CompareFiles(ByVal path1 As String, ByVal path2 As String) As Boolean
        Try
            Const bufferSize As Long = 16384
            Dim buf1(bufferSize - 1) As Byte, buf2(bufferSize - 1) As Byte
            Dim Size1 As Integer, Size2 As Integer
            Dim filei1 As IO.FileStream, filei2 As IO.FileStream
            filei1 = New IO.FileStream(path1, IO.FileMode.Open, IO.FileAccess.Read)
            filei2 = New IO.FileStream(path2, IO.FileMode.Open, IO.FileAccess.Read)
            Try
                ' The lengths are held as Integer, so a length that does not fit throws. That
                ' error, and any open or read failure, returns False.
                Dim x1 As Integer = filei1.Length
                Dim x2 As Integer = filei2.Length

                If x1 <> x2 Then Return False

                ' One read more than the number of full buffers. For example, 40000 bytes gives
                ' Truncate(2.44) + 1 = 3 reads, and 32768 bytes also gives 3, the last reading 0
                ' bytes from both files.
                Dim iterationCount As Integer = Math.Truncate(x1 / bufferSize) + 1

                For i As Integer = 1 To iterationCount
                    Size1 = filei1.Read(buf1, 0, bufferSize)
                    Size2 = filei2.Read(buf2, 0, bufferSize)
                    If Size1 > bufferSize Or Size2 > bufferSize Then
                        Return False
                    End If
                    If Size1 <> Size2 Then
                        Return False
                    End If
                    For j As Integer = 0 To Size1 - 1
                        If Not buf1(j) = buf2(j) Then Return False
                    Next
                Next

                Return True
            Finally
                filei1.Close()
                filei2.Close()
            End Try
        Catch ex As Exception
            Return False
        Finally
            System.GC.Collect()
        End Try
    End Function

    Public Function PlainText2HTML(ByVal plainText As String) As String
        If plainText = "" Then Return ""
        plainText = Web.HttpUtility.HtmlEncode(plainText)
        ' Encoding first keeps the added <p> tags as markup. CR is removed after splitting on LF,
        ' so CR+LF is one break, and empty paragraphs get &nbsp;. For example, "a", CRLF, CRLF,
        ' "b" gives "<p>a</p><p>&nbsp;</p><p>b</p>".
        plainText = "<p>" & plainText.Replace(vbLf, "</p><p>") & "</p>"
        plainText = plainText.Replace(vbCr, "")
        plainText = plainText.Replace("<p></p>", "<p>&nbsp;</p>")
        Return plainText
    End Function

    ''' <summary>
    ''' Replaces %XX HTML-escaped media like %20 etc with the corresponding ASCII character
    ''' </summary>
    ''' <param name="url">URL-Encoded string with non European characters through %XX escaping</param>
    ''' <returns>String</returns>
    ''' <remarks>not rfc 3986</remarks>
    Public Function UnmaskURL(ByVal url As String) As String
        ' UrlDecode also turns "+" into a space.
        Return Web.HttpUtility.UrlDecode(url)
    End Function

    Public Function GetAppExeVersion(ByVal exeName As String) As Version
        Static GetAppExeVersionEnabled As Boolean = True
        Static appExeVersion As Version

        ' After the first successful lookup, the stored version is returned for every exeName, not
        ' only the one first asked for. Failed lookups are not stored and are retried on the next
        ' call.
        If Not GetAppExeVersionEnabled Then Return appExeVersion


        Dim pathFileName As String
        Dim com As Diagnostics.FileVersionInfo

        Try
            Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" + exeName)
            pathFileName = CStr(reg.GetValue(Nothing))
        Catch ex As Exception
            'The registry value could not be read
        End Try

        If Not File.Exists(pathFileName) Then
            'This catches null-pathFileName-exceptions (since Exists(null) means false)
            Exit Function
        End If


        Try
            com = Diagnostics.FileVersionInfo.GetVersionInfo(pathFileName)
        Catch e As Exception
            'There was an error reading the file version info
        End Try

        If com IsNot Nothing Then
            appExeVersion = New Version(com.FileMajorPart, com.FileMinorPart, com.FileBuildPart, com.FilePrivatePart)
            GetAppExeVersionEnabled = False

            Return appExeVersion
        End If

        Exit Function

    End Function


    Public Function RegKeyExists(ByVal hive As Microsoft.Win32.RegistryHive, ByVal keyPath As String)
        Dim rk As Microsoft.Win32.RegistryKey
        Try
            ' The local machine's hive (Mono opens no remote base key, not even an empty name).
            rk = Microsoft.Win32.RegistryKey.OpenBaseKey(hive, Microsoft.Win32.RegistryView.Default)
            rk = rk.OpenSubKey(keyPath)
            ' OpenSubKey returns Nothing for a missing key, so this Close throws and the Catch
            ' turns a missing key into False.
            rk.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function RegValueExists(ByVal hive As Microsoft.Win32.RegistryHive, ByVal keyPath As String, ByVal value As String)
        Dim rk As Microsoft.Win32.RegistryKey
        Dim o As Object
        Try
            rk = Microsoft.Win32.RegistryKey.OpenBaseKey(hive, Microsoft.Win32.RegistryView.Default)
            rk = rk.OpenSubKey(keyPath)
            ' A missing key leaves rk Nothing and this line throws, giving False. A missing value
            ' returns Nothing and also ends in False.
            o = rk.GetValue(value)
            rk.Close()
        Catch ex As Exception
            Return False
        End Try
        Return (o IsNot Nothing)
    End Function

    ''' <summary>
    ''' Opens a registry key and tries to open it as writable, non-writable or create it.
    ''' If the key is opened writable, writable will be true, else, writable will indicate
    ''' the mode in which the key was opened. If the key is not writable, notWritableEx will
    ''' be set to reflect the ex. thrown when trying to open it in Read/Write mode.
    ''' </summary>
    ''' <param name="base">
    ''' A pointer to an open registry key or one of the pre-defined constants,
    ''' e.g. Microsoft.Win32.Registry.CurrentUser
    ''' </param>
    ''' <param name="subKey">The subKey string to open or create, relative to base</param>
    ''' <param name="writable">
    ''' If the caller wants to try to open the key writable, this should be
    ''' set to true, else to false when passing the function.
    ''' If the key could not be opened writable, the value will be set according
    ''' to the mode in which the key actually was opened.
    ''' </param>
    ''' <param name="create">Set to true, if the key should be created if it does not exist</param>
    ''' <param name="notWritableEx">The exception thrown when trying to open the key writable</param>
    ''' <returns>An open registry key or Nothing if the key could not be opened.</returns>
    Public Function GetRegKey(ByVal [base] As Microsoft.Win32.RegistryKey, ByVal subKey As String, _
                              ByRef writable As Boolean, ByVal create As Boolean, _
                              Optional ByRef notWritableEx As Exception = Nothing) As Microsoft.Win32.RegistryKey

        Dim currentIsWritable As Boolean = writable
        Dim current As Microsoft.Win32.RegistryKey

        Try
            ' OpenSubKey returns Nothing rather than throwing for a missing key, so writable
            ' becomes True here even when no key was opened.
            current = base.OpenSubKey(subKey, True)
            writable = True
        Catch ex As Exception
            notWritableEx = ex
        End Try

        Try
            ' The read-only attempt runs only when the caller passed writable = False. A caller
            ' asking for write access gets no read-only key.
            If current Is Nothing AndAlso Not currentIsWritable Then
                current = base.OpenSubKey(subKey, False)
                writable = False
            End If
        Catch
        End Try

        Try
            ' Reached only when both opens gave Nothing. CreateSubKey also opens an existing key
            ' for writing.
            If create AndAlso current Is Nothing Then
                current = base.CreateSubKey(subKey)
                writable = True
            End If
        Catch ex As Exception
            notWritableEx = ex
        End Try

        Return current
    End Function

    <NonGuiThread()> _
    Public Function OptimizedGetStringResource(ByVal rm As System.Resources.ResourceManager, ByVal resId As String) As String
        ' Only the resource set for the current UI culture is searched, or a parent's set when
        ' that culture has none. A key absent from that set gives Nothing instead of the parent
        ' culture's text.
        Return rm.GetResourceSet(Thread.CurrentThread.CurrentUICulture, True, True).GetString(resId)
    End Function

    Public Function GetSystemModifierKeys() As WinAPI.ModifierKeys
        ' This means ALT + SHIFT + CONTROL
        Dim MOD_ALT As Boolean = (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt
        Dim MOD_SHIFT As Boolean = (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Shift) = System.Windows.Forms.Keys.Shift
        Dim MOD_CONTROL As Boolean = (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) = System.Windows.Forms.Keys.Control

        Dim MBUTTON_LEFT As Boolean = (System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left
        Dim MBUTTON_MIDDLE As Boolean = (System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Middle) = System.Windows.Forms.MouseButtons.Middle
        Dim MBUTTON_RIGHT As Boolean = (System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Right) = System.Windows.Forms.MouseButtons.Right

        Dim m As WinAPI.ModifierKeys
        If MOD_ALT Then m = m Or WinAPI.ModifierKeys.ALT
        If MOD_SHIFT Then m = m Or WinAPI.ModifierKeys.SHIFT
        If MOD_CONTROL Then m = m Or WinAPI.ModifierKeys.CONTROL
        If MBUTTON_LEFT Then m = m Or WinAPI.ModifierKeys.LBUTTON
        If MBUTTON_MIDDLE Then m = m Or WinAPI.ModifierKeys.MBUTTON
        If MBUTTON_RIGHT Then m = m Or WinAPI.ModifierKeys.RBUTTON

        Return m
    End Function

    Private Sub InternalRecursiveDispose(ByVal ctrl As Control, ByVal leaveRoot As Boolean)
        ' The children are copied to an array first because disposing a control removes it from
        ' its parent's Controls collection, which would change the collection during the loop.
        ' Children are disposed before their parent.
        Dim ar(ctrl.Controls.Count - 1) As Control
        ctrl.Controls.CopyTo(ar, 0)
        For Each c As Control In ar
            InternalRecursiveDispose(c, False)
        Next
        If Not leaveRoot Then
            System.Diagnostics.Debug.Print("DISPOSING: " + TypeName(ctrl))
            ctrl.Dispose()
        End If
    End Sub

    Public Sub RecursiveDispose(ByVal ctrl As Control)
        Debug.Print("RECURSIVE DISPOSE: " + TypeName(ctrl) + "----------")
        ' RecursiveDispose disposes ctrl too, while RecursiveDisposeChildren keeps it; leaveRoot
        ' affects only the top call.
        InternalRecursiveDispose(ctrl, False)
    End Sub

    Public Sub RecursiveDisposeChildren(ByVal ctrl As Control)
        Debug.Print("RECURSIVE DISPOSE: " + TypeName(ctrl) + "----------")
        InternalRecursiveDispose(ctrl, True)
    End Sub

    'WARNING: This is not 100% secure yet as you can force a system to
    'add a domain member ie. "Fred" "Mary-PC\Fred"  "FOO\Fred"
    Public Function GetWindowsAccountFullName(ByVal name As String) As String
        Try
            If IsBlank(name) Then Exit Function
            Dim id As NTAccount = New NTAccount(name)
            ' Translating to a SID and back yields the canonical DOMAIN\name form. Unmappable
            ' names throw, and the function returns Nothing.
            Return id.Translate(GetType(SecurityIdentifier)).Translate(GetType(NTAccount)).Value
        Catch
        End Try
    End Function

    Public Function IsWindowsAccount(ByVal name As String) As Boolean
        Return GetWindowsAccountFullName(name) IsNot Nothing
    End Function

    ''' <summary>
    ''' Returns the localized name of the built-in "Users" group of a Windows machine.
    ''' </summary>
    Public Function GetBuiltinUserGroup() As String
        Try
            ' The name is localized, for example BUILTIN\Users on English systems. Any failure
            ' returns Nothing.
            Dim builtinUsers As SecurityIdentifier = New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)
            Return builtinUsers.Translate(GetType(NTAccount)).Value
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Downloads and returns the favicon for a given URL
    ''' </summary>
    ''' <param name="srtIconURL">favicon URL</param>
    ''' <param name="timeOut">Time in MS to Timeout if not able to get Favicon.  Recommend 30000</param>
    <NonGuiThread()> _
    Public Function GetIconFromURL(ByVal srtIconURL As String, ByVal timeOut As Integer) As System.Drawing.Image
        If srtIconURL Is Nothing Then Return Nothing
        Dim imgstream As System.IO.Stream
        Dim res As System.Net.WebResponse
        Try
            Dim myWebReq As System.Net.HttpWebRequest
            Try
                'Create a new WebRequest object to the mentioned URL.
                myWebReq = DirectCast(WebRequest.Create(srtIconURL), HttpWebRequest)
                ' Timeout applies to GetResponse.
                myWebReq.Timeout = timeOut
            Catch ex As Exception
                Return Nothing ' cant get the favicon
            End Try
            'Get the response stream.
            res = myWebReq.GetResponse()
            imgstream = res.GetResponseStream
            Dim st As BinaryReader = New BinaryReader(imgstream)
            ' ContentLength is -1 when the server sends no length. ReadBytes then throws and the
            ' function returns Nothing.
            Dim buf() As Byte = st.ReadBytes(CInt(res.ContentLength))

            Dim m As New MemoryStream(buf)

            Dim image As System.Drawing.Image
            If srtIconURL.EndsWith(".ico", StringComparison.OrdinalIgnoreCase) Then
                image = (New Icon(m, New Size(16, 16))).ToBitmap()
            Else
                image = System.Drawing.Image.FromStream(m, True, True)
            End If

            Try
                res.Close()
                imgstream.Close()
                m.Close()
            Catch ex As Exception

            End Try

            Return image
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub ReleaseObjects(ByVal obj As Object, ByVal deep As Boolean, ByVal exceptions As String())
        Dim tt As Type = obj.GetType()
        ' GetFields on the runtime type does not return private fields declared in base classes,
        ' so those stay untouched.
        Dim fields As FieldInfo() = tt.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Dim mustExempt As New Specialized.StringCollection()
        If exceptions IsNot Nothing Then
            mustExempt.AddRange(exceptions)
        End If
        For Each f As FieldInfo In fields
            If f.FieldType.IsClass AndAlso Not f.IsLiteral _
                        AndAlso f.FieldType.Name <> "String" AndAlso Not f.FieldType.IsPointer _
                        AndAlso Not f.FieldType.IsCOMObject AndAlso Not mustExempt.Contains(f.Name) Then
                Dim o As Object
                ' The field is cleared before recursing, so a cycle back to an already visited
                ' object finds the field empty and the recursion ends. Names in exceptions are
                ' skipped at every depth.
                If deep Then o = f.GetValue(obj)
                f.SetValue(obj, Nothing)
                If deep AndAlso o IsNot Nothing Then
                    ReleaseObjects(o, True, exceptions)
                End If
            End If
        Next
    End Sub


    Function GetSmallImage(ByVal img As Image) As Image
        Try
            ' Graphics.FromImage throws for indexed pixel formats. Such images end in the Catch
            ' and give Nothing.
            Dim bmp As New Bitmap(16, 16, img.PixelFormat)
            Dim g As Graphics = Graphics.FromImage(bmp)

            g.DrawImage(img, New Rectangle(0, 0, 16, 16), New Rectangle(0, 0, img.Width, img.Height), GraphicsUnit.Pixel)

            g.Dispose()
            Return bmp
        Catch ex As Exception
            '-- catch formerly absent error: Object reference not set to an instance of an object.
        End Try
    End Function

    Public Function IsProcessRunning(ByVal procName As String) As Boolean
        ' procName is the name without ".exe".
        Dim ar() As Process = Process.GetProcessesByName(procName)
        Return Not (ar Is Nothing OrElse ar.Length <= 0)
    End Function
End Module
