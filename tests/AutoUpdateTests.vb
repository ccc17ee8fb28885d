Imports System.Net
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Threading.Tasks

' The forms that these tests show share Mono's one X connection: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a fresh instance of this class, with its own HttpListener on a free port, its own
''' map of served files and its own marker path. Dispose closes the listener and deletes the
''' downloaded updater and the marker, so no test sees what another one left behind.
''' </summary>
Public Class AutoUpdateTests
    Implements IDisposable
    Private ReadOnly Listener As New HttpListener
    ''' <summary>
    ''' Maps a request's absolute path to the body sent back. A path that is not in this map gets a
    ''' 404, so a test offers a file only by putting it here.
    ''' </summary>
    Private ReadOnly Served As New Dictionary(Of String, Byte())
    Private ReadOnly Address As String = "http://127.0.0.1:" & FreePort() & "/"
    Private Shared ReadOnly Program As String = Assembly.GetEntryAssembly().GetName().Name
    ' The test host's product version in numbers, as Check compares it, such as 18.7.0 for 18.7.0-release-26423-113.
    Private Shared ReadOnly Installed As String = Text.RegularExpressions.Regex.Match(Application.ProductVersion, "^\d+(\.\d+)+").Value
    ''' <summary>
    ''' The version file sits under a folder named after the program. Its body reads "version|a|b",
    ''' and the test expects the two fields after the version to reach the updater's command line.
    ''' </summary>
    Private ReadOnly UpdateFile As String = "/" & Program & "/Update.dat"
    ''' <summary>
    ''' Where Check is expected to save the downloaded autoupdate.udp. Its presence after a check
    ''' shows whether an update was begun.
    ''' </summary>
    Private ReadOnly Updater As String = Path.Combine(Application.StartupPath, "autoupdate.exe")
    ''' <summary>
    ''' A unique path that does not exist until the emitted program runs and writes to it.
    ''' </summary>
    Private ReadOnly Mark As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New()
        Listener.Prefixes.Add(Address)
        Listener.Start()
        ' A background thread, so that the endless Serve loop does not keep the test process
        ' alive.
        Call New Threading.Thread(AddressOf Serve) With {.IsBackground = True}.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the listener makes the GetContext call that is waiting throw, and Serve ends
        ' through its empty Catch.
        Listener.Close()
        File.Delete(Updater)
        File.Delete(Mark)
    End Sub

    Private Sub Serve()
        Try
            Do
                Dim Context As HttpListenerContext = Listener.GetContext()
                Dim Body As Byte() = Nothing
                If Served.TryGetValue(Context.Request.Url.AbsolutePath, Body) Then
                    Context.Response.OutputStream.Write(Body, 0, Body.Length)
                Else
                    Context.Response.StatusCode = 404
                End If
                ' Closing the response completes the request. Without it, the client in Check
                ' would keep waiting for the body.
                Context.Response.Close()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ' A managed program that writes its arguments to Mark and ends.
    Private Function MarkingProgram() As Byte()
        ' Builds an assembly with a static Main(String()) that calls File.WriteAllLines(Mark,
        ' args), so each argument becomes one line. It is saved to disk, read back as bytes and
        ' deleted, and the served bytes are then a runnable program.
        Dim Folder As String = Path.GetDirectoryName(Mark)
        Dim Name As String = Path.GetFileName(Mark) & ".exe"
        Dim Builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("marker"), AssemblyBuilderAccess.Save, Folder)
        Dim Marker As TypeBuilder = Builder.DefineDynamicModule("marker", Name).DefineType("Marker")
        Dim Main As MethodBuilder = Marker.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, {GetType(String())})
        Dim IL As ILGenerator = Main.GetILGenerator()
        IL.Emit(OpCodes.Ldstr, Mark)
        IL.Emit(OpCodes.Ldarg_0)
        IL.Emit(OpCodes.Call, GetType(File).GetMethod("WriteAllLines", {GetType(String), GetType(String())}))
        IL.Emit(OpCodes.Ret)
        Marker.CreateType()
        ' The entry point must be set before Save, so that the saved .exe starts at Main.
        Builder.SetEntryPoint(Main)
        Builder.Save(Name)
        MarkingProgram = File.ReadAllBytes(Path.Combine(Folder, Name))
        File.Delete(Path.Combine(Folder, Name))
    End Function

    <Fact>
    Public Sub NoUpdateForTheSameOrAnOlderVersion()
        ' 9.9 is older than the test host's version (18.x) but comes after it as text.
        For Each Offered As String In {Installed, "9.9"}
            Served(UpdateFile) = Text.Encoding.UTF8.GetBytes(Offered & "|a|b")
            Dim CommandLine As String = Nothing
            ' On a thread of its own, so that asking the user to update fails the test instead of hanging it.
            Dim Checking As Task(Of Boolean) = Task.Run(Function() AutoUpdate.Check(CommandLine, Address, False))
            ' Waits 10 s at most. A check that is blocked on a dialog fails here with the offered
            ' version in the message.
            Assert.True(Checking.Wait(10000), "Check asks whether to update to " & Offered)
            Assert.False(Checking.Result)
            Assert.False(File.Exists(Updater))
        Next
    End Sub

    <Fact>
    Public Sub AHigherVersionStartsTheUpdater()
        Served(UpdateFile) = Text.Encoding.UTF8.GetBytes(Installed & ".1|a|b")
        Served("/autoupdate.udp") = MarkingProgram()
        Dim CommandLine As String = Nothing
        Assert.True(AutoUpdate.Check(CommandLine, Address, True))
        Assert.Equal(Served("/autoupdate.udp"), File.ReadAllBytes(Updater))
        WaitUntil(Function() File.Exists(Mark))
        ' The marker program's arguments are joined again with spaces, because spaces in the
        ' executable path would have split them. The expected start is "program|update
        ' folder|a|b|marker|", followed by the command line.
        Assert.StartsWith(Application.ExecutablePath & "|" & Address & Program & "/|a|b|&**#@!|", Join(File.ReadAllLines(Mark), " "))
    End Sub

    <Fact>
    Public Sub NoServerCountsAsChecked()
        ' With the listener closed, the request fails. Check is then expected to report the check
        ' as done and to download nothing.
        Listener.Close()
        Dim CommandLine As String = Nothing
        Assert.True(AutoUpdate.Check(CommandLine, Address, False))
        Assert.False(File.Exists(Updater))
    End Sub
End Class
