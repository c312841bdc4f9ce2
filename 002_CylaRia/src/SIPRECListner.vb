Imports App.Text

''' <summary>
''' Answers SIP requests that arrive at a recording endpoint and keeps the shared call list in step
''' with them. ProcessIncomingMessage is the entry point. It dispatches by message type and sends
''' every reply through the caller-supplied SendData delegate. INVITEs go to the first handler whose
''' matcher accepts them, tried in the order MatchesSonusINVITEMessage, MatchesCiscoINVITEMessage,
''' MatchesBroadsoftINVITEMessage, MatchesGenericINVITEMessage. Each handler looks the call up in
''' the first adapter's oPacketProcessor.oCalls, builds a CallClass with ports from
''' NextAvailableLocalRTPPort on a first INVITE, and answers 200 OK with a built SDP body. INFO,
''' UPDATE and BYE act only on calls already listed, and BYE reconciles the parties with
''' oTAPIListner before removing the call.
''' </summary>
Public Class SIPRECListner

    ''' <summary>
    ''' Read-only view of miSIPRECPort. It is Overridable, so a derived listener can report its own
    ''' value. The handlers below never read it: they take the port for Contact from each request's
    ''' DestinationPort.
    ''' </summary>
    Public Overridable ReadOnly Property Port As Integer
        Get
            Return miSIPRECPort
        End Get
    End Property
    ''' <summary>
    ''' Backing value for Port. It starts at 0 and no member shown here assigns it, so Port reports
    ''' 0 unless a derived class overrides the property.
    ''' </summary>
    Private miSIPRECPort As Integer = 0

    ''' <summary>
    ''' Transport callback that puts a finished reply on the wire. Every handler builds the SIP text
    ''' as a String, encodes it with UTF8.GetBytes and calls this only after a Nothing check.
    ''' Passing Nothing therefore lets the handlers do all their call-list work while sending
    ''' nothing.
    ''' </summary>
    Public Delegate Sub SendData(Data As Byte())

    ''' <summary>
    ''' Single entry point for one decoded SIP message. INVITE is delegated to a handler. INFO,
    ''' UPDATE and BYE work only on a call already in oCalls and answer an unknown Call-ID with a
    ''' reply headed by CachedString326. OPTIONS is answered without any call lookup, and ACK is
    ''' only logged. eReceivedProtocol matters only for the Contact URI. ByRef is not used to hand
    ''' anything back: the parameter is only read.
    ''' </summary>
    Public Shared Sub ProcessIncomingMessage(ByRef oDecodedMessage As DecodedMessageClass,
                                             eReceivedProtocol As System.Net.Sockets.ProtocolType,
                                             fSendData As SendData)

        ' Any exception from header access, XML parsing or the send callback is caught at the
        ' bottom and logged with its stack trace. If the throw happens before a branch's
        ' fdSendData call, the peer gets no reply for that message.
        Try

            ' A null message is dropped before the adapter check, so it leaves no log entry at
            ' all.
            If oDecodedMessage Is Nothing Then Exit Sub
            ' The adapter count must be exactly one. Zero adapters and two or more adapters both
            ' log CachedString324 and return without replying, because every lookup and removal
            ' here goes through Adapters.Item(0).
            If oEthernetMonitor.Adapters.Count <> 1 Then
                hLog.LogNormal(StringTable.CachedString324())
                Exit Sub
            End If
            ' All call state used by this class lives in this adapter's oPacketProcessor.oCalls.
            ' The INVITE handlers fetch the same Item(0) themselves instead of receiving it from
            ' here, and they accept more than one adapter.
            Dim oEthernetMonitorAdapter As EthernetMonitorAdapter = oEthernetMonitor.Adapters.Item(0)

            ' Matchers are tried in a fixed order and the first True wins.
            ' MatchesGenericINVITEMessage accepts any non-null message, so it must stay last or it
            ' would shadow the others. A message with both a Supported header containing siprec
            ' and a broadsoftMsgContent XML body goes to ProcessCiscoINVITEMessage, because that
            ' test comes first.
            If TypeOf oDecodedMessage Is SipINVITEMessageClass Then
                Dim oSipINVITEMessage As SipINVITEMessageClass = DirectCast(oDecodedMessage, SipINVITEMessageClass)
                If MatchesSonusINVITEMessage(oSipINVITEMessage) Then
                    ProcessSonusINVITEMessage(oSipINVITEMessage, eReceivedProtocol, fSendData)
                ElseIf MatchesCiscoINVITEMessage(oSipINVITEMessage) Then
                    ProcessCiscoINVITEMessage(oSipINVITEMessage, eReceivedProtocol, fSendData)
                ElseIf MatchesBroadsoftINVITEMessage(oSipINVITEMessage) Then
                    ProcessBroadsoftINVITEMessage(oSipINVITEMessage, eReceivedProtocol, fSendData)
                ElseIf MatchesGenericINVITEMessage(oSipINVITEMessage) Then
                    ProcessGenericINVITEMessage(oSipINVITEMessage, eReceivedProtocol, fSendData)
                Else
                    'This is not a recognised SIPREC INVITE message type
                    Dim sResponse As String
                    ' Rejection reply: CachedString300 supplies the start of the message. Via,
                    ' From, To, Call-ID and CSeq are copied verbatim from the request so the
                    ' sender can match the reply to its transaction. The body-less tail comes from
                    ' CachedString225 and CachedString301, followed by the blank line that ends
                    ' the headers.
                    sResponse = StringTable.CachedString300() &
                                "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                    ' The bytes are handed to the transport as UTF-8. The header values were
                    ' echoed as decoded, so any non-ASCII characters in them keep their UTF-8
                    ' form.
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                End If
                ' Leaving here keeps the INVITE path out of the per-method branches below. Each
                ' INVITE handler has already sent its own reply, or logged why it did not.
                Exit Sub

            ElseIf TypeOf oDecodedMessage Is SipINFOMessageClass Then

                ' INFO handling: an unknown Call-ID gets the CachedString326 reply. On a known
                ' call both parties' activity times are refreshed. Only an INFO whose Content-Type
                ' equals application/media_control+xml sets KeepRecording and gets a 200 OK; any
                ' other INFO on a known call gets no reply from this branch.
                Dim oSipINFOMessage As SipINFOMessageClass
                oSipINFOMessage = DirectCast(oDecodedMessage, SipINFOMessageClass)

                Dim oExistingCall As CallClass = Nothing
                ' The lookup uses the Call-ID carried by the INFO. A call stored under a different
                ' CallID value is treated as unknown even if it belongs to the same session.
                oExistingCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSipINFOMessage.CallID)

                If oExistingCall Is Nothing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINFOMessage.CallID & StringTable.CachedString325())

                    Dim sResponse As String
                    ' Reply for an unknown call. The status comes from CachedString326 and the
                    ' request's five dialog headers are echoed back. To gets no tag because there
                    ' is no CallClass to supply a UniqueID.
                    sResponse = StringTable.CachedString326() &
                                "Via:" & " "c & oSipINFOMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINFOMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINFOMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSipINFOMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINFOMessage.Headers.Value("CSeq") & vbCrLf
                    ' Contact points back at oMachineMonitor.SIPRECEndpointIPAddress on the port
                    ' the request was sent to. A request received over TCP gets a URI like
                    ' <sip:host:5060;transport=tcp>; UDP or any other protocol gets the bare
                    ' <sip:host:5060>. The same two-way choice recurs in every reply below.
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINFOMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINFOMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If
                    sResponse = sResponse &
                                "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                    ' The branch ends after logging: nothing is added to oCalls for an INFO that
                    ' matches no call.
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINFOMessage.CallID & StringTable.CachedString327())
                Else

                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oExistingCall.CallID & """ - Processing INFO message.")
                    ' Both parties' LastActivityUTC are stamped before the Content-Type check.
                    ' Every INFO on a known call therefore counts as activity, whether or not it
                    ' is answered.
                    oExistingCall.Caller.LastActivityUTC = DateTime.UtcNow
                    oExistingCall.Destination.LastActivityUTC = DateTime.UtcNow

                    ' The Content-Type value must equal application/media_control+xml as a whole
                    ' string. A value carrying extra parameters after the type does not match and
                    ' leaves the INFO unanswered. Contains is checked first so a missing header is
                    ' never read.
                    If oSipINFOMessage.Headers.Contains("Content-Type") AndAlso oSipINFOMessage.Headers.Value("Content-Type") = "application/media_control+xml" Then
                        hLog.LogDebug(StringTable.CachedString331())
                        ' KeepRecording is set True here. The shown code sets it False in only two
                        ' places: the always-pause-resume case of ProcessBroadsoftINVITEMessage
                        ' and the duplicate-leg case of ProcessCiscoINVITEMessage.
                        oExistingCall.KeepRecording = True

                        Dim sResponse As String
                        ' To gets ;tag= with the call's UniqueID. That is the same value the
                        ' INVITE answer used for this CallClass, so replies inside the dialog keep
                        ' one local tag.
                        sResponse = "SIP/2.0 200 OK" & vbCrLf &
                                    "Via:" & " "c & oSipINFOMessage.Headers.Value("Via") & vbCrLf &
                                    "From:" & " "c & oSipINFOMessage.Headers.Value("From") & vbCrLf &
                                    "To:" & " "c & oSipINFOMessage.Headers.Value("To") & ";tag=" & oExistingCall.UniqueID & vbCrLf &
                                    "Call-ID:" & " "c & oSipINFOMessage.Headers.Value("Call-ID") & vbCrLf &
                                    "CSeq:" & " "c & oSipINFOMessage.Headers.Value("CSeq") & vbCrLf
                        If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                            sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINFOMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                        Else
                            sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINFOMessage.DestinationPort.ToString & ">" & vbCrLf
                        End If
                        ' This success reply ends with CachedString225 and CachedString301 after
                        ' the disposition header. The UPDATE success reply ends with
                        ' CachedString226 instead.
                        sResponse = sResponse &
                                    "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                                    StringTable.CachedString225() &
                                    StringTable.CachedString301() &
                                    vbCrLf
                        ' The reply is sent only in the media_control case. The debug log after it
                        ' is also skipped for other INFO content.
                        If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINFOMessage.CallID & StringTable.CachedString332())
                    End If

                End If

            ElseIf TypeOf oDecodedMessage Is SipUPDATEMessageClass Then

                ' UPDATE behaves like INFO for an unknown Call-ID. On a known call it always
                ' answers 200 OK, and it can then change the destination number from an attached
                ' broadsoft-acd-info XML part.
                Dim oSIPUPDATEMessage As SipUPDATEMessageClass
                oSIPUPDATEMessage = DirectCast(oDecodedMessage, SipUPDATEMessageClass)

                Dim oExistingCall As CallClass = Nothing
                oExistingCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSIPUPDATEMessage.CallID)

                If oExistingCall Is Nothing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPUPDATEMessage.CallID & """ - SIP message type is UPDATE but there is no existing call to match to.")
                    Dim sResponse As String
                    sResponse = StringTable.CachedString326() &
                                "Via:" & " "c & oSIPUPDATEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSIPUPDATEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSIPUPDATEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSIPUPDATEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSIPUPDATEMessage.Headers.Value("CSeq") & vbCrLf
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPUPDATEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPUPDATEMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If
                    sResponse = sResponse &
                                "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                    ' As with INFO, an UPDATE for an unknown call changes nothing in oCalls and
                    ' only sends the rejection.
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPUPDATEMessage.CallID & StringTable.CachedString327())
                Else

                    ' Activity is refreshed before the reply is built, so an exception later in
                    ' this branch still leaves the timestamps updated.
                    oExistingCall.Caller.LastActivityUTC = DateTime.UtcNow
                    oExistingCall.Destination.LastActivityUTC = DateTime.UtcNow
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oExistingCall.CallID & """ - SIP message type is UPDATE.")

                    Dim sResponse As String
                    sResponse = "SIP/2.0 200 OK" & vbCrLf &
                                "Via:" & " "c & oSIPUPDATEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSIPUPDATEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSIPUPDATEMessage.Headers.Value("To") & ";tag=" & oExistingCall.UniqueID & vbCrLf &
                                "Call-ID:" & " "c & oSIPUPDATEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSIPUPDATEMessage.Headers.Value("CSeq") & vbCrLf
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPUPDATEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPUPDATEMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If
                    ' The success reply closes with CachedString226 rather than CachedString301.
                    ' CachedString226 is the same tail the BYE success reply uses.
                    sResponse = sResponse &
                                "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString226() &
                                vbCrLf
                    ' The 200 OK goes out before the XML part is parsed. A body that makes LoadXML
                    ' throw still leaves the peer answered, and the exception is only logged by
                    ' the outer Catch.
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPUPDATEMessage.CallID & StringTable.CachedString335())

                    ' The section must match both the application/xml type and the
                    ' broadsoft-acd-info key. Item is still checked for Nothing before its body is
                    ' used.
                    If oSIPUPDATEMessage.ContentSections.Contains("application/xml", "broadsoft-acd-info") Then
                        Dim oContentSection As SIPContentSection = oSIPUPDATEMessage.ContentSections.Item("application/xml", "broadsoft-acd-info")
                        If Not oContentSection Is Nothing Then

                            Dim oBroadsoftXMLDocument As New BroadsoftXMLDocumentClass
                            oBroadsoftXMLDocument.LoadXML(oContentSection.Body)

                            Dim sPhoneNumber As String
                            ' The destination number is replaced only by a non-empty
                            ' RedirectedToPartyPhoneNumber. Example: after a redirect the
                            ' destination can change from 2001 to 2005, while a later UPDATE whose
                            ' XML has an empty or missing redirect keeps 2005.
                            sPhoneNumber = oBroadsoftXMLDocument.RedirectedToPartyPhoneNumber
                            If Not sPhoneNumber Is Nothing AndAlso sPhoneNumber.Length > 0 Then
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPUPDATEMessage.CallID & """ - Identified ""redirectedToParty-phoneNumber"" """ & sPhoneNumber & """ from XML.")
                                oExistingCall.Destination.Phonenumber = sPhoneNumber
                            End If

                        End If
                    End If

                End If

            ElseIf TypeOf oDecodedMessage Is SipBYEMessageClass Then

                Dim oSIPBYEMessage As SipBYEMessageClass
                oSIPBYEMessage = DirectCast(oDecodedMessage, SipBYEMessageClass)
                Dim nNextAvailableLocalRTPPort As Integer = NextAvailableLocalRTPPort
                Dim oExistingCall As CallClass = Nothing

                ' A BYE for an unknown Call-ID gets the same CachedString326 reply as INFO and
                ' UPDATE and leaves oCalls unchanged.
                oExistingCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSIPBYEMessage.CallID)
                If oExistingCall Is Nothing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString336())

                    Dim sResponse As String
                    sResponse = StringTable.CachedString326() &
                                "Via:" & " "c & oSIPBYEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSIPBYEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSIPBYEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSIPBYEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSIPBYEMessage.Headers.Value("CSeq") & vbCrLf
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPBYEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPBYEMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If
                    sResponse = sResponse &
                                "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString327())

                Else
                    Dim sResponse As String
                    ' The BYE success reply echoes To without adding a tag and carries no
                    ' Content-Disposition, unlike the INFO and UPDATE success replies.
                    sResponse = "SIP/2.0 200 OK" & vbCrLf &
                                "Via:" & " "c & oSIPBYEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSIPBYEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSIPBYEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSIPBYEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSIPBYEMessage.Headers.Value("CSeq") & vbCrLf
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPBYEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        sResponse = sResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSIPBYEMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If
                    sResponse = sResponse &
                                StringTable.CachedString226() &
                                vbCrLf
                    ' The reply is sent before the TAPI reconciliation and removal below. A
                    ' failure there does not stop the peer from being answered, but a throw would
                    ' skip RemoveByCallID and leave the call in oCalls.
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sResponse))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString337())

                    ' TAPI details are looked up first by the call's caller number and, only if
                    ' that finds nothing, by its destination number. A hit whose numbers are the
                    ' call's numbers crossed over reverses the call's parties. Either way, the
                    ' TAPI entry is then removed under the number it was found by.
                    Dim oTAPIDeviceConnectedDetails As TAPIListnerClass.TAPIDeviceConnectedDetails = Nothing
                    If Not oTAPIListner Is Nothing Then
                        ' GetTAPIDeviceConnectedDetails is keyed by a phone number. If
                        ' Caller.Phonenumber was never filled, this lookup uses whatever CallClass
                        ' holds by default.
                        oTAPIDeviceConnectedDetails = oTAPIListner.GetTAPIDeviceConnectedDetails(oExistingCall.Caller.Phonenumber)
                        If Not oTAPIDeviceConnectedDetails Is Nothing Then
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - tapi.ConnectedDevice given is not null. ")
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - Setting tapi.ConnectedDevice.CallerPhonenumber to """ & oTAPIDeviceConnectedDetails.CallerPhonenumber & StringTable.CachedString59())
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - Setting tapi.ConnectedDevice.DestinationPhonenumber to """ & oTAPIDeviceConnectedDetails.DestinationPhonenumber & StringTable.CachedString59())

                            ' The caller number is saved before ReverseCallerAndDestinationParties
                            ' may run. After a swap, Caller.Phonenumber holds the other party's
                            ' number, and removing under it would target a different TAPI entry.
                            Dim sCallerPhonenumber As String = oExistingCall.Caller.Phonenumber
                            ' Both numbers must be crossed for a swap. Example: the call has
                            ' caller 1001 and destination 2002, and TAPI has caller 2002 and
                            ' destination 1001. Both tests pass, so the call becomes caller 2002,
                            ' destination 1001, and the entry is removed under the saved 1001.
                            ' With TAPI caller 2002 and destination 3003, only one side matches
                            ' and nothing is swapped.
                            If oExistingCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails.DestinationPhonenumber AndAlso oExistingCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails.CallerPhonenumber Then
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString341() & oExistingCall.Caller.Phonenumber & StringTable.CachedString59())
                                oExistingCall.ReverseCallerAndDestinationParties()
                            Else
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString342() & oExistingCall.Caller.Phonenumber & StringTable.CachedString59())
                            End If
                            ' Removal happens whether or not the parties were swapped, so a
                            ' matched TAPI entry never outlives the call's BYE.
                            oTAPIListner.RemoveCallFromTAPIDeviceConnectedDetails(sCallerPhonenumber)
                        Else
                            ' The fallback search by destination number applies the same
                            ' crossed-numbers test from the other side. It removes the entry under
                            ' the pre-swap destination number saved just below.
                            oTAPIDeviceConnectedDetails = oTAPIListner.GetTAPIDeviceConnectedDetails(oExistingCall.Destination.Phonenumber)
                            If Not oTAPIDeviceConnectedDetails Is Nothing Then
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - tapi.ConnectedDevice given is not null. ")
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - Setting tapi.ConnectedDevice.CallerPhonenumber to """ & oTAPIDeviceConnectedDetails.CallerPhonenumber & StringTable.CachedString59())
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - Setting tapi.ConnectedDevice.DestinationPhonenumber to """ & oTAPIDeviceConnectedDetails.DestinationPhonenumber & StringTable.CachedString59())

                                Dim sDestinationPhonenumber As String = oExistingCall.Destination.Phonenumber
                                If oExistingCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails.CallerPhonenumber AndAlso oExistingCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails.DestinationPhonenumber Then
                                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString343() & oExistingCall.Destination.Phonenumber & StringTable.CachedString59())
                                    oExistingCall.ReverseCallerAndDestinationParties()
                                Else
                                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString344() & oExistingCall.Destination.Phonenumber & StringTable.CachedString59())
                                End If
                                oTAPIListner.RemoveCallFromTAPIDeviceConnectedDetails(sDestinationPhonenumber)
                            Else
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - tapi.ConnectedDevice given is NULL. ")
                            End If
                        End If
                    Else
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - tapi.ConnectedDevice given is NULL. ")
                    End If

                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & StringTable.CachedString346())
                    ' Removal from oCalls is the last step, after any party swap, so the call
                    ' leaves the list in its final orientation. Any later message with this
                    ' Call-ID is then treated as unknown.
                    oEthernetMonitorAdapter.oPacketProcessor.oCalls.RemoveByCallID(oSIPBYEMessage.CallID)
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSIPBYEMessage.CallID & """ - Cleared call from listners.")
                End If


            ElseIf TypeOf oDecodedMessage Is SipOPTIONSMessageClass Then
                ' OPTIONS is answered 200 OK without any call lookup, so it succeeds even when
                ' oCalls is empty. The header prefixes here come from CachedString348 to
                ' CachedString352, not from the literal names used elsewhere.
                Dim oSipOPTIONSMessage As SipOPTIONSMessageClass
                oSipOPTIONSMessage = DirectCast(oDecodedMessage, SipOPTIONSMessageClass)

                Dim sSIPRECResponse As String
                sSIPRECResponse = "SIP/2.0 200 OK" & vbCrLf &
                                StringTable.CachedString348() & oSipOPTIONSMessage.Headers.Value("Via") & vbCrLf &
                                StringTable.CachedString349() & oSipOPTIONSMessage.Headers.Value("From") & vbCrLf &
                                StringTable.CachedString350() & oSipOPTIONSMessage.Headers.Value("To") & vbCrLf &
                                StringTable.CachedString351() & oSipOPTIONSMessage.Headers.Value("Call-ID") & vbCrLf &
                                StringTable.CachedString352() & oSipOPTIONSMessage.Headers.Value("CSeq") & vbCrLf
                If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                    ' Contact follows the same transport rule as the other replies, using the port
                    ' the OPTIONS was addressed to.
                    sSIPRECResponse = sSIPRECResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipOPTIONSMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                Else
                    sSIPRECResponse = sSIPRECResponse & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipOPTIONSMessage.DestinationPort.ToString & ">" & vbCrLf
                End If
                ' User-Agent reports gClientSoftwareVersion. Date is formatted with the invariant
                ' culture, so its digits and separators do not depend on the machine's regional
                ' settings, and the literal UTC follows the formatted offset. No
                ' Content-Disposition is sent for OPTIONS.
                sSIPRECResponse = sSIPRECResponse &
                                "User-Agent:" & " "c & gClientSoftwareVersion & vbCrLf &
                                "Date:" & " "c & DateTime.UtcNow.ToString("yyyy-MM-dd\THH:mm:ss.fffffffzzz", System.Globalization.CultureInfo.InvariantCulture) & " " & "UTC" & vbCrLf &
                                StringTable.CachedString301() &
                                vbCrLf
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sSIPRECResponse))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipOPTIONSMessage.CallID & """ - Sent 'OK' response to 'OPTIONS' message.")
                Exit Sub
            ElseIf TypeOf oDecodedMessage Is SipACKMessageClass Then
                Dim oSipACKMessage As SipACKMessageClass
                oSipACKMessage = DirectCast(oDecodedMessage, SipACKMessageClass)
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipACKMessage.CallID & """ - Ignoring ACK message.")
            End If

        Catch exp As Exception
            ' Failures from any branch end here. The branch that threw may already have sent its
            ' reply.
            hLog.LogNormal(StringTable.CachedString359() & exp.Message & ": " & exp.StackTrace & StringTable.CachedString59())
        End Try

    End Sub

    ''' <summary>
    ''' True when the message has an application/xml content section whose body contains the literal
    ''' &lt;broadsoftMsgContent xmlns=" text. This is a substring search, not an XML parse: a
    ''' different quote character or another attribute before xmlns makes it fail. AndAlso
    ''' short-circuits, so a missing ContentSections returns False instead of throwing.
    ''' </summary>
    Public Shared Function MatchesBroadsoftINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass) As Boolean
        If oSipINVITEMessage Is Nothing Then Return False
        If Not oSipINVITEMessage.ContentSections Is Nothing _
            AndAlso
            oSipINVITEMessage.ContentSections.Contains("application/xml") _
            AndAlso
            oSipINVITEMessage.ContentSections.Item("application/xml").Body.Contains("<broadsoftMsgContent xmlns=""") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Handles INVITEs accepted by MatchesBroadsoftINVITEMessage. A Call-ID not yet in oCalls is a
    ''' new recording: two local ports are taken, one per party, and offered in a two-stream SDP. A
    ''' CallClass marked SIPREC is then filled from the broadsoft-acd-info XML and added. A known
    ''' Call-ID is a re-INVITE that can pause or resume recording and is answered on the ports
    ''' stored at creation.
    ''' </summary>
    Public Shared Sub ProcessBroadsoftINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass,
                                                 eReceivedProtocol As System.Net.Sockets.ProtocolType,
                                                 fSendData As SendData)
        Dim oCall As CallClass = Nothing

        Try
            If oSipINVITEMessage Is Nothing Then Exit Sub
            ' The match test is repeated here. A direct call with a non-matching message therefore
            ' logs and returns without touching oCalls.
            If oSipINVITEMessage.ContentSections Is Nothing OrElse Not oSipINVITEMessage.ContentSections.Contains("application/xml") OrElse Not oSipINVITEMessage.ContentSections.Item("application/xml").Body.Contains("<broadsoftMsgContent xmlns=""") Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Message is not a recognised Broadsoft message.")
                Exit Sub
            End If

            ' Unlike ProcessIncomingMessage, this accepts any number of adapters above zero and
            ' uses Item(0). Only a missing monitor or an empty adapter list stops it.
            If oEthernetMonitor Is Nothing OrElse oEthernetMonitor.Adapters.Count = 0 Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString184())
                Exit Sub
            End If

            Dim oEthernetMonitorAdapter As EthernetMonitorAdapter = oEthernetMonitor.Adapters.Item(0)

            oCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSipINVITEMessage.CallID)
            If oCall Is Nothing Then

                ' The CallClass is created before the reply is built because the To tag needs its
                ' UniqueID. The object is added to oCalls only after the reply has been sent and
                ' its fields filled.
                oCall = New CallClass
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString261())

                ' Port A is the caller leg and port B the destination leg. Each read of
                ' NextAvailableLocalRTPPort is used as that leg's port. The same two values go
                ' into the SDP and into the RXAudioAddressAdd calls below, so the offered ports
                ' and the registered ports must stay in step.
                Dim nNextAvailableLocalRTPPortA As Integer = NextAvailableLocalRTPPort
                Dim nNextAvailableLocalRTPPortB As Integer = NextAvailableLocalRTPPort

                ' SIPRECEndpointIPAddress is used for the origin and connection lines and for
                ' Contact, so one address is advertised for both signalling and media.
                Dim AudioAddress As String = oMachineMonitor.SIPRECEndpointIPAddress

                Dim sReply As String
                sReply = String.Empty
                sReply = sReply & StringTable.CachedString192()
                sReply = sReply & StringTable.CachedString193() & AudioAddress & vbCrLf
                ' The session name is a single dash. The connection line is written as IN IP4, so
                ' it is only consistent when the endpoint address is IPv4.
                sReply = sReply & "s" & "=" & "-" & vbCrLf
                sReply = sReply & "c" & "=" & "IN IP4" & " " & AudioAddress & vbCrLf
                sReply = sReply & StringTable.CachedString196()
                ' Each stream's m= line uses the suffix CachedString262 when the offer reports
                ' UsingRFC2833 and CachedString263 otherwise. The CachedString207/208 pair is
                ' added only in the first case, so the answer follows the offer's flag for both
                ' streams.
                If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                    sReply = sReply & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString262()
                Else
                    sReply = sReply & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString263()
                End If
                sReply = sReply & StringTable.CachedString202()
                If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                    sReply = sReply & StringTable.CachedString207()
                    sReply = sReply & StringTable.CachedString208()
                End If
                sReply = sReply & StringTable.CachedString209()
                ' CachedString264 is appended between the caller stream block and the destination
                ' stream block. The second block repeats the same construction with port B, and
                ' CachedString265 closes the body.
                sReply = sReply & StringTable.CachedString264()
                If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                    sReply = sReply & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortB.ToString & StringTable.CachedString262()
                Else
                    sReply = sReply & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortB.ToString & StringTable.CachedString263()
                End If
                sReply = sReply & StringTable.CachedString202()
                If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                    sReply = sReply & StringTable.CachedString207()
                    sReply = sReply & StringTable.CachedString208()
                End If
                sReply = sReply & StringTable.CachedString209()
                sReply = sReply & StringTable.CachedString265()

                Dim response As String
                ' To gets ;tag= plus the new call's UniqueID. Later INFO, UPDATE and re-INVITE
                ' replies read UniqueID from the stored CallClass and so repeat this tag.
                response = "SIP/2.0 200 OK" & vbCrLf &
                                "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf &
                                "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
                If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                    response = response &
                               "Contact:" & " <sip:" & AudioAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                Else
                    response = response &
                               "Contact:" & " <sip:" & AudioAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
                End If

                ' Content-Length is the UTF-8 byte count of the SDP, not its character count. An
                ' all-ASCII body of 180 characters gives 180, and each multi-byte character adds
                ' extra bytes. The blank line that follows separates headers from the body.
                response = response &
                           "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                           StringTable.CachedString225() &
                           "Content-Type:" & " " & "application/sdp" & vbCrLf &
                           "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReply).Length.ToString & vbCrLf & vbCrLf &
                           sReply

                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                ' Everything from here on only fills the in-memory call. The peer already has its
                ' answer even if the XML handling below throws.
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString246())

                ' CallID comes from the Call-ID header. Later GetCallByID lookups for INFO,
                ' UPDATE, BYE and re-INVITE must match this value.
                oCall.StartDateTimeUTC = DateTime.UtcNow
                oCall.CallID = oSipINVITEMessage.Headers.Value("Call-ID")

                ' The parties' IP and MAC fields are blanked. The parties are described only
                ' through the RX addresses and ports added next.
                oCall.Destination.IPAddress = String.Empty
                oCall.Caller.IPAddress = String.Empty
                oCall.Caller.MACAddress = String.Empty

                ' Each party gets the endpoint address with its own port. When the local machine
                ' address differs from the endpoint address, each party also gets the local
                ' address with the same port. If the two addresses are equal, each party ends with
                ' one entry; if they differ, with two entries sharing that party's port.
                oCall.Caller.RXAudioAddressAdd(AudioAddress, nNextAvailableLocalRTPPortA)
                oCall.Destination.RXAudioAddressAdd(AudioAddress, nNextAvailableLocalRTPPortB)
                If AudioAddress <> oMachineMonitor.LocalMachineIPAddress Then
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortB)
                End If

                ' UsingRFC2833 is set True for every new call from this handler, independent of
                ' the offer flag that shaped the SDP.
                oCall.UsingRFC2833 = True

                oCall.Destination.MACAddress = String.Empty

                oCall.DiversionName = String.Empty
                oCall.DiversionPhonenumber = String.Empty
                oCall.DiversionReason = String.Empty

                oCall.Caller.LastActivityUTC = DateTime.UtcNow
                oCall.Destination.LastActivityUTC = DateTime.UtcNow
                ' SignallingProtocol is SIPREC here. The Generic, Cisco and Sonus handlers mark
                ' their calls as SIP.
                oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIPREC

                oCall.TelephonyPlatform = StringTable.CachedString267()

                oCall.Caller.SIPTag = String.Empty

                ' Party numbers come only from the broadsoft-acd-info XML part. When that part is
                ' absent, the numbers keep whatever CallClass starts them at.
                If oSipINVITEMessage.ContentSections.Contains("application/xml", "broadsoft-acd-info") Then
                    Dim oContentSection As SIPContentSection = oSipINVITEMessage.ContentSections.Item("application/xml", "broadsoft-acd-info")
                    If Not oContentSection Is Nothing Then

                        Dim oBroadsoftXMLDocument As BroadsoftXMLDocumentClass = Nothing
                        oBroadsoftXMLDocument = New BroadsoftXMLDocumentClass

                        oBroadsoftXMLDocument.LoadXML(oContentSection.Body)

                        Dim sPhoneNumber As String
                        ' A Nothing value leaves the existing number. An empty string is still
                        ' assigned, unlike in the UPDATE branch.
                        sPhoneNumber = oBroadsoftXMLDocument.CallerPhoneNumber
                        If Not sPhoneNumber Is Nothing Then
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Identified ""callerPhoneNumber"" """ & sPhoneNumber & """ from XML.")
                            oCall.Caller.Phonenumber = sPhoneNumber
                        End If

                        sPhoneNumber = oBroadsoftXMLDocument.DestinationPhoneNumber
                        If Not sPhoneNumber Is Nothing Then
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Identified ""destinationPhoneNumber"" """ & sPhoneNumber & """ from XML.")
                            oCall.Destination.Phonenumber = sPhoneNumber
                        End If

                        ' A recordingType of always leaves KeepRecording untouched, and
                        ' always-pause-resume sets it False. Any other value, including Nothing,
                        ' falls through the Select Case with no change.
                        Dim sRecordingType As String = oBroadsoftXMLDocument.recordingType
                        Select Case sRecordingType
                            Case "always"
                            Case "always-pause-resume"
                                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - The recordingType flag has identified the call as ""always pause resume"".")
                                oCall.KeepRecording = False
                        End Select

                    End If
                End If

                ' ConnectedDateTimeUTC is stamped just before the call joins oCalls.
                ' StartDateTimeUTC was stamped right after sending, so the two differ by the time
                ' spent on the XML.
                oCall.ConnectedDateTimeUTC = DateTime.UtcNow

                ' Adding to oCalls is what lets later INFO, UPDATE, BYE and re-INVITE messages
                ' with this Call-ID find the call.
                If Not oEthernetMonitor Is Nothing Then
                    oEthernetMonitorAdapter.oPacketProcessor.oCalls.Add(oCall)
                End If
                Exit Sub
            Else
                ' Re-INVITE for a known call. Activity is refreshed, a redirected-party number in
                ' the XML updates the destination, and then the offer's SDP attributes choose
                ' between pause and resume.
                oCall.Caller.LastActivityUTC = DateTime.UtcNow
                oCall.Destination.LastActivityUTC = DateTime.UtcNow

                If oSipINVITEMessage.ContentSections.Contains("application/xml", "broadsoft-acd-info") Then
                    Dim oContentSection As SIPContentSection = oSipINVITEMessage.ContentSections.Item("application/xml", "broadsoft-acd-info")
                    If Not oContentSection Is Nothing Then

                        Dim oBroadsoftXMLDocument As BroadsoftXMLDocumentClass
                        oBroadsoftXMLDocument = New BroadsoftXMLDocumentClass

                        oBroadsoftXMLDocument.LoadXML(oContentSection.Body)

                        Dim sPhoneNumber As String
                        ' Here any non-Nothing RedirectedToPartyPhoneNumber replaces the
                        ' destination, including an empty string. The UPDATE branch requires a
                        ' non-empty value.
                        sPhoneNumber = oBroadsoftXMLDocument.RedirectedToPartyPhoneNumber
                        If Not sPhoneNumber Is Nothing Then
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Identified ""redirectedToParty-phoneNumber"" """ & sPhoneNumber & """ from XML.")
                            oCall.Destination.Phonenumber = sPhoneNumber
                        End If

                    End If
                End If

                ' An offer attribute of inactive pauses both streams; failing that, sendonly
                ' resumes them. An offer with neither attribute, or with no session description,
                ' gets no reply from this handler.
                If Not oSipINVITEMessage.SipSessionDescription Is Nothing AndAlso oSipINVITEMessage.SipSessionDescription.Attributes.Contains("inactive") Then

                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Identified flag to Pause recording.")

                    ' Both parties are paused together, and FoundByTXPort is cleared on each as
                    ' part of the pause. The resume branch leaves FoundByTXPort as it is.
                    oCall.Caller.mRTPStreamClass.ChangeRecordingState(RTPStreamClass.enumRecordingState.Paused)
                    oCall.Destination.mRTPStreamClass.ChangeRecordingState(RTPStreamClass.enumRecordingState.Paused)
                    oCall.Caller.FoundByTXPort = False
                    oCall.Destination.FoundByTXPort = False

                    Dim AudioAddress As String = oMachineMonitor.SIPRECEndpointIPAddress
                    Dim sReply As String
                    sReply = String.Empty
                    sReply = sReply & StringTable.CachedString192()
                    sReply = sReply & StringTable.CachedString193() & AudioAddress & vbCrLf
                    sReply = sReply & "s" & "=" & "-" & vbCrLf
                    sReply = sReply & "c" & "=" & "IN IP4" & " " & AudioAddress & vbCrLf
                    sReply = sReply & StringTable.CachedString196()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        ' The answer reuses each party's RXAudioAddressFirstEntryPort, which holds
                        ' the ports allocated when the call was created. No new port is taken.
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Caller.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString262()
                    Else
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Caller.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString263()
                    End If
                    sReply = sReply & StringTable.CachedString202()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & StringTable.CachedString207()
                        sReply = sReply & StringTable.CachedString208()
                    End If
                    ' In the pause answer each stream block ends with CachedString278, where the
                    ' first answer and the resume answer use CachedString209. Apart from that
                    ' string, the pause and resume answers are built the same way.
                    sReply = sReply & StringTable.CachedString278()
                    sReply = sReply & StringTable.CachedString264()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Destination.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString262()
                    Else
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Destination.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString263()
                    End If
                    sReply = sReply & StringTable.CachedString202()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & StringTable.CachedString207()
                        sReply = sReply & StringTable.CachedString208()
                    End If
                    sReply = sReply & StringTable.CachedString278()
                    sReply = sReply & StringTable.CachedString265()

                    Dim response As String
                    response = "SIP/2.0 200 OK" & vbCrLf &
                                    "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                    "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                    "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf &
                                    "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                    "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        response = response &
                                   "Contact:" & " <sip:" & AudioAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        response = response &
                                   "Contact:" & " <sip:" & AudioAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If

                    response = response &
                               "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                               StringTable.CachedString225() &
                               "Content-Type:" & " " & "application/sdp" & vbCrLf &
                               "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReply).Length.ToString & vbCrLf & vbCrLf &
                               sReply

                    ' Only the pause and resume paths send anything, each after changing the
                    ' stream state. The state change therefore holds even if sending fails.
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString279())

                ElseIf Not oSipINVITEMessage.SipSessionDescription Is Nothing AndAlso oSipINVITEMessage.SipSessionDescription.Attributes.Contains("sendonly") Then

                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Identified flag to Resume recording.")

                    ' Resume sets RecordingEnabled before switching both streams back to
                    ' Recording. The answer reuses the creation-time ports and the CachedString209
                    ' endings of the first answer.
                    oCall.RecordingEnabled = True
                    oCall.Caller.mRTPStreamClass.ChangeRecordingState(RTPStreamClass.enumRecordingState.Recording)
                    oCall.Destination.mRTPStreamClass.ChangeRecordingState(RTPStreamClass.enumRecordingState.Recording)

                    Dim AudioAddress As String = oMachineMonitor.SIPRECEndpointIPAddress
                    Dim sReply As String
                    sReply = String.Empty
                    sReply = sReply & StringTable.CachedString192()
                    sReply = sReply & StringTable.CachedString193() & AudioAddress & vbCrLf
                    sReply = sReply & "s" & "=" & "-" & vbCrLf
                    sReply = sReply & "c" & "=" & "IN IP4" & " " & AudioAddress & vbCrLf
                    sReply = sReply & StringTable.CachedString196()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Caller.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString262()
                    Else
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Caller.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString263()
                    End If
                    sReply = sReply & StringTable.CachedString202()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & StringTable.CachedString207()
                        sReply = sReply & StringTable.CachedString208()
                    End If
                    sReply = sReply & StringTable.CachedString209()
                    sReply = sReply & StringTable.CachedString264()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Destination.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString262()
                    Else
                        sReply = sReply & "m" & "=" & "audio" & " " & oCall.Destination.RXAudioAddressFirstEntryPort.ToString & StringTable.CachedString263()
                    End If
                    sReply = sReply & StringTable.CachedString202()
                    If oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                        sReply = sReply & StringTable.CachedString207()
                        sReply = sReply & StringTable.CachedString208()
                    End If
                    sReply = sReply & StringTable.CachedString209()
                    sReply = sReply & StringTable.CachedString265()

                    Dim response As String
                    response = "SIP/2.0 200 OK" & vbCrLf &
                                    "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                    "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                    "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf &
                                    "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                    "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
                    If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                        response = response &
                                   "Contact:" & " <sip:" & AudioAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                    Else
                        response = response &
                                   "Contact:" & " <sip:" & AudioAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
                    End If

                    response = response &
                               "Content-Disposition:" & " " & "session" & ";handling=" & "required" & vbCrLf &
                               StringTable.CachedString225() &
                               "Content-Type:" & " " & "application/sdp" & vbCrLf &
                               "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReply).Length.ToString & vbCrLf & vbCrLf &
                               sReply

                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString279())

                End If

            End If

        Catch exp As Exception
            hLog.LogNormal(StringTable.CachedString282() & exp.Message & ": " & exp.StackTrace & StringTable.CachedString59())
        End Try

    End Sub

    ''' <summary>
    ''' Accepts every non-null INVITE, which makes it the catch-all at the end of the dispatch order
    ''' in ProcessIncomingMessage.
    ''' </summary>
    Public Shared Function MatchesGenericINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass) As Boolean
        If oSipINVITEMessage Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Fallback INVITE handler. A first INVITE creates a call with a single local port bound to the
    ''' destination party only, answers with one audio stream that echoes the offer's first crypto
    ''' attribute, and adds the call to oCalls marked SIP. A re-INVITE answers again on the stored
    ''' port and resets the call's RTP streams and start time.
    ''' </summary>
    Public Shared Sub ProcessGenericINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass,
                                                  eReceivedProtocol As System.Net.Sockets.ProtocolType,
                                                  fSendData As SendData)
        Dim oCall As CallClass = Nothing

        Try

            If oSipINVITEMessage Is Nothing Then Exit Sub

            If oEthernetMonitor Is Nothing OrElse oEthernetMonitor.Adapters.Count = 0 Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString184())
                Exit Sub
            End If
            Dim oEthernetMonitorAdapter As EthernetMonitorAdapter = oEthernetMonitor.Adapters.Item(0)

            oCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSipINVITEMessage.CallID)
            If oCall Is Nothing Then

                oCall = New CallClass
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString283())

                Dim sReplySDP As String
                sReplySDP = String.Empty
                Dim nNextAvailableLocalRTPPortA As Integer = NextAvailableLocalRTPPort

                ' A failure to listen on the port is swallowed without logging. The call is still
                ' answered, with that port in its SDP, and is still added.
                Try
                    oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortA)
                Catch exp As Exception
                End Try

                ' The endpoint and local machine addresses are both added with the same port even
                ' when they are equal. ProcessBroadsoftINVITEMessage adds the local address only
                ' when it differs.
                oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)

                sReplySDP = sReplySDP & StringTable.CachedString192()
                sReplySDP = sReplySDP & StringTable.CachedString193() & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
                sReplySDP = sReplySDP & "s" & "=" & "-" & vbCrLf
                sReplySDP = sReplySDP & "c" & "=" & "IN IP4" & " " & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
                sReplySDP = sReplySDP & StringTable.CachedString196()

                ' The m= suffix depends on two facts about the offer: its UsingRFC2833 flag and
                ' whether it has an attribute under the CachedString284 key (the one parsed into
                ' RXAudioCrypto below). With the flag and without that attribute the suffix is
                ' CachedString285, and with both it is CachedString286. With no SDP, or with
                ' neither, it is CachedString287; with the attribute but without the flag it is
                ' CachedString288.
                If oSipINVITEMessage.SipSessionDescription IsNot Nothing AndAlso oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                    If oSipINVITEMessage.SipSessionDescription.Attributes.FirstItem(StringTable.CachedString284()) Is Nothing Then
                        sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString285()
                    Else
                        sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString286()
                    End If
                ElseIf oSipINVITEMessage.SipSessionDescription Is Nothing OrElse oSipINVITEMessage.SipSessionDescription.Attributes.FirstItem(StringTable.CachedString284()) Is Nothing Then
                    sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString287()
                Else
                    sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString288()
                End If

                sReplySDP = sReplySDP & StringTable.CachedString199()

                ' The CachedString207/208 lines are added only when the offer uses RFC2833,
                ' matching the m= choice above.
                If oSipINVITEMessage.SipSessionDescription IsNot Nothing AndAlso oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                    sReplySDP = sReplySDP & StringTable.CachedString207()
                    sReplySDP = sReplySDP & StringTable.CachedString208()
                End If

                ' Only the first attribute under the CachedString284 key is echoed back as an a=
                ' line and parsed into Destination.RXAudioCrypto. Any further matches are ignored.
                If Not oSipINVITEMessage.SipSessionDescription Is Nothing AndAlso Not oSipINVITEMessage.SipSessionDescription.Attributes Is Nothing Then
                    Dim sMatches() As SIPSDPAttribute
                    sMatches = oSipINVITEMessage.SipSessionDescription.Attributes.Items(StringTable.CachedString284())
                    If sMatches.Length > 0 Then
                        sReplySDP = sReplySDP & "a=" & sMatches(0).Value & vbCrLf
                        oCall.Destination.RXAudioCrypto = SIPSDPAttribute.Crypto.FromAttribute(sMatches(0))
                    End If
                End If

                sReplySDP = sReplySDP & StringTable.CachedString209()

                Dim sReply As String
                sReply = String.Empty
                sReply = sReply & "SIP/2.0 200 OK" & vbCrLf
                sReply = sReply & "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf
                sReply = sReply & "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf
                ' The tag is the new call's UniqueID. The re-INVITE path below reads it from the
                ' stored call, so both answers carry the same tag.
                sReply = sReply & "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf
                sReply = sReply & "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf
                sReply = sReply & "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
                If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                    sReply = sReply & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                Else
                    sReply = sReply & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
                End If
                sReply = sReply & StringTable.CachedString225()
                ' With an empty SDP the headers would end with CachedString226 and a blank line.
                ' Otherwise Content-Type and the UTF-8 byte length come before the blank line and
                ' the body.
                If sReplySDP.Length = 0 Then
                    sReply = sReply & StringTable.CachedString226()
                    sReply = sReply & vbCrLf
                Else
                    sReply = sReply & "Content-Type:" & " " & "application/sdp" & vbCrLf
                    sReply = sReply & "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReplySDP).Length.ToString & vbCrLf
                    sReply = sReply & vbCrLf
                    sReply = sReply & sReplySDP
                End If
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sReply))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString246())

                ' Call fields are filled after the reply is sent; CallID is taken from the Call-ID
                ' header so later lookups match it.
                oCall.StartDateTimeUTC = DateTime.UtcNow
                oCall.CallID = oSipINVITEMessage.Headers.Value("Call-ID")

                ' Numbers are first taken from the From and To URIs. If the From header has a
                ' CachedString240 element, that value then overwrites the destination, so it wins
                ' over the To URI.
                oCall.Caller.Phonenumber = oSipINVITEMessage.FromPhoneNumber
                oCall.Destination.Phonenumber = oSipINVITEMessage.ToPhoneNumber

                If oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement(StringTable.CachedString240()) Then
                    oCall.Destination.Phonenumber = oSipINVITEMessage.Headers.Item("From").GetElementValue(StringTable.CachedString240())
                End If

                oCall.UsingRFC2833 = True

                oCall.Destination.MACAddress = String.Empty

                oCall.DiversionName = String.Empty
                oCall.DiversionPhonenumber = String.Empty
                oCall.DiversionReason = String.Empty


                oCall.Caller.LastActivityUTC = DateTime.UtcNow
                oCall.Destination.LastActivityUTC = DateTime.UtcNow
                ' SignallingProtocol SIP and TelephonyPlatform CachedString244 are the same values
                ' that ProcessCiscoINVITEMessage and ProcessSonusINVITEMessage set.
                oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP

                oCall.TelephonyPlatform = StringTable.CachedString244()
                oCall.ConnectedDateTimeUTC = DateTime.UtcNow

                ' The call becomes reachable by later messages only once it is in oCalls. The Exit
                ' keeps the re-INVITE code below from running for a new call.
                If Not oEthernetMonitorAdapter Is Nothing Then
                    oEthernetMonitorAdapter.oPacketProcessor.oCalls.Add(oCall)
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Added new call to oCalls List.")
                End If
                Exit Sub
            End If

            ' Reached only when GetCallByID found the Call-ID, so the call object and its UniqueID
            ' tag already exist.
            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Generic re-INVITE message - Sending response OK to re-INVITE.")

            Dim sReplySDP2 As String = String.Empty
            Dim nNextAvailableLocalRTPPortC As Integer
            ' No new port is taken. The answer reuses the destination party's first RX port,
            ' allocated by the first INVITE, so media keeps its port across re-INVITEs. The SDP
            ' body is then rebuilt by the same rules as for a new call.
            nNextAvailableLocalRTPPortC = oCall.Destination.RXAudioAddressFirstEntryPort

            sReplySDP2 = sReplySDP2 & StringTable.CachedString192()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString193() & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
            sReplySDP2 = sReplySDP2 & "s" & "=" & "-" & vbCrLf
            sReplySDP2 = sReplySDP2 & "c" & "=" & "IN IP4" & " " & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
            sReplySDP2 = sReplySDP2 & StringTable.CachedString196()

            If oSipINVITEMessage.SipSessionDescription IsNot Nothing AndAlso oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                If oSipINVITEMessage.SipSessionDescription.Attributes.FirstItem(StringTable.CachedString284()) Is Nothing Then
                    sReplySDP2 = sReplySDP2 & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortC.ToString & StringTable.CachedString285()
                Else
                    sReplySDP2 = sReplySDP2 & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortC.ToString & StringTable.CachedString286()
                End If
            ElseIf oSipINVITEMessage.SipSessionDescription Is Nothing OrElse oSipINVITEMessage.SipSessionDescription.Attributes.FirstItem(StringTable.CachedString284()) Is Nothing Then
                sReplySDP2 = sReplySDP2 & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortC.ToString & StringTable.CachedString287()
            Else
                sReplySDP2 = sReplySDP2 & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortC.ToString & StringTable.CachedString288()
            End If

            sReplySDP2 = sReplySDP2 & StringTable.CachedString199()

            If oSipINVITEMessage.SipSessionDescription IsNot Nothing AndAlso oSipINVITEMessage.SipSessionDescription.UsingRFC2833 Then
                sReplySDP2 = sReplySDP2 & StringTable.CachedString207()
                sReplySDP2 = sReplySDP2 & StringTable.CachedString208()
            End If

            If Not oSipINVITEMessage.SipSessionDescription Is Nothing AndAlso Not oSipINVITEMessage.SipSessionDescription.Attributes Is Nothing Then
                Dim sMatches() As SIPSDPAttribute
                sMatches = oSipINVITEMessage.SipSessionDescription.Attributes.Items(StringTable.CachedString284())
                If sMatches.Length > 0 Then
                    sReplySDP2 = sReplySDP2 & "a=" & sMatches(0).Value & vbCrLf
                    ' A re-INVITE replaces the destination's RXAudioCrypto with the first crypto
                    ' attribute of the new offer. An offer without one leaves the previous value.
                    oCall.Destination.RXAudioCrypto = SIPSDPAttribute.Crypto.FromAttribute(sMatches(0))
                End If
            End If

            sReplySDP2 = sReplySDP2 & StringTable.CachedString209()

            Dim sReply2 As String
            sReply2 = String.Empty
            sReply2 = sReply2 & "SIP/2.0 200 OK" & vbCrLf
            sReply2 = sReply2 & "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf
            sReply2 = sReply2 & "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf
            sReply2 = sReply2 & "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf
            sReply2 = sReply2 & "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf
            sReply2 = sReply2 & "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
            If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                sReply2 = sReply2 & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
            Else
                sReply2 = sReply2 & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
            End If
            sReply2 = sReply2 & StringTable.CachedString225()
            If sReplySDP2.Length = 0 Then
                sReply2 = sReply2 & StringTable.CachedString226()
                sReply2 = sReply2 & vbCrLf
            Else
                sReply2 = sReply2 & "Content-Type:" & " " & "application/sdp" & vbCrLf
                sReply2 = sReply2 & "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReplySDP2).Length.ToString & vbCrLf
                sReply2 = sReply2 & vbCrLf
                sReply2 = sReply2 & sReplySDP2
            End If
            If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sReply2))
            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString246())

            ' After answering, both parties' RTP stream objects are cleared and StartDateTimeUTC
            ' is reset to now. The call's recorded start then becomes the time of this re-INVITE.
            oCall.Caller.mRTPStreamClass.Clear()
            oCall.Destination.mRTPStreamClass.Clear()
            oCall.StartDateTimeUTC = DateTime.UtcNow

            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString253())

        Catch exp As Exception
            hLog.LogNormal(StringTable.CachedString291() & exp.Message & ": " & exp.StackTrace & StringTable.CachedString59())
        End Try

    End Sub

    ''' <summary>
    ''' True only when a Supported header exists and its value contains the lowercase substring
    ''' siprec. For example, Supported: timer, siprec matches, while a message without Supported
    ''' returns False. String.Contains is case-sensitive, so SIPREC in capitals does not match.
    ''' </summary>
    Public Shared Function MatchesCiscoINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass) As Boolean
        If oSipINVITEMessage Is Nothing Then Return False
        If Not oSipINVITEMessage.Headers.Contains("Supported") OrElse Not oSipINVITEMessage.Headers.Item("Supported").Value.Contains("siprec") Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Handles INVITEs accepted by MatchesCiscoINVITEMessage; each one offers a single stream on a
    ''' single port. The From header's elementX-Cisco_Alt or elementX-Cisco_Local element, together
    ''' with the TAPI direction from oTAPIListner, decides whether that port belongs to the caller
    ''' or the destination. Calls are looked up by elementCiscoRemoteRef_ci when present. A second
    ''' INVITE with the same value therefore takes the re-INVITE path, gets a fresh port and can
    ''' fill the other party.
    ''' </summary>
    Public Shared Sub ProcessCiscoINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass,
                                                eReceivedProtocol As System.Net.Sockets.ProtocolType,
                                                fSendData As SendData)
        Dim oCall As CallClass = Nothing

        Try
            If oSipINVITEMessage Is Nothing Then Exit Sub
            If Not oSipINVITEMessage.Headers.Contains("Supported") OrElse Not oSipINVITEMessage.Headers.Item("Supported").Value.Contains("siprec") Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString183())
                Exit Sub
            End If

            If oEthernetMonitor Is Nothing OrElse oEthernetMonitor.Adapters.Count = 0 Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString184())
                Exit Sub
            End If

            Dim oEthernetMonitorAdapter As EthernetMonitorAdapter = oEthernetMonitor.Adapters.Item(0)
            ' When From has elementCiscoRemoteRef_ci, the call is found by that value instead of
            ' by Call-ID. INVITEs with different Call-IDs but the same reference then resolve to
            ' one CallClass. Without the element, sCiscoRefCi stays empty and the lookup falls
            ' back to Call-ID.
            Dim sCiscoRefCi As String = String.Empty
            If oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement("elementCiscoRemoteRef_ci") Then
                sCiscoRefCi = oSipINVITEMessage.Headers.Item("From").GetElementValue("elementCiscoRemoteRef_ci")
                oCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByCiscoRefCi(sCiscoRefCi)
            Else
                oCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSipINVITEMessage.CallID)
            End If
            If oCall Is Nothing Then

                oCall = New CallClass
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString187())
                ' The debug line reads Headers.Item("From") directly, so it expects a From header
                ' on every INVITE reaching this point.
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - SIP Sender SDP: """ & oSipINVITEMessage.Headers.Item("From").Value & StringTable.CachedString59())
                oCall.CallID = oSipINVITEMessage.CallID

                ' A non-empty reference is stored on the call so that later INVITEs can find it
                ' through GetCallByCiscoRefCi.
                If sCiscoRefCi.Length > 0 Then
                    oCall.CiscoRefCi = sCiscoRefCi
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - This is an INVITE message to identify whether a refer-replace is being used to transfer the call (such as via ATX). CiscoRefC: " & oCall.CiscoRefCi & StringTable.CachedString59())

                    ' If From also carries an elementCiscoRemoteRef_cili value that is already the
                    ' CiscoRefCi of a call in oCalls, the new call gets KeepRecording False.
                    ' Example: with an existing call whose CiscoRefCi is 77, a new INVITE with
                    ' ref_ci 88 and ref_cili 77 creates call 88 but does not keep its recording.
                    If oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement("elementCiscoRemoteRef_cili") AndAlso oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByCiscoRefCi(oSipINVITEMessage.Headers.Item("From").GetElementValue("elementCiscoRemoteRef_cili")) IsNot Nothing Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - (This is an ATX A-Leg call that has been transferred to a B-Leg. The recording of this call has already been established through the B-Leg. This A-Leg call is a duplicate, so no need to record.")
                        oCall.KeepRecording = False
                    End If
                End If

                ' One port per INVITE. Port A goes into the SDP answer and into the RX addresses
                ' of whichever party the From elements select below.
                Dim nNextAvailableLocalRTPPortA As Integer = NextAvailableLocalRTPPort

                Dim sReplySDP As String
                sReplySDP = String.Empty
                ' Apart from the address and port, the SDP answer is fixed: every other line comes
                ' from StringTable entries, with no dependence on the offer's RFC2833 flag or
                ' crypto attributes.
                sReplySDP = sReplySDP & StringTable.CachedString192()
                sReplySDP = sReplySDP & StringTable.CachedString193() & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
                sReplySDP = sReplySDP & "s" & "=" & "-" & vbCrLf
                sReplySDP = sReplySDP & "c" & "=" & "IN IP4" & " " & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
                sReplySDP = sReplySDP & StringTable.CachedString196()
                sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString198()
                sReplySDP = sReplySDP & StringTable.CachedString199()
                sReplySDP = sReplySDP & StringTable.CachedString200()
                sReplySDP = sReplySDP & StringTable.CachedString201()
                sReplySDP = sReplySDP & StringTable.CachedString202()
                sReplySDP = sReplySDP & StringTable.CachedString203()
                sReplySDP = sReplySDP & StringTable.CachedString204()
                sReplySDP = sReplySDP & StringTable.CachedString205()
                sReplySDP = sReplySDP & StringTable.CachedString206()
                sReplySDP = sReplySDP & StringTable.CachedString207()
                sReplySDP = sReplySDP & StringTable.CachedString208()
                sReplySDP = sReplySDP & StringTable.CachedString209()

                Dim sReply As String
                sReply = String.Empty
                sReply = sReply & "SIP/2.0 200 OK" & vbCrLf
                sReply = sReply & "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf
                sReply = sReply & "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf
                ' To is tagged with the new call's UniqueID. A later INVITE resolved to this call
                ' repeats the tag from the same object.
                sReply = sReply & "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf
                sReply = sReply & "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf
                sReply = sReply & "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
                If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                    sReply = sReply & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
                Else
                    sReply = sReply & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
                End If
                sReply = sReply & StringTable.CachedString225()
                If sReplySDP.Length = 0 Then
                    sReply = sReply & StringTable.CachedString226()
                    sReply = sReply & vbCrLf
                Else
                    sReply = sReply & "Content-Type:" & " " & "application/sdp" & vbCrLf
                    sReply = sReply & "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReplySDP).Length.ToString & vbCrLf
                    sReply = sReply & vbCrLf
                    sReply = sReply & sReplySDP
                End If

                ' The reply is built but held back here. It is sent only after the call has been
                ' added to oCalls at the end of this branch.
                oCall.StartDateTimeUTC = DateTime.UtcNow
                oCall.CallID = oSipINVITEMessage.Headers.Value("Call-ID")

                Dim oTAPIDeviceConnectedDetails As TAPIListnerClass.TAPIDeviceConnectedDetails = Nothing
                ' TAPI details are keyed by the From header's CachedString229 element. They are
                ' fetched only when that element exists and oTAPIListner is set, and a Nothing
                ' result sends the cases below to their header-only variants.
                If Not oTAPIListner Is Nothing AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement(StringTable.CachedString229()) Then
                    oTAPIDeviceConnectedDetails = oTAPIListner.GetTAPIDeviceConnectedDetails(oSipINVITEMessage.Headers.Item("From").GetElementValue(StringTable.CachedString229()))
                    If oTAPIDeviceConnectedDetails Is Nothing Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString230())
                    Else
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString231())
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString232() & oTAPIDeviceConnectedDetails.CallerPhonenumber & StringTable.CachedString59())
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString233() & oTAPIDeviceConnectedDetails.DestinationPhonenumber & StringTable.CachedString59())
                    End If
                End If

                ' Party selection for this leg. With elementX-Cisco_Alt, no TAPI data or TAPI
                ' Outgoing fills the caller and TAPI Incoming fills the destination. With
                ' elementX-Cisco_Local, no TAPI data or TAPI Outgoing fills the destination and
                ' TAPI Incoming fills the caller. The chosen party's RX list is reset to endpoint,
                ' local machine and DestinationAddress on port A, and a listen is attempted. Any
                ' other TAPI direction assigns no party.
                If oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement("elementX-Cisco_Alt") Then
                    If oTAPIDeviceConnectedDetails Is Nothing Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString235())
                        ' The caller number prefers the From header's CachedString229 element and
                        ' falls back to FromPhoneNumber.
                        If oSipINVITEMessage.Headers.Item("From").ContainsElement(StringTable.CachedString229()) Then
                            oCall.Caller.Phonenumber = oSipINVITEMessage.Headers.Item("From").GetElementValue(StringTable.CachedString229())
                        Else
                            oCall.Caller.Phonenumber = oSipINVITEMessage.FromPhoneNumber
                        End If
                        oCall.Caller.Name = oSipINVITEMessage.FromDisplayInfo
                        oCall.Caller.RXAudioAddressClear()
                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
                        ' Listen failures are swallowed. The port stays in the SDP answer and in
                        ' the RX address list either way.
                        Try
                            oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortA)
                        Catch exp As Exception
                        End Try
                    ElseIf oTAPIDeviceConnectedDetails.Direction = Traysoft.AddTapi.TapiCallDirection.Outgoing Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString236())
                        ' If(ExtensionNumber, CallerPhonenumber) takes the extension when it is
                        ' not Nothing and the TAPI caller number otherwise. An empty-string
                        ' extension still wins.
                        oCall.Caller.Phonenumber = If(oTAPIDeviceConnectedDetails.ExtensionNumber, oTAPIDeviceConnectedDetails.CallerPhonenumber)
                        oCall.Caller.Name = oTAPIDeviceConnectedDetails.CallerName
                        oCall.Caller.RXAudioAddressClear()
                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
                        Try
                            oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortA)
                        Catch exp As Exception
                        End Try
                    ElseIf oTAPIDeviceConnectedDetails.Direction = Traysoft.AddTapi.TapiCallDirection.Incoming Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString237())
                        ' The same rule applies on the destination side: a non-Nothing
                        ' ExtensionNumber replaces the TAPI destination number.
                        oCall.Destination.Phonenumber = If(oTAPIDeviceConnectedDetails.ExtensionNumber, oTAPIDeviceConnectedDetails.DestinationPhonenumber)
                        oCall.Destination.Name = oTAPIDeviceConnectedDetails.DestinationName
                        oCall.Destination.RXAudioAddressClear()
                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
                        Try
                            oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortA)
                        Catch exp As Exception
                        End Try
                    End If
                ElseIf oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement("elementX-Cisco_Local") Then
                    If oTAPIDeviceConnectedDetails Is Nothing Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString239())
                        ' Without TAPI data, the destination number is the From header's
                        ' CachedString240 element and the destination name is cleared.
                        oCall.Destination.Phonenumber = oSipINVITEMessage.Headers.Item("From").GetElementValue(StringTable.CachedString240())
                        oCall.Destination.Name = String.Empty
                        oCall.Destination.RXAudioAddressClear()
                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
                        Try
                            oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortA)
                        Catch exp As Exception
                        End Try
                    ElseIf oTAPIDeviceConnectedDetails.Direction = Traysoft.AddTapi.TapiCallDirection.Incoming Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString241())
                        ' With TAPI Incoming, both parties' numbers and names are copied from
                        ' TAPI, but only the caller gets this leg's port.
                        oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails.CallerPhonenumber
                        oCall.Caller.Name = oTAPIDeviceConnectedDetails.CallerName
                        oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails.DestinationPhonenumber
                        oCall.Destination.Name = oTAPIDeviceConnectedDetails.DestinationName
                        oCall.Caller.RXAudioAddressClear()
                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
                        Try
                            oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortA)
                        Catch exp As Exception
                        End Try
                    ElseIf oTAPIDeviceConnectedDetails.Direction = Traysoft.AddTapi.TapiCallDirection.Outgoing Then
                        hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString242())
                        oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails.DestinationPhonenumber
                        oCall.Destination.Name = oTAPIDeviceConnectedDetails.DestinationName
                        oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails.CallerPhonenumber
                        oCall.Caller.Name = oTAPIDeviceConnectedDetails.CallerName
                        oCall.Destination.RXAudioAddressClear()
                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
                        oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
                        Try
                            oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortA)
                        Catch exp As Exception
                        End Try
                    End If
                Else
                    ' With neither element present, no party receives an RX address for port A.
                    ' The call is still answered and added.
                    hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Failed to find X-Cisco_Alt or X-Cisco_Local element in P-Asserted-Identity.")
                End If

                oCall.UsingRFC2833 = True

                oCall.Destination.MACAddress = String.Empty

                oCall.DiversionName = String.Empty
                oCall.DiversionPhonenumber = String.Empty
                oCall.DiversionReason = String.Empty

                oCall.Caller.LastActivityUTC = DateTime.UtcNow
                oCall.Destination.LastActivityUTC = DateTime.UtcNow
                oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP

                oCall.TelephonyPlatform = StringTable.CachedString244()
                oCall.ConnectedDateTimeUTC = DateTime.UtcNow


                ' The call is added before the 200 OK is sent, so it is already in oCalls when the
                ' answer leaves.
                If Not oEthernetMonitorAdapter Is Nothing Then
                    oEthernetMonitorAdapter.oPacketProcessor.oCalls.Add(oCall)
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Added new call to oCalls List.")
                End If
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sReply))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString246())
                Exit Sub
            End If

            ' Re-INVITE path for a call found by reference or Call-ID. Unlike
            ' ProcessGenericINVITEMessage, a fresh port C is taken, offered in the answer and
            ' attached to the party chosen below, replacing that party's earlier RX addresses.
            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Cisco re-INVITE message - Sending response OK to re-INVITE.")
            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - SIP Sender SDP: """ & oSipINVITEMessage.Headers.Item("From").Value & StringTable.CachedString59())

            Dim nNextAvailableLocalRTPPortC As Integer = NextAvailableLocalRTPPort

            Dim sReplySDP2 As String
            sReplySDP2 = String.Empty
            sReplySDP2 = sReplySDP2 & StringTable.CachedString192()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString193() & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
            sReplySDP2 = sReplySDP2 & "s" & "=" & "-" & vbCrLf
            sReplySDP2 = sReplySDP2 & "c" & "=" & "IN IP4" & " " & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
            sReplySDP2 = sReplySDP2 & StringTable.CachedString196()
            ' The m= suffix here is CachedString248 rather than CachedString198, and the
            ' CachedString200/201 lines of the first answer are left out. All other lines match
            ' the first answer.
            sReplySDP2 = sReplySDP2 & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortC.ToString & StringTable.CachedString248()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString199()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString202()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString203()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString204()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString205()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString206()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString207()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString208()
            sReplySDP2 = sReplySDP2 & StringTable.CachedString209()

            Dim sReply2 As String
            sReply2 = String.Empty
            sReply2 = sReply2 & "SIP/2.0 200 OK" & vbCrLf
            sReply2 = sReply2 & "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf
            sReply2 = sReply2 & "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf
            sReply2 = sReply2 & "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf
            sReply2 = sReply2 & "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf
            sReply2 = sReply2 & "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
            If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                sReply2 = sReply2 & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
            Else
                sReply2 = sReply2 & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
            End If
            sReply2 = sReply2 & StringTable.CachedString225()
            If sReplySDP2.Length = 0 Then
                sReply2 = sReply2 & StringTable.CachedString226()
                sReply2 = sReply2 & vbCrLf
            Else
                sReply2 = sReply2 & "Content-Type:" & " " & "application/sdp" & vbCrLf
                sReply2 = sReply2 & "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReplySDP2).Length.ToString & vbCrLf
                sReply2 = sReply2 & vbCrLf
                sReply2 = sReply2 & sReplySDP2
            End If

            Try
                hLog.LogDebug(StringTable.CachedString249())
                ' CompileRTP runs on the existing call before its parties are changed. A failure
                ' is logged at debug level and processing continues.
                oCall.CompileRTP()
            Catch exp As Exception
                hLog.LogDebug(StringTable.CachedString250() & exp.Message & ": " & exp.StackTrace)
            End Try

            Dim oTAPIDeviceConnectedDetails2 As TAPIListnerClass.TAPIDeviceConnectedDetails = Nothing
            If Not oTAPIListner Is Nothing Then
                ' TAPI details are fetched whenever oTAPIListner is set, keyed by the value of the
                ' From header's CachedString229 element.
                oTAPIDeviceConnectedDetails2 = oTAPIListner.GetTAPIDeviceConnectedDetails(oSipINVITEMessage.Headers.Item("From").GetElementValue(StringTable.CachedString229()))
                If oTAPIDeviceConnectedDetails2 Is Nothing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString230())
                Else
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString231())
                End If
            End If

            If oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement("elementX-Cisco_Alt") Then
                If oTAPIDeviceConnectedDetails2 Is Nothing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString235())
                    ' Here the caller number comes from FromPhoneNumber, not from the
                    ' CachedString229 element used on the first INVITE.
                    oCall.Caller.Phonenumber = oSipINVITEMessage.FromPhoneNumber
                    oCall.Caller.Name = oSipINVITEMessage.FromDisplayInfo
                    oCall.Caller.RXAudioAddressClear()
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortC)
                    Try
                        oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortC)
                    Catch exp As Exception
                    End Try
                ElseIf oTAPIDeviceConnectedDetails2.Direction = Traysoft.AddTapi.TapiCallDirection.Outgoing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString236())
                    ' TAPI values replace stored ones only when usable. A Nothing number, or one
                    ' equal to CachedString251, keeps the current number, and a Nothing name keeps
                    ' the current name.
                    If oTAPIDeviceConnectedDetails2.CallerPhonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.CallerPhonenumber <> StringTable.CachedString251() Then
                        oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails2.CallerPhonenumber
                    End If
                    If oTAPIDeviceConnectedDetails2.CallerName IsNot Nothing Then
                        oCall.Caller.Name = oTAPIDeviceConnectedDetails2.CallerName
                    End If
                    oCall.Caller.RXAudioAddressClear()
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortC)
                    Try
                        oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortC)
                    Catch exp As Exception
                    End Try
                Else
                    ' In this Alt branch, any TAPI direction other than Outgoing, not only
                    ' Incoming, fills the destination.
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString237())
                    If oTAPIDeviceConnectedDetails2.DestinationPhonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.DestinationPhonenumber <> StringTable.CachedString251() Then
                        oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails2.DestinationPhonenumber
                    End If
                    If oTAPIDeviceConnectedDetails2.DestinationName IsNot Nothing Then
                        oCall.Destination.Name = oTAPIDeviceConnectedDetails2.DestinationName
                    End If
                    oCall.Destination.RXAudioAddressClear()
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortC)
                    Try
                        oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortC)
                    Catch exp As Exception
                    End Try
                End If
            ElseIf oSipINVITEMessage.Headers.Contains("From") AndAlso oSipINVITEMessage.Headers.Item("From").ContainsElement("elementX-Cisco_Local") Then
                If oTAPIDeviceConnectedDetails2 Is Nothing Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString239())
                    ' Without TAPI data, the destination number again comes from the
                    ' CachedString240 element of From and its name is cleared.
                    oCall.Destination.Phonenumber = oSipINVITEMessage.Headers.Item("From").GetElementValue(StringTable.CachedString240())
                    oCall.Destination.Name = String.Empty
                    oCall.Destination.RXAudioAddressClear()
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortC)
                    Try
                        oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortC)
                    Catch exp As Exception
                    End Try
                ElseIf oTAPIDeviceConnectedDetails2.Direction = Traysoft.AddTapi.TapiCallDirection.Incoming Then
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString241())
                    ' Before TAPI values are copied, the stored parties are checked for crossed
                    ' orientation; unlike the BYE check, one matching side is enough. Example:
                    ' stored caller 1001 and destination 2002, TAPI caller 2002 and destination
                    ' 3003. The stored destination equals the TAPI caller, so the parties swap to
                    ' caller 2002, destination 1001, and are then overwritten to caller 2002,
                    ' destination 3003.
                    If oCall.Caller.Phonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.CallerPhonenumber IsNot Nothing Then
                        If oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails2.DestinationPhonenumber OrElse oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails2.CallerPhonenumber Then
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString252())
                            oCall.ReverseCallerAndDestinationParties()
                        End If
                    End If
                    If oTAPIDeviceConnectedDetails2.CallerPhonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.CallerPhonenumber <> StringTable.CachedString251() Then
                        oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails2.CallerPhonenumber
                    End If
                    If oTAPIDeviceConnectedDetails2.CallerName IsNot Nothing Then
                        oCall.Caller.Name = oTAPIDeviceConnectedDetails2.CallerName
                    End If
                    If oTAPIDeviceConnectedDetails2.DestinationPhonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.DestinationPhonenumber <> StringTable.CachedString251() Then
                        oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails2.DestinationPhonenumber
                    End If
                    If oTAPIDeviceConnectedDetails2.DestinationName IsNot Nothing Then
                        oCall.Destination.Name = oTAPIDeviceConnectedDetails2.DestinationName
                    End If
                    oCall.Caller.RXAudioAddressClear()
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortC)
                    Try
                        oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortC)
                    Catch exp As Exception
                    End Try
                Else
                    ' Any TAPI direction other than Incoming takes this path. It runs the same
                    ' orientation check, copies destination values before caller values, and gives
                    ' the destination port C.
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString242())
                    If oCall.Caller.Phonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.CallerPhonenumber IsNot Nothing Then
                        If oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails2.DestinationPhonenumber OrElse oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails2.CallerPhonenumber Then
                            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString252())
                            oCall.ReverseCallerAndDestinationParties()
                        End If
                    End If
                    If oTAPIDeviceConnectedDetails2.DestinationPhonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.DestinationPhonenumber <> StringTable.CachedString251() Then
                        oCall.Destination.Phonenumber = oTAPIDeviceConnectedDetails2.DestinationPhonenumber
                    End If
                    If oTAPIDeviceConnectedDetails2.DestinationName IsNot Nothing Then
                        oCall.Destination.Name = oTAPIDeviceConnectedDetails2.DestinationName
                    End If
                    If oTAPIDeviceConnectedDetails2.CallerPhonenumber IsNot Nothing AndAlso oTAPIDeviceConnectedDetails2.CallerPhonenumber <> StringTable.CachedString251() Then
                        oCall.Caller.Phonenumber = oTAPIDeviceConnectedDetails2.CallerPhonenumber
                    End If
                    If oTAPIDeviceConnectedDetails2.CallerName IsNot Nothing Then
                        oCall.Caller.Name = oTAPIDeviceConnectedDetails2.CallerName
                    End If
                    oCall.Destination.RXAudioAddressClear()
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortC)
                    oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortC)
                    Try
                        oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortC)
                    Catch exp As Exception
                    End Try
                End If
            Else
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & """ - Failed to find X-Cisco_Alt or X-Cisco_Local element in P-Asserted-Identity.")
            End If

            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString253())
            ' A last orientation rule runs after all TAPI handling. When
            ' My.Settings.UploadDomainName, lower-cased, contains CachedString254 and the
            ' destination number starts with CachedString255, the parties are reversed. An
            ' UploadDomainName of Nothing skips the rule.
            If My.Settings.UploadDomainName IsNot Nothing AndAlso My.Settings.UploadDomainName.ToLower.Contains(StringTable.CachedString254()) AndAlso oCall.Destination.Phonenumber.StartsWith(StringTable.CachedString255()) Then
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString256())
                oCall.ReverseCallerAndDestinationParties()
            End If

            ' The answer is sent last, after port assignment and any reversal, so the stored call
            ' is complete when the peer receives it.
            If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sReply2))
            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString246())

        Catch exp As Exception
            hLog.LogNormal("SIPRECListner.ProcessCiscoINVITEMessage - Error: " & exp.Message & ": " & exp.StackTrace & StringTable.CachedString59())
        End Try

    End Sub

    ''' <summary>
    ''' True when ContentSections holds a multipart/mixed section and an application/xml section
    ''' whose body contains &lt;broadworksRecording. This matcher is tested first, so a message that
    ''' would also pass the Broadsoft test is handled here.
    ''' </summary>
    Public Shared Function MatchesSonusINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass) As Boolean
        If oSipINVITEMessage Is Nothing Then Return False
        If Not oSipINVITEMessage.ContentSections Is Nothing AndAlso oSipINVITEMessage.ContentSections.Contains("multipart/mixed") AndAlso oSipINVITEMessage.ContentSections.Contains("application/xml") AndAlso oSipINVITEMessage.ContentSections.Item("application/xml").Body.Contains("<broadworksRecording") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Handles multipart INVITEs accepted by MatchesSonusINVITEMessage, with one path for first
    ''' INVITEs and re-INVITEs. An existing call is reused, otherwise a new one is made. Two fresh
    ''' ports are taken, one per party, and both parties' RX addresses are replaced with them. The
    ''' caller and destination labels from the first content section are checked and echoed in the
    ''' answer, party details come from the XML part, and the 200 OK is sent only after the call is
    ''' in oCalls.
    ''' </summary>
    Public Shared Sub ProcessSonusINVITEMessage(oSipINVITEMessage As SipINVITEMessageClass,
                                                eReceivedProtocol As System.Net.Sockets.ProtocolType,
                                                fSendData As SendData)
        Try
            If oSipINVITEMessage Is Nothing Then Exit Sub
            If oSipINVITEMessage.ContentSections Is Nothing OrElse Not oSipINVITEMessage.ContentSections.Contains("multipart/mixed") OrElse Not oSipINVITEMessage.ContentSections.Contains("application/xml") OrElse Not oSipINVITEMessage.ContentSections.Item("application/xml").Body.Contains("<broadworksRecording") Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString183())
                Exit Sub
            End If

            If oEthernetMonitor Is Nothing OrElse oEthernetMonitor.Adapters.Count = 0 Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString184())
                Exit Sub
            End If

            Dim oEthernetMonitorAdapter As EthernetMonitorAdapter = oEthernetMonitor.Adapters.Item(0)

            Dim oCall As CallClass
            oCall = oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSipINVITEMessage.CallID)
            ' There is no separate re-INVITE branch. An existing call goes through the same steps
            ' below and is moved to new ports.
            If Not oCall Is Nothing Then
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "Call already exists.")
            Else

                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "Creating new call.")
                ' New-call defaults are set here. The call is added to oCalls only at the end, so
                ' an INVITE rejected by a later check leaves no new call behind.
                oCall = New CallClass
                oCall.CallID = oSipINVITEMessage.CallID
                oCall.ConnectedDateTimeUTC = DateTime.UtcNow
                oCall.StartDateTimeUTC = DateTime.UtcNow
                oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP
                oCall.TelephonyPlatform = StringTable.CachedString244()
                oCall.UsingRFC2833 = True

            End If

            If oSipINVITEMessage.Headers Is Nothing OrElse oSipINVITEMessage.Headers.Count = 0 Then
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "No headers exist in the INVITE message.")
            Else
                ' Each header name and value is logged at debug level before any validation, so a
                ' rejected INVITE still leaves its headers in the log.
                For Each sKey As String In oSipINVITEMessage.Headers.AllKeys
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "Header entry: " & sKey & ", Value: " & oSipINVITEMessage.Headers.Item(sKey).Value & StringTable.CachedString59())
                Next
            End If

            ' Every validation failure below sends the same rejection built from CachedString300.
            ' It echoes the five dialog headers without a To tag and returns without adding to
            ' oCalls.
            If oSipINVITEMessage.ContentSections Is Nothing OrElse Not oSipINVITEMessage.ContentSections.Contains("multipart/mixed") Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "No MultiPart Mixed Content Section in Message - Sending reply response of 'RSC Failure' for this message.")
                Dim response As String
                response = StringTable.CachedString300() &
                                "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                Exit Sub
            End If

            ' The offer is parsed from the application/sdp part nested inside multipart/mixed. A
            ' Nothing result from Parse means rejection.
            Dim oSIPSessionDescription As SIPSessionDescriptionClass = SIPSessionDescriptionClass.Parse(oSipINVITEMessage.ContentSections.Item("multipart/mixed", "application/sdp").Body)
            If oSIPSessionDescription Is Nothing Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "No SIPSessionDescription given in Message - Sending reply response of 'RSC Failure' for this message.")

                Dim response As String

                response = StringTable.CachedString300() &
                                "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                Exit Sub
            End If

            ' Port A carries the caller stream and port B the destination stream, both in the SDP
            ' answer and in the RX lists.
            Dim nNextAvailableLocalRTPPortA As Integer = NextAvailableLocalRTPPort
            Dim nNextAvailableLocalRTPPortB As Integer = NextAvailableLocalRTPPort

            Dim ReplySDPAddress As String
            ReplySDPAddress = oMachineMonitor.SIPRECEndpointIPAddress

            Dim sReplySDP As String = String.Empty

            sReplySDP = sReplySDP & StringTable.CachedString192()
            ' CachedString305 is used here in place of the s= and c= lines that the other handlers
            ' write out. Each stream block below adds its own c= line.
            sReplySDP = sReplySDP & StringTable.CachedString193() & ReplySDPAddress & vbCrLf
            sReplySDP = sReplySDP & StringTable.CachedString305()
            sReplySDP = sReplySDP & StringTable.CachedString196()

            Dim sCallerFirstMatch As String
            Dim sDestinationFirstMatch As String
            sCallerFirstMatch = String.Empty
            sDestinationFirstMatch = String.Empty
            Try
                Dim sMatches() As String
                ' The first content section's body is split on CR and LF separately, with empty
                ' entries dropped. CRLF and bare LF line endings both give one entry per line.
                sMatches = oSipINVITEMessage.ContentSections.Item(0).Body.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

                ' The caller label is taken from the first line starting with a=label: and the
                ' destination label from the last such line. In each, the value is what follows
                ' the last space, trimmed; a=label: 1 gives 1. With only one label line, both
                ' labels are equal. No label line makes First throw, and a line with no space
                ' makes Substring(-1) throw; either way both labels become CachedString80.
                sCallerFirstMatch = sMatches.First(Function(sMatch) sMatch.StartsWith("a=label:")).Trim
                sCallerFirstMatch = sCallerFirstMatch.Substring(sCallerFirstMatch.LastIndexOf(" "c)).Trim
                sDestinationFirstMatch = sMatches.Last(Function(sMatch) sMatch.StartsWith("a=label:")).Trim
                sDestinationFirstMatch = sDestinationFirstMatch.Substring(sDestinationFirstMatch.LastIndexOf(" "c)).Trim
            Catch exp As Exception
                sCallerFirstMatch = StringTable.CachedString80()
                sDestinationFirstMatch = StringTable.CachedString80()
            End Try

            ' Accepted labels are CachedString80 or the digits 1 to 6. Anything else, such as 7 or
            ' a word, rejects the INVITE after the two ports have already been read.
            Select Case sCallerFirstMatch
                Case StringTable.CachedString80(), "6", "5", "4", "3", "2", "1"
                Case Else
                    hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString312() & sCallerFirstMatch & StringTable.CachedString313())
                    Dim response As String

                    response = StringTable.CachedString300() &
                                    "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                    "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                    "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                    "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                    "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                    StringTable.CachedString225() &
                                    StringTable.CachedString301() &
                                    vbCrLf
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                    Exit Sub
            End Select

            Select Case sDestinationFirstMatch
                Case StringTable.CachedString80(), "6", "5", "4", "3", "2", "1"
                Case Else
                    hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString312() & sDestinationFirstMatch & StringTable.CachedString314())
                    Dim response As String

                    response = StringTable.CachedString300() &
                                    "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                    "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                    "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                    "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                    "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                    StringTable.CachedString225() &
                                    StringTable.CachedString301() &
                                    vbCrLf
                    If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                    hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                    Exit Sub
            End Select

            'Match Caller
            If oSipINVITEMessage.SipSessionDescription.Attributes.FirstItem(StringTable.CachedString284()) Is Nothing Then
                ' The caller stream's m= line uses CachedString315 when the offer has no crypto
                ' attribute and CachedString316 when it has one. The caller label is appended to
                ' that line, tying port A to it in the answer.
                sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString315() & sCallerFirstMatch & vbCrLf
            Else
                sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortA.ToString & StringTable.CachedString316() & sCallerFirstMatch & vbCrLf
            End If

            ' Each stream block carries its own c= line with the endpoint address, and only the
            ' caller block adds CachedString317.
            sReplySDP = sReplySDP & "c" & "=" & "IN IP4" & " " & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
            sReplySDP = sReplySDP & StringTable.CachedString199()
            sReplySDP = sReplySDP & StringTable.CachedString317()

            If Not oSipINVITEMessage.SipSessionDescription Is Nothing AndAlso Not oSipINVITEMessage.SipSessionDescription.Attributes Is Nothing Then
                Dim sMatches() As SIPSDPAttribute
                sMatches = oSipINVITEMessage.SipSessionDescription.Attributes.Items(StringTable.CachedString284())
                ' Crypto attributes are echoed only when the offer has exactly two: the first goes
                ' to the caller stream and the second to the destination stream. With none, one or
                ' three, neither stream gets an a= crypto line or an RXAudioCrypto value.
                If sMatches.Length = 2 Then
                    sReplySDP = sReplySDP & "a=" & sMatches(0).Value & vbCrLf
                    oCall.Caller.RXAudioCrypto = SIPSDPAttribute.Crypto.FromAttribute(sMatches(0))
                End If
            End If

            sReplySDP = sReplySDP & StringTable.CachedString209()

            If oSipINVITEMessage.SipSessionDescription.Attributes.FirstItem(StringTable.CachedString284()) Is Nothing Then
                sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortB.ToString & StringTable.CachedString315() & sDestinationFirstMatch & vbCrLf
            Else
                sReplySDP = sReplySDP & "m" & "=" & "audio" & " " & nNextAvailableLocalRTPPortB.ToString & StringTable.CachedString316() & sDestinationFirstMatch & vbCrLf
            End If

            sReplySDP = sReplySDP & "c" & "=" & "IN IP4" & " " & oMachineMonitor.SIPRECEndpointIPAddress & vbCrLf
            sReplySDP = sReplySDP & StringTable.CachedString199()

            If Not oSipINVITEMessage.SipSessionDescription Is Nothing AndAlso Not oSipINVITEMessage.SipSessionDescription.Attributes Is Nothing Then
                Dim sMatches() As SIPSDPAttribute
                sMatches = oSipINVITEMessage.SipSessionDescription.Attributes.Items(StringTable.CachedString284())
                If sMatches.Length = 2 Then
                    sReplySDP = sReplySDP & "a=" & sMatches(1).Value & vbCrLf
                    oCall.Destination.RXAudioCrypto = SIPSDPAttribute.Crypto.FromAttribute(sMatches(1))
                End If
            End If

            sReplySDP = sReplySDP & StringTable.CachedString209()

            Dim sReply As String
            sReply = String.Empty
            sReply = sReply & "SIP/2.0 200 OK" & vbCrLf
            sReply = sReply & "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf
            sReply = sReply & "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf
            ' The To tag is the call's UniqueID, so a reused call answers with the tag it already
            ' had.
            sReply = sReply & "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & ";tag=" & oCall.UniqueID & vbCrLf
            sReply = sReply & "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf
            sReply = sReply & "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf
            If eReceivedProtocol = Net.Sockets.ProtocolType.Tcp Then
                sReply = sReply & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ";transport=tcp>" & vbCrLf
            Else
                sReply = sReply & "Contact:" & " <sip:" & oMachineMonitor.SIPRECEndpointIPAddress & ":" & oSipINVITEMessage.DestinationPort.ToString & ">" & vbCrLf
            End If
            ' The SDP is never empty here, so the headers end with Content-Type, the UTF-8 byte
            ' length and the body.
            sReply = sReply & StringTable.CachedString225()
            If sReplySDP.Length = 0 Then
                sReply = sReply & StringTable.CachedString226()
                sReply = sReply & vbCrLf
            Else
                sReply = sReply & "Content-Type:" & " " & "application/sdp" & vbCrLf
                sReply = sReply & "Content-Length:" & " " & System.Text.Encoding.UTF8.GetBytes(sReplySDP).Length.ToString & vbCrLf
                sReply = sReply & vbCrLf
                sReply = sReply & sReplySDP
            End If

            ' The XML part is checked after the answer is built but before anything is sent or
            ' stored. Without it, the INVITE is rejected.
            If oSipINVITEMessage.ContentSections Is Nothing OrElse Not oSipINVITEMessage.ContentSections.Contains("application/xml") Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString318())

                Dim response As String

                response = StringTable.CachedString300() &
                                "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                Exit Sub
            End If

            Dim sXMLContent As String = oSipINVITEMessage.ContentSections.Item("application/xml").Body

            ' LoadXML on SonusXMLDocument supplies the caller and destination numbers and names
            ' copied onto the parties below.
            Dim oSIPXMLDocument As New SonusXMLDocument
            oSIPXMLDocument.LoadXML(sXMLContent)


            If oSIPXMLDocument Is Nothing Then
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "No XML Document Given in Content Section - Sending reply response of 'Intended Error Message' for this message.")

                Dim response As String

                response = StringTable.CachedString300() &
                                "Via:" & " "c & oSipINVITEMessage.Headers.Value("Via") & vbCrLf &
                                "From:" & " "c & oSipINVITEMessage.Headers.Value("From") & vbCrLf &
                                "To:" & " "c & oSipINVITEMessage.Headers.Value("To") & vbCrLf &
                                "Call-ID:" & " "c & oSipINVITEMessage.Headers.Value("Call-ID") & vbCrLf &
                                "CSeq:" & " "c & oSipINVITEMessage.Headers.Value("CSeq") & vbCrLf &
                                StringTable.CachedString225() &
                                StringTable.CachedString301() &
                                vbCrLf
                If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(response))
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString302())
                Exit Sub
            End If

            ' Names and numbers are overwritten on every INVITE, including for an existing call.
            oCall.Caller.Phonenumber = oSIPXMLDocument.CallerPhoneNumber
            oCall.Caller.Name = oSIPXMLDocument.CallerName

            oCall.Destination.Phonenumber = oSIPXMLDocument.DestinationPhoneNumber
            oCall.Destination.Name = oSIPXMLDocument.DestinationName

            ' Each party's RX list is cleared and rebuilt with three addresses (endpoint, local
            ' machine and the INVITE's DestinationAddress) on that party's port: caller on A,
            ' destination on B. Unlike the other handlers, a listen failure is logged with the
            ' port number, and processing then continues.
            oCall.Caller.RXAudioAddressClear()
            oCall.Caller.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortA)
            oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortA)
            oCall.Caller.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortA)
            Try
                oCall.Caller.UDPPortListen(nNextAvailableLocalRTPPortA)
            Catch exp As Exception
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString320() & nNextAvailableLocalRTPPortA.ToString & " " & exp.Message & StringTable.CachedString59())
            End Try

            oCall.Destination.RXAudioAddressClear()
            oCall.Destination.RXAudioAddressAdd(oMachineMonitor.SIPRECEndpointIPAddress, nNextAvailableLocalRTPPortB)
            oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, nNextAvailableLocalRTPPortB)
            oCall.Destination.RXAudioAddressAdd(oSipINVITEMessage.DestinationAddress, nNextAvailableLocalRTPPortB)
            Try
                oCall.Destination.UDPPortListen(nNextAvailableLocalRTPPortB)
            Catch exp As Exception
                hLog.LogNormal("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString320() & nNextAvailableLocalRTPPortB.ToString & " " & exp.Message & StringTable.CachedString59())
            End Try

            oCall.Caller.LastActivityUTC = DateTime.UtcNow
            oCall.Destination.LastActivityUTC = DateTime.UtcNow

            ' The call is added only if the Call-ID is not yet in oCalls. An existing call,
            ' already updated in place, is not added a second time.
            If oEthernetMonitorAdapter.oPacketProcessor.oCalls.GetCallByID(oSipINVITEMessage.CallID) Is Nothing Then
                oEthernetMonitorAdapter.oPacketProcessor.oCalls.Add(oCall)
                hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & "' - " & "Added Sonus Call to new list.")
            End If

            ' The 200 OK is the last step, sent after the call's ports, crypto and parties have
            ' been stored.
            If Not fSendData Is Nothing Then fSendData(System.Text.Encoding.UTF8.GetBytes(sReply))
            hLog.LogDebug("SIPRECListner.ProcessIncomingMessage """ & oSipINVITEMessage.CallID & StringTable.CachedString322())

        Catch exp As Exception
            hLog.LogNormal("SIPRECListner.ProcessSonusINVITEMessage - Error: " & exp.Message & ": " & exp.StackTrace & StringTable.CachedString59())
        End Try
    End Sub

End Class
