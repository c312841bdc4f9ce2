' Recognises Shoretel call-setup and name-resolution messages in captured UDP or TCP packets and
' turns them into decoded message objects. A packet is matched only by its ports and its exact
' payload length, and each text field is read as a null-terminated string at a fixed byte offset.
' The public entry points try the call-setup decoder first and the name-resolution decoder second,
' and they return the first non-Nothing result. Every decoder catches and logs its own exceptions
' and returns Nothing. No state is kept between calls.
Option Explicit On

Imports System.Text
Imports PacketDotNet
Imports App.Text

''' <summary>
''' Has no fields, so the decoders can be called for any packet, in any order, from any caller.
''' </summary>
Public Module ShoretelCallControlModule
#Region "Shoretel Call Control Message Decoder(s)"

    ''' <summary>
    ''' Returns Nothing for a null packet or when neither decoder matches. The UDP call-setup
    ''' decoder needs a 1408-byte payload and the name-resolution decoder needs 560 bytes, so at
    ''' most one of them can accept a given packet. Swapping their order would not change the
    ''' result.
    ''' </summary>
    Public Function ShoretelCallControlDecode(ByVal Packet As PacketDotNet.UdpPacket) As CylaRia.DecodedMessageClass
        Dim oCallSetupMessage As CylaRia.DecodedMessageClass = Nothing
        Try
            If Packet Is Nothing Then Return Nothing

            oCallSetupMessage = ShoretelCallSetupDecode(Packet)
            If oCallSetupMessage IsNot Nothing Then
                Return oCallSetupMessage
            End If

            oCallSetupMessage = ShoretelNameResolutionDecode(Packet)
            If oCallSetupMessage IsNot Nothing Then
                Return oCallSetupMessage
            End If

            ' no decodes worked, return nothing
            Return Nothing

        Catch ex As Exception
            ' Logs the message and the stack trace, then falls through to the final Return
            ' Nothing, so a caller never sees the exception.
            Main.hLog.LogNormal(Resources.StringTable.LazyString1811() & ex.Message & Resources.StringTable.CachedString58() & ex.StackTrace & Resources.StringTable.CachedString59())
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Works like the UDP overload. The TCP decoders need payloads of 157 and 597 bytes, which also
    ''' can never both match one packet.
    ''' </summary>
    Public Function ShoretelCallControlDecode(ByVal Packet As PacketDotNet.TcpPacket) As CylaRia.DecodedMessageClass
        Dim oCallSetupMessage As CylaRia.DecodedMessageClass = Nothing
        Try
            If Packet Is Nothing Then Return Nothing

            oCallSetupMessage = ShoretelCallSetupDecode(Packet)
            If oCallSetupMessage IsNot Nothing Then
                Return oCallSetupMessage
            End If

            oCallSetupMessage = ShoretelNameResolutionDecode(Packet)
            If oCallSetupMessage IsNot Nothing Then
                Return oCallSetupMessage
            End If

            ' no decodes worked, return nothing
            Return Nothing

        Catch ex As Exception
            Main.hLog.LogNormal(Resources.StringTable.LazyString1811() & ex.Message & Resources.StringTable.CachedString58() & ex.StackTrace & Resources.StringTable.CachedString59())
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Accepts a packet only when both ports are 5441 and the payload is exactly 1408 bytes. For
    ''' example, 5441 to 5441 passes, but 5441 to 6000 is rejected because the OrElse fails on
    ''' either port.
    ''' </summary>
    Private Function ShoretelCallSetupDecode(ByVal Packet As PacketDotNet.UdpPacket) As ShoretelCallSetupMessageClass
        Dim oCallSetupMessage As ShoretelCallSetupMessageClass = Nothing

        Try

            If Packet Is Nothing Then Return Nothing

            ' this method will detect and decode shoretel broadcast call setup messages/events
            ' I don't konw the actual message structure, so I will lock on to the fields I need

            ' look for the typical port for calling caller/callee names
            If Packet.SourcePort <> 5441 OrElse Packet.DestinationPort <> 5441 Then Return Nothing

            ' this field identifies the shoretel call setup protocol
            If Packet.PayloadData.Length <> 1408 Then Return Nothing

            ' The object is created only after the port and length filters pass, so packets that
            ' do not match allocate nothing.
            oCallSetupMessage = New ShoretelCallSetupMessageClass

            oCallSetupMessage.CallID = GetNullTerminatedString(Packet.PayloadData, 260).Trim

            oCallSetupMessage.CallerPhone = GetNullTerminatedString(Packet.PayloadData, 1275).Trim
            If oCallSetupMessage.CallerPhone.Length = 0 Then
                oCallSetupMessage.CallerPhone = GetNullTerminatedString(Packet.PayloadData, 1289).Trim ' try 14 bytes later
            End If
            ' A caller phone with this prefix discards the whole packet, not just the field. The
            ' test runs after the fallback read, so whichever offset supplied the number is
            ' checked, and the value is lowercased before comparing.
            If oCallSetupMessage.CallerPhone.ToLower.StartsWith(Resources.StringTable.LazyString1812()) Then Return Nothing

            oCallSetupMessage.CallerName = GetNullTerminatedString(Packet.PayloadData, 1224).Trim
            ' A caller name that equals either table entry after lowercasing is blanked. The
            ' message is still returned, just with an empty caller name.
            If Array.IndexOf({Resources.StringTable.LazyString1786(), Resources.StringTable.LazyString1813()}, oCallSetupMessage.CallerName.ToLower) <> -1 Then oCallSetupMessage.CallerName = String.Empty

            oCallSetupMessage.DestinationPhone = GetNullTerminatedString(Packet.PayloadData, 197).Trim
            ' The same prefix test on the destination phone also rejects the entire packet.
            If oCallSetupMessage.DestinationPhone.ToLower.StartsWith(Resources.StringTable.LazyString1812()) Then Return Nothing

            ' Never read from the payload, so this decoder always leaves it empty.
            oCallSetupMessage.DestinationName = String.Empty

            ' Casts the parent packet to IPv4. If the parent is not an IPv4Packet, the cast or the
            ' property access throws, and the catch returns Nothing.
            oCallSetupMessage.SourceAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            oCallSetupMessage.SourcePort = Packet.SourcePort

            oCallSetupMessage.DestinationAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            oCallSetupMessage.DestinationPort = Packet.DestinationPort

            Return oCallSetupMessage

        Catch ex As Exception
            ' Uses log text that differs from the entry point's, so the failure can be traced to
            ' this decoder. Returning Nothing lets the entry point go on to name resolution.
            Main.hLog.LogNormal(Resources.StringTable.LazyString1814() & ex.Message & Resources.StringTable.CachedString58() & ex.StackTrace & Resources.StringTable.CachedString59())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the UDP version, either port being 5447 is enough because the AndAlso rejects only
    ''' when both differ. For example, 5447 to 50000 passes. The payload must be exactly 157 bytes,
    ''' and the filters and offsets match the UDP decoder.
    ''' </summary>
    Private Function ShoretelCallSetupDecode(ByVal Packet As PacketDotNet.TcpPacket) As ShoretelCallSetupMessageClass
        Dim oCallSetupMessage As ShoretelCallSetupMessageClass = Nothing

        Try

            If Packet Is Nothing Then Return Nothing

            ' this method will detect and decode shoretel broadcast call setup messages/events
            ' I don't konw the actual message structure, so I will lock on to the fields I need

            ' look for the typical port for calling caller/callee names
            If Packet.SourcePort <> 5447 AndAlso Packet.DestinationPort <> 5447 Then Return Nothing

            ' this field identifies the shoretel call setup protocol
            If Packet.PayloadData.Length <> 157 Then Return Nothing

            oCallSetupMessage = New ShoretelCallSetupMessageClass


            oCallSetupMessage.CallID = GetNullTerminatedString(Packet.PayloadData, 260).Trim

            oCallSetupMessage.CallerPhone = GetNullTerminatedString(Packet.PayloadData, 1275).Trim
            If oCallSetupMessage.CallerPhone.Length = 0 Then
                oCallSetupMessage.CallerPhone = GetNullTerminatedString(Packet.PayloadData, 1289).Trim ' try 14 bytes later
            End If
            ' Same prefix rejection as in the UDP decoder. It runs after the fallback offset has
            ' been tried.
            If oCallSetupMessage.CallerPhone.ToLower.StartsWith(Resources.StringTable.LazyString1812()) Then Return Nothing

            oCallSetupMessage.CallerName = GetNullTerminatedString(Packet.PayloadData, 1224).Trim
            ' Matching names are blanked, not rejected, as in the UDP version.
            If Array.IndexOf({Resources.StringTable.LazyString1786(), Resources.StringTable.LazyString1813()}, oCallSetupMessage.CallerName.ToLower) <> -1 Then oCallSetupMessage.CallerName = String.Empty

            oCallSetupMessage.DestinationPhone = GetNullTerminatedString(Packet.PayloadData, 197).Trim
            If oCallSetupMessage.DestinationPhone.ToLower.StartsWith(Resources.StringTable.LazyString1812()) Then Return Nothing

            ' Always empty, since no offset is read for it.
            oCallSetupMessage.DestinationName = String.Empty

            ' A non-IPv4 parent makes this line throw, and the catch below turns that into
            ' Nothing.
            oCallSetupMessage.SourceAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            oCallSetupMessage.SourcePort = Packet.SourcePort

            oCallSetupMessage.DestinationAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            oCallSetupMessage.DestinationPort = Packet.DestinationPort

            Return oCallSetupMessage

        Catch ex As Exception
            ' Logs and returns Nothing, so the TCP entry point then tries name resolution.
            Main.hLog.LogNormal(Resources.StringTable.LazyString1814() & ex.Message & Resources.StringTable.CachedString58() & ex.StackTrace & Resources.StringTable.CachedString59())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same both-ports-5441 rule as the UDP call-setup decoder, but needs a 560-byte
    ''' payload. The phone number is read at offset 101 and the name at 328.
    ''' </summary>
    Private Function ShoretelNameResolutionDecode(ByVal Packet As PacketDotNet.UdpPacket) As ShoretelNameResolutionMessageClass
        Dim oNameResolutionMessage As ShoretelNameResolutionMessageClass = Nothing

        Try
            If Packet Is Nothing Then Return Nothing

            ' this method will detect and decode shoretel broadcast call setup messages/events
            ' I don't konw the actual message structure, so I will lock on to the fields I need

            ' look for the typical port for calling caller/callee names
            If Packet.SourcePort <> 5441 OrElse Packet.DestinationPort <> 5441 Then Return Nothing

            ' this field identifies the shoretel call setup protocol
            If Packet.PayloadData.Length <> 560 Then Return Nothing

            ' Created only after the port and length checks succeed.
            oNameResolutionMessage = New ShoretelNameResolutionMessageClass

            ' These values are not trimmed, unlike the call-setup fields, so any surrounding
            ' spaces stay in the phone number and name.
            oNameResolutionMessage.PhoneNumber = GetNullTerminatedString(Packet.PayloadData, 101)
            oNameResolutionMessage.Name = GetNullTerminatedString(Packet.PayloadData, 328)
            ' Both fields are required. If either string is empty, the packet is rejected and the
            ' entry point returns Nothing.
            If oNameResolutionMessage.PhoneNumber.Length = 0 OrElse oNameResolutionMessage.Name.Length = 0 Then Return Nothing

            ' Address fields come from the IPv4 parent. Any other parent type ends in the catch.
            oNameResolutionMessage.SourceAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            oNameResolutionMessage.SourcePort = Packet.SourcePort

            oNameResolutionMessage.DestinationAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            oNameResolutionMessage.DestinationPort = Packet.DestinationPort

            Return oNameResolutionMessage

        Catch ex As Exception
            ' Logs with this decoder's own text and returns Nothing.
            Main.hLog.LogNormal(Resources.StringTable.LazyString1815() & ex.Message & Resources.StringTable.CachedString58() & ex.StackTrace & Resources.StringTable.CachedString59())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' TCP counterpart that accepts 5447 on either port and needs exactly 597 bytes. It reads the
    ''' same offsets as the UDP name decoder.
    ''' </summary>
    Private Function ShoretelNameResolutionDecode(ByVal Packet As PacketDotNet.TcpPacket) As ShoretelNameResolutionMessageClass
        Dim oNameResolutionMessage As ShoretelNameResolutionMessageClass = Nothing

        Try
            If Packet Is Nothing Then Return Nothing

            ' this method will detect and decode shoretel broadcast call setup messages/events
            ' I don't konw the actual message structure, so I will lock on to the fields I need

            ' look for the typical port for calling caller/callee names
            If Packet.SourcePort <> 5447 AndAlso Packet.DestinationPort <> 5447 Then Return Nothing

            ' this field identifies the shoretel call setup protocol
            If Packet.PayloadData.Length <> 597 Then Return Nothing

            oNameResolutionMessage = New ShoretelNameResolutionMessageClass

            ' Also untrimmed, matching the UDP name-resolution decoder.
            oNameResolutionMessage.PhoneNumber = GetNullTerminatedString(Packet.PayloadData, 101)
            oNameResolutionMessage.Name = GetNullTerminatedString(Packet.PayloadData, 328)
            ' An empty phone number or name yields Nothing rather than a partial message.
            If oNameResolutionMessage.PhoneNumber.Length = 0 OrElse oNameResolutionMessage.Name.Length = 0 Then Return Nothing

            ' Cast failures here are caught below and produce Nothing.
            oNameResolutionMessage.SourceAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            oNameResolutionMessage.SourcePort = Packet.SourcePort

            oNameResolutionMessage.DestinationAddress = CType(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            oNameResolutionMessage.DestinationPort = Packet.DestinationPort

            Return oNameResolutionMessage

        Catch ex As Exception
            ' Logs and returns Nothing. Because this is the last decoder tried, the TCP entry
            ' point then returns Nothing too.
            Main.hLog.LogNormal(Resources.StringTable.LazyString1815() & ex.Message & Resources.StringTable.CachedString58() & ex.StackTrace & Resources.StringTable.CachedString59())
            Return Nothing
        End Try
    End Function


#End Region

End Module
