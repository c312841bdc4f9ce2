' Decodes captured TCP and UDP packets into signalling messages. ParseTcpPayload builds a
' TcpMessageStream, whose ParseTcpStream walks the payload as a run of frames with four-byte
' headers. It routes each frame body to a Megaco, H.225 or Q.931 decoder by its leading bytes and
' wraps each result in a SignalMessage. ParseUdpPayload hands UDP payloads to an alias directory
' parser instead. Both entry points log decoding exceptions and return Nothing, while the inner
' methods log and rethrow. The stream's query methods pull H.225 objects out of both bare H.225
' messages and Q.931 elements.
Option Explicit On
Option Strict On

Imports CylaRia
Imports PacketDotNet


Namespace Global.Aliasing
Module SignallingDecoder
    ''' <summary>
    ''' Returns Nothing both when the framing is rejected and when it is accepted but no frame
    ''' decoded, so a non-Nothing result always holds at least one message.
    ''' </summary>
    Public Function ParseTcpPayload(ByVal packet As PacketDotNet.TcpPacket, ByVal length As Integer) As TcpMessageStream
        Try
            Dim stream As New TcpMessageStream
            If stream.ParseTcpStream(packet, length) = False Then Return Nothing
            If stream.Messages.Count = 0 Then Return Nothing
            CylaRia.Main.hLog.LogDebug(stream.ToString & App.Text.StringTable.CachedString59)
            Return stream
        Catch ex As Exception
            ' ParseTcpStream logs and rethrows, so a failure is logged twice: once there with the
            ' stack trace, and once here before it becomes Nothing.
            Dim err As Exception = ex
            CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString2897 & err.Message & App.Text.StringTable.CachedString59)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only a missing payload is rejected here; all other checks belong to ParseAliasPacket, and a
    ''' False from it or any exception yields Nothing.
    ''' </summary>
    Public Function ParseUdpPayload(ByVal packet As PacketDotNet.UdpPacket) As AliasModule.AliasDirectoryMessageClass
        Try
            If packet.PayloadData Is Nothing Then Return Nothing
            Dim aliasMessage As New AliasModule.AliasDirectoryMessageClass
            If aliasMessage.ParseAliasPacket(packet) = False Then Return Nothing
            CylaRia.Main.hLog.LogDebug(aliasMessage.ToString & App.Text.StringTable.CachedString59)

            Return aliasMessage

        Catch ex As Exception
            Dim err As Exception = ex
            CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString2898 & err.Message & App.Text.StringTable.CachedString59)
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Holds one decoded frame; ParseTcpStream sets exactly one of the three properties and leaves
    ''' the other two as Nothing.
    ''' </summary>
    Public Class SignalMessage
        Public Property Q931() As Q931Codec.Q931Message
        Public Property H225() As CylaRia.H225Module.H225Class
        Public Property Megaco() As Decoder.MessageParser

        ''' <summary>
        ''' Checks Q931, then H225, then Megaco and describes only the first one that is set; with
        ''' none set it returns a fixed text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Try
                If Q931 IsNot Nothing Then Return App.Text.StringTable.GetString3663 & Q931.ToString
                If H225 IsNot Nothing Then Return App.Text.StringTable.GetString3663 & H225.ToString
                If Megaco IsNot Nothing Then Return App.Text.StringTable.GetString3663 & Megaco.ToString
                Return App.Text.StringTable.GetString3664
            Catch ex As Exception
                CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString3665 & ex.Message & App.Text.StringTable.CachedString59)
                Throw
            End Try
        End Function
    End Class


    Public Class TcpMessageStream
        Inherits CylaRia.DecodedMessageClass
        ''' <summary>
        ''' Filled in arrival order by ParseTcpStream and never cleared, so parsing twice with one
        ''' instance appends to the earlier results.
        ''' </summary>
        Public Messages As New List(Of SignalMessage)

        ''' <summary>
        ''' length is the number of payload bytes to walk, while the actual size of PayloadData is
        ''' checked separately. Returns False at the first frame with a bad header, a bad length, an
        ''' unknown body type or too little data, except for the truncated 1024-byte case below.
        ''' </summary>
        Public Overloads Function ParseTcpStream(ByVal packet As PacketDotNet.TcpPacket, ByVal length As Integer) As Boolean

            Dim offset As Integer = 0
            Try


                While (offset < length) 'inner loop gets all of the messages in this tcp packet

                    ' More than the four header bytes must remain before a frame is read.
                    If length <= offset + 4 Then
                        Return False
                    End If

                    ' Each frame starts with the bytes 0x03 0x00, followed by a big-endian 16-bit
                    ' length.
                    If packet.PayloadData(offset) <> &H3 Then Return False
                    If packet.PayloadData(offset + 1) <> 0 Then Return False

                    ' The length counts the header itself: bytes 00 2A give 42, so the body is the
                    ' next 38 bytes and the next frame starts 42 bytes on.
                    Dim messageLength As UInt32 = CUInt(packet.PayloadData(offset + 2) * 256 + packet.PayloadData(offset + 3))

                    ' A minimum of 5 guarantees the body has at least one byte, so body(0) below
                    ' is always readable.
                    If messageLength < 5 OrElse messageLength > 4096 Then Return False

                    ' A frame running past the captured bytes normally fails the whole stream.
                    ' When the payload is exactly 1024 bytes and earlier frames already decoded,
                    ' the loop stops and keeps those frames instead.
                    If (offset + messageLength) > packet.PayloadData.Length Then
                        If (packet.PayloadData.Length = 1024 AndAlso Messages.Count > 0) Then Exit While
                        Return False
                    End If

                    Dim body As Byte() = Nothing
                    ' ReDim takes the upper bound, so this makes a body of messageLength - 4
                    ' bytes.
                    ReDim body(CInt(messageLength - 4 - 1))

                    Array.Copy(packet.PayloadData, offset + 4, body, 0, CInt(messageLength - 4))

                    ' The Megaco prefix is tested before the first-byte checks, so a body with
                    ' that prefix never reaches the binary decoders.
                    If CylaRia.RecordingUtilitiesModule.ArrayBeginsWith(body, App.Text.StringTable.MegacoPrefix) Then
                        Dim message As New SignalMessage
                        message.Megaco = New Decoder.MessageParser
                        ' Parse needs the IP endpoints, so the parent packet must be IPv4;
                        ' otherwise the cast throws and the exception is logged and rethrown.
                        If message.Megaco.Parse(body, CType(packet.ParentPacket, IPv4Packet).SourceAddress.ToString, CType(packet.ParentPacket, IPv4Packet).DestinationAddress.ToString) Then
                            Messages.Add(message)
                        End If
                    ElseIf body(0) = 1 Or body(0) = 2 Or body(0) = 3 Or body(0) = 32 Or body(0) = &H21 OrElse body(0) = &H22 Then
                        ' First bytes 1, 2, 3, 0x20, 0x21 and 0x22 go to the H.225 decoder; a
                        ' Nothing result drops the frame, but parsing continues with the next one.
                        Dim h225 As CylaRia.H225Module.H225Class = Nothing
                        h225 = CylaRia.H225Module.Populate(body)
                        If h225 IsNot Nothing Then
                            Dim message As New SignalMessage
                            message.H225 = h225
                            Messages.Add(message)
                        End If
                    ElseIf body(0) = 8 Then
                        ' A first byte of 8 is the Q.931 protocol discriminator; a frame that
                        ' fails to decode is skipped rather than failing the stream.
                        Dim message As New SignalMessage
                        message.Q931 = New Q931Codec.Q931Message
                        If message.Q931.Decode(body) Then Messages.Add(message)
                    Else
                        ' Any other first byte rejects the whole stream, even when earlier frames
                        ' were already added to Messages.
                        Return False
                    End If

                    ' Advancing by the full frame length, header included, puts offset on the next
                    ' frame's 0x03 byte.
                    offset += CInt(messageLength)
                End While

                ' The endpoints are recorded only after every frame in range was handled, so a
                ' rejected stream leaves them unset.
                SourceAddress = CType(packet.ParentPacket, IPv4Packet).SourceAddress.ToString
                SourcePort = packet.SourcePort
                DestinationAddress = CType(packet.ParentPacket, IPv4Packet).DestinationAddress.ToString
                DestinationPort = packet.DestinationPort

                Return True
            Catch ex As Exception
                CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString3666 & ex.Message & App.Text.StringTable.CachedString59 & ex.StackTrace)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Joins each message's description, with a separator between them, after a fixed heading;
        ''' an empty list gives a different fixed text.
        ''' </summary>
        Public Overrides Function ToString() As String
            'this means a TPKT
            Dim text As String = String.Empty
            Try

                If Messages Is Nothing OrElse Messages.Count = 0 Then Return App.Text.StringTable.GetString3667

                For Each message As SignalMessage In Messages
                    If text.Length > 0 Then
                        text += App.Text.StringTable.CachedString146
                    End If
                    text += message.ToString

                Next
                Return App.Text.StringTable.GetString3668 & text
            Catch ex As Exception
                CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString3669 & ex.Message & App.Text.StringTable.CachedString59)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Gathers non-standard parameters from frames decoded directly as H.225 and from H.225
        ''' content inside Q.931 H225Element information elements. Returns an empty array, not
        ''' Nothing, when there is no match.
        ''' </summary>
        Public Function GetNonStandardParameters() As CylaRia.H225Module.H225NonStandardParameterClass()
            Dim results As New List(Of CylaRia.H225Module.H225NonStandardParameterClass)
            Try

                If Messages Is Nothing OrElse Messages.Count = 0 Then Return results.ToArray()

                For Each message As SignalMessage In Messages
                    ' Each message has either H225 or Q931 set, so the ElseIf skips no message
                    ' that could match.
                    If message.H225 IsNot Nothing AndAlso TypeOf (message.H225) Is CylaRia.H225Module.H225NonStandardParameterClass Then
                        results.Add(CType(message.H225, CylaRia.H225Module.H225NonStandardParameterClass))
                    ElseIf message.Q931 IsNot Nothing AndAlso message.Q931.Elements IsNot Nothing Then
                        For Each element As Q931Codec.InformationElement In message.Q931.Elements
                            If TypeOf (element) Is Q931Codec.H225Element Then
                                Dim h225Element As Q931Codec.H225Element = CType(element, Q931Codec.H225Element)
                                If h225Element.H225 IsNot Nothing AndAlso TypeOf (h225Element.H225) Is CylaRia.H225Module.H225NonStandardParameterClass Then
                                    results.Add(CType(h225Element.H225, CylaRia.H225Module.H225NonStandardParameterClass))
                                End If
                            End If
                        Next
                    End If
                Next
                Return results.ToArray

            Catch ex As Exception
                CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString3670 & ex.Message & App.Text.StringTable.CachedString59)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Uses the same two-source search as GetNonStandardParameters, but collects H.323 facility
        ''' objects.
        ''' </summary>
        Public Function GetH323Facilities() As CylaRia.H225Module.H323FacilityClass()
            Dim results As New List(Of CylaRia.H225Module.H323FacilityClass)
            Try

                If Messages Is Nothing OrElse Messages.Count = 0 Then Return results.ToArray()

                For Each message As SignalMessage In Messages
                    If message.H225 IsNot Nothing AndAlso TypeOf (message.H225) Is CylaRia.H225Module.H323FacilityClass Then
                        results.Add(CType(message.H225, CylaRia.H225Module.H323FacilityClass))
                    ElseIf message.Q931 IsNot Nothing AndAlso message.Q931.Elements IsNot Nothing Then
                        For Each element As Q931Codec.InformationElement In message.Q931.Elements
                            If TypeOf (element) Is Q931Codec.H225Element Then
                                Dim h225Element As Q931Codec.H225Element = CType(element, Q931Codec.H225Element)
                                If h225Element.H225 IsNot Nothing AndAlso TypeOf (h225Element.H225) Is CylaRia.H225Module.H323FacilityClass Then
                                    results.Add(CType(h225Element.H225, CylaRia.H225Module.H323FacilityClass))
                                End If
                            End If
                        Next
                    End If
                Next
                Return results.ToArray

            Catch ex As Exception
                CylaRia.Main.hLog.LogNormal(App.Text.StringTable.GetString3671 & ex.Message & App.Text.StringTable.CachedString59)
                Throw
            End Try
        End Function

    End Class
End Module
End Namespace
