' Stand-in for the Scripting runtime (scrrun.dll): FileSystemObject, Drive and Folder over
' System.IO. Paths may use "\" or "/" as separators. A drive is a mounted file system; a remote
' one is a network mount, and its share name is the source that /proc/mounts gives for it.
Namespace Scripting

    Public Enum DriveTypeConst As Integer
        UnknownType = 0
        Removable = 1
        Fixed = 2
        Remote = 3
        CDRom = 4
        RamDisk = 5
    End Enum

    Public Enum SpecialFolderConst As Integer
        WindowsFolder = 0
        SystemFolder = 1
        TemporaryFolder = 2
    End Enum

    ''' <summary>A key/value store; the program only creates one.</summary>
    Public Class Dictionary
    End Class

    Public Class DictionaryClass
        Inherits Dictionary
    End Class

    Public Class Folder
        Private ReadOnly mPath As String

        Friend Sub New(ByVal path As String)
            mPath = path
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return mPath
            End Get
        End Property
    End Class

    Public Class Drive
        Private ReadOnly info As DriveInfo

        Friend Sub New(ByVal info As DriveInfo)
            Me.info = info
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return info.Name.TrimEnd("\"c)
            End Get
        End Property

        Public ReadOnly Property DriveLetter() As String
            Get
                Return If(Path.Length >= 2 AndAlso Path(1) = ":"c, Path.Substring(0, 1), "")
            End Get
        End Property

        Public ReadOnly Property DriveType() As DriveTypeConst
            Get
                Select Case info.DriveType
                    Case IO.DriveType.Removable : Return DriveTypeConst.Removable
                    Case IO.DriveType.Fixed : Return DriveTypeConst.Fixed
                    Case IO.DriveType.Network : Return DriveTypeConst.Remote
                    Case IO.DriveType.CDRom : Return DriveTypeConst.CDRom
                    Case IO.DriveType.Ram : Return DriveTypeConst.RamDisk
                End Select
                Return DriveTypeConst.UnknownType
            End Get
        End Property

        Public ReadOnly Property ShareName() As String
            Get
                If DriveType <> DriveTypeConst.Remote OrElse Not File.Exists("/proc/mounts") Then Return ""
                For Each line As String In File.ReadAllLines("/proc/mounts")
                    Dim fields() As String = line.Split(" "c)
                    If fields.Length > 1 AndAlso fields(1) = info.Name.TrimEnd("/"c) Then Return fields(0)
                Next
                Return ""
            End Get
        End Property
    End Class

    Public Class FileSystemObject

        Public ReadOnly Property Drives() As IEnumerable
            Get
                Dim all As New ArrayList
                For Each info As DriveInfo In DriveInfo.GetDrives()
                    all.Add(New Drive(info))
                Next
                Return all
            End Get
        End Property

        ''' <summary>The drive part of a path: "c:" for "c:\a", "\\srv\share" for a UNC path, else "".</summary>
        Public Function GetDriveName(ByVal path As String) As String
            If path Is Nothing Then Return ""
            If path.Length >= 2 AndAlso path(1) = ":"c Then Return path.Substring(0, 2)
            If path.StartsWith("\\") Then
                Dim parts() As String = path.Substring(2).Split("\"c)
                If parts.Length >= 2 Then Return "\\" & parts(0) & "\" & parts(1)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' A bare letter such as "c" matches no drive in this stub, while FileSystemObject.GetDrive
        ''' also accepts "c", "c:" and "c:\" for the same drive.
        ''' </summary>
        Public Function GetDrive(ByVal driveSpec As String) As Drive
            For Each d As Drive In Drives
                If String.Compare(d.Path, driveSpec.TrimEnd("\"c), True) = 0 Then Return d
            Next
            Throw New IOException("Drive not found: " & driveSpec)
        End Function

        Private Shared Function LastSeparator(ByVal path As String) As Integer
            Return path.LastIndexOfAny(New Char() {"\"c, "/"c})
        End Function

        ''' <summary>
        ''' Joins with the platform separator, which is "/" on Unix, while
        ''' FileSystemObject.BuildPath puts in a backslash.
        ''' </summary>
        Public Function BuildPath(ByVal path As String, ByVal name As String) As String
            If path = "" OrElse path.EndsWith("\") OrElse path.EndsWith("/") Then Return path & name
            Return path & IO.Path.DirectorySeparatorChar & name
        End Function

        Public Function GetFileName(ByVal path As String) As String
            path = path.TrimEnd("\"c, "/"c)
            Return path.Substring(LastSeparator(path) + 1)
        End Function

        Public Function GetBaseName(ByVal path As String) As String
            Dim name As String = GetFileName(path)
            Dim dot As Integer = name.LastIndexOf("."c)
            Return If(dot < 0, name, name.Substring(0, dot))
        End Function

        Public Function GetParentFolderName(ByVal path As String) As String
            path = path.TrimEnd("\"c, "/"c)
            Dim pos As Integer = LastSeparator(path)
            Return If(pos < 0, "", path.Substring(0, pos))
        End Function

        Public Function FileExists(ByVal fileSpec As String) As Boolean
            Return File.Exists(fileSpec)
        End Function

        ''' <summary>Copies a file; a destination ending in a separator is a folder.</summary>
        Public Sub CopyFile(ByVal source As String, ByVal destination As String, Optional ByVal overWriteFiles As Boolean = True)
            If destination.EndsWith("\") OrElse destination.EndsWith("/") Then destination = BuildPath(destination, GetFileName(source))
            File.Copy(source, destination, overWriteFiles)
        End Sub

        ''' <summary>Deletes a file; with force, a read-only one too.</summary>
        Public Sub DeleteFile(ByVal fileSpec As String, Optional ByVal force As Boolean = False)
            If Not File.Exists(fileSpec) Then Throw New FileNotFoundException("File not found", fileSpec)
            If force Then File.SetAttributes(fileSpec, FileAttributes.Normal)
            File.Delete(fileSpec)
        End Sub

        Public Function GetSpecialFolder(ByVal folderSpec As SpecialFolderConst) As Folder
            Select Case folderSpec
                Case SpecialFolderConst.TemporaryFolder
                    Return New Folder(IO.Path.GetTempPath().TrimEnd(IO.Path.DirectorySeparatorChar))
                Case SpecialFolderConst.SystemFolder
                    Return New Folder(Environment.SystemDirectory)
            End Select
            Return New Folder(Environment.GetFolderPath(Environment.SpecialFolder.Windows))
        End Function

        Public Function GetFileVersion(ByVal fileName As String) As String
            Dim version As String = FileVersionInfo.GetVersionInfo(fileName).FileVersion
            Return If(version, "")
        End Function
    End Class

    Public Class FileSystemObjectClass
        Inherits FileSystemObject
    End Class

End Namespace
