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

    <Fact>
    Public Sub MenuDisablesAndEnablesRecordingAndAboutShowsTheServiceVersion()
        Dim f As New StartupForm
        f.Show()
        StoppedServiceTests.WaitFor(Function() f.DisableToolStripMenuItem.Available, Function(v) v)
        f.DisableToolStripMenuItem.PerformClick()
        Assert.True(oTray.RecordingDisabled)
        StoppedServiceTests.WaitFor(Function() f.NotifyIcon1.Text, Function(v) v IsNot Nothing AndAlso v.StartsWith("Recording Disabled"))
        Assert.True(f.EnableToolStripMenuItem.Available)
        Assert.False(f.DisableToolStripMenuItem.Available)
        f.EnableToolStripMenuItem.PerformClick()
        Assert.False(oTray.RecordingDisabled)
        StoppedServiceTests.WaitFor(Function() f.DisableToolStripMenuItem.Available, Function(v) v)

        f.AboutToolStripMenuItem.PerformClick()
        Dim oAbout As AboutForm = Application.OpenForms.OfType(Of AboutForm)().Single()
        Assert.EndsWith("Service version " & oTray.ServerVersion, oAbout.lblVersion.Text)
        oAbout.Close()
        f.Dispose()
    End Sub

    <Fact>
    Public Sub OptionsLoadFromTheServiceAndApplyWritesTheChanges()
        oTray.Location = "Loaded location"
        Dim f As OptionsForm = ShowLoadedOptions()
        Assert.Equal("Loaded location", f.txtLocation.Text)
        Assert.Equal(oTray.LoggingDebug, f.cbDebugEnabled.Checked)
        Assert.False(f.btnApply.Enabled)

        f.txtLocation.Text = "Tray test location"
        f.cbDebugEnabled.Checked = Not f.cbDebugEnabled.Checked
        Assert.True(f.btnApply.Enabled)
        f.btnApply.PerformClick()
        Assert.False(f.btnApply.Enabled)
        Assert.Equal("Tray test location", oTray.Location)
        Assert.Equal(f.cbDebugEnabled.Checked, oTray.LoggingDebug)
        f.Close()
    End Sub

    <Fact>
    Public Sub RemoteCaptureListAddEditRemoveReachTheService()
        Dim onCellContentClick = GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim f As OptionsForm = ShowLoadedOptions()
        f.TabControl1.SelectedTab = f.TabPageRemoteCapture
        WhenDialogOpens(Sub(d As RemoteServer)
                            d.txtRemoteCaptureServername.Text = "capture1.local"
                            d.txtRemoteCaptureUsername.Text = "rc"
                            d.rbRemoteCaptureAuthPassword.Checked = True
                            d.txtRemoteCaptureAuthPassword.Text = "pw1"
                            d.btnApply.PerformClick()
                        End Sub)
        f.btnAddRemoteServer.PerformClick()
        Assert.Equal("capture1.local", Assert.Single(f.lRemoteCaptureList).RemoteCaptureServername)

        ' Edit: a click on the row's Edit button opens the dialog with the entry.
        f.gridRemoteConnections.CurrentCell = f.gridRemoteConnections.Rows(0).Cells(2)
        WhenDialogOpens(Sub(d As RemoteServer)
                            Assert.Equal("capture1.local", d.txtRemoteCaptureServername.Text)
                            d.txtRemoteCaptureServername.Text = "capture2.local"
                            d.btnApply.PerformClick()
                        End Sub)
        onCellContentClick.Invoke(f.gridRemoteConnections, {New DataGridViewCellEventArgs(0, 0)})
        f.btnOK.PerformClick()
        Dim lSent = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of ServiceTrayInterface.TrayInterface.RemoteCapture))(oTray.RemoteCaptureListJSON)
        Assert.Equal("capture2.local", Assert.Single(lSent).RemoteCaptureServername)
        Assert.Equal("pw1", lSent(0).RemoteCaptureAuthPassword)

        ' Reopened, the list comes from the service; the row's Delete button removes the entry.
        f = ShowLoadedOptions()
        f.TabControl1.SelectedTab = f.TabPageRemoteCapture
        f.gridRemoteConnections.CurrentCell = f.gridRemoteConnections.Rows(0).Cells(2)
        onCellContentClick.Invoke(f.gridRemoteConnections, {New DataGridViewCellEventArgs(1, 0)})
        Assert.Empty(f.lRemoteCaptureList)
        f.btnOK.PerformClick()
        Assert.Equal("", oTray.RemoteCaptureListJSON)
    End Sub

    ''' <summary>Options, shown once its Shown handler has listed the service's adapters.</summary>
    Private Shared Function ShowLoadedOptions() As OptionsForm
        Dim f As New OptionsForm
        f.Show()
        StoppedServiceTests.WaitFor(Function() f.AdaptersCheckedListBox.Items.Count, Function(v) v > 0)
        Return f
    End Function

    ''' <summary>
    ''' Runs the action on the next modal dialog of type T once it shows (from a timer of this
    ''' thread, which ticks inside the dialog's message loop).
    ''' </summary>
    Private Shared Sub WhenDialogOpens(Of T As Form)(ByVal fAct As Action(Of T))
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick, Sub()
                                    Dim d As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(o) o.Visible)
                                    If d Is Nothing Then Return
                                    oTimer.Stop()
                                    oTimer.Dispose()
                                    fAct(d)
                                End Sub
        oTimer.Start()
    End Sub
End Class
