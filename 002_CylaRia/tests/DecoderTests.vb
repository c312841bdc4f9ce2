Imports Xunit
Imports CylaRia

''' <summary>
''' The signalling decoders' own rules, branches and error paths, one group per decoder. Matches
''' on hidden strings use the stand-in's tokens ("[#n]").
''' </summary>
Partial Public Class DecoderTests

    Shared Sub New()
        If Main.hLog Is Nothing Then Main.hLog = New ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
    End Sub

    Private Shared Function Bytes(ParamArray b() As Integer) As Byte()
        Return b.Select(Function(i) CByte(i)).ToArray
    End Function

    <Fact>
    Public Sub Avaya_DecodesRecordsAndRejectsMalformedPayloads()
        Dim oMessage = AvayaModule.Decode(Bytes(11, 1, 0, &H80, 2, &HA3, &HE3, 72, 73, &H7F, &H8B))
        Assert.Equal(AvayaModule.AvayaMessageHookStateClass.eState.Off, CType(oMessage.Messages(0), AvayaModule.AvayaMessageHookStateClass).State)
        Assert.Equal(Bytes(72, 73), CType(oMessage.Messages(1), AvayaModule.AvayaMessageScreenUpdateClass).Body)
        Assert.Equal(AvayaModule.AvayaMessageKeypressClass.eDirection.Up, CType(oMessage.Messages(2), AvayaModule.AvayaMessageKeypressClass).Direction)
        Assert.Null(AvayaModule.Decode(Bytes(9, 1, 0, &H7F, 5)))          ' length byte disagrees
        Assert.Null(AvayaModule.Decode(Bytes(5, 1, 0, &H1, 5)))           ' unknown record code
        Assert.Null(AvayaModule.Decode(Bytes(4, 1, 0, &H7F)))             ' key record cut short
    End Sub

    ''' <summary>
    ''' The 18-byte MiNET header that precedes a body on port 3999: version 3, packet type.
    ''' </summary>
    Friend Shared Function MiNETHeader(iType As Integer) As Byte()
        Return Bytes(3, 0, 0, 0, 0, 1, 0, 0, 12, 5, 0, 0, iType >> 8, iType And 255, 0, 0, 0, 0)
    End Function

    Friend Shared Function MiNETCallInfo(sNumber As String, iState As Integer, sName As String, sCaller As String) As Byte()
        Dim b = Fields(63, 0, sNumber, 12, sName, 35, sCaller)
        b(11) = CByte(iState)
        Return b
    End Function

    Friend Shared Function MiNETOpenTXStream(iPort As Integer) As Byte()
        Dim b(175) As Byte
        b(3) = 2 : b(11) = 9
        Bytes(127, 0, 0, 1, iPort >> 8, iPort And 255).CopyTo(b, 28)
        Return b
    End Function

    ''' <summary>
    ''' A PMS text message (inbound, type 13) writing sText at column iX of row iY.
    ''' </summary>
    Friend Shared Function MiNETDisplayUpdate(iX As Integer, iY As Integer, sText As String) As Byte()
        Dim b = Fields(176, 25, sText)
        b(3) = 1 : b(11) = 13 : b(16) = &H25 : b(21) = CByte(iY) : b(22) = CByte(iX) : b(24) = CByte(sText.Length)
        Return b
    End Function

    <Fact>
    Public Sub MiNET_DecodesBodyAgainstPriorHeaderAndStreamsAndRejectsOthers()
        MiNETModule.MiNETDecode(Tcp("10.0.1.1", 3999, "10.0.1.2", 1000, MiNETHeader(&H8169)), 18)
        Dim oInfo = CType(MiNETModule.MiNETDecode(Tcp("10.0.1.1", 3999, "10.0.1.2", 1000, MiNETCallInfo("2001", 4, "Pat", "5550100")), 63), MiNETModule.MitelCallInfoDataMessageClass)
        Assert.Equal("2001", oInfo.DirectoryNumber)
        Assert.Equal(MiNETModule.eCallState.ESTABLISHED_CALL_STATE, oInfo.CallState)
        Assert.Equal("Pat", oInfo.Name)
        Assert.Equal("5550100", oInfo.Number)
        ' A directory number that is not all digits, and an undefined call state, are no body.
        MiNETModule.MiNETDecode(Tcp("10.0.1.1", 3999, "10.0.1.2", 1000, MiNETHeader(&H8169)), 18)
        Assert.Null(MiNETModule.MiNETDecode(Tcp("10.0.1.1", 3999, "10.0.1.2", 1000, MiNETCallInfo("20A1", 4, "Pat", "1")), 63))
        MiNETModule.MiNETDecode(Tcp("10.0.1.1", 3999, "10.0.1.2", 1000, MiNETHeader(&H8168)), 18)
        Assert.Null(MiNETModule.MiNETDecode(Tcp("10.0.1.1", 3999, "10.0.1.2", 1000, MiNETCallInfo("2001", 5, "", "")), 12))

        Dim oOpen = CType(MiNETModule.MiNETDecode(Tcp("10.0.1.1", 6800, "10.0.1.2", 1000, MiNETOpenTXStream(40000)), 176), MiNETModule.MitelMinetOpenTXStream)
        Assert.Equal("127[#59]0[#59]0[#59]1", oOpen.IPAddress)
        Assert.Equal(40000, oOpen.Port)
        Assert.Null(MiNETModule.MiNETDecode(Tcp("10.0.1.1", 6800, "10.0.1.2", 1000, MiNETOpenTXStream(40000).Take(175).ToArray), 175))
    End Sub

    Friend Shared Function ShoretelSetup(sCallID As String, sCaller As String, sCallerName As String, sDestination As String, Optional iCallerOffset As Integer = 1275) As Byte()
        Return Fields(1408, 260, sCallID, iCallerOffset, sCaller, 1224, sCallerName, 197, sDestination)
    End Function

    <Fact>
    Public Sub Shoretel_CallControlMatchesPortsLengthsAndFilters()
        ' The caller number is looked for 14 bytes later when blank at its first place.
        Dim oSetup = CType(ShoretelCallControlModule.ShoretelCallControlDecode(Udp("10.0.2.1", 5441, "10.0.2.255", 5441, Fields(1408, 260, "C7", 1289, "4004", 1224, "Lee", 197, "3003"))), ShoretelCallSetupMessageClass)
        Assert.Equal({"C7", "4004", "Lee", "3003"}, {oSetup.CallID, oSetup.CallerPhone, oSetup.CallerName, oSetup.DestinationPhone})
        ' A filtered caller number drops the message; a filtered caller name is blanked.
        Assert.Null(ShoretelCallControlModule.ShoretelCallControlDecode(Udp("10.0.2.1", 5441, "10.0.2.255", 5441, ShoretelSetup("C7", "[#1812]1", "Lee", "3003"))))
        Assert.Equal("", CType(ShoretelCallControlModule.ShoretelCallControlDecode(Udp("10.0.2.1", 5441, "10.0.2.255", 5441, ShoretelSetup("C7", "1", "[#1786]", "3"))), ShoretelCallSetupMessageClass).CallerName)
        Assert.Null(ShoretelCallControlModule.ShoretelCallControlDecode(Udp("10.0.2.1", 5440, "10.0.2.255", 5441, ShoretelSetup("C7", "1", "Lee", "3"))))

        Dim oName = CType(ShoretelCallControlModule.ShoretelCallControlDecode(Tcp("10.0.2.1", 5447, "10.0.2.2", 3000, Fields(597, 101, "3003", 328, "Kim"))), ShoretelNameResolutionMessageClass)
        Assert.Equal({"3003", "Kim"}, {oName.PhoneNumber, oName.Name})
        Assert.Null(ShoretelCallControlModule.ShoretelCallControlDecode(Udp("10.0.2.1", 5441, "10.0.2.255", 5441, Fields(560, 101, "3003"))))
    End Sub

    Friend Shared Function Mgcp(sText As String) As PacketDotNet.UdpPacket
        Return Udp("10.0.3.1", 2727, "10.0.3.2", 2427, Ascii(sText.Replace("|", vbCrLf)))
    End Function

    <Fact>
    Public Sub MGCP_DecodesCommandsResponsesAndParameterLists()
        Assert.Equal("A1", CType(MGCPModule.MGCPDecode(Mgcp("CRCX 100 aaln/1@gw MGCP 1.0|C: A1|M: sendrecv|")), MGCPCreateConnectionMessageClass).CallID)
        Assert.Equal("A1", CType(MGCPModule.MGCPDecode(Mgcp("DLCX 101 aaln/1@gw MGCP 1.0|C: A1|")), MGCPDeleteConnectionMessageClass).CallID)
        Dim oResponse = CType(MGCPModule.MGCPDecode(Mgcp("200 100 OK|I: 1F|")), MGCPResponseMessageClass)
        Assert.Equal({"200", "100", "OK"}, {oResponse.ResponseCode, oResponse.TransactionID, oResponse.ResponseString})
        Assert.Null(MGCPModule.MGCPDecode(Mgcp("HELLO there|")))
        Assert.Null(MGCPModule.MGCPDecode(Mgcp("AUEP 102 aaln/1@gw MGCP 1.0|")))

        Assert.Equal({"a(1,2)", "b(""x,y"")", "c"}, MGCPModule.SplitParameterValueList("a(1,2), b(""x,y""),c"))
        Assert.Equal({"b(x,y)"}, MGCPModule.OneIPSplitParmElementValuesWOQ("b(""x,y"")").ToArray)

        ' Display text written to a field; Panasonic call state picks the Panasonic class.
        Dim oRequest = CType(MGCPModule.MGCPDecode(Mgcp("RQNT 103 aaln/1@gw MGCP 1.0|[#1014]: [#3606]0[#97]1[#97]2[#97]3[#89]Hello[#89]|")), MGCPNotificationRequestMessageClass)
        Assert.Equal("Hello", oRequest.GetDisplayTextElement(0, 1, 2, 3))
        Dim oPanasonic = CType(MGCPModule.MGCPDecode(Mgcp("RQNT 104 aaln/1@gw MGCP 1.0|[#1014]: [#3610](1)|")), MGCPPanasonicNotificationRequestMessageClass)
        Assert.True(oPanasonic.IsRinging)
    End Sub

    <Fact>
    Public Sub RTCP_DecodesCompoundPacketsAndRejectsBadVersionOrLength()
        Dim bSenderReport = Bytes(&H80, 200, 0, 6, 0, 0, 0, 9, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0, 50, 0, 0, 31, 64)
        Dim bSdes = Bytes(&H81, 202, 0, 2, 0, 0, 0, 9, 1, 2, 65, 66)
        Dim bBye = Bytes(&H81, 203, 0, 2, 0, 0, 0, 9, 2, 71, 79, 0)
        Dim oMessage = CType(RTCPModule.RTCPDecode(Udp("10.0.4.1", 5005, "10.0.4.2", 5005, bSenderReport.Concat(bSdes).Concat(bBye).ToArray)), RTCPMessageClass)
        Assert.Equal(3, oMessage.Elements.Length)
        Assert.Equal(50UI, CType(oMessage.Elements(0), RTCPSenderReport).PacketCount)
        Assert.Equal("GO", CType(oMessage.Elements(2), RTCPGoodbyeClass).Text)
        ' Two chunks, each ended by a null item and padding to the next 32-bit word.
        Dim bTwoChunks = Bytes(&H82, 202, 0, 5, 0, 0, 0, 9, 1, 2, 65, 66, 0, 0, 0, 0, 0, 0, 0, 7, 1, 1, 67, 0)
        Dim oSecondChunk = CType(CType(RTCPModule.RTCPDecode(Udp("10.0.4.1", 5005, "10.0.4.2", 5005, bTwoChunks)), RTCPMessageClass).Elements(0), RTCPSourceDescription).Chunks(1)
        Assert.Equal(7UI, oSecondChunk.SSRC)
        Assert.Equal("CNAME=""C""", oSecondChunk.ToString)
        Assert.Null(RTCPModule.RTCPDecode(Udp("10.0.4.1", 5005, "10.0.4.2", 5005, Bytes(&H40, 203, 0, 2, 0, 0, 0, 9, 2, 71, 79, 0))))
        Assert.Null(RTCPModule.RTCPDecode(Udp("10.0.4.1", 5005, "10.0.4.2", 5005, Bytes(&H81, 203, 0, 9, 0, 0, 0, 9))))
    End Sub

    <Fact>
    Public Sub VT100_WritesTextAtAddressedCursorAndClears()
        Dim oDisplay As New VT100DisplayEmulator(0, 9, 0, 1, "test")
        oDisplay.WriteData(Bytes(&H1B, &H5B, 1, &H3B, 2, &H48, 72, 105, 1, 33))
        Assert.Equal("  Hi?!    ", oDisplay.ReadLine(1))
        oDisplay.WriteData(Bytes(&H1B, &H5B, 2, &H4A))
        Assert.Equal(New String(" "c, 10), oDisplay.ReadLine(1))
        ' Row and column given as ASCII digits: ESC [ 0 1 ; 0 3 H.
        oDisplay.WriteData(Bytes(&H1B, &H5B, &H30, &H31, &H3B, &H30, &H33, &H48, 89, 111))
        Assert.Equal("   Yo     ", oDisplay.ReadLine(1))
    End Sub

End Class
