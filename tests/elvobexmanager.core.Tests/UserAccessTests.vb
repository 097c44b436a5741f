Public Class UserAccessTests
    <Fact>
    Public Sub BasicLicenceLimitsTheNodes()
        languages.Initialize()
        Dim lic As New LicenseData With {.LicenseID = ""}
        Call New LicensingHelper().CreateBasicLicense(lic)
        ' As the licensing manager hands a program licence to the user's access rights.
        Dim features As New LicenseFeatures(False)
        features.SetLicense(lic)
        Dim access As New UserAccessClass
        access.SetLicenseFeatures(features, False)
        Assert.Equal(500, access.MaxNodeCountWarning)
        Assert.Equal(550, access.MaxNodeCountLimit)
        Assert.True(access.ApplyMaxNodeCountToRead)
        Assert.False(access.MultiUser)
        Assert.False(access.AddReference)
    End Sub
End Class
