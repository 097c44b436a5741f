''' <summary>
''' Checks Util's helpers on fixed examples. Path joining keeps a single separator between the
''' parts. A relative path is found when the root matches regardless of case, and is Nothing outside
''' the root. File names are cleaned of unusable characters and cut to 64 characters while keeping
''' the extension. Versions are compared part by part, and texts are trimmed to a size.
''' </summary>
Public Class UtilTests
    <Fact>
    Public Sub PathHelpers()
        Assert.Equal("a\b", Util.ConcatPaths("a\", "\b"))
        Assert.Equal("b", Util.ConcatPaths("", "b"))
        Assert.Equal("docs\x.txt", Util.GetRelativePath("C:\Root\docs\x.txt", "c:\root"))
        Assert.Null(Util.GetRelativePath("C:\Other\x.txt", "C:\Root"))
        Assert.Equal("\\srv\share", Util.fso.GetDriveName("\\srv\share\dir\f.txt"))
    End Sub

    <Fact>
    Public Sub FileNamesAreMadeFileSystemCompatible()
        ' The pair of colons yields a single underscore, and @ becomes _at_.
        Assert.Equal("a_b_at_c.txt", Util.MakeStringFileSystemCompatible("a::b@c.txt", True))
        Dim longName As String = New String("x"c, 70) & ".txt"
        Dim shortened As String = Util.MakeStringFileSystemCompatible(longName, True)
        Assert.EndsWith(".txt", shortened)
        Assert.True(shortened.Length <= 64)
        Assert.False(Util.IsValidFileName("a" & IO.Path.GetInvalidFileNameChars()(0)))
    End Sub

    <Fact>
    Public Sub StringHelpers()
        Assert.Equal("abc", Util.TrimNull("abc" & vbNullChar & "junk"))
        Assert.Equal("a b c", Util.NormalizeWhiteSpace("  a" & vbCrLf & vbTab & "b    c "))
        Assert.True(Util.VerLessThan("2.0.12", "2.0.13"))
        Assert.False(Util.VerLessThan("2.1", "2.0.13"))
        ' 2.0 is less than 2.0.1, so a missing part ranks below an existing one.
        Assert.True(Util.VerLessThan("2.0", "2.0.1"))
        Assert.Equal("alpha beta", Util.TrimToSize("alpha beta gammadeltaepsilon", 20))
        ' The result is exactly 24 characters, with the ellipsis counted.
        Assert.Equal("one two three four fi...", Util.TrimToSize("one two three four five six", 24))
    End Sub
End Class
