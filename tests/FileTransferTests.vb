''' <summary>
''' Sends a file through DbHandle to a FileTransServer.exe process on a free loopback port, fetches
''' it back and compares the bytes, and also checks that sending without a server creates nothing.
''' Each test owns a temporary folder, and the server keeps its files in the "server" folder inside
''' it. Dispose kills the server, if one was started, and deletes the folder. The remote name
''' "D:\文档\合同.doc" works on Mono because the server keeps only the file name, so the upload and the
''' download meet at one stored file. WaitUntil polls ConnetServer, since the server process starts
''' asynchronously.
''' </summary>
Public Class FileTransferTests
    Implements IDisposable
    Private ReadOnly Handle As New DbHandle
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    Private ReadOnly Stored As String = Path.Combine(Folder, "server")
    Private ReadOnly Port As Integer = FreePort()
    Private Server As Process

    Public Sub Dispose() Implements IDisposable.Dispose
        If Server IsNot Nothing Then Server.Kill()
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub SendsAFileToTheServerAndFetchesItBack()
        Server = Process.Start(Path.Combine(Path.GetDirectoryName(GetType(FileTransferTests).Assembly.Location), "FileTransServer.exe"), Port & " FileService """ & Stored & """")
        Dim Client As New TransComponent.FileTransClient With {.Port = Port, .ServerClassName = "FileService", .Serveripadr = "127.0.0.1"}
        WaitUntil(Function() Client.ConnetServer(""))
        Dim Bytes(250000) As Byte
        Call New Random(7).NextBytes(Bytes)
        Dim Local As String = Path.Combine(Folder, "合同.doc")
        File.WriteAllBytes(Local, Bytes)

        Handle.SendFileToServer(Port, "FileService", "127.0.0.1", Local, "D:\文档\合同.doc")
        Handle.DownFileFromServer(Port, "FileService", "127.0.0.1", Path.Combine(Folder, "back.doc"), "D:\文档\合同.doc")
        Assert.Equal(Bytes, File.ReadAllBytes(Path.Combine(Folder, "back.doc")))
    End Sub

    <Fact>
    Public Sub SendsNothingWithoutAServer()
        Dim Local As String = Path.Combine(Folder, "a.doc")
        File.WriteAllText(Local, "text")
        Handle.SendFileToServer(Port, "FileService", "127.0.0.1", Local, "a.doc")
        Assert.False(Directory.Exists(Stored))
    End Sub
End Class
