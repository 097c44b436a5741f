Namespace db
    ''' <summary>
    ''' Carries the files of a duplicated branch to the target structure's document folder.
    ''' </summary>
    Public Interface IFileStorageManager
        Function Transport(ByVal source As StructureRecord, ByRef targetPath As String) As Boolean
        Function CommitTransport(ByVal defaultOverWrite As Boolean) As Boolean
    End Interface
End Namespace
