' The tests share the converters' module state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes every window the conversion shows (the note that the compaction tool is missing, say) a
''' moment after it opens.
''' </summary>
Friend Class DialogCloser
    Implements IDisposable

    ''' <summary>
    ''' Every 200 ms the tick closes all open forms, so no window shown during a conversion can
    ''' stall the test.
    ''' </summary>
    Private WithEvents Timer As New Timer With {.Interval = 200}

    Public Sub New()
        Timer.Start()
    End Sub

    Private Sub CloseAll() Handles Timer.Tick
        ' The forms are copied into an ArrayList first, because closing one removes it from
        ' Application.OpenForms while the loop runs.
        For Each f As Form In New ArrayList(Application.OpenForms)
            f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub
End Class

''' <summary>
''' xUnit makes one instance per test, so each test gets its own temp folder. The constructor
''' creates it, and Dispose removes it with its contents.
''' </summary>
Public Class ConversionTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "conv" & Guid.NewGuid().ToString("N"))
    Private ReadOnly OldFile As String = Path.Combine(Folder, "Letters.nfx")

    Public Sub New()
        elvobex.manager.languages.Languages.Initialize()
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Converts the file as the db layer does when it opens an older file.</summary>
    Private Function Convert(ByVal file As String) As String
        Using owner As New Form, closer As New DialogCloser
            ' Returns the path of the converted file, or Nothing when the conversion fails. The
            ' owner form and the closer are disposed afterwards.
            Return ConvLibrary.DoConvertDatabase(owner, file, True, Folder, New EmptyProgressUI)
        End Using
    End Function

    Private Shared Function Rows(ByVal c As ADODB.Connection, ByVal sql As String) As List(Of Object())
        Dim list As New List(Of Object())
        ' Reads every row of the result, each as an array of its field values in column order.
        Dim rs As ADODB.Recordset = c.Execute(sql)
        Do Until rs.EOF
            list.Add(rs.Fields.Cast(Of ADODB.Field).Select(Function(f) f.Value).ToArray())
            rs.MoveNext()
        Loop
        Return list
    End Function

    Public Shared ReadOnly Property AllMarkers As IEnumerable(Of Object())
        Get
            ' Wraps each marker in its own argument array, so the theory runs once per old layout.
            Return OldLayouts.Markers.Select(Function(m) New Object() {m})
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(AllMarkers))>
    Public Sub OlderLayoutBecomesTheCurrentLayoutWithItsNodesAndItems(ByVal marker As String)
        ' v is the marker's index, 0 for the oldest; it decides the stylesheet and keyword results
        ' expected below.
        Dim v As Integer = Array.IndexOf(OldLayouts.Markers, marker)
        OldLayouts.Create(OldFile, marker)

        Dim converted As String = Convert(OldFile)

        ' The converted file is written beside the old one in Folder, with the .nf4 extension.
        Assert.Equal(Path.Combine(Folder, "Letters.nf4"), converted)
        Dim c As ADODB.Connection = OldLayouts.Open(converted)
        Try
            ' Whatever the old layout, the result carries DBVersion 4.0.0.162.
            Assert.Equal("4.0.0.162", Rows(c, "SELECT Wert1 FROM Information WHERE Parameter = 'DBVersion'").Single()(0))
            ' Joins each editable, provider-0 node to its item, giving title, text, path, node id,
            ' parent id and the StructElem flag.
            Dim nodes As List(Of Object()) = Rows(c, "SELECT Items.Title, Items.[Text], Items.Path, Nodes.ID, Nodes.ParentID, Nodes.StructElem " &
                                                     "FROM Nodes INNER JOIN Items ON Nodes.ItemGUID = Items.GUID WHERE Nodes.NodeReadOnly = 0 AND Items.SourceProvider = 0")
            Dim letters As Object() = nodes.Single(Function(n) n(1).ToString().Contains("<p>Letters to customers</p>"))
            Dim smith As Object() = nodes.Single(Function(n) n(1).ToString().Contains("<p>Smith and Sons</p>"))
            Dim link As Object() = nodes.Single(Function(n) "http://example.org/".Equals(n(2)))
            Assert.StartsWith("Letters", CStr(letters(0)))
            Assert.StartsWith("Smith", CStr(smith(0)))
            ' Smith and the web link must both hang under the Letters node.
            Assert.Equal({letters(3), letters(3)}, {smith(4), link(4)})
            ' Letters and Smith are structure elements, and the link is not.
            Assert.Equal({True, True, False}, {letters(5), smith(5), link(5)})
            ' The text style stored before 4.0 becomes the stylesheet; the 3.0 keywords point at items.
            Assert.Equal(v < 5, Rows(c, "SELECT Wert2 FROM Information WHERE Parameter = 'CSS'").Exists(Function(r) r(0).ToString().Contains("color: Red")))
            ' Only the 3.0 layout (v = 3) has a keyword; its RefID of 20 is the note of Letters,
            ' so after conversion it must point at the Letters item.
            Assert.Equal(v = 3, Rows(c, "SELECT Items.Title FROM TxtIndex INNER JOIN Items ON TxtIndex.ItemGUID = Items.GUID").Exists(Function(r) r(0).Equals(letters(0))))
        Finally
            ' Closing in Finally releases the Jet file, so Dispose can delete the folder even
            ' after a failed assert.
            c.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FailedConversionLeavesTheFileUntouched()
        OldLayouts.Create(OldFile, "2001.2")
        Dim c As ADODB.Connection = OldLayouts.Open(OldFile)
        ' Without Faelle, the 2001.2 file can't be converted.
        c.Execute("DROP TABLE Faelle")
        c.Close()
        Dim before As Byte() = File.ReadAllBytes(OldFile)

        ' A failed conversion returns Nothing. It must leave the old file byte for byte the same
        ' and write no .nf4 file.
        Assert.Null(Convert(OldFile))

        Assert.Equal(before, File.ReadAllBytes(OldFile))
        Assert.False(File.Exists(Path.Combine(Folder, "Letters.nf4")))
    End Sub

    <Fact>
    Public Sub LayoutWithoutItemsIsConverted()
        OldLayouts.Create(OldFile, "3.5.0.1")
        Dim c As ADODB.Connection = OldLayouts.Open(OldFile)
        ' A 3.5 file whose Items table is empty must still convert.
        c.Execute("DELETE FROM Items")
        c.Close()

        Assert.Equal(Path.Combine(Folder, "Letters.nf4"), Convert(OldFile))
    End Sub

End Class
