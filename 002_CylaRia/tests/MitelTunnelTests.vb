Imports MitelSRC
Imports Xunit

Public Class MitelTunnelTests
    ''' <summary>
    ''' The tunnel enrols through the native stand-in in the order MiSslTunnelWorkerClass drives it
    ''' (whose thread places its ini beside the entry assembly, here the test host's), starts the
    ''' tunnel from 127.0.0.1:6810 to the SRC settings, and the SRC peer answers a session request
    ''' sent through it. The reader finds a message's end by hidden entry 589, so the peer marks each
    ''' message with that token.
    ''' </summary>
    <Fact>
    Public Sub TunnelCarriesTheSrcSession()
        TestSupport.OpenLog()
        Dim oPeer As New SrcPeer(16811, {"2001"}, {}) With {.MessageMark = App.Text.StringTable.CachedString589}
        oPeer.Start()
        CylaRia.My.MySettings.Default.MitelSRCIPAddress = "127.0.0.1"
        CylaRia.My.MySettings.Default.MitelSRCPort = "16811"
        Dim sIni As String = IO.Path.GetTempFileName()
        MiSslTunnelClass.CreateIniFile(sIni, "127.0.0.1", 6810, False)
        Dim oTunnel As New MiSslTunnelClass(sIni, "")
        Try
            Assert.Equal(MiSslTunnelDllWrapper.MiSslTunnelStatus_t.CERT_REQUEST_NOT_CREATED, oTunnel.QueryStatus())
            oTunnel.InstGenerateCertRequest()
            oTunnel.InstSendCertRequest()
            Assert.Equal(MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SUCCESS, oTunnel.InstQueryCertificateStatus())
            oTunnel.InstRetrieveCertificate()
            Assert.Throws(Of Exception)(Sub() oTunnel.InstSendCertRequest())
            oTunnel.InstStartTunnels()
            Assert.Equal(MiSslTunnelDllWrapper.MiSslTunnelStatus_t.TUNNELS_RUNNING, oTunnel.QueryStatus())
            Using oReader As New XMLSocketReader
                oReader.Connect("127.0.0.1", 6810)
                oReader.Send("<session_req protocol=""2.0"" />")
                Dim oDoc = oReader.ReadNextXML(TimeSpan.FromSeconds(5))
                Assert.Equal("session_resp", oDoc.DocumentElement.Name)
                Assert.Equal("2001", oDoc.GetElementsByTagName("DeviceNumber")(0).InnerText)
            End Using
        Finally
            oTunnel.Close()
            oPeer.Stop()
        End Try
        Assert.ThrowsAny(Of Exception)(Sub() Call New Net.Sockets.TcpClient("127.0.0.1", 6810).Close())
    End Sub
End Class
