Imports MitelOIG
Imports MitelSRC
Imports Xunit

Public Class MiSRCWorkerTests
    Private Shared Function NewAdapter(Optional sDevice As String = Nothing) As EthernetMonitorAdapter
        TestSupport.OpenLog()
        gApplicationPath = IO.Path.Combine(IO.Path.GetTempPath(), "cylaria-misrc-" & System.Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
        oMachineMonitor = New MachineMonitorClass With {.LocalMachineIPAddress = "127.0.0.1"}
        oEthernetMonitor = New EthernetMonitor
        Dim oAdapter As New EthernetMonitorAdapter(If(sDevice Is Nothing, Nothing, SharpPcap.LibPcap.LibPcapLiveDeviceList.Instance.First(Function(d) d.Name = sDevice)))
        oEthernetMonitor.Adapters.Add(oAdapter)
        oAdapter.Start()
        Return oAdapter
    End Function

    Private Shared Sub UseOig(oOig As OigServer)
        With CylaRia.My.MySettings.Default
            .ICPAddress = "127.0.0.1" : .OIGAddress = "127.0.0.1:" & oOig.Port : .EventHandlerUrl = ""
            .ApplicationName = "app" : .ApplicationPassword = "pw" : .CompanyName = "co" : .LocalPassword = "pw" : .Version = "1"
            .OldMitelSessionId = "" : .IsAdvancedHandler = False
        End With
    End Sub

    ''' <summary>
    ''' Starts an SRC peer on 6810 (device 2001, the script's calls) and the worker, waits for its OIG
    ''' controller, runs the check, and stops both.
    ''' </summary>
    Private Shared Sub RunWorker(lScript As String(), oCheck As Action(Of MiSRCWorkerClass, SrcPeer))
        Dim oPeer As New SrcPeer(6810, {"2001"}, lScript) With {.MessageMark = App.Text.StringTable.CachedString589}
        oPeer.Start()
        Dim oWorker As New MiSRCWorkerClass
        Try
            oWorker.Start()
            Assert.True(TestSupport.WaitFor(Function() oWorker.oigController IsNot Nothing, 20))
            oCheck(oWorker, oPeer)
        Finally
            oWorker.Stop()
            oPeer.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' With the SRC peer on 127.0.0.1:6810 and the OIG stand-in, the worker opens the SRC session and
    ''' the OIG controller (polling) for the peer's devices. An OIG call event of the entitled handset
    ''' makes the call "OIG:2001"; its unsolicited status asks for its audio, and the peer's RTP is
    ''' captured on the loopback card into the call's record. When the peer drops the link the worker
    ''' reconnects with a new session.
    ''' </summary>
    <Fact>
    Public Sub OigEventAndStatusOfAnEntitledHandsetBecomeARecordedCall()
        Dim oAdapter = NewAdapter("lo")
        Dim oCalls = oAdapter.oPacketProcessor.oCalls
        gEnabledHandset = New Concurrent.ConcurrentBag(Of String)({"2001"})
        Using oOig As New OigServer()
            UseOig(oOig)
            RunWorker({"wait 8000", "pointer 2001 Success", "status 2001 connected", "wait 2500", "drop"},
                      Sub(oWorker, oPeer)
                          oOig.Call("2001", "2002")
                          Assert.True(TestSupport.WaitFor(Function() oCalls.GetCallByID("OIG:2001") IsNot Nothing, 8))
                          Assert.Equal("2002", oCalls.GetCallByID("OIG:2001").Destination.Phonenumber)
                          Assert.True(TestSupport.WaitFor(Function() oPeer.Received.Contains("start_handset_audio_req"), 10))
                          Assert.True(TestSupport.WaitFor(Function() oPeer.SessionCount >= 2, 20))
                          Assert.NotEqual("", CylaRia.My.MySettings.Default.OldMitelSessionId)
                      End Sub)
        End Using
        oAdapter.StopBegin()
        oAdapter.Stop()
        Dim sRecord As String = Assert.Single(IO.Directory.GetFiles(CaptureTests.QueueFolder, "*.xml"))
        Dim oRecord As New Xml.XmlDocument
        oRecord.Load(sRecord)
        Assert.Equal("OIG:2001", oRecord.DocumentElement.GetAttribute("voipcallid"))
        Assert.Equal("2001", oRecord.SelectSingleNode("/call/caller/@phonenumber").Value)
        Assert.NotNull(oRecord.SelectSingleNode("/call/destination/audio"))
    End Sub

    ''' <summary>
    ''' A request of the service (SendHttpWebRequest) sets the process's certificate check again; the
    ''' OIG's untrusted certificate must still pass it, so a later OIG call event still reaches the worker,
    ''' while another server's untrusted certificate is refused.
    ''' </summary>
    <Fact>
    Public Sub OigEventsStillArriveAfterARequestOfTheService()
        Dim oCalls = NewAdapter().oPacketProcessor.oCalls
        gEnabledHandset = New Concurrent.ConcurrentBag(Of String)({"2001"})
        Using oOig As New OigServer()
            UseOig(oOig)
            RunWorker({}, Sub(oWorker, oPeer)
                              Using oOther As New OigServer()
                                  Dim oRefused = Assert.Throws(Of Net.WebException)(Function() SendHttpWebRequestText("GET", "https://127.0.0.1:" & oOther.Port & "/"))
                                  Assert.Equal(Net.WebExceptionStatus.TrustFailure, oRefused.Status)
                              End Using
                              oOig.Call("2001", "2002")
                              Assert.True(TestSupport.WaitFor(Function() oCalls.GetCallByID("OIG:2001") IsNot Nothing, 8))
                          End Sub)
        End Using
    End Sub

    ''' <summary>An OIG call event that names only the handset's own device still makes its call.</summary>
    <Fact>
    Public Sub OigEventNamingOneDeviceStillMakesTheCall()
        Dim oCalls = NewAdapter().oPacketProcessor.oCalls
        MiSRCWorkerClass.MitelDelegateMethod(New MitelOIGEngine.CallEvent With {.CallState = "IDLE", .ActionFromNumber = "2001", .ThisDevice = New MitelOIGEngine.DeviceDetail With {.Number = "2001"}})
        Assert.Equal("2001", oCalls.GetCallByID("OIG:2001").Caller.Phonenumber)
    End Sub

    ''' <summary>The worker waits for an entitled handset after the SRC session; Stop still returns.</summary>
    <Fact>
    Public Sub StopReturnsWhileNoHandsetIsEntitled()
        NewAdapter()
        gEnabledHandset = New Concurrent.ConcurrentBag(Of String)
        Dim oPeer As New SrcPeer(6810, {"2001"}, {}) With {.MessageMark = App.Text.StringTable.CachedString589}
        oPeer.Start()
        Dim oWorker As New MiSRCWorkerClass
        Try
            oWorker.Start()
            Assert.True(TestSupport.WaitFor(Function() oPeer.SessionCount = 1, 10))
            Dim oStop As Task = Task.Run(Sub() oWorker.Stop())
            Assert.True(oStop.Wait(TimeSpan.FromSeconds(10)))
            Assert.Null(oWorker.oigController)
        Finally
            oPeer.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Push mode: when the OIG lets the session expire, the controller's refused keep-alive (every
    ''' 30 s) shuts it down; the worker then closes the SRC link and registers again with a new SRC
    ''' session and a new OIG session.
    ''' </summary>
    <Fact>
    Public Sub ExpiredOigSessionStartsANewRegistration()
        NewAdapter()
        gEnabledHandset = New Concurrent.ConcurrentBag(Of String)({"2001"})
        Using oOig As New OigServer(0, 10)
            UseOig(oOig)
            CylaRia.My.MySettings.Default.EventHandlerUrl = "http://127.0.0.1:" & TestSupport.FreePort() & "/oig/events"
            RunWorker({}, Sub(oWorker, oPeer)
                              Dim oFirst As MitelOIGEngine.OIGController = oWorker.oigController
                              Assert.True(TestSupport.WaitFor(Function() oFirst.Shutdown, 45))
                              Assert.True(TestSupport.WaitFor(Function() oPeer.SessionCount >= 2 AndAlso oWorker.oigController IsNot oFirst AndAlso oWorker.oigController IsNot Nothing, 30))
                              Assert.NotEqual(oFirst.sessionIdent, oWorker.oigController.sessionIdent)
                          End Sub)
        End Using
    End Sub
End Class
