Imports PacketDotNet

''' <summary>
''' RTP (RFC 3550) decoding: audio packets and RFC 2833 telephone events.
''' </summary>
Public Module RTPModule

    ''' <summary>
    ''' Decodes the UDP payload as RTP. A dynamic payload type (96-127) that is no audio codec is read
    ''' as an RFC 2833 telephone event when the call uses RFC 2833. Returns Nothing for anything that is
    ''' not RTP version 2.
    ''' </summary>
    Public Function RTPDecode(oUdpPacket As UdpPacket, bUsingRFC2833 As Boolean) As DecodedMessageClass
        Dim b() As Byte = oUdpPacket.PayloadData
        If b Is Nothing OrElse b.Length < 12 OrElse (b(0) >> 6) <> 2 Then Return Nothing
        Dim iHeaderLength As Integer = 12 + 4 * (b(0) And 15)
        If (b(0) And 16) <> 0 Then
            If b.Length < iHeaderLength + 4 Then Return Nothing
            iHeaderLength += 4 + 4 * (b(iHeaderLength + 2) * 256 + b(iHeaderLength + 3))
        End If
        Dim iPayloadEnd As Integer = b.Length
        If (b(0) And 32) <> 0 Then iPayloadEnd -= b(b.Length - 1)
        If iPayloadEnd < iHeaderLength Then Return Nothing

        Dim iPayloadType As Int16 = CShort(b(1) And 127)
        Dim iSequenceNumber As Integer = b(2) * 256 + b(3)
        Dim lTimestamp As Long = (CLng(b(4)) << 24) Or (CLng(b(5)) << 16) Or (CLng(b(6)) << 8) Or b(7)
        Dim lSSRC As Long = (CLng(b(8)) << 24) Or (CLng(b(9)) << 16) Or (CLng(b(10)) << 8) Or b(11)
        Dim bMarker As Boolean = (b(1) And 128) <> 0

        Dim oMessage As DecodedMessageClass
        If bUsingRFC2833 AndAlso iPayloadType >= 96 AndAlso RTPPayloadTypeToeNum(iPayloadType) = RTPAudioType.Unknown AndAlso iPayloadEnd - iHeaderLength >= 4 Then
            oMessage = New RTPDTMFMessageClass With {
                .SynchronizationSourceIdentifier = lSSRC, .SequenceNumber = iSequenceNumber, .Timestamp = lTimestamp, .Marker = bMarker,
                .EventDTMF = DTMFEventToKey(b(iHeaderLength)),
                .EndOfEvent = (b(iHeaderLength + 1) And 128) <> 0,
                .Volume = b(iHeaderLength + 1) And 63,
                .EventDuration = b(iHeaderLength + 2) * 256 + b(iHeaderLength + 3)}
        Else
            Dim bPayload(iPayloadEnd - iHeaderLength - 1) As Byte
            Array.Copy(b, iHeaderLength, bPayload, 0, bPayload.Length)
            oMessage = New RTPAudioMessageClass With {
                .SynchronizationSourceIdentifier = lSSRC, .SequenceNumber = iSequenceNumber, .Timestamp = lTimestamp, .Marker = bMarker,
                .PayloadType = iPayloadType, .Bytes = bPayload}
        End If
        Dim oIPPacket As IPPacket = CType(oUdpPacket.ParentPacket, IPPacket)
        oMessage.SourceAddress = oIPPacket.SourceAddress.ToString
        oMessage.SourcePort = oUdpPacket.SourcePort
        oMessage.DestinationAddress = oIPPacket.DestinationAddress.ToString
        oMessage.DestinationPort = oUdpPacket.DestinationPort
        Return oMessage
    End Function

    ''' <summary>
    ''' RFC 4733 event codes 0-15: the digits, then *, #, A, B, C, D. Other events give an empty string.
    ''' </summary>
    Private Function DTMFEventToKey(iEvent As Byte) As String
        If iEvent > 15 Then Return String.Empty
        Return "0123456789*#ABCD".Substring(iEvent, 1)
    End Function

    ''' <summary>
    ''' The encoding name of the static payload types (RFC 3551); dynamic and unassigned types say so.
    ''' </summary>
    Public Function RTPPayloadTypeToDescription(iPayloadType As Int16) As String
        Select Case iPayloadType
            Case 0 : Return "PCMU"
            Case 3 : Return "GSM"
            Case 4 : Return "G723"
            Case 5, 6, 16, 17 : Return "DVI4"
            Case 7 : Return "LPC"
            Case 8 : Return "PCMA"
            Case 9 : Return "G722"
            Case 10, 11 : Return "L16"
            Case 12 : Return "QCELP"
            Case 13 : Return "CN"
            Case 14 : Return "MPA"
            Case 15 : Return "G728"
            Case 18 : Return "G729"
            Case 96 To 127 : Return "Dynamic"
            Case Else : Return "Unassigned"
        End Select
    End Function

End Module
