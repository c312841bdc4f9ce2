Imports MitelOIG
Imports MitelSRC
Imports Xunit

Public Class MiSRCWorkerTests
    ''' <summary>
    ''' With the SRC peer on 127.0.0.1:6810 and the OIG stand-in, the worker opens the SRC session,
    ''' builds the OIG controller (polling) for the peer's devices, turns an unsolicited status of an
    ''' entitled handset into the call "OIG:2001", asks for its audio, and the peer's RTP is captured
    ''' on the loopback card into the call's record. When the peer drops the link the worker
    ''' reconnects with a new session; Stop returns.
    ''' </summary>
    <Fact>
    Public Sub StatusOfAnEntitledHandsetBecomesARecordedCall()
        TestSupport.OpenLog()
        gApplicationPath = IO.Path.Combine(IO.Path.GetTempPath(), "cylaria-misrc-" & System.Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
        oMachineMonitor = New MachineMonitorClass With {.LocalMachineIPAddress = "127.0.0.1"}
        oEthernetMonitor = New EthernetMonitor
        Dim oAdapter As New EthernetMonitorAdapter(SharpPcap.LibPcap.LibPcapLiveDeviceList.Instance.First(Function(d) d.Name = "lo"))
        oEthernetMonitor.Adapters.Add(oAdapter)
        gEnabledHandset = New Concurrent.ConcurrentBag(Of String)({"2001"})
        Using oOig As New OigServer()
            With CylaRia.My.MySettings.Default
                .ICPAddress = "127.0.0.1" : .OIGAddress = "127.0.0.1:" & oOig.Port : .EventHandlerUrl = ""
                .ApplicationName = "app" : .ApplicationPassword = "pw" : .CompanyName = "co" : .LocalPassword = "pw" : .Version = "1"
                .OldMitelSessionId = "" : .IsAdvancedHandler = False
            End With
            Dim oPeer As New SrcPeer(6810, {"2001"}, {"wait 1500", "pointer 2001 Success", "status 2001 connected", "wait 2500", "drop"}) With {.MessageMark = App.Text.StringTable.CachedString589}
            oPeer.Start()
            Dim oWorker As New MiSRCWorkerClass
            Try
                oWorker.Start()
                Assert.True(TestSupport.WaitFor(Function() oAdapter.oPacketProcessor.oCalls.GetCallByID("OIG:2001") IsNot Nothing, 20))
                Assert.Equal("2001", oAdapter.oPacketProcessor.oCalls.GetCallByID("OIG:2001").Destination.Phonenumber)
                Assert.True(TestSupport.WaitFor(Function() oPeer.Received.Contains("start_handset_audio_req"), 5))
                Assert.True(TestSupport.WaitFor(Function() oPeer.SessionCount >= 2, 20))
                Assert.NotEqual("", CylaRia.My.MySettings.Default.OldMitelSessionId)
            Finally
                oWorker.Stop()
                oPeer.Stop()
            End Try
        End Using
        oAdapter.StopBegin()
        oAdapter.Stop()
        Dim sRecord As String = Assert.Single(IO.Directory.GetFiles(gApplicationPath & App.Text.StringTable.LocalizedString2525(), "*.xml"))
        Dim oRecord As New Xml.XmlDocument
        oRecord.Load(sRecord)
        Assert.Equal("OIG:2001", oRecord.DocumentElement.GetAttribute("voipcallid"))
        Assert.NotNull(oRecord.SelectSingleNode("/call/destination/audio"))
    End Sub
End Class
