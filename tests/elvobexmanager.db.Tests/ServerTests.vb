Public Class ServerTests
    Inherits StructureTest

    <Fact>
    Public Sub ServerStructureIsCreatedFromTheTemplateAndOpened()
        ' The server stand-in keeps its databases in this test's folder.
        Environment.SetEnvironmentVariable("ADODB_SERVER_FOLDER", Folder)
        Dim template As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.nf4")
        Using closer As New DialogCloser, owner As New Form
            ' As the server manager creates a database, then a structure in it.
            Dim admin As New SqlAdminManager(owner)
            Assert.True(admin.OpenConnection("local", "", "", False))
            Assert.True(admin.CreateDB("Elvobex", "SQLOLEDB", New EmptyProgressUI))
            admin.CloseConnection()
            Dim id As Short = New SqlAdminManager(owner).CreateProject("local", "SQLOLEDB", "Elvobex", template, "Cases", "Law", Folder, New EmptyProgressUI)
            Assert.NotEqual(0S, id)

            Dim db As DbMain = Open(Function(d) d.SqlServerConnection.OpenStructureServer("local", "Elvobex", "SQLOLEDB", CStr(id), False))
            Assert.NotNull(db)
            Assert.Equal("Cases", db.GetTitle())
            ' A second user sees the first.
            Dim second As DbMain = Open(Function(d) d.SqlServerConnection.OpenStructureServer("local", "Elvobex", "SQLOLEDB", CStr(id), False))
            Assert.Equal(2, second.UserList.GetList().Count)
            Dim root As Integer = db.TreeModel.RootID
            AddNode(db, root, "Smith")
            Assert.Equal("New node,Smith", ChildTitles(db, root))
            Assert.False(closer.HadToClose)
        End Using
    End Sub
End Class
