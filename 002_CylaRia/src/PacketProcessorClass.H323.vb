Imports PacketDotNet

''' <summary>
''' PacketProcessorClass for H.323 (Q.931 and H.225 in TPKT, RAS) and Megaco in TPKT.
''' </summary>
Partial Public Class PacketProcessorClass

    Private Sub DecodeH323(oPacket As TransportPacket, ByRef oMessage As DecodedMessageClass)
        If TypeOf oPacket Is UdpPacket Then
            oMessage = Aliasing.SignallingDecoder.ParseUdpPayload(CType(oPacket, UdpPacket))
        ElseIf oPacket.PayloadData.Length > 4 AndAlso oPacket.PayloadData(0) = 3 Then
            oMessage = Aliasing.SignallingDecoder.ParseTcpPayload(CType(oPacket, TcpPacket), oPacket.PayloadData.Length)
        End If
    End Sub

    Private Sub ProcessH323(oMessage As DecodedMessageClass, ByRef bDone As Boolean)
        bDone = True
        If TypeOf oMessage Is Aliasing.SignallingDecoder.TcpMessageStream Then
            ProcessTpkt(CType(oMessage, Aliasing.SignallingDecoder.TcpMessageStream))
        ElseIf TypeOf oMessage Is Aliasing.AliasModule.AliasDirectoryMessageClass Then
            ' A RAS registration request: the handset's alias number at its address.
            For Each oEntry As Aliasing.AliasModule.AliasEntry In CType(oMessage, Aliasing.AliasModule.AliasDirectoryMessageClass).Entries.OfType(Of Aliasing.AliasModule.AliasEntry)
                oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass(mLastSourceMAC, oMessage.SourceAddress, String.Empty, oEntry.AliasAddress, String.Empty, Date.UtcNow.AddSeconds(RAS_REGISTRATION_SECONDS)))
            Next
        Else
            bDone = False
        End If
    End Sub

    ''' <summary>
    ''' RAS registration requests carry no time to live that the decoder reads: they count for an
    ''' hour, as a handset re-registers well within that.
    ''' </summary>
    Private Const RAS_REGISTRATION_SECONDS As Integer = 3600

    ''' <summary>
    ''' Q.931 set-up starts a call between the calling and called numbers (display text names the
    ''' caller), connect answers it, release complete ends it. Megaco key events and descriptions go
    ''' to the handset's party; display writes and H.225 non-standard data (Avaya CCMS) too.
    ''' </summary>
    Private Sub ProcessTpkt(oStream As Aliasing.SignallingDecoder.TcpMessageStream)
        For Each oSignal As Aliasing.SignallingDecoder.SignalMessage In oStream.Messages
            If oSignal.Q931 IsNot Nothing Then
                Dim sCallID As String = "Q931:" & oSignal.Q931.CallReference.ToString
                Select Case oSignal.Q931.MessageType
                    Case 5 ' set-up
                        Dim sCalling As String = oSignal.Q931.Elements.OfType(Of Aliasing.Q931Codec.CallingPartyElement).Select(Function(e) e.PhoneNumber).FirstOrDefault
                        Dim sCalled As String = oSignal.Q931.Elements.OfType(Of Aliasing.Q931Codec.CalledPartyElement).Select(Function(e) e.PhoneNumber).FirstOrDefault
                        Dim sName As String = oSignal.Q931.Elements.OfType(Of Aliasing.Q931Codec.TextElement).Select(Function(e) e.Text).FirstOrDefault
                        Dim oCall As CallClass = StartCall(sCallID, sCalling, sName, sCalled, Nothing)
                        oCall.Caller.H323EndpointIPAddress = oStream.SourceAddress
                        oCall.Destination.H323EndpointIPAddress = oStream.DestinationAddress
                        SetEndpoint(oCall.Caller, oStream.SourceAddress)
                        SetEndpoint(oCall.Destination, oStream.DestinationAddress)
                    Case 7 ' connect
                        Dim oCall As CallClass = oCalls.GetCallByID(sCallID)
                        If oCall IsNot Nothing AndAlso oCall.ConnectedDateTimeUTC = Date.MinValue Then oCall.ConnectedDateTimeUTC = Date.UtcNow
                    Case &H5A ' release complete
                        oCalls.RemoveByCallID(sCallID)
                End Select
            ElseIf oSignal.Megaco IsNot Nothing Then
                Dim oResult = oSignal.Megaco.Result
                If TypeOf oResult Is Aliasing.Decoder.MessageParser.TextResult Then
                    AddKeypress(oStream.SourceAddress, CType(oResult, Aliasing.Decoder.MessageParser.TextResult).Text)
                ElseIf TypeOf oResult Is Aliasing.Decoder.MessageParser.SdpResult Then
                    Dim oSdp = CType(oResult, Aliasing.Decoder.MessageParser.SdpResult)
                    Dim oCall As CallClass = StartCall("Megaco:" & oStream.SourceAddress, Nothing, Nothing, Nothing, Nothing)
                    SetEndpoint(oCall.Caller, oStream.SourceAddress)
                    If oSdp.AnswerDescription IsNot Nothing Then oCall.Caller.RXAudioAddressAdd(oSdp.AnswerDescription.RXAudioAddress, oSdp.AnswerDescription.RXAudioPort)
                    If oSdp.OfferDescription IsNot Nothing Then oCall.Destination.RXAudioAddressAdd(oSdp.OfferDescription.RXAudioAddress, oSdp.OfferDescription.RXAudioPort)
                ElseIf TypeOf oResult Is Aliasing.Decoder.MessageParser.BinaryResult Then
                    hLog.LogDebug("VOIP: display of " & oStream.DestinationAddress & ": " & String.Join(" | ", CType(oResult, Aliasing.Decoder.MessageParser.BinaryResult).Buffer.Lines))
                End If
            End If
        Next
        ' Avaya CCMS in the non-standard data: keys pressed on the handset that sent it, screen
        ' text and hook changes for the handset it is sent to.
        For Each oParameter As H225Module.H225NonStandardParameterClass In oStream.GetNonStandardParameters()
            Dim oAvaya As AvayaModule.AvayaCCMSMessageClass = AvayaModule.Decode(oParameter.Payload)
            If oAvaya Is Nothing Then Continue For
            For Each oItem As AvayaModule.AvayaMessageClass In oAvaya.Messages
                If TypeOf oItem Is AvayaModule.AvayaMessageKeypressClass Then
                    Dim oKey = CType(oItem, AvayaModule.AvayaMessageKeypressClass)
                    If oKey.Direction = AvayaModule.AvayaMessageKeypressClass.eDirection.Down Then AddKeypress(oStream.SourceAddress, oKey.Digit)
                ElseIf TypeOf oItem Is AvayaModule.AvayaMessageScreenUpdateClass Then
                    Display(oStream.DestinationAddress).WriteData(CType(oItem, AvayaModule.AvayaMessageScreenUpdateClass).Body)
                ElseIf TypeOf oItem Is AvayaModule.AvayaMessageDisconnectClass OrElse (TypeOf oItem Is AvayaModule.AvayaMessageHookStateClass AndAlso CType(oItem, AvayaModule.AvayaMessageHookStateClass).State = AvayaModule.AvayaMessageHookStateClass.eState.On) Then
                    Dim oParty As CallPartyClass = EndpointParty(oStream.DestinationAddress)
                    If oParty IsNot Nothing Then oCalls.RemoveByCallID(oParty.Parent.CallID)
                End If
            Next
        Next
    End Sub

End Class
