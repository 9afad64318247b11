' Starts the stand-in WebMlsServer once, on a free local port and a temporary data folder.
Friend Module StandIn
    Private ReadOnly Started As New Lazy(Of String)(
        Function()
            Dim Free As New Sockets.TcpListener(IPAddress.Loopback, 0)
            Free.Start()
            Dim Port As Integer = CType(Free.LocalEndpoint, IPEndPoint).Port
            Free.Stop()
            WebMlsServer.Server.Start(Port, Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
            Return "127.0.0.1:" & Port
        End Function)

    Friend ReadOnly Property Url As String
        Get
            Return Started.Value
        End Get
    End Property
End Module
