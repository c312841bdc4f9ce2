' Turns captured TCP segments into one of several phone-signalling messages, each a
' DecodedMessageClass subclass holding the decoded fields plus the IPv4 source and destination
' address and port. MiNETDecode is the only public entry point. It runs MiNET_Minet_Decode first
' and falls back to MiNET_PMS_Decode, returning the first result that is not Nothing.
' MiNET_Minet_Decode relies on shared state, PriorPayloads, which keeps the last payload seen for
' each destination address so that an 18-byte header packet can describe the body packet that
' follows it. Both decoders read multi-byte fields through BitConverter followed by ReverseBytes,
' and they reject anything that does not match by returning Nothing.
Imports PacketDotNet
Imports App.Text

Public Module MiNETModule

    ''' <summary>
    ''' Holds the last payload seen for each destination IPv4 address, keyed by the UInt32 that
    ''' BitConverter builds from the four address bytes. It is written after every
    ''' MiNET_Minet_Decode call and read by the next call for the same destination, so it is shared
    ''' by all packets for the life of the module.
    ''' </summary>
    Private PriorPayloads As New SortedDictionary(Of Long, Byte())

    ''' <summary>
    ''' Returns a decoded message or Nothing. Exceptions from either decoder are logged with message
    ''' and stack trace and become Nothing, so callers only need a null check. iPayloadDataLength is
    ''' passed through unchanged, and both decoders test it against their own size rules.
    ''' </summary>
    Public Function MiNETDecode(Packet As PacketDotNet.TcpPacket, iPayloadDataLength As Integer) As DecodedMessageClass

        Dim oDecodedMiNETMessage As DecodedMessageClass = Nothing

        Try
            If Packet Is Nothing Then Return Nothing
            ' This call must come first and must run for every packet, because its Finally block
            ' records the payload in PriorPayloads. If the other decoder were tried first and
            ' succeeded, that payload would never be recorded, and the next header-body pairing
            ' for that destination would see a stale prior payload.
            oDecodedMiNETMessage = MiNET_Minet_Decode(Packet, iPayloadDataLength)
            If oDecodedMiNETMessage IsNot Nothing Then
                hLog.LogDebug(StringTable.LazyString1672() & oDecodedMiNETMessage.ToString & StringTable.CachedString59())
                Return oDecodedMiNETMessage
            End If
            ' Tried only after the header-based decoder returns Nothing, so a packet is never
            ' reported by both decoders.
            oDecodedMiNETMessage = MiNET_PMS_Decode(Packet, iPayloadDataLength)
            If oDecodedMiNETMessage IsNot Nothing Then
                hLog.LogDebug(StringTable.LazyString1672() & oDecodedMiNETMessage.ToString & StringTable.CachedString59())
                Return oDecodedMiNETMessage
            End If
            Return Nothing
        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1673() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Decodes a body packet sent from source port 3999, using the header carried by the previous
    ''' packet to the same destination. The prior payload must be exactly 18 bytes and start with
    ''' &amp;H3. The type at its offset 10 must be &amp;H8168, a call-state body of at least 12
    ''' bytes, or &amp;H8169, a call-info body of at least 63 bytes. Whatever the outcome, Finally
    ''' replaces the stored payload with this packet's payload, so a header is consumed by the very
    ''' next packet to that address whether or not that packet decodes.
    ''' </summary>
    Private Function MiNET_Minet_Decode(Packet As PacketDotNet.TcpPacket, iPayloadDataLength As Integer) As DecodedMessageClass

        Try
            If Packet Is Nothing Then Return Nothing
            If Packet.SourcePort <> 3999 Then Return Nothing
            ' The key is the four destination address bytes read by BitConverter in host byte
            ' order. Finally computes it the same way, and the two must stay identical for lookups
            ' to match.
            Dim lDestinationIPv4Address As UInt32 = BitConverter.ToUInt32(DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.GetAddressBytes, 0)
            ' A destination with no earlier packet cannot be paired, so the first packet seen to
            ' any address yields Nothing here, though Finally still stores its payload.
            If Not PriorPayloads.ContainsKey(lDestinationIPv4Address) Then Return Nothing
            Dim bpriorPayloadData As Byte() = PriorPayloads.Item(lDestinationIPv4Address)
            If bpriorPayloadData Is Nothing Then Return Nothing
            ' A prior payload of 17 or 19 bytes, or one whose first byte is anything but &H3,
            ' means the current packet is not treated as a body.
            If bpriorPayloadData.Length <> 18 Then Return Nothing
            If bpriorPayloadData(0) <> &H3 Then Return Nothing
            Dim lConnectionNumber As UInt32 = ReverseBytes(BitConverter.ToUInt32(bpriorPayloadData, &H2))
            Dim dRTPDelayms As Decimal = CDec(bpriorPayloadData(&H8) + bpriorPayloadData(&H9) / 10)   'msecs
            ' The type is the four bytes at offsets 10 to 13, passed through ReverseBytes. Only
            ' &H8168 and &H8169 lead to a message; any other type falls through to the Return
            ' Nothing below.
            Dim lPacketType As UInt32 = ReverseBytes(BitConverter.ToUInt32(bpriorPayloadData, &HA))
            Select Case lPacketType
                Case &H8168 'Call State Data
                    Dim MiNETCallState As New MitelCallStateDataMessageClass()
                    ' The body holds an 8-byte directory number at offsets 0 to 7 and a 4-byte
                    ' call state at 8 to 11, hence the 12-byte minimum. The check comes before any
                    ' read, so a short body returns Nothing instead of throwing.
                    If iPayloadDataLength < 12 Then Return Nothing
                    MiNETCallState.DirectoryNumber = GetNullTerminatedString(Packet.PayloadData, 0, 8)
                    ' A directory number that fails IsAllDigits rejects the whole packet.
                    If Not IsAllDigits(MiNETCallState.DirectoryNumber) Then Return Nothing
                    ' CType into eCallState accepts any UInt32 without checking, so the Select
                    ' below acts as the filter. Raw values 2, 3, 4, 6, 7 and 8 pass, while 0, 5 or
                    ' 9 return Nothing.
                    MiNETCallState.CallState = CType(ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 8)), eCallState)
                    Select Case MiNETCallState.CallState
                        Case eCallState.RECEIVED_CALL_STATE, eCallState.DELIVERED_CALL_STATE, eCallState.ESTABLISHED_CALL_STATE, eCallState.HELD_CALL_STATE, eCallState.IDLE_CALL_STATE, eCallState.ORIGINATED_CALL_STATE
                        Case Else
                            Return Nothing
                    End Select
                    ' Addresses come from the IPv4 parent packet. The DirectCast throws for any
                    ' other parent type, and the Catch logs that and returns Nothing.
                    MiNETCallState.SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
                    MiNETCallState.SourcePort = Packet.SourcePort
                    MiNETCallState.DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
                    MiNETCallState.DestinationPort = Packet.DestinationPort
                    Return MiNETCallState
                Case &H8169 'Call Info Data
                    Dim MiNETCallInfo As New MitelCallInfoDataMessageClass()
                    ' Call info extends the call-state layout with a 23-byte name at offsets 12 to
                    ' 34 and a 28-byte number at 35 to 62. Since 35 + 28 = 63, the body needs at
                    ' least 63 bytes.
                    If iPayloadDataLength < 63 Then Return Nothing
                    MiNETCallInfo.DirectoryNumber = GetNullTerminatedString(Packet.PayloadData, 0, 8)
                    If Not IsAllDigits(MiNETCallInfo.DirectoryNumber) Then Return Nothing
                    MiNETCallInfo.CallState = CType(ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 8)), eCallState)
                    Select Case MiNETCallInfo.CallState
                        Case eCallState.RECEIVED_CALL_STATE, eCallState.DELIVERED_CALL_STATE, eCallState.ESTABLISHED_CALL_STATE, eCallState.HELD_CALL_STATE, eCallState.IDLE_CALL_STATE, eCallState.ORIGINATED_CALL_STATE
                        Case Else
                            Return Nothing
                    End Select
                    MiNETCallInfo.Name = GetNullTerminatedString(Packet.PayloadData, 12, 23)
                    MiNETCallInfo.Number = GetNullTerminatedString(Packet.PayloadData, 35, 28)
                    MiNETCallInfo.SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
                    MiNETCallInfo.SourcePort = Packet.SourcePort
                    MiNETCallInfo.DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
                    MiNETCallInfo.DestinationPort = Packet.DestinationPort
                    Return MiNETCallInfo
                Case Else

            End Select
            Return Nothing
        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1674() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        Finally
            ' Recording sits in Finally so it happens on every path, including the early port and
            ' header rejections. Its own Catch discards any failure, for example a non-IPv4
            ' parent, so the bookkeeping never changes the returned result.
            Try
                If Packet IsNot Nothing Then
                    Dim lDestinationIPv4Address As UInt32 = BitConverter.ToUInt32(DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.GetAddressBytes, 0)
                    ' A first sighting adds an entry and later ones overwrite it, so only the most
                    ' recent payload per destination is kept.
                    If Not PriorPayloads.ContainsKey(lDestinationIPv4Address) Then
                        PriorPayloads.Add(lDestinationIPv4Address, Packet.PayloadData)
                    Else
                        PriorPayloads.Item(lDestinationIPv4Address) = Packet.PayloadData
                    End If
                End If
            Catch

            End Try
        End Try

    End Function

    ''' <summary>
    ''' Decodes fixed-size 176-byte messages seen on port 6800. The first four bytes, after
    ''' ReverseBytes, select the branch: 1 for inbound text messages of type 13 and 2 for outbound
    ''' stream messages. Only display updates, setups with a known option, and TX stream open or
    ''' close produce a message; every other combination returns Nothing.
    ''' </summary>
    Private Function MiNET_PMS_Decode(Packet As PacketDotNet.TcpPacket, iPayloadDataLength As Integer) As DecodedMessageClass

        Try
            If Packet Is Nothing Then Return Nothing
            ' A match on either port is enough, so traffic in both directions reaches the checks
            ' below.
            If Packet.SourcePort <> 6800 AndAlso Packet.DestinationPort <> 6800 Then Return Nothing
            ' The length must be exactly 176, not merely at least 176; every fixed-offset read
            ' below, the highest being bytes 32 to 33, lies inside that length.
            If iPayloadDataLength <> 176 Then Return Nothing
            Select Case ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 0))
                Case 1  'Inbound
                    Dim lPacketLength As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 4))
                    Dim lPacketType As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 8))
                    If lPacketType <> 13 Then Return Nothing
                    Dim lConnectionNumber As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 12))
                    ' Byte 16 holds the text message subtype. &H25 and &H33 are decoded, and
                    ' anything else falls through to Return Nothing.
                    Select Case Packet.PayloadData(16)  'Text message type
                        Case &H25   'Display update
                            Dim bChar0 As Byte = Packet.PayloadData(17)
                            Dim bChar1 As Byte = Packet.PayloadData(18)
                            Dim bChar2 As Byte = Packet.PayloadData(19)
                            Dim bChar3 As Byte = Packet.PayloadData(20)
                            ' Byte 21 feeds YPos and byte 22 feeds XPos, the reverse of the order
                            ' in which the properties are set below.
                            Dim iYPos As Integer = Packet.PayloadData(21)
                            Dim iXPos As Integer = Packet.PayloadData(22)
                            Dim bType As Byte = Packet.PayloadData(23)
                            ' Byte 24 gives the text length, from 0 to 255, and the text starts at
                            ' byte 25.
                            Dim iStringLength As Integer = Packet.PayloadData(24)
                            Dim sMessage As String = GetNullTerminatedString(Packet.PayloadData, 25, iStringLength)
                            Return New MitelMinetDisplayUpdate() With {.XPos = iXPos, .YPos = iYPos, .Message = sMessage, .SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString, .SourcePort = Packet.SourcePort, .DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString, .DestinationPort = Packet.DestinationPort}
                        Case &H33 'Setup
                            Dim iSetupOption As Integer = Packet.PayloadData(17)
                            ' Enum.IsDefined needs the boxed value's type to match eSetupOption's
                            ' Integer base type, which is why the byte is widened into an Integer
                            ' first. For example, byte &H15 maps to Grp2OnDTTX, while &H17 is
                            ' logged in hex and dropped.
                            If [Enum].IsDefined(GetType(MitelMinetSetup.eSetupOption), iSetupOption) Then
                                Return New MitelMinetSetup() With {.SetupOption = CType(iSetupOption, MitelMinetSetup.eSetupOption), .SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString, .SourcePort = Packet.SourcePort, .DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString, .DestinationPort = Packet.DestinationPort}
                            Else
                                hLog.LogDebug(StringTable.LazyString1675() & Hex(iSetupOption))
                                Return Nothing
                            End If
                        Case Else

                    End Select
                    Return Nothing
                ' Outbound messages are classified by the type at bytes 8 to 11. Types 5 to 8 and
                ' 12 to 15 are listed but return Nothing, so only 9 and 11 produce objects.
                Case 2  'Outbound
                    Dim lPacketLength As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 4))
                    Dim lPacketType As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 8))
                    Select Case lPacketType
                        Case 5  'Open RX Stream
                            Return Nothing
                        Case 6  'Close RX Stream
                            Return Nothing
                        Case 7  'RINGS TIMER expired
                            Return Nothing
                        Case 8  'Answer Detected
                            Return Nothing
                        Case 12 'Open RA Stream
                            Return Nothing
                        Case 13 'Close RA Stream
                            Return Nothing
                        Case 14 'Pager Off
                            Return Nothing
                        Case 15 'Pager On
                            Return Nothing
                        Case 9  'Open TX Stream
                            Dim lDCN1 As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 12))
                            Dim lDCN2 As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 16))
                            Dim lSSRC As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 20))
                            Dim lCallId As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 24))
                            ' The media address is built from the four raw bytes 28 to 31, joined
                            ' with StringTable.CachedString59. The port is the two bytes at 32 to
                            ' 33, passed through ReverseBytes.
                            Dim sIPAddress As String = Packet.PayloadData(28).ToString & StringTable.CachedString59() & Packet.PayloadData(29).ToString & StringTable.CachedString59() & Packet.PayloadData(30).ToString & StringTable.CachedString59() & Packet.PayloadData(31).ToString
                            Dim usPort As UInt16 = ReverseBytes(BitConverter.ToUInt16(Packet.PayloadData, 32))
                            Return New MitelMinetOpenTXStream() With {.IPAddress = sIPAddress, .Port = usPort, .SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString, .SourcePort = Packet.SourcePort, .DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString, .DestinationPort = Packet.DestinationPort}
                        ' Closing a TX stream carries no payload fields into the result; the
                        ' message records only that it happened and between which endpoints.
                        Case 11 'Close TX Stream
                            Dim lDCN1 As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 12))
                            Dim lDCN2 As UInt32 = ReverseBytes(BitConverter.ToUInt32(Packet.PayloadData, 16))
                            Return New MitelMinetCloseTXStream() With {.SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString, .SourcePort = Packet.SourcePort, .DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString, .DestinationPort = Packet.DestinationPort}
                        Case Else

                    End Select
                    Return Nothing
                Case Else

            End Select
            Return Nothing
        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1676() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Result of a &amp;H8168 body: the directory number and its call state. Its ToString, like
    ''' every ToString in this module, logs and rethrows a failure rather than returning a fallback.
    ''' </summary>
    Public Class MitelCallStateDataMessageClass
        Inherits DecodedMessageClass
        Public Property DirectoryNumber As String = String.Empty
        Public Property CallState As eCallState = eCallState.IDLE_CALL_STATE
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                Return StringTable.LazyString3552() & DirectoryNumber & StringTable.LazyString3553() & CallState.ToString
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3554() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Result of a &amp;H8169 body, adding the name and number fields to the call-state data.
    ''' </summary>
    Public Class MitelCallInfoDataMessageClass
        Inherits DecodedMessageClass
        Public Property DirectoryNumber As String = String.Empty
        Public Property CallState As eCallState = eCallState.IDLE_CALL_STATE
        Public Property Name As String = String.Empty
        Public Property Number As String = String.Empty
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                s = StringTable.LazyString3555() & DirectoryNumber & StringTable.LazyString3553() & CallState.ToString
                ' An empty Name and an empty Number each append their own fixed text, so the
                ' output says something about each field even when it is blank.
                If Name.Length = 0 Then
                    s &= StringTable.LazyString3556()
                Else
                    s &= StringTable.LazyString3557() & Name
                End If
                If Number.Length = 0 Then
                    s &= StringTable.LazyString3558()
                Else
                    s &= StringTable.LazyString3559() & Number
                End If
                Return s
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3560() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Holds a Body string, but ToString returns one fixed StringTable text that does not include
    ''' it.
    ''' </summary>
    Public Class MitelNewCallLogEventMessageClass
        Inherits DecodedMessageClass
        Public Property Body As String = String.Empty
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                Return StringTable.LazyString3561()
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3562() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Result of an inbound &amp;H25 text message: the text plus two single-byte position values.
    ''' </summary>
    Public Class MitelMinetDisplayUpdate
        Inherits DecodedMessageClass
        Public Property Message As String = String.Empty
        Public Property XPos As Integer = 0
        Public Property YPos As Integer = 0
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                Return StringTable.LazyString3563() & XPos & StringTable.CachedString97() & YPos & StringTable.LazyString3564() & Message
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3565() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Result of an outbound type 9 message. Its address and port come from the payload and are
    ''' kept apart from the capture endpoints also set on the object.
    ''' </summary>
    Public Class MitelMinetOpenTXStream
        Inherits DecodedMessageClass
        Public Property IPAddress As String = String.Empty
        Public Property Port As Integer = 0
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                Return StringTable.LazyString3566() & IPAddress & StringTable.CachedString222() & Port
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3567() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Result of an outbound type 11 message; it has no fields of its own.
    ''' </summary>
    Public Class MitelMinetCloseTXStream
        Inherits DecodedMessageClass
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                Return StringTable.LazyString3568()
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3567() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Result of an inbound &amp;H33 text message whose option byte is one of the eSetupOption
    ''' values.
    ''' </summary>
    Public Class MitelMinetSetup
        Inherits DecodedMessageClass
        Public Property SetupOption As eSetupOption
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            Try
                ' The & operator converts the enum through its Integer value, so the text shows a
                ' number, for example 21 for Grp2OnDTTX. This differs from CallState.ToString
                ' elsewhere, which gives the member name.
                Return StringTable.LazyString3569() & SetupOption
            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString3567() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function
        ''' <summary>
        ''' Only these four byte values pass MiNET_PMS_Decode's IsDefined check. Adding a member
        ''' here makes that byte decode instead of being logged and dropped.
        ''' </summary>
        Public Enum eSetupOption As Integer
            Grp0OffSideHssHsm = &HB0
            Grp2OffDTTX = &H14
            Grp2OnDTTX = &H15
            Grp3OffRing = &H16
        End Enum
    End Class

    ''' <summary>
    ''' The UInteger base lets the UInt32 from ReverseBytes convert directly. Adding a member here
    ''' does not make that state accepted, because both call-state branches list the accepted values
    ''' explicitly.
    ''' </summary>
    Public Enum eCallState As UInteger
        RECEIVED_CALL_STATE = 2     'some (unknown) action has caused the telephone system to alert this DN of an incoming call
        DELIVERED_CALL_STATE = 3    'an outgoing call has successfully reached the called party and is ringing that DN
        ESTABLISHED_CALL_STATE = 4  'the call between the DNs has been accepted but does not depend on the DN
        HELD_CALL_STATE = 6         'typically occurs as either the near party or far party places the call on hold
        IDLE_CALL_STATE = 7         'when no calls are present at the DN
        ORIGINATED_CALL_STATE = 8   'an outgoing call has been initiated from this DN, has not reached the far party and is not ringing the DN
    End Enum

End Module
