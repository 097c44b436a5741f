Imports System.IO
Imports elvobex.lib
Imports elvobex.manager.controls

''' <summary>
''' The document search index of the open structure (its index folder, DocOperations.IndexFolder,
''' in the document folder). Here the document search reads the files of the document folder
''' themselves, so every document counts as indexed at its last change; the index folder holds
''' only what an earlier index left.
''' </summary>
Friend Class SearchEngineManager
    Protected mm As MainManager

    Public Sub HandleEvent(ByVal ev As NfEvent)
        Select Case ev.Type
            Case NfEvent.EventTypeEnum.StartApp
                mm = ev.MainManager
        End Select
    End Sub

    ''' <summary>
    ''' The documents of the document folder as rows of the index list (name, folder, last
    ''' change, indexed, index date). False when no structure is open or its document folder does
    ''' not exist.
    ''' </summary>
    Public Function LoadIndex(ByRef results As ListViewItem()) As Boolean
        If mm Is Nothing OrElse Not mm.IsProjectLoaded() Then Return False
        Dim folder As String = mm.DocOperations.DocFolder
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return False

        Dim indexFolder As String = mm.DocOperations.IndexFolder
        Dim rows As New List(Of ListViewItem)
        For Each file As String In Directory.GetFiles(folder, "*", SearchOption.AllDirectories)
            If Not String.IsNullOrEmpty(indexFolder) AndAlso file.StartsWith(indexFolder, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim lastWrite As Date = IO.File.GetLastWriteTime(file)
            rows.Add(New ListViewItem(New String() {Path.GetFileName(file), Path.GetDirectoryName(file), _
                                                    lastWrite.ToString(), Languages.GetString("Yes"), lastWrite.ToString()}))
        Next
        results = rows.ToArray()
        Return True
    End Function

    ''' <summary>
    ''' Deletes the index folder of the open structure.
    ''' </summary>
    Public Sub DeleteIndex()
        If mm Is Nothing OrElse Not mm.IsProjectLoaded() Then Return
        Dim indexFolder As String = mm.DocOperations.IndexFolder
        If Not String.IsNullOrEmpty(indexFolder) AndAlso Directory.Exists(indexFolder) Then
            Directory.Delete(indexFolder, True)
        End If
    End Sub
End Class
