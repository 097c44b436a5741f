Public Class ServerTests
    Inherits StructureTest

    ''' <summary>
    ''' As the server manager creates a database, then a structure in it from the template; the
    ''' server stand-in keeps its databases in this test's folder. Returns the structure's ID.
    ''' </summary>
    Private Function NewServerStructure(ByVal owner As Form) As Short
        Environment.SetEnvironmentVariable("ADODB_SERVER_FOLDER", Folder)
        Dim admin As New SqlAdminManager(owner)
        Assert.True(admin.OpenConnection("local", "", "", False))
        Assert.True(admin.CreateDB("Elvobex", "SQLOLEDB", New EmptyProgressUI))
        admin.CloseConnection()
        Dim template As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.nf4")
        Return New SqlAdminManager(owner).CreateProject("local", "SQLOLEDB", "Elvobex", template, "Cases", "Law", Folder, New EmptyProgressUI)
    End Function

    Private Function OpenOnServer(ByVal id As Short) As DbMain
        Return Open(Function(d) d.SqlServerConnection.OpenStructureServer("local", "Elvobex", "SQLOLEDB", CStr(id), False))
    End Function

    <Fact>
    Public Sub ServerStructureIsCreatedFromTheTemplateAndOpened()
        Using closer As New DialogCloser, owner As New Form
            Dim id As Short = NewServerStructure(owner)
            Assert.NotEqual(0S, id)
            Dim db As DbMain = OpenOnServer(id)
            Assert.NotNull(db)
            Assert.Equal("Cases", db.GetTitle())
            ' A second user sees the first.
            Assert.Equal(2, OpenOnServer(id).UserList.GetList().Count)
            AddNode(db, db.TreeModel.RootID, "Smith")
            Assert.Equal("New node,Smith", ChildTitles(db, db.TreeModel.RootID))
            Assert.False(closer.HadToClose)
        End Using
    End Sub

    <Fact>
    Public Sub ServerStructureIsExportedToAFile()
        Using closer As New DialogCloser, owner As New Form
            Dim server As DbMain = OpenOnServer(NewServerStructure(owner))
            AddNode(server, server.TreeModel.RootID, "Smith")
            ' As the structure browser saves a server structure as a file.
            Dim file As String = NewStructure("Export")
            Dim target As DbMain = Open(file)
            DBUtil.CopyNodesAndItemsTables(server.CreateCursor(DataFeaturesEnum.searchByIndex, CursorType.dynaCursor), target.CreateCursor(DataFeaturesEnum.searchByIndex, CursorType.smallCursor), New EmptyProgressUI)
            target.Properties.RootNode = server.Properties.RootNode
            target.CloseStructure()
            target = Open(file)
            Assert.Equal("New node,Smith", ChildTitles(target, target.TreeModel.RootID))
            Assert.False(closer.HadToClose)
        End Using
    End Sub
End Class
