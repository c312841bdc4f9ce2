Imports MitelSRC
Imports Xunit

Public Class MitelTunnelTests
    ''' <summary>
    ''' The tunnel worker writes its ini from the settings, enrols through the native stand-in and
    ''' starts the tunnel from 127.0.0.1:6810 to the SRC settings; the SRC peer answers a session
    ''' request sent through it. Stop closes the tunnel. The reader finds a message's end by hidden
    ''' entry 589, so the peer marks each message with that token.
    ''' </summary>
    <Fact>
    Public Sub TunnelCarriesTheSrcSession()
        TestSupport.OpenLog()
        Dim iPeerPort As Integer = TestSupport.FreePort()
        Dim oPeer As New SrcPeer(iPeerPort, {"2001"}, {}) With {.MessageMark = App.Text.StringTable.CachedString589}
        oPeer.Start()
        CylaRia.My.MySettings.Default.MitelTunnelIPAddress = "127.0.0.1"
        CylaRia.My.MySettings.Default.MitelSRCIPAddress = "127.0.0.1"
        CylaRia.My.MySettings.Default.MitelSRCPort = iPeerPort.ToString
        Dim sCfg As String = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location), "cfg")
        IO.Directory.CreateDirectory(sCfg)
        IO.File.Delete(IO.Path.Combine(sCfg, "misslConfig.ini"))
        Dim oWorker As New MiSslTunnelWorkerClass
        Try
            oWorker.Start()
            Assert.True(TestSupport.WaitFor(Function() oWorker.Status() = MiSslTunnelDllWrapper.MiSslTunnelStatus_t.TUNNELS_RUNNING, 15))
            Using oReader As New XMLSocketReader
                oReader.Connect("127.0.0.1", 6810)
                oReader.Send("<session_req protocol=""2.0"" />")
                Dim oDoc = oReader.ReadNextXML(TimeSpan.FromSeconds(5))
                Assert.Equal("session_resp", oDoc.DocumentElement.Name)
                Assert.Equal("2001", oDoc.GetElementsByTagName("DeviceNumber")(0).InnerText)
            End Using
        Finally
            oWorker.Stop()
            oPeer.Stop()
        End Try
        Assert.ThrowsAny(Of Exception)(Sub() Call New Net.Sockets.TcpClient("127.0.0.1", 6810).Close())
    End Sub
End Class
