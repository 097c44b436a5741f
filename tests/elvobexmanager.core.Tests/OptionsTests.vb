Imports System.IO

Public Class OptionsTests
    <Fact>
    Public Sub OptionsAreWrittenAndReadBackAndAPolicyWins()
        languages.Initialize()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' An administrator's policy file fixes the window width.
        Dim policy As New IniOptions With {.IniFileName = Path.Combine(folder, "RenleLio.Overrides.ini")}
        File.WriteAllText(policy.IniFileName, "[Layout]" & vbCrLf & "FormWidth=1234" & vbCrLf)

        Dim written As New AppOptions(policy) With {.IniFileName = Path.Combine(folder, "NormMgr4.ini")}
        written.SortString = "Title"
        written.FormWidth = 800
        written.MRU.Add("C:\Data\First.nf4")
        written.SearchEngine = GlobalDeclarations.SearchEngineTypeEnum.LuceneSearch
        written.WriteOptions(False)

        Dim read As New AppOptions(policy) With {.IniFileName = written.IniFileName}
        read.ReadOptions()
        Assert.Equal("Title", read.SortString)
        Assert.Equal(GlobalDeclarations.SearchEngineTypeEnum.LuceneSearch, read.SearchEngine)
        Assert.Equal(New Object() {"C:\Data\First.nf4"}, read.MRU.ToArray())
        Assert.Equal(1234S, read.FormWidth)
        Assert.DoesNotContain("FormWidth", File.ReadAllText(written.IniFileName))
        Directory.Delete(folder, True)
    End Sub
End Class
