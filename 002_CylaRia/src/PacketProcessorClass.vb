Imports PacketDotNet
Imports SharpPcap

''' <summary>
''' The dispatcher of one capture adapter: every captured frame goes through IPv4 fragment
''' reassembly, then RTP to a call party whose receive audio address it is sent to, otherwise to the
''' signalling decoders; decoded messages update the calls. Calls whose media stops are ended.
''' </summary>
Public Class PacketProcessorClass

    ''' <summary>
    ''' A call whose parties show no RTP or signalling for this long is ended.
    ''' </summary>
    Private Const CALL_INACTIVITY_TIMEOUT_MINUTES As Integer = 5

    Public oCalls As New CallsClass
    Private oFragmentedPacketTracker As New FragmentedPacketTrackerClass
    Private oInactivityTimer As Threading.Timer

    Public Sub New()
        oInactivityTimer = New Threading.Timer(Sub() EndInactiveCalls(), Nothing, 10000, 10000)
    End Sub

    Private Sub EndInactiveCalls()
        Try
            oCalls.RemoveInactive(Date.UtcNow.AddMinutes(-CALL_INACTIVITY_TIMEOUT_MINUTES))
        Catch ex As Exception
            hLog.LogNormal("Error: VOIP: PacketProcessor: EndInactiveCalls(): " & ex.Message & ".")
        End Try
    End Sub

    ''' <summary>
    ''' Ends the inactivity check and every call still in progress (their records are written).
    ''' </summary>
    Public Sub [Stop]()
        oInactivityTimer.Dispose()
        oCalls.RemoveAll()
    End Sub

    Public Sub ProcessPacket(oRawCapture As RawCapture)
        Try
            Dim oPacket As Packet = oRawCapture.GetPacket()
            mLastSourceMAC = If(TypeOf oPacket Is EthernetPacket, CType(oPacket, EthernetPacket).SourceHardwareAddress.ToString, String.Empty)
            Dim oIPv4Packet As IPv4Packet = oPacket.Extract(Of IPv4Packet)()
            If oIPv4Packet Is Nothing Then Exit Sub
            If (oIPv4Packet.FragmentFlags And 1) = 1 OrElse oIPv4Packet.FragmentOffset > 0 Then
                oFragmentedPacketTracker.AddPacket(oPacket)
                oPacket = oFragmentedPacketTracker.GetCompletePacket(oIPv4Packet.SourceAddress, oIPv4Packet.DestinationAddress, oIPv4Packet.Id)
                If oPacket Is Nothing Then Exit Sub
                oIPv4Packet = oPacket.Extract(Of IPv4Packet)()
            End If
            If TypeOf oIPv4Packet.PayloadPacket Is UdpPacket Then
                ProcessUdpPacket(CType(oIPv4Packet.PayloadPacket, UdpPacket), oRawCapture.Timeval.Date)
            ElseIf TypeOf oIPv4Packet.PayloadPacket Is TcpPacket Then
                ProcessTcpSignalling(CType(oIPv4Packet.PayloadPacket, TcpPacket))
            End If
        Catch ex As Exception
            hLog.LogNormal("Error: VOIP: PacketProcessor: ProcessPacket(): " & ex.Message & vbCrLf & ex.StackTrace & ".")
        End Try
    End Sub

    Private Sub ProcessUdpPacket(oUdpPacket As UdpPacket, dtArrivalUTC As Date)
        Dim oParty As CallPartyClass = oCalls.FindCallPartyByRXAudioAddress(CType(oUdpPacket.ParentPacket, IPv4Packet).DestinationAddress.ToString, oUdpPacket.DestinationPort)
        If oParty Is Nothing Then
            ProcessUdpSignalling(oUdpPacket)
        Else
            ProcessRTP(oParty, oUdpPacket, dtArrivalUTC)
        End If
    End Sub

    ''' <summary>
    ''' RTP audio of a known codec goes into the party's stream (comfort noise and the like stay
    ''' out); an RFC 2833 event ends up once in the party's DTMF list, timed from the call's start.
    ''' Nothing is recorded while recording is disabled.
    ''' </summary>
    Private Sub ProcessRTP(oParty As CallPartyClass, oUdpPacket As UdpPacket, dtArrivalUTC As Date)
        oParty.LastActivityUTC = Date.UtcNow
        If gRecordingDisabled Then Exit Sub
        Dim oMessage As DecodedMessageClass = RTPModule.RTPDecode(oUdpPacket, oParty.Parent.UsingRFC2833)
        If TypeOf oMessage Is RTPAudioMessageClass Then
            Dim oAudio As RTPAudioMessageClass = CType(oMessage, RTPAudioMessageClass)
            oAudio.ArrivalTimeUTC = dtArrivalUTC
            If RTPPayloadTypeToeNum(oAudio.PayloadType) <> RTPAudioType.Unknown Then oParty.mRTPStreamClass.AddPacket(oAudio)
        ElseIf TypeOf oMessage Is RTPDTMFMessageClass Then
            Dim oDTMF As RTPDTMFMessageClass = CType(oMessage, RTPDTMFMessageClass)
            If Not oDTMF.EndOfEvent Then
                oParty.DTMFLastEndDuration = 0
            ElseIf oDTMF.EventDuration <> oParty.DTMFLastEndDuration Then
                ' The end packet is sent three times; only the first one counts.
                oParty.DTMFLastEndDuration = oDTMF.EventDuration
                oParty.DTMFEvents.Add(CLng((dtArrivalUTC - oParty.Parent.StartDateTimeUTC).TotalMilliseconds), oDTMF.EventDTMF)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hand-off point for the UDP signalling decoders: one branch per decoder family, each handing
    ''' what it decodes to ProcessDecodedMessage.
    ''' </summary>
    Private Sub ProcessUdpSignalling(oUdpPacket As UdpPacket)
        Dim oDecodedMessage As DecodedMessageClass = Nothing
        ' SIP (REGISTER, NEC NOTIFY, INVITE, BYE).
        If oDecodedMessage Is Nothing Then oDecodedMessage = DecodeSIP(oUdpPacket, oUdpPacket.SourcePort, oUdpPacket.DestinationPort)
        ' MGCP, H.225 RAS, ShoreTel call control, Alcatel, RTCP.
        If oDecodedMessage Is Nothing Then oDecodedMessage = DecodeUdpSignalling(oUdpPacket)
        If oDecodedMessage IsNot Nothing Then ProcessDecodedMessage(oDecodedMessage)
    End Sub

    ''' <summary>
    ''' Hand-off point for the TCP signalling decoders, as for UDP.
    ''' </summary>
    Private Sub ProcessTcpSignalling(oTcpPacket As TcpPacket)
        Dim oDecodedMessage As DecodedMessageClass = Nothing
        ' SIP over TCP.
        If oDecodedMessage Is Nothing Then oDecodedMessage = DecodeSIP(oTcpPacket, oTcpPacket.SourcePort, oTcpPacket.DestinationPort)
        ' Megaco/H.225/Q.931 in TPKT, MiNET, ShoreTel call control and HTTP.
        If oDecodedMessage Is Nothing Then oDecodedMessage = DecodeTcpSignalling(oTcpPacket)
        If oDecodedMessage IsNot Nothing Then ProcessDecodedMessage(oDecodedMessage)
    End Sub

    ''' <summary>
    ''' Hand-off point where each decoded message updates the calls in oCalls (new calls, parties,
    ''' receive audio addresses, call end through RemoveByCallID).
    ''' </summary>
    Private Sub ProcessDecodedMessage(oDecodedMessage As DecodedMessageClass)
        hLog.LogDebug("VOIP: " & oDecodedMessage.ToString)
        ' SIP messages.
        ProcessSIP(oDecodedMessage)
        ' The other decoders' messages.
        ProcessDecoderMessage(oDecodedMessage)
    End Sub

End Class
