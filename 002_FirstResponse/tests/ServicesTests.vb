''' <summary>
''' Runs the mod's web calls against a local WebServices server and checks both sides: what the
''' server recorded and what the mod appended to its error log. Serve starts the server on a free
''' port and makes it the default web proxy. StartMod keeps that proxy because it only replaces one
''' with no address. Each instance records the log file's length and the server's line count when it
''' is built, so Logged and ServerSaw only see output from the current test. Dispose stops a server
''' still marked as serving, restores the saved proxy and clears the ban flag. Until polls a
''' condition in real time, advancing game time too when it is given a host.
''' </summary>
Public Class ServicesTests
    Implements IDisposable

    ''' <summary>
    ''' The relative name resolves against the working folder when the instance is built.
    ''' </summary>
    Private ReadOnly logFile As String = Path.GetFullPath("LCPDFRErrorLogging.txt")
    ''' <summary>
    ''' Logged starts reading at this offset, so earlier tests' lines are skipped; a missing file
    ''' counts as length 0.
    ''' </summary>
    Private ReadOnly logStart As Long = If(File.Exists(logFile), New FileInfo(logFile).Length, 0)
    Private ReadOnly serverStart As Integer = WebServices.Program.Lines.Count
    ''' <summary>
    ''' Kept so Dispose can restore whatever proxy was set before Serve replaced it.
    ''' </summary>
    Private ReadOnly proxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
    ''' <summary>
    ''' Tells Dispose whether the server still needs stopping; a test that stops the server itself
    ''' and clears this avoids a second Stop.
    ''' </summary>
    Private serving As Boolean

    Private Function Serve(ParamArray options As String()) As Integer
        ' With port 0 the server binds a free port, and Start returns that port for the proxy
        ' address.
        Dim port = WebServices.Program.Start({"--port", "0"}.Concat(options).ToArray())
        serving = True
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & port)
        Return port
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If serving Then WebServices.Program.Stop()
        Net.WebRequest.DefaultWebProxy = proxy
        GlobalVars.sylaliaBanned = False
    End Sub

    ''' <summary>What the mod's AppendLog wrote (in the working folder) since this test began.</summary>
    Private Function Logged(text As String) As Boolean
        ' OpenOrCreate avoids failing before the mod has written anything, and FileShare.ReadWrite
        ' lets the mod keep appending while this reads.
        Using s As New FileStream(logFile, FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite)
            s.Position = logStart
            Return New StreamReader(s).ReadToEnd().Contains(text)
        End Using
    End Function

    Private Function ServerSaw(text As String) As Boolean
        ' The list is locked while it is read, so lines appended during the scan cannot disturb
        ' it.
        SyncLock WebServices.Program.Lines
            Return WebServices.Program.Lines.Skip(serverStart).Any(Function(l) l.Contains(text))
        End SyncLock
    End Function

    ''' <summary>Waits (real time, and game time when a host is given) until the condition holds, at most that many seconds.</summary>
    Private Shared Function Until(host As Host, condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        ' Runs seconds × 10 rounds of 100 ms; the default 30 gives 300 rounds, about 30 s of real
        ' time, plus 30 s of game time when a host is given. The condition is checked once more
        ' after the last round.
        For i = 1 To seconds * 10
            If condition() Then Return True
            Threading.Thread.Sleep(100)
            If host IsNot Nothing Then host.Wait(100)
        Next
        Return condition()
    End Function

    <Fact>
    Public Sub AnonymousStatisticsAreSentAtStart()
        Serve()
        Dim host = StartMod()
        Assert.True(Until(host, Function() Logged("Anonymous usage statistics sent!")))
        Assert.True(ServerSaw("kept: LCPDVersion=" & GlobalVars.LCPDVersion))
    End Sub

    <Fact>
    Public Sub WithNoServerStatisticsAreNotSentAndTheModGoesOn()
        ' The server is stopped right away, so the proxy points at a closed port; clearing serving
        ' stops Dispose from calling Stop again. GoOnDuty then shows the mod still works.
        Serve()
        WebServices.Program.Stop()
        serving = False
        Dim host = StartMod()
        Assert.True(Until(host, Function() Logged("Anonymous usage stats not sent")))
        GoOnDuty(host)
    End Sub

    <Fact>
    Public Sub GoingOnDutyChecksForANewVersion()
        ' One run uses a version that differs from the mod's and one uses the mod's own, so the
        ' prompt is checked both shown and not shown.
        For Each newest In {"0.96", GlobalVars.LCPDVersion}
            Serve("--stable", newest)
            Dim host = StartMod("SERVICES|ENABLED=True")
            GoOnDuty(host)
            Assert.True(Until(host, Function() ServerSaw("newest " & newest)))
            ' The server line can come before the mod prints its notice, so both clocks move on
            ' another half second.
            Threading.Thread.Sleep(500) : host.Wait(500)
            Assert.Equal(newest <> GlobalVars.LCPDVersion, Saw(host, """A new version is available: " & newest & """"))
            WebServices.Program.Stop()
        Next
    End Sub

    <Fact>
    Public Sub NooseBackupCallRaisesTheServerCounterOnlyWithServicesEnabled()
        For Each enabled In {False, True}
            ' The off run comes first, and ServerSaw only looks past serverStart, which was taken
            ' at construction. So the enabled run's line cannot leak into the off run's check.
            Serve()
            Dim host = StartMod("SERVICES|ENABLED=" & enabled)
            GoOnDuty(host)
            host.Press(Keys.F6) : host.Wait(3000)
            Assert.True(Saw(host, "NOOSE assistance en-route"))
            If enabled Then Assert.True(Until(host, Function() ServerSaw("counter backup +1") AndAlso Logged("Sucessfully updated 'backup'")))
            ' When services are off there is no polling, only the 3 s of game time waited after
            ' F6.
            Assert.Equal(enabled, ServerSaw("counter backup +1"))
            WebServices.Program.Stop()
        Next
    End Sub

    <Fact>
    Public Sub BanCheckAtStart()
        Serve("--ban", "t6+banned")
        Dim host = StartMod("SERVICES|USERNAME=t6clear")
        Assert.True(Until(host, Function() ServerSaw("ban check of 't6clear': clear")))
        host.Wait(2000)
        Assert.False(GlobalVars.sylaliaBanned)
        Dim bannedFile = Path.Combine(host.GameFolder, "scripts", "LCPDFR", "banned")
        Assert.False(File.Exists(bannedFile))
        ' Banned: no more game time passes here, as Main.Start's tick would end the process.
        GlobalVars.sylaliaServicesUsername = "t6+banned"
        ObjectVars.lcpdFunc.CheckBanned()
        Assert.True(Until(Nothing, Function() GlobalVars.sylaliaBanned))
        Assert.True(File.Exists(bannedFile))
    End Sub

    <Fact>
    Public Sub BannedComputerEndsTheGame()
        Dim port = Serve("--ban", "t6stop")
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Dim game = Path.Combine(Path.GetTempPath(), "fr-tests", Guid.NewGuid().ToString("N"))
        ' The script lays out a complete game folder in a new temp folder, taking the built files
        ' from OUT.
        Dim lay = New ProcessStartInfo("sh", """" & Path.Combine(bin, "../../../../../stubs/ScriptHookDotNet/lay-game-folder.sh") & """ """ & game & """") With {.UseShellExecute = False}
        lay.EnvironmentVariables("OUT") = bin
        Process.Start(lay).WaitForExit()
        Dim ini = Path.Combine(game, "scripts", "FirstResponse.ini")
        ' Only a line that is exactly "USERNAME=" is rewritten, so the ini must ship with an empty
        ' username.
        File.WriteAllLines(ini, File.ReadAllLines(ini).Select(Function(l) If(l = "USERNAME=", "USERNAME=t6stop", l)).ToArray())
        ' The game runs as its own mono process, so the in-process proxy does not reach it;
        ' http_proxy points it at the server instead.
        Dim run = New ProcessStartInfo("sh", "-c ""exec mono ScriptHookDotNet.exe . >host.log 2>&1""") With {.UseShellExecute = False, .WorkingDirectory = game, .RedirectStandardInput = True}
        run.EnvironmentVariables("MONO_IOMAP") = "all"
        run.EnvironmentVariables("MONO_DEBUG") = "no-gdb-backtrace"
        run.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & port
        Dim p = Process.Start(run)
        p.StandardInput.AutoFlush = True
        ' Each poll writes "wait 250" so the child's game time advances. Once the child exits, the
        ' pipe can throw an IOException, which is ignored, and the loop ends on HasExited within
        ' 90 s.
        Dim ended = Until(Nothing, Function()
                                       Try
                                           If Not p.HasExited Then p.StandardInput.WriteLine("wait 250")
                                       Catch ex As IOException
                                       End Try
                                       Return p.HasExited
                                   End Function, 90)
        ' The child is killed before the assertion fails, so a hung game does not outlive the
        ' test.
        If Not ended Then p.Kill()
        Assert.True(ended)
        Assert.NotEqual(0, p.ExitCode)
        Assert.True(File.Exists(Path.Combine(game, "scripts", "LCPDFR", "banned")))
        Assert.Contains("Computer is banned!", File.ReadAllText(Path.Combine(game, "LCPDFRErrorLogging.txt")))
    End Sub
End Class
