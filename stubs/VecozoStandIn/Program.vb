' Stand-in for VECOZO's services, which cannot be reached from here. Start it with the port as
' its first argument; it serves http://localhost:<port>/ until it is stopped.
Imports System.Threading

Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 8080)
        Dim server As New StandInServer(port)
        server.Start()
        Console.WriteLine("VECOZO stand-in luistert op {0}", server.BaseAddress)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
