Imports Xunit

''' <summary>
''' The tray app's side: runs in an AppDomain of its own and reaches the service only through
''' ipc://DaldaRo/SystemTrayRemoteObj, as the tray app does.
''' </summary>
Public Class TrayClient
    Inherits MarshalByRefObject

    Private ReadOnly oServer As ServiceTrayInterface.TrayInterface

    Public Sub New()
        Runtime.Remoting.Channels.ChannelServices.RegisterChannel(New Runtime.Remoting.Channels.Ipc.IpcClientChannel(), False)
        oServer = CType(Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj"), ServiceTrayInterface.TrayInterface)
    End Sub

    Public Property Location As String
        Get
            Return oServer.Location
        End Get
        Set(value As String)
            oServer.Location = value
        End Set
    End Property

    Public WriteOnly Property RecordingDisabled As Boolean
        Set(value As Boolean)
            oServer.RecordingDisabled = value
        End Set
    End Property

    Public WriteOnly Property SIPRECEndpointIPAddress As String
        Set(value As String)
            oServer.SIPRECEndpointIPAddress = value
        End Set
    End Property

    Public Function NextActiveAlarmName() As String
        Dim oAlarm = oServer.NextActiveAlarm
        Return If(oAlarm Is Nothing, Nothing, oAlarm.Name)
    End Function

    Public Sub AcknowledgeAlarm(sName As String)
        oServer.AcknowledgeAlarm(sName)
    End Sub

    Public Sub Reconfigure(bNeedsRemoveMitelIni As Boolean)
        oServer.Reconfigure(bNeedsRemoveMitelIni)
    End Sub
End Class

Public Class TrayServerTests
    Inherits ServiceTestBase

    Private ReadOnly oClientDomain As AppDomain = AppDomain.CreateDomain("tray app", Nothing, AppDomain.CurrentDomain.SetupInformation)
    Private ReadOnly oTray As TrayClient

    Public Sub New()
        Service.StartService()
        oTray = CType(oClientDomain.CreateInstanceAndUnwrap(GetType(TrayClient).Assembly.FullName, GetType(TrayClient).FullName), TrayClient)
    End Sub

    Public Overrides Sub Dispose()
        AppDomain.Unload(oClientDomain)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub SettingWrittenByTheTrayIsSavedAndReadBack()
        oTray.Location = "Lab 3"
        Assert.Equal("Lab 3", Settings.Location)
        Settings.Reload()
        Assert.Equal("Lab 3", Settings.Location)
        Assert.Equal("Lab 3", oTray.Location)
    End Sub

    <Fact>
    Public Sub AlarmsRecordingSwitchAndReconfigureReachTheService()
        gAlarms.Set("TrayTest", "shown in the tray", 1, TimeSpan.FromHours(1))
        Assert.Equal("TrayTest", oTray.NextActiveAlarmName())
        oTray.AcknowledgeAlarm("TrayTest")
        Assert.Null(oTray.NextActiveAlarmName())

        oTray.RecordingDisabled = True
        Assert.True(gRecordingDisabled)

        oTray.Reconfigure(False)
        Assert.Contains("Reconfiguring: restarting capture.", ServiceLog())
    End Sub

    <Fact>
    Public Sub SIPRECAddressFromTheTrayIsTakenAtOnce()
        Threading.Thread.Sleep(1000)
        oTray.SIPRECEndpointIPAddress = "10.20.30.41"
        Assert.True(WaitFor(Function() oMachineMonitor.SIPRECEndpointIPAddress = "10.20.30.41", 3))
    End Sub

    <Fact>
    Public Sub StoppedServiceRefusesTheTray()
        Service.StopService()
        Assert.ThrowsAny(Of Runtime.Remoting.RemotingException)(Sub() oTray.NextActiveAlarmName())
    End Sub
End Class

''' <summary>
''' Lives in an AppDomain of the service's own, whose My.Settings loads from user.config as at the
''' start of a process, untouched by the harness.
''' </summary>
Public Class ServiceDomainHost
    Inherits MarshalByRefObject

    Private ReadOnly oService As New ServiceUnderTest

    Public Sub StartService()
        oService.StartService()
    End Sub

    Public Sub StopService()
        oService.StopService()
    End Sub

    Public Function Setting(sName As String) As Object
        Return Global.CylaRia.My.MySettings.Default(sName)
    End Function
End Class

Public Class SettingsRestartTests

    ''' <summary>The host in a new AppDomain of the service's; the settings' file is named after it.</summary>
    Private Shared Function ServiceDomain(oDomain As AppDomain) As ServiceDomainHost
        Return CType(oDomain.CreateInstanceAndUnwrap(GetType(ServiceDomainHost).Assembly.FullName, GetType(ServiceDomainHost).FullName), ServiceDomainHost)
    End Function

    <Fact>
    Public Sub SettingChangedFromTheTrayKeepsTheOthersAtTheirDefaultsAfterARestart()
        ' A new installation: no saved settings (the tests keep theirs in the output folder).
        For Each sConfig As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "user.config", IO.SearchOption.AllDirectories)
            IO.File.Delete(sConfig)
        Next
        Dim oDomains As AppDomain() = {"CylaRia service", "tray app", "CylaRia service"}.Select(Function(sName) AppDomain.CreateDomain(sName, Nothing, AppDomain.CurrentDomain.SetupInformation)).ToArray
        Try
            Dim oService As ServiceDomainHost = ServiceDomain(oDomains(0))
            oService.StartService()
            CType(oDomains(1).CreateInstanceAndUnwrap(GetType(TrayClient).Assembly.FullName, GetType(TrayClient).FullName), TrayClient).Location = "Set before the restart"
            oService.StopService()

            ' The next start reads the same user.config.
            oService = ServiceDomain(oDomains(2))
            Assert.Equal("Set before the restart", oService.Setting("Location"))
            Assert.Equal("00:00:00", oService.Setting("UploadTimeStart"))
            Assert.Equal("Your User Name", oService.Setting("UploadUsername"))
            Assert.Equal(False, oService.Setting("LoggingDebug"))
        Finally
            For Each oDomain In oDomains
                AppDomain.Unload(oDomain)
            Next
        End Try
    End Sub
End Class
