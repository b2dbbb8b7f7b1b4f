Imports MeldaVik.VecozoMachtigingen
Imports MeldaVik.VecozoMachtigingen.Request
Imports MeldaVik.VecozoMachtigingen.Response
Imports Xunit

''' <summary>
''' The library's POST with a client certificate, and its request/response round trip against
''' the stand-in.
''' </summary>
<Collection("Certificates")>
Public Class PostingTests

    Private ReadOnly _certificates As TestCertificates

    Public Sub New(certificates As TestCertificates)
        _certificates = certificates
    End Sub

    ''' <summary>
    ''' Runs the whole round trip. It builds a web request carrying PraktijkA's certificate, wraps
    ''' it in the service, posts the serialized request, and parses the reply XML back into a
    ''' response object.
    ''' </summary>
    Private Function Post(standIn As StandIn, patient As Patient) As VecozoMachtigingenResponse
        Dim client As New VecozoMachtigingenWebClient(_certificates.PraktijkA)
        Dim service As New VecozoMachtigingenService(client.GetHttpWebRequest(New Uri(standIn.Address & "machtigingen")))
        Dim request As New VecozoMachtigingenRequest() With {.Patient = patient}
        Return VecozoMachtigingenResponse.FromXmlString(service.GetResponseXml(request.ToXmlString()))
    End Function

    <Fact>
    Public Sub WebRequestIsAFormPostCarryingTheCertificate()
        Dim request = New VecozoMachtigingenWebClient(_certificates.PraktijkA).GetHttpWebRequest(New Uri("http://localhost/machtigingen"))

        Assert.Equal("POST", request.Method)
        Assert.Equal("application/x-www-form-urlencoded", request.ContentType)
        ' Assert.Single fails unless exactly one client certificate is attached. GetCertHashString
        ' and Thumbprint are both the hex SHA-1 hash, so equal strings mean it is PraktijkA.
        Assert.Equal(_certificates.PraktijkA.Thumbprint, Assert.Single(request.ClientCertificates).GetCertHashString())
    End Sub

    <Fact>
    Public Sub FullPatientGetsTheMachtigingenUrl()
        Using standIn As New StandIn()
            ' All four Patient fields are filled in, so the server gets a complete Verzekerde.
            Dim response = Post(standIn, New Patient With {.BSN = "999999990", .GeboorteDatum = New Date(1980, 3, 7), .PatientNr = 1234, .VerzekerdenNummer = "V-77"})

            ' A reply without errors reports an error count of zero.
            Assert.Equal(0, response.AantalFouten)
            ' Both URLs must start with the local server's own address, so they come from this
            ' server's reply.
            Assert.StartsWith(standIn.Address, response.VecozoMachtigingenUrl)
            Assert.StartsWith(standIn.Address, response.RetourUrl)
        End Using
    End Sub

End Class
