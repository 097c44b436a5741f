' The tests share the program's module state (string table, options, licence in the registry), so
' they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes any window still open (a message box, say) a second after it is created, or answers it
''' with the given button, and tells whether it had to: a dialog the code shows then fails the test
''' instead of blocking it.
''' </summary>
Friend Class DialogCloser
    Implements IDisposable

    Private WithEvents Timer As New Timer With {.Interval = 1000}
    Private ReadOnly Answer As String
    Public HadToClose As Boolean

    Public Sub New(Optional ByVal answer As String = Nothing)
        Me.Answer = answer
        Timer.Start()
    End Sub

    Private Sub CloseAll() Handles Timer.Tick
        For Each f As Form In New ArrayList(Application.OpenForms)
            HadToClose = True
            Dim button As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer)
            If button Is Nothing Then f.Close() Else button.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub
End Class

''' <summary>
''' Makes and opens structures as the program does: each test gets a folder of its own, a new
''' structure is a copy of the template that ships with the program, and a DbMain opens it with the
''' user's access rights.
''' </summary>
Public MustInherit Class StructureTest
    Implements IDisposable

    Private Shared Features As LicenseFeatures
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "db" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Opened As New List(Of DbMain)

    ''' <summary>
    ''' Starts as the program does: the string table, the options, the version (99 when none is
    ''' installed, as here), an empty command line and the program licence, here the 30-day demo that the licence assistant offers,
    ''' stored and loaded by the licensing code.
    ''' </summary>
    Protected Sub New()
        Directory.CreateDirectory(Folder)
        If Features IsNot Nothing Then Return
        languages.Initialize()
        GlobalDeclarations.Options = New AppOptions(Nothing)
        GlobalDeclarations.VersionMajor = 99
        GlobalDeclarations.OriginalParams = New NormParams
        Dim helper As New LicensingHelper
        Dim chosen As New LicenseData With {.LicenseID = ""}
        helper.CreateEvaluationLicense(chosen)
        helper.StoreLicense(chosen, False, Nothing)
        Dim stored As New LicenseData With {.LicenseID = ""}
        Assert.True(helper.LoadLicense(stored))
        ' Read into memory, the stored licence is removed again, so the tests leave none behind.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Elvobex\Manager\4.0\License", False)
        Features = New LicenseFeatures(False)
        Features.SetLicense(stored)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each db As DbMain In Opened
            If db.ConnectionOpen Then db.CloseStructure()
        Next
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>A new structure: a copy of the template, opened once to give it an ID of its own.</summary>
    Protected Function NewStructure(Optional ByVal name As String = "Structure") As String
        Dim file As String = Path.Combine(Folder, name & ".nf4")
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Template.nf4"), file)
        Dim db As DbMain = Open(file)
        db.CreateID(True)
        db.CloseStructure()
        Return file
    End Function

    ''' <summary>Opens a structure file; Nothing when the open is refused.</summary>
    Protected Function Open(ByVal file As String, Optional ByVal readOnlyMode As Boolean = False, Optional ByVal exclusive As Boolean = False) As DbMain
        Return Open(Function(db) db.JetConnection.OpenStructureFile(file, False, readOnlyMode, exclusive))
    End Function

    ''' <summary>Opens a structure with the user's access rights; Nothing when the open is refused.</summary>
    Protected Function Open(ByVal openStructure As Func(Of DbMain, Boolean)) As DbMain
        Dim db As New DbMain(Nothing, True)
        db.UserAccess = New UserAccessClass
        db.UserAccess.SetLicenseFeatures(Features, False)
        If Not openStructure(db) Then Return Nothing
        Opened.Add(db)
        Return db
    End Function

    ''' <summary>
    ''' A new node with its title, as a new node is made by the tree (at the end of the parent's
    ''' children, or above a sibling) and then filled, in one transaction.
    ''' </summary>
    Protected Shared Function AddNode(ByVal db As DbMain, ByVal parentID As Integer, ByVal title As String, Optional ByVal siblingID As Object = Nothing) As Integer
        Dim trans As Transaction = db.PrepareTransaction("New")
        trans.Begin()
        Dim guid As GuidString = Nothing
        Dim id As Integer = db.TreeModel.AttachBlankNode(trans, parentID, siblingID IsNot Nothing, siblingID, True, False, True, guid, Nothing, False)
        Dim item As StructureRecord = db.TreeModel.FetchItem(guid, DataFeaturesEnum.None, CursorType.keyset)
        item.TryLock(ReadWriteEnum.Write)
        item.Title = title
        item.Update()
        item.Cursor.Close()
        trans.Commit()
        Return id
    End Function

    ''' <summary>The titles of a node's children, in their order.</summary>
    Protected Shared Function ChildTitles(ByVal db As DbMain, ByVal parentID As Integer) As String
        Dim titles As New List(Of String)
        For Each id As Integer In db.TreeModel.GetChildNodeIDs(parentID)
            Dim rec As StructureRecord = db.TreeModel.FetchNodeWithItem(id, DataFeaturesEnum.None, CursorType.ReadOnly)
            rec.TryLock()
            titles.Add(rec.Title)
            rec.Cursor.Close()
        Next
        Return String.Join(",", titles)
    End Function

    ''' <summary>The positions of a node's children, in their order.</summary>
    Protected Shared Function ChildPositions(ByVal db As DbMain, ByVal parentID As Integer) As String
        Dim positions As New List(Of Integer)
        For Each id As Integer In db.TreeModel.GetChildNodeIDs(parentID)
            Dim rec As StructureRecord = db.TreeModel.FetchNode(id)
            rec.TryLock()
            positions.Add(rec.Pos)
            rec.Cursor.Close()
        Next
        Return String.Join(",", positions)
    End Function

    ''' <summary>Changes a structure file with another tool, outside the program.</summary>
    Protected Shared Sub ExecuteOutside(ByVal file As String, ByVal sql As String)
        Dim outside As New ADODB.Connection With {.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file}
        outside.Open()
        outside.Execute(sql)
        outside.Close()
    End Sub

End Class
