Imports Xunit

Public Class ServiceTests
    Inherits ServiceTestBase

    <Fact>
    Public Sub StartsEachPartThenStopsAndSavesRegistrations()
        Service.StartService()

        Assert.EndsWith(IO.Path.DirectorySeparatorChar.ToString, gApplicationPath)
        Assert.NotNull(gAlarms)
        Assert.Empty(gEnabledHandset)
        Assert.Same(hLog, ArchiveQueueUpload.Main.hLog)
        Assert.Contains("Service started.", ServiceLog())

        oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass("00:11:22:33:44:55", "127.0.0.2", "Alice", "201", "UA", Date.UtcNow.AddHours(1)))
        Dim oStop = Threading.Tasks.Task.Run(Sub() Service.StopService())
        Assert.True(oStop.Wait(TimeSpan.FromSeconds(10)), "OnStop waits for every thread; it must return.")

        Assert.Contains("Service stopped.", ServiceLog())
        Assert.Contains("201", IO.File.ReadAllText(RegistrationsFile))
    End Sub

    <Fact>
    Public Sub ReconfigureRequestRestartsCaptureOnce()
        Service.StartService()
        oReconfigureMonitor.ReconfigureRequested = True
        Assert.True(WaitFor(Function() ServiceLog().Contains("Reconfiguring: restarting capture.")))
        Assert.False(oReconfigureMonitor.ReconfigureRequested)
    End Sub
End Class
