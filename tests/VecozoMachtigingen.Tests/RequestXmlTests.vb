Imports System.Globalization
Imports System.Threading
Imports System.Xml.Linq
Imports MeldaVik.VecozoMachtigingen.Request
Imports Xunit

Public Class RequestXmlTests

    ''' <summary>
    ''' Only Techniek varies between items. Aantal 2 and Honorarium 40.25 stay fixed, so each test
    ''' chooses whether a second prestatie appears.
    ''' </summary>
    Private Shared Function Item(techniek As Double) As BegrotingItem
        Return New BegrotingItem With {.UPT = "R24", .Aantal = 2, .Honorarium = 40.25, .Techniek = techniek}
    End Function

    <Fact>
    Public Sub RequestHoldsTheDeclarationAndTheVerzekerde()
        Dim request As New VecozoMachtigingenRequest()
        With request.Patient
            .BSN = "999999990"
            .GeboorteDatum = New Date(1980, 3, 7)
            .PatientNr = 1234
            .VerzekerdenNummer = "V-77"
        End With

        Dim xml As String = request.ToXmlString()

        ' The UTF-8 XML declaration must open the string before anything else.
        Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", xml)
        Dim root As XElement = XDocument.Parse(xml).Root
        Assert.Equal("request", root.Name.LocalName)
        ' With only the patient set, the root has exactly one child.
        Dim verzekerde As XElement = Assert.Single(root.Elements())
        Assert.Equal("Verzekerde", verzekerde.Name.LocalName)
        Assert.Equal("999999990", verzekerde.@BSN)
        ' Dates are written as yyyy-MM-dd, so 7 March 1980 becomes "1980-03-07".
        Assert.Equal("1980-03-07", verzekerde.@Geboortedatum)
        Assert.Equal("1234", verzekerde.@Patientnummer)
        Assert.Equal("V-77", verzekerde.@VerzekerdenNummer)
    End Sub

    <Fact>
    Public Sub PatientWithoutVerzekerdenNummerGivesAnEmptyAttribute()
        Dim request As New VecozoMachtigingenRequest()
        request.Patient.BSN = "999999990"

        Dim verzekerde As XElement = XDocument.Parse(request.ToXmlString()).Root.Element("Verzekerde")

        ' The VB attribute axis gives Nothing for a missing attribute. Comparing with "" therefore
        ' proves that the attribute is written, with an empty value.
        Assert.Equal("", verzekerde.@VerzekerdenNummer)
    End Sub

    <Fact>
    Public Sub ItemWithoutTechniekGivesOnlyTheHonorariumInCents()
        ' An item writes sibling elements with no common root, so the <p> wrapper is needed to
        ' parse one or two of them.
        Dim prestaties = XElement.Parse("<p>" & Item(0).ToXmlString() & "</p>").Elements().ToList()

        Dim honorarium As XElement = Assert.Single(prestaties)
        Assert.Equal("01", honorarium.@SoortPrestatie)
        Assert.Equal("R24", honorarium.@Prestatiecode)
        Assert.Equal("2", honorarium.@Aantal)
        ' Amounts are whole cents: 40.25 × 100 = 4025.
        Assert.Equal("4025", honorarium.@Bedrag)
    End Sub

    <Fact>
    Public Sub ItemWithTechniekGivesTheTechniekFirst()
        Dim prestaties = XElement.Parse("<p>" & Item(12.5).ToXmlString() & "</p>").Elements().ToList()

        Assert.Equal(2, prestaties.Count)
        ' Techniek 12.5 adds a "02" prestatie of 1250 cents, placed before the "01" honorarium.
        Assert.Equal("02", prestaties(0).@SoortPrestatie)
        Assert.Equal("1250", prestaties(0).@Bedrag)
        Assert.Equal("01", prestaties(1).@SoortPrestatie)
        Assert.Equal("4025", prestaties(1).@Bedrag)
    End Sub

    <Fact>
    Public Sub BedragIsWholeCentsInADutchCulture()
        ' The culture is saved here and restored in Finally, so later tests on this thread don't
        ' inherit nl-NL.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("nl-NL")
        Try
            ' nl-NL uses a comma as decimal separator. Here 10.126 × 100 = 1012.6 must round to
            ' 1013 with no comma or fraction in the text.
            Dim prestaties = XElement.Parse("<p>" & Item(10.126).ToXmlString() & "</p>").Elements().ToList()

            Assert.Equal("1013", prestaties(0).@Bedrag)
            Assert.Equal("4025", prestaties(1).@Bedrag)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub BegrotingHoldsItsItems()
        Dim begroting As New Begroting With {.TreatmentID = 42}
        begroting.BegrotingItem.Add(Item(0))
        begroting.BegrotingItem.Add(Item(12.5))

        Dim element As XElement = XElement.Parse(begroting.ToXmlString())

        Assert.Equal("begroting", element.Name.LocalName)
        Assert.Equal("42", element.@id)
        ' Item(0) gives one prestatie and Item(12.5) gives two, so the begroting holds three.
        Assert.Equal(3, element.Elements("AangevraagdePrestatie").Count())
    End Sub

    <Fact>
    Public Sub VerzekeringWritesItsDates()
        Dim verzekering As New Verzekering With {.Type = "B", .PakketCode = "P1", .Uzovi = "3311",
            .StartDatum = New Date(2026, 1, 1), .EindDatum = New Date(2026, 12, 31)}

        Dim element As XElement = XElement.Parse(verzekering.ToXmlString())

        Assert.Equal("B", element.@type)
        Assert.Equal("P1", element.@pakketCode)
        Assert.Equal("3311", element.@uzovi)
        ' Start and end dates use the same yyyy-MM-dd form as the Verzekerde birth date.
        Assert.Equal("2026-01-01", element.@startDatum)
        Assert.Equal("2026-12-31", element.@eindDatum)
    End Sub

    <Fact>
    Public Sub PhotoAndXRayKeepTheirTextsIntact()
        ' The texts hold &, double quotes and angle brackets. These must be escaped on writing so
        ' that parsing returns them unchanged.
        Dim photo As New Photo With {.Photo_Description = "Voor & na ""links""", .Photo_URL = "<foto>.jpg"}
        Dim xray As New XRay With {.XRay_Description = "Bitewing & OPT"}

        Dim photoElement As XElement = XElement.Parse(photo.ToXmlString())

        Assert.Equal("Voor & na ""links""", photoElement.@Photo_Description)
        Assert.Equal("<foto>.jpg", photoElement.@Photo_URL)
        Assert.Equal("Bitewing & OPT", XElement.Parse(xray.ToXmlString()).@XRay_Description)
    End Sub

End Class
