' Groups helpers for gzip round trips of DataSets, files and strings, for opening files in
' external programs, for splitting paths, for moving files through TransComponent.FileTransClient,
' for spelling money amounts in Chinese capital numerals, for cleaning SQL text and for locating
' records in grids and list boxes. The byte paths come in pairs. ExportDocument(FileName) returns
' CompressFile's gzip bytes, and ExportDocument(SqlBinary, FileName) hands such bytes to
' DecompressFile, which writes them back to disk. CompressString and DeCompressString pair up the
' same way through a fixed suffix and Base64. The class has no fields, so calls share no state and
' need no set order. Many members catch their own exceptions and return Nothing, False, 0 or an
' empty string, or show a MsgBox, so callers must check results rather than catch errors.
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Windows.Forms

Public Class DbHandle
#Region "压缩与解压缩"
    '压缩数据集存于byte数组中
    Function CompressDataSet(ByVal data As DataSet) As Byte()
        ' Serializes the DataSet with BinaryFormatter into one stream, then gzips those bytes into
        ' a second stream; any failure returns Nothing. DecompressDataSet reverses both steps.
        Try
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim tblStream As New System.IO.MemoryStream
            ' The setting is made on the caller's DataSet object itself, so that object keeps the
            ' Xml remoting format after this call.
            data.RemotingFormat = System.Data.SerializationFormat.Xml
            bf.Serialize(tblStream, data)
            'Serialize a compressed version of the data set
            Dim tblCompStream As New System.IO.MemoryStream
            ' leaveOpen is True, so tblCompStream stays usable after gzs is closed.
            Dim gzs As New System.IO.Compression.GZipStream(tblCompStream, System.IO.Compression.CompressionMode.Compress, True)
            gzs.Write(tblStream.ToArray, 0, (tblStream.ToArray.Length))
            ' Closing the GZipStream writes the last compressed block and the gzip trailer;
            ' reading tblCompStream before this would give incomplete data.
            gzs.Close()
            Return tblCompStream.ToArray
        Catch ex As Exception
            Return Nothing
        Finally

        End Try

    End Function
    '解压缩数据集
    Function DecompressDataSet(ByVal data As Byte()) As DataSet
        Try
            ' Expects the bytes CompressDataSet produces: a gzip stream wrapping a BinaryFormatter
            ' payload.
            Dim dsMemoryStream As New System.IO.MemoryStream(data)
            Dim gzs As New System.IO.Compression.GZipStream(dsMemoryStream, System.IO.Compression.CompressionMode.Decompress, True)
            'Now we can convert the data into a dataset
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder must be in place before Deserialize; it throws on any type outside its
            ' allowed set, and the Catch below turns that into Nothing.
            bf.Binder = New DataSetBinder()
            ' The Object result is converted to DataSet late-bound; a stream whose root object is
            ' not a DataSet fails here and also yields Nothing.
            Dim ds As DataSet = bf.Deserialize(gzs)
            Return ds
        Catch ex As Exception
            Return Nothing
        Finally

        End Try

    End Function
    '解压缩数据集时只接受数据集及其序列化所需的类型
    Private NotInheritable Class DataSetBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Resolves the name the stream asks for and returns the type only when it is DataSet or
        ''' derives from it, or is Version or SerializationFormat; an unresolvable name or any other
        ''' type throws SerializationException, which stops Deserialize.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If t IsNot Nothing AndAlso (GetType(DataSet).IsAssignableFrom(t) OrElse t Is GetType(Version) _
                OrElse t Is GetType(System.Data.SerializationFormat)) Then
                Return t
            End If
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in data set stream: " & typeName)
        End Function
    End Class
    '压缩文件存于Byte数组中
    Public Function CompressFile(ByVal FileName As String) As Byte()
        ' Reads the whole file into one array, gzips it into MS and returns the compressed bytes,
        ' or Nothing on any failure.
        Dim FS As FileStream = Nothing
        Dim MS As New MemoryStream
        Try
            If File.Exists(FileName) = False Then
                ' The raised error is caught by this method's own Catch, so the message never
                ' reaches the caller; a missing file simply yields Nothing.
                Err.Raise(111, , FileName + "不存在!")
            End If
            FS = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' FS.Length - 1 is the upper bound, so the array holds exactly FS.Length bytes; an
            ' empty file gives a zero-length array.
            Dim bytes(FS.Length - 1) As Byte
            Dim i As Integer = FS.Read(bytes, 0, bytes.Length)

            ' A single Read call must fill the buffer; a shorter read is treated as failure and
            ' the method returns Nothing.
            If i <> bytes.Length Then
                Err.Raise(111, , "文件读取不正确!")
            End If
            '压缩
            Dim zip As GZipStream
            zip = New GZipStream(MS, CompressionMode.Compress, True)
            zip.Write(bytes, 0, bytes.Length)
            ' Close writes the gzip trailer, including the uncompressed length that DecompressFile
            ' reads from the last four bytes.
            zip.Close()
            ' MS.ToArray is evaluated before Finally runs, so closing MS there leaves the returned
            ' array intact.
            Return MS.ToArray
        Catch ex As Exception
            Return Nothing
        Finally
            If Not FS Is Nothing Then FS.Close()
            If Not MS Is Nothing Then MS.Close()
        End Try

    End Function
    '解压缩文件
    Public Function DecompressFile(ByVal data() As Byte, ByVal FileName As String) As Boolean
        ' Writes the decompressed bytes to FileName and reports success as a Boolean; any
        ' exception, including a bad gzip stream or input shorter than four bytes, gives False. An
        ' existing file is deleted first, so a failure afterwards leaves no file at that path.
        Dim i As Integer
        Dim oFS As FileStream = Nothing
        Dim b() As Byte = New Byte(4) {}
        Try
            If File.Exists(FileName) = True Then
                File.Delete(FileName)
            End If
            Dim tmpdata() As Byte
            Dim ms1 As New MemoryStream(data)
            Dim s As New GZipStream(ms1, CompressionMode.Decompress, True)
            ' The gzip format keeps the uncompressed length modulo 2^32 in its last four bytes;
            ' those bytes size the output buffer.
            Dim flength As Integer = CInt(ms1.Length - 4)
            ms1.Position = flength
            ms1.Read(b, 0, 4)
            ' Rewinds ms1 because the GZipStream reads from ms1's current position; left at the
            ' trailer, decompression would not start at the gzip header.
            ms1.Position = 0
            flength = BitConverter.ToInt32(b, 0)
            ' The upper bound flength + 100 leaves room for one more 100-byte request after the
            ' data ends. Example: a 1000-byte original gives flength 1000 and a 1101-byte buffer,
            ' and reads of up to 100 bytes fill it until Read returns 0 with i at 1000.
            ReDim tmpdata(flength + 100)
            Do
                ' Each call asks for at most 100 bytes at offset i, and i ends as the total
                ' decompressed length written below.
                Dim n As Integer = s.Read(tmpdata, i, 100)
                If n = 0 Then Exit Do
                i += n
            Loop
            ' FileMode.Create makes a new file, and only the first i bytes of the buffer are
            ' written, not its spare tail.
            oFS = New FileStream(FileName, FileMode.Create)
            oFS.Write(tmpdata, 0, i)
            oFS.Flush()
            ms1.Close()
            s.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            If Not oFS Is Nothing Then oFS.Close()
        End Try
    End Function
#End Region
#Region "文件相关的函数"
    '打开文件
    Public Sub OpenFileNoWait(ByVal FileName As String)
        ' Hands the path to the shell, which opens it with the registered program and returns at
        ' once; errors such as a missing file appear in a MsgBox.
        Try
            System.Diagnostics.Process.Start(FileName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub
    '等待方式打开文件
    Public Sub OpenFileWait(ByVal FileName As String)
        Dim ExtType As String
        Dim p As Process
        Try
            ' The upper-cased text from GetExtName picks a fixed program. Each case starts it with
            ' the quoted path and blocks in WaitForExit until that program closes. Extensions not
            ' listed return without opening anything, and start failures appear in a MsgBox.
            ExtType = GetExtName(FileName).ToUpper()
            Select Case ExtType
                Case "DOC" 'Word文档
                    p = New Process
                    p.StartInfo.FileName = "WinWord.exe"
                    p.StartInfo.Verb = "Open"
                    ' The quotes keep a path with spaces as one argument; only the Word case adds
                    ' the /w switch.
                    p.StartInfo.Arguments = """" & FileName & """ /w"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub
                Case "XLS" 'Excel表格
                    p = New Process
                    p.StartInfo.FileName = "Excel.exe"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub
                Case "MDB" 'Access
                    p = New Process
                    p.StartInfo.FileName = "Access.exe"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub
                Case "PPT", "PPS"
                    p = New Process
                    p.StartInfo.FileName = "POWERPNT.exe"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub

                ' Only the text after the last dot is matched, so for example report.docx gives
                ' DOCX and falls to Case Else.
                Case "BMP", "JPG", "GIF"
                    p = New Process
                    p.StartInfo.FileName = "mspaint.exe"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub

                Case "ZIP", "RAR"
                    p = New Process
                    p.StartInfo.FileName = "WinRar.exe"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub

                Case "MDI"
                    p = New Process
                    p.StartInfo.FileName = "MSPVIEW.EXE"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                    Exit Sub
                Case "PDF"
                    p = New Process

                    p.StartInfo.FileName = "AcroRd32.exe"
                    p.StartInfo.Verb = "Open"
                    p.StartInfo.Arguments = """" & FileName & """"
                    p.StartInfo.UseShellExecute = True
                    p.StartInfo.CreateNoWindow = False
                    p.Start()
                    p.WaitForExit()
                Case Else
                    Exit Sub
            End Select


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try
    End Sub
    '获取文件大小
    Public Function GetFileSize(ByVal FileName As String)
        ' There is no declared return type, so this returns an Object holding FileInfo's Long
        ' length. When FileInfo throws, for example for a missing file, the result is 0, the same
        ' as for an empty file.
        Try
            Dim FInfo As New FileInfo(FileName)
            GetFileSize = FInfo.Length
        Catch ex As Exception
            GetFileSize = 0
        End Try
    End Function
    '获取文件后缀名
    Public Function GetExtName(ByVal FileName As String) As String
        ' Returns the text after the last dot, or an empty string when there is no dot. Example:
        ' C:\data\report.tar.gz loops to tar.gz, then to gz.
        Dim FName As String = FileName
        If InStr(FName, ".") = 0 Then '如果没有后缀返回""
            FName = ""
            Return FName
        End If
        Do
            If InStr(FName, ".") = 0 Then
                Exit Do
            End If
            ' InStr is 1-based and Substring is 0-based, so Substring(InStr(...)) starts just
            ' after the dot and drops it.
            FName = FName.Substring(InStr(FName, "."))
        Loop
        Return FName
    End Function
    '获取文件名
    Public Function GetFileName(ByVal FullFileName As String) As String
        ' Cuts away everything up to each backslash in turn, leaving the text after the last one.
        ' C:\docs\a.txt gives a.txt, a path with no backslash comes back unchanged, and forward
        ' slashes are not treated as separators.
        Dim FName As String = FullFileName
        Do
            If InStr(FName, "\") = 0 Then
                Exit Do
            End If
            FName = FName.Substring(InStr(FName, "\"))

        Loop
        Return FName
    End Function
    '数据库字段的导出
    Public Function ExportDocument(ByVal data As SqlTypes.SqlBinary, ByVal FileName As String) As Boolean
        ' Turns bytes stored in a database field back into a file through DecompressFile. Both
        ' failure cases raise an error that the Catch shows in a MsgBox before returning False;
        ' True means the file was written.
        Try
            Dim vdata() As Byte = Nothing
            If Not IsDBNull(data) Then
                vdata = data
            End If

            If Not vdata Is Nothing Then
                ' DecompressFile reports failure only as False, so every cause, from a short or
                ' non-gzip value to a locked target file, gives the same damaged-file message.
                If DecompressFile(vdata, FileName) = False Then
                    Err.Raise(111, , "文件已损坏!")
                End If
            Else
                Err.Raise(111, , "没有文件内容,所以不能导出.")
            End If
            ExportDocument = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            ExportDocument = False
        Finally
        End Try
    End Function
    '文件导出
    Public Function ExportDocument(ByVal FileName As String) As Byte()
        ' Returns the gzip bytes of FileName, ready to store in a binary field and later restore
        ' with the SqlBinary overload. CompressFile catches its own errors and returns Nothing, so
        ' callers must test for Nothing rather than expect a MsgBox here.
        Try
            Return CompressFile(FileName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return Nothing
        End Try

    End Function
    '发送文件到服务器
    Public Sub SendFileToServer(ByVal FileTransPort As Integer, ByVal ServerClassName As String, ByVal Serveripadr As String, _
                                ByVal LocalFullFileName As String, ByVal RemoteFullFileName As String)
        ' Builds a new upload client on each call from the given port, class name and address,
        ' with Tempsize 1024 * 10 * 10 = 102400. SendFile runs only when ConnetServer returns
        ' True, and the caller gets no result either way.
        Dim myfile As New TransComponent.FileTransClient
        myfile.Port = FileTransPort
        myfile.ServerClassName = ServerClassName
        myfile.Tempsize = 1024 * 10 * 10
        myfile.Serveripadr = Serveripadr
        myfile.Type = TransComponent.FileTransClient.trType.Upload
        If myfile.ConnetServer("") = True Then
            '上传
            myfile.SendFile(LocalFullFileName, RemoteFullFileName)
        End If

    End Sub
    '从服务器上下载文件
    Public Sub DownFileFromServer(ByVal FileTransPort As Integer, ByVal ServerClassName As String, ByVal Serveripadr As String, _
                                ByVal LocalFullFileName As String, ByVal RemoteFullFileName As String)
        Dim LocalFile As String
        Dim RemoteFile As String
        ' GetFile receives both the bare names, cut with GetFileName, and the full paths for the
        ' remote and the local side.
        LocalFile = GetFileName(LocalFullFileName)
        RemoteFile = GetFileName(RemoteFullFileName)

        Dim myfile As New TransComponent.FileTransClient
        myfile.Port = FileTransPort
        myfile.ServerClassName = ServerClassName
        myfile.Tempsize = 1024 * 10 * 10
        myfile.Serveripadr = Serveripadr
        myfile.Type = TransComponent.FileTransClient.trType.Download
        If myfile.ConnetServer("") = True Then
            '下载
            myfile.GetFile(RemoteFile, RemoteFullFileName, LocalFile, LocalFullFileName)

        End If

    End Sub
#End Region
#Region "  数值转换为中文大写字符串 "
    ''' <summary>
    ''' Worked example: 1234.5 gives 壹仟贰佰叁拾肆元伍角整, and 1000000 gives 壹佰万元整. CalcFs has units only up
    ''' to index 10, so higher digits get no unit text.
    ''' </summary>
    Public Function TransNumericToChineseCapital(ByVal Numeric As Decimal, ByVal Length As Integer) As String
        ' Length only sets how many # placeholders come before 0.00 in the format mask. # adds no
        ' padding, so Temp holds just the amount's own digits, with at least one digit before the
        ' point.
        Dim FNum As String = ""
        Dim FNumSub As String = ""
        Dim FZero As Boolean
        Dim I, J, K As Integer
        Dim Temp As String
        Dim FSp As Boolean
        For I = 1 To Length - 1
            FNum = FNum + "#"
        Next
        FNum = FNum + "0.00"
        Temp = Format(Numeric, FNum) '将小写金额转为字符
        ' Temp becomes the amount in fen with no decimal point. With the mask "#######0.00",
        ' 1234.5 gives "1234.50" and then "123450". For digit I, Len(Temp) - I + 1 is its unit
        ' index for CalcFs: 1 is 分, 2 is 角, 3 is 元, and so on.
        Temp = LTrim(Mid(Temp, 1, Len(Temp) - 3) + Right(Temp, 2)) '去掉小数点并将分与角分开
        ' Each pass handles one digit. FZero is reset at the start of every pass, so only the
        ' first matching branch below acts on that digit. The branches key on Len(Temp) - I, the
        ' number of digits to the right: above 2 is a digit above 元, 2 is 元, 1 is 角 and 0 is 分.
        FNumSub = ""
        For I = 1 To Len(Temp)
            FZero = False
            If (Not FZero) And (I = 1) Then '将小写金额转换为中文大写,首行数字处理
                ' Len(Temp) > 3 means at least two digits before the point, so the leading digit
                ' is nonzero and just gets its numeral and unit.
                If Len(Temp) > 3 Then
                    FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                Else
                    If (Len(Temp) = 3) And (Mid(Temp, I, 1) <> "0") Then
                        If Right(Temp, 2) = "00" Then
                            FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1)) + "整"
                            I = Len(Temp)
                        ElseIf Left(Right(Temp, 2), 1) = "0" Then
                            FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1)) + "零"
                            I = Len(Temp) - 1
                        Else
                            FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                        End If
                    End If
                End If
                FZero = True
            End If
            If (Not FZero) And (I > 1) And (Len(Temp) - I > 2) Then '将小写金额转换为中文大写,4位以上数字处理
                ' A nonzero digit above 元 gets its numeral and unit. CalcNumber returns an empty
                ' string for "0", so zeros are handled separately below.
                If Mid(Temp, I, 1) <> "0" Then
                    FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                ElseIf Mid(Temp, I, 1) = "0" Then
                    ' FSp becomes True when every digit from here through the 元 digit is zero;
                    ' after a full scan, K stops at Len(Temp) - 1.
                    FSp = True
                    For K = I To Len(Temp) - 2
                        If Mid(Temp, K, 1) <> "0" Then
                            FSp = False
                            Exit For
                        End If
                    Next K
                    If FSp = True Then
                        If Right(Temp, 2) = "00" Then
                            If K - I > 4 Then
                                FNumSub = FNumSub + "万元整"
                            Else
                                FNumSub = FNumSub + "元整"
                            End If
                            I = Len(Temp)
                        ElseIf Left(Right(Temp, 2), 1) = "0" Then
                            FNumSub = FNumSub + "元零"
                            I = Len(Temp) - 1
                        Else
                            FNumSub = FNumSub + "元零"
                            I = Len(Temp) - 2
                        End If
                    Else
                        ' Only a zero at the 万 place or above can need 万. When Temp is longer than
                        ' 7 digits and Len(Temp) - I > 5, FSp turns True if all digits from here
                        ' through the 万 digit are zero.
                        If (Len(Temp) > 7) And ((Len(Temp) - I > 5)) Then
                            FSp = True
                            For J = I To Len(Temp) - 6
                                If Mid(Temp, J, 1) <> "0" Then
                                    FSp = False
                                    Exit For
                                End If
                            Next J
                        End If
                        ' A run of zeros writes its marker only on its first digit, where the
                        ' previous digit is nonzero. Example: 1000500.00 gives Temp 100050000 and
                        ' the result 壹佰万零伍佰元整. The zero after 壹佰 writes 万零 because the digits
                        ' through the 万 place are all zero, and the zeros after it write nothing.
                        If (FSp = True) And (Mid(Temp, I - 1, 1) <> "0") Then
                            FNumSub = FNumSub + "万零"
                        End If
                        If (FSp = False) And (Mid(Temp, I - 1, 1) <> "0") Then
                            FNumSub = FNumSub + "零"
                        End If
                    End If
                End If
                FZero = True
            End If
            ' At the 元 digit, a zero writes only 元, so the unit still follows any higher digits.
            If (Not FZero) And (Len(Temp) - I) = 2 Then
                If Mid(Temp, I, 1) = "0" Then
                    FNumSub = FNumSub + "元"
                Else
                    FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                End If
                FZero = True
            End If
            If (Not FZero) And (Len(Temp) - I = 1) Then '将小写金额转换为中文大写,第二行
                ' With two or more yuan digits, 00 cents end with 整 and skip the 分 pass. A zero 角
                ' before a nonzero 分 writes 零, as in 12.05 giving 壹拾贰元零伍分.
                If Len(Temp) > 3 Then
                    If (Mid(Temp, I, 1) = "0") And (Mid(Temp, I + 1, 1) = "0") Then
                        FNumSub = FNumSub + "整"
                        I = I + 1
                    ElseIf Mid(Temp, I, 1) <> "0" Then
                        FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                    Else
                        FNumSub = FNumSub + "零"
                    End If
                Else
                    ' For amounts under 10 yuan, a zero 角 adds 零 only after a nonzero 元 digit, so
                    ' 0.05 gives just 伍分.
                    If Mid(Temp, I, 1) <> "0" Then
                        FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                    ElseIf (Mid(Temp, I, 1) = "0") And (Mid(Temp, I - 1, 1) <> "0") Then
                        FNumSub = FNumSub + "零"
                    End If
                End If
                FZero = True
            End If
            ' At the 分 digit, a zero closes with 整; otherwise the numeral and 分 are written.
            If (Not FZero) And (I - Len(Temp) = 0) Then '将小写金额转换为中文大写,个位数处理
                If Mid(Temp, I, 1) = "0" Then
                    FNumSub = FNumSub + "整"
                Else
                    FNumSub = FNumSub + CalcNumber(Mid(Temp, I, 1)) + CalcFs(CStr(Len(Temp) - I + 1))
                End If
                FZero = True
            End If
        Next I
        Return FNumSub
    End Function
    '
    '中文大写金额数字转换
    '
    Private Function CalcNumber(ByVal Px As String) As String
        ' Maps one digit character to its capital numeral. A space gives 零, while "0" and any
        ' other text fall through to an empty string, and the caller writes zeros itself.
        Dim FRtnVal As String
        FRtnVal = ""
        Select Case Px
            Case " "
                FRtnVal = "零"
            Case "1"
                FRtnVal = "壹"
            Case "2"
                FRtnVal = "贰"
            Case "3"
                FRtnVal = "叁"
            Case "4"
                FRtnVal = "肆"
            Case "5"
                FRtnVal = "伍"
            Case "6"
                FRtnVal = "陆"
            Case "7"
                FRtnVal = "柒"
            Case "8"
                FRtnVal = "捌"
            Case "9"
                FRtnVal = "玖"
        End Select

        Return FRtnVal
    End Function
    '
    '中文大写金额辅助符号转换
    '
    Private Function CalcFs(ByVal Px As String) As String
        ' Maps a unit index given as text to its unit: 1 to 3 give 分, 角 and 元, 4 to 6 give 拾, 佰
        ' and 仟, 7 gives 万, and 8 to 10 repeat 拾, 佰 and 仟 above 万.
        Dim FRtnVal As String
        FRtnVal = ""
        Select Case Px
            Case "1"
                FRtnVal = "分"
            Case "2"
                FRtnVal = "角"
            Case "3"
                FRtnVal = "元"
            Case "4"
                FRtnVal = "拾"
            Case "5"
                FRtnVal = "佰"
            Case "6"
                FRtnVal = "仟"
            Case "7"
                FRtnVal = "万"
            Case "8"
                FRtnVal = "拾"
            Case "9"
                FRtnVal = "佰"
            Case "10"
                FRtnVal = "仟"
        End Select
        Return FRtnVal
    End Function

#End Region
    '转换Sql文中的特殊字符
    Public Function ReplaceSqlCharacter(ByVal SqlText As String) As String
        ' Strips commas, parentheses and both quote characters, then turns full-width capital
        ' letters and digits into half-width ones. Example: ＡＢ'(1)' becomes AB1.
        SqlText = SqlText.Replace(",", "")
        SqlText = SqlText.Replace("(", "")
        SqlText = SqlText.Replace(")", "")
        SqlText = SqlText.Replace("'", "")
        SqlText = SqlText.Replace("""", "")

        '全角转半角
        SqlText = TransWholeCorner(SqlText)

        Return SqlText
    End Function
    '全角转半角
    Public Function TransWholeCorner(ByVal TransString As String) As String
        ' Copies the string one character at a time and swaps only the 36 full-width characters
        ' listed for their half-width forms. Lowercase full-width letters, full-width punctuation
        ' and every other character pass through unchanged.
        Dim I As Integer
        Dim Answer As String = ""
        For I = 0 To TransString.Length - 1
            Select Case TransString.Substring(I, 1)
                Case "Ａ", "Ｂ", "Ｃ", "Ｄ", "Ｅ", "Ｆ", "Ｇ", "Ｈ", "Ｉ", "Ｊ", "Ｋ", "Ｌ", "Ｍ", _
                     "Ｎ", "Ｏ", "Ｐ", "Ｑ", "Ｒ", "Ｓ", "Ｔ", "Ｕ", "Ｖ", "Ｗ", "Ｘ", "Ｙ", "Ｚ", _
                     "１", "２", "３", "４", "５", "６", "７", "８", "９", "０"
                    Answer &= GetHalfCorner(TransString.Substring(I, 1))
                Case Else
                    Answer += TransString.Substring(I, 1)
            End Select
        Next
        Return Answer
    End Function
    '全角转半角支持函数
    Private Shared Function GetHalfCorner(ByVal StrA As String)

        ' There is no declared return type, so this returns Object. The empty-string fallback
        ' applies only to characters outside the list, which TransWholeCorner does not pass.
        Select Case StrA
            Case "Ａ"
                Return "A"
            Case "Ｂ"
                Return "B"
            Case "Ｃ"
                Return "C"
            Case "Ｄ"
                Return "D"
            Case "Ｅ"
                Return "E"
            Case "Ｆ"
                Return "F"
            Case "Ｇ"
                Return "G"
            Case "Ｈ"
                Return "H"
            Case "Ｉ"
                Return "I"
            Case "Ｊ"
                Return "J"
            Case "Ｋ"
                Return "K"
            Case "Ｌ"
                Return "L"
            Case "Ｍ"
                Return "M"
            Case "Ｎ"
                Return "N"
            Case "Ｏ"
                Return "O"
            Case "Ｐ"
                Return "P"
            Case "Ｑ"
                Return "Q"
            Case "Ｒ"
                Return "R"
            Case "Ｓ"
                Return "S"
            Case "Ｔ"
                Return "T"
            Case "Ｕ"
                Return "U"
            Case "Ｖ"
                Return "V"
            Case "Ｗ"
                Return "W"
            Case "Ｘ"
                Return "X"
            Case "Ｙ"
                Return "Y"
            Case "Ｚ"
                Return "Z"
            Case "１"
                Return "1"
            Case "２"
                Return "2"
            Case "３"
                Return "3"
            Case "４"
                Return "4"
            Case "５"
                Return "5"
            Case "６"
                Return "6"
            Case "７"
                Return "7"
            Case "８"
                Return "8"
            Case "９"
                Return "9"
            Case "０"
                Return "0"
        End Select
        Return ""

    End Function
    '通用定位函数
    Public Sub GeneralSearch(ByVal KeyID As Integer, ByVal KeyName As String, ByVal dgGrid As DataGridView)
        ' Requires dgGrid.DataSource to be a DataView whose row order matches the grid rows, and
        ' requires a current cell, whose column is kept when the current row moves. The first row
        ' whose KeyName value equals KeyID becomes current; NULL values are skipped, and no match
        ' shows a MsgBox.
        Dim FindResult As Boolean = False
        Dim i As Integer
        For i = 0 To dgGrid.Rows.Count - 1
            If Not IsDBNull(CType(dgGrid.DataSource, DataView)(i)(KeyName)) Then
                If CType(dgGrid.DataSource, DataView)(i)(KeyName) = KeyID Then
                    dgGrid.CurrentCell = dgGrid.Rows(i).Cells(dgGrid.CurrentCell.ColumnIndex)
                    FindResult = True
                    Exit For
                End If
            End If

        Next i
        If FindResult = False Then
            MsgBox("没有找到对应的记录!", MsgBoxStyle.Information)
        End If
    End Sub
    '通用定位函数
    Public Sub GeneralSearch(ByVal KeyID As String, ByVal KeyName As String, ByVal dgGrid As DataGridView)
        ' This is the same search as the Integer overload but with a String key; the late-bound =
        ' decides how the cell value and KeyID are compared.
        Dim FindResult As Boolean = False
        Dim i As Integer
        For i = 0 To dgGrid.Rows.Count - 1
            If Not IsDBNull(CType(dgGrid.DataSource, DataView)(i)(KeyName)) Then
                If CType(dgGrid.DataSource, DataView)(i)(KeyName) = KeyID Then
                    dgGrid.CurrentCell = dgGrid.Rows(i).Cells(dgGrid.CurrentCell.ColumnIndex)
                    FindResult = True
                    Exit For
                End If
            End If

        Next i
        If FindResult = False Then
            MsgBox("没有找到对应的记录!", MsgBoxStyle.Information)
        End If
    End Sub
    '定位ListBox
    Public Sub GeneralSearch(ByVal KeyID As Integer, ByVal KeyName As String, ByVal lstControl As ListBox)
        ' ListBox variant: every item must be a DataRowView. The first item whose KeyName value
        ' equals KeyID becomes selected, NULL values are skipped, and no match shows a MsgBox.
        Dim FindResult As Boolean = False
        Dim i As Integer
        For i = 0 To lstControl.Items.Count - 1
            If Not IsDBNull(CType(lstControl.Items(i), DataRowView)(KeyName)) Then
                If CType(lstControl.Items(i), DataRowView)(KeyName) = KeyID Then
                    lstControl.SelectedIndex = i
                    FindResult = True
                    Exit For
                End If
            End If

        Next i
        If FindResult = False Then
            MsgBox("没有找到对应的记录!", MsgBoxStyle.Information)
        End If
    End Sub
    ''' <summary>
    ''' String-key form of the ListBox search above.
    ''' </summary>
    Public Sub GeneralSearch(ByVal KeyID As String, ByVal KeyName As String, ByVal lstControl As ListBox)
        Dim FindResult As Boolean = False
        Dim i As Integer
        For i = 0 To lstControl.Items.Count - 1
            If Not IsDBNull(CType(lstControl.Items(i), DataRowView)(KeyName)) Then
                If CType(lstControl.Items(i), DataRowView)(KeyName) = KeyID Then
                    lstControl.SelectedIndex = i
                    FindResult = True
                    Exit For
                End If
            End If

        Next i
        If FindResult = False Then
            MsgBox("没有找到对应的记录!", MsgBoxStyle.Information)
        End If
    End Sub
    ''' <summary>
    ''' Appends the marker QuadeTra, encodes the text as UTF-8, gzips it and returns Base64 text;
    ''' DeCompressString removes the same 8 characters. Example: abc is stored as the compressed
    ''' form of abcQuadeTra. Errors show a MsgBox and return an empty string.
    ''' </summary>
    Public Function CompressString(ByVal Source As String) As String
        Try
            Source = Source + "QuadeTra"

            Dim buffer As Byte() = Encoding.UTF8.GetBytes(Source)

            Dim msIn As New MemoryStream()

            Dim gzs As Stream = New GZipStream(msIn, CompressionMode.Compress)
            gzs.Write(buffer, 0, buffer.Length)
            ' Closing gzs writes the trailer and also closes msIn, but MemoryStream.ToArray still
            ' works on a closed stream, so the bytes can be read afterwards.
            gzs.Close()

            Dim zipByte As Byte() = msIn.ToArray()

            Return Convert.ToBase64String(zipByte, 0, zipByte.Length)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return ""
        End Try

    End Function
    Public Function DeCompressString(ByVal Source As String) As String
        Try
            Dim sb As New StringBuilder()
            Dim buffer As Byte() = New Byte(4096) {}
            ' One decoder for all chunks keeps a character that is split between two chunks whole.
            Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
            ' chars is sized with GetMaxCharCount for a full buffer, so the characters decoded
            ' from one full read fit in it.
            Dim chars As Char() = New Char(Encoding.UTF8.GetMaxCharCount(buffer.Length)) {}
            ' Invalid Base64 throws FormatException, which leads to the MsgBox and an empty
            ' result.
            Dim zipByte As Byte() = Convert.FromBase64String(Source)

            Dim s As Stream = New GZipStream(New MemoryStream(zipByte), CompressionMode.Decompress)
            Do
                Dim count As Integer = s.Read(buffer, 0, buffer.Length)
                If count <= 0 Then
                    Exit Do
                Else
                    sb.Append(chars, 0, decoder.GetChars(buffer, 0, count, chars, 0))
                End If
            Loop
            s.Close()

            Dim result As String = sb.ToString()
            ' Drops the last 8 characters without checking that they are the marker; text shorter
            ' than the marker gives an empty string.
            If result.Length < "QuadeTra".Length Then
                result = ""
            Else
                result = result.Substring(0, result.Length - "QuadeTra".Length)
            End If

            Return result
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Return ""
        End Try

    End Function
    '返回季度名称
    Public Function GetQuarter(ByVal Month As Integer) As String
        ' Values 1 to 4 give the quarter names; any other value, such as 5, gives an empty string.
        Select Case Month
            Case 1
                Return "一季度"
            Case 2
                Return "二季度"
            Case 3
                Return "三季度"
            Case 4
                Return "四季度"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Values 1 to 12 give the month names; any other value gives an empty string.
    ''' </summary>
    Public Function GetMonthName(ByVal Month As Integer) As String
        Select Case Month
            Case 1
                Return "一月份"
            Case 2
                Return "二月份"
            Case 3
                Return "三月份"
            Case 4
                Return "四月份"
            Case 5
                Return "五月份"
            Case 6
                Return "六月份"
            Case 7
                Return "七月份"
            Case 8
                Return "八月份"
            Case 9
                Return "九月份"
            Case 10
                Return "十月份"
            Case 11
                Return "十一月份"
            Case 12
                Return "十二月份"
            Case Else
                Return ""
        End Select
    End Function
End Class
