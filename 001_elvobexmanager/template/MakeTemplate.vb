' Makes the template structure file that ships with the program: runs the layout script on an
' empty file, then lets the data layer add what an empty structure holds (root node and item,
' project ID) and sign it, as the program itself does.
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
        template.Properties.SignDB()
        template.CloseStructure()
    End Sub

End Module
