''' <summary>
''' The service of part 002 in an AppDomain of its own (the tray app's remoting client and the
''' service's IPC server channel cannot share one), started through OnStart as mono-service does:
''' it publishes its SystemTrayServerClass at ipc://DaldaRo/SystemTrayRemoteObj. Stopped after the
''' class's tests.
''' </summary>
Public Class RunningService
    Implements IDisposable

    Private ReadOnly oDomain As AppDomain = AppDomain.CreateDomain("CylaRia", Nothing, AppDomain.CurrentDomain.SetupInformation)
    Friend ReadOnly Host As ServiceHost = CType(oDomain.CreateInstanceAndUnwrap(GetType(ServiceHost).Assembly.FullName, GetType(ServiceHost).FullName), ServiceHost)

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.StopService()
        Try
            AppDomain.Unload(oDomain)
        Catch ex As CannotUnloadAppDomainException
        End Try
    End Sub
End Class

''' <summary>
''' Lives in the service's AppDomain.
''' </summary>
Public Class ServiceHost
    Inherits MarshalByRefObject

    Private Class ServiceUnderTest
        Inherits CylaRia.Main_Service

        Public Sub StartService()
            OnStart(Nothing)
        End Sub

        Public Sub StopService()
            OnStop()
        End Sub
    End Class

    Private ReadOnly oService As New ServiceUnderTest

    Public Sub New()
        oService.StartService()
    End Sub

    Public Sub StopService()
        oService.StopService()
    End Sub

    Public Sub SetAlarm(ByVal sName As String, ByVal sDescription As String)
        CylaRia.Main.gAlarms.Set(sName, sDescription, -1, TimeSpan.FromHours(1))
    End Sub

    Public Sub ClearAlarm(ByVal sName As String)
        CylaRia.Main.gAlarms.Clear(sName)
    End Sub
End Class

''' <summary>
''' The tray app against the running service; what it sent is read back through the same endpoint.
''' </summary>
Public Class RunningServiceTests
    Implements IClassFixture(Of RunningService)

    Private ReadOnly oService As RunningService
    Private ReadOnly oTray As ServiceTrayInterface.TrayInterface = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")

    Public Sub New(ByVal oRunningService As RunningService)
        oService = oRunningService
    End Sub

    <Fact>
    Public Sub PollShowsTheAlarmAndABalloonClickAcknowledgesIt()
        oService.Host.SetAlarm("TrayTest", "Tray test alarm")
        Dim f As New StartupForm
        f.Show()
        StoppedServiceTests.WaitFor(Function() CStr(f.NotifyIcon1.Tag), Function(v) v = "Tray test alarm" & vbCrLf & "Click to acknowledge")
        Assert.Equal("PelvoLio Alarm", f.NotifyIcon1.BalloonTipTitle)

        GetType(StartupForm).GetMethod("NotifyIcon1_BalloonTipClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.NotifyIcon1, EventArgs.Empty})
        Assert.NotEqual("TrayTest", If(oTray.NextActiveAlarm, New ServiceTrayInterface.TrayInterface.AlarmClass).Name)

        ' With the alarm acknowledged the poll goes back to the status text.
        StoppedServiceTests.WaitFor(Function() CStr(f.NotifyIcon1.Tag), Function(v) v <> "Tray test alarm" & vbCrLf & "Click to acknowledge")
        oService.Host.ClearAlarm("TrayTest")
        f.Dispose()
    End Sub
End Class
