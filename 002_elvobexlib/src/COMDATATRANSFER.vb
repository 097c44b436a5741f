Imports System.Runtime.InteropServices, System.Runtime.InteropServices.ComTypes, System.IO
Imports System.Windows.Forms

Public Class COMDataTransfer

    Private Const CF_DIB = 8
    Private Shared mCFPreferredDropEffect As Integer

#Region " Exchange with clipboard "



    Public Const CFSTR_FILENAME_UNI = "FileNameW"
    Public Const CFSTR_FILENAME = "FileName"

    '  BOOL OpenClipboard( HWND hwndOwner	 );
    Private Declare Function OpenClipboard Lib "USER32" (ByVal hwnd As IntPtr) As Integer
    '  BOOL CloseClipboard ( void );
    Private Declare Function CloseClipboard Lib "USER32" () As Integer
    '  UINT RegisterClipboardFormat(	 LPCTSTR lpszFormat 	 );
    Private Declare Function RegisterClipboardFormat Lib "USER32" Alias "RegisterClipboardFormatA" (ByVal lpString As String) As Integer
    Public Declare Function RegisterClipboardFormatInt16 Lib "USER32" Alias "RegisterClipboardFormatA" (ByVal lpString As String) As Int16
    '  HANDLE GetClipboardData(  UINT uFormat	 );
    Private Declare Function GetClipboardData Lib "USER32" (ByVal wFormat As Integer) As IntPtr
    '  HANDLE SetClipboardData(  UINT uFormat,	HANDLE hMem	  );
    Private Declare Function SetClipboardData Lib "USER32" (ByVal wFormat As Integer, ByVal hMem As IntPtr) As Integer
    '  BOOL EmptyClipboard(	 void );
    Private Declare Function EmptyClipboard Lib "USER32" () As Integer
    ' UINT EnumClipboardFormats( 	 UINT uFormat   );
    Private Declare Function EnumClipboardFormats Lib "USER32" (ByVal wFormat As Integer) As Integer
    ' int GetClipboardFormatName(	 UINT uFormat,	LPTSTR lpszFormatName, int maxCount	 );
    Public Declare Function GetClipboardFormatName Lib "USER32" Alias "GetClipboardFormatNameA" (ByVal wFormat As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    '  HGLOBAL GlobalAlloc( 	 UINT uFlags,	 SIZE_T dwBytes   );
    Private Declare Function GlobalAlloc Lib "KERNEL32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As IntPtr
    '  HGLOBAL GlobalFree(	  HGLOBAL hMem  );
    Private Declare Function GlobalFree Lib "KERNEL32" (ByVal hMem As IntPtr) As Integer
    '  LPVOID GlobalLock(	HGLOBAL hMem	 );
    Public Declare Function GlobalLock Lib "KERNEL32" (ByVal hMem As IntPtr) As IntPtr
    '  SIZE_T GlobalSize(	 HGLOBAL hMem	 );
    Private Declare Function GlobalSize Lib "KERNEL32" (ByVal hMem As IntPtr) As Integer
    '  BOOL GlobalUnlock(  	HGLOBAL hMem 	 );
    Public Declare Function GlobalUnlock Lib "KERNEL32" (ByVal hMem As IntPtr) As Integer

#End Region

#Region " Producing output I "

    Public Shared Sub ExtractAttachments(ByVal rootStg As olelib.IStorage, ByVal targetPath As String)
        Dim stgAtt As olelib.IStorage, stat As olelib.STATSTG, hr As olelib.HRESULTS, enumClass As olelib.IEnumSTATSTG
        Dim STGM_Read As STGM = STGM.DIRECT Or STGM.READWRITE Or STGM.SHARE_EXCLUSIVE

        'enumerate attachments
        enumClass = rootStg.EnumElements(0, 0, 0)
        Do
            Dim name As String = ""
            ' Next returns a non-zero HRESULT (S_FALSE) once the enumeration is exhausted, which
            ' ends the loop.
            hr = enumClass.Next(1, stat, Nothing)
            If hr <> 0 Then Exit Do
            If stat.pwcsName <> 0 Then
                Try
                    If stat.type = olelib.STGTY.STGTY_STORAGE Then
                        name = Marshal.PtrToStringUni(stat.pwcsName)
                    End If
                Finally
                    'free memory allocated by unmanaged code
                    Marshal.FreeCoTaskMem(stat.pwcsName)
                End Try
            End If
            ' Only child storages get a name, so streams and other elements stay "" and are
            ' skipped here.
            If Not name.StartsWith("__attach") Then Continue Do

            'check if previously extracted for this owner?
            stgAtt = rootStg.OpenStorage(name, 0, STGM_Read, 0, 0)
            SaveStgAttToFile(rootStg, stgAtt, targetPath)
        Loop
    End Sub

    Private Shared Sub SaveStgAttToFile(ByVal rootStg As olelib.IStorage, ByVal stgAtt As olelib.IStorage, ByVal targetPath As String)
        Dim stat As olelib.STATSTG, hr As olelib.HRESULTS, enumClass As olelib.IEnumSTATSTG
        ' READ access is 0, so this flag alone opens read-only with exclusive sharing.
        Dim STGM_Read As STGM = STGM.SHARE_EXCLUSIVE
        Dim STGM_Write As STGM = STGM.DIRECT Or STGM.READWRITE Or STGM.SHARE_EXCLUSIVE Or STGM.CREATE
        Dim name As String
        Dim strDisplayName As String, strLongName As String, strShortName As String
        Dim stgNested As olelib.IStorage
        Dim strmNested As olelib.IStream

        'enumerate attachments
        enumClass = stgAtt.EnumElements(0, 0, 0)
        Do
            name = ""
            hr = enumClass.Next(1, stat, Nothing)
            If hr <> 0 Then Exit Do
            If stat.pwcsName <> 0 Then
                Try
                    name = Marshal.PtrToStringUni(stat.pwcsName)
                Finally
                    'free memory allocated by unmanaged code
                    Marshal.FreeCoTaskMem(stat.pwcsName)
                End Try
            End If
            ' These prefixes match the MapiProperties IDs: DISPLAY_NAME 3001, ATTACH_FILENAME
            ' 3704, ATTACH_LONG_FILENAME 3707, ATTACH_DATA 3701.
            If name.StartsWith("__substg1.0_3001") Then
                strDisplayName = StreamToString(stgAtt.OpenStream(name, 0, STGM_Read, 0))
            ElseIf name.StartsWith("__substg1.0_3704") Then
                strShortName = StreamToString(stgAtt.OpenStream(name, 0, STGM_Read, 0))
            ElseIf name.StartsWith("__substg1.0_3707") Then
                strLongName = StreamToString(stgAtt.OpenStream(name, 0, STGM_Read, 0))
            ElseIf name.StartsWith("__substg1.0_3701") Then
                If stat.type = olelib.STGTY.STGTY_STORAGE Then
                    ' Only the first ATTACH_DATA element is opened, whether it is a storage or a
                    ' stream.
                    If strmNested Is Nothing And stgNested Is Nothing Then
                        stgNested = stgAtt.OpenStorage(name, 0, STGM_Read, 0, 0)
                    End If
                Else
                    If strmNested Is Nothing And stgNested Is Nothing Then
                        strmNested = stgAtt.OpenStream(name, 0, STGM_Read, 0)
                    End If
                End If
            End If
        Loop

        ' An embedded storage takes precedence and is written as a .msg file. A stream is saved
        ' only when no storage was found.
        If Not stgNested Is Nothing Then
            ' An empty display name becomes a number from 0 to 99999.
            If strDisplayName = "" Then Randomize() : strDisplayName = CInt(Int(Rnd() * 100000))
            ' A trailing "(...)" suffix is dropped, so "Report (2)" becomes "Report", which then
            ' gets ".msg" added.
            If strDisplayName.EndsWith(")") AndAlso strDisplayName.LastIndexOf("(") >= 0 Then strDisplayName = strDisplayName.Substring(0, strDisplayName.LastIndexOf("("))
            strDisplayName = Trim(strDisplayName)
            If Not strDisplayName.ToLower.EndsWith(".msg") Then
                strDisplayName = strDisplayName & ".msg"
            End If
            strDisplayName = Util.MakeStringFileSystemCompatible(strDisplayName, True)

            ' The storage is requested back so extra elements can be added to the written file.
            Dim stgWritten As olelib.IStorage = SaveStgToFile(stgNested, IO.Path.Combine(targetPath, strDisplayName), True)

            If Not stgWritten Is Nothing Then
                stgWritten.RenameElement("__substg1.0_8003001F", "__substg1.0_8000001F")

                Dim strgSource As olelib.IStorage = rootStg

                'copy the named property storage into the written message
                Dim stgInvisibleMsgProps As olelib.IStorage = strgSource.OpenStorage("__nameid_version1.0", 0, STGM_Read, 0, 0)
                Dim stgMsgProps As olelib.IStorage = stgWritten.CreateStorage("__nameid_version1.0", STGM_Write, 0, 0)
                stgInvisibleMsgProps.CopyTo(0, IntPtr.Zero, Nothing, stgMsgProps)
                stgMsgProps = Nothing
                stgInvisibleMsgProps = Nothing
                GC.Collect()
            End If

            ' Dropping the reference and collecting lets the runtime release the COM storage so
            ' the file handle is closed.
            stgWritten = Nothing
            GC.Collect()


            Debug.Print("WRITTEN Storage: " & strDisplayName)
            stgNested = Nothing
        ElseIf Not strmNested Is Nothing Then

            Dim strFileName As String
            ' The long name is preferred over the 8.3 short name. If both are empty, a random
            ' number with ".txt" is used.
            If strLongName = "" Then
                strFileName = strShortName
            Else
                strFileName = strLongName
            End If
            If strFileName = "" Then Randomize() : strFileName = CInt(Int(Rnd() * 100000)) & ".txt"
            strFileName = Util.MakeStringFileSystemCompatible(strFileName, True)
            SaveStreamToFile(strmNested, IO.Path.Combine(targetPath, strFileName))

            Debug.Print("WRITTEN Stream: " & strFileName)
            strmNested = Nothing
        End If

        GC.Collect()

    End Sub

    Private Shared Function StreamToString(ByVal sourceStream As System.Runtime.InteropServices.ComTypes.IStream) As String
        ' Strings are decoded as UTF-16 little-endian.
        Dim enc As Text.Encoding = Text.Encoding.Unicode

        Dim netStream As MemoryStream = CopyCom2NetStream(sourceStream)
        ' The copy leaves the position at the end, so rewind it before reading.
        netStream.Seek(0, SeekOrigin.Begin)
        Dim srdr As New StreamReader(netStream, enc)
        Return srdr.ReadToEnd
    End Function

    Private Shared Function CopyCom2NetStream(ByVal stream As System.Runtime.InteropServices.ComTypes.IStream) As MemoryStream
        Dim nBytesRead As ULong
        Dim netStream As New MemoryStream
        Dim buffer(1024) As Byte

        'copy the contents of the IStream to our managed MemoryStream
        Dim ptr As IntPtr = Marshal.AllocHGlobal(8)

        Marshal.StructureToPtr(nBytesRead, ptr, True)

        Try
            Do
                ' this call modifies the ptr object within Marshal memory
                ' so a Marshal.ReadInt32 would show the read-count
                stream.Read(buffer, 1024, ptr)

                ' get the new read-count directly from memory
                nBytesRead = CUInt(Marshal.PtrToStructure(ptr, GetType(UInteger)))
                ' A read of 0 bytes marks the end of the stream.
                If nBytesRead = 0 Then
                    Exit Do
                End If
                netStream.Write(buffer, 0, nBytesRead)
            Loop
        Finally
            ' Freed on every path, including when Read throws.
            Marshal.FreeHGlobal(ptr)
            stream = Nothing
            GC.Collect()
        End Try

        Return netStream
    End Function

    Private Shared Function SaveStgToFile(ByVal sourceStg As olelib.IStorage, ByVal targetFilePath As String, Optional ByVal returnStorage As Boolean = False) As olelib.IStorage
        Dim STGM_Write As STGM = STGM.DIRECT Or STGM.CREATE Or STGM.SHARE_EXCLUSIVE Or STGM.READWRITE
        Dim hr As olelib.HRESULTS

        'create file storage
        Dim stgTarget As olelib.IStorage = Nothing
        ' STGM.CREATE overwrites an existing file. DIRECT means CopyTo writes straight to it with
        ' no Commit.
        hr = COMDefs.StgCreateDocfile(targetFilePath, STGM_Write, 0, stgTarget)
        If hr <> olelib.HRESULTS.S_OK Then Marshal.ThrowExceptionForHR(hr)

        'copy content to new file
        sourceStg.CopyTo(0, IntPtr.Zero, Nothing, stgTarget)
        Dim strgReturn As olelib.IStorage
        ' Without returnStorage the result is Nothing.
        If returnStorage Then strgReturn = stgTarget
        stgTarget = Nothing
        GC.Collect()

        Return strgReturn
    End Function

#End Region

    Private Shared Function NewCopyCom2NetStream(ByVal sourceStream As olelib.IStream) As MemoryStream
        Dim nBytesRead As ULong
        Dim netStream As New MemoryStream
        Dim retMemStream As MemoryStream = netStream
        Dim buffer(1024) As Byte

        'copy the contents of the IStream to our managed MemoryStream
        Dim ptr As IntPtr = Marshal.AllocHGlobal(8)
        Dim MyPinStream As GCHandle = GCHandle.Alloc(buffer)

        Marshal.StructureToPtr(nBytesRead, ptr, True)

        Try
            Do
                ptr = sourceStream.Read(GCHandle.ToIntPtr(MyPinStream), 1024)
                nBytesRead = CUInt(Marshal.PtrToStructure(ptr, GetType(UInteger)))
                If nBytesRead = 0 Then
                    Exit Do
                End If
                netStream.Write(buffer, 0, nBytesRead)
            Loop
        Finally
            Marshal.FreeHGlobal(ptr)
        End Try

        Return retMemStream
    End Function

    Private Shared Sub SaveStreamToFile(ByVal sourceStream As olelib.IStream, ByVal targetFilePath As String)
        ' The whole stream is buffered in memory before File.Create overwrites the target.
        Dim netStream As MemoryStream = CopyCom2NetStream(sourceStream)
        Dim fs As FileStream = System.IO.File.Create(targetFilePath)
        netStream.WriteTo(fs)

        'Release the MemoryStream object
        netStream.Close()

        'Release the FileStream object
        fs.Close()
    End Sub

    Public Shared Sub TryPasteFromClipboardHelper(ByVal fileNames() As String)
        Dim err As Integer
        Dim data As System.Windows.Forms.DataObject = Nothing
        data = Clipboard.GetDataObject

        'get format ID from name
        Dim ClipID As Int16 = RegisterClipboardFormatInt16("FileContents")

        Dim ctlClipboard As System.Runtime.InteropServices.ComTypes.IDataObject = Clipboard.GetDataObject

        Dim oEnum As IEnumFORMATETC = ctlClipboard.EnumFormatEtc(DATADIR.DATADIR_GET)

        Dim curFetcFormat As FORMATETC
        Dim fetched As Integer
        Dim nFormats As Integer = data.GetFormats.Length
        ' VB array bounds are inclusive, so these arrays hold nFormats + 1 slots. An unused slot
        ' keeps cfFormat 0 and never matches.
        Dim arrFormats(nFormats) As FORMATETC
        Dim arrFetches(nFormats) As Integer
        err = oEnum.Next(nFormats, arrFormats, arrFetches)
        If err <> 0 Then Marshal.ThrowExceptionForHR(err)
        For i As Integer = arrFormats.GetLowerBound(0) To arrFormats.GetUpperBound(0)
            ' If several entries match, the last one wins.
            If arrFormats(i).cfFormat = ClipID Then
                curFetcFormat = arrFormats(i)
                fetched += 1
            End If
        Next

        ' Prefer an IStorage medium over an IStream when the source offers both. With neither,
        ' nothing is saved.
        If (curFetcFormat.tymed And TYMED.TYMED_ISTORAGE) Then
            curFetcFormat.tymed = TYMED.TYMED_ISTORAGE
        ElseIf (curFetcFormat.tymed And TYMED.TYMED_ISTREAM) Then
            curFetcFormat.tymed = TYMED.TYMED_ISTREAM
        Else
            Exit Sub
        End If

        For i As Integer = fileNames.GetLowerBound(0) To fileNames.GetUpperBound(0)
            'get storage enum homogeneous to fileGroupDesc enum
            curFetcFormat.lindex = i
            Dim tryMedium As STGMEDIUM
            ctlClipboard.GetData(curFetcFormat, tryMedium)

            If curFetcFormat.tymed = TYMED.TYMED_ISTORAGE Then
                Dim attStorage As olelib.IStorage = Marshal.GetObjectForIUnknown(tryMedium.unionmember)

                Try
                    ExtractAttachments(attStorage, "c:\")
                    SaveStgToFile(attStorage, Path.Combine("c:\", Util.MakeStringFileSystemCompatible(fileNames(i), True)), False)
                Finally
                    ' The medium is released only after both the extraction and the copy have finished
                    ' with the storage.
                    COMDefs.ReleaseStgMedium(tryMedium)
                End Try
                attStorage = Nothing
                GC.Collect()
            Else
                ' Use ReleaseStgMedium so as not to leak resources on failure
                Dim tryStream As IStream = Marshal.GetObjectForIUnknown(tryMedium.unionmember)
                Try
                    Dim targetFilePath As String = Path.Combine("c:\", Util.MakeStringFileSystemCompatible(fileNames(i), True))
                    SaveStreamToFile(tryStream, targetFilePath)
                Finally
                    COMDefs.ReleaseStgMedium(tryMedium)
                End Try
                tryStream = Nothing
                GC.Collect()
            End If
        Next
    End Sub

    Public Shared Sub GetClipboardFormats(ByVal dataObj As System.Runtime.InteropServices.ComTypes.IDataObject)

        Dim err As Integer

        Dim oEnum As IEnumFORMATETC = dataObj.EnumFormatEtc(DATADIR.DATADIR_GET)

        ' Initialise fake array (enumFormatEtc.Next expects an array to be passed).
        Dim nCount As Integer = 100

        ' At most 100 formats are fetched in one call. The extra slot and any unfilled ones have
        ' cfFormat 0 and are skipped below.
        Dim arrFormats(nCount) As FORMATETC
        Dim arrIntFetched(1) As Integer

        ' This is the loop to get the format information.
        err = oEnum.Next(nCount, arrFormats, arrIntFetched)
        If err <> 0 Then
            Marshal.ThrowExceptionForHR(err)
        End If

        For i As Integer = arrFormats.GetLowerBound(0) To arrFormats.GetUpperBound(0)

            Dim tree As FORMATETC = arrFormats(i)

            If tree.cfFormat = Nothing Then Continue For

            ' Simply shows the clipboard format type
            ' in a message box.
            Dim strFormatBuffer As String = Space(1000)
            Dim nFormat As Integer

            ' Predefined formats have no registered name, so the empty result falls back to the
            ' numeric ID.
            nFormat = GetClipboardFormatName(tree.cfFormat, strFormatBuffer, 1000)

            strFormatBuffer = Trim(Util.TrimNull(strFormatBuffer))
            If strFormatBuffer = "" Then strFormatBuffer = tree.cfFormat
            MsgBox(strFormatBuffer)

        Next

    End Sub

    Public Shared Sub SetCutFlagOnClipboard(ByVal enable As Boolean)

        Dim hMem As IntPtr
        Dim retA As Integer
        Dim hardRet As Integer()
        Dim savetoHardMemClipboardPointer As IntPtr

        ' Win clipboard
        ' DO WE HAVE A FORMAT ID? IF NOT, GO GET ONE...
        If mCFPreferredDropEffect = 0 Then

            ' GET THE NUMERIC CLIPBOARD FORMAT ASSOCIATED WITH
            ' THE PREFERRED NAME...
            mCFPreferredDropEffect = RegisterClipboardFormat("Preferred DropEffect")
        End If

        ' MAKE SURE WE GOT A FORMAT!
        If mCFPreferredDropEffect = Nothing Then
            Exit Sub
        End If
        ' REDIMENSION THE PREVIOUSLY DECLARED ARRAY TO ALLOW FOR THE
        ' LONG VALUE REQUIRED FOR THE API CALL...
        ReDim hardRet(0)

        ' FILL IN THE VALUES FOR THE DATA OBJECT (DRAG_DROP/COPY/LINK)...
        If enable Then
            ' These are shell DROPEFFECT values: 2 is move (cut) and 1 is copy.
            hardRet(0) = 2
        Else
            hardRet(0) = 1
        End If

        ' SAVE HARDWARE CLIPBOARD CONTENTS (DATA SECTION)...
        hMem = Marshal.AllocHGlobal(4)
        If hMem <> 0 Then

            savetoHardMemClipboardPointer = GlobalLock(hMem)

            If savetoHardMemClipboardPointer <> 0 Then
                Marshal.Copy(hardRet, 0, savetoHardMemClipboardPointer, 1)
                GlobalUnlock(hMem)
            End If
        End If

        ' MAIN CLIPBOARD MANIPULATION...

        ' OPEN THE CLIPBOARD...
        retA = OpenClipboard(Nothing)
        If retA = 0 Then
            Dim errOpen As Integer = Marshal.GetLastWin32Error
            Marshal.FreeHGlobal(hMem)
            Throw New System.ComponentModel.Win32Exception(errOpen)
        End If

        ' SAVE THE DATA ASSOCIATED WITH THE PASSED FORMAT...
        ' (THE CLIPBOARD IS NOT EMPTIED, TO KEEP THE PREVIOUS CONTENT)
        retA = SetClipboardData(mCFPreferredDropEffect, hMem)

        If retA = 0 Then
            Dim errSet As Integer = Marshal.GetLastWin32Error
            CloseClipboard()
            Marshal.FreeHGlobal(hMem)
            Throw New System.ComponentModel.Win32Exception(errSet)
        End If

        ' CLOSE THE CLIPBOARD...
        retA = CloseClipboard()
        If retA = 0 Then
            Marshal.ThrowExceptionForHR(Marshal.GetLastWin32Error)
        End If
    End Sub

    Public Shared Function TryPasteFromClipboardHelper2() As String()
        Dim isUnicode As Boolean = False

        ' OPEN THE CLIPBOARD...
        If OpenClipboard(IntPtr.Zero) = 0 Then
            Throw New Exception("cannot open clipboard!")
        End If

        ' SET UP TO HOLD EACH FILE DESCRIPTOR ON THE CLIPBOARD...
        Dim maxDi As Integer
        Dim g_ClipFormatInfo() As WinAPI.FileDescriptor
        Dim g_ClipFormatNames() As String

        ' The Finally closes the clipboard on every exit, including the early Return Nothing
        ' paths.
        Try
            Dim strFD As String = "FileGroupDescriptorW"
            Dim cfFD As Integer = RegisterClipboardFormat(strFD)
            Dim hMem As IntPtr

            ' The Unicode descriptor is tried first. isUnicode is set only when it was found, and it
            ' picks the name width below.
            hMem = GetClipboardData(cfFD)
            If hMem = 0 Then
                strFD = "FileGroupDescriptor"
                cfFD = RegisterClipboardFormat(strFD)
                hMem = GetClipboardData(cfFD)
            Else
                isUnicode = True
            End If

            ' CHECK THAT YOU CAN GET HARDWARE DATA FOR THE FORMAT QUERIED...
            If hMem = 0 Then
                Return Nothing
            End If

            ' NATURALLY, YOU'LL NEED A BUFFER FOR XFER PURPOSES...
            Dim lngBufLen As Integer
            Dim strTemp As String
            Dim bufferPtr As IntPtr
            Dim arrHardMemClipboardPointer(0) As Integer

            ' try to get the total length of the global memory descriptor
            lngBufLen = GlobalSize(hMem)

            ' without a length there is nothing to read
            If lngBufLen = Nothing Then Return Nothing
            ' At least the 4-byte item count must be present before it can be read.
            If lngBufLen < 4 Then Return Nothing

            ' LOCK THE HARDWARE MEMORY (AND GET A POINTER TO THE ARRAY)...
            bufferPtr = GlobalLock(hMem)
            System.Runtime.InteropServices.Marshal.Copy(bufferPtr, arrHardMemClipboardPointer, 0, 1)
            maxDi = arrHardMemClipboardPointer(0)

            ' each entry is a descriptor followed by a fixed-size name
            Dim nameLen As Integer
            If isUnicode Then
                ' The Unicode name field is 260 UTF-16 characters, so 520 bytes, against 260 bytes
                ' for the ANSI one.
                nameLen = 520
            Else
                nameLen = 260
            End If
            Dim entryLen As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(WinAPI.FileDescriptor)) + nameLen
            ' Reject a count the block cannot hold. Each entry is a FileDescriptor plus the name
            ' bytes, after a 4-byte count, so two Unicode entries need 4 + 2 *
            ' (SizeOf(FileDescriptor) + 520) bytes.
            If maxDi < 0 OrElse maxDi > (lngBufLen - 4) \ entryLen Then
                GlobalUnlock(hMem)
                Return Nothing
            End If

            bufferPtr = CType(bufferPtr.ToInt64 + 4, System.IntPtr)

            g_ClipFormatInfo = New WinAPI.FileDescriptor(maxDi - 1) {}
            g_ClipFormatNames = New String(maxDi - 1) {}

            strTemp = ""

            ' LOOP THROUGH AND GET THE INFORMATION ABOUT EACH
            ' FILE DESCRIPTOR...
            For i As Integer = 0 To maxDi - 1

                g_ClipFormatInfo(i) = New WinAPI.FileDescriptor
                System.Runtime.InteropServices.Marshal.PtrToStructure(bufferPtr, g_ClipFormatInfo(i))
                bufferPtr = CType(bufferPtr.ToInt64 + System.Runtime.InteropServices.Marshal.SizeOf(GetType(WinAPI.FileDescriptor)), System.IntPtr)

                ' GET THE FILE NAME THAT FOLLOWS THE DESCRIPTOR...
                If isUnicode Then
                    ' Read up to 260 characters and cut at the first NUL. The pointer always
                    ' advances by the full field width, so the next descriptor stays aligned.
                    strTemp = System.Runtime.InteropServices.Marshal.PtrToStringUni(bufferPtr, 260)
                    bufferPtr = CType(bufferPtr.ToInt64 + 520, System.IntPtr)
                Else
                    strTemp = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(bufferPtr, 260)
                    bufferPtr = CType(bufferPtr.ToInt64 + 260, System.IntPtr)
                End If
                Dim nulPos As Integer = strTemp.IndexOf(ChrW(0))
                If nulPos >= 0 Then strTemp = strTemp.Substring(0, nulPos)

                g_ClipFormatNames(i) = strTemp

            Next

            ' Unlock the global memory area
            GlobalUnlock(hMem)

        Finally
            ' Finally close the clipboard
            CloseClipboard()
        End Try

        ' Return the filenames
        Return g_ClipFormatNames

    End Function

    Public Shared Sub TryPasteFromClipboard()
        Dim m = COMDataTransfer.TryPasteFromClipboardHelper2()
        COMDataTransfer.TryPasteFromClipboardHelper(m)
    End Sub

    Public Shared Sub TryPasteFromClipboard3()

        ' Writes a file that another program placed on the clipboard
        ' (as "FileGroupDescriptor" and "FileContents") to disk.

        Dim data As System.Windows.Forms.DataObject = CType(Clipboard.GetDataObject, System.Windows.Forms.DataObject)

        ' MAKE SURE THE CLIPBOARD CONTAINS FILE CONTENTS
        If Not data.GetDataPresent("FileContents", False) Then
            Exit Sub
        End If

        ' GET THE REAL FILE NAME AND USE IT AS OUTPUT NAME FOR THE FILE CONTENTS...
        Dim b2 As Boolean
        ' The Unicode descriptor is preferred. b2 records which one was found and sets 2-byte or
        ' 1-byte name reading.
        If data.GetDataPresent("FileGroupDescriptorW", False) Then
            b2 = True
        ElseIf data.GetDataPresent("FileGroupDescriptor", False) Then
        Else
            Exit Sub
        End If

        Dim name1 = "", name2 = ""
        Dim f1 As IO.FileStream
        Dim m1 As IO.MemoryStream
        Try

            If b2 Then
                m1 = data.GetData("FileGroupDescriptorW", True)
            Else
                m1 = data.GetData("FileGroupDescriptor", True)
            End If

            ' THE FILE NAME FOLLOWS THE ITEM COUNT AND THE FIXED PART OF THE
            ' FIRST DESCRIPTOR...
            m1.Position = 76
            Dim val As Integer
            Dim vals(1) As Byte
            Do While 1 = 1
                If b2 Then
                    val = m1.Read(vals, 0, 2)
                    If val <= 0 Then Exit Do
                    Dim ch As Integer = vals(0) Or (CInt(vals(1)) << 8)
                    If ch = 0 Then Exit Do
                    name1 &= System.Convert.ToChar(ch).ToString
                Else
                    val = m1.ReadByte
                    ' ReadByte returns -1 at the end of the stream and 0 at the name terminator;
                    ' both stop the loop.
                    If val <= 0 Then Exit Do
                    name1 &= System.Convert.ToChar(val).ToString
                End If
            Loop


            ' COPY DATA OUT OF FILE...
            m1 = data.GetData("FileContents", True)
            If m1 Is Nothing Then Exit Sub

            Dim byteContent((m1.Length - 1)) As Byte
            m1.Position = 0
            m1.Read(byteContent, 0, m1.Length)

            ' WRITE IT OUT...
            name2 = IO.Path.Combine("c:\", Util.MakeStringFileSystemCompatible(name1, True))
            f1 = New IO.FileStream(name2, IO.FileMode.Create)
            f1.Write(byteContent, 0, m1.Length)


        Finally
            ' The file is closed even when reading or writing throws.
            If Not (f1 Is Nothing) Then f1.Close()
        End Try

    End Sub

    Public Class MapiProperties
        'Alternatively, you could use the following constants but I could not find the necessary library to
        'reference to add them and I did not want portability issues.

        Public Const DISPLAY_NAME As String = "3001"
        Public Const ATTACH_DATA As String = "3701"
        Public Const RECORD_KEY As String = "0FF9"

        Public Const ATTACH_ENCODING As String = "3702"
        Public Const ATTACH_RENDERING As String = "3709"
        'Attachment short name: contains 8.3 filename
        Public Const ATTACH_FILENAME As String = "3704"
        'Attachment long name
        Public Const ATTACH_LONG_FILENAME As String = "3707"
        Public Const ATTACH_TAG As String = "370A"
        Public Const ATTACH_MIME_TAG As String = "370E"
    End Class

    ''' <summary>
    ''' Flags combine with Or. Access uses the low 2 bits, sharing the next 4 bits, so READ and
    ''' DIRECT both add 0.
    ''' </summary>
    Public Enum STGM As Integer
        'These constants are really in the ObjBase.h include file
        DIRECT = &H0
        TRANSACTED = &H10000
        SIMPLE = &H8000000
        'Access (2 bits)
        [READ] = &H0
        WRITE = &H1
        READWRITE = &H2
        'Sharing (4bits)
        SHARE_DENY_NONE = &H40
        SHARE_DENY_READ = &H30
        SHARE_DENY_WRITE = &H20
        SHARE_EXCLUSIVE = &H10
        'Other
        PRIORITY = &H40000
        DELETEONRELEASE = &H4000000
        'Creation (4 bits)
        CREATE = &H1000
        CONVERT = &H20000
        FAILIFTHERE = &H0
        NOSCRATCH = &H100000
    End Enum

End Class
