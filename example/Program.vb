' Example of the library MeldaVik.VecozoMachtigingen: find the practice's VECOZO certificate,
' post a patient's request XML with it and print the parsed response.
'   VecozoMachtigingenExample <address> <BSN> <birth date yyyy-MM-dd> <patient number> <insured number>
Imports System.Globalization
Imports MeldaVik.VecozoMachtigingen
Imports MeldaVik.VecozoMachtigingen.Request
Imports MeldaVik.VecozoMachtigingen.Response

Module Program

    Sub Main(args As String())
        Dim certificate = New VecozoMachtigingenX509CertificateRetriever(False, "", False).Retrieve()

        Dim request As New VecozoMachtigingenRequest()
        With request.Patient
            .BSN = args(1)
            .GeboorteDatum = Date.ParseExact(args(2), "yyyy-MM-dd", CultureInfo.InvariantCulture)
            .PatientNr = Integer.Parse(args(3))
            .VerzekerdenNummer = args(4)
        End With

        Dim webRequest = New VecozoMachtigingenWebClient(certificate).GetHttpWebRequest(New Uri(args(0)))
        Dim responseXml = New VecozoMachtigingenService(webRequest).GetResponseXml(request.ToXmlString())
        Dim response = VecozoMachtigingenResponse.FromXmlString(responseXml)

        Console.WriteLine("AantalFouten: {0}", response.AantalFouten)
        Console.WriteLine("VecozoMachtigingenUrl: {0}", response.VecozoMachtigingenUrl)
        Console.WriteLine("RetourUrl: {0}", response.RetourUrl)
    End Sub

End Module
