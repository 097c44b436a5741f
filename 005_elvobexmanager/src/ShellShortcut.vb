Imports System.IO
Imports System.Text

''' <summary>
''' Reads a shell link file (.lnk, the shell link binary format): Path is the file or folder it
''' points to, from the link's local base path, else from its relative path (taken from the
''' link's folder); blank when the file is not a readable link.
''' </summary>
Friend Class ShellShortcut
    Private Const HasLinkTargetIDList As Integer = &H1
    Private Const HasLinkInfo As Integer = &H2
    Private Const HasName As Integer = &H4
    Private Const HasRelativePath As Integer = &H8
    Private Const IsUnicode As Integer = &H80
    Private Const VolumeIDAndLocalBasePath As Integer = &H1

    Private myPath As String = ""

    Public Sub New(ByVal linkFile As String)
        Try
            Dim b() As Byte = File.ReadAllBytes(linkFile)
            If b.Length < &H4C OrElse BitConverter.ToInt32(b, 0) <> &H4C Then Return
            Dim flags As Integer = BitConverter.ToInt32(b, &H14)
            Dim pos As Integer = &H4C
            If (flags And HasLinkTargetIDList) <> 0 Then pos += 2 + BitConverter.ToUInt16(b, pos)
            If (flags And HasLinkInfo) <> 0 Then
                Dim info As Integer = pos
                Dim infoFlags As Integer = BitConverter.ToInt32(b, info + 8)
                If (infoFlags And VolumeIDAndLocalBasePath) <> 0 Then
                    myPath = ReadAnsi(b, info + BitConverter.ToInt32(b, info + &H10)) & _
                             ReadAnsi(b, info + BitConverter.ToInt32(b, info + &H18))
                End If
                pos += BitConverter.ToInt32(b, info)
            End If
            If myPath = "" AndAlso (flags And HasRelativePath) <> 0 Then
                Dim unicode As Boolean = (flags And IsUnicode) <> 0
                ' The name comes first in the string data when there is one.
                If (flags And HasName) <> 0 Then pos += 2 + BitConverter.ToUInt16(b, pos) * If(unicode, 2, 1)
                Dim count As Integer = BitConverter.ToUInt16(b, pos)
                Dim relative As String
                If unicode Then
                    relative = Encoding.Unicode.GetString(b, pos + 2, count * 2)
                Else
                    relative = Encoding.Default.GetString(b, pos + 2, count)
                End If
                myPath = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(linkFile), relative))
            End If
        Catch ex As Exception
            myPath = ""
        End Try
    End Sub

    Private Shared Function ReadAnsi(ByVal b() As Byte, ByVal start As Integer) As String
        Dim finish As Integer = Array.IndexOf(b, CByte(0), start)
        If finish < 0 Then finish = b.Length
        Return Encoding.Default.GetString(b, start, finish - start)
    End Function

    ''' <summary>
    ''' The path the link points to.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            Return myPath
        End Get
    End Property
End Class
