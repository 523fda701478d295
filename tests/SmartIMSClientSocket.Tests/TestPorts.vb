Imports System.Net
Imports System.Net.Sockets

Friend Module TestPorts

    ' A port on 127.0.0.1 that nothing listens on when the test takes it.
    Friend Function FreePort() As Integer
        Dim vListener As New TcpListener(IPAddress.Loopback, 0)
        vListener.Start()
        Dim vPort As Integer = CType(vListener.LocalEndpoint, IPEndPoint).Port
        vListener.Stop()
        Return vPort
    End Function

End Module
