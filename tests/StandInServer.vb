' Starts the stand-in update server (stubs/UpdateServer) in this process, once, on a free loopback
' port, and sends the requests of the code under test to it as their proxy.
Module StandInServer
    Public ReadOnly Www$ = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www")
    Private port%

    Function FreePort%()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
    End Function

    Sub UseStandInServer()
        If port = 0 Then
            port = FreePort()
            Dim server As New Threading.Thread(Sub() Global.UpdateServer.UpdateServer.Main({port.ToString, Www}))
            server.IsBackground = True
            server.Start()
            For wait% = 1 To 100
                Try
                    Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                    End Using
                    Exit For
                Catch ex As Net.Sockets.SocketException
                    Threading.Thread.Sleep(50)
                End Try
            Next
        End If
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", port)
    End Sub
End Module
