''' <summary>
''' Checks which program DbHandle.OpenFileWait starts for each file extension, and that
''' OpenFileNoWait returns before the started program ends. The constructor puts a bin folder, found
''' four levels above the test assembly, at the head of PATH, using the Unix separator, so the
''' programs there are found first. Each of them is expected to write the line it was started with
''' to the file named by VIEWER_LOG. A .doc gets a "/w" argument, a .pdf gets none, and a .docx
''' starts nothing. The folder name holds a space and Chinese characters, so the quoting of the path
''' is checked too.
''' </summary>
Public Class OpenFileTests
    Implements IDisposable
    Private ReadOnly Handle As New DbHandle
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "打开 " & Guid.NewGuid().ToString())).FullName
    Private ReadOnly Log As String = Path.Combine(Folder, "viewer.log")

    Public Sub New()
        Dim Viewers As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(OpenFileTests).Assembly.Location), "../../../../stubs/bin"))
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(Viewers) Then
            Environment.SetEnvironmentVariable("PATH", Viewers & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Environment.SetEnvironmentVariable("VIEWER_LOG", Log)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("VIEWER_LOG", Nothing)
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub OpensADocumentInItsProgramAndWaits()
        Handle.OpenFileWait(Path.Combine(Folder, "报告.doc"))
        Assert.Equal("WinWord.exe """ & Path.Combine(Folder, "报告.doc") & """ ""/w""", File.ReadAllText(Log).TrimEnd())
        File.Delete(Log)
        Handle.OpenFileWait(Path.Combine(Folder, "a.pdf"))
        Assert.Equal("AcroRd32.exe """ & Path.Combine(Folder, "a.pdf") & """", File.ReadAllText(Log).TrimEnd())
        File.Delete(Log)
        Handle.OpenFileWait(Path.Combine(Folder, "a.docx"))
        Assert.False(File.Exists(Log))
    End Sub

    <Fact>
    Public Sub OpensAFileAndReturnsAtOnce()
        Dim Program As String = Path.Combine(Folder, "mark.sh")
        ' The script sleeps 1 s before it writes the log. A log that is missing right after the
        ' call shows the call did not wait, and WaitUntil then shows that the script did run.
        File.WriteAllText(Program, "#!/bin/sh" & vbLf & "sleep 1; touch """ & Log & """" & vbLf)
        Process.Start("chmod", "+x """ & Program & """").WaitForExit()
        Handle.OpenFileNoWait(Program)
        Assert.False(File.Exists(Log))
        WaitUntil(Function() File.Exists(Log))
        Assert.True(File.Exists(Log))
    End Sub
End Class
