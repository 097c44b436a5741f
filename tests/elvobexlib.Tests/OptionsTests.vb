''' <summary>
''' Checks the option stores: an IniOptions on a new temporary ini file, and a RegOptions under a
''' new key of the current user's registry. The nested subclasses only make the protected OptionIO,
''' OptionPasswordIO and SetOverrides callable from the tests. A read returns True only when the key
''' holds a value; otherwise it hands back the default. A store given overrides reads from them
''' first and refuses to write keys they hold.
''' </summary>
Public Class OptionsTests
    ''' <summary>
    ''' The dir argument chooses whether value is written from or filled in.
    ''' </summary>
    Private Class TestIniOptions
        Inherits IniOptions

        Public Function Io(ByVal dir As nfIODirEnum, ByRef value As Object, ByVal key As String, ByVal def As Object) As Boolean
            Return OptionIO(dir, value, key, def)
        End Function

        Public Function Password(ByVal dir As nfIODirEnum, ByRef pwd As String, ByVal key As String) As Boolean
            Return OptionPasswordIO(dir, pwd, key)
        End Function
    End Class

    ''' <summary>
    ''' Binds RegOptions to HKEY_CURRENT_USER under the given path.
    ''' </summary>
    Private Class TestRegOptions
        Inherits RegOptions

        Public Sub New(ByVal path As String)
            MyBase.New(Microsoft.Win32.Registry.CurrentUser, path)
        End Sub

        Public Function Io(ByVal dir As nfIODirEnum, ByRef value As Object, ByVal key As String, ByVal def As Object) As Boolean
            Return OptionIO(dir, value, key, def)
        End Function

        Public Sub UseOverrides(ByVal o As Options)
            SetOverrides(o)
        End Sub
    End Class

    ''' <summary>
    ''' A GUID in the file name gives each test its own ini file in the temp folder.
    ''' </summary>
    Private Shared Function NewIni() As TestIniOptions
        Return New TestIniOptions With {.IniFileName = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".ini")}
    End Function

    <Fact>
    Public Sub IniOptionsWriteAndReadBackValuesAndPassword()
        Dim o As TestIniOptions = NewIni()
        o.Io(Options.nfIODirEnum.nfWrite, "Hello", "Greeting", "")
        o.Io(Options.nfIODirEnum.nfWrite, 42, "Count", 0)
        Dim text As Object = Nothing, count As Object = Nothing, missing As Object = Nothing
        Assert.True(o.Io(Options.nfIODirEnum.nfRead, text, "Greeting", "x"))
        o.Io(Options.nfIODirEnum.nfRead, count, "Count", 0)
        ' The Nothing key was never written, so the read reports False and hands back the default.
        Assert.False(o.Io(Options.nfIODirEnum.nfRead, missing, "Nothing", "default"))
        Assert.Equal("Hello", text)
        Assert.Equal(42, count)
        Assert.Equal("default", missing)

        o.Password(Options.nfIODirEnum.nfWrite, "s3cret", "Pwd")
        Dim back As String = Nothing
        o.Password(Options.nfIODirEnum.nfRead, back, "Pwd")
        Assert.Equal("s3cret", back)
        ' The password reads back unchanged, yet the plain text appears nowhere in the ini file.
        Assert.DoesNotContain("s3cret", IO.File.ReadAllText(o.IniFileName))
    End Sub

    <Fact>
    Public Sub StringListSkipsEmptyEntriesAndBlanksTheRest()
        Dim o As TestIniOptions = NewIni()
        ' The second write replaces the first. The entry "0" counts as empty and is skipped on
        ' read, so asking for up to 5 entries yields only x and y.
        o.WriteStringList(New ArrayList({"a", "b", "c"}), 3, "Recent")
        o.WriteStringList(New ArrayList({"x", "0", "y"}), 3, "Recent")
        Assert.Equal(New Object() {"x", "y"}, o.ReadStringList("Recent", 5).ToArray())
    End Sub

    <Fact>
    Public Sub RegOptionsReadBackAndDefaultsOverride()
        ' A new GUID key keeps runs apart; the key tree is deleted at the end.
        Dim reg As New TestRegOptions("Software\elvobexTests\" & Guid.NewGuid().ToString("N"))
        Assert.True(reg.Io(Options.nfIODirEnum.nfWrite, "fromRegistry", "Name", ""))
        Dim value As Object = Nothing
        reg.Io(Options.nfIODirEnum.nfRead, value, "Name", "")
        Assert.Equal("fromRegistry", value)

        ' A value held by the override wins on read, and keeps the registry from being written.
        Dim policy As TestIniOptions = NewIni()
        policy.Io(Options.nfIODirEnum.nfWrite, "fromPolicy", "Name", "")
        reg.UseOverrides(policy)
        Assert.False(reg.Io(Options.nfIODirEnum.nfWrite, "changed", "Name", ""))
        reg.Io(Options.nfIODirEnum.nfRead, value, "Name", "")
        Assert.Equal("fromPolicy", value)
        ' With the overrides cleared, reads go back to the registry value, which the refused write
        ' left unchanged.
        reg.UseOverrides(Nothing)
        reg.Io(Options.nfIODirEnum.nfRead, value, "Name", "")
        Assert.Equal("fromRegistry", value)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(reg.RegPath)
    End Sub
End Class
