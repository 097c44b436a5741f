' Stand-in for the shell's folder namespace (IShellFolder) and a folder's drop target. The
' Win32 stand-in's SHGetDesktopFolder hands out the desktop folder made here. An item ID list
' (PIDL) is the item's full path as a task-allocated Unicode string. The drop target copies or
' moves dropped files (FileDrop) into its folder; other data is refused.
Namespace Shell32

    Public Class ShellFolder
        Implements COMDefs.IShellFolder

        Private Const E_NOTIMPL As Integer = &H80004001

        Private ReadOnly FolderPath As String

        Public Sub New(ByVal folderPath As String)
            Me.FolderPath = folderPath
        End Sub

        ''' <summary>Called by the Win32 stand-in: the desktop folder's IUnknown.</summary>
        Public Shared Function GetDesktopFolder() As IntPtr
            Return Marshal.GetIUnknownForObject(New ShellFolder(""))
        End Function

        ''' <summary>
        ''' pdwAttributes is left as passed in, while the shell fills in the attributes the caller
        ''' asks for.
        ''' </summary>
        Public Function ParseDisplayName(ByVal hwnd As IntPtr, ByVal pbc As IntPtr, ByVal stringPtr As IntPtr, ByRef pchEaten As Integer, ByRef ppidl As IntPtr, ByRef pdwAttributes As Integer) As Integer Implements COMDefs.IShellFolder.ParseDisplayName
            Dim name As String = Marshal.PtrToStringUni(stringPtr)
            Dim itemPath As String = System.IO.Path.Combine(FolderPath, name)
            pchEaten = name.Length
            ppidl = Marshal.StringToCoTaskMemUni(itemPath)
            Return 0
        End Function

        ''' <summary>
        ''' riid is ignored and a folder is always given back, where the shell answers an interface
        ''' it does not support with an error.
        ''' </summary>
        Public Function BindToObject(ByVal pidl As IntPtr, ByVal pbc As IntPtr, ByRef riid As Guid, ByRef ppv As Object) As Integer Implements COMDefs.IShellFolder.BindToObject
            ppv = New ShellFolder(Marshal.PtrToStringUni(pidl))
            Return 0
        End Function

        ''' <summary>
        ''' Only IDropTarget is offered, for the first item alone, while the shell also gives
        ''' context menus, data objects and icons for any number of items.
        ''' </summary>
        Public Function GetUIObjectOf(ByVal hwndOwner As IntPtr, ByVal cidl As UInteger, ByVal apidl() As IntPtr, ByRef riid As Guid, ByRef rgfReserved As UInteger, ByRef ppv As Object) As Integer Implements COMDefs.IShellFolder.GetUIObjectOf
            If riid <> New Guid(COMDefs.DropTargetIID) Then Return E_NOTIMPL
            ppv = New FolderDropTarget(Marshal.PtrToStringUni(apidl(0)))
            Return 0
        End Function

        ''' <summary>
        ''' From here on each member returns E_NOTIMPL, where the shell's folders list, compare,
        ''' describe and rename their items.
        ''' </summary>
        Public Function EnumObjects(ByVal hwnd As IntPtr, ByVal grfFlags As Integer, ByRef ppenumIDList As IntPtr) As Integer Implements COMDefs.IShellFolder.EnumObjects
            Return E_NOTIMPL
        End Function

        Public Function BindToStorage(ByVal pidl As IntPtr, ByVal pbc As IntPtr, ByRef riid As Guid, ByRef ppv As IntPtr) As Integer Implements COMDefs.IShellFolder.BindToStorage
            Return E_NOTIMPL
        End Function

        Public Function CompareIDs(ByVal lParam As Integer, ByVal pidl1 As IntPtr, ByVal pidl2 As IntPtr) As Integer Implements COMDefs.IShellFolder.CompareIDs
            Return E_NOTIMPL
        End Function

        Public Function CreateViewObject(ByVal hwndOwner As IntPtr, ByRef riid As Guid, ByRef ppv As IntPtr) As Integer Implements COMDefs.IShellFolder.CreateViewObject
            Return E_NOTIMPL
        End Function

        Public Function GetAttributesOf(ByVal cidl As Integer, ByRef apidl As IntPtr, ByRef rgfInOut As Integer) As Integer Implements COMDefs.IShellFolder.GetAttributesOf
            Return E_NOTIMPL
        End Function

        Public Function GetDisplayNameOf(ByVal pidl As IntPtr, ByVal uFlags As Integer, ByVal pName As IntPtr) As Integer Implements COMDefs.IShellFolder.GetDisplayNameOf
            Return E_NOTIMPL
        End Function

        Public Function SetNameOf(ByVal hwnd As IntPtr, ByVal pidl As IntPtr, ByVal pszName As String, ByVal uFlags As UInteger, ByRef ppidlOut As IntPtr) As Integer Implements COMDefs.IShellFolder.SetNameOf
            Return E_NOTIMPL
        End Function
    End Class

    ''' <summary>
    ''' A folder's drop target: dropped files are moved in when the source allows a move, else
    ''' copied; the effect reports what was done.
    ''' </summary>
    Public Class FolderDropTarget
        Implements COMDefs.IDropTarget

        Private ReadOnly FolderPath As String
        Private Data As System.Windows.Forms.IDataObject

        Public Sub New(ByVal folderPath As String)
            Me.FolderPath = folderPath
        End Sub

        ''' <summary>
        ''' Move is taken whenever the source allows it, with the key state ignored, while Explorer
        ''' picks copy or move from the keys held and whether source and folder share a drive.
        ''' </summary>
        Private Function ChooseEffect(ByVal allowed As DragDropEffects) As DragDropEffects
            If Data Is Nothing OrElse Not Data.GetDataPresent(DataFormats.FileDrop) Then Return DragDropEffects.None
            If (allowed And DragDropEffects.Move) <> 0 Then Return DragDropEffects.Move
            Return allowed And DragDropEffects.Copy
        End Function

        Public Function DragEnter(ByVal pDataObj As ComTypes.IDataObject, ByVal grfKeyState As Integer, ByVal pt1 As Integer, ByVal pt2 As Integer, ByRef pdwEffect As DragDropEffects) As Integer Implements COMDefs.IDropTarget.DragEnter
            Data = TryCast(pDataObj, System.Windows.Forms.IDataObject)
            pdwEffect = ChooseEffect(pdwEffect)
            Return 0
        End Function

        Public Function DragOver(ByVal grfKeyState As Integer, ByVal pt1 As Integer, ByVal pt2 As Integer, ByRef pdwEffect As DragDropEffects) As Integer Implements COMDefs.IDropTarget.DragOver
            pdwEffect = ChooseEffect(pdwEffect)
            Return 0
        End Function

        Public Function DragLeave() As Integer Implements COMDefs.IDropTarget.DragLeave
            Data = Nothing
            Return 0
        End Function

        ''' <summary>
        ''' A file whose name is taken in the folder already is left where it is; one that is no
        ''' longer there (moved in by an earlier paste) is left out.
        ''' </summary>
        Public Function Drop(ByVal pDataObj As ComTypes.IDataObject, ByVal grfKeyState As Integer, ByVal pt1 As Integer, ByVal pt2 As Integer, ByRef pdwEffect As DragDropEffects) As Integer Implements COMDefs.IDropTarget.Drop
            Data = TryCast(pDataObj, System.Windows.Forms.IDataObject)
            Dim effect As DragDropEffects = ChooseEffect(pdwEffect)
            Dim done As Boolean = False
            If effect <> DragDropEffects.None Then
                For Each source As String In CType(Data.GetData(DataFormats.FileDrop), IEnumerable)
                    Dim target As String = System.IO.Path.Combine(FolderPath, System.IO.Path.GetFileName(source))
                    ' A name already taken is skipped without asking, where Explorer asks whether
                    ' to replace it.
                    If System.IO.File.Exists(target) OrElse System.IO.Directory.Exists(target) Then Continue For
                    If Not System.IO.File.Exists(source) AndAlso Not System.IO.Directory.Exists(source) Then Continue For
                    If System.IO.Directory.Exists(source) Then
                        If effect = DragDropEffects.Move Then My.Computer.FileSystem.MoveDirectory(source, target) Else My.Computer.FileSystem.CopyDirectory(source, target)
                    ElseIf effect = DragDropEffects.Move Then
                        My.Computer.FileSystem.MoveFile(source, target)
                    Else
                        My.Computer.FileSystem.CopyFile(source, target)
                    End If
                    done = True
                Next
            End If
            Data = Nothing
            pdwEffect = If(done, effect, DragDropEffects.None)
            Return 0
        End Function
    End Class

End Namespace
