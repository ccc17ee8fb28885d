' Stand-in file server for the TransComponent stand-in (the real file server can't be had).
' Usage: mono FileTransServer.exe PORT SERVICENAME FOLDER
' It listens on 127.0.0.1:PORT, publishes a FileTransService under SERVICENAME, and keeps the files
' that clients send in FOLDER until it is stopped (Ctrl+C).
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Module FileTransServer
    Sub Main(ByVal Args() As String)
        Dim Settings As New Hashtable
        Settings("port") = CInt(Args(0))
        Settings("bindTo") = "127.0.0.1"
        IO.Directory.CreateDirectory(Args(2))
        ChannelServices.RegisterChannel(New TcpServerChannel(Settings, Nothing), False)
        RemotingServices.Marshal(New TransComponent.FileTransService(Args(2)), Args(1))
        Console.WriteLine("tcp://127.0.0.1:" & Args(0) & "/" & Args(1) & " keeps files in " & Args(2))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
