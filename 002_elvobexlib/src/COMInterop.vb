Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms

''' <summary>
''' Shared helpers that register objects with COM so other programs can find them, and that feed
''' files to shell drop targets as an emulated drag and drop.
''' </summary>
Public Class COMInterop


    ''' <summary>
    '''  Registers a COM accessible file for an external application
    ''' A manager will be called 
    ''' </summary>
    ''' <param name="COMCallableObject"></param>
    ''' <param name="filePath"></param>
    ''' <returns>Register ID, for call to the corresponding method RevokeActiveFile</returns>
    ''' <remarks>
    ''' Normally, an external application should be started to open/process the file. The application will
    ''' first check whether the file is already open in the external application, otherwise an instance is started.
    ''' RegisterActiveFile/RevokeActiveFile ensures that the calling app seem open to the external application
    ''' for the duration of a read/write of the file, and also that it seems not open when closed.<list>
    ''' <item>It is required that the external app is based on FileMonikers</item>
    ''' <item>It is also required that the calling app calls CoInitializeEx, since initialization 
    ''' doesn't work with this style of COM server</item></list></remarks>
    Public Shared Function RegisterActiveFile(ByVal COMCallableObject As Object, ByVal filePath As String) As UInt32
        ' Quoting MSDN (file moniker):  The only objects that should register
        ' themselves in the ROT are those that maintain a strong 
        ' notion of identity corresponding to the object. In this sense,
        ' objects that are ignorant of their file name should not register
        ' themselves in the ROT. In the servers provided with Microsoft
        ' Excel, these objects include the Excel.Worksheet object ( one 
        ' that holds embedded or standalone worksheets) but exclude the
        ' Excel.Application object.
        Dim hRes As Integer
        ' Registration under a file moniker lets any client that binds to the same path
        ' receive this object.
        Dim IROT As IRunningObjectTable
        hRes = COMDefs.GetRunningObjectTable(0, IROT)
        Marshal.ThrowExceptionForHR(hRes)
        Dim IMon As IMoniker
        hRes = COMDefs.CreateFileMoniker(filePath, IMon)
        Marshal.ThrowExceptionForHR(hRes)
        ' The result is the table cookie needed later to revoke the entry. KEEPSALIVE makes
        ' the table hold the object until then.
        Return CUInt(IROT.Register(COMDefs.ROTFLAGS_REGISTRATIONKEEPSALIVE, COMCallableObject, IMon))
    End Function

    ''' <summary>
    ''' Looks up the object registered under the file moniker for filePath. Throws when no entry
    ''' exists, because GetObject's failure HRESULT is passed to ThrowExceptionForHR.
    ''' </summary>
    Public Shared Function GetRunningObject(ByVal filePath As String) As Object
        Dim hRes As Integer
        Dim IROT As IRunningObjectTable
        hRes = COMDefs.GetRunningObjectTable(0, IROT)
        Marshal.ThrowExceptionForHR(hRes)
        Dim IMon As IMoniker
        hRes = COMDefs.CreateFileMoniker(filePath, IMon)
        Marshal.ThrowExceptionForHR(hRes)
        Dim cco As Object
        hRes = IROT.GetObject(IMon, cco)
        Marshal.ThrowExceptionForHR(hRes)
        Return cco
    End Function

    ''' <summary>
    ''' Registers this instance under an item moniker built from the "!" delimiter and an item
    ''' name. Both are converted to UTF-16 bytes because CreateItemMoniker is declared with byte
    ''' arrays.
    ''' </summary>
    Private Sub Register_UCOMI()


        Dim uEndCode As Byte() 'The three byte-arrays will specify that item-part 
        Dim unicodeDelim As String '	of form-part!item-part in item-moniker containing '!'
        Dim uDelim As System.Text.UnicodeEncoding = _
        New System.Text.UnicodeEncoding()
        unicodeDelim = "!"
        uEndCode = uDelim.GetBytes(unicodeDelim)

        Dim uAppName As Byte()  'Containing the same app-name as the ProgId
        Dim appName As String = "NormMgr4.NormApp"
        uAppName = uDelim.GetBytes(appName)

        Dim hRes As Integer
        Dim IROT As IRunningObjectTable

        hRes = COMDefs.GetRunningObjectTable(0, IROT)
        Marshal.ThrowExceptionForHR(hRes)
        Dim IMon As IMoniker
        hRes = COMDefs.CreateItemMoniker(uEndCode, uAppName, IMon)

        Marshal.ThrowExceptionForHR(hRes)

        Dim Register_Cookie As Integer
        Register_Cookie = IROT.Register(COMDefs.ACTIVEOBJECT_STRONG, Me, IMon)
    End Sub

    ''' <summary>
    ''' mirror to COM Callable object. sets register and revoke methods
    ''' </summary>
    ''' <param name="COMCallableObject"></param>
    ''' <returns>register</returns>
    Public Shared Function RegisterActiveObject(ByVal COMCallableObject As Object) As Integer

        Dim hr As Integer
        ' Type.GUID comes from the type's Guid attribute, or is generated by the runtime when
        ' there is none. Clients must look the object up with that same CLSID.
        Dim g As Guid = COMCallableObject.GetType.GUID
        Dim register As Integer
        ' Strong registration keeps the object referenced until RevokeActiveObject receives
        ' the returned cookie.
        hr = COMDefs.RegisterActiveObject(COMCallableObject, g, COMDefs.ACTIVEOBJECT_STRONG, register)
        Marshal.ThrowExceptionForHR(hr)

        Return CType(register, Integer)
    End Function

    ''' <summary>
    ''' Revokes mirror object by register
    ''' </summary>
    ''' <param name="register"></param>
    ''' <remarks></remarks>
    Public Shared Sub RevokeActiveObject(ByVal register As Integer)
        ' Throws when revocation fails, for example for a cookie that is not registered.
        Dim i As Integer = COMDefs.RevokeActiveObject(register, 0)
        Marshal.ThrowExceptionForHR(i)
    End Sub

    ''' <summary>
    ''' To instantiate app specified by targetPath and call the IDropTarget methods
    ''' DragEnter,Drop.
    ''' </summary>
    ''' <param name="files"></param>
    ''' <param name="targetPath"></param>
    ''' <param name="createShellIdList">Uses dataObject GetElementData with tymed TYMED_ISHELLIDLIST, default FALSE if TYMED_ISTORAGE should be tested. </param>
    ''' <returns></returns>
    ''' <remarks>Status: untested</remarks>
    Public Shared Function EmulateFileDrop( _
        ByVal files As Specialized.StringCollection, _
        ByVal targetPath As String, _
        ByVal createShellIdList As Boolean, _
        ByRef dropTargetCreatable As Boolean) As Boolean

        ' Launches the application registered for the file type

        Dim clsId As Guid
        Dim hRes As Integer

        '   Remarks
        '   A Class Identifier (CLSID) is a unique 128-bit GUID that in the registry is matched to an Extension.  
        '   For example, the extension ".doc" in the Registry with an Key  
        '   Name = ".doc"    Value = "Word.Document.8".
        ' get clsid from Extension.  
        hRes = COMDefs.GetClassFile(targetPath, clsId)
        ' Fallback when GetClassFile fails. It reads the default value of the extension's key
        ' under HKEY_CLASSES_ROOT. A value longer than 10 characters is a program id, whose
        ' CLSID key names the class, or a GUID after "CLSID\" is removed. Shorter values are
        ' ignored, and a longer value that gives no GUID leaves clsId empty.
        If hRes <> 0 Then
            ' COM files aren't always registered 
            Dim reg As Microsoft.Win32.RegistryKey = Nothing
            Dim ext As String = System.IO.Path.GetExtension(targetPath)
            If ext <> "" Then
                reg = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext)
                If reg IsNot Nothing Then
                    Dim spi As String = CStr(reg.GetValue(Nothing))
                    If spi IsNot Nothing AndAlso spi.Length > 10 Then
                        spi = spi.Replace("CLSID\", "")
                        Dim progIdKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(spi & "\CLSID")
                        If progIdKey IsNot Nothing Then
                            spi = CStr(progIdKey.GetValue(Nothing))
                            progIdKey.Close()
                        End If
                        Guid.TryParse(spi, clsId)
                    End If
                    reg.Close()
                End If
            End If
        End If

        ' clsId is still Guid.Empty when neither lookup produced one, and then no object is
        ' created.
        If clsId = Guid.Empty Then
            Return False
        End If

        ' Instantiates an IDropTarget
        Dim pDropTarget As COMDefs.IDropTarget
        ' Only in-process servers are tried. IUnknown is requested, and the result is
        ' converted to IDropTarget on return.
        hRes = COMDefs.CoCreateInstance(clsId, IntPtr.Zero, COMDefs.ClsCtx.INPROC_SERVER, COMDefs.IID_IUnknown, pDropTarget)

        If hRes <> COMDefs.HRESULT_OK Then
            Return False
        End If

        Dim dataObj As ComTypes.IDataObject
        ' Either a shell data object built from item ID lists, or a Windows Forms DataObject
        ' that holds the paths as a file drop list.
        If createShellIdList Then
            dataObj = GetDataObject(files)
        Else
            Dim d As New DataObject
            d.SetFileDropList(files)
            dataObj = CType(d, ComTypes.IDataObject)
        End If

        ' GetDataObject returns Nothing for a null or empty list.
        If dataObj Is Nothing Then
            Return False
        End If
        ' Set only once a target and data exist. On the earlier False returns the flag keeps
        ' whatever value the caller passed in.
        dropTargetCreatable = True
        Return COMInterop.EmulateDrop(dataObj, pDropTarget, DragDropEffects.Copy)
    End Function

    ''' <summary>
    ''' Starts a drag and drop of given data object. Applicable to
    ''' any drop target.
    ''' </summary>
    ''' <param name="dataObj"></param>
    ''' <param name="dropTarget"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Shared Function EmulateDrop(ByVal dataObj As ComTypes.IDataObject, _
                                     ByVal dropTarget As COMDefs.IDropTarget, _
                                     ByRef effect As DragDropEffects) As Boolean
        ' Sends DragEnter and then Drop at point 0, 0 with the left button down. DragEnter's
        ' HRESULT is overwritten, so only Drop's result counts. A COMException from either
        ' call becomes its HRESULT and leads to False.
        Dim hRes As Integer
        Try
            hRes = dropTarget.DragEnter( _
                dataObj, COMDefs.MK_LBUTTON, 0, 0, effect)
            hRes = dropTarget.Drop( _
                dataObj, COMDefs.MK_LBUTTON, 0, 0, effect)
        Catch ex As COMException
            hRes = ex.ErrorCode
        End Try

        ' Any other HRESULT falls through to the default Boolean return, False.
        If hRes = COMDefs.HRESULT_OK Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Get DropTarget of specific folder
    ''' </summary>
    ''' <param name="folder">Folder</param>
    ''' <returns>Drop Target or null, if user has disabled dropTarget (AppFlagDisableDropTarget)</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFolderDropTarget(ByVal folder As String) As COMDefs.IDropTarget
        Dim subItemPIDL As IntPtr
        Dim i As Integer
        Dim iDesktopFolder As COMDefs.IShellFolder = Nothing
        Dim iParentFolder As COMDefs.IShellFolder = Nothing
        Dim predl() As IntPtr
        Dim subFolderName As String

        ' Once the flag is set, the function returns Nothing without calling the shell.
        If AppFlagDisableDropTarget Then Return Nothing

        Dim folderpath As String = folder

        Dim time As Long = Util.GetTickCount

        Try

            Dim shellfolder As Object
            ' The main participating folder is on the desktop (I think), so create
            ' an IShellFolder object corresponding to the desktop.
            COMDefs.SHGetDesktopFolder(shellfolder)
            iDesktopFolder = CType(shellfolder, COMDefs.IShellFolder)

            ' Get the IShellFolder interface for the parent folder of
            ' the file (need to convert path to relative path w.r.t.
            ' the desktop!)

            If folder.EndsWith(":") Then
                ' A bare drive such as "D:" becomes "D:\" so it is handled as a root.
                folder = folder & "\"
            End If
            ' Roots and names without a directory part are parsed directly by the desktop
            ' folder. Anything else is split: "C:\Data\In" binds to the folder "C:\Data" and
            ' then parses "In" relative to it.
            If folder.EndsWith(":\") OrElse _
            String.IsNullOrEmpty(System.IO.Path.GetDirectoryName(folder)) Then
                subFolderName = folder
                iParentFolder = iDesktopFolder
            Else
                subFolderName = System.IO.Path.GetFileName(folder)
                folder = System.IO.Path.GetDirectoryName(folder)
                If folder.EndsWith(":") Then
                    folder = folder & "\"
                End If
                Dim ch As System.IntPtr = Marshal.StringToCoTaskMemUni(folder)

                ' This PIDL is relative to the desktop and is needed only for the bind, so it
                ' is freed straight after BindToObject.
                i = iDesktopFolder.ParseDisplayName(IntPtr.Zero, IntPtr.Zero, ch, 0, subItemPIDL, 0)
                Marshal.FreeCoTaskMem(ch)
                Marshal.ThrowExceptionForHR(i)
                iDesktopFolder.BindToObject(subItemPIDL, IntPtr.Zero, COMDefs.IID_IShellFolder, shellfolder)
                iParentFolder = CType(shellfolder, COMDefs.IShellFolder)
                ' Free task memory for item ID list for subitem, since we do not
                ' need it anymore
                Marshal.FreeCoTaskMem(subItemPIDL)
            End If
            ' Convert the string file name to a Unicode string pointer
            Dim fileNameAsUnicodePointer As IntPtr = _
               Marshal.StringToCoTaskMemUni(subFolderName)

            i = iParentFolder.ParseDisplayName( _
                 IntPtr.Zero, IntPtr.Zero, fileNameAsUnicodePointer, 0, subItemPIDL, 0)

            Marshal.FreeCoTaskMem(fileNameAsUnicodePointer)
            Marshal.ThrowExceptionForHR(i)

            ' Get the item ID list for the file, which is relative
            ' to the parent folder (since the shell folder binding
            ' is relative)
            ReDim predl(0)
            ' This PIDL is relative to iParentFolder, which is why GetUIObjectOf is called on
            ' that folder.
            predl(0) = subItemPIDL

            ' Return an IDropTarget interface pointer for a ReadOnly relationship
            ' with the item, returned as a strongly typed interface

            Dim pDropTarget As COMDefs.IDropTarget
            ' cidl is 1 to match the single-entry array.
            iParentFolder.GetUIObjectOf(IntPtr.Zero, 1, predl, _
            New Guid(COMDefs.DropTargetIID), 0, pDropTarget)
            Marshal.FreeCoTaskMem(subItemPIDL)

            Return pDropTarget
        Catch ex As Exception
            ' The original path is attached before rethrowing, and Throw keeps the original
            ' stack trace.
            ex.Data.Add("Folder", folderpath)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns False when drop targets are disabled through AppFlagDisableDropTarget.
    ''' Exceptions from GetFolderDropTarget propagate to the caller.
    ''' </summary>
    Public Shared Function EmulateDataDrop(ByVal folderPath As String, ByVal dataObj As ComTypes.IDataObject, ByRef effect As DragDropEffects) As Boolean
        'start with GetDropTarget()
        Dim dropTarget As COMDefs.IDropTarget = GetFolderDropTarget(folderPath)
        If dropTarget Is Nothing Then
            Return False
        End If
        'continue with dropTarget
        Return EmulateDrop(dataObj, dropTarget, effect)
    End Function

    ''' <summary>
    ''' Gets data objects to the drop target, to use when emulating drop drag messages.
    ''' </summary>
    ''' <param name="files"></param>
    ''' <returns>null if no data could be created</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataObject(ByVal files As Specialized.StringCollection) As ComTypes.IDataObject
        Dim hRes As Int32
        Dim strFile As String
        Dim directoryName As String
        Dim predl() As IntPtr
        Dim strFolderFile As String
        Dim pDesktopFolder As COMDefs.IShellFolder = Nothing
        Dim pParentFolder As COMDefs.IShellFolder = Nothing
        Dim dataObj As ComTypes.IDataObject = Nothing

        ' For emulating drop, use terminology "files" for full path names of files,
        ' "folders" for directory names (full path), and "file names" for file names
        ' with or without path information, depending on the context.
        Dim filePtr As IntPtr
        Dim fileList As New List(Of IntPtr)
        ' Returns Nothing for a null or empty collection.
        If files Is Nothing OrElse files.Count = 0 Then Return dataObj

        ' Iterate throught the string collection of files
        Dim en As Specialized.StringEnumerator = files.GetEnumerator

        While en.MoveNext
            strFile = en.Current
            ' Extract the directory (=folder for Windows Explorer) path
            directoryName = System.IO.Path.GetDirectoryName(strFile)

            ' Extract the file name (without any path information)
            strFolderFile = System.IO.Path.GetFileName(strFile)

            ' A bare drive such as "C:" gets a trailing backslash so the desktop folder parses
            ' it as a root.
            If directoryName.EndsWith(":") Then
                directoryName &= "\"
            End If

            Dim nt As Object
            ' The main participating folder is on the desktop (I think), so create
            ' an IShellFolder object corresponding to the desktop.
            COMDefs.SHGetDesktopFolder(nt)
            pDesktopFolder = CType(nt, COMDefs.IShellFolder)
            ' Get the IShellFolder interface for the parent folder of
            ' the file (need to convert path to relative path w.r.t.
            ' the desktop!)

            Dim fileNameAsUnicodePointer As IntPtr = _
                       Marshal.StringToCoTaskMemUni(directoryName)

            ' Each file is parsed relative to its own directory, but pParentFolder ends up
            ' holding only the last one. All files must therefore share one directory for the
            ' PIDLs to be valid in GetUIObjectOf.
            hRes = pDesktopFolder.ParseDisplayName(IntPtr.Zero, IntPtr.Zero, _
                     fileNameAsUnicodePointer, 0, filePtr, 0)
            Marshal.FreeCoTaskMem(fileNameAsUnicodePointer)

            pDesktopFolder.BindToObject(filePtr, IntPtr.Zero, COMDefs.IID_IShellFolder, nt)
            pParentFolder = CType(nt, COMDefs.IShellFolder)
            ' Free task memory for item ID list for subitem, since we do not
            ' need it anymore
            Marshal.FreeCoTaskMem(filePtr)

            ' Convert the string file name to a Unicode string pointer
            fileNameAsUnicodePointer = Marshal.StringToCoTaskMemUni(strFolderFile)

            ' Again, find an item ID given the parent folder
            hRes = pParentFolder.ParseDisplayName( _
                 IntPtr.Zero, IntPtr.Zero, fileNameAsUnicodePointer, 0, filePtr, 0)

            Marshal.FreeCoTaskMem(fileNameAsUnicodePointer)

            ' Add add to the list!
            fileList.Add(filePtr)
        End While

        ' Get the item ID list for the file, which is relative
        ' to the parent folder (since the shell folder binding
        ' is relative):
        predl = fileList.ToArray

        ' Get a data object for the items
        pParentFolder.GetUIObjectOf(IntPtr.Zero, CUInt(fileList.Count), predl, _
            COMDefs.IID_IDataObject, 0, dataObj)
        For Each p As IntPtr In fileList
            Marshal.FreeCoTaskMem(p)
        Next
        ' Nothing if GetUIObjectOf produced no object.
        Return dataObj
    End Function

    ' This (static) configuration variable is set to TRUE when the
    ' code determines that drop target objects caused a previous
    ' resource failure. It isn't intended for persistence between
    ' sessions, since it may be that the drop target situation
    ' changes between sessions (different computers)
    Public Shared AppFlagDisableDropTarget As Boolean

    ''' <summary>
    ''' Reads the default value of HKEY_CLASSES_ROOT\&lt;progId&gt;\Clsid. Any exception is
    ''' swallowed, including the one raised when the key is missing and OpenSubKey returns
    ''' Nothing, and the function then returns Nothing.
    ''' </summary>
    Public Shared Function GetClsidFromProgId(ByVal progId As String) As String

        ' For example, "A.B" gives the key path "A.B\Clsid".
        Dim currentVersionClsidPath As String = progId + "\Clsid"

        Try
            Using clsidRegistry As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(currentVersionClsidPath, False)

                Return CStr(clsidRegistry.GetValue(Nothing))
            End Using

        Catch ex As Exception

        End Try

    End Function

End Class
