Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports Xunit

''' <summary>
''' Makes, in a home folder of its own, a "VECOZO - G2" issuer and two practice certificates
''' signed by it, with their private keys in Mono's key store and the certificates in the current
''' user's store "MY" that the retriever opens. Needs openssl and Mono's certmgr.
''' The keys beside this file (ca.key, a.key, b.key) are fixed: Mono reads some RSA keys back
''' without their private key, and each of these was checked to read back with it.
''' </summary>
Public NotInheritable Class TestCertificates
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "vecozo-certs-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _configHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public ReadOnly Property PraktijkA As X509Certificate2
    Public ReadOnly Property PraktijkB As X509Certificate2

    Public Sub New()
        Directory.CreateDirectory(_folder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_folder, ".config"))
        For Each key In {"ca.key", "a.key", "b.key"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, key), Path.Combine(_folder, key))
        Next
        Run("openssl", "req -x509 -new -key ca.key -out ca.crt -days 30 -subj ""/CN=VECOZO - G2/O=VECOZO""")
        PraktijkA = Make("a", "PRAKTIJK A VECOZO")
        PraktijkB = Make("b", "PRAKTIJK B VECOZO")
    End Sub

    Private Function Make(name As String, commonName As String) As X509Certificate2
        Run("openssl", $"req -new -key {name}.key -out {name}.csr -subj ""/O=Praktijk/CN={commonName}""")
        Run("openssl", $"x509 -req -in {name}.csr -CA ca.crt -CAkey ca.key -CAcreateserial -out {name}.crt -days 30")
        Run("openssl", $"pkcs12 -export -in {name}.crt -inkey {name}.key -out {name}.pfx -passout pass:pw -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
        Run("certmgr", $"-importKey -c -p pw My {name}.pfx")
        Dim certificate As New X509Certificate2(Path.Combine(_folder, name & ".crt"))
        Dim store As New X509Store("MY", StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadWrite)
        store.Add(certificate)
        store.Close()
        Return certificate
    End Function

    Private Sub Run(program As String, arguments As String)
        Dim start As New ProcessStartInfo(program, arguments) With {
            .WorkingDirectory = _folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using process As Process = Process.Start(start)
            Dim output As String = process.StandardOutput.ReadToEnd() & process.StandardError.ReadToEnd()
            process.WaitForExit()
            If process.ExitCode <> 0 Then Throw New InvalidOperationException($"{program} {arguments}: {output}")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _configHome)
        Directory.Delete(_folder, True)
    End Sub

End Class

<CollectionDefinition("Certificates")>
Public Class CertificatesCollection
    Implements ICollectionFixture(Of TestCertificates)
End Class
