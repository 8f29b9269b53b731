' Tests the command-line updater end to end by launching it as a child process and checking only
' what can be seen from outside. Each test creates its own temporary folder and local HTTP server,
' and builds a small update program whose only job is to record its arguments. It then starts the
' updater with a pointer URL and a save path and waits for the outcome. Tests steer the server
' through shared flags and read the child's traced output, the marker file and the request count.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Text
Imports Xunit

' Runs the built PriteLio.exe under Mono, as its users do, against an HTTP server on 127.0.0.1 that
' serves the pointer file (/pointer, whose text is the update's URL) and the update (/update).
' Mono's trace prints the text of each MessageBox and each Process.Start; xdotool clicks the buttons.
' The program is single-instance, so the tests of this one class run one after another.
Public Class PriteLioTests
    Implements IDisposable

    ''' <summary>
    ''' A new random folder per test instance keeps the saved files and the marker apart between
    ''' tests, and Dispose removes it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly marker As String = Path.Combine(folder, "ran.txt")
    Private ReadOnly listener As New HttpListener
    Private ReadOnly baseUrl As String
    Private ReadOnly output As New StringBuilder
    Private update As Byte()
    ''' <summary>
    ''' The slow and missing flags are set by a test and read by the server thread, so they must be
    ''' set before the updater starts.
    ''' </summary>
    Private slow As Boolean = False
    Private missing As Boolean = False
    ''' <summary>
    ''' Every request is counted, including the pointer. Tests use the total to tell whether
    ''' anything was fetched (0) or whether the update download has begun (2).
    ''' </summary>
    Private requests As Integer = 0
    Private program As Process

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' Binding to port 0 makes the system pick a free port. The probe is then stopped so the
        ' HttpListener can take over that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        baseUrl = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        listener.Prefixes.Add(baseUrl)
        listener.Start()
        ' Requests are served on a background thread so the test thread can wait on the child
        ' process, and so the thread does not keep the test host alive.
        Dim server As New Threading.Thread(AddressOf Serve)
        server.IsBackground = True
        server.Start()
        update = WriteUpdateProgram()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If program IsNot Nothing AndAlso Not program.HasExited Then program.Kill()
        listener.Close()
        Directory.Delete(folder, True)
    End Sub

    Private Sub Serve()
        Try
            Do
                Dim context As HttpListenerContext = listener.GetContext()
                Threading.Interlocked.Increment(requests)
                Dim response As HttpListenerResponse = context.Response
                ' The pointer is served whatever the flags are, so the missing and slow modes
                ' affect only the second request.
                If context.Request.Url.AbsolutePath = "/pointer" Then
                    Dim text As Byte() = Encoding.ASCII.GetBytes(baseUrl & "update")
                    response.OutputStream.Write(text, 0, text.Length)
                ElseIf missing Then
                    response.StatusCode = 404
                ElseIf slow Then
                    ' one kilobyte a tenth of a second, for a minute at most
                    response.ContentLength64 = 600 * 1024
                    For i As Integer = 1 To 600
                        response.OutputStream.Write(New Byte(1023) {}, 0, 1024)
                        Threading.Thread.Sleep(100)
                    Next
                Else
                    response.OutputStream.Write(update, 0, update.Length)
                End If
                response.Close()
            Loop
        Catch ex As Exception
            ' the listener is closed, or the program went away while the update was coming
        End Try
    End Sub

    ' A .NET program that writes the arguments it was started with to the marker file.
    Private Function WriteUpdateProgram() As Byte()
        Dim name As New AssemblyName("Update")
        Dim assembly As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Save, folder)
        Dim type As TypeBuilder = assembly.DefineDynamicModule("Update", "Update.exe").DefineType("Update")
        Dim main As MethodBuilder = type.DefineMethod("Main", MethodAttributes.Public Or MethodAttributes.Static, Nothing, {GetType(String())})
        Dim il As ILGenerator = main.GetILGenerator()
        ' The marker path stays on the stack under the result of Join(" ", args), giving
        ' WriteAllText(marker, joined). Started with "/qb!", the update writes exactly "/qb!".
        il.Emit(OpCodes.Ldstr, marker)
        il.Emit(OpCodes.Ldstr, " ")
        il.Emit(OpCodes.Ldarg_0)
        il.Emit(OpCodes.Call, GetType(String).GetMethod("Join", {GetType(String), GetType(String())}))
        il.Emit(OpCodes.Call, GetType(File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
        il.Emit(OpCodes.Ret)
        type.CreateType()
        ' The entry point must be set before Save, or the saved file would have no Main to run as
        ' an executable.
        assembly.SetEntryPoint(main)
        assembly.Save("Update.exe")
        ' The bytes are read back from the saved file so they can be served and compared byte for
        ' byte.
        Return File.ReadAllBytes(Path.Combine(folder, "Update.exe"))
    End Function

    Private Sub StartPriteLio(ByVal ParamArray args As String())
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs"))
        Dim info As New ProcessStartInfo("mono", "--trace=M:System.Windows.Forms.MessageBox:Show,M:System.Diagnostics.Process:Start PriteLio.exe " & String.Join(" ", args))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        ' Setting the working directory makes the relative "PriteLio.exe" in the arguments resolve
        ' to the test build's output folder.
        info.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        ' Placing the stubs folder first on the child's PATH means any program it starts by bare
        ' name is looked up there before the system folders.
        info.EnvironmentVariables("PATH") = stubs & ":" & info.EnvironmentVariables("PATH")
        program = Process.Start(info)
        ' The handler runs on another thread, so appends and the reads in Printed share a lock. It
        ' is attached before BeginOutputReadLine so no line is missed.
        AddHandler program.OutputDataReceived, Sub(sender, e)
                                                   SyncLock output
                                                       output.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        program.BeginOutputReadLine()
    End Sub

    Private Function Printed() As String
        SyncLock output
            Return output.ToString()
        End SyncLock
    End Function

    Private Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(60)
        ' Polls every 200 ms for up to 60 s. The last check after the loop still counts a
        ' condition that became true right at the deadline.
        Do Until condition() OrElse Date.Now > deadline
            Threading.Thread.Sleep(200)
        Loop
        Return condition()
    End Function

    ' Clicks the button of the program's window whose text is the given one.
    Private Shared Sub Click(ByVal button As String)
        ' --sync makes xdotool wait until a window with exactly this name exists. It then moves
        ' the pointer 5 px into that window and clicks the left mouse button.
        Dim search As Process = Process.Start(New ProcessStartInfo("xdotool", "search --sync --name ""^" & button & "$"" mousemove --window %1 5 5 click 1") With {.UseShellExecute = False})
        Assert.True(search.WaitForExit(60000))
    End Sub

    <Fact>
    Public Sub StartWithFewerThanTwoArgumentsEndsAndDownloadsNothing()
        ' Only the pointer URL is passed, so no save path is given.
        StartPriteLio(baseUrl & "pointer")

        Assert.True(program.WaitForExit(60000))
        ' No request at all reached the server, not even for the pointer.
        Assert.Equal(0, requests)
    End Sub

    <Fact>
    Public Sub DownloadsTheUpdateAndStartsIt()
        Dim saved As String = Path.Combine(folder, "saved.exe")
        StartPriteLio(baseUrl & "pointer", saved)

        Assert.True(program.WaitForExit(60000))
        Assert.Equal(update, File.ReadAllBytes(saved))
        ' The started update may still be running after the updater exits, so the marker is
        ' awaited rather than checked at once.
        Assert.True(WaitFor(Function() File.Exists(marker)))
    End Sub

    <Fact>
    Public Sub FailedDownloadShowsMessageAndEndsOnceClosed()
        ' Closing the listener makes every connection fail, and it also ends the Serve loop
        ' through its catch.
        listener.Close()
        StartPriteLio(baseUrl & "pointer", Path.Combine(folder, "saved.exe"))

        Assert.True(WaitFor(Function() Printed().Contains("Downloading of update has failed")))
        ' The child must still be alive, held open by its message box, until OK is clicked.
        Assert.False(program.HasExited)
        Click("OK")
        Assert.True(program.WaitForExit(60000))
    End Sub

    <Fact>
    Public Sub UpdateThatFailsToDownloadIsNotStarted()
        missing = True
        Dim saved As String = Path.Combine(folder, "saved.exe")
        ' A runnable file already sits at the save path. If the updater started that file despite
        ' the 404, the trace would show it.
        File.WriteAllBytes(saved, update)
        StartPriteLio(baseUrl & "pointer", saved)

        Assert.True(program.WaitForExit(60000))
        Assert.DoesNotContain("Process:Start", Printed())
    End Sub

    <Fact>
    Public Sub CancelStopsTheSlowDownloadAndStartsNothing()
        slow = True
        StartPriteLio(baseUrl & "pointer", Path.Combine(folder, "saved.exe"))
        Assert.True(WaitFor(Function() requests = 2))

        Click("Cancel Update")
        Assert.True(WaitFor(Function() Printed().Contains("Update has been cancelled")))
        Click("OK")

        Assert.True(program.WaitForExit(60000))
        Assert.DoesNotContain("Process:Start", Printed())
    End Sub

    <Fact>
    Public Sub MsiUpdateUninstallsThePreviousVersionThenInstalls()
        ' The child inherits this variable, so the uninstall entry below lands in the temporary
        ' folder's registry.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(folder, "registry"))
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\{D2D9EDDA-9CAC-41F5-B431-14962CAD955E}")
        key.SetValue("DisplayName", "Fenrotor Basketball")
        key.Close()
        StartPriteLio(baseUrl & "pointer", Path.Combine(folder, "saved.msi"))

        Assert.True(program.WaitForExit(60000))
        ' The text is lowercased because the product code from the key name may be printed in
        ' either case.
        Assert.Contains("msiexec.exe /x{d2d9edda-9cac-41f5-b431-14962cad955e} -qb!", Printed().ToLowerInvariant())
        Assert.True(WaitFor(Function() File.Exists(marker)))
        ' The downloaded update was started with the single argument "/qb!".
        Assert.Equal("/qb!", File.ReadAllText(marker))
    End Sub

End Class
