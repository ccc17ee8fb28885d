Imports System.Net

' What several tests share: a free loopback port, and waiting a while for another process.
Friend Module Waiting
    Function FreePort() As Integer
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        FreePort = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
    End Function

    ' Checks Condition every 100 ms for up to 10 s.
    Sub WaitUntil(ByVal Condition As Func(Of Boolean))
        Dim Waited As Integer = 0
        Do Until Condition() OrElse Waited > 100
            Threading.Thread.Sleep(100)
            Waited += 1
        Loop
    End Sub
End Module
