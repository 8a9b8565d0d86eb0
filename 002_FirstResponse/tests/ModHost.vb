' Test helper: starts the mod in the script-host stand-in, in a fresh game folder, with the mod's shared state reset.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module ModHost
    Private ReadOnly ModAssembly As Reflection.Assembly = GetType(ObjectVars).Assembly
    Private snapshot As List(Of KeyValuePair(Of Reflection.FieldInfo, Object))
    ''' <summary>The mod's web calls go here unless a test set a proxy: a closed local port, so none leaves the machine.</summary>
    Private ReadOnly NoServices As New Net.WebProxy("http://127.0.0.1:9")

    ''' <summary>Starts a new host with the mod loaded; ini lines ("SECTION|KEY=VALUE") override the shipped settings.</summary>
    Public Function StartMod(ParamArray iniOverrides As String()) As Host
        ResetSharedState()
        If TryCast(Net.WebRequest.DefaultWebProxy, Net.WebProxy)?.Address Is Nothing Then Net.WebRequest.DefaultWebProxy = NoServices
        Dim folder = Path.Combine(Path.GetTempPath(), "fr-tests", Guid.NewGuid().ToString("N"))
        Dim scripts = Path.Combine(folder, "scripts")
        Directory.CreateDirectory(Path.Combine(scripts, "LCPDFR", "Audio"))
        For Each wav In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LCPDFR", "Audio"))
            File.Copy(wav, Path.Combine(scripts, "LCPDFR", "Audio", Path.GetFileName(wav)))
        Next
        Dim ini = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FirstResponse.ini")).ToList()
        For Each o In iniOverrides
            Dim section = "[" & o.Substring(0, o.IndexOf("|"c)) & "]"
            Dim keyValue = o.Substring(o.IndexOf("|"c) + 1)
            Dim at = ini.FindIndex(Function(l) l.StartsWith(keyValue.Substring(0, keyValue.IndexOf("="c) + 1)))
            If at >= 0 Then ini(at) = keyValue Else ini.Insert(ini.IndexOf(section) + 1, keyValue)
        Next
        File.WriteAllLines(Path.Combine(scripts, "FirstResponse.ini"), ini)
        Process.Start("ln", "-s scripts """ & Path.Combine(folder, "Scripts") & """").WaitForExit()
        Dim host As New Host(folder)
        host.LoadScripts(ModAssembly, Path.Combine(scripts, "FirstResponse.net.dll"))
        host.Wait(500)
        Return host
    End Function

    ''' <summary>Goes on duty with the keys: a model, a car, done.</summary>
    Public Sub GoOnDuty(host As Host)
        host.Press(Keys.P, alt:=True) : host.Wait(500)
        For Each k In {Keys.Right, Keys.Up, Keys.Right}
            host.Press(k) : host.Wait(500)
        Next
        host.Press(Keys.Down) : host.Wait(15000)
        Assert.Equal(1, GlobalVars.OnDuty)
    End Sub

    ''' <summary>True when a line printed since the host started contains the text.</summary>
    Public Function Saw(host As Host, text As String) As Boolean
        Return host.Log.Any(Function(l) l.Contains(text))
    End Function

    Private Sub ResetSharedState()
        If snapshot Is Nothing Then
            ' The mod's web calls block pool threads; with few of them, Mono starts later calls only seconds after.
            Threading.ThreadPool.SetMinThreads(16, 16)
            snapshot = New List(Of KeyValuePair(Of Reflection.FieldInfo, Object))
            For Each t In ModAssembly.GetTypes()
                For Each f In t.GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                    ' lcpdFunc is kept: a web call of an earlier test may still log through it on a pool thread.
                    If Not f.IsLiteral AndAlso Not f.IsInitOnly AndAlso Not t.ContainsGenericParameters AndAlso f.Name <> "lcpdFunc" Then snapshot.Add(New KeyValuePair(Of Reflection.FieldInfo, Object)(f, f.GetValue(Nothing)))
                Next
            Next
        End If
        For Each kv In snapshot
            kv.Key.SetValue(Nothing, kv.Value)
            ' Shared lists (drawn texts, the deletion list) start empty, as in a new game.
            If TypeOf kv.Value Is Collections.IList AndAlso Not TypeOf kv.Value Is Array Then CType(kv.Value, Collections.IList).Clear()
        Next
    End Sub
End Module
