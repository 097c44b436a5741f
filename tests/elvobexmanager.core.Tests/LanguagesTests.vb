Public Class LanguagesTests
    <Fact>
    Public Sub ParametersAndReferencesAreFilledIn()
        ' The texts come from this project's own small table instead of the program's.
        Dim table = GetType(languages.Languages).GetField("rmStrings", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim previous = table.GetValue(Nothing)
        table.SetValue(Nothing, New Resources.ResourceManager("elvobex.manager.core.Tests.TestStrings", GetType(LanguagesTests).Assembly))
        Try
            Assert.Equal("Found 1 Node in Archive", languages.GetString("Found", 1))
            ' Only the referenced texts are lowercased; a "%%" reference takes its plural.
            Assert.Equal("Found 3 nodes in archive", languages.GetString2("Found", True, True, 3))
            Assert.Equal("NoSuchId", languages.GetString("NoSuchId"))
        Finally
            table.SetValue(Nothing, previous)
        End Try
    End Sub
End Class
