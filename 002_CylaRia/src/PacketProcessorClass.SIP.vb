Imports PacketDotNet

''' <summary>
''' PacketProcessorClass for SIP seen on the wire (passive): REGISTER updates the registrations,
''' INVITE starts a call between From and To with the caller's receive audio address from its SDP,
''' its 200 answer adds the destination's, BYE ends it. SIP to or from the SIPREC listener's own ports is left to the listener.
''' </summary>
Partial Public Class PacketProcessorClass

    ''' <summary>
    ''' A REGISTER without an expiry counts for an hour (RFC 3261's default).
    ''' </summary>
    Private Const SIP_DEFAULT_REGISTRATION_SECONDS As Integer = 3600

    Private Function DecodeSIP(oPacket As TransportPacket, iSourcePort As Integer, iDestinationPort As Integer) As DecodedMessageClass
        Dim oMessage As DecodedMessageClass = SIPDecode(oPacket.PayloadData)
        If oMessage Is Nothing Then Return Nothing
        Dim oSIPRECManager As SIPRECManager = If(oService Is Nothing, Nothing, oService.oSIPRECManager)
        If oSIPRECManager IsNot Nothing AndAlso (oSIPRECManager.IsListeningOnPort(iSourcePort) OrElse oSIPRECManager.IsListeningOnPort(iDestinationPort)) Then Return Nothing
        Dim oIPv4Packet As IPv4Packet = CType(oPacket.ParentPacket, IPv4Packet)
        oMessage.SourceAddress = oIPv4Packet.SourceAddress.ToString
        oMessage.SourcePort = iSourcePort
        oMessage.DestinationAddress = oIPv4Packet.DestinationAddress.ToString
        oMessage.DestinationPort = iDestinationPort

        If TypeOf oMessage Is SipREGISTERMessageClass Then
            Dim oRegister As SipREGISTERMessageClass = CType(oMessage, SipREGISTERMessageClass)
            Dim sPhoneNumber As String = GetPhoneNumberFromSIPURL(oRegister.FromURL)
            If oRegister.ExpiresSeconds.HasValue AndAlso oRegister.ExpiresSeconds.Value = 0 Then
                oRegistrations.RemoveByPhoneNumber(sPhoneNumber)
            Else
                oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass(mLastSourceMAC, oMessage.SourceAddress, oRegister.FromDisplayInfo, sPhoneNumber, oRegister.UserAgent,
                                                                                   Date.UtcNow.AddSeconds(If(oRegister.ExpiresSeconds, SIP_DEFAULT_REGISTRATION_SECONDS))))
            End If
        End If
        Return oMessage
    End Function

    Private Sub ProcessSIP(oDecodedMessage As DecodedMessageClass)
        If TypeOf oDecodedMessage Is SipINVITEMessageClass Then
            Dim oInvite As SipINVITEMessageClass = CType(oDecodedMessage, SipINVITEMessageClass)
            Dim oCall As CallClass = oCalls.GetCallByID(oInvite.CallID)
            If oCall Is Nothing Then
                oCall = New CallClass With {.CallID = oInvite.CallID, .SignallingProtocol = CallClass.eSignallingProtocol.SIP}
                oCall.Caller.Phonenumber = oInvite.FromPhoneNumber
                oCall.Caller.Name = oInvite.FromDisplayInfo
                oCall.Caller.IPAddress = oInvite.SourceAddress
                oCall.Caller.SIPTag = oInvite.Headers.Item("From").GetElementValue("tag")
                oCall.Destination.Phonenumber = oInvite.ToPhoneNumber
                oCall.Destination.Name = GetDisplayInfoFromSIPAddressHeader(oInvite.Headers.Value("To"))
                oCall.Destination.IPAddress = oInvite.DestinationAddress
                oCalls.Add(oCall)
            End If
            oCall.Caller.LastActivityUTC = Date.UtcNow
            oCall.Destination.LastActivityUTC = Date.UtcNow
            Dim oSDP As SIPSessionDescriptionClass = oInvite.SipSessionDescription
            If oSDP IsNot Nothing AndAlso oSDP.RXAudioPort > 0 Then
                oCall.UsingRFC2833 = oSDP.UsingRFC2833
                oCall.Caller.RXAudioFormat = oSDP.RXAudioFormat
                oCall.Caller.SDPSessionID = oSDP.SessionID
                oCall.Caller.RXAudioAddressAdd(If(oSDP.RXAudioAddress.Length > 0, oSDP.RXAudioAddress, oInvite.SourceAddress), oSDP.RXAudioPort)
            End If
        ElseIf TypeOf oDecodedMessage Is SipResponseMessageClass Then
            ' The answer to the INVITE: the destination's receive audio address from its SDP.
            Dim oAnswer As SipResponseMessageClass = CType(oDecodedMessage, SipResponseMessageClass)
            Dim oCall As CallClass = oCalls.GetCallByID(oAnswer.CallID)
            Dim oSDP As SIPSessionDescriptionClass = oAnswer.SipSessionDescription
            If oCall Is Nothing OrElse oAnswer.RequestURI <> "200" OrElse Not oAnswer.Headers.Value("CSeq").EndsWith("INVITE") Then Exit Sub
            If oCall.ConnectedDateTimeUTC = Date.MinValue Then oCall.ConnectedDateTimeUTC = Date.UtcNow
            If oSDP IsNot Nothing AndAlso oSDP.RXAudioPort > 0 Then
                oCall.Destination.RXAudioFormat = oSDP.RXAudioFormat
                oCall.Destination.SDPSessionID = oSDP.SessionID
                oCall.Destination.RXAudioAddressAdd(If(oSDP.RXAudioAddress.Length > 0, oSDP.RXAudioAddress, oAnswer.SourceAddress), oSDP.RXAudioPort)
            End If
        ElseIf TypeOf oDecodedMessage Is SipBYEMessageClass Then
            oCalls.RemoveByCallID(CType(oDecodedMessage, SipBYEMessageClass).CallID)
        End If
    End Sub

End Class
