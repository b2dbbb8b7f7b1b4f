' Extends WebClient so that every request it creates is a POST with a form-encoded content type
' and carries the given client certificate for TLS client authentication. It can also hand that
' configured HttpWebRequest out directly.
Imports System.Net
Public Class VecozoMachtigingenWebClient
    Inherits WebClient

    Dim _x509Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2


    Public Sub New(ByVal x509Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2)
        MyBase.New()
        _x509Certificate = x509Certificate
    End Sub

    ''' <summary>
    ''' The WebClient transfer methods call this for each request, and GetHttpWebRequest below calls
    ''' it too.
    ''' </summary>
    Protected Overrides Function GetWebRequest(address As System.Uri) As WebRequest
        Dim webRequest As HttpWebRequest = DirectCast(MyBase.GetWebRequest(address), HttpWebRequest)
        With webRequest
            .ClientCertificates.Add(_x509Certificate)
            .Method = "POST"
            .ContentType = "application/x-www-form-urlencoded"
        End With
        Return webRequest
    End Function

    ''' <summary>
    ''' Public wrapper over the protected override, so callers get a request that already has the
    ''' certificate, method and content type set.
    ''' </summary>
    Public Function GetHttpWebRequest(ByVal address As System.Uri) As System.Net.HttpWebRequest
        Return DirectCast(GetWebRequest(address), HttpWebRequest)
    End Function

End Class
