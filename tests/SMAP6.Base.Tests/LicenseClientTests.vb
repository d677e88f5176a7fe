Imports SMAP6.Base.Licensing
Imports Xunit

''' <summary>No licence server is reachable here, so every licence is refused.</summary>
Public Class LicenseClientTests
    <Fact>
    Public Sub StandardLicenceIsRefused()
        Dim lic As New LicenseClient
        Assert.False(lic.GetLicense(New LIC_PRODUCTS() {LIC_PRODUCTS.STANDARD}, True))
        lic.ReleaseLicense()
    End Sub

    <Fact>
    Public Sub NoCatalogueLicenceIsListed()
        Assert.Empty(New LicenseClient().CatLicInfo(True))
    End Sub
End Class
