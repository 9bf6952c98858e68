''' <summary>
''' Each test runs its body in a child process of its own (mono PelviVan.Tests.exe), started with
''' the program's switches on its command line, a registry of its own (MONO_REGISTRY_PATH), and a
''' config file that points the licensing URL settings at the stand-in in stubs/.
''' </summary>
Public Module Host
    ReadOnly IsChild As Boolean = Environment.GetEnvironmentVariable("PELVIVAN_TEST") IsNot Nothing
    Dim moStandIn As Process
    Dim msStandInUrl As String

    ''' <summary>The child process: runs the named test's body.</summary>
    Public Function Main(args As String()) As Integer
        Dim sName = args(0).Split("|"c)
        Try
            Dim t = GetType(Host).Assembly.GetType(sName(0))
            t.GetMethod(sName(1)).Invoke(Activator.CreateInstance(t), Nothing)
            Return 0
        Catch ex As Reflection.TargetInvocationException
            Console.WriteLine(ex.InnerException.ToString())
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' In the test runner: runs the calling test again in a child process, fails when it fails, and
    ''' returns False. In the child: returns True, and the test's body runs.
    ''' </summary>
    Public Function InChild(test As Object, switches As String, Optional url As String = Nothing,
                            Optional wmi As Boolean = False, <CallerMemberName> Optional name As String = "") As Boolean
        If IsChild Then Return True
        Dim sDir = AppDomain.CurrentDomain.BaseDirectory
        Dim sWmi = IO.Path.Combine(sDir, "Wmi.dll")
        If wmi Then IO.File.Copy(IO.Path.Combine(sDir, "..", "..", "..", "..", "stubs", "Wmi", "bin", "Debug", "net48", "Wmi.dll"), sWmi, True)
        Dim sConfig = IO.Path.Combine(sDir, "PelviVan.Tests.exe.config")
        IO.File.WriteAllText(sConfig, Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(sConfig), "http://127\.0\.0\.1:\d+/\w+\.svc", If(url, StandIn())))
        Dim info As New ProcessStartInfo("mono", """" & IO.Path.Combine(sDir, "PelviVan.Tests.exe") & """ """ & test.GetType().FullName & "|" & name & """ " & switches) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = sDir}
        info.EnvironmentVariables("PELVIVAN_TEST") = "1"
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = NewFolder()
        Try
            Using child = Process.Start(info)
                Dim output = child.StandardOutput.ReadToEndAsync()
                If Not child.WaitForExit(120000) Then child.Kill()
                child.WaitForExit()
                Assert.True(child.ExitCode = 0, output.Result)
            End Using
        Finally
            IO.File.Delete(sWmi)
        End Try
        Return False
    End Function

    ''' <summary>Starts the licensing stand-in once, on a free port, and returns its URL.</summary>
    Private Function StandIn() As String
        If moStandIn IsNot Nothing Then Return msStandInUrl
        Dim sPort = FreePort()
        moStandIn = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicensingService.exe") & """ " & sPort & " 2.0.0.0") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        moStandIn.StandardOutput.ReadLine()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() moStandIn.Kill()
        msStandInUrl = "http://127.0.0.1:" & sPort & "/ESInfo.svc"
        Return msStandInUrl
    End Function

    Public Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Public Function NewFolder() As String
        NewFolder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(NewFolder)
    End Function
End Module
