Public Class COMInteropTests
    ''' <summary>
    ''' A drop target whose extension names a program id, as ".doc" names "Word.Document.8": its
    ''' class is looked up under the program id, and a class that can't be created leaves the files
    ''' to be passed as parameters.
    ''' </summary>
    <Fact>
    Public Sub TargetTypedByAProgramIdFallsBackWhenItsClassCantBeCreated()
        Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".nfletter").SetValue("", "Letters.Document.1")
        Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("Letters.Document.1\CLSID").SetValue("", "{6F1C2B3A-0000-4000-8000-000000000001}")
        Dim multiFolders As Boolean

        Assert.False(COMInterop.EmulateFileDrop(New Specialized.StringCollection From {"/tmp/a.txt"}, "/tmp/target.nfletter", False, multiFolders))
    End Sub
End Class
