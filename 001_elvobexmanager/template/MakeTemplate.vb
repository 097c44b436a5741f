' Makes the template structure file that ships with the program: runs the layout script on an
' empty file, then lets the data layer add what an empty structure holds (root node and item,
' project ID, one blank first-level node) and sign it, as the program itself does.
Module MakeTemplate

    ''' <summary>Arguments: the layout script, the template file to write.</summary>
    Sub Main(ByVal args As String())
        Dim script As String = args(0), target As String = args(1)
        languages.Languages.Initialize()
        GlobalDeclarations.Options = New AppOptions(Nothing)
        ' The program counts as version 99 when no installed version is found (AppMain), which
        ' passes the layout's MinViewerVersion.
        GlobalDeclarations.VersionMajor = 99

        File.WriteAllBytes(target, New Byte() {})
        Dim connection As New ADODB.Connection With {.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & target}
        connection.Open()
        For Each statement As String In File.ReadAllLines(script)
            If statement.Trim() <> "" AndAlso Not statement.StartsWith("--") Then connection.Execute(statement)
        Next
        connection.Close()

        Dim template As New db.DbMain(Nothing, True)
        If Not template.JetConnection.OpenStructureFile(target, True, False) Then Throw New IOException("The template " & target & " does not open.")
        template.ClearProject()
        template.CreateID(True)
        ' A structure keeps at least one first-level node (the last one can't be deleted), and a
        ' new server structure is made of the template's first-level branches: the template holds
        ' one, a blank node as the New command makes it.
        Dim trans As db.Transaction = template.PrepareTransaction("Template")
        trans.Begin()
        Dim item As elvobex.lib.GuidString = Nothing
        template.TreeModel.AttachBlankNode(trans, template.Properties.RootNode, False, Nothing, True, False, True, item, Nothing, False)
        Dim record As db.StructureRecord = template.TreeModel.FetchItem(item, DataFeaturesEnum.None, CursorType.keyset)
        record.TryLock(ReadWriteEnum.Write)
        record.Title = languages.Languages.GetString(399)
        record.Update()
        record.Cursor.Close()
        trans.Commit()
        template.Properties.SignDB()
        template.CloseStructure()
    End Sub

End Module
