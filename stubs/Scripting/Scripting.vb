' Stand-in for the Scripting runtime (scrrun.dll): FileSystemObject and Drive over System.IO.
' A drive is a mounted file system; a remote one is a network mount, and its share name is the
' source that /proc/mounts gives for it.

Namespace Scripting

    Public Enum DriveTypeConst As Integer
        UnknownType = 0
        Removable = 1
        Fixed = 2
        Remote = 3
        CDRom = 4
        RamDisk = 5
    End Enum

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

        Public Function GetDrive(ByVal driveSpec As String) As Drive
            For Each d As Drive In Drives
                If String.Compare(d.Path, driveSpec.TrimEnd("\"c), True) = 0 Then Return d
            Next
            Throw New IOException("Drive not found: " & driveSpec)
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
