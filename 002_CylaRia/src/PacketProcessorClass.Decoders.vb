Imports PacketDotNet

''' <summary>
''' The rest of PacketProcessorClass: what the messages of the H.323 (Q.931, H.225, RAS), Megaco,
''' Avaya, MiNET, ShoreTel, MGCP, RTCP and Alcatel decoders do to the calls, the registrations and
''' the handset displays.
''' </summary>
Partial Public Class PacketProcessorClass

    ''' <summary>
    ''' The display of each handset, by its IP address, written by the display bytes sent to it.
    ''' </summary>
    Public ReadOnly Displays As New Dictionary(Of String, VT100DisplayEmulator)
    ''' <summary>
    ''' The call in which each handset (by IP address) was last seen, for messages that name no call.
    ''' </summary>
    Private mCallIDByEndpoint As New Dictionary(Of String, String)
    ''' <summary>
    ''' The sending card's address of the frame being processed, for RAS registrations.
    ''' </summary>
    Private mLastSourceMAC As String = String.Empty

    ''' <summary>
    ''' Hands the UDP payload to each decoder in turn; each answers Nothing for what is not its own
    ''' (ports, lengths, signatures).
    ''' </summary>
    Private Function DecodeUdpSignalling(oUdpPacket As UdpPacket) As DecodedMessageClass
        Dim oMessage As DecodedMessageClass = Nothing
        DecodeH323(oUdpPacket, oMessage)
        If oMessage Is Nothing Then oMessage = ShoretelCallControlModule.ShoretelCallControlDecode(oUdpPacket)
        If oMessage Is Nothing Then oMessage = MGCPModule.MGCPDecode(oUdpPacket)
        If oMessage Is Nothing Then oMessage = RTCPModule.RTCPDecode(oUdpPacket)
        If oMessage Is Nothing Then AlcatelCallControlModule.AlcatelDecode(oUdpPacket)
        Return oMessage
    End Function

    ''' <summary>
    ''' As for UDP. MiNET goes first, since it keeps every payload as the header of the next one.
    ''' </summary>
    Private Function DecodeTcpSignalling(oTcpPacket As TcpPacket) As DecodedMessageClass
        Dim iLength As Integer = oTcpPacket.PayloadData.Length
        Dim oMessage As DecodedMessageClass = MiNETModule.MiNETDecode(oTcpPacket, iLength)
        If oMessage Is Nothing Then DecodeH323(oTcpPacket, oMessage)
        If oMessage Is Nothing Then oMessage = ShoretelHttpModule.ShoretelHttpDecode(oTcpPacket, iLength)
        If oMessage Is Nothing Then oMessage = ShoretelCallControlModule.ShoretelCallControlDecode(oTcpPacket)
        Return oMessage
    End Function

    ''' <summary>
    ''' The call sCallID, made and added when new; numbers and names that are given are set.
    ''' </summary>
    Private Function StartCall(sCallID As String, sCallerNumber As String, sCallerName As String, sDestinationNumber As String, sDestinationName As String) As CallClass
        Dim oCall As CallClass = oCalls.GetCallByID(sCallID)
        If oCall Is Nothing Then
            oCall = New CallClass With {.CallID = sCallID}
            oCalls.Add(oCall)
        End If
        If Not String.IsNullOrEmpty(sCallerNumber) Then oCall.Caller.Phonenumber = sCallerNumber
        If Not String.IsNullOrEmpty(sCallerName) Then oCall.Caller.Name = sCallerName
        If Not String.IsNullOrEmpty(sDestinationNumber) Then oCall.Destination.Phonenumber = sDestinationNumber
        If Not String.IsNullOrEmpty(sDestinationName) Then oCall.Destination.Name = sDestinationName
        Return oCall
    End Function

    ''' <summary>
    ''' Notes the handset at sAddress as oParty of its call.
    ''' </summary>
    Private Sub SetEndpoint(oParty As CallPartyClass, sAddress As String)
        oParty.IPAddress = sAddress
        oParty.LastActivityUTC = Date.UtcNow
        SyncLock mCallIDByEndpoint
            mCallIDByEndpoint(sAddress) = oParty.Parent.CallID
        End SyncLock
    End Sub

    ''' <summary>
    ''' The party of the handset at sAddress in the call it was last seen in, or Nothing.
    ''' </summary>
    Private Function EndpointParty(sAddress As String) As CallPartyClass
        Dim sCallID As String = Nothing
        SyncLock mCallIDByEndpoint
            If Not mCallIDByEndpoint.TryGetValue(sAddress, sCallID) Then Return Nothing
        End SyncLock
        Dim oCall As CallClass = oCalls.GetCallByID(sCallID)
        If oCall Is Nothing Then Return Nothing
        Return If(oCall.Caller.IPAddress = sAddress, oCall.Caller, If(oCall.Destination.IPAddress = sAddress, oCall.Destination, Nothing))
    End Function

    Private Sub AddKeypress(sAddress As String, sKey As String)
        Dim oParty As CallPartyClass = EndpointParty(sAddress)
        If oParty IsNot Nothing AndAlso sKey.Length > 0 Then oParty.DTMFEvents.Add(CLng((Date.UtcNow - oParty.Parent.StartDateTimeUTC).TotalMilliseconds), sKey)
    End Sub

    ''' <summary>
    ''' The display of the handset at sAddress, made on first use (a 2 x 40 character display).
    ''' </summary>
    Private Function Display(sAddress As String) As VT100DisplayEmulator
        SyncLock Displays
            If Not Displays.ContainsKey(sAddress) Then Displays(sAddress) = New VT100DisplayEmulator(0, 39, 0, 1, sAddress)
            Return Displays(sAddress)
        End SyncLock
    End Function

    ''' <summary>
    ''' Acts on a message of these decoders; other messages (RTCP, plain MGCP notification requests
    ''' and responses, those of other decoders) change nothing here.
    ''' </summary>
    Private Sub ProcessDecoderMessage(oMessage As DecodedMessageClass)
        Dim bDone As Boolean = False
        ProcessH323(oMessage, bDone)
        If bDone Then
        ElseIf TypeOf oMessage Is MiNETModule.MitelCallInfoDataMessageClass OrElse TypeOf oMessage Is MiNETModule.MitelCallStateDataMessageClass Then
            ProcessMiNETCallState(oMessage)
        ElseIf TypeOf oMessage Is MiNETModule.MitelMinetDisplayUpdate Then
            Dim oUpdate = CType(oMessage, MiNETModule.MitelMinetDisplayUpdate)
            Dim oDisplay As VT100DisplayEmulator = Display(oMessage.DestinationAddress)
            oDisplay.SetCursor(oUpdate.XPos, oUpdate.YPos)
            oDisplay.Write(oUpdate.Message)
        ElseIf TypeOf oMessage Is MiNETModule.MitelMinetOpenTXStream Then
            ' The handset sends its audio to this address: RTP sent there is this party's.
            Dim oOpen = CType(oMessage, MiNETModule.MitelMinetOpenTXStream)
            Dim oParty As CallPartyClass = EndpointParty(oMessage.DestinationAddress)
            If oParty IsNot Nothing Then oParty.RXAudioAddressAdd(oOpen.IPAddress, oOpen.Port)
        ElseIf TypeOf oMessage Is MiNETModule.MitelMinetCloseTXStream Then
            Dim oParty As CallPartyClass = EndpointParty(oMessage.DestinationAddress)
            If oParty IsNot Nothing Then oParty.RXAudioAddressClear()
        ElseIf TypeOf oMessage Is ShoretelCallSetupMessageClass Then
            Dim oSetup = CType(oMessage, ShoretelCallSetupMessageClass)
            If oSetup.CallID.Length > 0 Then StartCall(oSetup.CallID, oSetup.CallerPhone, oSetup.CallerName, oSetup.DestinationPhone, oSetup.DestinationName)
        ElseIf TypeOf oMessage Is ShoretelNameResolutionMessageClass Then
            Dim oName = CType(oMessage, ShoretelNameResolutionMessageClass)
            Dim oParty As CallPartyClass = oCalls.FindCallPartyByPhoneNumber(oName.PhoneNumber)
            If oParty IsNot Nothing AndAlso oParty.Name.Length = 0 Then oParty.Name = oName.Name
        ElseIf TypeOf oMessage Is ShoretelHttpModule.ShoretelHttpCallInfoMessageClass Then
            Dim oInfo = CType(oMessage, ShoretelHttpModule.ShoretelHttpCallInfoMessageClass)
            StartCall(oInfo.CallID, oInfo.CallerNumber, oInfo.CallerName, oInfo.CalledNumber, oInfo.CalledName)
        ElseIf TypeOf oMessage Is ShoretelHttpModule.ShoretelHttpCallEndMessageClass Then
            oCalls.RemoveByCallID(CType(oMessage, ShoretelHttpModule.ShoretelHttpCallEndMessageClass).CallID)
        ElseIf TypeOf oMessage Is MGCPCreateConnectionMessageClass OrElse TypeOf oMessage Is MGCPModifyConnectionMessageClass OrElse TypeOf oMessage Is MGCPDeleteConnectionMessageClass OrElse TypeOf oMessage Is MGCPPanasonicNotificationRequestMessageClass Then
            ProcessMGCP(oMessage)
        End If
    End Sub

    ''' <summary>
    ''' H.323 (Q.931, H.225, RAS) and Megaco, in PacketProcessorClass.H323.vb: the TPKT and RAS
    ''' decoders, and what their messages do (bDone set for a message of theirs).
    ''' </summary>
    Partial Private Sub DecodeH323(oPacket As TransportPacket, ByRef oMessage As DecodedMessageClass)
    End Sub
    Partial Private Sub ProcessH323(oMessage As DecodedMessageClass, ByRef bDone As Boolean)
    End Sub

    ''' <summary>
    ''' A handset's directory number alerted or dialling starts its call ("MiNET:" and the number),
    ''' with the far party's number and name; established answers it and idle ends it.
    ''' </summary>
    Private Sub ProcessMiNETCallState(oMessage As DecodedMessageClass)
        Dim sNumber As String, eState As MiNETModule.eCallState, sOtherNumber As String = Nothing, sOtherName As String = Nothing
        If TypeOf oMessage Is MiNETModule.MitelCallInfoDataMessageClass Then
            Dim oInfo = CType(oMessage, MiNETModule.MitelCallInfoDataMessageClass)
            sNumber = oInfo.DirectoryNumber : eState = oInfo.CallState : sOtherNumber = oInfo.Number : sOtherName = oInfo.Name
        Else
            Dim oState = CType(oMessage, MiNETModule.MitelCallStateDataMessageClass)
            sNumber = oState.DirectoryNumber : eState = oState.CallState
        End If
        Dim sCallID As String = "MiNET:" & sNumber
        Select Case eState
            Case MiNETModule.eCallState.RECEIVED_CALL_STATE
                SetEndpoint(StartCall(sCallID, sOtherNumber, sOtherName, sNumber, Nothing).Destination, oMessage.DestinationAddress)
            Case MiNETModule.eCallState.ORIGINATED_CALL_STATE, MiNETModule.eCallState.DELIVERED_CALL_STATE
                SetEndpoint(StartCall(sCallID, sNumber, Nothing, sOtherNumber, sOtherName).Caller, oMessage.DestinationAddress)
            Case MiNETModule.eCallState.ESTABLISHED_CALL_STATE
                Dim oCall As CallClass = oCalls.GetCallByID(sCallID)
                If oCall IsNot Nothing AndAlso oCall.ConnectedDateTimeUTC = Date.MinValue Then oCall.ConnectedDateTimeUTC = Date.UtcNow
            Case MiNETModule.eCallState.IDLE_CALL_STATE
                oCalls.RemoveByCallID(sCallID)
        End Select
    End Sub

    ''' <summary>
    ''' A connection created or modified on an endpoint joins its call (the MGCP call identifier):
    ''' the endpoint is the caller, and the far end's description is where the endpoint's audio goes.
    ''' Deleting the connection, or a Panasonic hang-up, ends the call.
    ''' </summary>
    Private Sub ProcessMGCP(oMessage As DecodedMessageClass)
        Dim sCallID As String = Nothing, oDescription As SIPSessionDescriptionClass = Nothing
        If TypeOf oMessage Is MGCPCreateConnectionMessageClass Then
            With CType(oMessage, MGCPCreateConnectionMessageClass) : sCallID = .CallID : oDescription = .SipSessionDescription : End With
        ElseIf TypeOf oMessage Is MGCPModifyConnectionMessageClass Then
            With CType(oMessage, MGCPModifyConnectionMessageClass) : sCallID = .CallID : oDescription = .SipSessionDescription : End With
        ElseIf TypeOf oMessage Is MGCPDeleteConnectionMessageClass Then
            oCalls.RemoveByCallID("MGCP:" & CType(oMessage, MGCPDeleteConnectionMessageClass).CallID)
            Exit Sub
        ElseIf TypeOf oMessage Is MGCPPanasonicNotificationRequestMessageClass Then
            If CType(oMessage, MGCPPanasonicNotificationRequestMessageClass).IsHangup Then
                Dim oParty As CallPartyClass = EndpointParty(oMessage.DestinationAddress)
                If oParty IsNot Nothing Then oCalls.RemoveByCallID(oParty.Parent.CallID)
            End If
            Exit Sub
        End If
        If String.IsNullOrEmpty(sCallID) Then Exit Sub
        Dim oNewCall As CallClass = StartCall("MGCP:" & sCallID, Nothing, Nothing, Nothing, Nothing)
        SetEndpoint(oNewCall.Caller, oMessage.DestinationAddress)
        If oDescription IsNot Nothing Then oNewCall.Caller.RXAudioAddressAdd(oDescription.RXAudioAddress, oDescription.RXAudioPort)
    End Sub

End Class
