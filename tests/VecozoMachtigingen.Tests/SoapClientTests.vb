Imports System.Web.Services.Protocols
Imports VecozoMachtigingen.MachtigingInstroomServiceWebReference
Imports Xunit

''' <summary>
''' The app's SOAP client against the stand-in, set up as GetInstroomID sets it up.
''' </summary>
Public Class SoapClientTests

    ''' <summary>
    ''' Each call makes a fresh controller pointed at the local server's soap12 path.
    ''' </summary>
    Private Shared Function Client(standIn As StandIn) As MachtigingenZorgverlenerInstroomController
        Dim controller As New MachtigingenZorgverlenerInstroomController()
        controller.Url = standIn.Address & "machtigingen/zorgverlenerinstroomservice/v1/soap12"
        ' The protocol version is set to SOAP 1.2 so the envelope matches the soap12 endpoint.
        controller.SoapVersion = SoapProtocolVersion.Soap12
        Return controller
    End Function

    ''' <summary>
    ''' Built like GetInstroomID builds it for an implant type with one budget item and one letter.
    ''' </summary>
    Private Shared Function Aanvraag() As MachtigingsaanvraagInstroomType
        ' Amounts are in cents (7500 is 75.00). BedragSpecified and AantalSpecified must be True,
        ' or XmlSerializer leaves Bedrag and Aantal out. Begindatum is Today, so no assertion may
        ' depend on it.
        Dim request As New MachtigingsaanvraagInstroomType With {
            .Verzekerde = New VerzekerdeType With {.Geboortedatum = New Date(1980, 3, 7), .VerzekerdenNummer = "V-77", .BSN = "999999990", .Patientnummer = "1234"},
            .Aanvrager = New AanvragerType With {
                .Instantie = New InstantieType With {.AGB = New AGB With {.AgbCode = 12345678, .AgbType = AgbType.Praktijk}},
                .Zorgverlener = New ZorgverlenerType With {.AGB = New AGB With {.AgbCode = 87654321, .AgbType = AgbType.Zorgverlener}},
                .Emailadressen = {New Emailadres With {.Adres = "praktijk@example.org"}}},
            .Uitvoerder = New UitvoerderType(),
            .Verwijzer = New VerwijzerType(),
            .AangevraagdePrestaties = {
                New Prestatie With {.AanduidingPrestatieCodeLijst = "010", .Prestatiecode = "J20", .SoortPrestatie = 2, .Bedrag = 7500, .BedragSpecified = True, .Aantal = 2, .AantalSpecified = True},
                New Prestatie With {.AanduidingPrestatieCodeLijst = "010", .Prestatiecode = "J20", .SoortPrestatie = 1, .Bedrag = 12000, .BedragSpecified = True, .Aantal = 2, .AantalSpecified = True}},
            .Bestanden = {New Bestand With {.Data = {1, 2, 3}, .FileSize = 3, .Naam = "brief.pdf", .Omschrijving = "Brief 1234 0"}},
            .Begindatum = Today(),
            .Zorgsoort = 2,
            .Specialisme = "1200",
            .SoortVerstrekking = "impl12",
            .ReferentieCodeZorgverlener = "1234"}
        Return request
    End Function

    <Fact>
    Public Sub InstromenAanvraagReturnsTheNextInstroomId()
        Using standIn As New StandIn()
            ' The two calls use separate clients against one running server. Requiring second =
            ' first + 1 shows that the server hands out ids that rise by one per accepted request.
            Dim first As Long = Client(standIn).InstromenAanvraag(Aanvraag())
            Dim second As Long = Client(standIn).InstromenAanvraag(Aanvraag())

            Assert.True(first > 0)
            Assert.Equal(first + 1, second)
        End Using
    End Sub

    <Fact>
    Public Sub RequestWithoutVerzekerdeIsASoapFault()
        Using standIn As New StandIn()
            Dim request As MachtigingsaanvraagInstroomType = Aanvraag()
            ' The rest of the request stays valid, so a fault can only come from the missing
            ' Verzekerde.
            request.Verzekerde = Nothing

            ' The server's fault arrives on the client as a SoapException, and its message must
            ' name the missing element.
            Dim fault = Assert.Throws(Of SoapException)(Sub() Client(standIn).InstromenAanvraag(request))
            Assert.Contains("Verzekerde", fault.Message)
        End Using
    End Sub

End Class
