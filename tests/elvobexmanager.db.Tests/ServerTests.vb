''' <summary>
''' Tests structures kept on a server: created from the template or from a structure file, opened,
''' counted by users, exported back to a file and deleted. NewServerStructure points the server at
''' the test's folder, makes the database and one structure in it, and returns that structure's ID.
''' OpenOnServer opens a structure by that ID through the base class's Open. Each test runs inside a
''' DialogCloser with an owner form, and HadToClose shows whether a dialog came up.
''' </summary>
Public Class ServerTests
    Inherits StructureTest

    ''' <summary>
    ''' As the server manager creates a database, then a structure in it from the template; the
    ''' server stand-in keeps its databases in this test's folder. Returns the structure's ID.
    ''' </summary>
    Private Function NewServerStructure(ByVal owner As Form) As Short
        ' The variable is set before any manager connects, so the databases are made in this
        ' test's folder.
        Environment.SetEnvironmentVariable("ADODB_SERVER_FOLDER", Folder)
        Dim admin As New SqlAdminManager(owner)
        ' The first manager only makes the database and closes its connection; a second manager
        ' then creates the structure in it.
        Assert.True(admin.OpenConnection("local", "", "", False))
        Assert.True(admin.CreateDB("Elvobex", "SQLOLEDB", New EmptyProgressUI))
        admin.CloseConnection()
        Dim template As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.nf4")
        ' "Cases" becomes the structure's title, which the first test reads back with GetTitle.
        Return New SqlAdminManager(owner).CreateProject("local", "SQLOLEDB", "Elvobex", template, "Cases", "Law", Folder, New EmptyProgressUI)
    End Function

    Private Function OpenOnServer(ByVal id As Short) As DbMain
        ' The structure ID is passed as its string form.
        Return Open(Function(d) d.SqlServerConnection.OpenStructureServer("local", "Elvobex", "SQLOLEDB", CStr(id), False))
    End Function

    <Fact>
    Public Sub ServerStructureIsCreatedFromTheTemplateAndOpened()
        Using closer As New DialogCloser, owner As New Form
            Dim id As Short = NewServerStructure(owner)
            ' A created structure must get an ID other than 0.
            Assert.NotEqual(0S, id)
            Dim db As DbMain = OpenOnServer(id)
            Assert.NotNull(db)
            Assert.Equal("Cases", db.GetTitle())
            ' A second user sees the first.
            Assert.Equal(2, OpenOnServer(id).UserList.GetList().Count)
            AddNode(db, db.TreeModel.RootID, "Smith")
            ' Closing and reopening shows that the new node was stored on the server.
            db.CloseStructure()
            db = OpenOnServer(id)
            ' "New node" comes from the template, and Smith is added after it.
            Assert.Equal("New node,Smith", ChildTitles(db, db.TreeModel.RootID))
            Assert.False(closer.HadToClose)
        End Using
    End Sub

    <Fact>
    Public Sub StructureFileIsImportedAndExportedBackWithTheSameNodes()
        Using closer As New DialogCloser, owner As New Form
            Dim file As String = NewStructure("Source")
            Dim source As DbMain = Open(file)
            AddNode(source, AddNode(source, source.TreeModel.RootID, "Smith"), "Jones")
            source.CloseStructure()
            ' As the structure browser imports a file: a new server structure made from it.
            NewServerStructure(owner)
            ' The structure file takes the template's place as the source of the new structure.
            Dim id As Short = New SqlAdminManager(owner).CreateProject("local", "SQLOLEDB", "Elvobex", file, "Imported", "", Path.Combine(Folder, "Imported"), New EmptyProgressUI)
            Dim server As DbMain = OpenOnServer(id)
            ' Index 1 is Smith, because the template's "New node" comes first.
            Dim smith As Integer = server.TreeModel.GetChildNodeIDs(server.TreeModel.RootID)(1)
            Assert.Equal("New node,Smith", ChildTitles(server, server.TreeModel.RootID))
            Assert.Equal("Jones", ChildTitles(server, smith))
            Dim exported As String = NewStructure("Export")
            Dim target As DbMain = Open(exported)
            ' The server's node and item tables are copied into the new file's tables.
            Assert.True(DBUtil.CopyNodesAndItemsTables(server.CreateCursor(DataFeaturesEnum.searchByIndex, CursorType.dynaCursor), target.CreateCursor(DataFeaturesEnum.searchByIndex, CursorType.smallCursor)))
            ' The root node is copied as well, so the file's tree starts at the same node as the
            ' server's.
            target.Properties.RootNode = server.Properties.RootNode
            target.CloseStructure()
            target = Open(exported)
            Assert.Equal("New node,Smith", ChildTitles(target, target.TreeModel.RootID))
            ' The server's ID for Smith finds Jones in the file, so the copy keeps node IDs.
            Assert.Equal("Jones", ChildTitles(target, smith))
            Assert.False(closer.HadToClose)
        End Using
    End Sub

    <Fact>
    Public Sub DeletedStructureLeavesTheOthers()
        Using closer As New DialogCloser, owner As New Form
            Dim kept As Short = NewServerStructure(owner)
            Dim template As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.nf4")
            Dim gone As Short = New SqlAdminManager(owner).CreateProject("local", "SQLOLEDB", "Elvobex", template, "Old", "", Path.Combine(Folder, "Old"), New EmptyProgressUI)
            ' As the browser deletes: the structure opened exclusively, then deleted.
            Dim db As DbMain = Open(Function(d) d.SqlServerConnection.OpenStructureServer("local", "Elvobex", "SQLOLEDB", CStr(gone), False, True))
            ' The structure is deleted from the connection that opened it.
            Assert.True(db.SqlServerConnection.DeleteProject())
            Dim structures As SqlServerConnection.StructureRecords = db.SqlServerConnection.FetchStructures(False)
            Assert.True(structures.MoveFirst())
            Assert.Equal(kept, structures.getStructureID())
            ' Only the kept structure is still listed.
            Assert.False(structures.MoveNext())
            structures.Close()
            db.CloseStructure()
            Dim other As DbMain = OpenOnServer(kept)
            Assert.Equal("New node", ChildTitles(other, other.TreeModel.RootID))
            Assert.False(closer.HadToClose)
            ' The deleted one is gone: its open is refused with a message.
            Assert.Null(OpenOnServer(gone))
            Assert.True(closer.HadToClose)
        End Using
    End Sub

    <Fact>
    Public Sub WindowThatHadAnotherServerStructureCountsTheUsersOfTheNewOne()
        Using closer As New DialogCloser, owner As New Form
            Dim first As Short = NewServerStructure(owner)
            Dim template As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.nf4")
            Dim second As Short = New SqlAdminManager(owner).CreateProject("local", "SQLOLEDB", "Elvobex", template, "Second", "", Path.Combine(Folder, "Second"), New EmptyProgressUI)
            ' As a window opens one structure after another in the same DbMain, counting its users
            ' for the title bar each time.
            Dim db As DbMain = OpenOnServer(first)
            Assert.Equal(1, db.UserList.GetUserCount())
            db.CloseStructure()
            ' The same DbMain opens the second structure directly, without a new DbMain.
            Assert.True(db.SqlServerConnection.OpenStructureServer("local", "Elvobex", "SQLOLEDB", CStr(second), False))
            ' The count is 1 again, so the user of the first structure is not carried over.
            Assert.Equal(1, db.UserList.GetUserCount())
            Assert.False(closer.HadToClose)
        End Using
    End Sub
End Class
