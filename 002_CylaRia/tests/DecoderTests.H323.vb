Imports Xunit
Imports CylaRia

''' <summary>
''' The H.323 decoders (TPKT, Q.931, H.225, RAS) and the H.225 route to the Avaya decoder.
''' </summary>
Partial Public Class DecoderTests

    ''' <summary>
    ''' A TPKT frame holding one Q.931 message (2-byte call reference 5) of the given type and
    ''' elements.
    ''' </summary>
    Friend Shared Function Q931Frame(iType As Integer, ParamArray bElements()() As Byte) As Byte()
        Dim lBody As New List(Of Byte)(Bytes(8, 2, &H80, 5, iType))
        For Each b In bElements : lBody.AddRange(b) : Next
        Return Bytes(3, 0, 0, lBody.Count + 4).Concat(lBody).ToArray
    End Function

    ''' <summary>
    ''' A Q.931 user-user element carrying H.225 bytes (protocol discriminator 5).
    ''' </summary>
    Friend Shared Function UserUser(bH225 As Byte()) As Byte()
        Return Bytes(&H7E, 0, bH225.Length + 1, 5).Concat(bH225).ToArray
    End Function

    ''' <summary>
    ''' H323-UserInformation with an "empty" body and h221 non-standard data holding bPayload.
    ''' </summary>
    Friend Shared Function H225NonStandard(bPayload As Byte()) As Byte()
        Return Bytes(&H18, &H10, 1, 0, &H40, &HB5, 0, 0, &H12, bPayload.Length).Concat(bPayload).ToArray
    End Function

    <Fact>
    Public Sub H225AndQ931_DecodeMessageBodiesNonStandardDataAndRejectBadFrames()
        ' Q.931 set-up: calling and called numbers (octet 3a skipped), display, facility UU.
        Dim oPacket = Tcp("10.0.0.1", 1720, "10.0.0.2", 1720,
            Q931Frame(5, Bytes(&H6C, 6, 1, &H80, 50, 48, 49, 50), Bytes(&H70, 4, &H81, 51, 48, 49), Bytes(&H28, 2, 65, 66), UserUser(Bytes(&H26, 0))))
        Dim oStream = Aliasing.SignallingDecoder.ParseTcpPayload(oPacket, oPacket.PayloadData.Length)
        Dim oElements = oStream.Messages(0).Q931.Elements
        Assert.Equal("2012", CType(oElements(0), Aliasing.Q931Codec.CallingPartyElement).PhoneNumber)
        Assert.Equal("301", CType(oElements(1), Aliasing.Q931Codec.CalledPartyElement).PhoneNumber)
        Assert.Equal("AB", CType(oElements(2), Aliasing.Q931Codec.TextElement).Text)
        Assert.Single(oStream.GetH323Facilities())
        Assert.Equal("10.0.0.2", oStream.DestinationAddress)
        ' An element after the user-user one is read, also when it ends the packet.
        oPacket = Tcp("10.0.0.1", 1720, "10.0.0.2", 1720, Q931Frame(5, UserUser(Bytes(&H26, 0)), Bytes(&H28, 2, 65, 66)))
        Assert.Equal("AB", Aliasing.SignallingDecoder.ParseTcpPayload(oPacket, oPacket.PayloadData.Length).Messages(0).Q931.Elements.OfType(Of Aliasing.Q931Codec.TextElement).Single.Text)

        ' Non-standard data inside a facility's user-user element reaches the Avaya decoder.
        oPacket = Tcp("10.0.0.1", 1720, "10.0.0.2", 1720, Q931Frame(&H62, UserUser(H225NonStandard(Bytes(5, 1, 0, &H7F, 5)))))
        Dim oParameter = Aliasing.SignallingDecoder.ParseTcpPayload(oPacket, oPacket.PayloadData.Length).GetNonStandardParameters().Single
        Assert.Equal(&HB5, oParameter.T35CountryCode)
        Dim oKey = CType(AvayaModule.Decode(oParameter.Payload).Messages.Single, AvayaModule.AvayaMessageKeypressClass)
        Assert.Equal("5", oKey.Digit)

        ' H.225 straight in TPKT: a root body is named but what follows it is not read.
        Assert.Equal("connect", Aliasing.SignallingDecoder.ParseTcpPayload(Tcp("10.0.0.1", 1720, "10.0.0.2", 1720, Bytes(3, 0, 0, 6, &H22, 0)), 6).Messages(0).H225.MessageBody)
        Assert.Null(H225Module.Populate(Bytes(&H18)))           ' extension body cut short
        Assert.Null(H225Module.Populate(Bytes(&H7)))            ' root index 7 does not exist

        ' TPKT: wrong version, a frame running past the segment, a Q.931 element it does not know.
        Assert.Null(Aliasing.SignallingDecoder.ParseTcpPayload(Tcp("10.0.0.1", 1720, "10.0.0.2", 1720, Bytes(2, 0, 0, 6, &H22, 0)), 6))
        Assert.Null(Aliasing.SignallingDecoder.ParseTcpPayload(Tcp("10.0.0.1", 1720, "10.0.0.2", 1720, Bytes(3, 0, 0, 20, &H22, 0)), 6))
        Dim bUnknown = Q931Frame(5, Bytes(&H99, 1, 0, 0))
        Assert.Null(Aliasing.SignallingDecoder.ParseTcpPayload(Tcp("10.0.0.1", 1720, "10.0.0.2", 1720, bUnknown), bUnknown.Length))
    End Sub

    <Fact>
    Public Sub RAS_RegistrationRequestGivesTheAliasAndOthersAreRefused()
        Dim bRequest(64) As Byte
        bRequest(0) = 14 : bRequest(1) = 128 : bRequest(33) = &H34 : bRequest(34) = &H5C
        Dim oAlias = Aliasing.SignallingDecoder.ParseUdpPayload(Udp("10.0.5.1", 1719, "10.0.5.2", 1719, bRequest))
        Assert.Equal("[#80][#1000][#309][#311]", CType(oAlias.Entries.Single, Aliasing.AliasModule.AliasEntry).AliasAddress)
        Assert.Null(Aliasing.SignallingDecoder.ParseUdpPayload(Udp("10.0.5.1", 1719, "10.0.5.2", 1719, bRequest.Take(64).ToArray)))
    End Sub

    <Fact>
    Public Sub H323_SetupStartsCallAvayaKeysAndScreenReachPartyAndDisplayReleaseEndsIt()
        Dim bSetup = Q931Frame(5, Bytes(&H6C, 6, 1, &H80, 50, 48, 49, 50), Bytes(&H70, 4, &H81, 51, 48, 49), Bytes(&H28, 2, 65, 66), UserUser(Bytes(&H20, 0)))
        Dim bKey = Q931Frame(&H62, UserUser(H225NonStandard(Bytes(5, 1, 0, &H7F, 5))))
        Dim bScreen = Q931Frame(&H62, UserUser(H225NonStandard(Bytes(7, 1, 0, &HA3, &HE3, 72, 105))))
        Dim oProcessor = Replay(TcpFrame("10.5.1.1", 1720, "10.5.1.2", 1720, bSetup), TcpFrame("10.5.1.1", 1720, "10.5.1.2", 1720, bKey), TcpFrame("10.5.1.1", 1720, "10.5.1.2", 1720, bScreen))
        Dim oCall As CallClass = oProcessor.oCalls.GetCallByID("Q931:5")
        Assert.Equal({"2012", "AB", "301"}, {oCall.Caller.Phonenumber, oCall.Caller.Name, oCall.Destination.Phonenumber})
        Assert.Equal("5", oCall.Caller.DTMFEvents.KeysOnly)
        Assert.StartsWith("Hi ", oProcessor.Displays("10.5.1.2").ReadLine(0))

        oProcessor = Replay(TcpFrame("10.5.1.1", 1720, "10.5.1.2", 1720, bSetup), TcpFrame("10.5.1.2", 1720, "10.5.1.1", 1720, Q931Frame(&H5A, Bytes(&H8, 2, &H80, &H90), UserUser(Bytes(&H25, 0)))))
        Assert.Null(oProcessor.oCalls.GetCallByID("Q931:5"))
    End Sub

    <Fact>
    Public Sub RAS_RegistrationRequestRegistersTheAliasAtItsAddress()
        If Main.oRegistrations Is Nothing Then Main.oRegistrations = New RegistrationsClass
        Dim bRequest(64) As Byte
        bRequest(0) = 14 : bRequest(1) = 128 : bRequest(33) = &H63 : bRequest(34) = &H33
        Replay(UdpFrame("10.5.2.1", 1719, "10.5.2.2", 1719, bRequest))
        Assert.Equal("10.5.2.1", Main.oRegistrations.LookupViaPhoneNumber("[#310][#80][#80][#80]").IPAddress)
    End Sub

End Class
