Imports MeldaVik.VecozoMachtigingen
Imports Xunit

''' <summary>
''' The shared "Certificates" collection gives these tests the one TestCertificates fixture used by
''' PostingTests. xUnit runs tests in one collection one after another, which matters because the
''' fixture changes the process-wide XDG_CONFIG_HOME.
''' </summary>
<Collection("Certificates")>
Public Class CertificateTests

    Private ReadOnly _certificates As TestCertificates

    Public Sub New(certificates As TestCertificates)
        _certificates = certificates
    End Sub

    <Fact>
    Public Sub RetrieveFindsTheVecozoCertificateWithItsKey()
        Dim certificate = New VecozoMachtigingenX509CertificateRetriever(False, "", False).Retrieve()

        Assert.NotNull(certificate)
        Assert.True(certificate.HasPrivateKey)
        ' Checking the issuer ties the result to the fixture's own "VECOZO - G2" issuer.
        Assert.Contains("VECOZO - G2", certificate.Issuer)
        Assert.Contains(certificate.Thumbprint, {_certificates.PraktijkA.Thumbprint, _certificates.PraktijkB.Thumbprint})
    End Sub

    ''' <summary>
    ''' Asked for in both orders, so whichever the store gives first, one search passes it over.
    ''' </summary>
    <Fact>
    Public Sub ForcedIdPassesOverACertificateWithAnotherLabel()
        Dim a = New VecozoMachtigingenX509CertificateRetriever(False, "CN=PRAKTIJK A VECOZO", True).Retrieve()
        Dim b = New VecozoMachtigingenX509CertificateRetriever(False, "CN=PRAKTIJK B VECOZO", True).Retrieve()

        ' Each label must give its own certificate, so a search cannot just return whichever
        ' certificate comes first.
        Assert.Equal(_certificates.PraktijkA.Thumbprint, a.Thumbprint)
        Assert.Equal(_certificates.PraktijkB.Thumbprint, b.Thumbprint)
    End Sub

End Class
