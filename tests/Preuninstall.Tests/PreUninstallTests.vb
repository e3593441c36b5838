' The jobs of PreUninstall.Main, run in this process (under Mono, as root: the program's
' administrator check lets root through). Main works on the machine's processes and on the
' in-memory firewall of the WindowsFirewallHelper stand-in.
Public Class PreUninstallTests
    Implements IDisposable

    Private ReadOnly installFolder As String = Path.Combine(Path.GetTempPath(), "preuninstall-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly started As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(installFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In started
            If Not p.HasExited Then p.Kill()
        Next
        Directory.Delete(installFolder, True)
    End Sub

    ' Starts a copy of sleep whose process name is name.
    Private Function StartDummy(name As String) As Process
        Dim exe As String = Path.Combine(installFolder, name)
        File.Copy("/bin/sleep", exe)
        Dim p As Process = Process.Start(New ProcessStartInfo(exe, "300") With {.UseShellExecute = False})
        started.Add(p)
        Return p
    End Function

    <Fact>
    Public Sub RemovesOnlyTheAutoRulesOfTheProgramsExecutables()
        Dim rules = FirewallManager.Instance.Rules
        rules.Clear()
        For Each name In {"LC13Agent[AUTO] TCP", "LC13Agent[AUTO] UDP", "LC13RestaurantServer[AUTO]",
                          "LC13Service[AUTO]", "firebird[AUTO] 3050", Nothing,
                          "LC13Agent manual", "firebird 3050", "OtherApp[AUTO]", "FB3[AUTO]"}
            rules.Add(New FirewallRule(name))
        Next

        Dim rc As Integer = Global.Preuninstall.PreUninstall.Main({installFolder})

        Assert.Equal(0, rc)
        Assert.Equal({Nothing, "LC13Agent manual", "firebird 3050", "OtherApp[AUTO]", "FB3[AUTO]"},
                     rules.Select(Function(r) r.FriendlyName).ToArray())
    End Sub

    <Fact>
    Public Sub EndsARunningAgentProcessAndEveryClientInstance()
        Dim agent As Process = StartDummy("lc13agent")
        Dim client As Process = StartDummy("libertycommerce13")
        Dim secondClient As Process = Process.Start(New ProcessStartInfo(client.StartInfo.FileName, "300") With {.UseShellExecute = False})
        started.Add(secondClient)

        Global.Preuninstall.PreUninstall.Main({installFolder})

        Assert.True(agent.WaitForExit(5000), "lc13agent is still running")
        Assert.True(client.WaitForExit(5000), "the first client instance is still running")
        Assert.True(secondClient.WaitForExit(5000), "the second client instance is still running")
    End Sub

    <Fact>
    Public Sub WithNoServiceInstalledPassesTheServiceAndFirebirdStepsAndReturnsZero()
        ' No LC13Service key in the registry and no service manager: the Firebird step still
        ' sweeps the server's helper processes.
        Assert.Equal("", Global.Preuninstall.GetKeyValue(&H80000002, "SYSTEM\CurrentControlSet\services\LC13Service", "ImagePath"))
        Dim tracer As Process = StartDummy("fbtracemgr")

        Dim rc As Integer = Global.Preuninstall.PreUninstall.Main({installFolder})

        Assert.Equal(0, rc)
        Assert.True(tracer.WaitForExit(5000), "fbtracemgr is still running")
    End Sub

End Class
