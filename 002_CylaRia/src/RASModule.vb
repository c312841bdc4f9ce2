Module RASModule

    'Registration Admission Status (RAS) 
    'H.225 Registration Admission Status (RAS) standard defines a series of signalling packets to be exchanged between a Gateway and a Registraton server: GatekeeperRequest, GatekeeperConfirm, RegistrationRequest, RegistrationResponse, AdmissionRequest, AdmissionConfirm, AccessToken, IP network call will not start until the gateway registers with the selected Gatekeeper.
    'http: //www.erlang.org/ml-archive/erlang-questions/200208/msg00142.html
    'http: //www.open.ch/prophone/h323.html

    'RAS is a UDP based protocol, running on port 1719. Servers are required to listen at this port to enable clients to interact (over UDP). Extension messages can be sent over this channel (as strings), which can be handled on a per application basis. These messages include registration, authentication, admission, configuration and status information. 
    '<Registration, Admission, and Status> within H.323, the entity of registration is the technical term which defines what address the endpoint will receive these calls as from 
    '<Registration, Admission, and Status > 
    'Each endpoint can log-in to the Gatekeeper and be registered by using the RAS function, which provides the subscriber with a method of locating the other party for a Communication session. 
    'The <Admission> reguest asks the Gatekeeper to grant a request by the endpoint for a call. This process is comparable to the circuit-switched world's OFFHOOK condition.
    '<Status> The Bandwidth Request function is an optional function used with Gatekeepers to manage call bandwidth. The Location Request function is used for locating an endpoint, either on the local network or remotely. The Disengage Request is used by either party to release the call, the disengage response function is used for confirmation. The Information Request, Information Request Response, Information Request
    '<RegistrationRequest messages, Unregister Request, Unregister Confirm, Unregister Reject>
    'RAS messages design is based on the same look and feel as Q.931. A message type field, an optional type based information element field, and a mandatory type set information element field. For example, the RRQ is a message type array, with fields such as the transport address. A specific RAS message such as a registration request is an array within the Message Type value. This is the 'Information Element' field. This is the same as the RRQ message, except it follows the GRQ message. The registration confirm (RCF) message may follow the RRQ message, and is used to confirm that the gatekeeper has accepted the RRQ message. 
    '<Admission Request (ARQ) and Confirm (ACF) Messages>

    '<----------------------------------------------RAS-------------------------------------------->
    Class RASItemClass

    End Class

    Class RASregistrationRequestClass
        Inherits RASItemClass
        Public Property AliasAddress As String = String.Empty
        Public Overrides Function ToString() As String
            Try

                ' Decoding can yield no digits, so the empty case is spelled out.
                If AliasAddress.Length = 0 Then
                    Return "AliasAddress <empty>"
                Else
                    Return "AliasAddress " & AliasAddress
                End If
            Catch ex As Exception
                hLog.LogNormal("RASregistrationRequestClass::ToString(). Exception, " & ex.Message & ".")
                ' Plain Throw passes the original exception and stack trace on to the caller after
                ' logging.
                Throw
            End Try
        End Function
    End Class

    Class RASunregisterRequestClass
        Inherits RASItemClass
    End Class

    Class RASClass
        Inherits DecodedMessageClass

        Public Items As New List(Of RASItemClass)

        Public Function Populate(ByVal Packet As PacketDotNet.UdpPacket) As Boolean
            Dim pos As Integer = 0
            Try
                If Packet.PayloadData Is Nothing OrElse Packet.PayloadData.Length = 0 Then
                    Return False
                End If

                ' Anything other than exactly 65 payload bytes is rejected, which keeps the fixed
                ' offsets 33 and 34 used below inside the array.
                If Packet.PayloadData.Length <> 65 Then
                    Return False
                End If


                ' Only payloads starting with these two bytes are taken as registration requests;
                ' any other packet returns False and leaves Items unchanged.
                If Packet.PayloadData(pos) <> &HE OrElse Packet.PayloadData(pos + 1) <> &H80 Then
                    Return False
                End If

                Dim RR As New RASregistrationRequestClass
                ' Only bytes 33 and 34 are read, so the alias has at most four digits. It can be
                ' shorter or empty when nibbles fall outside the mapped range.
                RR.AliasAddress = Ia5StringToAscii(New Byte() {Packet.PayloadData(33), Packet.PayloadData(34)})
                ' Populate appends, so calling it twice on one instance keeps both entries.
                Items.Add(RR)

                ' The item has already been added when this runs, so an exception from the cast or
                ' from the address calls leaves it in Items before being rethrown.
                SourceAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString()
                SourcePort = Packet.SourcePort
                DestinationAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString()
                DestinationPort = Packet.DestinationPort

                Return True
            Catch ex As Exception
                hLog.LogNormal("RASClass::Populate(). Exception, " & ex.Message & "." & ex.StackTrace)
                Throw
            End Try

        End Function


        ''' <summary>
        ''' Each nibble with a value from 3 to 12 becomes the digit (value - 3); other nibbles add
        ''' nothing. For example, &amp;H5A gives "2" from 5 and "7" from 10, so "27".
        ''' </summary>
        Private Function Ia5StringToAscii(ByVal oData As Byte()) As String
            Dim LBCD As Integer
            Dim RBCD As Integer
            Dim sRet As String = String.Empty

            For Each b As Byte In oData
                LBCD = (CType(b, Integer) And &HF0) >> 4
                RBCD = (CType(b, Integer) And &HF)

                ' The high nibble is handled before the low one, so digits come out in byte order.
                Select Case LBCD
                    Case 3
                        sRet &= "0"
                    Case 4
                        sRet &= "1"
                    Case 5
                        sRet &= "2"
                    Case 6
                        sRet &= "3"
                    Case 7
                        sRet &= "4"
                    Case 8
                        sRet &= "5"
                    Case 9
                        sRet &= "6"
                    Case 10
                        sRet &= "7"
                    Case 11
                        sRet &= "8"
                    Case 12
                        sRet &= "9"
                End Select

                Select Case RBCD
                    Case 3
                        sRet &= "0"
                    Case 4
                        sRet &= "1"
                    Case 5
                        sRet &= "2"
                    Case 6
                        sRet &= "3"
                    Case 7
                        sRet &= "4"
                    Case 8
                        sRet &= "5"
                    Case 9
                        sRet &= "6"
                    Case 10
                        sRet &= "7"
                    Case 11
                        sRet &= "8"
                    Case 12
                        sRet &= "9"
                End Select
            Next

            Return sRet
        End Function

        Public Overrides Function ToString() As String
            Dim CSDstr As String = String.Empty
            Try

                ' With no items, the summary is a fixed placeholder rather than a bare prefix.
                If Items Is Nothing OrElse Items.Count = 0 Then
                    Return "RAS <empty>"
                Else
                    For Each Item As RASItemClass In Items
                        ' This puts the separator only between items, never before the first one.
                        If CSDstr.Length > 0 Then
                            CSDstr &= ", "
                        End If
                        CSDstr &= Item.ToString
                    Next
                    Return "RAS " & CSDstr
                End If
            Catch ex As Exception
                hLog.LogNormal("RASClass::ToString(). Exception, " & ex.Message & ".")
                Throw
            End Try
        End Function
    End Class



End Module
