Imports System.Runtime.Serialization.Formatters.Binary

Public Class CommomTests
    <Fact>
    Public Sub SetLengthCharPadsToTheByteLength()
        ' The length is counted in bytes of Encoding.Default, not in characters. A longer string
        ' such as "abcdefgh" against 6 comes back unchanged.
        Dim Padded As String = Commom.SetLengthChar("ab", 6)
        Assert.Equal(6, Text.Encoding.Default.GetByteCount(Padded))
        Assert.StartsWith("ab", Padded)
        Assert.Equal("abcdefgh", Commom.SetLengthChar("abcdefgh", 6))
    End Sub

    <Fact>
    Public Sub SoapTokenVerifiesAndOtherBytesDoNot()
        Assert.True(Commom.VerifyWebSoap(Commom.GetSoapByte()))
        Dim Other As New MemoryStream
        ' This is a well-formed BinaryFormatter stream that is not the soap token, so
        ' VerifyWebSoap must reject it by its contents.
        Call New BinaryFormatter().Serialize(Other, New ClsWebUser With {.UserName = "QuadeTra"})
        Assert.False(Commom.VerifyWebSoap(Other.ToArray()))
    End Sub
End Class
