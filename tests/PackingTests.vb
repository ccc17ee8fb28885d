Imports System.IO.Compression
Imports System.Data.SqlTypes
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Round-trips DataSets, files, documents and strings through DbHandle's pack and unpack methods,
''' in a temporary folder for each test that Dispose deletes together with its contents.
''' </summary>
Public Class PackingTests
    Implements IDisposable
    Private ReadOnly Handle As New DbHandle
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Function Document(ByVal Name As String, ByVal Length As Integer) As String
        Dim Bytes(Length - 1) As Byte
        ' Seeding with the length makes each document's bytes the same on every run.
        Call New Random(Length).NextBytes(Bytes)
        Dim FileName As String = Path.Combine(Folder, Name)
        File.WriteAllBytes(FileName, Bytes)
        Return FileName
    End Function

    <Fact>
    Public Sub DataSetPacksAndUnpacks()
        Dim Orders As New DataSet("Orders")
        Dim Table As DataTable = Orders.Tables.Add("Order")
        Table.Columns.Add("ID", GetType(Integer))
        Table.Columns.Add("Name", GetType(String))
        Table.Rows.Add(1, "甲")
        Table.Rows.Add(2, "乙")
        ' CompressDataSet gives bytes, and DecompressDataSet rebuilds the DataSet with its table
        ' name, its rows and its Chinese text.
        Dim Back As DataSet = Handle.DecompressDataSet(Handle.CompressDataSet(Orders))
        Assert.Equal(2, Back.Tables("Order").Rows.Count)
        Assert.Equal("乙", Back.Tables("Order").Rows(1)("Name"))

        Dim Other As New MemoryStream
        Using Zip As New GZipStream(Other, CompressionMode.Compress)
            Call New BinaryFormatter().Serialize(Zip, Table.Copy())
        End Using
        ' The data is gzip-wrapped and serialized, but it holds a DataTable, not a DataSet.
        ' DecompressDataSet is expected to return Nothing instead of throwing. ToArray still works
        ' after the Using block has closed the stream and flushed the last gzip block.
        Assert.Null(Handle.DecompressDataSet(Other.ToArray()))
    End Sub

    <Fact>
    Public Sub FilePacksAndWritesBack()
        Dim Source As String = Document("source.bin", 350)
        Dim Target As String = Path.Combine(Folder, "target.bin")
        ' CompressFile returns the packed bytes, and DecompressFile writes them out as Target and
        ' returns True.
        Assert.True(Handle.DecompressFile(Handle.CompressFile(Source), Target))
        Assert.Equal(File.ReadAllBytes(Source), File.ReadAllBytes(Target))
        ' A file that does not exist gives Nothing instead of an exception.
        Assert.Null(Handle.CompressFile(Path.Combine(Folder, "missing.bin")))
    End Sub

    <Fact>
    Public Sub DocumentGoesToAFieldAndBackToAFile()
        Dim Source As String = Document("报告.doc", 1000)
        ' ExportDocument has two overloads. A path gives the packed bytes, wrapped here in a
        ' SqlBinary as a database field would hold them, and a SqlBinary with a path writes the
        ' file back.
        Dim Field As New SqlBinary(Handle.ExportDocument(Source))
        Dim Target As String = Path.Combine(Folder, "back.doc")
        Assert.True(Handle.ExportDocument(Field, Target))
        Assert.Equal(File.ReadAllBytes(Source), File.ReadAllBytes(Target))
    End Sub

    <Fact>
    Public Sub StringPacksAndUnpacks()
        Dim Packed As String = Handle.CompressString("金额 1234.5")
        Assert.Equal("金额 1234.5", Handle.DeCompressString(Packed))
        ' 3 bytes a character, so characters fall across the 4097-byte chunks that are read back.
        Dim Text As String = StrDup(3000, "金")
        Assert.Equal(Text, Handle.DeCompressString(Handle.CompressString(Text)))
    End Sub

    <Fact>
    Public Sub FileSizeExtensionAndName()
        Assert.Equal(250L, Handle.GetFileSize(Document("a.b.c", 250)))
        ' A missing file counts as 0 bytes.
        Assert.Equal(0, Handle.GetFileSize(Path.Combine(Folder, "missing")))
        ' The extension is what follows the last dot, so "a.b.c" gives "c", and a name with no dot
        ' gives "".
        Assert.Equal("c", Handle.GetExtName("a.b.c"))
        Assert.Equal("", Handle.GetExtName("readme"))
        ' The test expects a Windows path to be split at backslashes on any platform.
        Assert.Equal("a.doc", Handle.GetFileName("C:\docs\a.doc"))
    End Sub
End Class
