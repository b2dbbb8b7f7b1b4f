' Stand-in for VECOZO's services, written from the project's callers alone. It answers
' - the MachtigingenZorgverlenerInstroomService over SOAP 1.2, as the app's Reference.vb calls it
'   (InstromenAanvraag), on any path;
' - the XML request that the library's VecozoMachtigingenService.GetResponseXml posts, with a
'   response as VecozoMachtigingenResponse.FromXmlString reads it.
' Each call it handles is printed.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports System.Xml.Linq

Public Class StandInServer
    Implements IDisposable

    Private Shared ReadOnly SoapNs As XNamespace = "http://www.w3.org/2003/05/soap-envelope"
    Private Shared ReadOnly ServiceNs As XNamespace = "http://schemas.vecozo.nl/Machtigingen/v1/MachtigingenZorgverlenerInstroomService"
    Private Shared ReadOnly MessagesNs As XNamespace = "http://schemas.vecozo.nl/messages/machtigingen/zorgverlener/instroomservice/v1"

    Private ReadOnly _listener As New HttpListener()
    Private _lastInstroomId As Long
    Private _lastMachtigingId As Long

    Public ReadOnly Property BaseAddress As String

    Public Sub New(port As Integer)
        BaseAddress = String.Format("http://localhost:{0}/", port)
        ' The prefix is plain http, so no client certificate is asked for or checked, whereas
        ' VECOZO's services need the practice's certificate that the example program retrieves.
        _listener.Prefixes.Add(BaseAddress)
    End Sub

    Public Sub Start()
        _listener.Start()
        Dim worker As New Thread(AddressOf Serve) With {.IsBackground = True}
        worker.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

    Private Sub Serve()
        ' Requests are answered one at a time on this single thread, so a slow client holds up
        ' every other caller.
        Do
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                Return
            End Try
            Answer(context)
        Loop
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim body As String
        Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
            body = reader.ReadToEnd()
        End Using

        Dim status As Integer = 200
        Dim contentType As String = "text/xml; charset=utf-8"
        Dim reply As XElement
        Try
            Dim root As XElement = XElement.Parse(body)
            If root.Name = SoapNs + "Envelope" Then
                contentType = "application/soap+xml; charset=utf-8"
                Dim action As Match = Regex.Match(If(context.Request.ContentType, ""), "action=""?[^""]*/([^/""]+)""?")
                Dim operation As XElement = root.Element(SoapNs + "Body")?.Elements().FirstOrDefault()
                Dim name As String = If(action.Success, action.Groups(1).Value, operation?.Name.LocalName)
                Select Case name
                    Case "InstromenAanvraag"
                        reply = InstromenAanvraag(operation)
                    Case Else
                        Throw New SoapFault("Onbekende actie: " & name)
                End Select
                reply = New XElement(SoapNs + "Envelope", New XElement(SoapNs + "Body", reply))
            ElseIf root.Name.LocalName = "request" Then
                reply = VecozoMachtigingenResponse(root)
            Else
                Throw New SoapFault("Onbekend bericht: " & root.Name.LocalName)
            End If
        Catch ex As Exception When TypeOf ex Is SoapFault OrElse TypeOf ex Is XmlException
            Console.WriteLine("Fout: {0}", ex.Message)
            status = 500
            contentType = "application/soap+xml; charset=utf-8"
            reply = New XElement(SoapNs + "Envelope", New XElement(SoapNs + "Body",
                New XElement(SoapNs + "Fault",
                    New XElement(SoapNs + "Code", New XElement(SoapNs + "Value", "soap:Sender")),
                    New XElement(SoapNs + "Reason", New XElement(SoapNs + "Text", New XAttribute(XNamespace.Xml + "lang", "nl"), ex.Message)))))
            reply.Add(New XAttribute(XNamespace.Xmlns + "soap", SoapNs.NamespaceName))
        End Try

        Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply.ToString(SaveOptions.DisableFormatting))
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' Reads the Machtigingsaanvraag by local names, so the element namespaces may vary.
    ''' </summary>
    Private Function InstromenAanvraag(operation As XElement) As XElement
        Dim aanvraag As XElement = Child(operation, "Machtigingsaanvraag")
        Dim verzekerde As XElement = Child(aanvraag, "Verzekerde")
        Dim soort As String = Child(aanvraag, "SoortVerstrekking")?.Value
        If IsNil(verzekerde) Then Throw New SoapFault("Verzekerde ontbreekt")
        If String.IsNullOrWhiteSpace(soort) Then Throw New SoapFault("SoortVerstrekking ontbreekt")

        Dim bsn As String = Child(verzekerde, "BSN")?.Value
        Dim patient As String = If(String.IsNullOrEmpty(bsn), "patientnummer " & Child(verzekerde, "Patientnummer")?.Value, "BSN " & bsn)
        Dim prestaties As Integer = Descendants(aanvraag, "AangevraagdePrestatie")
        Dim bestanden As Integer = Descendants(aanvraag, "Bestand")
        Dim id As Long = Interlocked.Increment(_lastInstroomId)
        Console.WriteLine("InstromenAanvraag {0}: {1}, {2}, {3} prestaties, {4} bestanden", id, patient, soort, prestaties, bestanden)

        Return New XElement(ServiceNs + "InstromenAanvraagResponse", New XElement(MessagesNs + "InstroomId", id))
    End Function

    ''' <summary>
    ''' Counts the Verzekerde values that are missing or malformed: a BSN of other than nine digits
    ''' and a Geboortedatum that is not a yyyy-MM-dd date after 0001-01-01.
    ''' </summary>
    Private Function VecozoMachtigingenResponse(request As XElement) As XElement
        Dim verzekerde As XElement = Child(request, "Verzekerde")
        Dim bsn As String = verzekerde?.Attribute("BSN")?.Value
        Dim geboortedatum As Date
        Dim fouten As Integer = 0
        ' Only the count of digits is checked here, not the eleven test that a valid BSN also
        ' passes.
        If bsn Is Nothing OrElse Not Regex.IsMatch(bsn, "^[0-9]{9}$") Then fouten += 1
        If Not Date.TryParseExact(verzekerde?.Attribute("Geboortedatum")?.Value, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, geboortedatum) _
            OrElse geboortedatum = Date.MinValue Then fouten += 1
        Console.WriteLine("request: BSN {0}, {1} fouten", bsn, fouten)

        Dim response As New XElement("response", New XElement("fouten", New XAttribute("aantal", fouten)))
        If fouten = 0 Then
            Dim id As Long = Interlocked.Increment(_lastMachtigingId)
            response.Add(New XElement("VecozoMachtigingenurl", BaseAddress & "machtigingen/" & id),
                         New XElement("retoururl", BaseAddress & "retour/" & id))
        End If
        Return response
    End Function

    Private Shared Function Child(parent As XElement, localName As String) As XElement
        Return parent?.Elements().FirstOrDefault(Function(e) e.Name.LocalName = localName)
    End Function

    Private Shared Function Descendants(parent As XElement, localName As String) As Integer
        Return parent.Descendants().Count(Function(e) e.Name.LocalName = localName)
    End Function

    Private Shared Function IsNil(element As XElement) As Boolean
        Return element Is Nothing OrElse element.Attribute(XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance") + "nil")?.Value = "true"
    End Function

    Private Class SoapFault
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Class
