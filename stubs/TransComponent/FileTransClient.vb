' Stand-in for TransComponent.FileTransClient, an outside file transfer component that no registry
' serves: a small working client with only the members that DbHandle calls. It talks over .NET
' Remoting (TCP) to the stand-in file server in stubs/FileTransServer and moves files in chunks of
' Tempsize bytes.
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Public Class FileTransClient
    Public Enum trType
        Upload
        Download
    End Enum

    Public Port As Integer
    Public ServerClassName As String
    Public Tempsize As Integer
    Public Serveripadr As String
    ' Which way this connection moves files: SendFile needs Upload, GetFile needs Download.
    Public [Type] As trType
    Private Service As FileTransService

    '连接服务器; this stand-in's server asks for no password
    Public Function ConnetServer(ByVal Password As String) As Boolean
        If ChannelServices.GetChannel("tcp") Is Nothing Then
            ChannelServices.RegisterChannel(New TcpClientChannel(), False)
        End If
        Try
            Service = Activator.GetObject(GetType(FileTransService), "tcp://" & Serveripadr & ":" & Port & "/" & ServerClassName)
            Return Service.Ping()
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub SendFile(ByVal LocalFullFileName As String, ByVal RemoteFullFileName As String)
        If [Type] <> trType.Upload Then Throw New InvalidOperationException("This connection is set up for download, not upload.")
        Dim Data(Tempsize - 1) As Byte
        Dim Count As Integer
        Dim Append As Boolean = False
        Using Local As IO.FileStream = IO.File.OpenRead(LocalFullFileName)
            Do
                Count = Local.Read(Data, 0, Tempsize)
                Service.WriteChunk(RemoteFullFileName, Data, Count, Append)
                Append = True
            Loop Until Count = 0
        End Using
    End Sub

    Public Sub GetFile(ByVal RemoteFileName As String, ByVal RemoteFullFileName As String, _
                       ByVal LocalFileName As String, ByVal LocalFullFileName As String)
        If [Type] <> trType.Download Then Throw New InvalidOperationException("This connection is set up for upload, not download.")
        Dim Offset As Long = 0
        Dim Data() As Byte = Service.ReadChunk(RemoteFullFileName, Offset, Tempsize)
        Using Local As New IO.FileStream(LocalFullFileName, IO.FileMode.Create)
            Do While Data.Length > 0
                Local.Write(Data, 0, Data.Length)
                Offset += Data.Length
                Data = Service.ReadChunk(RemoteFullFileName, Offset, Tempsize)
            Loop
        End Using
    End Sub
End Class
