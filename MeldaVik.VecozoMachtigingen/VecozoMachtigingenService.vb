Imports System.IO
Imports System.Net
Public Class VecozoMachtigingenService

    Dim _httpWebRequest As HttpWebRequest

    Public Sub New(ByVal httpWebRequest As HttpWebRequest)
        _httpWebRequest = httpWebRequest
    End Sub

    ''' <summary>
    ''' Geef de SOAP XML-request mee en retourneer de response
    ''' </summary>
    Public Function GetResponseXml(ByVal requestXml As String) As String

        Dim responseXml As String = String.Empty

        'Convert de requestXml (String) naar bytegrepresentatie
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(requestXml)
        ' ContentLength must be set before the request stream is opened, and it counts bytes, not
        ' characters: "é" counts as 2.
        _httpWebRequest.ContentLength = bytes.Length

        'Schrijf de bytes naar de _httpWebRequest
        Using requestStream As Stream = _httpWebRequest.GetRequestStream()
            'Schrijven naar de request stream
            requestStream.Write(bytes, 0, bytes.Length)
            'Sluiten van de request stream
            'Nodig voor de response!
            requestStream.Close()
        End Using

        'Verkrijg het antwoord
        Dim httpWebResponse As HttpWebResponse = _httpWebRequest.GetResponse()

        'Bij een geldig response
        If httpWebResponse Is Nothing = False AndAlso _
           httpWebResponse.StatusCode = HttpStatusCode.OK Then

            'Lees de xml-response uit de response stream
            Using responseStream As Stream = httpWebResponse.GetResponseStream()

                ' The body is decoded as UTF-8 whatever charset the server declares.
                Dim streamReader As StreamReader = New StreamReader(responseStream, System.Text.Encoding.UTF8)

                responseXml = streamReader.ReadToEnd()

            End Using

        End If

        Return responseXml

    End Function

End Class
