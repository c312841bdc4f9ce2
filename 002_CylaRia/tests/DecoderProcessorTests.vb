Imports Xunit
Imports CylaRia

''' <summary>
''' Each decoder through the packet processor, on a pcap file: the calls that its messages make,
''' change and end.
''' </summary>
Public Class DecoderProcessorTests

    Shared Sub New()
        If Main.hLog Is Nothing Then Main.hLog = New ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
        Main.gApplicationPath = IO.Path.Combine(IO.Path.GetTempPath(), "CylaRiaDecoderTests") & IO.Path.DirectorySeparatorChar
    End Sub

    <Fact>
    Public Sub MiNET_CallInfoStartsCallTXStreamGivesAudioAddressIdleEndsIt()
        Dim oProcessor = Replay(
            TcpFrame("10.1.1.1", 3999, "10.1.1.2", 1000, DecoderTests.MiNETHeader(&H8169)),
            TcpFrame("10.1.1.1", 3999, "10.1.1.2", 1000, DecoderTests.MiNETCallInfo("2001", 2, "Pat", "5550100")),
            TcpFrame("10.1.1.9", 6800, "10.1.1.2", 1000, DecoderTests.MiNETOpenTXStream(40000)),
            TcpFrame("10.1.1.9", 6800, "10.1.1.2", 1000, DecoderTests.MiNETDisplayUpdate(3, 1, "Pat")))
        Dim oCall As CallClass = oProcessor.oCalls.GetCallByID("MiNET:2001")
        Assert.Equal({"5550100", "Pat", "2001"}, {oCall.Caller.Phonenumber, oCall.Caller.Name, oCall.Destination.Phonenumber})
        Assert.True(oCall.Destination.RXAudioAddressContains("127[#59]0[#59]0[#59]1", 40000))
        Assert.Equal("   Pat ", oProcessor.Displays("10.1.1.2").ReadLine(1).Substring(0, 7))

        oProcessor = Replay(
            TcpFrame("10.1.1.1", 3999, "10.1.1.3", 1000, DecoderTests.MiNETHeader(&H8169)),
            TcpFrame("10.1.1.1", 3999, "10.1.1.3", 1000, DecoderTests.MiNETCallInfo("2002", 8, "", "3003")),
            TcpFrame("10.1.1.1", 3999, "10.1.1.3", 1000, DecoderTests.MiNETHeader(&H8168)),
            TcpFrame("10.1.1.1", 3999, "10.1.1.3", 1000, DecoderTests.MiNETCallInfo("2002", 7, "", "").Take(12).ToArray))
        Assert.Null(oProcessor.oCalls.GetCallByID("MiNET:2002"))
        Assert.Equal(1, oProcessor.oCalls.TotalToday)
    End Sub

    <Fact>
    Public Sub Shoretel_CallSetupStartsCallAndNameResolutionNamesItsParty()
        Dim oProcessor = Replay(
            UdpFrame("10.2.1.1", 5441, "10.2.1.255", 5441, Fields(1408, 260, "C9", 1275, "4004", 1224, "Lee", 197, "3003")),
            TcpFrame("10.2.1.1", 5447, "10.2.1.2", 3000, Fields(597, 101, "3003", 328, "Kim")))
        Dim oCall As CallClass = oProcessor.oCalls.GetCallByID("C9")
        Assert.Equal({"4004", "Lee", "3003", "Kim"}, {oCall.Caller.Phonenumber, oCall.Caller.Name, oCall.Destination.Phonenumber, oCall.Destination.Name})
    End Sub

    <Fact>
    Public Sub MGCP_CreateConnectionStartsCallOnTheEndpointDeleteEndsIt()
        Dim oProcessor = Replay(UdpFrame("10.3.1.1", 2727, "10.3.1.2", 2427, Ascii("CRCX 1 aaln/1@gw MGCP 1.0" & vbCrLf & "C: B2" & vbCrLf)))
        Assert.Equal("10.3.1.2", oProcessor.oCalls.GetCallByID("MGCP:B2").Caller.IPAddress)
        oProcessor = Replay(UdpFrame("10.3.1.1", 2727, "10.3.1.2", 2427, Ascii("CRCX 1 aaln/1@gw MGCP 1.0" & vbCrLf & "C: B3" & vbCrLf)),
                            UdpFrame("10.3.1.1", 2727, "10.3.1.2", 2427, Ascii("DLCX 2 aaln/1@gw MGCP 1.0" & vbCrLf & "C: B3" & vbCrLf)))
        Assert.Null(oProcessor.oCalls.GetCallByID("MGCP:B3"))
    End Sub

End Class
