' Part of the TransComponent stand-in: the object that the stand-in file server publishes under
' ServerClassName. It keeps each file in its folder under the file name of the remote full name.
Public Class FileTransService
    Inherits MarshalByRefObject

    Private ReadOnly Folder As String

    Public Sub New(ByVal Folder As String)
        Me.Folder = Folder
    End Sub

    '服务器一直在线, so the published object never expires
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Function Ping() As Boolean
        Return IO.Directory.Exists(Folder)
    End Function

    Public Sub WriteChunk(ByVal RemoteFullFileName As String, ByVal Data() As Byte, ByVal Count As Integer, ByVal Append As Boolean)
        Using Stored As New IO.FileStream(Place(RemoteFullFileName), If(Append, IO.FileMode.Append, IO.FileMode.Create))
            Stored.Write(Data, 0, Count)
        End Using
    End Sub

    Public Function ReadChunk(ByVal RemoteFullFileName As String, ByVal Offset As Long, ByVal Count As Integer) As Byte()
        Using Stored As IO.FileStream = IO.File.OpenRead(Place(RemoteFullFileName))
            Dim Data(CInt(Math.Max(0, Math.Min(Count, Stored.Length - Offset))) - 1) As Byte
            Stored.Position = Offset
            Stored.Read(Data, 0, Data.Length)
            Return Data
        End Using
    End Function

    Private Function Place(ByVal RemoteFullFileName As String) As String
        Return IO.Path.Combine(Folder, IO.Path.GetFileName(RemoteFullFileName.Replace("\"c, "/"c)))
    End Function
End Class
