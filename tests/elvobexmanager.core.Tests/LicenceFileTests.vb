Imports System.IO

''' <summary>
''' A licence file (/L:, the assistant's licence-file choice) gives only the lines whose key checks
''' out: a file without one is refused.
''' </summary>
Public Class LicenceFileTests
    <Fact>
    Public Sub FileWithoutAValidKeyIsRefused()
        languages.Initialize()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".nl4")
        ' A line of the right form whose key does not check out.
        IO.File.WriteAllText(file, "NF4:|Company|Last|First|Dr.|ENT-12345-LP30-00000-00000" & vbLf)
        Try
            Dim read() As LicenseData = Nothing
            Assert.False(LicensingHelpModule.ReadLicenseDataFromFile(file, read))
            Assert.Null(read)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
