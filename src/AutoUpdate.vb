''' <summary>
''' Checks a remote folder for a newer release of the running program and, when one is found,
''' downloads a separate updater and starts it. The folder is RemotePath plus the entry assembly
''' name. Its Update.dat holds pipe-separated fields, and the first field is the version compared
''' with this program's product version. When mShow is True, the CheckWeb form stays visible during
''' the check and the update runs without asking; when it is False, the user is asked first. Check
''' returns True when the updater was started or the check failed, and False otherwise.
''' </summary>
Public Class AutoUpdate

    Public Shared Function Check(ByRef CommandLine As String, ByVal RemotePath As String, ByVal mShow As Boolean) As Boolean
        Dim AppPath As String '更新软件的地址
        Dim UpdatePath As String
        Dim DoCheck As New CheckWeb
        Dim VersionInfo As String '发过来的版本文字信息
        Dim FileName As String
        Dim SplitStr As String
        Dim DialogResults As Boolean
        '设定文件的地址
        If mShow Then
            DoCheck.Show()
        End If
        ' Lets the CheckWeb form paint before the blocking download below.
        Application.DoEvents()
        SplitStr = "&**#@!"
        FileName = "Update.dat"
        AppPath = System.Reflection.Assembly.GetEntryAssembly.GetName.Name
        '把地址改变一下
        UpdatePath = RemotePath & AppPath & "/"
        ' CommandLine is ByRef, so the caller receives its own arguments with the marker removed.
        CommandLine = Replace(Command(), SplitStr, "")
        ' The marker is one of the arguments handed to autoupdate.exe below; finding it in this
        ' process's command line makes the function delete that file and return False without
        ' checking.
        If InStr(Command(), SplitStr) > 0 Then
            Try
                IO.File.Delete(Application.StartupPath & "\autoupdate.exe")
            Catch ex As Exception
            End Try
            Exit Function
        End If
        Check = False
        Try
            Dim objWebClient As New System.Net.WebClient
            Dim objStreamReader As IO.StreamReader
            objStreamReader = New IO.StreamReader(objWebClient.OpenRead(UpdatePath & FileName))
            VersionInfo = objStreamReader.ReadToEnd()
            objStreamReader.Close()
            If VersionInfo = "" Then
                DoCheck.Close()
                DoCheck.Dispose()
                Exit Function
            End If
            Dim VersionInfoArr() As String
            Dim ParStr As String
            VersionInfoArr = Split(VersionInfo, "|")
            ' Compared as version numbers, so 1.0.10 is newer than 1.0.9. Only the leading numbers of
            ' the product version count: a suffix such as "-beta" or "+build" is left out.
            If New Version(VersionInfoArr(0)) > New Version(Text.RegularExpressions.Regex.Match(Application.ProductVersion, "^\d+(\.\d+)+").Value) Then
                '要更新
                If mShow = False Then
                    If MsgBox("服务器上有新的版本,是否升级?", vbQuestion + vbYesNo, "自动升级") = vbYes Then
                        DialogResults = True
                    Else
                        DialogResults = False
                    End If
                Else
                    DialogResults = True
                End If
                If DialogResults Then
                    ' Fields joined by "|" are this executable's path, the update folder,
                    ' Update.dat fields 1 and 2, the marker, then the original command line.
                    ParStr = Application.ExecutablePath & "|" & UpdatePath & "|" & VersionInfoArr(1) & "|" & VersionInfoArr(2) & "|" & SplitStr & "|" & Command()
                    ' The updater is fetched from RemotePath itself, not from the per-program
                    ' folder.
                    objWebClient.DownloadFile(RemotePath & "autoupdate.udp", Application.StartupPath & "\autoupdate.exe")
                    DoCheck.Close()
                    DoCheck.Dispose()
                    System.Diagnostics.Process.Start(Application.StartupPath & "\autoupdate.exe", ParStr)
                    Check = True
                End If
            Else
                If mShow = True Then
                    DoCheck.Hide()
                    MsgBox("你计算机上安装的是最新的版本!", vbInformation)
                End If
                DoCheck.Close()
                DoCheck.Dispose()
            End If
            Exit Function
        Catch e As Exception
            DoCheck.Close()
            DoCheck.Dispose()
            ' Failures such as a network error, too few Update.dat fields when updating, or
            ' unparsable version text also return True.
            Check = True
            If mShow Then MsgBox("运行自动升级时出现了一些问题." _
                      & vbCr & e.Message & vbCr _
                      & "请与示例软件公司联系" & vbCr & e.Message, _
                      MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, Nothing)
            Exit Function
        End Try
    End Function
End Class
