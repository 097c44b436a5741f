' Stand-in for Shell32, the shell's automation library. There is no Windows Explorer here: the
' shell has no windows open, so no folder view is ever found to select a file in.
Namespace Shell32

    Public Class Shell
        ''' <summary>The open shell windows (none), or the one at an index (Nothing).</summary>
        Public Function Windows(Optional ByVal index As Object = Nothing) As Object
            If index IsNot Nothing Then Return Nothing
            Return New List(Of Object)
        End Function
    End Class

    Public Class ShellFolderView
        Public ReadOnly Property Folder As Folder

        Public Sub SelectItem(ByVal vItem As Object, ByVal dwFlags As Integer)
        End Sub
    End Class

    Public Class Folder
        Public Function ParseName(ByVal bName As String) As FolderItem
            Return New FolderItem With {.Name = bName}
        End Function
    End Class

    Public Class FolderItem
        Public Property Name As String
    End Class

End Namespace
