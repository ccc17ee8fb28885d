Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Public Class Commom
    ''' <summary>
    ''' Pads Text with spaces up to length counted in bytes of Encoding.Default, not in characters.
    ''' For example, "ab" (2 bytes) with length 5 gains 3 spaces, and text already at or over length
    ''' is returned as is, never cut.
    ''' </summary>
    Public Shared Function SetLengthChar(ByVal Text As String, ByVal length As Integer) As String
        Dim intByteCount As Integer = System.Text.Encoding.Default.GetByteCount(Text)

        If length > intByteCount Then

            Text = Text + Space(length - intByteCount)


        End If
        Return Text
    End Function
#Region " gzip ── 字符串压缩与解压缩 "

    ''' <summary>
    ''' 字符串压缩
    ''' </summary>
    ''' <param name="Source">源字符串</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CompressString(ByVal Source As String) As String
        ' The UTF-8 bytes are gzipped and returned as Base64 text; any error is shown in a message
        ' box and yields an empty string.
        Try
            Dim buffer As Byte() = Encoding.UTF8.GetBytes(Source)
            Dim ms As MemoryStream = New MemoryStream()

            Dim Zip As Stream = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
            Zip.Write(buffer, 0, buffer.Length)
            ' Closing the gzip stream writes its final block, so reading ms before this would
            ' return incomplete data. MemoryStream.ToArray still works after the stream is closed.
            Zip.Close()

            Dim compressed As Byte() = ms.ToArray()
            Return Convert.ToBase64String(compressed, 0, compressed.Length)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' 字符串解压缩
    ''' </summary>
    ''' <param name="Source">源字符串</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function DeCompressString(ByVal Source As String) As String
        Try
            Dim StrArray As StringBuilder = New StringBuilder()
            Dim Length As Integer = 0

            ' VB gives the upper bound here, so this buffer holds 4097 bytes.
            Dim temBuffer As Byte() = New Byte(4096) {}

            Dim compressed As Byte() = Convert.FromBase64String(Source)

            ' Reverses CompressString: Base64 decode, gunzip, then UTF-8 decode in chunks until
            ' Read returns 0.
            Dim ZipStream As Stream = New System.IO.Compression.GZipStream(New MemoryStream(compressed), System.IO.Compression.CompressionMode.Decompress)

            While True
                Length = ZipStream.Read(temBuffer, 0, temBuffer.Length)

                If Length <= 0 Then
                    Exit While
                Else

                    StrArray.Append(Text.Encoding.UTF8.GetString(temBuffer, 0, Length))
                End If
            End While

            ZipStream.Close()
            Return StrArray.ToString()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return ""
        End Try

    End Function

#End Region
    ''' <summary>
    ''' Serializes a ClsSoapUser with a fixed user name and the compressed password for
    ''' VerifyWebSoap to check; returns Nothing if anything throws.
    ''' </summary>
    Public Shared Function GetSoapByte() As Byte()
        Try
            Dim soapUser As ClsSoapUser
            soapUser = New ClsSoapUser
            soapUser.UserName = "QuadeTra"
            soapUser.Password = CompressString("SOAP_SHARED_SECRET_PLACEHOLDER")
            Dim ms As New MemoryStream
            Dim bf As New BinaryFormatter
            bf.Serialize(ms, soapUser)

            Return ms.ToArray

        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Accepts data only if it deserializes to a ClsSoapUser whose name and decompressed password
    ''' equal the constants GetSoapByte writes. Any exception, including from a null or malformed
    ''' array, gives False.
    ''' </summary>
    Public Shared Function VerifyWebSoap(ByVal data() As Byte) As Boolean
        Try
            Dim bf As BinaryFormatter
            Dim soapUser As ClsSoapUser
            Dim o As Object
            Dim ms As New MemoryStream(data)
            bf = New BinaryFormatter
            ' The binder limits deserialization to ClsSoapUser; any other type name throws, and
            ' the Catch turns that into False.
            bf.Binder = New SoapUserBinder()
            o = bf.Deserialize(ms)
            soapUser = o
            If soapUser.UserName = "QuadeTra" And DeCompressString(soapUser.Password) = "SOAP_SHARED_SECRET_PLACEHOLDER" Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Return False
        End Try

    End Function

    Private NotInheritable Class SoapUserBinder
        Inherits SerializationBinder
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Only the type name is compared; assemblyName is ignored.
            If typeName = GetType(ClsSoapUser).FullName Then
                Return GetType(ClsSoapUser)
            End If
            Throw New SerializationException("Unexpected type: " & typeName)
        End Function
    End Class

End Class
