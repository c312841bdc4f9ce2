' WinForms under Mono keeps one X11 connection per process: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tray app with no service listening on ipc://DaldaRo (the test host's TMPDIR is its own
''' folder, so a running service is not seen).
''' </summary>
Public Class StoppedServiceTests

    ''' <summary>
    ''' Waits up to 15 s for a value, pumping this thread's messages meanwhile.
    ''' </summary>
    Friend Shared Function WaitFor(Of T)(ByVal fGet As Func(Of T), ByVal fDone As Func(Of T, Boolean)) As T
        Dim dEnd As Date = Date.Now.AddSeconds(15)
        Do
            Application.DoEvents()
            Dim v As T = fGet()
            If fDone(v) Then Return v
            If Date.Now > dEnd Then Throw New TimeoutException()
            Threading.Thread.Sleep(20)
        Loop
    End Function

    <Fact>
    Public Sub ProgramStartShowsStoppedServiceAndExitClosesOnce()
        modMain.mStartupForm = Nothing
        Dim oProgram As New Threading.Thread(Sub() GetType(StartupForm).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        oProgram.Start()
        Dim f As StartupForm = WaitFor(Function() modMain.mStartupForm, Function(v) v IsNot Nothing AndAlso v.IsHandleCreated)

        ' Timer1's poll finds no service.
        Dim sTag As String = WaitFor(Function() CStr(f.Invoke(Function() f.NotifyIcon1.Tag)), Function(v) Not String.IsNullOrEmpty(v))
        Assert.Equal("The service is currently stopped", sTag)
        Assert.Equal("The service is currently stopped", CStr(f.Invoke(Function() f.NotifyIcon1.BalloonTipText)))
        Assert.False(CBool(f.Invoke(Function() f.OptionsToolStripMenuItem.Available)))
        Assert.False(CBool(f.Invoke(Function() f.DisableToolStripMenuItem.Available)))
        Assert.True(CBool(f.Invoke(Function() f.ExitToolStripMenuItem.Available)))

        ' Exit: the form closes once and the program's Run returns.
        Dim nClosing As Integer = 0
        f.Invoke(Sub() AddHandler f.FormClosing, Sub() nClosing += 1)
        f.BeginInvoke(Sub() f.ExitToolStripMenuItem.PerformClick())
        Assert.True(oProgram.Join(15000))
        Assert.Equal(1, nClosing)
    End Sub

    <Fact>
    Public Sub OptionsCloseWhenTheServiceIsStopped()
        Dim f As New OptionsForm
        f.Show()
        WaitFor(Function() f.IsDisposed OrElse Not f.Visible, Function(v) v)
    End Sub

    <Fact>
    Public Sub HelpWindowsOpenOnceAndAgainAfterClosing()
        Dim f As New OptionsForm
        Dim onClick = GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        onClick.Invoke(f.lnkPacketFilterHelp, {EventArgs.Empty})
        Dim oPacketHelp = f.oHelpPacketFilterForm
        Assert.True(oPacketHelp.Visible)
        Assert.Same(f, oPacketHelp.ParentOptionsForm)
        onClick.Invoke(f.lnkRemoteCapturePacketFilterHelp, {EventArgs.Empty})
        Assert.Same(oPacketHelp, f.oHelpPacketFilterForm)
        oPacketHelp.Close()
        Assert.Null(f.oHelpPacketFilterForm)
        onClick.Invoke(f.lnkPacketFilterHelp, {EventArgs.Empty})
        Assert.NotSame(oPacketHelp, f.oHelpPacketFilterForm)
        f.oHelpPacketFilterForm.Close()

        Dim onLinkClicked = GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        onLinkClicked.Invoke(f.LinkLabel1, {New LinkLabelLinkClickedEventArgs(Nothing)})
        Dim oNumberHelp = f.oHelpNumberFormatForm
        Assert.True(oNumberHelp.Visible)
        oNumberHelp.Close()
        Assert.Null(f.oHelpNumberFormatForm)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub RemoteServerOkBuildsTheEditedEntry()
        Dim f As New RemoteServer(New ServiceTrayInterface.TrayInterface.RemoteCapture("old.example", "olduser", "oldpw", Nothing))
        f.Show()
        Assert.True(f.rbRemoteCaptureAuthPassword.Checked)
        f.txtRemoteCaptureServername.Text = "capture.local"
        f.btnApply.PerformClick()
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal("capture.local", f.remoteCapture.RemoteCaptureServername)
        Assert.Equal("olduser", f.remoteCapture.RemoteCaptureUsername)
        Assert.Equal("oldpw", f.remoteCapture.RemoteCaptureAuthPassword)
    End Sub

End Class
