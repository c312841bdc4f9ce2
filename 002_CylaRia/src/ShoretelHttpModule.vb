' Decodes call events carried as text over TCP port 5447 into call-info or call-end results.
' ShoretelHttpDecode first drops packets that are empty or start with a control byte. It then
' either extends a body already held in the shared fragment cache for this address/port key, or
' reads a request header, parses its content length, and caches an incomplete body or takes the
' complete one. The body is re-decoded as UTF-8 and deserialized with Json.NET into EventMessage
' objects, and the first matching event becomes the result. Cache entries older than a minute are
' dropped whenever the cache is stored to or queried, and any exception is logged and yields
' Nothing.
Imports App.Text
Imports Newtonsoft.Json

Module ShoretelHttpModule

    ''' <summary>
    ''' Returns Nothing for every packet that is not a finished matching event, including packets
    ''' that only add to the cache. Fragments are appended in the order packets are passed in.
    ''' </summary>
    Public Function ShoretelHttpDecode(Packet As PacketDotNet.TcpPacket, ByVal iPayloadDataLength As Integer) As DecodedMessageClass
        Try
            If Packet Is Nothing Then
                Return Nothing
            End If

            ' A packet passes if either port is 5447, so traffic in both directions is examined.
            If Packet.SourcePort <> 5447 And Packet.DestinationPort <> 5447 Then
                Return Nothing
            End If

            ' This also guards the read of PayloadData(0) on the next check.
            If iPayloadDataLength = 0 Then
                Return Nothing
            End If

            ' A leading byte of 0 to 31 or DEL marks the payload as non-text. It is dropped before
            ' any cache state is touched.
            If Packet.PayloadData(0) <= 31 OrElse Packet.PayloadData(0) = &H7F Then
                Return Nothing
            End If

            ' The key lists the source address and port, then the destination address and port, so
            ' each direction gets its own key. A parent packet that is not IPv4 makes DirectCast
            ' throw, which ends in the Catch.
            Dim ConnectionID As String = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            ConnectionID &= StringTable.GetString1136() & Packet.SourcePort
            ConnectionID &= DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            ConnectionID &= StringTable.GetString1136() & Packet.DestinationPort
            Dim Message As String = StringTable.CachedString367()

            ' A pending fragment for this key is checked before header detection, so a
            ' continuation packet is never parsed as a new request.
            If m_PartialMessageTracker.Contains(ConnectionID) Then
                Dim ExistingInfo As CachedFragment = m_PartialMessageTracker.[Get](ConnectionID)

                For i As Integer = 0 To iPayloadDataLength - 1
                    ' Any control byte other than CR or LF rejects the packet. ChrW turns each
                    ' byte into the character with the same code, 0 to 255.
                    If (Packet.PayloadData(i) <= 31 OrElse Packet.PayloadData(i) = &H7F) AndAlso Packet.PayloadData(i) <> &HD AndAlso Packet.PayloadData(i) <> &HA Then
                        Return Nothing
                    End If
                    ExistingInfo.Content &= ChrW(Packet.PayloadData(i))
                Next
                ' Each byte adds one character through ChrW, so this length test counts bytes. The
                ' body is complete once the stored text reaches the expected length.
                If ExistingInfo.ExpectedLength > ExistingInfo.Content.Length Then
                    ' The body is still short, so wait for more. For example, with 500 expected
                    ' and 200 held, a 150-byte packet brings it to 350, which is less than 500.
                    Return Nothing
                Else
                    ' The entry is dropped before use so the next packet on this key is treated as
                    ' a new request.
                    m_PartialMessageTracker.Remove(ConnectionID)
                    Message = ExistingInfo.Content
                End If

            ElseIf RecordingUtilitiesModule.ArrayBeginsWith(Packet.PayloadData, StringTable.LazyString1561()) OrElse RecordingUtilitiesModule.ArrayBeginsWith(Packet.PayloadData, StringTable.LazyString1562()) Then

                ' Characters are gathered until the text ends with the terminator string, leaving
                ' i on the byte that completed it. If the packet has no terminator, bValid stays
                ' False and nothing is decoded.
                Dim ProtocolString As String = StringTable.CachedString367()
                Dim bValid As Boolean = False
                Dim i As Integer
                For i = 0 To iPayloadDataLength - 1
                    If (Packet.PayloadData(i) <= 31 OrElse Packet.PayloadData(i) = &H7F) AndAlso Packet.PayloadData(i) <> &HD AndAlso Packet.PayloadData(i) <> &HA Then
                        Return Nothing
                    End If
                    ProtocolString &= ChrW(Packet.PayloadData(i))
                    If ProtocolString.EndsWith(StringTable.CachedString96()) Then
                        bValid = True
                        Exit For
                    End If
                Next

                If bValid Then
                    ' Both of these header tests must pass; otherwise Message stays empty and
                    ' Nothing is returned.
                    If ProtocolString.StartsWith(StringTable.LazyString1562()) OrElse ProtocolString.EndsWith(StringTable.LazyString1563()) Then
                        If ProtocolString.Contains(StringTable.LazyString1564()) OrElse ProtocolString.EndsWith(StringTable.LazyString1565()) Then
                            Dim DataString As String = StringTable.CachedString367()
                            ' i is reused from the header scan, so DataString starts at the byte
                            ' that completed the terminator and runs to the end of the payload.
                            For i = i To iPayloadDataLength - 1
                                If (Packet.PayloadData(i) <= 31 OrElse Packet.PayloadData(i) = &H7F) AndAlso Packet.PayloadData(i) <> &HD AndAlso Packet.PayloadData(i) <> &HA Then
                                    Return Nothing
                                End If
                                DataString &= ChrW(Packet.PayloadData(i))
                            Next
                            Dim ContentLengthIndex As Integer = DataString.IndexOf(StringTable.CachedString228())
                            Dim DataIndex As Integer = DataString.IndexOf(StringTable.LazyString1566())
                            ' This moves DataIndex from the start of the separator to the first
                            ' body character, counting the separator as four characters. If the
                            ' separator is absent, DataIndex stays -1 and no body is taken.
                            If DataIndex >= 0 Then DataIndex += 4
                            ' The index must be positive, so a header found at position 0 is not
                            ' used.
                            If ContentLengthIndex > 0 Then
                                Dim EndOfStringIndex As Integer = DataString.IndexOf(StringTable.CachedString96(), ContentLengthIndex)
                                If EndOfStringIndex > 0 Then
                                    ' Cuts from the header name to the next end-of-line marker,
                                    ' removes the name and trims, leaving only the number text.
                                    Dim ContentLengthString As String = DataString.Substring(ContentLengthIndex, EndOfStringIndex - ContentLengthIndex).Replace(StringTable.CachedString228(), StringTable.CachedString367()).Trim
                                    Dim PayloadDataLength As Integer
                                    ' An unparsable length is logged, and execution falls through
                                    ' to take whatever body text is present.
                                    If Not Integer.TryParse(ContentLengthString, PayloadDataLength) Then
                                        hLog.LogDebug(StringTable.LazyString1567() & ContentLengthString)
                                    Else
                                        ' For example, a body starting at 120 with a length of 500
                                        ' in a 400-character DataString needs 620, which exceeds
                                        ' 400. The 280 characters from index 120 are cached with
                                        ' expected length 500, and later packets extend them.
                                        If DataIndex > 0 AndAlso DataIndex + PayloadDataLength > DataString.Length Then
                                            m_PartialMessageTracker.Store(ConnectionID, DataString.Substring(DataIndex), PayloadDataLength)
                                            Return Nothing
                                        End If
                                    End If
                                End If
                            End If
                            ' This is reached only when the body is complete or its length could
                            ' not be used.
                            If DataIndex > 0 Then
                                Message = DataString.Substring(DataIndex).Trim
                            End If
                        End If
                    End If
                End If
            End If

            ' Message is still empty when no branch produced a body.
            If Message.Length > 0 Then
                ' ChrW stored one character per byte, so ISO-8859-1 turns them back into the same
                ' bytes. Decoding those bytes as UTF-8 then rebuilds multibyte characters.
                Message = Global.System.Text.Encoding.UTF8.GetString(Global.System.Text.Encoding.GetEncoding("iso-8859-1").GetBytes(Message))
                Dim Messages As List(Of EventMessage) = New List(Of EventMessage)
                ' The first character decides the shape: one prefix means a list, another a single
                ' object that is wrapped in a list. Any other start leaves the list empty, and
                ' Nothing is returned.
                If Message.StartsWith(StringTable.CachedString182()) Then
                    Messages = JsonConvert.DeserializeObject(Of List(Of EventMessage))(Message)
                ElseIf Message.StartsWith(StringTable.CachedString778()) Then
                    Dim NewMessage As EventMessage = JsonConvert.DeserializeObject(Of EventMessage)(Message)
                    Messages = New List(Of EventMessage)
                    Messages.Add(NewMessage)
                End If

                ' Only the first event whose category and kind match is returned; later events in
                ' the same body are ignored.
                For Each Newmessage As EventMessage In Messages
                    If Newmessage.Category = StringTable.LazyString1568() AndAlso Newmessage.Kind = StringTable.LazyString1569() Then
                        If Newmessage.[Call] IsNot Nothing AndAlso Newmessage.[Call].Parties IsNot Nothing Then
                            ' The call id has one substring removed and its first character
                            ' dropped, and an empty id throws here and ends in the Catch. Numbers
                            ' have another substring removed, and a null number stays Nothing.
                            Return New ShoretelHttpCallInfoMessageClass With {.CallID = Newmessage.[Call].CallId.Replace(StringTable.CachedString111(), StringTable.CachedString367()).Substring(1), _
                                                                                .Extension = Newmessage.[Call].Extension2, _
                                                                                .CallerNumber = If(Newmessage.[Call].Parties.CallerNumber2 IsNot Nothing, Newmessage.[Call].Parties.CallerNumber2.Replace(StringTable.CachedString698(), StringTable.CachedString367()), Nothing), _
                                                                                .CallerName = Newmessage.[Call].Parties.CallerName2, _
                                                                                .CalledNumber = If(Newmessage.[Call].Parties.CalledNumber2 IsNot Nothing, Newmessage.[Call].Parties.CalledNumber2.Replace(StringTable.CachedString698(), StringTable.CachedString367()), Nothing), _
                                                                                .CalledName = Newmessage.[Call].Parties.CalledName2, _
                                                                                .SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString, _
                                                                                .SourcePort = Packet.SourcePort, _
                                                                                .DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString, _
                                                                                .DestinationPort = Packet.DestinationPort}
                        End If
                    ElseIf Newmessage.Category = StringTable.LazyString1568() AndAlso Newmessage.Kind = StringTable.LazyString1570() AndAlso Newmessage.CallId IsNot Nothing Then
                        ' Call-end events carry their id and extension at the top level rather
                        ' than inside Call.
                        Return New ShoretelHttpCallEndMessageClass With {.CallID = Newmessage.CallId.Replace(StringTable.CachedString111(), StringTable.CachedString367()).Substring(1), _
                                                                            .Extension = Newmessage.Extension3, _
                                                                            .SourceAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString, _
                                                                            .SourcePort = Packet.SourcePort, _
                                                                            .DestinationAddress = DirectCast(Packet.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString, _
                                                                            .DestinationPort = Packet.DestinationPort}
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            ' The failure is logged with its stack trace and reported to the caller as Nothing.
            hLog.LogNormal(StringTable.LazyString1571() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Shared by every call to ShoretelHttpDecode for the life of the module, and keyed by the
    ''' direction-specific ConnectionID.
    ''' </summary>
    Private m_PartialMessageTracker As FragmentCache = New FragmentCache

    ''' <summary>
    ''' Key repeats the dictionary key so the expiry loop can remove entries by value.
    ''' ExpectedLength holds the parsed content length, and Content grows as continuation packets
    ''' arrive.
    ''' </summary>
    Private Class CachedFragment
        Public Key As String
        Public ExpectedLength As Integer = 0
        Public Content As String
        Public Created As DateTime
    End Class

    Private Class FragmentCache

        Private PartialMessages As Dictionary(Of String, CachedFragment) = New Dictionary(Of String, CachedFragment)

        Private Sub CheckForPartialMessageTimeout()
            ' ToList copies the values, so entries can be removed while looping. Expiry runs only
            ' inside Store, Contains and Get.
            For Each msgInfo As CachedFragment In PartialMessages.Values.ToList()
                ' For example, an entry stored 61 seconds ago is dropped. Its partial body is
                ' lost, and later packets on that key no longer match the cache.
                If (DateTime.UtcNow - msgInfo.Created).TotalMinutes > 1 Then
                    PartialMessages.Remove(msgInfo.Key)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Storing under a key that already exists replaces that fragment and restarts its minute.
        ''' </summary>
        Public Sub Store(ByVal IPAddressPort As String, ByVal RemainingString As String, ByVal ExpectedPayloadLength As Integer)
            CheckForPartialMessageTimeout()
            PartialMessages(IPAddressPort) = New CachedFragment With {.Key = IPAddressPort, _
                                                                        .ExpectedLength = ExpectedPayloadLength, _
                                                                        .Content = RemainingString, _
                                                                        .Created = DateTime.UtcNow}
        End Sub

        Public Function Contains(ByVal IPAddressPort As String) As Boolean
            CheckForPartialMessageTimeout()
            Return PartialMessages.ContainsKey(IPAddressPort)
        End Function

        Public Function [Get](ByVal IPAddressPort As String) As CachedFragment
            CheckForPartialMessageTimeout()
            ' Item throws when the key is absent, so the caller checks Contains first.
            Return PartialMessages.Item(IPAddressPort)
        End Function

        Public Sub Remove(ByVal IPAddressPort As String)
            ' Skips the expiry pass; an absent key is simply ignored.
            PartialMessages.Remove(IPAddressPort)
        End Sub

    End Class

    ''' <summary>
    ''' Returned for a matching call-info event and filled from the nested Call and Parties data
    ''' plus the packet addresses.
    ''' </summary>
    Public Class ShoretelHttpCallInfoMessageClass
        Inherits DecodedMessageClass

        Public Property Extension As String
        Public Property CallID As String
        Public Property CalledNumber As String
        Public Property CalledName As String
        Public Property CallerNumber As String
        Public Property CallerName As String

        ''' <summary>
        ''' Null properties join as empty text. Any failure is logged and then rethrown.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim Result As String = String.Empty
            Try
                Return StringTable.CachedString3482() & CallID & StringTable.CachedString3483() & Extension & StringTable.CachedString3484() & CalledNumber & StringTable.CachedString3485() & CalledName & StringTable.CachedString3486() & CallerNumber & StringTable.CachedString3487() & CallerName
            Catch ex As Exception
                hLog.LogNormal(StringTable.CachedString3488() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Returned for a matching call-end event, holding only the call id and extension besides the
    ''' packet addresses.
    ''' </summary>
    Public Class ShoretelHttpCallEndMessageClass
        Inherits DecodedMessageClass

        Public Property Extension As String
        Public Property CallID As String

        Public Overrides Function ToString() As String
            Dim Result As String = String.Empty
            Try
                Return StringTable.CachedString3489() & CallID & StringTable.CachedString3483() & Extension
            Catch ex As Exception
                hLog.LogNormal(StringTable.CachedString3490() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Function

    End Class
    ''' <summary>
    ''' Fields with JsonProperty bind to those hyphenated JSON names. The others bind by field name,
    ''' which Json.NET matches without regard to case.
    ''' </summary>
    Private Class CallState
        Public StateLabel As String
        <JsonProperty("state-detail")> _
        Public StateDetail As Long
        <JsonProperty("timestamp-connect")> _
        Public TimestampConnect As String
    End Class
    Private Class CallParties
        <JsonProperty("called-num")> _
        Public CalledNumber2 As String
        <JsonProperty("called-num-canonical")> _
        Public CalledNumberCanonical As String
        <JsonProperty("called-name")> _
        Public CalledName2 As String
        <JsonProperty("caller-num")> _
        Public CallerNumber2 As String
        <JsonProperty("caller-num-canonical")> _
        Public CallerNumberCanonical As String
        <JsonProperty("caller-name")> _
        Public CallerName2 As String
    End Class

    ''' <summary>
    ''' Nested under EventMessage.Call, and the call-info result is read from here.
    ''' </summary>
    Private Class CallRecord
        <JsonProperty("call-id")> _
        Public CallId As String
        Public SessionId As String
        Public Extension2 As String
        Public TimeStamp As Long
        Public State As CallState
        Public Parties As CallParties
    End Class

    ''' <summary>
    ''' One deserialized event. Category and Kind select the result type, Call is read for call-info
    ''' events, and CallId with Extension3 for call-end events.
    ''' </summary>
    Private Class EventMessage
        Public Category As String
        Public Kind As String
        Public RecordNumber As Long
        <JsonProperty("sequence-id")> _
        Public SequenceId As Long
        Public Flags As Long
        Public Timestamp As Long
        Public [Call] As CallRecord
        Public Note As String
        Public Extension3 As String
        <JsonProperty("call-id")> _
        Public CallId As String
    End Class

End Module
