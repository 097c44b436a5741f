''' <summary>
''' Checks text lookup through languages. After InitLibrary, the library's own string table answers,
''' and an id with no text comes back as itself. After Initialize with a resource manager, arguments
''' fill the placeholders of a text.
''' </summary>
Public Class LanguagesTests
    <Fact>
    Public Sub LibraryTextsComeFromItsStringTable()
        AppServices.InitLibrary(Nothing, "Test")
        Assert.Equal("Cancel", languages.GetString("Cancel"))
        Assert.Equal("Remember my choice", languages.GetString("DlgRecallChoice"))
        ' An id without a text comes back as itself.
        Assert.Equal("NoSuchId", languages.GetString("NoSuchId"))
    End Sub

    <Fact>
    Public Sub ParametersAndReferencesAreFilledIn()
        ' This switches lookups to the TestStrings resources of the test assembly.
        languages.Initialize(New Resources.ResourceManager("elvobex.lib.Tests.TestStrings", GetType(LanguagesTests).Assembly))
        Assert.Equal("Copy 3 of report to Archive", languages.GetString("Copy", 3, "report"))
        Assert.Equal("Seven", languages.GetString(7))
        ' Only the referenced texts are lowercased.
        Assert.Equal("Copy 1 of x to archive", languages.GetString2("Copy", True, False, 1, "x"))
    End Sub
End Class
