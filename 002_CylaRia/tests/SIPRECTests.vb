Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml
Imports App.Text
Imports Xunit

''' <summary>
''' The SIPREC recorder endpoint on loopback, started by the service from its port settings, driven
''' by the test's own SIP client. SDP lines that the code finds by a hidden marker are written with
''' the stand-in's tokens (README).
''' </summary>
Public Class SIPRECTests
    Inherits ServiceTestBase

    Private ReadOnly iPort As Integer = FreePort()

    Public Sub New()
        Settings.AdaptersSelected = New ArrayList From {"no-such-card"}
    End Sub

    ''' <summary>The service's stop ends the calls still open; their records go with the queue folder.</summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ClearQueue()
    End Sub

    Friend Shared Sub ClearQueue()
        If gApplicationPath.Length > 0 AndAlso IO.Directory.Exists(CaptureTests.QueueFolder) Then IO.Directory.Delete(CaptureTests.QueueFolder, True)
    End Sub

    Private Shared ReadOnly Property Calls As CallsClass
        Get
            Return oEthernetMonitor.Adapters(0).oPacketProcessor.oCalls
        End Get
    End Property

    Friend Shared Function Request(sMethod As String, sCallID As String, iCSeq As Integer, sContentType As String, sBody As String) As String
        Return sMethod & " sip:recorder@127.0.0.1 SIP/2.0" & vbCrLf &
               "Via: SIP/2.0/TCP 127.0.0.1:5099;branch=z9hG4bK" & iCSeq.ToString & vbCrLf &
               "From: ""Alice"" <sip:1001@127.0.0.1>;tag=src1" & vbCrLf &
               "To: <sip:2002@127.0.0.1>" & vbCrLf &
               "Call-ID: " & sCallID & vbCrLf &
               "CSeq: " & iCSeq.ToString & " " & sMethod & vbCrLf &
               If(sContentType.Length > 0, "Content-Type: " & sContentType & vbCrLf, "") &
               "Content-Length: " & Encoding.UTF8.GetByteCount(sBody).ToString & vbCrLf & vbCrLf & sBody
    End Function

    ''' <summary>SDP whose media and attribute lines carry the stand-in's marker tokens.</summary>
    Friend Shared Function SDP(iMediaPort As Integer, ParamArray sAttributes() As String) As String
        Dim sSDP As String = "v=0" & vbCrLf & StringTable.CachedString197() & iMediaPort.ToString & " RTP/AVP 8 101" & vbCrLf
        For Each sAttribute As String In sAttributes
            sSDP &= StringTable.CachedString289() & sAttribute & vbCrLf
        Next
        Return sSDP
    End Function

    Private Shared Function Multipart(sSDP As String, sXML As String) As String
        Return "--b1" & vbCrLf & "Content-Type: application/sdp" & vbCrLf & vbCrLf & sSDP & vbCrLf &
               "--b1" & vbCrLf & "Content-Type: application/xml" & vbCrLf & "Content-Disposition: recording-session" & vbCrLf & vbCrLf & sXML & vbCrLf &
               "--b1--" & vbCrLf
    End Function

    ''' <summary>One answer: the listener writes each in one piece.</summary>
    Private Shared Function Exchange(oStream As IO.Stream, sMessage As String) As String
        Dim oBytes As Byte() = Encoding.UTF8.GetBytes(sMessage)
        oStream.Write(oBytes, 0, oBytes.Length)
        Dim oBuffer(65535) As Byte
        Return Encoding.UTF8.GetString(oBuffer, 0, oStream.Read(oBuffer, 0, oBuffer.Length))
    End Function

    Private Shared Function Exchange(oClient As UdpClient, sMessage As String) As String
        Dim oBytes As Byte() = Encoding.UTF8.GetBytes(sMessage)
        oClient.Send(oBytes, oBytes.Length)
        Dim oFrom As IPEndPoint = Nothing
        Return Encoding.UTF8.GetString(oClient.Receive(oFrom))
    End Function

    ''' <summary>Some paths answer before they add or end the call.</summary>
    Private Shared Function CallAfterAnswer(sCallID As String, bExpected As Boolean) As CallClass
        Dim oCall As CallClass = Nothing
        WaitFor(Function()
                    oCall = Calls.GetCallByID(sCallID)
                    Return (oCall IsNot Nothing) = bExpected
                End Function)
        Return oCall
    End Function

    Private Shared Function Record(oCall As CallClass) As XmlDocument
        Dim sFile As String = IO.Path.Combine(CaptureTests.QueueFolder, "CallRecord" & oCall.UniqueID & ".xml")
        Assert.True(WaitFor(Function() IO.File.Exists(sFile)))
        Dim oRecord As New XmlDocument
        oRecord.LoadXml(IO.File.ReadAllText(sFile))
        Return oRecord
    End Function

    <Fact>
    Public Sub UdpOptionsAnsweredAndMalformedDropped()
        ' A port out of range is skipped, and the ports after it are still opened.
        Settings.SIPRECUDPPort = "70000," & iPort.ToString
        Service.StartService()
        Using oClient As New UdpClient("127.0.0.1", iPort)
            oClient.Client.ReceiveTimeout = 5000
            Dim oGarbage As Byte() = Encoding.ASCII.GetBytes("HELLO there" & vbCrLf & vbCrLf)
            oClient.Send(oGarbage, oGarbage.Length)
            Dim sAnswer As String = Exchange(oClient, Request("OPTIONS", "opt-1", 1, "", ""))
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, sAnswer)
            Assert.Contains("opt-1", sAnswer)
            Assert.Contains("Contact: <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & iPort.ToString & ">", sAnswer)
            ' The garbage got no answer of its own: nothing else is waiting.
            oClient.Client.ReceiveTimeout = 500
            Dim oFrom As IPEndPoint = Nothing
            Assert.Throws(Of SocketException)(Function() oClient.Receive(oFrom))
        End Using
        Service.StopService()
        Using oClient As New UdpClient(New IPEndPoint(IPAddress.Loopback, iPort))
        End Using
    End Sub

    <Fact>
    Public Sub TcpSonusCallWithMetadataInfoUpdateAndBye()
        Settings.SIPRECTCPPort = iPort.ToString
        Service.StartService()
        Using oClient As New TcpClient("127.0.0.1", iPort) With {.ReceiveTimeout = 5000}
            Dim oStream As IO.Stream = oClient.GetStream
            Dim sInfo As String = Request("INFO", "sonus-1", 2, "application/media_control+xml", "<media_control/>")
            Assert.StartsWith(StringTable.CachedString326(), Exchange(oStream, sInfo))

            Dim sMetadata As String = "<recording xmlns='urn:ietf:params:xml:ns:recording:1'><broadworksRecording/>" &
                "<participant participant_id='p1'><nameID aor='sip:1001@pbx'><name>Alice</name></nameID></participant>" &
                "<participant participant_id='p2'><nameID aor='sip:+442071234567@trunk'><name>Bob</name></nameID></participant></recording>"
            Dim sSDP As String = SDP(49170) & "a=label:1" & vbCrLf & StringTable.CachedString197() & "49172 RTP/AVP 8" & vbCrLf & "a=label:2" & vbCrLf
            Dim sAnswer As String = Exchange(oStream, Request("INVITE", "sonus-1", 1, "multipart/mixed;boundary=b1", Multipart(sSDP, sMetadata)))
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, sAnswer)
            Assert.Contains("Call-ID: sonus-1", sAnswer)

            Dim oCall As CallClass = Calls.GetCallByID("sonus-1")
            Assert.Equal("1001", oCall.Caller.Phonenumber)
            Assert.Equal("Alice", oCall.Caller.Name)
            Assert.Equal("+442071234567", oCall.Destination.Phonenumber)
            Assert.Equal("Bob", oCall.Destination.Name)
            Dim iCallerPort As Integer = oCall.Caller.RXAudioAddressFirstEntryPort
            Dim iDestinationPort As Integer = oCall.Destination.RXAudioAddressFirstEntryPort
            Assert.True(oCall.Caller.RXAudioAddressContains("127.0.0.1", iCallerPort))
            Assert.True(oCall.Destination.RXAudioAddressContains("127.0.0.1", iDestinationPort))
            Assert.NotEqual(iCallerPort, iDestinationPort)
            Assert.Contains("m=audio " & iCallerPort.ToString, sAnswer)
            Assert.Contains("m=audio " & iDestinationPort.ToString, sAnswer)

            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oStream, sInfo))
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oStream, Request("UPDATE", "sonus-1", 3, "", "")))
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oStream, Request("BYE", "sonus-1", 4, "", "")))
            Assert.Null(CallAfterAnswer("sonus-1", False))
            Dim oRecord As XmlDocument = Record(oCall)
            Assert.Equal("sonus-1", oRecord.SelectSingleNode("/call/@voipcallid").Value)
            Assert.Equal("Alice", oRecord.SelectSingleNode("/call/caller/@name").Value)
            Assert.Equal("+442071234567", oRecord.SelectSingleNode("/call/destination/@phonenumber").Value)
            Assert.StartsWith(StringTable.CachedString326(), Exchange(oStream, Request("BYE", "sonus-1", 5, "", "")))
        End Using
    End Sub

    <Fact>
    Public Sub TcpMessagesSplitJoinedCompactOrMalformed()
        Settings.SIPRECTCPPort = iPort.ToString
        Service.StartService()
        Using oClient As New TcpClient("127.0.0.1", iPort) With {.ReceiveTimeout = 5000}
            Dim oStream As IO.Stream = oClient.GetStream
            ' Compact header names, a folded header, and no Call-ID (dropped) before a complete one.
            Dim sCompact As String = "OPTIONS sip:recorder@127.0.0.1 SIP/2.0" & vbCrLf & "v: SIP/2.0/TCP 127.0.0.1:5099" & vbCrLf &
                                     "f: <sip:1001@127.0.0.1>" & vbCrLf & vbTab & ";tag=folded" & vbCrLf & "t: <sip:2002@127.0.0.1>" & vbCrLf &
                                     "i: compact-1" & vbCrLf & "CSeq: 1 OPTIONS" & vbCrLf & "l: 0" & vbCrLf & vbCrLf
            Dim sNoCallID As String = Request("OPTIONS", "x", 1, "", "").Replace("Call-ID: x" & vbCrLf, "")
            Dim oBytes As Byte() = Encoding.UTF8.GetBytes(vbCrLf & sNoCallID & sCompact)
            oStream.Write(oBytes, 0, oBytes.Length)
            Dim oBuffer(65535) As Byte
            Dim sAnswer As String = Encoding.UTF8.GetString(oBuffer, 0, oStream.Read(oBuffer, 0, oBuffer.Length))
            Assert.Contains(StringTable.CachedString351() & "compact-1", sAnswer)
            Assert.Single(sAnswer.Split({"SIP/2.0 200 OK"}, StringSplitOptions.RemoveEmptyEntries))
            Assert.Contains(StringTable.CachedString349() & "<sip:1001@127.0.0.1> ;tag=folded", sAnswer)
            ' One INVITE written in two pieces, the cut inside its body.
            Dim oInvite As Byte() = Encoding.UTF8.GetBytes(Request("INVITE", "split-1", 1, "application/sdp", SDP(49170)))
            oStream.Write(oInvite, 0, oInvite.Length - 10)
            Threading.Thread.Sleep(200)
            Assert.Null(Calls.GetCallByID("split-1"))
            oStream.Write(oInvite, oInvite.Length - 10, 10)
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Encoding.UTF8.GetString(oBuffer, 0, oStream.Read(oBuffer, 0, oBuffer.Length)))
            Assert.NotNull(CallAfterAnswer("split-1", True))
        End Using
    End Sub

    <Fact>
    Public Sub BroadsoftReInvitePausesAndResumesRecording()
        Settings.SIPRECUDPPort = iPort.ToString
        Service.StartService()
        Using oClient As New UdpClient("127.0.0.1", iPort)
            oClient.Client.ReceiveTimeout = 5000
            Dim sXML As String = "<broadsoftMsgContent xmlns=""http://schema.broadsoft.com/recording""/>"
            Dim oCall As CallClass = Nothing
            Dim iSequence As Integer = 0
            For Each sAttribute As String In {"sendrecv", "inactive", "sendonly"}
                Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, Request("INVITE", "bs-1", 1, "multipart/mixed;boundary=b1", Multipart(SDP(49170, sAttribute), sXML))))
                oCall = CallAfterAnswer("bs-1", True)
                ' One second of the caller's audio after each (re-)INVITE; the paused one is left out.
                For i = 1 To 50
                    iSequence += 1
                    oCall.Caller.mRTPStreamClass.AddPacket(New RTPAudioMessageClass With {.SequenceNumber = iSequence, .SynchronizationSourceIdentifier = 1, .PayloadType = 8, .ArrivalTimeUTC = Date.UtcNow.AddMilliseconds(iSequence * 20), .Bytes = New Byte(159) {}})
                Next
            Next
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, Request("BYE", "bs-1", 2, "", "")))
            CallAfterAnswer("bs-1", False)
            Dim oRecord As XmlDocument = Record(oCall)
            Assert.Equal(100 * 160, CaptureTests.Audio(oRecord, "caller").Length)
        End Using
    End Sub

    ''' <summary>
    ''' The destination's RTP, captured on the loopback card, is all in the record when the BYE comes
    ''' 0.2 s after the last packet (the capture's read timeout is a second).
    ''' </summary>
    <Fact>
    Public Sub UdpCallWithAPromptByeKeepsAllItsCapturedAudio()
        Settings.AdaptersSelected = New ArrayList From {"lo"}
        Settings.SIPRECUDPPort = iPort.ToString
        Service.StartService()
        Using oClient As New UdpClient("127.0.0.1", iPort), oRtp As New UdpClient
            oClient.Client.ReceiveTimeout = 5000
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, Request("INVITE", "udp-1", 1, "application/sdp", SDP(49170))))
            Dim oCall As CallClass = CallAfterAnswer("udp-1", True)
            Dim oTo As New IPEndPoint(IPAddress.Parse(oMachineMonitor.LocalMachineIPAddress), oCall.Destination.RXAudioAddressFirstEntryPort)
            For i = 1 To 25
                Dim oPacket(171) As Byte
                oPacket(0) = &H80 : oPacket(1) = 8 : oPacket(3) = CByte(i) : oPacket(6) = CByte(i) : oPacket(11) = 7
                oRtp.Send(oPacket, oPacket.Length, oTo)
                Threading.Thread.Sleep(20)
            Next
            Threading.Thread.Sleep(200)
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, Request("BYE", "udp-1", 2, "", "")))
            Dim oRecord As XmlDocument = Record(oCall)
            Assert.Equal(25 * 160, CaptureTests.Audio(oRecord, "destination").Length)
            ' An INVITE and a re-INVITE without a session description are answered as well.
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, Request("INVITE", "udp-2", 1, "", "")))
            Assert.NotNull(CallAfterAnswer("udp-2", True))
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, Request("INVITE", "udp-2", 2, "", "")))
        End Using
    End Sub

    <Fact>
    Public Sub CiscoInviteTakesTheCallerAndDropsTheTransferredLeg()
        Settings.SIPRECUDPPort = iPort.ToString
        Service.StartService()
        Using oClient As New UdpClient("127.0.0.1", iPort)
            oClient.Client.ReceiveTimeout = 5000
            Dim sFrom As String = "From: ""Alice"" <sip:1001@127.0.0.1>;tag=src1"
            Dim sBLeg As String = Request("INVITE", "cisco-b", 1, "application/sdp", SDP(49170)).Replace(sFrom, sFrom & ";X-Cisco_Alt;CiscoRemoteRef_ci=42").Replace("CSeq: 1 INVITE" & vbCrLf, "CSeq: 1 INVITE" & vbCrLf & "Supported: timer, siprec" & vbCrLf)
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, sBLeg))
            Dim oBLeg As CallClass = CallAfterAnswer("cisco-b", True)
            Assert.Equal("42", oBLeg.CiscoRefCi)
            Assert.Equal("1001", oBLeg.Caller.Phonenumber)
            Assert.Equal("Alice", oBLeg.Caller.Name)
            Assert.True(oBLeg.KeepRecording)
            ' The A leg of a transfer names the B leg's reference as its cili: a duplicate, not kept.
            Dim sALeg As String = sBLeg.Replace("cisco-b", "cisco-a").Replace("CiscoRemoteRef_ci=42", "CiscoRemoteRef_ci=43;CiscoRemoteRef_cili=42")
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oClient, sALeg))
            Assert.False(CallAfterAnswer("cisco-a", True).KeepRecording)
        End Using
    End Sub

    <Fact>
    Public Sub TlsGenericInviteWithTheConfiguredCertificate()
        Dim sFolder As String = IO.Path.Combine(LogFolder, "tls")
        IO.Directory.CreateDirectory(sFolder)
        Openssl("req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=localhost -keyout key.pem -out cert.pem", sFolder)
        Openssl("pkcs12 -export -in cert.pem -inkey key.pem -out srs.pfx -passout pass:secret -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1", sFolder)
        Settings.SIPRECTLSCertificatePfxFilename = IO.Path.Combine(sFolder, "srs.pfx")
        Settings.SIPRECTLSCertificatePfxPassword = "secret"
        Settings.SIPRECTLSPort = iPort.ToString
        ' Mono 6.8 can deadlock when its certificate and TLS providers are first set up on two threads at
        ' once (the listener loading its certificate, this client making its SslStream): set up here first.
        Dim oSetUp As New System.Security.Cryptography.X509Certificates.X509Certificate2(Settings.SIPRECTLSCertificatePfxFilename, "secret")
        Service.StartService()
        Using oClient As New TcpClient("127.0.0.1", iPort) With {.ReceiveTimeout = 5000}, oTls As New SslStream(oClient.GetStream, False, Function(o1, o2, o3, o4) True)
            oTls.AuthenticateAsClient("localhost", Nothing, System.Security.Authentication.SslProtocols.Tls12, False)
            ' A plain INVITE takes the generic path: parties from From and To.
            Dim sAnswer As String = Exchange(oTls, Request("INVITE", "tls-1", 1, "application/sdp", SDP(49170)))
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, sAnswer)
            Assert.Contains(";transport=tcp>", sAnswer)
            Dim oCall As CallClass = CallAfterAnswer("tls-1", True)
            Assert.Equal("1001", oCall.Caller.Phonenumber)
            Assert.Equal("2002", oCall.Destination.Phonenumber)
            Assert.Contains("m=audio " & oCall.Destination.RXAudioAddressFirstEntryPort.ToString, sAnswer)
            Assert.StartsWith("SIP/2.0 200 OK" & vbCrLf, Exchange(oTls, Request("BYE", "tls-1", 2, "", "")))
            Assert.Null(CallAfterAnswer("tls-1", False))
        End Using
    End Sub

    Private Shared Sub Openssl(sArguments As String, sFolder As String)
        Dim oStart As New ProcessStartInfo("openssl", sArguments) With {.WorkingDirectory = sFolder, .UseShellExecute = False, .RedirectStandardError = True}
        Using oProcess As Process = Process.Start(oStart)
            oProcess.StandardError.ReadToEnd()
            oProcess.WaitForExit()
            Assert.Equal(0, oProcess.ExitCode)
        End Using
    End Sub

End Class

''' <summary>
''' SIP seen on the wire, read from a pcap file by an adapter as EthernetMonitor makes it.
''' </summary>
Public Class PassiveSIPTests
    Inherits ServiceTestBase

    Private Shared ReadOnly T0 As New Date(2026, 1, 2, 3, 4, 5, DateTimeKind.Utc)

    Public Sub New()
        Settings.AdaptersSelected = New ArrayList From {"no-such-card"}
        Service.StartService()
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        SIPRECTests.ClearQueue()
    End Sub

    Private Shared Function SipFrame(dtArrival As Date, sSourceMAC As String, sSource As String, sDestination As String, sText As String) As KeyValuePair(Of Date, Byte())
        Dim oUdp As New PacketDotNet.UdpPacket(5060, 5060) With {.PayloadData = Encoding.UTF8.GetBytes(sText)}
        Dim oIPv4 As New PacketDotNet.IPv4Packet(IPAddress.Parse(sSource), IPAddress.Parse(sDestination)) With {.PayloadPacket = oUdp}
        Dim oEthernet As New PacketDotNet.EthernetPacket(NetworkInformation.PhysicalAddress.Parse(sSourceMAC), NetworkInformation.PhysicalAddress.Parse("00-00-00-00-00-01"), PacketDotNet.EthernetType.IPv4) With {.PayloadPacket = oIPv4}
        oUdp.UpdateCalculatedValues()
        oIPv4.UpdateCalculatedValues()
        Return New KeyValuePair(Of Date, Byte())(dtArrival, oEthernet.Bytes)
    End Function

    <Fact>
    Public Sub RegisterInviteAnswerRtpAndByeFromThePcap()
        Dim oFrames As New List(Of KeyValuePair(Of Date, Byte()))
        oFrames.Add(SipFrame(T0, "00-11-22-33-44-55", "10.0.0.5", "10.0.0.1",
                             "REGISTER sip:pbx SIP/2.0" & vbCrLf & "From: ""Desk 1001"" <sip:1001@pbx>;tag=r1" & vbCrLf & "To: <sip:1001@pbx>" & vbCrLf &
                             "Call-ID: reg-1" & vbCrLf & "CSeq: 1 REGISTER" & vbCrLf & "User-Agent: Phone 1.0" & vbCrLf & "Expires: 600" & vbCrLf & vbCrLf))
        oFrames.Add(SipFrame(T0.AddMilliseconds(10), "00-11-22-33-44-55", "10.0.0.5", "10.0.0.1",
                             SIPRECTests.Request("INVITE", "wire-1", 1, "application/sdp", SIPRECTests.SDP(40000))))
        Dim sOK As String = SIPRECTests.Request("INVITE", "wire-1", 1, "application/sdp", SIPRECTests.SDP(41000)).Replace("INVITE sip:recorder@127.0.0.1 SIP/2.0", "SIP/2.0 200 OK")
        oFrames.Add(SipFrame(T0.AddMilliseconds(50), "00-66-77-88-99-AA", "10.0.0.1", "10.0.0.5", sOK))
        For iSequence = 1 To 50
            oFrames.Add(CapturePackets.Rtp(T0.AddMilliseconds(100 + iSequence * 20), "10.0.0.5", 40000, 8, iSequence, &H5555, 9, 160))
            If iSequence <= 25 Then oFrames.Add(CapturePackets.Rtp(T0.AddMilliseconds(100 + iSequence * 20), "10.0.0.1", 41000, 0, iSequence, &H6666, 9, 160))
        Next
        oFrames.Add(SipFrame(T0.AddSeconds(2), "00-11-22-33-44-55", "10.0.0.5", "10.0.0.1", SIPRECTests.Request("BYE", "wire-1", 2, "", "")))

        Dim oDevice As New SharpPcap.LibPcap.CaptureFileReaderDevice(CapturePackets.WritePcap(oFrames))
        Dim oAdapter As New EthernetMonitorAdapter(oDevice)
        Dim bEnded As Boolean = False
        AddHandler oDevice.OnCaptureStopped, Sub(oSender, eStatus) bEnded = True
        oAdapter.Start()
        Assert.True(WaitFor(Function() bEnded))
        oAdapter.StopBegin()
        oAdapter.Stop()

        Dim oRegistration As RegistrationsClass.RegistrationClass = oRegistrations.LookupViaPhoneNumber("1001")
        Assert.Equal("10.0.0.5", oRegistration.IPAddress)
        Assert.Equal("001122334455", oRegistration.MACAddress)
        Assert.Equal("Desk 1001", oRegistration.DisplayName)
        Assert.True(oRegistration.ExpiresDateTimeUTC > Date.UtcNow.AddSeconds(500))

        Dim oRecord As New XmlDocument
        Dim sFile As String = IO.Directory.GetFiles(CaptureTests.QueueFolder, "CallRecord*.xml").Single(Function(f) IO.File.ReadAllText(f).Contains("wire-1"))
        oRecord.LoadXml(IO.File.ReadAllText(sFile))
        Assert.Equal("1001", oRecord.SelectSingleNode("/call/caller/@phonenumber").Value)
        Assert.Equal("2002", oRecord.SelectSingleNode("/call/destination/@phonenumber").Value)
        Assert.Equal("10.0.0.5:40000", oRecord.SelectSingleNode("/call/caller/@mediaendpoint").Value)
        Assert.Equal(50 * 160, CaptureTests.Audio(oRecord, "caller").Length)
        Assert.Equal("10.0.0.1:41000", oRecord.SelectSingleNode("/call/destination/@mediaendpoint").Value)
        Assert.Equal(25 * 160, CaptureTests.Audio(oRecord, "destination").Length)
    End Sub

End Class
