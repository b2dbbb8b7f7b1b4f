Imports System.Net
Imports System.Net.Sockets
Imports VecozoStandIn

''' <summary>
''' Starts the VECOZO stand-in on a free loopback port for one test and stops it afterwards.
''' </summary>
Public NotInheritable Class StandIn
    Implements IDisposable

    Private ReadOnly _server As StandInServer

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _server = New StandInServer(port)
        _server.Start()
    End Sub

    Public ReadOnly Property Address As String
        Get
            Return _server.BaseAddress
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
    End Sub

End Class
